' A designer tree node for an aggregate value over a table field, described by a
' SumsAndCountsPayload and dropped as a <GEN:LITERAL NAME="..."/> tag. It is built either from an
' existing payload or from a join list, field, action and table, from which it assembles a new
' payload; the two constructors name the node differently. Clone passes a clone of the payload to
' the first constructor and then restores the current name.
#Region "Imports namespaces"

Imports GalvaVik.Designer
Imports GalvaVik.Designer.SchemaManagement
#End Region

Namespace DesignerUI
	Friend Class SumsAndCountsTreeObject
		Inherits DragNDropObject


		''' <summary>
		''' pl and its TargetTable must not be Nothing. The name joins table code name, field and
		''' action text, so Orders, Total and an action string of Sum give OrdersTotalSum.
		''' </summary>
		Public Sub New(ByVal pl As BlockEditor.SumsAndCountsPayload, ByVal panelType As String, Optional ByVal canDrop As Boolean = False)
			Me._pPayload = pl
			Me._canDrop = canDrop
			Me._tableName = pl.TargetTable.TableName
			Me._tablesCodeName = pl.TargetTable.TableCodeName
			Me._targetField = pl.TargetField
			_panelType = panelType
			Me._name = _tablesCodeName & _targetField & BlockEditor.SumsAndCountsPayload.GetActionString(pl.Action)

		End Sub
		Public Sub New(ByVal joinList As List(Of BlockEditor.Join), ByVal field As String, ByVal action As BlockEditor.SumsAndCountsPayload.Actions, ByVal table As Designer.SchemaManagement.XmlTableDefinition, ByVal panelType As String, Optional ByVal canDrop As Boolean = False)
			_canDrop = canDrop
			Me._tableName = table.TableName
			Me._tablesCodeName = table.TableCodeName
			Me._targetField = field
			' The payload is assembled from the same parts that fill the fields, so Payload,
			' FieldName and TableName agree; the name comes from CommonUtils.GetControlName of
			' that payload rather than from the concatenation used by the other constructor.
			Me._pPayload = New BlockEditor.SumsAndCountsPayload
			_pPayload.Action = action
			_pPayload.AddJoinList(joinList)
			_pPayload.TargetField = field
			_pPayload.TargetTable = table
			_panelType = panelType
			Me._name = Designer.CommonUtils.GetControlName(_pPayload)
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

        ''' <summary>
        ''' Returns the column names for generating the Aliased source name in the databinding.
        ''' </summary>
        ''' <value></value>
        ''' <remarks>Currently used in the sumsandcounts treenodes</remarks>
		Public Overrides ReadOnly Property Names() As String()
			Get
				Return New String() {_name}
			End Get
		End Property
		Public Overrides Function CanDrop(ByVal sectionName As Designer.RowSectionType) As Boolean

			' The current layout is read from the main form, so this throws when no design page or
			' layout is current; whatever the panel type, the value returned is the constructor's
			' canDrop flag.
			Dim dl As DataLayout = Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CurrentDataLayout
			Dim inItemTemplate As Boolean

			If dl.Type = LayoutType.FormLayout Then
				inItemTemplate = DesignAndPreviewPage.GetInsideItemTemplateForBlankPanel()
			Else
				inItemTemplate = Main.MainForm.Instance.CurrentDesignAndPreviewPage.GetInsideitemTemplateOfCurrentLayout(sectionName)

			End If

			If PanelTemplateManager.IsRecordPanel(_panelType) Then 'Puting in record panel
				Return _canDrop
			ElseIf PanelTemplateManager.IsTablePanel(_panelType) Then 'Puting in table panel
				Return _canDrop
			Else
				Return _canDrop
			End If

		End Function
		Public Overrides ReadOnly Property ObjectType() As String
			Get
				Return "Reporting"
			End Get
		End Property

		Public Overrides ReadOnly Property GetGenTagPrototype() As String()
			Get
                ' The aggregate is emitted as a LITERAL tag named after the node.
                Dim genTag As String = "<GEN:LITERAL NAME=""" & _name & """/>"
                Return New String() {genTag}
			End Get
		End Property

		Public Overrides ReadOnly Property TableName() As String
			Get
				Return Me._tableName
			End Get
		End Property
		Public Overrides ReadOnly Property TableAliasName() As String
			Get
				Return Nothing
			End Get
		End Property
        ''' <summary>
        ''' Payload is used in the SumsAndCounts selector panel
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
		Public Property Payload() As BlockEditor.SumsAndCountsPayload
			Set(ByVal value As BlockEditor.SumsAndCountsPayload)
				Me._pPayload = value
			End Set
			Get
				Return Me._pPayload
			End Get
		End Property
		Public Overrides ReadOnly Property FieldName() As String
			Get
				Return _targetField
			End Get
		End Property

        ''' <summary>
        ''' Uses for sumsandcounts datastore table for FK
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
		Friend Property FK() As Designer.SchemaManagement.ForeignKey
			Get
				Return Me._fk
			End Get
			Set(ByVal value As Designer.SchemaManagement.ForeignKey)
				Me._fk = value
			End Set

		End Property

		''' <summary>
		''' Set only through the constructors.
		''' </summary>
		Friend ReadOnly Property PanelType() As String
			Get
				Return Me._panelType
			End Get
		End Property

		Friend Function Clone() As SumsAndCountsTreeObject
			' The payload's own Clone is passed in, and the first constructor rebuilds the name
			' from it, so Name is copied afterwards to keep a renamed node's name.
			Dim sumnandcounttree As SumsAndCountsTreeObject = New SumsAndCountsTreeObject(Me._pPayload.Clone(), _panelType, Me._canDrop)
			sumnandcounttree.Name = Me.Name
			Return sumnandcounttree
		End Function

        ''' <summary>
        ''' Name of the object
        ''' </summary>
        ''' <remarks></remarks>
		Private _name As String
		Private _pPayload As BlockEditor.SumsAndCountsPayload = Nothing
		Private _fk As Designer.SchemaManagement.ForeignKey
		Private _targetField As String
		Private _panelType As String
	End Class

End Namespace
