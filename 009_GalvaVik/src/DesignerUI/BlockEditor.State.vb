Imports BaseClasses.Configuration
Imports GalvaVik.Designer
Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.DesignerUI.Main

Namespace DesignerUI
''' <summary>
''' What the block editor is editing: the layout and panel RefreshBlockEditor was given, the
''' component definition of the page open in the designer, and the table, connection, columns and
''' tables InitializeDBConnections and InitializeDBTablesAndFields read for that panel.
''' </summary>
Partial Friend Class BlockEditor

    Friend Property CurrentDataLayout() As DataLayout
    Friend Property CurrentPanelName() As String
    ''' <summary>The table of the current layout (GetLayoutTableName).</summary>
    Friend Property CurLayoutTable() As String
    Friend Property CurrentDBConnection() As DatabaseConnection
    Friend Property SchemaManager() As SchemaManager
    Friend Property TableDefinition() As XmlTableDefinition
    ''' <summary>The layout table whose tables and columns InitializeDBTablesAndFields read.</summary>
    Friend Property IncomingTableName() As String
    ''' <summary>The query of a virtual layout table, read when a clone is validated in the property sheet.</summary>
    Friend Property QueryDef() As Cdf.ComponentDefinitionTypes.QueryDefinition
    ''' <summary>The query name when the layout table is a virtual table (IncomingTableWasVirtual).</summary>
    Friend Property QueryName() As String
    Friend Property IncomingTableWasVirtual() As Boolean
    Friend Property VPKColumns() As ArrayList
    Friend Property ColumnDefs() As ArrayList
    Friend Property DBTables() As Hashtable

    ''' <summary>The tab page last selected, kept across block editors (RefreshTabs reads it).</summary>
    Friend Shared ReadOnly Property SelectedTabPageName() As String
        Get
            Return _selectedTabPageName
        End Get
    End Property

    ''' <summary>The component definition of the page open in the designer.</summary>
    Friend ReadOnly Property CompDef() As Cdf.ComponentDefinition
        Get
            Return MainForm.Instance.CurrentStateManager.CDF
        End Get
    End Property

    ''' <summary>Upper-cased names already used on the page (RefreshBlockEditor fills it).</summary>
    Friend ReadOnly Property MasterDict() As Hashtable
        Get
            Return masterDictionary
        End Get
    End Property

    Friend ReadOnly Property DataSourceTab() As DataSourceTab
        Get
            Return _CurrentDataSourceTab
        End Get
    End Property

    Friend ReadOnly Property FormulaTab() As FormulaTabInPagesTab
        Get
            Return _CurrentFormulaTab
        End Get
    End Property

    Friend ReadOnly Property DataGridEditor() As GalvaVik.Designer.CustomDataGrid.DataGridEditor
        Get
            Return DataGridEditor1
        End Get
    End Property

    ''' <summary>The device size of the page being edited, as its definition file (or its master) states it.</summary>
    Friend Function DeviceSize() As Cdf.Constants.DeviceSizeEnum
        Return CommonUtils.GetDeviceSizeFromFilePath(MainForm.Instance.CurrentStateManager.XMLFilePath)
    End Function

    ''' <summary>A layout made for a device other than the desktop.</summary>
    Friend Function IsMobileLayout() As Boolean
        Return DeviceSize() <> Cdf.Constants.DeviceSizeEnum.Large
    End Function

    ''' <summary>
    ''' Shows a layout afresh: the previous state is dropped, so the grid and tabs are rebuilt, and
    ''' a given tab page becomes the one to select.
    ''' </summary>
    Friend Sub InitializaBloCkEditor(ByVal dL As DataLayout, ByVal position As GalvaVik.Designer.CustomDataGrid.Position, _
                                     ByVal tabPageName As String, Optional ByVal forceInit As Boolean = False)
        ResetBlockEditor()
        If Not String.IsNullOrEmpty(tabPageName) Then
            _selectedTabPageName = tabPageName
        End If
        RefreshBlockEditor(dL, position, forceInit)
    End Sub

End Class
End Namespace
