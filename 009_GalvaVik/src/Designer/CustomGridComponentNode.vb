' Plain serializable data holders for a query description: two query contents plus a foreign key
' name, a list of joins against one target table and its alias, and a parent control name with its
' id field. Properties only store and return their fields, so serialization and the code that uses
' these classes decide the meaning and any order.
Imports Microsoft.VisualBasic
Imports System
Imports System.Xml

Namespace Designer
	''' <summary>
	''' DesignerCategory("code") makes Visual Studio open this class in the code editor rather than
	''' a designer surface.
	''' </summary>
	<Serializable(), _
	 System.ComponentModel.DesignerCategory("code"), _
	 System.CodeDom.Compiler.GeneratedCode("xsd", "2.0.50727.42")> _
	Public Class QueryType

		Private leftQueryContentField As QueryContentType

		Private rightQueryContentField As QueryContentType

		Private foreignKeyNameField As String

		Public Sub New()
			MyBase.New()
			' ForeignKeyName starts as an empty string rather than Nothing, so reading it before
			' assignment never yields Nothing, unlike the other string properties here.
			Me.foreignKeyNameField = ""
		End Sub

		Public Property LeftQueryContent() As QueryContentType
			Get
				Return Me.leftQueryContentField
			End Get
			Set(ByVal value As QueryContentType)
				Me.leftQueryContentField = value
			End Set
		End Property

		Public Property RightQueryContent() As QueryContentType
			Get
				Return Me.rightQueryContentField
			End Get
			Set(ByVal value As QueryContentType)
				Me.rightQueryContentField = value
			End Set
		End Property

		Public Property ForeignKeyName() As String
			Get
				Return Me.foreignKeyNameField
			End Get
			Set(ByVal value As String)
				Me.foreignKeyNameField = value
			End Set
		End Property
	End Class

	<Serializable(), _
	 System.ComponentModel.DesignerCategory("code"), _
	 System.CodeDom.Compiler.GeneratedCode("xsd", "2.0.50727.42")> _
	Public Class JoinsListType

		Private joinField() As JoinType

		Private tableToJoinField As String

		Private tableToJoinAliasField As String

		Public Sub New()
			MyBase.New()
		End Sub

		''' <summary>
		''' XmlElement("Join") makes XmlSerializer write each array item as a sibling Join element
		''' with no wrapping container element, and a Nothing array writes no Join elements at all.
		''' </summary>
		<System.Xml.Serialization.XmlElement("Join")> _
		Public Property Join() As JoinType()
			Get
				Return Me.joinField
			End Get
			Set(ByVal value As JoinType())
				Me.joinField = value
			End Set
		End Property

		Public Property TableToJoin() As String
			Get
				Return Me.tableToJoinField
			End Get
			Set(ByVal value As String)
				Me.tableToJoinField = value
			End Set
		End Property

		Public Property TableToJoinAlias() As String
			Get
				Return Me.tableToJoinAliasField
			End Get
			Set(ByVal value As String)
				Me.tableToJoinAliasField = value
			End Set
		End Property
	End Class

	<Serializable(), _
	 System.ComponentModel.DesignerCategory("code"), _
	 System.CodeDom.Compiler.GeneratedCode("xsd", "2.0.50727.42")> _
	Public Class ParentControl

		Private parentControlNameField As String

		Private parentIdFieldField As String

		Public Sub New()
			MyBase.New()
		End Sub

		Public Property ParentControlName() As String
			Get
				Return Me.parentControlNameField
			End Get
			Set(ByVal value As String)
				Me.parentControlNameField = value
			End Set
		End Property

		Public Property ParentIdField() As String
			Get
				Return Me.parentIdFieldField
			End Get
			Set(ByVal value As String)
				Me.parentIdFieldField = value
			End Set
		End Property
	End Class
End Namespace
