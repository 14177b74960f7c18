' A designer tree node for a field's label that is dragged onto a panel and dropped as a
' <GEN:FIELDLABEL NAME="..." /> tag. The constructor derives the node name from the given name or,
' if that is blank, from the field name, then steps past reserved words; TableName and
' TableAliasName read from DatabaseTable, which must be set first.
#Region "Imports namespaces"

Imports GalvaVik.Designer
Imports GalvaVik.Designer.SchemaManagement
#End Region
Namespace DesignerUI

	''' <summary>
	''' A tree node represents a label name
	''' </summary>
	''' <remarks>
	''' </remarks>
	Friend Class FieldLabelTreeObject
		Inherits DragNDropObject

		Public Sub New(ByVal name As String, ByVal fieldName As String, ByVal canDrop As Boolean)
			Me._fieldName = fieldName
			' A blank or whitespace name falls back to FieldName, which itself turns a blank field
			' name into the literal text FieldName.
			If name Is Nothing OrElse name.Trim() = "" Then
				Me._name = PanelBuilder.GetFieldLabelName(Me.FieldName)
			Else
				Me._name = PanelBuilder.GetFieldLabelName(name)
			End If

			' Add an increment number at the end if resulting name is a reserved name.
			'
			Dim count As Int32 = 1
			' Replacements are built from the raw fieldName argument, not from the PanelBuilder
			' result: with a reserved name and field Order, the loop tries Order1, then Order2,
			' and so on until one is not reserved.
			Dim tempName As String = fieldName
			While ReservedWords.Instance.IsReserved(Me._name)
				Me._name = tempName + count.ToString()
				count += 1
			End While
			_canDrop = canDrop
		End Sub


		''' <summary>
		''' Name of the tree node
		''' </summary>
		''' <value></value>
		''' <remarks>
		''' </remarks>
		Friend Property Name() As String
			Get
				Return Me._name
			End Get

			Set(ByVal Value As String)
				Me._name = Value
			End Set
		End Property

		Public Overrides ReadOnly Property Names() As String()
			Get
				Return New String() {_name}
			End Get
		End Property

		''' <summary>
		''' The section is ignored, so the answer is fixed when the node is built.
		''' </summary>
		Public Overrides Function CanDrop(ByVal sectionName As Designer.RowSectionType) As Boolean
			Return _canDrop
		End Function
		Public Overrides ReadOnly Property ObjectType() As String
			Get
				Return "FieldLabel"
			End Get
		End Property

		''' <summary>
		''' Name of the field
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Overrides ReadOnly Property FieldName() As String
			Get
				Dim fName As String = If(Me._fieldName Is Nothing OrElse Me._fieldName.Trim() = "", "FieldName", Me._fieldName)
				Return fName
			End Get
		End Property
		Friend Property DatabaseTable() As DatabaseTable
			Get
				Return _databaseTable
			End Get
			Set(ByVal Value As DatabaseTable)
				_databaseTable = Value
			End Set
		End Property
		Public Overrides ReadOnly Property TableName() As String
			Get
				' Throws if DatabaseTable has not been set.
				Return _databaseTable.TableName
			End Get
		End Property
		Public Overrides ReadOnly Property TableAliasName() As String
			Get
				Return _databaseTable.TableAlias
			End Get
		End Property
		Public Overrides ReadOnly Property GetGenTagPrototype() As String()
			Get
                Return New String() {"<GEN:FIELDLABEL NAME=" & """" & Me._name & """ />"}
			End Get
		End Property
		''' <summary>
		''' clone itself 
		''' </summary>
		''' <returns></returns>
		''' <remarks></remarks>
		Friend Function Clone() As FieldLabelTreeObject
			' The constructor rewrites the name passed to it, so _name is copied afterwards to
			' keep the clone's name identical; a blank field name reaches the clone as FieldName.
			Dim fieldLabel As FieldLabelTreeObject = New FieldLabelTreeObject(Me.Name, Me.FieldName, _canDrop)
			fieldLabel._databaseTable = Me._databaseTable
			fieldLabel._name = Me._name
			Return fieldLabel
		End Function

		''' <summary>
		''' clones itself with a new name
		''' </summary>
		''' <param name="newName"></param>
		''' <returns></returns>
		''' <remarks></remarks>
		Friend Function CloneWithName(ByVal newName As String) As FieldLabelTreeObject
			' newName passes through the constructor's renaming and reserved-word loop but is then
			' assigned as given, so the clone carries newName unchanged even if it is reserved.
			Dim fieldLabel As FieldLabelTreeObject = New FieldLabelTreeObject(newName, Me.FieldName, _canDrop)
			fieldLabel._databaseTable = Me._databaseTable
			fieldLabel._name = newName
			Return fieldLabel
		End Function

		Private _name As String
		Private _fieldName As String
		Private _databaseTable As DatabaseTable
	End Class


End Namespace
