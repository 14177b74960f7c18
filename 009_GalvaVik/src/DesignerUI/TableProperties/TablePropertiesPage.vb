' Shows and edits, in a property grid, the settings of whichever database node is selected in the
' designer tree: a field, table, query, view or connection. The constructor builds the display tab
' and the grid objects and calls RefreshContents; entity-change events set a force-refresh flag
' that RefreshContents or the VisibleChanged handler acts on. InitializeTableDefinition turns the
' selected node into Shared state (table name, connection, schema, column, foreign keys) that the
' Shared routines in the DialogCore region read, so it must run before them. Those routines check
' validation types, formats, default and permitted values, and some write the column definition
' and save the schema XML.
Imports Microsoft.Win32.Registry
Imports System.Text
Imports System.Configuration
Imports System.Runtime.InteropServices

Imports BaseClasses
Imports BaseClasses.Resources
Imports BaseClasses.Utils

Imports href.Utils
Imports GalvaVik.Designer
Imports GalvaVik.Designer.DatabaseToDotNetTypeConverter
Imports GalvaVik.Designer.CodeGenerator.ImlUtils
Imports GalvaVik.Designer.CodeGenerator
Imports GalvaVik.DesignerUI.Dialogs
Imports GalvaVik.DesignerUI.Main

Imports GalvaVik.Designer.SchemaManagement

Imports GalvaVik.DesignerUI.Page
Imports GalvaVik.DesignerUI.PageBuilder

Imports System.Web.UI.WebControls

Imports Crownwood.DotNetMagic.Controls
Imports href.Controls.PropGridEx

Namespace DesignerUI.TableProperties
Friend Class TablePropertiesPage
    Inherits System.Windows.Forms.UserControl

    '' form level variables
    Private _scmgr As SchemaManager = Nothing
    ''' <summary>
    ''' Instance table schema manager, assigned in this class only by ReloadQueryTab. LoadTabControl
    ''' reads its linked definition to report a ReLink migration, and the tab click handler reads it
    ''' to check whether a query has columns yet.
    ''' </summary>
    Private _tableInfo As TableSchemaManager = Nothing

    ''' <summary>
    ''' Drives the query-specific paths: when True the Query tab stays, LoadTabControl opens on tab
    ''' 1, the tab click handler refuses to leave tab 1 for a query without columns, and Save
    ''' reloads the display tab when tab 0 was last picked. When False, HidePanels removes the Query
    ''' tab.
    ''' </summary>
    Private _isQuery As Boolean = False

    ''' <summary>
    ''' Set by HandleEntityChange when an event affects this page and cleared at the start of each
    ''' RefreshContents that passes the Enabled check; the VisibleChanged handler refreshes only
    ''' while it is set, which is how deferred events, or events received while hidden, reach the
    ''' screen.
    ''' </summary>
    Friend _forceRefreshContents As Boolean = False
    ''' <summary>
    ''' Raised while InitializeFieldProperties fills the field grid object from the column and
    ''' lowered in its Finally block, so it is False again even when that load throws.
    ''' </summary>
    Private _ignoreNotifications As Boolean = False

    Private _column As ColumnDefinition
    Private _keysInfo As ArrayList

    ''' <summary>
    ''' Each handled case of the node-type Select in RefreshContents sets one of these True and the
    ''' other two False; the steps after that Select use IsDatabaseTable to reload the table
    ''' definition and IsDatabaseConnection to load the connection settings.
    ''' </summary>
    Private IsDatabaseField As Boolean
    Private IsDatabaseTable As Boolean
    Private IsDatabaseConnection As Boolean

    ''' <summary>
    ''' Windows message that turns repainting of a window off (wParam false) or on (true).
    ''' RefreshContents and LoadTabControl send it with 0 before rebuilding the grid and with 1 when
    ''' done; RefreshContents sends the 0 only after its early exits, so each 0 is followed by a 1.
    ''' </summary>
    Private Const WM_SETREDRAW As Integer = 11

    ''' <summary>
    ''' Declared with a Boolean wParam, so the 0 and 1 literals passed by callers arrive as false
    ''' and true.
    ''' </summary>
    <DllImport("User32.dll", EntryPoint:="SendMessage")> _
    Public Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Boolean, ByVal lParam As Integer) As Integer
    End Function

    ''' <summary>
    ''' Shared across instances. The tab click handler stores the tab the user picked here, and Save
    ''' uses it so a query's display tab is rebuilt only when tab 0 was the last one picked.
    ''' </summary>
    Friend Shared DefaultTabIndex As Integer = 0 ' the default tab to activate if the page in the same GalvaVik session as TBF data changes

    Private Shared _lastTableNotFound As String = ""

    ''' <summary>
    ''' Schema manager used by the Shared routines below. The constructor sets it, and
    ''' InitializeTableDefinition reloads it from the common schema manager whenever
    ''' refreshDatabaseProperties is True.
    ''' </summary>
    Friend Shared scmgr As SchemaManager = Nothing

    ''' <summary>
    ''' Shadows the inherited Hide member, so inside this class "hide" names this Shared flag and
    ''' not the Control method. Code here sets it True when a node type with no property grid is
    ''' met.
    ''' </summary>
    Friend Shadows Shared hide As Boolean = False

    ''' <summary>
    ''' Evaluated once when the class's Shared fields are initialized, so a later change of
    ''' MainForm.Instance is not seen through this field. InitializeTableDefinition and
    ''' ValidationTypeChanged read the tree selection through it.
    ''' </summary>
    Friend Shared mf As MainForm = MainForm.Instance

    ''' <summary>
    ''' Schema manager of the selected table. InitializeTableDefinition assigns it only in the
    ''' branch where the table has no currently linked definition; when one exists, the field keeps
    ''' its previous value.
    ''' </summary>
    Friend Shared tableInfo As TableSchemaManager = Nothing
    ''' <summary>
    ''' Starts True so the first InitializeTableDefinition reloads scmgr and empties the local
    ''' cache, then clears it; setting it True again from elsewhere repeats that reset on the next
    ''' call.
    ''' </summary>
    Friend Shared refreshDatabaseProperties As Boolean = True

    ''' <summary>
    ''' The objects the grid shows. fieldProperties points at either fp or fpWithMapField, chosen by
    ''' the Shared FieldProperties.MappedField_ReadOnly flag; tableProperties and databaseProperties
    ''' point at tp and db.
    ''' </summary>
    Friend Shared fieldProperties As FieldProperties
    Friend Shared tableProperties As TableProperties
    Friend Shared databaseProperties As DatabaseProperties

    ''' <summary>
    ''' LoadDisplayTab replaces all three with new instances each time it runs, so values held in
    ''' the previous objects are dropped when the display tab is rebuilt.
    ''' </summary>
    Friend Shared fp As FieldProperties
    Friend Shared tp As TableProperties
    Friend Shared db As DatabaseProperties

    ''' <summary>
    ''' Field object with a MappedField entry. RefreshContents blanks MappedField, then fills it
    ''' with the new display name when the column's pending schema change is a rename.
    ''' </summary>
    Friend Shared fpWithMapField As FieldPropertiesWithMappedField

    ''' <summary>
    ''' Current-selection state filled by InitializeTableDefinition: unique table name, linked
    ''' schema, foreign-key info, column definition, field name without status markers, tree node
    ''' and connection name. The Shared validation routines read these rather than taking them as
    ''' parameters.
    ''' </summary>
    Friend Shared selectedTableName As String
    Friend Shared currentSchema As XmlTableDefinition
    Friend Shared currentKeysInfo As ArrayList
    Friend Shared currentColumn As ColumnDefinition
    Friend Shared currentFieldName As String
    Friend Shared currentSelectedNode As DesignerTreeNode
    Friend Shared currentConnectionName As String

    ''' <summary>
    ''' Currently linked definition of the selected table. Save works on it directly and, when it is
    ''' Nothing, links and scans the table first to obtain one.
    ''' </summary>
    Friend Shared currentTableDefinition As XmlTableDefinition
    ''' <summary>
    ''' Table schema managers found for tables without a linked definition, matched on connection,
    ''' database and table name ignoring case. InitializeTableDefinition clears it whenever
    ''' refreshDatabaseProperties is True.
    ''' </summary>
    Private _tableInfoLocalCache As List(Of TableSchemaManager)

    ''' <summary>
    ''' Grid row labels remembered per grid object. RefreshContents and LoadDisplayTab pass them to
    ''' FindPropertyGridItem to reselect the same row after the grid object changes; a label not
    ''' found in the grid leaves the selection as it is.
    ''' </summary>
    Friend Shared _selectedFieldProperty As String
    Friend Shared _selectedTableProperty As String
    Friend Shared _selectedTablePropertyWithQuery As String
    Friend Shared _selectedDatabaseProperty As String
    Friend Shared _selectedFieldPropertyWithMappedField As String

    ''' <summary>
    ''' Plain accessors for the backing field above; nothing checks the label, so any string can be
    ''' stored and is only compared later against grid item labels.
    ''' </summary>
    Friend Shared Property SelectedFieldProperty() As String
        Get
            Return _selectedFieldProperty
        End Get
        Set(ByVal value As String)
            _selectedFieldProperty = value
        End Set
    End Property

    Friend Shared Property SelectedTableProperty() As String
        Get
            Return _selectedTableProperty
        End Get
        Set(ByVal value As String)
            _selectedTableProperty = value
        End Set
    End Property

    Friend Shared Property SelectedTablePropertyWithQuery() As String
        Get
            Return _selectedTablePropertyWithQuery
        End Get
        Set(ByVal value As String)
            _selectedTablePropertyWithQuery = value
        End Set
    End Property

    Friend Shared Property SelectedDatabaseProperty() As String
        Get
            Return _selectedDatabaseProperty
        End Get
        Set(ByVal value As String)
            _selectedDatabaseProperty = value
        End Set
    End Property

    Friend Shared Property SelectedFieldPropertyWithMappedField() As String
        Get
            Return _selectedFieldPropertyWithMappedField
        End Get
        Set(ByVal value As String)
            _selectedFieldPropertyWithMappedField = value
        End Set
    End Property

    ''-------------------------------------------------------------------------
    Friend Sub New()
        MyBase.New()

        ' This local Boolean hides the Shared tp field inside the constructor. It becomes True
        ' when nothing is selected or the selection is not a field, table, query or view (a
        ' connection node included), and then HidePanels runs after the first refresh.
        Dim tp As Boolean = False
        Dim myMainForm As MainForm = MainForm.Instance
        If IsNothing(myMainForm) Then
            tp = True
            Exit Sub
        End If

        If IsNothing(myMainForm.objTreeView) Then
            tp = True
            Exit Sub
        End If

        Dim selectedNodeCheck As DesignerTreeNode = Nothing
        If (myMainForm.objTreeView.CurrentSelectedNode Is Nothing) Then
            tp = True
        Else
            selectedNodeCheck = myMainForm.objTreeView.CurrentSelectedNode
            Select Case selectedNodeCheck.NodeType
                Case DesignerTreeNode.TreeNodeType.DatabaseField, DesignerTreeNode.TreeNodeType.DatabaseTable, _
                DesignerTreeNode.TreeNodeType.DatabaseQuery, DesignerTreeNode.TreeNodeType.DatabaseView
                Case Else
                    tp = True 'if the selected node is not one of the above database nodes, don't show display properties
            End Select
        End If

        InitializeComponent()
        ' Order matters: scmgr and the local cache must exist before LoadTabControl, because
        ' LoadDisplayTab calls InitializeTableDefinition for a selected field, which uses both;
        ' RefreshContents then fills the grid for the current node.
        scmgr = Designer.SchemaManagement.Common.SchemaMgr
        _tableInfoLocalCache = New List(Of TableSchemaManager)

        LoadTabControl()
        Me.RefreshContents()

        ' Registers with both the main form's change handler and the type-keyed delegate list;
        ' ShouldEntityChangeForceReinitalize decides which of the received events actually lead to
        ' a refresh.
        If Not (myMainForm Is Nothing) Then
            Dim changeEvent As EntityChangeEventHandler = myMainForm.MainEntityChangeHandler
            AddHandler changeEvent.EntityChangeEvent, AddressOf HandleEntityChange
            EntityChangeEventHandler.AddEntityChangeEventDelegate(Me.GetType.ToString, AddressOf HandleEntityChange)
        End If

        ' Runs after RefreshContents, so the grid is already filled when the panels are hidden for
        ' an unsupported selection.
        If tp Then
            HidePanels()
        End If
    End Sub

    ''-------------------------------------------------------------------------
    ' Overload to support DockingMaganer EntityChangeEventArgs for defered events
    Friend Sub HandleEntityChange(ByVal sender As Object, ByVal e As EntityChangeEventArgs, _
                                  ByRef done As System.Threading.AutoResetEvent)
        ' The two-argument overload catches and logs every exception, so done.Set is always
        ' reached and a caller waiting on the AutoResetEvent is released.
        HandleEntityChange(sender, e)
        done.Set()
    End Sub

    ''-------------------------------------------------------------------------

    Protected Sub HandleEntityChange(ByVal sender As Object, ByVal e As EntityChangeEventArgs)
        '
        ' Entity changes can be divided into the following categories where the 
        ' necessary action is as outlined below:
        '   - Need to refresh screen if visible and current (otherwise force refresh
        '     when it shows):
        '       - table name change
        '       - field added/deleted
        '       - workflow changes
        '       - global string change
        '       - DBServer/DBConnection changes when current server/connection
        '       - default layout change when layout selection mode being used
        '       - UI type change on field
        '   - No action:
        '       - layout use change as only affects generation
        '       - UI type change on field
        '       - persmissions (only occur thru initialization)
        '       - DBServer/DBconnection add/delete (don't impact current table)
        '       - table added/deleted (don't affect current table select)
        Try
            ' Once set, the flag is only cleared by RefreshContents. A deferred event, or one
            ' arriving while the application tab is not selected, updates nothing now; the
            ' VisibleChanged handler refreshes later.
            If ShouldEntityChangeForceReinitalize(sender, e) OrElse Me._forceRefreshContents Then
                Me._forceRefreshContents = True

                If Not e.Defer Then
                    Dim currentMainForm As MainForm = MainForm.Instance
                    If TabInterface.IsApplicationTabSelected() Then
                        ' Refresh this page since we are visible, otherwise the OnBecomeCurrent Page
                        ' will refresh us if we every become visible.
                        Me.RefreshContents()
                    End If
                End If
            End If
        Catch ex As Exception
            ' Logged and swallowed, so a failing refresh does not propagate to the code raising
            ' the event.
            CommonUtils.LogEvent("Error while handling refresh event", "type:" & e.Type & " Action: " & e.Action & " Name:" & e.Name, "EntityChangeEventHandler.RaiseEntityChangeEvent", ex, EventLogEntryType.Error)
        End Try
    End Sub

    ''-------------------------------------------------------------------------
    ' Many events are received by this page that do not effect this pages dislay.
    '  This function determines if this event requires us to regenerate our 
    '   contents when Refreshcontents is called.
    Protected Function ShouldEntityChangeForceReinitalize(ByVal sender As Object, ByVal e As EntityChangeEventArgs) _
    As Boolean
        ' First and foremost, if we sent this event (through Me.Update)
        '  then make no effort to refresh it as we already know about it
        '  and tried to automtically put it into place when
        '  we did the update
        If sender Is Me Then
            ' An event whose sender is this instance never forces a refresh.
            Return False
        End If

        ' Now figure out if this event type requires a refresh
        '  of all data on the screen
        Select Case e.Type
            ' Outcome by type: Culture, DBServer, DBConnection and Table events refresh only for
            ' the Changed action; All refreshes only while a field, query, table or view is
            ' selected; CalculatedFields and every other type return False. Example: for a new
            ' table Save raises Table Added, which returns False, then Table Changed, which
            ' returns True.
            Case EntityChangeEventArgs.EntityType.CalculatedFields
                Return False
            Case EntityChangeEventArgs.EntityType.Culture
                Select Case e.Action
                    Case EntityChangeEventArgs.EntityAction.Changed
                        Return True
                    Case Else
                        Return False
                End Select
            Case EntityChangeEventArgs.EntityType.All
                Dim pform As MainForm = MainForm.Instance
                ' A connection node, or no selection at all, gives False for an All event, since
                ' only field, query, table and view nodes are listed.
                If Not IsNothing(pform) AndAlso Not IsNothing(pform.objTreeView.CurrentSelectedNode) Then
                    Dim selectedNode As DesignerTreeNode = pform.objTreeView.CurrentSelectedNode
                    Select Case selectedNode.NodeType
                        Case DesignerTreeNode.TreeNodeType.DatabaseField, DesignerTreeNode.TreeNodeType.DatabaseQuery, _
                        DesignerTreeNode.TreeNodeType.DatabaseTable, DesignerTreeNode.TreeNodeType.DatabaseView
                            Return True
                    End Select
                End If
                Return False

            Case EntityChangeEventArgs.EntityType.DBServer, EntityChangeEventArgs.EntityType.DBConnection, EntityChangeEventArgs.EntityType.Table
                Select Case e.Action
                    Case EntityChangeEventArgs.EntityAction.Changed
                        Return True
                    Case Else
                        Return False
                End Select

        End Select
        Return False
    End Function

    ''' <summary>
    ''' Hides the Shared display panel and, for non-query pages, removes the Query tab if it is
    ''' present and selects the first tab; the IndexOf check skips the removal when the tab is
    ''' already gone.
    ''' </summary>
    Private Sub HidePanels()
        ' Hide the display page if the display has not yet be created
        If Not IsNothing(pnlTableDisplayPage) Then
            pnlTableDisplayPage.Visible = False
        End If
        If _isQuery = False Then
            If tabctrlPageProperties.TabPages.IndexOf(QueryTab) >= 0 Then
                tabctrlPageProperties.TabPages.Remove(QueryTab)
            End If
            tabctrlPageProperties.SelectedIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the grid for the current tree selection: field nodes load the column's settings,
    ''' table, query and view nodes the table object, connection nodes the connection settings.
    ''' Returns early, hiding the panels, when there is no main form, tree view or selection.
    ''' </summary>
    Friend Sub RefreshContents()
        ' A disabled page returns at once and leaves _forceRefreshContents untouched, so the
        ' pending refresh still runs later.
        If (Me.Enabled = False) Then
            Exit Sub
        End If

        Me._forceRefreshContents = False
        ' Signals other code that the grid is being loaded; it is set back to False only after the
        ' grid has been refreshed for a supported node.
        TabUtils.InitialLoading = True

        Dim myMainForm As MainForm = MainForm.Instance
        If IsNothing(myMainForm) Then
            HidePanels()
            Exit Sub
        End If

        If IsNothing(myMainForm.objTreeView) Then
            HidePanels()
            Exit Sub
        End If

        If IsNothing(myMainForm.objTreeView.CurrentSelectedNode) Then
            HidePanels()
            Exit Sub
        End If

        ' Stops the tab control repainting until the final SendMessage at the end of this method,
        ' which every path past this point reaches.
        SendMessage(tabctrlPageProperties.Handle, WM_SETREDRAW, 0, 0)
        Dim selectedNode As DesignerTreeNode
        selectedNode = myMainForm.objTreeView.CurrentSelectedNode

        If (selectedNode.NodeType = DesignerTreeNode.TreeNodeType.DatabaseField) Or _
        (selectedNode.NodeType = DesignerTreeNode.TreeNodeType.DatabaseQuery) Or _
        (selectedNode.NodeType = DesignerTreeNode.TreeNodeType.DatabaseTable) Or _
        (selectedNode.NodeType = DesignerTreeNode.TreeNodeType.DatabaseView) Or _
        (selectedNode.NodeType = DesignerTreeNode.TreeNodeType.DatabaseConnection) Then

            Dim fieldName As String = ""
            If selectedNode.NodeType = DesignerTreeNode.TreeNodeType.DatabaseField Then
                ' Removes the status markers the tree appends to field names; for example
                ' "OrderDate (renamed)" becomes "OrderDate". The same stripping appears in
                ' LoadDisplayTab, InitializeTableDefinition and ValidationTypeChanged, so a new
                ' marker must be added in each.
                fieldName = selectedNode.Text.Replace("(added)", "").Replace("(deleted)", "").Replace("(renamed)", "").Replace("(changed)", "").Trim

                ' Moved to common routine
                InitializeTableDefinition()

                ' InitializeTableDefinition must run first because it sets tableInfo and
                ' currentColumn for this field. InitializeChanges receives the object
                ' fieldProperties referenced before this refresh; the switch between fp and
                ' fpWithMapField happens just below.
                pnlTableDisplayPage.InitializeChanges(scmgr, tableInfo, fieldName, fieldProperties)
                ' Hides UseDBSequence in the grid unless the node's connection uses the
                ' System.Data.OracleClient provider.
                HideUnhideDBSequence()

                ' MappedField_ReadOnly is a Shared flag on FieldProperties, so it picks the plain
                ' or the mapped-field object for every page alike.
                If (FieldProperties.MappedField_ReadOnly) Then
                    fieldProperties = fp
                Else
                    ' Blanked first so a rename mapping from another field does not carry over.
                    ' Any exception in the lookup is swallowed, and fieldProperties then keeps the
                    ' object it had, because the assignment below is the last step of the Try.
                    fpWithMapField.MappedField = ""
                    Try
                        Dim tableSchemaMgr As TableSchemaManager
                        tableSchemaMgr = scmgr.GetTableSchemaManager(selectedTableName, currentConnectionName)
                        If currentColumn IsNot Nothing Then
                            Dim columnChanges As ColumnSchemaChanges = _
                                   tableSchemaMgr.GetColumnSchemaChanges(currentColumn)

                            ' Example: a column whose pending change is a Rename to "CustomerName"
                            ' shows "CustomerName" in MappedField; any other change, or none,
                            ' leaves it blank.
                            If columnChanges.ChangeHappend() Then
                                If columnChanges.ColumnMigrationAction = ColumnSchemaChanges.MigrationAction.Rename Then
                                    fpWithMapField.MappedField = columnChanges.DisplayName.NewValue
                                End If
                            End If
                        End If
                        fieldProperties = fpWithMapField
                    Catch
                    End Try
                End If
            End If

            tableProperties = tp

            Select Case selectedNode.NodeType
                Case DesignerTreeNode.TreeNodeType.DatabaseField
                    Me.SuspendLayout()
                    ' SuspendLayout and ResumeLayout around the assignment group the layout work
                    ' caused by replacing the grid's object.
                    displayPropertiesPage.PropertyGrdiEx1.SelectedObject = fieldProperties
                    Me.ResumeLayout()

                    IsDatabaseField = True
                    IsDatabaseTable = False
                    IsDatabaseConnection = False

                    ' In plain mode the remembered field label is reselected; in mapped mode the
                    ' "Map field to" row is selected. FindPropertyGridItem searches from the root
                    ' of the grid's current selection, so it finds nothing when the grid has no
                    ' selected item.
                    If (FieldProperties.MappedField_ReadOnly) Then
                        Dim mainProperty As System.Windows.Forms.GridItem = FindPropertyGridItem(displayPropertiesPage.PropertyGrdiEx1, SelectedFieldProperty)

                        If Not mainProperty Is Nothing Then
                            displayPropertiesPage.PropertyGrdiEx1.SelectedGridItem = mainProperty
                        End If
                    Else
                        Dim mainProperty As System.Windows.Forms.GridItem = FindPropertyGridItem(displayPropertiesPage.PropertyGrdiEx1, "Map field to")

                        If Not mainProperty Is Nothing Then
                            displayPropertiesPage.PropertyGrdiEx1.SelectedGridItem = mainProperty
                        End If

                    End If

                    ' Loads the column's settings into the grid object and then reloads the
                    ' display panel with them; the Required value recorded afterwards is the
                    ' baseline Required_Changed compares against.
                    InitializeFieldProperties(fieldName, fieldProperties)
                    pnlTableDisplayPage.Reload(scmgr, tableInfo, fieldName, fieldProperties, tableProperties)
                    FieldPropertiesDialog._previousRequiredSet = FieldPropertiesDialog.ConvertYesNoToBoolean(fieldProperties.Required.ToString.Trim)

                Case DesignerTreeNode.TreeNodeType.DatabaseQuery, _
                             DesignerTreeNode.TreeNodeType.DatabaseTable, _
                             DesignerTreeNode.TreeNodeType.DatabaseView
                    Me.SuspendLayout()
                    ' Table, query and view nodes share the table grid object and reselect the
                    ' remembered table row label.
                    displayPropertiesPage.PropertyGrdiEx1.SelectedObject = tableProperties
                    Me.ResumeLayout()

                    IsDatabaseField = False
                    IsDatabaseTable = True
                    IsDatabaseConnection = False

                    If selectedNode.NodeType = DesignerTreeNode.TreeNodeType.DatabaseField Then
                        Dim mainProperty As System.Windows.Forms.GridItem = FindPropertyGridItem(displayPropertiesPage.PropertyGrdiEx1, SelectedTablePropertyWithQuery)

                        If Not mainProperty Is Nothing Then
                            displayPropertiesPage.PropertyGrdiEx1.SelectedGridItem = mainProperty
                        End If
                    Else
                        Dim mainProperty As System.Windows.Forms.GridItem = FindPropertyGridItem(displayPropertiesPage.PropertyGrdiEx1, SelectedTableProperty)

                        If Not mainProperty Is Nothing Then
                            displayPropertiesPage.PropertyGrdiEx1.SelectedGridItem = mainProperty
                        End If
                    End If

                Case DesignerTreeNode.TreeNodeType.DatabaseConnection
                    Me.SuspendLayout()
                    ' Connection nodes only show the connection object; its values are copied in
                    ' by InitializeDatabaseProperties after this Select.
                    displayPropertiesPage.PropertyGrdiEx1.SelectedObject = databaseProperties
                    Me.ResumeLayout()

                    IsDatabaseField = False
                    IsDatabaseTable = False
                    IsDatabaseConnection = True
                    Dim mainProperty As System.Windows.Forms.GridItem = FindPropertyGridItem(displayPropertiesPage.PropertyGrdiEx1, SelectedDatabaseProperty)

                    If Not mainProperty Is Nothing Then
                        displayPropertiesPage.PropertyGrdiEx1.SelectedGridItem = mainProperty
                    End If
                Case Else
                    hide = True
            End Select

            ' For table-like nodes fieldName is still "", so Reload gets no field; the table
            ' definition is resolved here because the field path above is not taken for these
            ' nodes.
            If IsDatabaseTable Then
                ' Moved to common routine
                InitializeTableDefinition()

                pnlTableDisplayPage.Reload(scmgr, tableInfo, fieldName, fieldProperties, tableProperties)
            End If

            If IsDatabaseConnection Then
                ' Copies the name, connection string and provider of the connection whose name
                ' matches the node's Tag.
                InitializeDatabaseProperties(databaseProperties, selectedNode)
            End If

            Me.SuspendLayout()
            ' Refreshed after all objects are filled, so the grid shows values written by
            ' InitializeFieldProperties and InitializeDatabaseProperties.
            displayPropertiesPage.PropertyGrdiEx1.Refresh()
            Me.ResumeLayout()
            TabUtils.InitialLoading = False
        End If
        SendMessage(tabctrlPageProperties.Handle, WM_SETREDRAW, 1, 0)

    End Sub

    ''' <summary>
    ''' Rebuilds the grid's hidden-property list from scratch on every call. Example: with provider
    ''' "System.Data.SqlClient" the list is {"UseDBSequence"}; with "System.Data.OracleClient" it is
    ''' empty and the sequence row shows. An exception before the name is added leaves the list
    ''' empty.
    ''' </summary>
    Private Function HideUnhideDBSequence()
        Dim hp As New GalvaVik.Designer.WebConfigSettings(False)
        Dim connections As ConnectionStringSettingsCollection = GalvaVik.Designer.WebConfigSettings.ConnectionStrings.ConnectionStrings
        Dim connection As ConnectionStringSettings
        Dim providerName As String
        Dim hiddenList As New List(Of String)

        Try
            Dim node As DesignerTreeNode = MainForm.Instance.objTreeView.CurrentSelectedNode
            For Each connection In connections
                ' The node's Tag holds the connection name; the first connection string whose
                ' trimmed name equals it supplies the provider.
                If connection.Name.Trim().Equals(node.Tag.ToString().Trim()) Then
                    providerName = connection.ProviderName
                    Exit For
                End If
            Next
            If Not BaseClasses.Utils.StringUtils.InvariantEquals(providerName, "System.Data.OracleClient", True) Then
                ' Reflection only confirms the field object has a property named UseDBSequence; if
                ' it has none, nothing is hidden.
                Dim properties As Reflection.PropertyInfo() = (fieldProperties.GetType().GetProperties())
                For Each [property] As Reflection.PropertyInfo In properties
                    If [property].Name.Equals("UseDBSequence") Then
                        hiddenList.Add([property].Name)
                    End If
                Next
            End If

        Catch
        End Try

        displayPropertiesPage.PropertyGrdiEx1.HiddenProperties = hiddenList.ToArray()
    End Function


    ''--------------------------------------------------------------------------------------------

    Public Function FindPropertyGridItem(ByVal property_grid As PropertyGridEx2, ByVal item_label As String) _
    As System.Windows.Forms.GridItem
        ' Returns Nothing at once when the grid has no selected item, since the search starts from
        ' the root above that item. Otherwise it searches the whole tree, selects the first item
        ' whose Label equals item_label and returns it; category rows are matched too.
        If Not (property_grid.SelectedGridItem Is Nothing) Then
            ' Find the top node.
            Dim grid_item As System.Windows.Forms.GridItem = property_grid.SelectedGridItem
            While (Not grid_item.Parent Is Nothing)
                grid_item = grid_item.Parent
            End While

            ' Search the tree.
            Dim grid_items As New Collection
            grid_items.Add(grid_item)
            Do While (grid_items.Count > 0)
                ' Pop the next item.
                grid_item = grid_items(1)
                grid_items.Remove(1)

                ' Is this the one we're looking for?
                If (grid_item.Label = item_label) Then
                    grid_item.Select()
                    Return grid_item
                End If

                ' Add the grid item's children.
                For Each child_grid_item As Object In grid_item.GridItems
                    grid_items.Add(child_grid_item)
                Next child_grid_item
            Loop
        End If

        ' If we get here, we didn't find the item.
        Return Nothing
    End Function

    'To resolve memory leaks
    Friend Shared WithEvents pnlTableDisplayPage As TablePropertiesDisplay
    ''' <summary>
    ''' Both pages are Shared, so all instances of this control share one display panel and one grid
    ''' page; LoadDisplayTab hides and replaces them each time it runs.
    ''' </summary>
    Friend Shared WithEvents displayPropertiesPage As DisplayProperties

#Region "load/reload tabcontrol"
    Private Sub LoadTabControl()
        SendMessage(tabctrlPageProperties.Handle, WM_SETREDRAW, 0, 0)
        ' Builds the grid before the tab images and selection are set, using the Shared tableInfo,
        ' which may still be Nothing on the first call.
        LoadDisplayTab(scmgr, tableInfo)

        Dim imgDocs As System.Drawing.Image = MainForm.LoadImageResource("toolbar_component_bindings.gif")
        Dim imgQuery As System.Drawing.Image = MainForm.LoadImageResource("query.gif")

        If Not IsNothing(tabctrlPageProperties) Then
            tabctrlPageProperties.ImageList = New ImageList
            ' Images are added in this order so ImageIndex 0 is the display tab's image and 1 the
            ' query tab's.
            tabctrlPageProperties.ImageList.Images.Add(imgDocs)
            tabctrlPageProperties.ImageList.Images.Add(imgQuery)
        End If

        If Not IsNothing(DisplayTab) Then
            DisplayTab.ImageIndex = 0
        End If
        If Not IsNothing(QueryTab) Then
            QueryTab.ImageIndex = 1
        End If

        Dim myMainForm As MainForm = MainForm.Instance
        If Not IsNothing(myMainForm) AndAlso Not IsNothing(_tableInfo) Then
            Dim pSchema As XmlTableDefinition = _tableInfo.GetCurrentlyLinkedTableDefinition()
            ' When the linked table's migration action is ReLink, the database tree is refreshed
            ' and the status bar reports the schema change.
            If Not IsNothing(pSchema) AndAlso _tableInfo.TableMigrationAction = TableSchemaManager.MigrationAction.ReLink Then
                ' update database treeview
                If Not IsNothing(myMainForm.objTreeView) AndAlso Not IsNothing(myMainForm.objMainStatusBar) Then
                    myMainForm.objTreeView.RefreshDatabaseNode(False, True)
                    myMainForm.objMainStatusBar.Text = "The schema for " & pSchema.TableName & " has changed in the database."
                End If
            End If
        End If

        If Not IsNothing(tabctrlPageProperties) Then
            tabctrlPageProperties.SelectedIndex = 1
            ' Query pages open on tab 1 and all others on tab 0.
            If _isQuery Then
                tabctrlPageProperties.SelectedIndex = 1
            Else
                tabctrlPageProperties.SelectedIndex = 0
            End If
        End If
        SendMessage(tabctrlPageProperties.Handle, WM_SETREDRAW, 1, 0)
    End Sub

    Private Sub LoadQueryTab(ByVal scmgr As SchemaManager, ByVal tableSchema As TableSchemaManager)
    End Sub

    ''' <summary>
    ''' Stores the pair in the instance fields that Save and the tab click handler read.
    ''' </summary>
    Private Sub ReloadQueryTab(ByVal scmgr As SchemaManager, ByVal tableSchema As TableSchemaManager)
        _scmgr = scmgr
        _tableInfo = tableSchema
    End Sub

    ''' <summary>
    ''' Each call hides the previous panels, creates a new display panel and fresh field, table,
    ''' database and mapped-field objects, and places a new grid page on the tab panel, so anything
    ''' held in the previous objects is discarded.
    ''' </summary>
    Private Sub LoadDisplayTab(ByVal scmgr As SchemaManager, ByVal tableSchema As TableSchemaManager)
        ' Hide the display page if we already created it
        If Not IsNothing(pnlTableDisplayPage) Then
            pnlTableDisplayPage.Visible = False
        End If
        pnlTableDisplayPage = New TablePropertiesDisplay
        If Not IsNothing(displayPropertiesPage) Then
            displayPropertiesPage.Visible = False
        End If

        fp = New FieldProperties()
        tp = New TableProperties()
        db = New DatabaseProperties()
        fpWithMapField = New FieldPropertiesWithMappedField

        databaseProperties = db

        Dim fieldName As String

        Dim myMainForm As MainForm = MainForm.Instance

        Dim selectedNode As DesignerTreeNode = Nothing
        selectedNode = myMainForm.objTreeView.CurrentSelectedNode

        ' Only a selected field resolves the table definition here; for other nodes fieldName
        ' stays unset and is not passed on.
        If Not IsNothing(selectedNode) AndAlso selectedNode.NodeType = DesignerTreeNode.TreeNodeType.DatabaseField Then
            fieldName = selectedNode.Text.Replace("(added)", "").Replace("(deleted)", "").Replace("(renamed)", "").Replace("(changed)", "").Trim

            ' Moved to common routine
            InitializeTableDefinition()

            pnlTableDisplayPage.InitializeChanges(scmgr, tableInfo, fieldName, fieldProperties)
        End If

        ' Same choice as in RefreshContents, so both paths show the same kind of field object.
        If (FieldProperties.MappedField_ReadOnly) Then
            fieldProperties = fp
        Else
            fieldProperties = fpWithMapField
        End If

        tableProperties = tp

        ' The grid page is built over the three objects; the Select below decides which one it
        ' shows.
        displayPropertiesPage = New DisplayProperties(fieldProperties, tableProperties, databaseProperties)

        If Not IsNothing(selectedNode) Then
        Select Case selectedNode.NodeType
            Case DesignerTreeNode.TreeNodeType.DatabaseField
                If FieldProperties.MappedField_ReadOnly Then
                    ' FindPropertyGridItem runs here before SelectedObject is assigned, so it
                    ' searches whatever the new grid page holds at that moment.
                    Dim mainProperty As System.Windows.Forms.GridItem = FindPropertyGridItem(displayPropertiesPage.PropertyGrdiEx1, SelectedFieldProperty)

                    If Not mainProperty Is Nothing Then
                        displayPropertiesPage.PropertyGrdiEx1.SelectedGridItem = mainProperty
                    End If

                    Me.SuspendLayout()
                    displayPropertiesPage.PropertyGrdiEx1.SelectedObject = fieldProperties
                    Me.ResumeLayout()
                Else
                    Dim mainProperty As System.Windows.Forms.GridItem = _
                                        FindPropertyGridItem(displayPropertiesPage.PropertyGrdiEx1, SelectedFieldPropertyWithMappedField)
                    If Not mainProperty Is Nothing Then
                        displayPropertiesPage.PropertyGrdiEx1.SelectedGridItem = mainProperty
                    End If
                    Me.SuspendLayout()
                    displayPropertiesPage.PropertyGrdiEx1.SelectedObject = fieldProperties
                    Me.ResumeLayout()
                End If

                pnlTableDisplayPage.Reload(scmgr, tableInfo, fieldName, fieldProperties, tableProperties)

            Case DesignerTreeNode.TreeNodeType.DatabaseQuery, _
                             DesignerTreeNode.TreeNodeType.DatabaseTable, _
                             DesignerTreeNode.TreeNodeType.DatabaseView

                If selectedNode.NodeType = DesignerTreeNode.TreeNodeType.DatabaseField Then
                    Dim mainProperty As System.Windows.Forms.GridItem
                    mainProperty = FindPropertyGridItem(displayPropertiesPage.PropertyGrdiEx1, SelectedTablePropertyWithQuery)
                    If Not mainProperty Is Nothing Then
                        displayPropertiesPage.PropertyGrdiEx1.SelectedGridItem = mainProperty
                    End If
                Else
                    Dim mainProperty As System.Windows.Forms.GridItem
                    mainProperty = FindPropertyGridItem(displayPropertiesPage.PropertyGrdiEx1, SelectedTableProperty)
                    If Not mainProperty Is Nothing Then
                        displayPropertiesPage.PropertyGrdiEx1.SelectedGridItem = mainProperty
                    End If
                End If

                Me.SuspendLayout()
                displayPropertiesPage.PropertyGrdiEx1.SelectedObject = tableProperties
                Me.ResumeLayout()

            Case DesignerTreeNode.TreeNodeType.DatabaseConnection
                Me.SuspendLayout()
                displayPropertiesPage.PropertyGrdiEx1.SelectedObject = databaseProperties
                Me.ResumeLayout()

            Case Else
                hide = True
        End Select
        End If

        Me.SuspendLayout()
        ' Both the grid page and its tab panel are anchored on all four sides so they follow this
        ' control's size; the Resize handler adjusts their width.
        PropertiesPageTabPanel.Controls.Add(displayPropertiesPage)
        displayPropertiesPage.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right

        Me.Controls.Add(PropertiesPageTabPanel)
        PropertiesPageTabPanel.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right

        displayPropertiesPage.PropertyGrdiEx1.Refresh()
        Me.ResumeLayout()
    End Sub
#End Region

    ''' <summary>
    ''' Fills fieldProperties from currentColumn, the schema, tableInfo and the foreign keys, then
    ''' records the validation type and sequence as the baselines ValidationTypeChanged,
    ''' ValidateDialog and DBSequenceChanged compare against. The thread culture is switched for the
    ''' load and restored in Finally, where a failure to restore is ignored.
    ''' </summary>
    Private Sub InitializeFieldProperties(ByVal fieldName As String, ByRef fieldProperties As FieldProperties)

        Dim oldCultureInfo As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        Try
            ' set the current culture to english US, to make sure we save app data in english
            '  regardless of the designer language. English culture is needed for e.g. regular
            '  expression validation types (which are pre-set to English). Without this, the
            '   DateTime.Parse function was also having trouble parsing somehow
            SharedFunctions.TurnOnCurrentCulture()
            _ignoreNotifications = True

            FieldPropertiesDialog.MyInitialize(currentColumn, fieldProperties, currentSchema, tableInfo, scmgr, currentKeysInfo)

            FieldPropertiesDialog._previousValidationType = fieldProperties.ValidationType.ToString.Trim

            FieldPropertiesDialog._previousDBSquenece = fieldProperties.UseDBSequence.ToString.Trim

        Finally
            _ignoreNotifications = False
            Try
                System.Threading.Thread.CurrentThread.CurrentCulture = oldCultureInfo
            Catch e As Exception
            End Try
        End Try

    End Sub

    ''' <summary>
    ''' Scans every connection string without stopping, so with duplicate names the last match wins;
    ''' with no match the object keeps its previous values.
    ''' </summary>
    Private Sub InitializeDatabaseProperties(ByRef databaseProperties As DatabaseProperties, ByVal selectedNode As DesignerTreeNode)
        Dim connectionStringSetting As ConnectionStringSettings
        Dim connectionString As ConnectionStringSettingsCollection = WebConfigSettings.ConnectionStrings.ConnectionStrings

        For Each connectionStringSetting In connectionString
            If connectionStringSetting.Name.Trim.Equals(selectedNode.Tag.ToString.Trim) Then
                databaseProperties.ConnectionName = connectionStringSetting.Name
                databaseProperties.ConnectionString = connectionStringSetting.ConnectionString
                databaseProperties.ProviderName = connectionStringSetting.ProviderName
            End If
        Next

    End Sub

    '' this gets called whenever a user changes something in the first grid

    Friend Sub ReloadDisplayTab(ByVal scmgr As SchemaManager, ByVal tableSchema As TableSchemaManager, ByVal field As String)

    End Sub

    Friend Sub ForeignKeysChanged(ByVal key As TabUtils.FKInfo)
    End Sub

    Friend Sub ValidationTypeChanged(ByVal uniqueName As String, ByVal validationType As String)

    End Sub

    ''' <summary>
    ''' Wired to Click, not to a tab-change event. For a query, moving off tab 1 while the linked
    ''' definition has an empty column array forces tab 1 back and warns; a missing definition or
    ''' column array returns without recording the tab.
    ''' </summary>
    Private Sub tabctrlPageProperties_TabIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tabctrlPageProperties.Click
        Dim tabCtrl As Crownwood.DotNetMagic.Controls.TabControl = sender
        If IsNothing(tabCtrl) Then
            Return
        End If

        If _isQuery = True Then
            If tabCtrl.SelectedIndex <> 1 Then
                Dim tables As XmlTableDefinition = _tableInfo.GetCurrentlyLinkedTableDefinition
                If IsNothing(tables) Then
                    Return
                End If

                If IsNothing(tables.GetColumns) Then
                    Return
                End If

                If tables.GetColumns.Length = 0 Then
                    tabCtrl.SelectedIndex = 1
                    MessageBox.Show("Please add some tables and fields to your query before moving to the Properties tab.", "Save Query First", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return
                End If
            End If
        End If

        ' Remembered for Save; on the early returns above the previous value stays.
        DefaultTabIndex = tabCtrl.SelectedIndex

        If _isQuery = False Then
            DefaultTabIndex = DefaultTabIndex + 0
        End If

    End Sub

    ''' <summary>
    ''' Returns False when the schema file may not be written, when SaveSourceXML fails, or on any
    ''' exception, which is shown in a message box; the cursor is reset in Finally on every path.
    ''' </summary>
    Friend Function Save() As Boolean
        Try
            Dim isNewTable As Boolean = False
            Dim myMainForm As MainForm
            Dim pSchema As XmlTableDefinition

            pSchema = currentTableDefinition

            ' The write check applies only to an existing definition; a table without one is
            ' linked first and its new file is not checked here.
            If Not IsNothing(pSchema) AndAlso Not PageBuilder.PageUtils.IsWriteAllowed(pSchema.FilePath, False, True, "saved", False) Then
                Return False
            End If

            Me.Cursor = Cursors.WaitCursor

            If IsNothing(pSchema) Then
                ' A table with no linked definition is linked, scanned with a ReLink action
                ' through the instance schema manager, and its new definition fetched through the
                ' Shared one; isNewTable then adds an Added event before the Changed one.
                TabUtils.LinkTable(selectedTableName, currentConnectionName, True)

                Dim tablesToManage As New ArrayList(100)
                tablesToManage = New ArrayList(100)
                tablesToManage.Add(New TableToManage(selectedTableName, currentConnectionName, TableSchemaManager.MigrationAction.ReLink, True))

                _scmgr.ScanTables(tablesToManage)

                pSchema = scmgr.GetCurrentlyLinkedTableDefinition(selectedTableName)

                isNewTable = True
            End If

            If Not (ApplicationFunctions.SaveSourceXML(pSchema)) Then
                MessageBox.Show("Unable to save table settings due to problem in SaveSourceXML.")
                Return False
            End If

            ' Notify listners that a table has been added/changed
            If isNewTable Then
                ' Listeners get Added with an empty name for a new table and then Changed with the
                ' joined connection and table name; ShouldEntityChangeForceReinitalize returns
                ' False for the first and True for the second.
                TabUtils.RaiseEntityChangeEvent(EntityChangeEventArgs.EntityType.Table, _
                EntityChangeEventArgs.EntityAction.Added, "", False)
            End If
            TabUtils.RaiseEntityChangeEvent(EntityChangeEventArgs.EntityType.Table, _
              EntityChangeEventArgs.EntityAction.Changed, AppWizardUtils.JoinConnectionTable(currentConnectionName, pSchema.TableName), False)

            ' update database treeview
            myMainForm = MainForm.Instance
            myMainForm.objTreeView.RefreshDatabaseNode(False, True)

            ' For queries the display grid is rebuilt only when tab 0 was the last tab picked.
            If _isQuery And (DefaultTabIndex = 0) Then ' (optimization: only display properties really needs be re-loaded if query changes)
                LoadDisplayTab(_scmgr, _tableInfo)
            End If
            myMainForm.objMainStatusBar.Text = pSchema.TableName & " was saved."
            Return True
        Catch e As Exception
            MessageBox.Show("Unable to save table settings due to exception: " & e.Message)
            Return False
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Function

    ''-------------------------------------------------------------------------
    ' Resize the user controls inside the TabPages
    Private Sub TablePropertiesPage_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' Resize all user controls inside 
        Dim c As Control
        ' For each direct child the anchor is cleared, the width set to this control's width with
        ' the height kept, and the anchor put back, so anchoring does not alter the width change
        ' and later anchored resizing starts from the new width.
        Dim a As AnchorStyles
        Dim controlEnumerator As System.Collections.IEnumerator = Me.Controls.GetEnumerator()
        While controlEnumerator.MoveNext() = True
            c = CType(controlEnumerator.Current, Control)
            a = c.Anchor
            c.Anchor = AnchorStyles.None
            c.Size = New Size(Me.Size.Width, c.Size.Height)
            c.Anchor = a
        End While
    End Sub

    ''-------------------------------------------------------------------------

    Friend Sub TablePropertiesPage_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
        ' Performs the refresh that HandleEntityChange postponed, once the page becomes visible.
        If Me.Visible Then
            If Me._forceRefreshContents Then
                Me.RefreshContents()
            End If
        End If
    End Sub

#Region "DialogCore"

    ''' <summary>
    ''' Example: UseDBSequence "ORDERS_SEQ" gives DefaultValueInDB "ORDERS_SEQ.nextval" and
    ''' ComputedInDB "Yes", after an information message if it was "No"; "&lt;None&gt;" clears the
    ''' default and sets ComputedInDB "No". The current column is then updated to match, the schema
    ''' XML saved, a Table Changed event raised and the RegenerateAll option set.
    ''' </summary>
    Friend Shared Sub DBSequenceChanged(ByRef fieldProperties As FieldProperties)
        Dim listEntry As New ListItem
        Dim validationType As String = ""
        Dim dbSequence As String = fieldProperties.UseDBSequence.ToString.Trim
        Dim finalvalue As String = dbSequence & ".nextval"
        If dbSequence = "<None>" Then
            fieldProperties.DefaultValueInDB = ""
            fieldProperties.ComputedInDB = "No"
        Else
            fieldProperties.DefaultValueInDB = finalvalue
            If fieldProperties.ComputedInDB.ToString.Trim.Equals("No") Then
                MessageBox.Show("Using a database sequence causes this field to be considered computed so " & _
                "it must not be set by users. If you have any Add or Edit pages that allow users to set " & _
                "the value of this field, you must remove those user interface controls from your " & _
                "pages. If you do not do this, your Add and Edit pages will not work properly if they " & _
                "require the user to input a value but then fail validation because input from the user " & _
                "is not allowed on computed fields.", "Changing Field to be Computed", MessageBoxButtons.OK, _
                MessageBoxIcon.Information)
            End If
            fieldProperties.ComputedInDB = "Yes"
        End If

        ' The sequence baseline is updated before the column is touched, so it holds the new value
        ' even when an early Exit Sub below skips saving.
        FieldPropertiesDialog._previousDBSquenece = fieldProperties.UseDBSequence.ToString.Trim

        Dim dispName As String = currentFieldName
        Dim column As ColumnDefinition = currentColumn
        If Not IsNothing(column) Then
            ' Removing a sequence reverts the column to a user-supplied, editable, non-identity
            ' column only when it had a database default; with no default there is nothing to undo
            ' and the method returns without saving.
            If Not IsNothing(dbSequence) AndAlso dbSequence = "<None>" Then
                If IsNothing(column.DBDefaultValue) Then
                    Exit Sub
                ElseIf column.DBDefaultValue.Length = 0 Then
                    Exit Sub
                Else
                    column.DataSource = GalvaVik.Designer.XmlDefinition.DataSources.User
                    column.DBDefaultValue = ""
                    column.ComputedInDataBase = False
                    column.Identity = False
                    column.ReadOnlyColumn = False
                End If
            Else
                ' A column already carrying the same nextval default returns without saving;
                ' otherwise the column becomes a read-only identity column computed in the
                ' database with that default.
                If column.DBDefaultValue = finalvalue Then
                    Exit Sub
                End If
                column.DataSource = GalvaVik.Designer.XmlDefinition.DataSources.User
                column.DBDefaultValue = finalvalue
                column.ComputedInDataBase = True
                column.Identity = True
                column.ReadOnlyColumn = True
            End If
        End If

        Try
            ' A failed save shows a message, unlocks the designer UI and returns, so
            ' IsNeedsRefresh is not set on that path.
            Dim applicationSaved As Boolean = ApplicationFunctions.SaveSourceXML(currentSchema)
            If Not applicationSaved Then
                MessageBox.Show("Unable to save table settings due to problem in SaveSourceXML.")
                ContextManager.UnLockDesignerUI()
                Exit Sub
            End If


            TabUtils.RaiseEntityChangeEvent(EntityChangeEventArgs.EntityType.Table, _
            EntityChangeEventArgs.EntityAction.Changed, AppWizardUtils.JoinConnectionTable(currentConnectionName, currentSchema.TableName), False)

            ' Sets the RegenerateAll option to "True"; the dirty flag below is set only when the
            ' main form has a design-and-preview page open.
            AppInfoSettings.Current.SetOptionValue("RegenerateAll", "True", Nothing, CType(2, GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum))

            If Not MainForm.Instance Is Nothing AndAlso Not MainForm.Instance.CurrentDesignAndPreviewPage Is Nothing Then
                DesignAndPreviewPage.IsDirty = True
            End If

        Catch ex As Exception
            MessageBox.Show("Unable to save table settings due to exception: " & ex.Message)
        End Try

        ' This line is reached after a successful save, and also after an exception in the save
        ' block, which is reported.
        scmgr.IsNeedsRefresh = True


    End Sub

    ''' <summary>
    ''' Returns True without changes when there is no current column. Otherwise, if
    ''' ValidateValidationType rejects the new type for the column's LengthSet, the previous type is
    ''' put back and False returned; if it accepts, the read-only flags, trim and case settings,
    ''' formats and visible width are recomputed for the new type and the baseline updated. The
    ''' thread culture is restored in Finally.
    ''' </summary>
    Friend Shared Function ValidationTypeChanged(ByVal adjustVisibleWidth As Boolean, _
                                                 ByRef fieldProperties As FieldProperties) As Boolean

        Dim oldCultureInfo As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        Try
            FieldPropertiesDialog.TurnOnCurrentCulture()
            Dim listEntry As New ListItem

            Dim index As Integer = CInt(-1)
            Dim validationType As String = ""
            ' Grid entries are ListItems looked up by their Text; the Value is the internal type
            ' name compared below. An empty or unknown entry leaves validationType "".
            If Not fieldProperties.ValidationType.ToString.Trim.Equals("") Then
                index = SearchForElement(FieldProperties.validationTypeArrayList, _
                fieldProperties.ValidationType.ToString.Trim)
                If index <> -1 Then
                    listEntry = CType(FieldProperties.validationTypeArrayList(index), ListItem)
                    validationType = listEntry.Value
                End If
            End If

            If Not currentColumn Is Nothing Then
                If FieldPropertiesDialog.ValidateValidationType(validationType, currentColumn.LengthSet) Then
                    ' A scratch column receives the grid's values, so editability is judged on the
                    ' edited settings without touching currentColumn.
                    Dim column As New ColumnDefinition(currentColumn.InternalName, currentSchema)
                    FieldPropertiesDialog.SaveDataFromScreen(column, _
                    currentColumn, _
                   fieldProperties, _
                   currentKeysInfo, currentSchema)

                    Dim allowableValue As Boolean

                    allowableValue = FieldPropertiesDialog.DoesColumnSupportEditing(column, currentSchema)

                    ' Permitted values are read-only for identity or database-computed columns,
                    ' when the type has no display constraint, or when the column cannot be
                    ' edited; default value follows editability alone, and text box columns need
                    ' both a visible-width type and editability.
                    FieldProperties.PermittedValues_ReadOnly = _
                            currentColumn.Identity OrElse currentColumn.ComputedInDataBase OrElse _
                            Not (GalvaVik.Designer.Designer.DoesDisplayApplicationConstraintApply(validationType) AndAlso allowableValue)

                    FieldProperties.DefaultValue_ReadOnly = Not allowableValue

                    FieldProperties.TextBoxColumns_ReadOnly = _
                            Not (GalvaVik.Designer.Designer.DoesVisibleWidthApply(validationType) AndAlso allowableValue)

                    Dim selectTrimAllFunctionAL As ArrayList = _
                            GalvaVik.Designer.Designer.getSelectTrimFunction(validationType)

                    ' With no trim function for the type, TrimSpaces is read-only and blank;
                    ' otherwise it is reset to "No", and the Yes/No baseline is recorded for later
                    ' comparisons.
                    FieldProperties.TrimSpaces_ReadOnly = selectTrimAllFunctionAL.Count <= 0

                    If FieldProperties.TrimSpaces_ReadOnly Then
                        fieldProperties.TrimSpaces = ""
                    Else
                        fieldProperties.TrimSpaces = "No"
                    End If

                    FieldPropertiesDialog._previousTrimSpacesSet = FieldPropertiesDialog.ConvertYesNoToBoolean(fieldProperties.TrimSpaces)

                    Dim selectCaseFunctionAL As ArrayList = _
                            GalvaVik.Designer.Designer.getSelectCaseFunction(validationType)

                    FieldProperties.CaseConversion_ReadOnly = _
                            selectCaseFunctionAL.Count <= 0

                    Dim displayFormatAL As ArrayList = FieldProperties.displayForegionKeyAsArrayList
                    Dim tableFile As XmlTableDefinition

                    ' CaseConversion is cleared before PopulateCaseConversion so a choice valid
                    ' for the old type does not survive into the new one.
                    fieldProperties.CaseConversion = ""

                    FieldPropertiesDialog.PopulateCaseConversion(fieldProperties, column)

                    index = SearchForElement(FieldProperties.validationTypeArrayList, _
                    fieldProperties.ValidationType.ToString.Trim)
                    If index <> -1 Then
                        listEntry = CType(FieldProperties.validationTypeArrayList(index), ListItem)

                        ' Display and storage formats are repopulated for the new type from their
                        ' lists, starting from the current text of each.
                        fieldProperties.DisplayFormat = FieldPropertiesDialog.PopulateFormat(fieldProperties.DisplayFormat.ToString.Trim(), _
                                     FieldProperties.displayFormatArrayList, listEntry.Value, currentColumn, True, True)

                        fieldProperties.StorageFormat = FieldPropertiesDialog.PopulateFormat(fieldProperties.StorageFormat.ToString.Trim(), _
                              FieldProperties.storageFormatArrayList, listEntry.Value, currentColumn, True, False)
                    End If

                    '------------ clear the visible width value if validation type changes here ----------------
                    If fieldProperties.ValidationType.ToString.Trim <> FieldPropertiesDialog._previousValidationType Then
                        ' Only a real change from the baseline resets the visible width: with
                        ' adjustVisibleWidth set it becomes the default width computed from the
                        ' scratch column, or "" when visible width does not apply to its type.
                        If adjustVisibleWidth Then
                            If GalvaVik.Designer.Designer.DoesVisibleWidthApply(column.Type) Then
                                fieldProperties.TextBoxColumns = CalculateDefaultVisibleWidth(column)
                            Else
                                fieldProperties.TextBoxColumns = ""
                            End If
                        End If
                    End If
                    '---- end of clearing visible width value when validation type changes ----

                    FieldPropertiesDialog._previousValidationType = fieldProperties.ValidationType.ToString.Trim

                    Dim fieldName As String = ""
                    Dim selectedNode As DesignerTreeNode = mf.objTreeView.CurrentSelectedNode
                    If selectedNode.NodeType = DesignerTreeNode.TreeNodeType.DatabaseField Then
                        fieldName = selectedNode.Text.Replace("(added)", "").Replace("(deleted)", "").Replace("(renamed)", "").Replace("(changed)", "").Trim
                    End If
                Else
                    ' Rejected type: the grid value is put back from the baseline so the grid and
                    ' the stored settings stay in step.
                    fieldProperties.ValidationType = FieldPropertiesDialog._previousValidationType
                    Return False
                End If
            End If
            Return True
        Finally
            Try
                System.Threading.Thread.CurrentThread.CurrentCulture = oldCultureInfo
            Catch e As Exception
            End Try
        End Try
    End Function

    ''' <summary>
    ''' Resolves the tree selection into the Shared current-selection fields. With a linked
    ''' definition those come straight from it; without one, a table schema manager is found in the
    ''' local cache or through the schema manager, and its linked definition is used instead.
    ''' </summary>
    Friend Sub InitializeTableDefinition()
        ' Clears the previous key list in place before it is replaced below.
        If Not IsNothing(currentKeysInfo) Then
            currentKeysInfo.Clear()
        End If

        ' The reset runs once per True flag: scmgr is reloaded from the common schema manager and
        ' the cache emptied before any lookup below.
        If refreshDatabaseProperties Then
            scmgr = Designer.SchemaManagement.Common.SchemaMgr
            _tableInfoLocalCache.Clear()
            refreshDatabaseProperties = False
        End If

        ' Read through mf; unlisted node types only set hide, and the rest of the method still
        ' runs with them.
        currentSelectedNode = mf.objTreeView.CurrentSelectedNode

        Select Case currentSelectedNode.NodeType
            Case DesignerTreeNode.TreeNodeType.DatabaseQuery, DesignerTreeNode.TreeNodeType.DatabaseTable, DesignerTreeNode.TreeNodeType.DatabaseField, DesignerTreeNode.TreeNodeType.DatabaseView
            Case Else
                hide = True
        End Select

        ' The node's Tag holds the connection name; a Nothing tag becomes "" so the string
        ' comparisons below work on a string.
        currentConnectionName = currentSelectedNode.Tag
        If IsNothing(currentConnectionName) Then
            currentConnectionName = ""
        End If

        ' Exotic naming cludge for fields.
        If currentSelectedNode.NodeType = DesignerTreeNode.TreeNodeType.DatabaseField Then
            currentFieldName = currentSelectedNode.Text.Replace("(added)", "").Replace("(deleted)", "").Replace("(renamed)", "").Replace("(changed)", "").Trim
        End If

        ' A field node's table is its parent node, while table, query and view nodes name the
        ' table themselves.
        If currentSelectedNode.NodeType = DesignerTreeNode.TreeNodeType.DatabaseField Then
            selectedTableName = TableNamingManager.GetSchemaAndTableName(currentSelectedNode.Parent)
        Else
            selectedTableName = TableNamingManager.GetSchemaAndTableName(currentSelectedNode)
        End If

        ' The schema-and-table name is converted, with the connection name, to the unique name
        ' form the schema manager lookups below take.
        selectedTableName = TableNamingManager.GetTableUniqueName(currentConnectionName, "", selectedTableName)

        If currentSelectedNode.NodeType = DesignerTreeNode.TreeNodeType.DatabaseField Then
            currentFieldName = currentSelectedNode.Text.Replace("(added)", "").Replace("(deleted)", "").Replace("(renamed)", "").Replace("(changed)", "").Trim
        Else
            currentFieldName = ""
        End If

        ' The currentTableDefinition is already read-locked since the currently linked version is in memory with read-lock
        currentTableDefinition = scmgr.GetCurrentlyLinkedTableDefinition(selectedTableName)
        Dim dbName As String

        If IsNothing(currentTableDefinition) Then

            Dim _dbConnectionList As DatabaseConnectionList = New DatabaseConnectionList
            Dim _dbConnection As BaseClasses.Configuration.DatabaseConnection
            Dim _dbServer As String

            Dim found As Boolean = False
            'To resolve memory leaks
            For Each _dbConnection In _dbConnectionList.GetArrayList

                ' Connection names are compared upper-cased, so "Main" and "MAIN" match; the first
                ' match supplies server and database names, which stay unset when nothing matches.
                If BaseClasses.Utils.StringUtils.InvariantUCase(_dbConnection.ConnectionName).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(currentConnectionName)) Then
                    _dbServer = _dbConnection.DatabaseServer
                    dbName = _dbConnection.DatabaseName

                    Exit For
                End If
            Next

            'To resolve memory leaks
            found = False
            ' A cached manager is reused only when connection, database and table name all match
            ' ignoring case.
            For Each _TableSchemaManager As TableSchemaManager In _tableInfoLocalCache
                If BaseClasses.Utils.StringUtils.InvariantUCase(_TableSchemaManager.ConnectionName).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(currentConnectionName)) AndAlso _
                   BaseClasses.Utils.StringUtils.InvariantUCase(_TableSchemaManager.DatabaseName).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(dbName)) AndAlso _
                   BaseClasses.Utils.StringUtils.InvariantUCase(_TableSchemaManager.TableName).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(selectedTableName)) Then
                    tableInfo = _TableSchemaManager
                    found = True
                    Exit For
                End If
            Next

            If Not found Then
                ' The lookup tries server, database and table first and falls back to table and
                ' connection.
                tableInfo = scmgr.GetTableSchemaManager(_dbServer, dbName, selectedTableName)
                If tableInfo Is Nothing Then
                    tableInfo = scmgr.GetTableSchemaManager(selectedTableName, currentConnectionName)
                End If
            End If

            ' The resolved manager's linked definition becomes the schema; keys and column are
            ' read only when it exists.
            currentTableDefinition = tableInfo.GetCurrentlyLinkedTableDefinition
            currentSchema = currentTableDefinition

            If Not IsNothing(currentTableDefinition) Then
                currentKeysInfo = TabUtils.GetForeignKeyInfo(tableInfo.GetCurrentlyLinkedTableDefinition)
                currentColumn = TabUtils.FindColumn(currentSchema.GetColumns, currentFieldName)
            End If

            ' Remembered so a later selection of the same table can skip the schema manager lookup
            ' until the next reset.
            _tableInfoLocalCache.Add(tableInfo)
        Else


            If Not IsNothing(currentTableDefinition) Then
                currentSchema = currentTableDefinition
            Else
                currentSchema = scmgr.GetCurrentlyLinkedTableDefinition(selectedTableName, _
                                                                        currentConnectionName, Nothing)

            End If

            ' Foreign-key info is read from the schema for every node type; the column is looked
            ' up only when a field is selected.
            currentKeysInfo = TabUtils.GetForeignKeyInfo(currentSchema)

            If currentFieldName <> "" Then
                ' Looked up by any of its names; for non-query nodes two fallbacks follow: a
                ' search of the schema's columns, then a definition built from the live database
                ' schema.
                currentColumn = currentTableDefinition.GetColumnByAnyName(currentFieldName)
                ' nasty chunk of code to handle the fact that
                ' when a new field(.NET field) is added but we haven't 
                ' yet saved it, we don't add a column definition when
                ' we add a ".NET field". Hence not finding the column 
                ' definition is not an error
                If Not (currentSelectedNode.NodeType = DesignerTreeNode.TreeNodeType.DatabaseQuery) Then
                    If IsNothing(currentColumn) Then
                        currentColumn = TabUtils.FindColumn(currentSchema.GetColumns, currentFieldName)
                        If IsNothing(currentColumn) Then
                            Try
                                ' If reading the live schema throws, the user is warned that the
                                ' table cannot be reached and the tree selection moves to the
                                ' database node.
                                Dim temp As XmlTableDefinition = scmgr.GetTableDefinitionAccordingToSchema(currentConnectionName, selectedTableName)
                                currentColumn = temp.GetColumnByAnyName(currentFieldName)
                            Catch ex As Exception
                                Dim tName As String = TableNamingManager.GetSchemaAndTableDisplayText(selectedTableName, False)
                                MessageBox.Show(Me, "Unable to connect to " & tName & " table.", "Unreachable Table", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                mf.objTreeView.CurrentSelectedNode = mf.objTreeView.DatabaseNode()
                            End Try
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The table-name check only warns; the result always comes from ValidateDialog, and an
    ''' exception in the check is reported and likewise does not stop it.
    ''' </summary>
    Friend Shared Function ValidateProperties(ByRef fieldProperties As FieldProperties, ByVal oldValue As String) As Boolean
        Try
            Dim selectedTable As String = ""
            Dim tableAdded As Boolean = False

            If Not GalvaVik.Designer.SchemaManagement.TableSchemaManager.IsValidTableName(selectedTableName) Then
                MessageBox.Show("Unable to save changes because table name is not valid for GalvaVik Designer.", "Invalid Table Name", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If

        Catch ex As Exception
            MessageBox.Show("Unable to save table settings due to exception: " & ex.Message, "Unable to Save", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try

        Return ValidateDialog(fieldProperties, oldValue)
    End Function

    ''' <summary>
    ''' Checks the field grid before saving, stopping at the first failure with a message and False.
    ''' Order: Boolean format spacing, display name, then, when the type equals the baseline,
    ''' display format, type against length and storage format; then default value, permitted
    ''' values, text box columns and a Required prompt. Any exception is reported and gives False.
    ''' </summary>
    Friend Shared Function ValidateDialog(ByRef fieldProperties As FieldProperties, ByVal oldValue As String) As Boolean
        Dim oldCultureInfo As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        Dim listEntry As ListItem
        Dim index As Integer = 0
        Try
            SharedFunctions.TurnOnCurrentCulture()

            ' changed "Boolean" to "Yes, No" for bool format settings, remove old xtra spaces
            If Not Information.IsNothing(fieldProperties.ValidationType) AndAlso _
            fieldProperties.ValidationType.ToString.Trim.Equals("Boolean") Then
                ' Example: a Boolean format "Yes , No" is stored as "Yes,No".
                fieldProperties.DisplayFormat = RemoveExtraFormatSpaces(fieldProperties.DisplayFormat.ToString.Trim)
                fieldProperties.StorageFormat = RemoveExtraFormatSpaces(fieldProperties.StorageFormat.ToString.Trim)
            End If

            ' The label text must be non-blank; whitespace only counts as blank.
            If fieldProperties.LabelText.Trim = "" Then
                MessageBox.Show("Please specify a display name.", "Missing Field", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If

            ' currentColumn is not set for a new field that is not saved yet; the Catch below then
            ' fails the validation. The new column receives the grid values, and its Type is
            ' what the validation type check below uses.
            Dim column As New ColumnDefinition(currentColumn.InternalName, currentSchema)
            FieldPropertiesDialog.SaveDataFromScreen(column, currentColumn, fieldProperties, currentKeysInfo, currentSchema)

            ' Validation on save to handle the separate setting of validation type of 1.5.2
            If fieldProperties.ValidationType.ToString.Trim.Equals(FieldPropertiesDialog._previousValidationType) Then
                ' Formats are checked only when the validation type equals the baseline, that is
                ' once ValidationTypeChanged has accepted the type and repopulated the formats.
                If FieldProperties.DisplayFormat_ReadOnly = False Then
                    index = SearchForElement(FieldProperties.displayFormatArrayList, _
                    fieldProperties.DisplayFormat.ToString.Trim)
                    If index <> -1 Then
                        listEntry = CType(FieldProperties.displayFormatArrayList(index), ListItem)
                        'display format should validate property validation type
                        If Not ValidateDisplayFormat(listEntry.Text, listEntry, listEntry.Value, False, fieldProperties) Then
                            Return False
                        End If
                    End If
                End If

                If Not FieldPropertiesDialog.ValidateValidationType(column.Type, currentColumn.LengthSet) Then
                    Return False
                End If

                If FieldProperties.StorageFormat_ReadOnly = False Then
                    index = SearchForElement(FieldProperties.storageFormatArrayList, fieldProperties.StorageFormat.ToString.Trim)
                    If index <> -1 Then
                        listEntry = CType(FieldProperties.storageFormatArrayList(index), ListItem)

                        If Not ValidateStorageFormat(listEntry.Text, listEntry, listEntry.Value, fieldProperties) Then
                            Return False
                        End If
                    End If
                End If
            End If

            index = SearchForElement(FieldProperties.validationTypeArrayList, fieldProperties.ValidationType.ToString.Trim)
            If index <> -1 Then
                listEntry = CType(FieldProperties.validationTypeArrayList(index), ListItem)

                ' The default value is checked, and possibly reformatted in place through the
                ' ByRef argument, using the type's internal name.
                If Not ValidateDefaultValue(fieldProperties.DefaultValue, listEntry.Value, False, fieldProperties) Then
                    Return False
                End If
            End If

            Dim caseConversion As String = ""

            ' The case conversion's internal value is passed on so ValidateConstraint applies
            ' lower or upper case to the permitted values before checking them.
            index = SearchForElement(FieldProperties.caseConversionArrayList, fieldProperties.CaseConversion.ToString.Trim)

            If index <> -1 Then
                listEntry = CType(FieldProperties.caseConversionArrayList(index), ListItem)
                caseConversion = listEntry.Value
            End If

            index = SearchForElement(FieldProperties.validationTypeArrayList, fieldProperties.ValidationType.ToString.Trim)

            If index <> -1 Then
                listEntry = CType(FieldProperties.validationTypeArrayList(index), ListItem)

                If Not ValidateConstraint(fieldProperties.PermittedValues, listEntry.Value, caseConversion, _
                False, fieldProperties) Then
                    Return False
                End If
            End If

            ' need the original length by checking with the regular expression so we 
            ' can differentiate between null and bad length value

            If Not fieldProperties.TextBoxColumns.Trim.Equals("") Then
                ' Blank text box columns are accepted. Otherwise numbersOnly is the value passed
                ' through RemoveInvalidCharsFromString with the ten digits as the allowed set; if
                ' that leaves nothing, the width counts as missing and fails only when
                ' IsVisibleWidthRequired says the type needs one.
                Dim origin As String = fieldProperties.TextBoxColumns
                Dim numbersOnly As String = BaseClasses.Utils.StringUtils.RemoveInvalidCharsFromString( _
                                                        "0123456789".ToCharArray(), fieldProperties.TextBoxColumns)

                If numbersOnly = "" Then
                    index = SearchForElement(FieldProperties.validationTypeArrayList, fieldProperties.ValidationType.ToString.Trim)
                    If index <> -1 Then
                        listEntry = CType(FieldProperties.validationTypeArrayList(index), ListItem)
                        If GalvaVik.Designer.Designer.IsVisibleWidthRequired(currentColumn, listEntry.Value) Then
                            MessageBox.Show("Please specify the number of text box columns.", "Missing Field", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            Return False
                        End If
                    End If
                Else
                    Dim otherStuff As String = numbersOnly.Replace("0", "").Replace("1", "").Replace("2", "").Replace("3", "").Replace("4", "").Replace("5", "").Replace("6", "").Replace("7", "").Replace("8", "").Replace("9", "")
                    If otherStuff = "" Then
                        ' there are no other invalid characters so check for length
                        Dim visibleWidthValue As Long = 0
                        Try
                            Dim lengthSet As String = currentColumn.LengthSet
                            Try
                                ' A value too long to parse becomes 1025 when it has more than 15
                                ' characters, so a 1024 cap below applies; for example a 20-digit
                                ' entry is reset to "1024" and validation succeeds.
                                visibleWidthValue = Long.Parse(TablePropertiesDisplay.ConvertDecimalToIntString(numbersOnly))
                            Catch ex As Exception
                                If numbersOnly.Length > 15 Then
                                    visibleWidthValue = 1025 ' this is ok since Long.MaxValue is 18 digits
                                End If
                            End Try
                            ' Without a LengthSet only the 1024 cap applies: above it the value is
                            ' reset to "1024" and True returned at once; otherwise Exit Try skips
                            ' the remaining width checks.
                            If lengthSet.Trim = "" Then
                                If visibleWidthValue > 1024 Then
                                    MessageBox.Show("The text box columns value specified is larger than the generated application's web brower can render.  Click OK to continue to set the text box column value to the maximum possible value.", "Value Too Large For Web Browser", MessageBoxButtons.OK, MessageBoxIcon.Question)
                                    ' reset field property value to maximum 
                                    fieldProperties.TextBoxColumns = "1024"
                                    Return True
                                Else
                                    Exit Try ' no need to try the rest
                                End If
                            End If

                            Dim currentMaxColumns As Integer = 0

                            Dim selectedFormat As String = ""

                            ' The maximum starts from the default width for the scratch column;
                            ' for string types it is replaced by the integer part of LengthSet,
                            ' e.g. "50" gives 50 and "10.2" gives 10.
                            currentMaxColumns = CalculateDefaultVisibleWidth(column)

                            'also select the displayFormat if the validation type is "String"
                            If column.Type = "String" OrElse column.Type = "Very Large String" Then
                                If Len(column.LengthSet) > 0 Then
                                    Dim i As Integer = column.LengthSet.IndexOf("."c)
                                    If i < 0 Then
                                        currentMaxColumns = column.LengthSet
                                    Else
                                        currentMaxColumns = column.LengthSet.Substring(0, i)
                                    End If
                                End If
                            End If

                            ' Order of checks: above 1024 is reset and accepted, zero or less is
                            ' rejected, and above the column maximum asks OK/Cancel. Example: 80
                            ' for a 50-character column prompts; Cancel restores oldValue and
                            ' returns False, OK keeps 80.
                            If visibleWidthValue > 1024 Then
                                MessageBox.Show("The text box columns value specified is larger than the generated application's web brower can render.  Click OK to continue to set the text box column value to the maximum possible value.", "Value Too Large For Web Browser", MessageBoxButtons.OK, MessageBoxIcon.Question)

                                ' reset field property value to maximum 
                                fieldProperties.TextBoxColumns = "1024"
                                Return True
                            End If

                            If visibleWidthValue <= 0 Then
                                MessageBox.Show("Please specify a text box columns value that is greater than 0.", "Value Too Small", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                Return False
                            End If

                            If visibleWidthValue > currentMaxColumns Then ' got here from scrollbar
                                If MessageBox.Show("The text box columns value specified is larger than the amount of space needed to display the maximum amount of data that can be stored in the database.  ", "Value Too Large For Database", MessageBoxButtons.OKCancel) _
                                = DialogResult.Cancel Then
                                    ' reset field property value to before editing
                                    fieldProperties.TextBoxColumns = oldValue
                                    Return False
                                End If
                            End If

                        Catch ex As Exception
                            MessageBox.Show(ex.Message, "Value Out of Range", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            Return False
                        End Try
                    Else
                        MessageBox.Show("Please specify a valid visible width.", "Invalid Field", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Return False
                    End If
                End If
            End If

            ' All three conditions are evaluated (And, not AndAlso). When a default is newly given
            ' to a required field whose column had none, the user may turn Required off; Yes sets
            ' "No", while No or Cancel keep it, and both paths return True.
            If currentColumn.DefaultValue = "" _
            And Not fieldProperties.DefaultValue = "" _
            And FieldPropertiesDialog.ConvertYesNoToBoolean(fieldProperties.Required) = True Then
                Dim result As DialogResult = MessageBox.Show("Now that you have specified a default value, the " & currentColumn.DisplayName & " field may not be required. Would you like to make this field not required?", "Turn Off Required Field?", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
                If result = DialogResult.Yes Then
                    fieldProperties.Required = "No"
                    Return True
                End If
            End If

            Return True

        Catch ex As Exception
            MessageBox.Show("Unable to save table settings due to exception: " & ex.Message, "Unable to Save", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        Finally
            Try
                System.Threading.Thread.CurrentThread.CurrentCulture = oldCultureInfo
            Catch e1 As Exception
            End Try
        End Try
    End Function

    ''' <summary>
    ''' Looks up the chosen case conversion by its display text and applies its value to the
    ''' permitted values; an unknown entry leaves them untouched. The function has no Return, so it
    ''' yields Nothing.
    ''' </summary>
    Public Shared Function CaseConvestion_SelectedValueChanged(ByRef fieldProperties As FieldProperties) As Object
        Dim listEntry As ListItem
        Dim validationType As String = ""

        Dim index As Integer = CInt(-1)

        index = SearchForElement(FieldProperties.caseConversionArrayList, fieldProperties.CaseConversion.ToString.Trim)
        If index <> -1 Then
            listEntry = CType(FieldProperties.caseConversionArrayList(index), ListItem)

            If Not IsNothing(listEntry) Then
                validationType = listEntry.Value
            End If
            UpdateConstraintValueByCase(fieldProperties.PermittedValues, validationType, fieldProperties)
        End If
    End Function

    ''' <summary>
    ''' Ignores the incoming constraintValue and rereads PermittedValues, applies the case
    ''' conversion, and accepts an empty list. String-like types must start with a single quote; all
    ''' others must not start with a single or double quote, and numeric types are split on commas
    ''' and each item checked silently. Example: Number "1, 2, x" fails on "x"; String "blue,
    ''' 'green'" fails on its first character.
    ''' </summary>
    Public Shared Function ValidateConstraint(ByRef constraintValue As String, ByVal validationType As String, _
                                              ByVal caseConversion As String, ByVal silent As Boolean, ByRef fieldProperties As FieldProperties) As Boolean

        ' not setting along with case conversion as by the time the screen/dialog is loaded, 
        ' it is already set, in case select option, after it is used it is set
        constraintValue = fieldProperties.PermittedValues

        UpdateConstraintValueByCase(constraintValue, caseConversion, fieldProperties)

        If constraintValue = "" Then
            Return True
        End If

        Select Case validationType
            Case "String", "Country", "Credit Card Number", "Email", "File", "Password", "Web Url", "USA Phone Number", "USA State", "USA Zip Code"
                ' check if constraint value starts with '
                If Not constraintValue.Substring(0, 1) = "'" Then
                    MessageBox.Show("Permitted values for this validation type must begin with a single quotation.  An example of a valid permitted values list is: 'blue' , 'green' , 'yellow' , 'black'", "Invalid Permitted Values List", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False
                End If

            Case "Boolean"
                ' check if constraint value does not start and end with '
                If constraintValue.Substring(0, 1) = "'" OrElse constraintValue.Substring(0, 1) = Chr(34) Then
                    MessageBox.Show("Permitted values for this validation type must NOT begin with a quotation.  An example of a valid permitted values list is: True, False", "Invalid Permitted Values List", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False
                End If
            Case Else
                ' check if constraint value does not start and end with '
                If constraintValue.Substring(0, 1) = "'" OrElse constraintValue.Substring(0, 1) = Chr(34) Then
                    MessageBox.Show("Permitted values for this validation type must NOT begin with a quotation.  An example of a valid permitted values list is: 1, 2, 3, 4", "Invalid Constraint Value", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False
                End If
                ' for non-string, non-boolean, validate each value
                Select Case validationType
                    ' Only these numeric types get per-item checks; other non-string, non-Boolean
                    ' types are checked only for the leading quote.
                    Case "Currency", "Number", "Latitude", "Longitude", "Percentage"
                        Dim arrValue As String() = constraintValue.Split(","c)
                        For Each valueStr As String In arrValue
                            valueStr = valueStr.Trim
                            If Not ValidateDefaultValue(valueStr, validationType, True, fieldProperties) Then
                                MessageBox.Show(valueStr & " is not a valid permitted value for this validation type.  An example of a valid permitted values list is: 1, 2, 3, 4", "Invalid Permitted Values List", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                Return False
                            End If
                        Next
                End Select

        End Select

        Return True
    End Function

    ''' <summary>
    ''' Always trims and writes the result back to PermittedValues; only "lower" and "upper" change
    ''' case, using the invariant culture, so " 'Red' " with "upper" becomes "'RED'". "title",
    ''' "capitalize_sentence" and any other value leave the trimmed text as it is.
    ''' </summary>
    Public Shared Sub UpdateConstraintValueByCase(ByRef constraintValue As String, ByVal caseConversion As String, ByRef fieldProperties As FieldProperties)
        constraintValue = constraintValue.Trim
        Select Case caseConversion
            Case "lower"
                ' don't turn the constraint values to lower or upper case unless requested.
                ' Note that its possible for lists to case sensitive, such as the validation type
                ' regular expression lists. We SHOULD have disabled the case conversion setting
                ' for validation types that are case sensitive, such as regular expression but
                ' better to be safe and not alter the constraint values (list) without being asked to
                constraintValue = constraintValue.ToLower(System.Globalization.CultureInfo.InvariantCulture)
            Case "upper"
                constraintValue = constraintValue.ToUpper(System.Globalization.CultureInfo.InvariantCulture)
            Case "title", "capitalize_sentence"
        End Select
        fieldProperties.PermittedValues = constraintValue
    End Sub

    ''' <summary>
    ''' Checks a default value against the column's type. On success it rewrites defaultValue
    ''' (ByRef) into the column's display format. Any exception that reaches the outer Catch makes
    ''' the function return False, with a message unless silent is set.
    ''' </summary>
    Public Shared Function ValidateDefaultValue(ByRef defaultValue As String, ByVal validationType As String, _
                                                ByVal silent As Boolean, ByVal fieldProperties As FieldProperties) _
    As Boolean
        Dim listEntry As ListItem
        Dim dataCol As BaseClasses.Data.BaseColumn
        Dim index As Integer
        Dim validInput As Boolean = True
        Dim message As String = ""
        Dim value As BaseClasses.Data.ColumnValue

        Try
            index = CInt(-1)

            message = validationType

            ' A scratch column with the DB format cleared and the current column's database type
            ' and server type copied, so GetDataColumn builds a typed column for this field
            ' without altering currentColumn.
            Dim fieldWithInformation As ColumnDefinition = New ColumnDefinition(currentColumn.InternalName, currentSchema)
            fieldWithInformation.DBFormat = ""
            fieldWithInformation.DatabaseType = currentColumn.DatabaseType
            fieldWithInformation.TableDef.Connection.TypeOfServer = currentColumn.TableDef.Connection.TypeOfServer

            dataCol = GetDataColumn(selectedTableName, fieldWithInformation)
            ' When the current display format is found and valid, it becomes the data column's
            ' display format; a percentage type with no format gets the custom percentage pattern.
            index = SearchForElement(FieldProperties.displayFormatArrayList, fieldProperties.DisplayFormat. _
            ToString.Trim)
            If index <> -1 Then
                listEntry = CType(FieldProperties.displayFormatArrayList(index), ListItem)

                'pass in fieldProperties for 2-way binding when tab/shift+tab from default value text box to others in Screen Level.
                If ValidateDisplayFormat(listEntry.Text, listEntry, listEntry.Value, False, fieldProperties) Then
                    ' set the displayformat by selected validation type
                    Try
                        If fieldWithInformation.Format = "" AndAlso listEntry.Value = "Percentage" Then
                            fieldWithInformation.Format = "0.##########\%"
                        End If
                        dataCol.DisplayFormat = fieldWithInformation.Format

                    Catch ex As Exception

                    End Try
                End If
            End If

            ' A blank default skips parsing and stays valid. A parse that throws, or yields an
            ' empty string, marks it invalid and starts the fallback below.
            If Not IsNothing(dataCol) And Not (defaultValue.Trim = "") Then
                ' handle the default value according to the display format
                Try
                    value = dataCol.ParseValue(defaultValue)

                    If value.ToString = "" Then
                        validInput = False
                    Else
                        validInput = True
                    End If

                    If validInput Then
                        Select Case validationType
                            ' Credit card defaults are reformatted with sixteen digit
                            ' placeholders; the types listed next use the column's format, with
                            ' "S" for a USA State column that has none, and a format containing a
                            ' single quote leaves the text unchanged.
                            Case "Credit Card Number"
                                'these validation types take "#" as a valid number format, to startover from half-way-through entry
                                defaultValue = dataCol.FormatValue(value, "################")
                            Case "Country", "Currency", "Email", "File", "Number", "Latitude", "Longitude", "Percentage", "Web Url", "USA Phone Number", "USA State", "USA Zip Code"
                                Dim format As String = fieldWithInformation.Format
                                If validationType = "USA State" Then
                                    Dim maxLength As Long = 0
                                    If currentColumn.LengthSet = "" Then
                                        maxLength = 100
                                    Else
                                        Try
                                            maxLength = System.Convert.ToInt64(Decimal.Parse(currentColumn.LengthSet))
                                        Catch ex As Exception
                                            maxLength = 100
                                        End Try
                                    End If
                                    If format = "" Then
                                        format = "S"
                                    End If
                                End If
                                'does not work if display format is a '' char
                                If format.IndexOf("'") < 0 Then
                                    defaultValue = dataCol.FormatValue(value, format)
                                End If
                                If defaultValue.ToString() = "" Then
                                    validInput = False
                                End If
                        End Select
                        If Not (validInput) Then
                            validInput = True 'reset the validInput ( we handled it in Case Statment)
                        End If
                    End If

                Catch
                    validInput = False
                End Try
            End If

            ' Fallback for entries that name another table's column: the entry's Value is taken as
            ' a table name and the Text, after that name and one more character, as a column
            ' display name; e.g. Value "Customers" and Text "Customers.Name" give "Name". If that
            ' column's type differs, the check is repeated with it and the message names both
            ' types.
            If Not validInput Then
                validInput = True
                dataCol = Nothing
                Dim selectedText As String = ""
                Dim formatSelectedText As String = ""
                Dim validationTypeText As String = ""
                Dim displayTextName As String = ""

                selectedText = listEntry.Value.ToString
                displayTextName = listEntry.Text.Substring(selectedText.Length + 1)
                If displayTextName <> "" Then
                    Dim selectedTableDefinition As XmlTableDefinition = _
                                    scmgr.GetCurrentlyLinkedTableDefinition(selectedText, currentSchema.ConnectionName, Nothing)
                    Dim savedType As String = fieldWithInformation.Type
                    fieldWithInformation = selectedTableDefinition.GetColumnByDisplayName(displayTextName)
                    If Not IsNothing(fieldWithInformation) Then
                        If savedType <> fieldWithInformation.Type Then
                            dataCol = FieldPropertiesDialog.GetDataColumn(selectedText, fieldWithInformation)
                            Select Case selectedText
                                Case Else
                                    validationType = fieldWithInformation.Type
                                    message = message & " or " & validationType
                            End Select
                        End If
                    End If
                End If

                ' Without a data column from the fallback the value stays invalid and the message
                ' below is shown.
                If IsNothing(dataCol) Then
                    validInput = False
                End If
                Try
                    index = SearchForElement(FieldProperties.displayFormatArrayList, fieldProperties.DisplayFormat. _
                    ToString.Trim)
                    If index <> -1 Then
                        listEntry = CType(FieldProperties.displayFormatArrayList(index), ListItem)

                        'pass in fieldProperties for 2-way binding when tab/shift+tab from default value text box to others in Screen Level.
                        If ValidateDisplayFormat(listEntry.Text, listEntry, listEntry.Value, False, fieldProperties) Then
                            ' set the displayformat by selected validation type
                            Try
                                index = SearchForElement(FieldProperties.validationTypeArrayList, fieldProperties.ValidationType. _
                                ToString.Trim)
                                If index <> -1 Then
                                    listEntry = CType(FieldProperties.validationTypeArrayList(index), ListItem)
                                    If fieldWithInformation.Format = "" AndAlso listEntry.Value = "Percentage" Then
                                        fieldWithInformation.Format = "0.##########\%"
                                    End If
                                    dataCol.DisplayFormat = fieldWithInformation.Format
                                End If
                            Catch ex As Exception
                                'possible exception is invalid format for a particular validation type
                            End Try
                        End If
                    End If

                    If Not IsNothing(dataCol) And Not (defaultValue.Trim = "") Then
                        ' handle the default value according to the display format
                        Try
                            value = dataCol.ParseValue(defaultValue)

                            If value.ToString = "" Then
                                validInput = False
                            Else
                                validInput = True
                            End If

                            If validInput Then
                                Select Case validationType
                                    Case "Credit Card Number"
                                        'these validation types take "#" as a valid number format, to startover from half-way-through entry
                                        defaultValue = dataCol.FormatValue(value, "################")
                                    Case "Country", "Currency", "Email", "File", "Number", "Latitude", "Longitude", "Percentage", "Web Url", "USA Phone Number", "USA State", "USA Zip Code"
                                        Dim format As String = fieldWithInformation.Format
                                        If validationType = "USA State" Then
                                            Dim maxLength As Long = 0
                                            If fieldWithInformation.LengthSet = "" Then
                                                maxLength = 100
                                            Else
                                                Try
                                                    maxLength = System.Convert.ToInt64(Decimal.Parse(fieldWithInformation.LengthSet))
                                                Catch ex As Exception
                                                    maxLength = 100
                                                End Try
                                            End If
                                            If format = "" Then
                                                format = "S"
                                            End If
                                        End If
                                        defaultValue = dataCol.FormatValue(value, format)
                                        If defaultValue.ToString() = "" Then
                                            validInput = False
                                        End If
                                End Select
                                If Not (validInput) Then
                                    validInput = True 'reset the validInput ( we handled it in Case Statment)
                                End If
                            End If

                        Catch
                            validInput = False
                        End Try
                    End If

                Catch
                    validInput = False
                End Try
            End If

            ' The message names the validation type, plus the fallback column's type when one was
            ' tried; silent callers such as ValidateConstraint show their own message instead.
            If Not validInput Then
                If Not silent Then
                    MessageBox.Show("Invalid default value entered.  Please enter a constant that is a valid " & message & ".", "Invalid Default Value", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
                validInput = False
            End If

            Return validInput
        Catch
            ' Reached, for instance, when no display-format entry was found before the fallback
            ' needs one; the function then ends without a Return and yields False.
            If Not silent Then
                MessageBox.Show("Invalid default value entered.  Please enter a constant that is a valid " & message & ".", "Invalid Default Value", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        End Try
    End Function

    ''' <summary>
    ''' A format counts as valid when assigning it as the DbFormat of a typed data column for the
    ''' field does not throw; a missing data column also counts as invalid. The selected item's
    ''' value overrides the format argument and a "&lt;Custom Format&gt;" prefix is stripped, e.g.
    ''' "&lt;Custom Format&gt;#,##0" becomes "#,##0". Exceptions are logged and a failure is always
    ''' shown.
    ''' </summary>
    Public Shared Function ValidateStorageFormat(ByVal format As String, ByVal selectedItem As System.Web.UI.WebControls.ListItem, _
                                                 ByVal validationType As String, ByVal fieldProperties As FieldProperties) As Boolean
        Dim validInput As Boolean = False

        ' combo box problem fix
        If Not IsNothing(selectedItem) Then
            format = selectedItem.Value.Trim
            If format.StartsWith("<Custom Format>") Then
                format = format.Replace("<Custom Format>", "")
            End If
        End If

        Dim column As New ColumnDefinition(currentColumn.InternalName, currentSchema)
        column.Format = ""
        column.DatabaseType = currentColumn.DatabaseType
        column.TableDef.Connection.TypeOfServer = currentColumn.TableDef.Connection.TypeOfServer

        Try
            Dim dataCol As BaseClasses.Data.BaseColumn = GetDataColumn(selectedTableName, column)

            If Not IsNothing(dataCol) Then
                Try
                    dataCol.DbFormat = format
                    validInput = True
                Catch ex As Exception
                    CommonUtils.LogEvent("Invalid stored format", "", "FieldPropertiesDialog.ValidateStorageFormat", ex, EventLogEntryType.Information)
                    validInput = False
                End Try
            End If
        Catch ex As Exception
            CommonUtils.LogEvent("Invalid stored format", "", "FieldPropertiesDialog.ValidateStorageFormat", ex, EventLogEntryType.Information)
            validInput = False
        End Try

        If Not validInput Then
            MessageBox.Show("Invalid storage format for the validation type selected.  Please select a valid storage format from the list or supply a valid custom one.", "Invalid Storage Format", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If

        Return validInput
    End Function

    ''' <summary>
    ''' Same item handling as ValidateStorageFormat, but validity comes from the data column's
    ''' IsValidToDisplayStringFormat; exceptions are logged, and silent suppresses only the message
    ''' box.
    ''' </summary>
    Friend Shared Function ValidateDisplayFormat(ByVal format As String, ByVal selectedItem As System.Web.UI.WebControls.ListItem, _
                                                  ByVal validationType As String, ByVal silent As Boolean, _
                                                  ByVal fieldProperties As FieldProperties) As Boolean

        Dim validInput As Boolean = False
        Try
            ' combo box problem fix
            If Not IsNothing(selectedItem) Then
                format = selectedItem.Value.Trim

                If format.StartsWith("<Custom Format>") Then
                    format = format.Replace("<Custom Format>", "")
                End If
            End If

            Dim column As New ColumnDefinition(currentColumn.InternalName, currentSchema)
            column.DBFormat = ""
            column.DatabaseType = currentColumn.DatabaseType
            column.TableDef.Connection.TypeOfServer = currentColumn.TableDef.Connection.TypeOfServer

            Dim dataCol As BaseClasses.Data.BaseColumn = GetDataColumn(selectedTableName, column)
            If Not IsNothing(dataCol) Then
                Try
                    validInput = dataCol.IsValidToDisplayStringFormat(format)
                Catch ex As Exception
                    CommonUtils.LogEvent("Invalid display format", "", "FieldPropertiesDialog.ValidateDisplayFormat", ex, EventLogEntryType.Information)
                    validInput = False
                End Try
            End If
        Catch ex As Exception
            CommonUtils.LogEvent("Invalid display format", "", "FieldPropertiesDialog.ValidateDisplayFormat", ex, EventLogEntryType.Information)
            validInput = False
        End Try

        If Not validInput AndAlso Not silent Then
            MessageBox.Show("Invalid display format for the validation type selected.  Please select a valid display format from the list or supply a valid custom one.", "Invalid Display Format", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If

        Return validInput
    End Function


    ''' <summary>
    ''' Linear search comparing each ListItem's trimmed Text with the trimmed search text,
    ''' case-sensitively; returns the first index, or -1 for no match or an empty list. Example: for
    ''' ["String", "Number"] the text " Number " gives 1. Every element must be a ListItem.
    ''' </summary>
    Friend Shared Function SearchForElement(ByVal arrayList As ArrayList, ByVal searchItem As String) As Integer
        Dim index As Integer = CInt(-1)
        If arrayList.Count > 0 Then
            Dim listEntry As ListItem
            Dim i As Integer
            For i = 0 To arrayList.Count - 1
                listEntry = CType(arrayList(i), ListItem)
                If listEntry.Text.Trim.Equals(searchItem.Trim) Then
                    index = i
                    Return index
                End If
            Next i
        End If
        Return CInt(-1)
    End Function

    ' changed "Boolean" to "Yes, No" for bool format settings, remove old xtra spaces
    Friend Shared Function RemoveExtraFormatSpaces(ByVal selectedValue As String) As String
        ' Splits on commas, trims each piece and joins with bare commas: "Yes , No" becomes
        ' "Yes,No" and an empty input stays "".
        Dim objectValue As String = selectedValue
        Dim arrValue As [String]() = objectValue.Split(","c)
        Dim value As String
        Dim strTemp As String = ""
        Dim isTemp As Boolean = False
        Dim cnt As Integer = 0

        For Each value In arrValue
            cnt += 1
            If cnt > 1 Then
                strTemp = strTemp & ","
            End If

            strTemp = strTemp & value.Trim
        Next

        Return strTemp
    End Function

    Friend Shared Function GetDataColumn(ByVal tableName As String, _
                                         ByRef tbfColumn As ColumnDefinition) As BaseClasses.Data.BaseColumn
        Dim tableDefinition As BaseClasses.Data.TableDefinition = Nothing

        ' A table definition that cannot be loaded is swallowed and Nothing passed on, so the
        ' column is still built, only without a table definition.
        Try
            Dim tableDefinitionLoader As TableDefinitionLoader = New TableDefinitionLoader
            tableDefinition = tableDefinitionLoader.GetTableDefinition(tableName)
        Catch ex As Exception

        End Try

        Return GetDataColumn(tableDefinition, tbfColumn)

    End Function

    Friend Shared Function GetDataColumn(ByVal tableDefinition As BaseClasses.Data.TableDefinition, ByRef tbfColumn As ColumnDefinition) As BaseClasses.Data.BaseColumn
        Dim dataCol As BaseClasses.Data.BaseColumn
        Dim displayName As String
        ' InternalName must be a numeric string within Short range; "3" gives index 3, and
        ' anything else throws to the caller.
        Dim index As Short = CShort(Integer.Parse(tbfColumn.InternalName))
        Dim IName As String = tbfColumn.InternalName
        displayName = tbfColumn.DisplayName
        Dim displayFormat As String = ""
        Dim searchableFlag As Boolean = True
        Dim maxLength As Long = 10
        Dim selectionList As String = ""
        Dim strWildCardConstant As String = ""
        Dim maxLengthStr As String = 0.ToString
        Dim optionList As String = ""
        Dim Paramform As String = ""
        Dim constraintDisplayName As String = ""
        Dim type As String = tbfColumn.Type
        Dim MockupDefaultValue As String = tbfColumn.DefaultUiName
        Dim MaxLength_Unlimited As Boolean = False

        ' High Prec Number Check
        Dim maxLengthString As String = tbfColumn.LengthSet.Replace(",", ".").Trim

        ' LengthSet commas become dots and only the integer part is kept: "18,2" becomes "18". An
        ' empty LengthSet keeps the length 10 unless the OLE DB type is Variant or PropVariant,
        ' which takes StringColumn.MAX_SIZE; a non-numeric one also keeps 10, and anything above
        ' MAX_SIZE is capped.
        Dim decimalIndex As Integer = maxLengthString.IndexOf(".")
        If decimalIndex >= 0 Then
            ' assume that we will sigfigs, we don't really support truncation for real,
            ' or boolean values with a size parameter (it is ambiguous and it is invalid
            ' SQL to do x MONEY 1 as storage for decimals)
            maxLengthString = maxLengthString.Substring(0, decimalIndex)
        End If

        ' Calculate maxLength based on LengthSet value and database
        If maxLengthString = "" Then
            Dim dbType As System.Data.OleDb.OleDbType
            dbType = BaseClasses.Data.DataTypes.DbTypeToOleDbType(tbfColumn.DatabaseType, tbfColumn.TableDef.Connection.TypeOfServer)
            If dbType = System.Data.OleDb.OleDbType.Variant OrElse dbType = System.Data.OleDb.OleDbType.PropVariant Then
                MaxLength_Unlimited = True
                maxLength = BaseClasses.Data.StringColumn.MAX_SIZE
            End If
        Else
            Try
                maxLength = Long.Parse(maxLengthString)
            Catch ex As Exception
                MaxLength_Unlimited = True
            End Try
        End If

        If maxLength > BaseClasses.Data.StringColumn.MAX_SIZE Then
            maxLength = BaseClasses.Data.StringColumn.MAX_SIZE
            MaxLength_Unlimited = True
        End If

        ' The full LengthSet with dots, e.g. "18.2", goes to the currency, number and percentage
        ' columns as their option list.
        optionList = tbfColumn.LengthSet.Replace(",", ".")

        ' Here we use maxLength of 10 since will override it later for all types except string
        dataCol = New BaseClasses.Data.StringColumn(index, IName, displayName, tableDefinition, _
                                                      maxLength, strWildCardConstant, _
                                                      maxLengthStr, MockupDefaultValue)

        ' Figure out what type of column to create
        ' We need to split this code down so it is modular
        Dim defaultFormat As String
        defaultFormat = ""
        ' The StringColumn built just above is the result unless a case below replaces it;
        ' "String", "Very Large String", the ID types and unlisted types keep it. Each replacing
        ' case copies the database type and DB format onto the typed column.
        Select Case tbfColumn.Type
            Case "Binary"
                Dim TypedDataColumn As BaseClasses.Data.BinaryColumn = _
                    New BaseClasses.Data.BinaryColumn(index, IName, displayName, tableDefinition, _
                                    MockupDefaultValue)
                TypedDataColumn.DbDataType = tbfColumn.DatabaseType
                TypedDataColumn.DbFormat = tbfColumn.DBFormat
                defaultFormat = ""
                dataCol = TypedDataColumn

            Case "Image"
                Dim TypedDataColumn As BaseClasses.Data.ImageColumn = _
                    New BaseClasses.Data.ImageColumn(index, IName, displayName, tableDefinition, _
                                    MockupDefaultValue)
                TypedDataColumn.DbDataType = tbfColumn.DatabaseType
                TypedDataColumn.DbFormat = tbfColumn.DBFormat
                defaultFormat = ""
                dataCol = TypedDataColumn

            Case "Boolean"
                'casting boolean to image
                Dim TypedDataColumn As BaseClasses.Data.ImageColumn = _
                   New BaseClasses.Data.ImageColumn(index, IName, displayName, tableDefinition, _
                                   MockupDefaultValue)
                TypedDataColumn.DbDataType = tbfColumn.DatabaseType
                TypedDataColumn.DbFormat = tbfColumn.DBFormat
                defaultFormat = ""
                dataCol = TypedDataColumn

            Case "File"
                Dim TypedDataColumn As BaseClasses.Data.FileColumn = _
                    New BaseClasses.Data.FileColumn(index, IName, displayName, tableDefinition, _
                                   maxLength, strWildCardConstant, _
                                    maxLengthStr, MockupDefaultValue)
                TypedDataColumn.DbDataType = tbfColumn.DatabaseType
                TypedDataColumn.DbFormat = tbfColumn.DBFormat
                defaultFormat = ""
                dataCol = TypedDataColumn

            Case "ID", "User ID", "Workflow ID"

            Case "Currency"
                Dim TypedDataColumn As BaseClasses.Data.CurrencyColumn = _
                      New BaseClasses.Data.CurrencyColumn(index, IName, displayName, tableDefinition, _
                                                          optionList, strWildCardConstant, _
                                                           MockupDefaultValue)
                TypedDataColumn.DbDataType = tbfColumn.DatabaseType
                TypedDataColumn.DbFormat = tbfColumn.DBFormat
                defaultFormat = ""
                dataCol = TypedDataColumn

            Case "Number", "Latitude", "Longitude"
                Dim TypedDataColumn As BaseClasses.Data.NumberColumn = _
                                    New BaseClasses.Data.NumberColumn(index, IName, displayName, tableDefinition, _
                                                    optionList, strWildCardConstant, _
                                                    MockupDefaultValue)
                TypedDataColumn.DbDataType = tbfColumn.DatabaseType
                TypedDataColumn.DbFormat = tbfColumn.DBFormat
                defaultFormat = BaseClasses.Data.NumberColumn.DEFAULT_FORMAT
                dataCol = TypedDataColumn
            Case "Percentage"
                Dim TypedDataColumn As BaseClasses.Data.PercentageColumn = _
                      New BaseClasses.Data.PercentageColumn(index, IName, displayName, tableDefinition, _
                                                            optionList, strWildCardConstant, _
                                                            MockupDefaultValue)
                TypedDataColumn.DbDataType = tbfColumn.DatabaseType
                TypedDataColumn.DbFormat = tbfColumn.DBFormat

                defaultFormat = "0.##########\%"
                dataCol = TypedDataColumn

            Case "Credit Card Number"
                Dim TypedDataColumn As BaseClasses.Data.CreditCardNumberColumn = _
                    New BaseClasses.Data.CreditCardNumberColumn(index, IName, displayName, tableDefinition, _
                                                                maxLength, strWildCardConstant, _
                                                                maxLengthStr, MockupDefaultValue)
                TypedDataColumn.DbDataType = tbfColumn.DatabaseType
                TypedDataColumn.DbFormat = tbfColumn.DBFormat
                defaultFormat = "####-####-####-####"
                dataCol = TypedDataColumn

            Case "Country"
                Dim TypedDataColumn As BaseClasses.Data.CountryColumn = _
                    New BaseClasses.Data.CountryColumn(index, IName, displayName, tableDefinition, _
                                                        maxLength, strWildCardConstant, _
                                                        maxLengthStr, MockupDefaultValue)
                TypedDataColumn.DbDataType = tbfColumn.DatabaseType
                TypedDataColumn.DbFormat = tbfColumn.DBFormat
                defaultFormat = ""
                dataCol = TypedDataColumn

            Case "Email"
                Dim TypedDataColumn As BaseClasses.Data.EmailColumn = _
                    New BaseClasses.Data.EmailColumn(index, IName, displayName, tableDefinition, _
                                                    maxLength, strWildCardConstant, _
                                                    maxLengthStr, MockupDefaultValue)
                TypedDataColumn.DbDataType = tbfColumn.DatabaseType
                TypedDataColumn.DbFormat = tbfColumn.DBFormat
                defaultFormat = ""
                dataCol = TypedDataColumn

            Case "Password"
                Dim TypedDataColumn As BaseClasses.Data.PasswordColumn = _
                    New BaseClasses.Data.PasswordColumn(index, IName, displayName, tableDefinition, _
                                                        maxLength, strWildCardConstant, _
                                                        maxLengthStr, MockupDefaultValue)
                TypedDataColumn.DbDataType = tbfColumn.DatabaseType
                TypedDataColumn.DbFormat = tbfColumn.DBFormat
                defaultFormat = ""
                dataCol = TypedDataColumn

            Case "Web Url"
                Dim TypedDataColumn As BaseClasses.Data.UrlColumn = _
                    New BaseClasses.Data.UrlColumn(index, IName, displayName, tableDefinition, _
                                                    maxLength, strWildCardConstant, _
                                                    maxLengthStr, MockupDefaultValue)
                TypedDataColumn.DbDataType = tbfColumn.DatabaseType
                TypedDataColumn.DbFormat = tbfColumn.DBFormat
                defaultFormat = ""
                dataCol = TypedDataColumn

            Case "String", "Very Large String"

            Case "Unique Identifier"
                Dim TypedDataColumn As BaseClasses.Data.UniqueIdentifierColumn = _
                     New BaseClasses.Data.UniqueIdentifierColumn(index, IName, displayName, tableDefinition, _
                                                                  MockupDefaultValue)
                TypedDataColumn.DbDataType = tbfColumn.DatabaseType
                TypedDataColumn.DbFormat = tbfColumn.DBFormat
                defaultFormat = BaseClasses.Data.UniqueIdentifierColumn.DEFAULT_FORMAT
                dataCol = TypedDataColumn

            Case "USA Phone Number"
                Dim TypedDataColumn As BaseClasses.Data.UsaPhoneNumberColumn = _
                    New BaseClasses.Data.UsaPhoneNumberColumn(index, IName, displayName, _
                    tableDefinition, maxLength, strWildCardConstant, maxLengthStr, MockupDefaultValue)

                TypedDataColumn.DbDataType = tbfColumn.DatabaseType
                TypedDataColumn.DbFormat = tbfColumn.DBFormat
                defaultFormat = ""
                dataCol = TypedDataColumn

            Case "USA State"
                Dim TypedDataColumn As BaseClasses.Data.UsaStateColumn = _
                      New BaseClasses.Data.UsaStateColumn(index, IName, displayName, _
                      tableDefinition, maxLength, strWildCardConstant, maxLengthStr, MockupDefaultValue)

                TypedDataColumn.DbDataType = tbfColumn.DatabaseType
                TypedDataColumn.DbFormat = tbfColumn.DBFormat
                defaultFormat = ""
                dataCol = TypedDataColumn

            Case "USA Zip Code"
                Dim TypedDataColumn As BaseClasses.Data.UsaZipCodeColumn = _
                      New BaseClasses.Data.UsaZipCodeColumn(index, IName, displayName, _
                      tableDefinition, maxLength, strWildCardConstant, maxLengthStr, MockupDefaultValue)

                TypedDataColumn.DbDataType = tbfColumn.DatabaseType
                TypedDataColumn.DbFormat = tbfColumn.DBFormat
                defaultFormat = ""
                dataCol = TypedDataColumn


            Case "Credit Card Date"
                Dim TypedDataColumn As BaseClasses.Data.CreditCardDateColumn = _
                    New BaseClasses.Data.CreditCardDateColumn(index, IName, displayName, _
                                                              tableDefinition, MockupDefaultValue)
                TypedDataColumn.DbDataType = tbfColumn.DatabaseType
                TypedDataColumn.DbFormat = tbfColumn.DBFormat
                defaultFormat = "d"
                dataCol = TypedDataColumn

            Case "Date"

                Dim TypedDataColumn As BaseClasses.Data.DateColumn = _
                    New BaseClasses.Data.DateColumn(index, IName, displayName, _
                                                    tableDefinition, MockupDefaultValue)
                TypedDataColumn.DbDataType = tbfColumn.DatabaseType
                TypedDataColumn.DbFormat = tbfColumn.DBFormat
                defaultFormat = "O"
                dataCol = TypedDataColumn
        End Select

        If Not IsNothing(dataCol) Then
            ' When the table definition and the column's connection exist, the table definition
            ' gets adapter metadata for the connection's server type; the column gets the table
            ' definition if its constructor left none.
            If Not IsNothing(tableDefinition) AndAlso _
                              Not tbfColumn.TableDef Is Nothing AndAlso _
                               Not tbfColumn.TableDef.Connection Is Nothing Then

                Dim adapter As BaseClasses.Data.SqlProvider.AdapterMetaData = New BaseClasses.Data.SqlProvider.AdapterMetaData
                adapter.AdapterType = BaseClasses.Data.SqlProvider.AdapterMetaData.ToAdapterType(tbfColumn.TableDef.Connection.TypeOfServer)
                tableDefinition.AdapterMetaData = adapter
            End If

            If IsNothing(dataCol.TableDefinition) Then
                dataCol.TableDefinition = tableDefinition
            End If
        End If

        Return dataCol
    End Function

#End Region
#Region "Required"
    ''' <summary>
    ''' Returns True only when the Yes/No value differs from the baseline, which it then updates.
    ''' Turning Required off for a primary-key or NOT NULL column with no default asks OK/Cancel;
    ''' Cancel puts "Yes" back. Example: a primary key with default "" prompts with "is a primary
    ''' key"; with a default set no prompt appears.
    ''' </summary>
    Friend Shared Function Required_Changed(ByRef fieldProperties1 As FieldProperties) As Boolean

        Dim newRequired As Boolean = FieldPropertiesDialog.ConvertYesNoToBoolean(fieldProperties1.Required.Trim)
        If FieldPropertiesDialog._previousRequiredSet <> newRequired Then
            FieldPropertiesDialog._previousRequiredSet = newRequired
            If Not newRequired Then
                Dim currColumn As ColumnDefinition = currentColumn
                If Not Information.IsNothing(currColumn) Then
                    Dim message As String = ""
                    If currColumn.PrimaryKey Then
                        message = "is a primary key"
                    ElseIf currColumn.NotNull Then
                        message = "has a Not NULL constraint"
                    End If

                    If Not Information.IsNothing(currColumn.DefaultValue) AndAlso currColumn.DefaultValue <> "" Then
                        message = ""
                    End If

                    If Not message = "" Then
                        If MessageBox.Show("You may wish to leave this field as required because it " & message & _
                                           " in the database.  If this field is not marked as required, then you " & _
                                           "must set the value programmatically through a code customization.  " & _
                                           "Click OK to continue or Cancel to leave field as required.", _
                                           "Field Recommended as Required", MessageBoxButtons.OKCancel) _
                            = DialogResult.Cancel Then
                            fieldProperties1.Required = "Yes"
                            FieldPropertiesDialog._previousRequiredSet = True
                        End If
                    End If
                End If
            End If

            Return True
        Else
            Return False
        End If
    End Function
#End Region

#Region "ExcludeFromPage"
    ''' <summary>
    ''' Records the new ExcludeFromPage value as its baseline, then runs the same Required
    ''' comparison and prompt as Required_Changed, so its return value reflects a Required change,
    ''' not an ExcludeFromPage change.
    ''' </summary>
    Friend Shared Function ExcludeFromPage_Changed(ByRef fieldProperties1 As FieldProperties) As Boolean
        FieldPropertiesDialog._previousExcludeFromPage = fieldProperties1.ExcludeFromPage

        Dim newRequired As Boolean = FieldPropertiesDialog.ConvertYesNoToBoolean(fieldProperties1.Required.Trim)
        If FieldPropertiesDialog._previousRequiredSet <> newRequired Then
            FieldPropertiesDialog._previousRequiredSet = newRequired
            If Not newRequired Then
                Dim currColumn As ColumnDefinition = currentColumn
                If Not Information.IsNothing(currColumn) Then
                    Dim message As String = ""
                    If currColumn.PrimaryKey Then
                        message = "is a primary key"
                    ElseIf currColumn.NotNull Then
                        message = "has a Not NULL constraint"
                    End If

                    If Not Information.IsNothing(currColumn.DefaultValue) AndAlso currColumn.DefaultValue <> "" Then
                        message = ""
                    End If

                    If Not message = "" Then
                        If MessageBox.Show("You may wish to leave this field as required because it " & message & _
                                           " in the database.  If this field is not marked as required, then you " & _
                                           "must set the value programmatically through a code customization.  " & _
                                           "Click OK to continue or Cancel to leave field as required.", _
                                           "Field Recommended as Required", MessageBoxButtons.OKCancel) _
                            = DialogResult.Cancel Then
                            fieldProperties1.Required = "Yes"
                            FieldPropertiesDialog._previousRequiredSet = True
                        End If
                    End If
                End If
            End If

            Return True
        Else
            Return False
        End If
    End Function
#End Region

#Region "Virtual Primary Key"
    Friend Shared Sub UpdateVirtualPrimaryKeyEnabling(ByRef fieldProperties1 As FieldProperties)
        ' readOnlyFlag is the negation of the converted required_ReadOnly value. When
        ' required_ReadOnly converts to True and the column allows nulls, the virtual key row is
        ' made read-only and the method returns without touching the value or its baseline.
        Dim readOnlyFlag As Boolean = Not FieldPropertiesDialog.ConvertYesNoToBoolean(FieldProperties.required_ReadOnly)

        If ((Not readOnlyFlag) AndAlso (Not currentColumn.NotNull)) Then
            FieldProperties.virtualPrimaryKey_ReadOnly = True
            Exit Sub
        End If

        ' Otherwise the row is read-only when the schema has a real, non-virtual primary key. When
        ' editable, the value is the Yesify form of "virtual key with this column in it", with "
        ' (of N " plus the pluralized word appended when the key spans several columns, e.g. N =
        ' 3; when read-only it is "".
        FieldProperties.virtualPrimaryKey_ReadOnly = (currentSchema.HasPrimayKey AndAlso Not currentSchema.IsPrimaryKeyVirtual)
        If FieldProperties.virtualPrimaryKey_ReadOnly = False Then
            fieldProperties1.VitualPrimaryKey = TablePropertiesDisplay.Yesify(currentSchema.HasPrimayKey And currentSchema.IsPrimaryKeyVirtual And currentColumn.PrimaryKey)

            Dim pkdef As String = ""
            Dim pkarray As ArrayList = currentSchema.GetPrimaryColumns()
            If (Not IsNothing(pkarray)) AndAlso (currentSchema.HasPrimayKey) AndAlso currentSchema.IsPrimaryKeyVirtual _
             AndAlso currentColumn.PrimaryKey Then
                Dim numPks As Integer = pkarray.Count
                If (numPks > 1) Then
                    Dim strnumPks As String = " (of " & numPks & " " & CommonUtils.Pluralize("field", numPks, False) & ")"
                    pkdef = pkdef & strnumPks
                End If
            End If
            fieldProperties1.VitualPrimaryKey = fieldProperties1.VitualPrimaryKey & pkdef
        Else
            fieldProperties1.VitualPrimaryKey = ""
        End If
        ' The baseline is derived from the final text, suffix included, through
        ' ConvertYesNoToBoolean.
        FieldPropertiesDialog._previousVPKSet = FieldPropertiesDialog.ConvertYesNoToBoolean(fieldProperties1.VitualPrimaryKey)
    End Sub

#End Region


End Class
End Namespace
