' A designer tree node for a third-party control, holding the markup to insert, the file it came
' from and an associated CodeBlock. Unlike the other tree objects, it returns its stored HTML as
' the drop prototype instead of building a GEN tag, and it refuses drops inside an item template.
#Region "Imports namespaces"

Imports GalvaVik.Designer
Imports ComponentFactory.Krypton.Toolkit
Imports DevComponents.DotNetBar

Imports BaseClasses.Utils
Imports GalvaVik.Designer.Xsl
Imports XslCompiledTransform = System.Xml.Xsl.XslCompiledTransform
Imports System.Xml.Xsl
Imports System.Xml
Imports System.IO
#End Region

Namespace DesignerUI

	Class ThirdPartyTreeObject
		Inherits DragNDropObject

		Public Sub New(ByVal controlName As String, ByVal fileInfo As FileInfo, ByVal html As String, ByVal canDrop As Boolean, ByVal codeBlock As CodeBlock, ByVal thirdPartyObjectType As String)
			Me._name = controlName
			Me._html = html
			Me._fileInfo = fileInfo
			Me._canDrop = canDrop
			Me._ThirdPartyobjectType = thirdPartyObjectType
			Me._codeBlock = codeBlock
		End Sub

		Friend Property Name() As String
			Get
				Return Me._name
			End Get

			Set(ByVal Value As String)
				Me._name = Value
			End Set
		End Property

		''' <summary>
		''' Changing HTML after construction changes the prototype returned by GetGenTagPrototype.
		''' </summary>
		Friend Property HTML() As String
			Get
				Return Me._html
			End Get

			Set(ByVal Value As String)
				Me._html = Value
			End Set
		End Property

		''' <summary>
		''' The inside_item_template section rejects the drop regardless of the flag; every other
		''' section uses the constructor's canDrop.
		''' </summary>
		Public Overrides Function CanDrop(ByVal sectionName As Designer.RowSectionType) As Boolean
			Select Case (sectionName)
				Case RowSectionType.inside_item_template
					Return False
			End Select

			Return _canDrop
        End Function

		Public Overrides ReadOnly Property Names() As String()
			Get
				Return New String() {_name}
			End Get
		End Property

		Public Overrides ReadOnly Property FieldName() As String
			Get
				Return Nothing
			End Get
		End Property

		Friend ReadOnly Property FileInfo() As FileInfo
			Get
				Return _fileInfo
			End Get
		End Property

		Public Overrides ReadOnly Property ObjectType() As String
			Get
				Return "ThirdParty"
			End Get
		End Property

		Public Overrides ReadOnly Property GetGenTagPrototype() As String()
			Get
				' Returns the stored markup as given, so whatever HTML was set through the
				' constructor or the HTML property is what gets inserted.
				Return New String() {_html}
			End Get
		End Property

		Public Overrides ReadOnly Property TableName() As String
			Get
				Return Me._tableName
			End Get
		End Property
        ''' <remarks>Only giving back name and not qualifiying it with locktype is in the thirdpartyselector panel</remarks>
		Public Overrides ReadOnly Property TableAliasName() As String
			Get
				Return Nothing
			End Get
		End Property

		Friend Function Clone() As ThirdPartyTreeObject
			' The new node receives the same FileInfo object and the same field values.
			Dim thirdPartyTreeObject As ThirdPartyTreeObject = New ThirdPartyTreeObject(Me._name, Me._fileInfo, Me._html, Me._canDrop, Me._codeBlock, Me._ThirdPartyobjectType)
			Return thirdPartyTreeObject
		End Function

		Friend ReadOnly Property ThirdPartyObjectType() As String
			Get
				Return Me._ThirdPartyobjectType
			End Get
		End Property
		Friend Property CodeBlock() As CodeBlock
			Get
				Return Me._codeBlock
			End Get
			Set(ByVal value As CodeBlock)
				Me._codeBlock = value
			End Set
		End Property

		Private _name As String
		Private _html As String = ""
		Private _canDrop As Boolean
		''' <summary>
		''' The constructor overwrites this initial value with the caller's argument, Nothing
		''' included.
		''' </summary>
		Private _ThirdPartyobjectType As String = "ThirdParty"
		Private _fileInfo As FileInfo
		Private _codeBlock As CodeBlock
	End Class

End Namespace
