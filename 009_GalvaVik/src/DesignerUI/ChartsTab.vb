Option Strict Off
Option Explicit On

Namespace DesignerUI
Partial Friend Class ChartsTab

    Inherits Global.GalvaVik.BaseToolBoxTab

#Region "Drag and Drop"
    ''' <summary>
    ''' Specialized Datasource for drag and drop operations
    ''' </summary>
    Partial Private Class TreeObject

        Inherits DragNDropObject

        ''' <summary>
        ''' pl and pl.TargetTable must not be Nothing, because the table names are read from them.
        ''' </summary>
        Public Sub New(ByVal pl As BlockEditor.ChartsPayload, Optional ByVal canDrop As Boolean = False)
            _pPayload = pl
            _canDrop = canDrop
            _toTableName = pl.TargetTable.TableName
            _tablesCodeName = pl.TargetTable.TableCodeName
            _targetField = pl.TargetField
            ' The display name is the table code name followed by the field, e.g. "Orders" +
            ' "Total" gives "OrdersTotal".
            _name = _tablesCodeName + _targetField
        End Sub

        ''' <summary>
        ''' Initializes pPayload from parameters
        ''' </summary>
        ''' <param name="fromField">Origin field</param>
        ''' <param name="fromTable">Origin table of the field</param>
        ''' <param name="toTable">Target table</param>
        ''' <param name="toField">Field in toTable</param>
        ''' <param name="canDrop">True if the tree object can be dropped</param>
        ''' <remarks>
        ''' Wraps the parameters in a Payload.
        ''' </remarks>
        Public Sub New(ByVal joinList As List(Of BlockEditor.Join), ByVal toField As String, ByVal toTable As GalvaVik.Designer.SchemaManagement.XmlTableDefinition, ByVal fromField As String, ByVal fromTable As GalvaVik.Designer.SchemaManagement.XmlTableDefinition, ByVal action As BlockEditor.SumsAndCountsPayload.Actions, Optional ByVal canDrop As Boolean = False)
            _canDrop = canDrop
            _toTableName = toTable.TableName
            _tablesCodeName = toTable.TableCodeName
            _targetField = toField
            _pPayload = New BlockEditor.ChartsPayload()
            ' A Nothing join list leaves the new payload's Joins as created.
            If (joinList IsNot Nothing) Then
                _pPayload.Joins.Add(joinList)
            End If

            _pPayload.TargetField = toField
            _pPayload.TargetTable = toTable

            _pPayload.FromField = fromField
            _pPayload.FromTable = fromTable

            _pPayload.Action = action
            _name = _tablesCodeName + _targetField
        End Sub

        ''' <summary>
        ''' Name-only item: it can always be dropped, and it has no payload, table or field.
        ''' </summary>
        Sub New(ByVal name As String)
            _name = name
            _canDrop = True
        End Sub

        Friend Property Name() As String
            Get
                Return _name
            End Get
            Set(ByVal Value As String)
                _name = Value
            End Set
        End Property

        Public Overrides ReadOnly Property Names() As String()
            Get
                Return New String() {_name}
            End Get
        End Property

        ''' <summary>
        ''' sectionName is not consulted; the answer is fixed when the item is built.
        ''' </summary>
        Public Overrides Function CanDrop(ByVal sectionName As Designer.RowSectionType) As Boolean
            Return _canDrop
        End Function

        ''' <summary>
        ''' Returns "Charts"
        ''' </summary>
        Public Overrides ReadOnly Property ObjectType() As String
            Get
                Return "Charts"
            End Get
        End Property

        ''' <summary>
        ''' Returns a blank gen tag
        ''' </summary>
        Public Overrides ReadOnly Property GetGenTagPrototype() As String()
            Get
                ' Callers always get a one-element array, never Nothing.
                Dim blankGenTag As String = ""
                Return New String() {blankGenTag}
            End Get
        End Property

        ''' <summary>
        ''' Contains the name of the destination table
        ''' </summary>
        ''' <returns>The name of the destination table</returns>
        Public Overrides ReadOnly Property TableName() As String
            Get
                Return _toTableName
            End Get
        End Property

        ''' <summary>
        ''' Not needed for Charts, returns Nothing
        ''' </summary>
        Public Overrides ReadOnly Property TableAliasName() As String
            Get
                Return Nothing
            End Get
        End Property

        Friend _pPayload As BlockEditor.ChartsPayload = Nothing

        Friend Property pPayload() As BlockEditor.ChartsPayload
            Get
                Return _pPayload
            End Get
            Set(ByVal Value As BlockEditor.ChartsPayload)
                _pPayload = Value
            End Set
        End Property

        Public Overrides ReadOnly Property FieldName() As String
            Get
                Return _targetField
            End Get
        End Property
        Private _name As String
        Private _canDrop As Boolean
        Private _toTableName As String
        Private _tablesCodeName As String
        Private _targetField As String
        Private _panelType As String
        Private _fk As GalvaVik.Designer.SchemaManagement.ForeignKey
        Friend Property FK() As GalvaVik.Designer.SchemaManagement.ForeignKey
            Get
                Return _fk
            End Get
            Set(ByVal Value As GalvaVik.Designer.SchemaManagement.ForeignKey)
                _fk = Value
            End Set
        End Property

        Friend ReadOnly Property PanelType() As String
            Get
                Return _panelType
            End Get
        End Property

        'To clone deep copy the payload object
        Friend Function Clone() As ChartsTab.TreeObject
            ' Only the payload copy, the drop flag and the name carry over. Name is set afterwards
            ' so a renamed item keeps its name rather than the one rebuilt from the payload.
            Dim newTreeObject As New ChartsTab.TreeObject(_pPayload.Clone, _canDrop)
            newTreeObject.Name = Name
            Return newTreeObject
        End Function
    End Class
#End Region


End Class
End Namespace
