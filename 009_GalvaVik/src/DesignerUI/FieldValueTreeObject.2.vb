#Region "Imports namespaces"

Imports GalvaVik.Designer
Imports GalvaVik.Designer.SchemaManagement
#End Region
Namespace DesignerUI

	''' <summary>
	''' A tree node that represents a field value
	''' </summary>
	''' <remarks>
	''' </remarks>
	Friend Class FieldValueTreeObject
		Inherits DragNDropObject


		Public Sub New(ByVal name As String, ByVal fieldName As String, ByVal canDrop As Boolean, ByVal panelType As String)
			Me._fieldName = fieldName
			' A blank or whitespace-only name falls back to deriving the name from the field name.
			If name Is Nothing OrElse name.Trim() = "" Then
				Me._name = PanelBuilder.GetFieldValueName(Me.FieldName)
			Else
				Me._name = PanelBuilder.GetFieldValueName(name)
			End If

			' Add an increment number at the end if resulting name is a reserved name.
			'
			Dim count As Int32 = 1
			' A reserved result is replaced by the raw fieldName plus a counter starting at 1, not
			' by the derived form. For example, fieldName "Order" tries "Order1", then "Order2",
			' and so on. The loop ends only when IsReserved returns false.
			Dim tempName As String = fieldName
			While ReservedWords.Instance.IsReserved(Me._name)
				Me._name = tempName + count.ToString()
				count += 1
			End While
			_canDrop = canDrop
			_panelType = panelType
		End Sub


		''' <summary>
		''' Name of the treenode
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

		Public Overrides Function CanDrop(ByVal sectionName As Designer.RowSectionType) As Boolean
			' Requires a current design page whose block editor has a data layout. In a form
			' layout the item-template test comes from the blank panel, otherwise from the
			' section.
			Dim dl As DataLayout = Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CurrentDataLayout
			Dim inItemTemplate As Boolean

			If dl.Type = LayoutType.FormLayout Then
				inItemTemplate = DesignAndPreviewPage.GetInsideItemTemplateForBlankPanel()
			Else
				inItemTemplate = Main.MainForm.Instance.CurrentDesignAndPreviewPage.GetInsideitemTemplateOfCurrentLayout(sectionName)

			End If

			' Table panels accept a field value only inside the item template. Record and other
			' panels depend on _canDrop alone.
			If PanelTemplateManager.IsRecordPanel(_panelType) Then 'Puting in record panel
				Return _canDrop
			ElseIf PanelTemplateManager.IsTablePanel(_panelType) Then 'Puting in table panel
				Return inItemTemplate AndAlso _canDrop
			Else
				Return _canDrop
			End If

		End Function

		Public Overrides ReadOnly Property ObjectType() As String
			Get
				Return "FieldValue"
			End Get
		End Property

		Public Overrides ReadOnly Property GetGenTagPrototype() As String()
			Get
                Return New String() {"<GEN:FIELDVALUE NAME=""" & Me._name & """ />"}
			End Get
		End Property
		''' <summary>
		''' Name of the field
		''' </summary>
		''' <value></value>
		''' <remarks>
		''' </remarks>
		Public Overrides ReadOnly Property FieldName() As String
			Get
				Return Me._fieldName
			End Get
		End Property
		''' <summary>
		''' Databasetable of the field
		''' </summary>
		''' <value></value>
		''' <remarks>
		''' </remarks>
		Friend Property DatabaseTable() As DatabaseTable
			Get
				Return _databaseTable
			End Get
			Set(ByVal Value As DatabaseTable)
				_databaseTable = Value
			End Set
		End Property

		Friend Property PanelType() As String
			Get
				Return _panelType
			End Get
			Set(ByVal value As String)
				_panelType = value
			End Set
		End Property
		''' <summary>
		''' DatabaseTable must be set before TableName or TableAliasName is read.
		''' </summary>
		Public Overrides ReadOnly Property TableName() As String
			Get
				Return _databaseTable.TableName
			End Get
		End Property
		Public Overrides ReadOnly Property TableAliasName() As String
			Get
				Return _databaseTable.TableAlias
			End Get
		End Property
		''' <summary>
		''' Clone itself
		''' </summary>
		''' <returns></returns>
		''' <remarks></remarks>
		Friend Function Clone() As FieldValueTreeObject
			Dim fieldValue As FieldValueTreeObject = New FieldValueTreeObject(Me.Name, Me.FieldName, _canDrop, _panelType)
			fieldValue._databaseTable = Me._databaseTable
			' The constructor may append a counter, so _name is copied afterwards to keep the
			' exact name.
			fieldValue._name = Me._name
			Return fieldValue
		End Function

		''' <summary>
		''' Name of the node
		''' </summary>
		''' <remarks></remarks>
		Private _name As String
		''' <summary>
		''' Field name represented by the field value tree node
		''' </summary>
		''' <remarks></remarks>
		Private _fieldName As String
		''' <summary>
		''' Table of the field value represented by this node
		''' </summary>
		''' <remarks></remarks>
		Private _databaseTable As DatabaseTable
		''' <summary>
		''' Panel Type
		''' </summary>
		''' <remarks></remarks>
		Private _panelType As String
	End Class

End Namespace
