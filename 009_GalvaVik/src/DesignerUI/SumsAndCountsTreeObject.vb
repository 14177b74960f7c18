' Represents a sum, count or similar aggregate as a draggable designer item, backed by a
' SumsAndCountsPayload that records the target table, field, action and joins. One constructor
' wraps an existing payload; the other builds a new payload from a join list, field, action and
' table definition. Both copy the table name, code name and field out of their inputs, so
' TableName and FieldName are answered without going through the payload. The item is emitted as a
' LITERAL tag named after the aggregate, and Clone copies it through the payload's own Clone.
Imports GalvaVik.DesignerUI.Main
Imports GalvaVik.Designer


Namespace DesignerUI
    Friend Class SumsAndCountsTreeObject
        Inherits DragNDropObject

#Region "Constructor"

        ''' <summary>
        ''' pl and its TargetTable are used at once, so both must be set before this constructor is
        ''' called.
        ''' </summary>
        Public Sub New(ByVal pl As BlockEditor.SumsAndCountsPayload, ByVal panelType As String, Optional ByVal canDrop As Boolean = False)
            Me._pPayload = pl
            _canDrop = canDrop

            Me._tableName = pl.TargetTable.TableName
            Me._tablesCodeName = pl.TargetTable.TableCodeName
            Me._targetField = pl.TargetField
            Me._panelType = panelType

            ' The name joins table code name, field and action string. For example, code name
            ' Orders, field Amount and an action whose string is Sum give OrdersAmountSum.
            Me._name = Me._tablesCodeName & Me._targetField & BlockEditor.SumsAndCountsPayload.GetActionString(pl.Action)

        End Sub

        Public Sub New(ByVal joinList As List(Of BlockEditor.Join), ByVal field As String, ByVal action As BlockEditor.SumsAndCountsPayload.Actions, ByVal table As SchemaManagement.XmlTableDefinition, ByVal panelType As String, Optional ByVal canDrop As Boolean = False)
            _canDrop = canDrop

            Me._tableName = table.TableName
            Me._tablesCodeName = table.TableCodeName
            Me._targetField = field
            ' The payload is built here, with the joins added before the target field and table
            ' are set. Its name comes from CommonUtils.GetControlName rather than from the
            ' concatenation the payload constructor uses.
            _pPayload = New BlockEditor.SumsAndCountsPayload()
            _pPayload.Action = action
            _pPayload.AddJoinList(joinList)

            _pPayload.TargetField = field
            _pPayload.TargetTable = table

            Me._panelType = panelType

            Me._name = CommonUtils.GetControlName(_pPayload)

        End Sub

#End Region

#Region "Properties"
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
                Return New String() {Me._name}
            End Get
        End Property

        Public Overrides Function CanDrop(ByVal sectionName As RowSectionType) As Boolean
            ' The design page and its layout are read from MainForm first, so a design page must
            ' be open when this runs.
            Dim mf As MainForm = Main.MainForm.Instance
            Dim daPage As DesignAndPreviewPage = mf.CurrentDesignAndPreviewPage
            Dim dl As Designer.DataLayout = daPage.blockEditor.CurrentDataLayout
            Dim isInsideTemplateForBlankPanel As Boolean
            If dl.Type = LayoutType.BlankPanel Then
                isInsideTemplateForBlankPanel = DesignAndPreviewPage.GetInsideItemTemplateForBlankPanel()
            Else
                isInsideTemplateForBlankPanel = (daPage.GetInsideitemTemplateOfCurrentLayout(sectionName))
            End If

            ' Record panels and table panels both return _canDrop. Any other panel type falls
            ' through to the Boolean default, False.
            If PanelTemplateManager.IsRecordPanel(_panelType) Then
                Return Me._canDrop
            ElseIf PanelTemplateManager.IsTablePanel(_panelType) Then
                Return Me._canDrop
            End If
        End Function

        Public Overrides ReadOnly Property ObjectType() As String
            Get
                Return "Reporting"
            End Get
        End Property

        Public Overrides ReadOnly Property GetGenTagPrototype() As String()
            Get
                Return New String() {"<GEN:LITERAL NAME=""" + Me._name + """/>"}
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

        Public Property Payload() As BlockEditor.SumsAndCountsPayload
            Get
                Return Me._pPayload
            End Get
            Set(ByVal value As BlockEditor.SumsAndCountsPayload)
                Me._pPayload = value
            End Set
        End Property


        Public Overrides ReadOnly Property FieldName() As String
            Get
                Return Me._targetField
            End Get
        End Property

        ''' <summary>
        ''' Neither constructor fills this; it is set only through the property.
        ''' </summary>
        Friend Property FK() As Designer.SchemaManagement.ForeignKey
            Get
                Return Me._fk
            End Get
            Set(ByVal Value As Designer.SchemaManagement.ForeignKey)
                Me._fk = Value
            End Set
        End Property

        Friend ReadOnly Property PanelType() As String
            Get
                Return Me._panelType
            End Get
        End Property

        Friend Function Clone() As SumsAndCountsTreeObject
            ' The payload constructor builds the name again by concatenation. Name is then reset
            ' so the copy keeps the source's name, including one produced by GetControlName.
            Dim sumsCountsTreeObj As New SumsAndCountsTreeObject(_pPayload.Clone(), _panelType, Me._canDrop)
            sumsCountsTreeObj.Name = Me.Name
            Return sumsCountsTreeObj
        End Function

#End Region

#Region "Private Variables"
        Private _pPayload As BlockEditor.SumsAndCountsPayload = Nothing
#End Region
    End Class
End Namespace
