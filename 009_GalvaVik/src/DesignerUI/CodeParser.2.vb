' Declares the parser's shared and per-file state and its node type hierarchy. CodeNode holds
' start and end positions, NamedNode adds a name, and the class, method, property, member and
' variable nodes each add a parent link. Parsed nodes are kept in SortedLists for ordered lookup,
' and a Shared list is visible to every parser. The class is MustInherit, so only derived parsers
' can be created.
Namespace DesignerUI

	Partial Friend MustInherit Class CodeParser

#Region "Constants"
		Friend Const VBGrammarFile As String = "VB.cgt"
		Friend Const CSharpGrammarFile As String = "CSharp.cgt"
#End Region

#Region "Private variables"
		Friend _isParsed As Boolean
		''' <summary>
		''' Shared, so one list is seen by all parser instances.
		''' </summary>
		Friend Shared _parsers As ArrayList
		Friend _fileName As String
		Friend _className As String
		Friend _baseClassName As String
		Friend _imports As ArrayList
		Friend _methods As ArrayList
		Friend _properties As ArrayList
		''' <summary>
		''' SortedList keeps its keys ordered and rejects duplicate keys, so two nodes cannot be
		''' stored under the same key.
		''' </summary>
		Friend _nodesByPosition As SortedList
		Friend _nodes As CodeParser.NodeCollection
		Friend _parseTime As Long
		Friend _tokenCount As Long
		Friend _lineCount As Long
		Friend _errors As ArrayList
		Friend _lastModified As DateTime
		''' <summary>
		''' This suffix includes an underscore, so Order becomes Order_Base, while BaseSuffix gives
		''' OrderBase.
		''' </summary>
		Friend Const BaseClassSuffix As String = "_Base"
		Friend Const BaseSuffix As String = "Base"
#End Region

#Region "Nested classes"
		''' <summary>
		''' With no constructor, a new instance starts with _found False and both integers at zero.
		''' </summary>
		Friend Class TokenPosition
			Friend _found As Boolean
			Friend _startIndex As Integer
			Friend _length As Integer
		End Class

		Friend Class NodeCollection
			Friend _nodes As SortedList
		End Class

		Friend MustInherit Class NamedNode
			Inherits CodeParser.CodeNode

			Friend _name As String
		End Class

		Friend Class ClassNode
			Inherits CodeParser.NamedNode

			''' <summary>
			''' Typed as CodeNode, so the parent may be any kind of node.
			''' </summary>
			Friend _parentNode As CodeParser.CodeNode
		End Class

		Friend Class MethodNode
			Inherits CodeParser.NamedNode

			Friend _parentNode As CodeParser.CodeNode
		End Class

		Friend Class PropertyNode
			Inherits CodeParser.NamedNode

			Friend _parentNode As CodeParser.CodeNode
		End Class

		''' <summary>
		''' Several constants share values: RecordSuffix, RecordClass and RecordType are all Record,
		''' and DefaultType equals TableType.
		''' </summary>
		Friend Class ClassTypeNames
			Friend Const TableRecordControl As String = "TableRecordControl"
			Friend Const TableControl As String = "TableControl"
			Friend Const RecordControl As String = "RecordControl"
			Friend Const RecordSuffix As String = "Record"
			Friend Const RecordClass As String = "Record"
			Friend Const ControlSuffix As String = "Control"
			Friend Const PageSuffix As String = "Page"
			Friend Const RecordType As String = "Record"
			Friend Const TableType As String = "Table"
			Friend Const SqlTable As String = "SqlTable"
			Friend Const ViewType As String = "View"
			Friend Const SqlView As String = "SqlView"
			Friend Const QueryType As String = "Query"
			Friend Const SqlQuery As String = "SqlQuery"
			Friend Const DefaultType As String = "Table"
			Friend Const Unsupported As String = "Unsupported"
		End Class

		Partial Friend Class CodeNode
			Implements System.IComparable

			''' <summary>
			''' Start and end positions; implementing IComparable lets Array.Sort and ArrayList.Sort
			''' order nodes through CompareTo.
			''' </summary>
			Friend _startPosition As Integer
			Friend _endPosition As Integer
		End Class

		Friend Class MemberNode
			Inherits CodeParser.NamedNode

			Friend _typeName As String
			Friend _modifiers As String
			Friend _parameters As ArrayList
			Friend _nodeType As SyntaxTree.NodeTypes
			Friend _parentNode As CodeParser.CodeNode
		End Class

		Friend Class VariableNode
			Inherits CodeParser.NamedNode

			Friend _typeName As String
			Friend _parentNode As CodeParser.CodeNode
		End Class
#End Region

	End Class

End Namespace
