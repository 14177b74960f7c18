' Hosts the query settings of a binding tag: the user either adds a record to a chosen table or
' selects records from a table, view or named query, and builds the WHERE criteria that filter
' them. On Load the panel reads the tag's data source passthroughs, fills both table pickers and
' selects the tag's table, which fires the table change handler. That handler resets the per-table
' state and rebuilds the criteria rows in pnlSelectRecords and the add rows in pnlWhereClauses.
' Every add, edit or delete button changes the binding control's queries and then redraws both
' panels. SaveBindings infers the data source, writes the Table attribute and passthroughs, and
' links any unlinked tables. The generated controls carry their row number as a name suffix, which
' the click handlers parse back to find their clause or key.
Imports GalvaVik.Designer
Imports GalvaVik.Designer.BinderUtils
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.Definition
Imports GalvaVik.Designer.SchemaManagement
Imports System.Text.RegularExpressions
Imports BaseClasses.Utils.StringUtils

Namespace DesignerUI
Partial Class QueryPanel
    Inherits TagBinderControlBase

#Region "Fields"
    ''' <summary>
    ''' Top-left origin of the add-button rows. PopulateAddWhereClauseTable resets it before each
    ''' rebuild, and each row is placed below it.
    ''' </summary>
    Private _buttonStartPoint As Point
    ''' <summary>
    ''' Number of add rows placed so far. It sets each row's Y offset and is appended to the button
    ''' and label names. FK rows are added first, starting from 0, so an FK button's number is also
    ''' its index in _KeyNames.
    ''' </summary>
    Private _buttonCount As Integer

    ''' <summary>
    ''' Height the panel is reset to before its rows are redrawn. Drawing rows then grows the panel
    ''' again.
    ''' </summary>
    Private Const ORIGINAL_QUERY_PANEL_HEIGHT As Integer = 366
    ''' <summary>
    ''' Y position of pnlWhereClauses when the select panel shows no criteria rows.
    ''' </summary>
    Private Const BUTTON_PANEL_ORIGINAL_Y_LOCATION As Integer = 291
    ''' <summary>
    ''' Used both as the caption of the per-row Add buttons and as the Mode passed to
    ''' FilterClauseEditor when a new clause is added.
    ''' </summary>
    Private Const ADD_BUTTON_TEXT As String = "Add"
    ''' <summary>
    ''' EnableWhereClausesPanel recognises the Add WHERE button by this caption, so changing the
    ''' text here changes which control it matches.
    ''' </summary>
    Private Const ADD_WHERE_BUTTON_TEXT As String = "Add WHERE Clause..."
    Private Const STARTING_X_POS As Integer = 30
    Private Const STARTING_Y_POS As Integer = 2
    Private Const BUTTON_WIDTH As Integer = 100
    Private Const BUTTON_WHERE_WIDTH As Integer = 145
    Private Const BUTTON_HEIGHT As Integer = 25
    ''' <summary>
    ''' Spacing between add rows. Row n (0-based) sits at STARTING_Y_POS + n * 28, so the third row
    ''' is at 2 + 2 * 28 = 58.
    ''' </summary>
    Friend Const VERTICAL_OFFSET As Integer = 28
    Friend Const INITIAL_PANEL_WHERECLAUSES_HEIGHT As Integer = 66
    ''' <summary>
    ''' Labels start LABEL_X_OFFSET to the right of the button origin, so at x = 30 + 110 = 140.
    ''' </summary>
    Private Const LABEL_X_OFFSET As Integer = 110
    Private Const LABEL_Y_OFFSET As Integer = 0
    Private Const LABEL_HEIGHT As Integer = 30
    Private Const LABEL_WIDTH As Integer = 400
    Private Const TEXTBOX_X_OFFSET As Integer = 8
    Private Const TEXTBOX_WIDTH As Integer = 80
    Private Const TEXTBOX_HEIGHT As Integer = 15
    ''' <summary>
    ''' Only one URL textbox exists at a time. EnableWhereClausesPanel finds it by this exact name.
    ''' </summary>
    Private Const TEXTBOX_NAME As String = "txtUrlQueryStringParamName"
    ''' <summary>
    ''' The row number is appended to these prefixes, for example btnAddButton0.
    ''' GetClauseIDFromButton reads the trailing digits back.
    ''' </summary>
    Private Const ADD_BUTTON_NAME_PREFIX As String = "btnAddButton"
    Private Const ADD_BUTTON_LABEL_NAME_PREFIX As String = "lblAddButtonLabel"
    Private Const INFOTIP_X_OFFSET As Integer = 10
    Private Const tblDBGrp_XPOS_ADD As Integer = 59
    Private Const tblDBGrp_YPOS_ADD As Integer = 36
    Private Const tblDBGrp_XPOS_SELECT As Integer = 59
    Private Const tblDBGrp_YPOS_SELECT As Integer = 36

    ''' <summary>
    ''' Descriptive texts of the add rows, in the order the rows were drawn. It is rebuilt together
    ''' with the rows.
    ''' </summary>
    Private _buttonLabelTexts As ArrayList
    ''' <summary>
    ''' One RecordPanelForeignKey per FK add row, in row order. btnKeyRow_Click indexes it with the
    ''' number taken from the button name.
    ''' </summary>
    Private _KeyNames As ArrayList
    ''' <summary>
    ''' Query-string parameter name typed by the user. It is seeded from the data source argument
    ''' when the data source is URL, and copied into _dataSourceArg when the URL row is added.
    ''' </summary>
    Private _urlParam As String
    ''' <summary>
    ''' Name of the last accepted table. An empty value means no table has been accepted yet, and
    ''' the table change handler then skips the different-database prompt.
    ''' </summary>
    Private _currentTableName As String
    ''' <summary>
    ''' Table of the enclosing record or table control and its definition, read on Load.
    ''' InferDataSource compares the selected table against them.
    ''' </summary>
    Private _parentRecordTable As String
    Private _parentRecordTBF As XmlTableDefinition
    Private _parentQueryDef As ComponentDefinitionTypes.QueryDefinition

    ''' <summary>
    ''' Criteria-row layout. Row k (1-based) sits at y = 112 + (k - 1) * 28, so row 3 is at 168,
    ''' with its edit button at x 73, its delete button at x 105 and its text at x 139.
    ''' </summary>
    Private Const CRITERIA_ROW_EDIT_BUTTON_X_POS As Integer = 73
    Private Const CRITERIA_ROW_DELETE_BUTTON_X_POS As Integer = 105
    Private Const CRITERIA_ROW_BUTTON_WIDTH As Integer = 21
    Private Const CRITERIA_ROW_BUTTON_HEIGHT As Integer = 21
    Private Const CRITERIA_LABEL_Y_OFFSET As Integer = 5
    Private Const CRITERIA_ROW_TEXT_X_POS As Integer = 139
    Private Const STARTING_CRITERIA_ROW_Y_POS As Integer = 112
    Private Const CRITERIA_ROW_OFFSET As Integer = 28
    Private Const CRITERIA_ROW_AND_X_OFFSET As Integer = 10
    Private Const CRITERIA_ROW_AND_Y_OFFSET As Integer = 5
    ''' <summary>
    ''' Height of pnlSelectRecords with no criteria rows. Each added row resizes it through
    ''' ExpandSelectRecordsPanel.
    ''' </summary>
    Private Const INITIAL_SELECT_PANEL_HEIGHT As Integer = 115
    Private Const SELECT_PANEL_HEIGHT_INCREMENT As Integer = 36
    ''' <summary>
    ''' Every control drawn into pnlSelectRecords by AddCriteriaTableRow has this prefix.
    ''' ResetSelectRecordsPanel removes only those controls and leaves the designer-made ones in
    ''' place.
    ''' </summary>
    Private Const GENNED_SELECT_PANEL_CONTROL_PREFIX As String = "GENNED_"

    ''' <summary>
    ''' 1-based number of the next criteria row. It positions the row, is appended to the names of
    ''' the row's controls, and is reset to 1 on each redraw.
    ''' </summary>
    Private _criteriaTableRowsIndex As Integer
    ''' <summary>
    ''' In-memory copies of the DataSource and DataSourceArg passthroughs. Handlers change them, and
    ''' SaveBindings writes them back.
    ''' </summary>
    Private _dataSource As String
    Private _dataSourceArg As String
    ''' <summary>
    ''' Whether the last redraw placed a row taken from the query definition.
    ''' </summary>
    Private _queryDefCriteriaRowAdded As Boolean
    ''' <summary>
    ''' Whether the last redraw placed a URL, parent or child row. While set, the FK and URL add
    ''' rows are drawn disabled, and EnableWhereClausesPanel does not re-enable the Add WHERE button
    ''' through its first branch.
    ''' </summary>
    Private _nonQueryDefCriteriaRowAdded As Boolean
    Private _namedQueryClauseCount As Integer
    ''' <summary>
    ''' Set when the where clause dialog returns OK in add mode. SaveBindings then stores the query
    ''' definition and clears the flag.
    ''' </summary>
    Private _HasNewWhereClause As Boolean = False

    ''' <summary>
    ''' Passthrough keys under which the data source and its argument are kept on the binding
    ''' control.
    ''' </summary>
    Friend Const DATASOURCE_ATTRIBUTE As String = "InternalUse:DataSource"
    Friend Const DATASOURCEARG_ATTRIBUTE As String = "InternalUse:DataSourceArg"
    ''' <summary>
    ''' Data source values. InferDataSource compares these case-insensitively and
    ''' SetInitialDatasourceFieldValues compares them exactly.
    ''' </summary>
    Friend Const ADD_RECORD As String = "AddRecord"
    Friend Const USE_PARENT As String = "Parent"
    Friend Const USE_TABLEORQUERY As String = "TableOrQuery"
    Friend Const USE_CUSTOM As String = "Custom"
    Friend Const USE_EDITRECORD As String = "EditRecord"
    Friend Const URLPARAM As String = "URL"
    ''' <summary>
    ''' Kept as explicit data sources by InferDataSource. It is also the passthrough key read for a
    ''' record's parent foreign key.
    ''' </summary>
    Private Const PARENT_FK As String = "InternalUse:ParentFK"
    ''' <summary>
    ''' PARENT_ID_FIELD and CHILD_ID_FIELD are compared exactly, not case-insensitively, in
    ''' InferDataSource.
    ''' </summary>
    Private Const PARENT_ID_FIELD As String = "ParentIdField"
    Private Const PLEASE_SELECT As String = "<Please Select>"
    Private Const PARENT_CTRL_NAME As String = "ParentControlName"
    Private Const CHILD_CTRL_NAME As String = "ChildControlName"
    Private Const CHILD_ID_FIELD As String = "ChildIdField"

    ''' <summary>
    ''' Operand type strings stored under "Operand.Type" in a where clause. TextifyClause chooses
    ''' how to show the operand by matching them.
    ''' </summary>
    Friend Const FIELD_SELECTOR_OPERAND As String = "FieldReference"
    Friend Const CONSTANT_OPERAND As String = "Constant"
    Friend Const FORMULA_OPERAND As String = "Formula"
    Friend Const QUERYSTRING_OPERAND As String = "QueryString"
    Friend Const BUILTIN_FUNCTION_OPERAND As String = "BuiltInFunction"
    Friend Const CUSTOM_FUNCTION_OPERAND As String = "CustomFunction"
    Friend Const LOGGED_IN_USER_OPERAND As String = "LoggedInUserID"
    Friend Const FIELD_CTRL As String = "FieldCtrl"

    ''' <summary>
    ''' Kind of tag being bound. Table makes InferDataSource pick TableOrQuery, and makes
    ''' SetInitialDatasourceFieldValues read PARENT_ID_FIELD instead of PARENT_FK.
    ''' </summary>
    Private _currentBindingContext As BindingType

    ' State for all other record or table controls on the page
    Private _otherRecordOrTableControls As ArrayList
#End Region

    ''' <summary>
    ''' Set from outside the panel. It must hold its final value before Load, because
    ''' InferDataSource and SetInitialDatasourceFieldValues read it during Load.
    ''' </summary>
    Friend Property CurrentBindingContext() As BindingType
        Get
            Return _currentBindingContext
        End Get
        Set(ByVal Value As BindingType)
            _currentBindingContext = Value
        End Set
    End Property

#Region "Constructor"
    ''' <summary>
    ''' Only wires controls and events here. Reading the binding control is deferred to
    ''' QueryPanel_Load, which runs after the binder has supplied its state.
    ''' </summary>
    Friend Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Customize the DatabaseTableGroup controls to not populate the table lists.
        CustomizeDBTblGrp()

        ' Created here so that PopulateCriteriaTable and PopulateWhereClauseTables can always call
        ' Clear on it.
        WhereClauseTables = New Hashtable

        ' QueryPanel_Load does all data-dependent setup.
        AddHandler Load, AddressOf QueryPanel_Load
    End Sub

#End Region

#Region "database migration"

    ''' <summary>
    ''' Routes the combo-box events of both table pickers through this panel, so that a successful
    ''' table choice triggers the panel-wide rebuild.
    ''' </summary>
    Private Sub CustomizeDBTblGrp()
        ' Shown in both info tips until a table is picked.
        Dim initialInfoTable As String = "Select a table"
        Me.tblDBGrp.InfoTipTable.InfoText = initialInfoTable
        Me.dbTblGrpAdd.InfoTipTable.InfoText = initialInfoTable

        'Attach event handlers
        AddHandler Me.tblDBGrp.cmbServers.SelectedIndexChanged, AddressOf On_tblDBGrp_cmb_Server_SelectedIndexChanged
        AddHandler Me.tblDBGrp.cmbDatabase.SelectedIndexChanged, AddressOf On_tblDBGrp_cmb_Database_SelectedIndexChanged
        AddHandler Me.tblDBGrp.cmbTable.SelectedIndexChanged, AddressOf On_tblDBGrp_cmb_Table_SelectedIndexChanged

        AddHandler Me.dbTblGrpAdd.cmbServers.SelectedIndexChanged, AddressOf On_dbTblGrpAdd_cmb_Server_SelectedIndexChanged
        AddHandler Me.dbTblGrpAdd.cmbDatabase.SelectedIndexChanged, AddressOf On_dbTblGrpAdd_cmb_Database_SelectedIndexChanged
        AddHandler Me.dbTblGrpAdd.cmbTable.SelectedIndexChanged, AddressOf On_dbTblGrpAdd_cmb_Table_SelectedIndexChanged
    End Sub

    Private Sub PopulateTableDatabaseGroup()
        ' Both pickers are filled from the shared schema manager. tblDBGrp serves Select Records
        ' and dbTblGrpAdd serves Add Record.
        Me.tblDBGrp.InitializeServerList(Common.SchemaMgr, True, Nothing, Nothing)
        Me.dbTblGrpAdd.InitializeServerList(Common.SchemaMgr, True, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' The handlers below forward combo events to the matching picker. Only the table handlers go
    ''' further.
    ''' </summary>
    Private Sub On_dbTblGrpAdd_cmb_Server_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.dbTblGrpAdd.OnCmbServer_SelectedIndexChanged()
    End Sub

    Private Sub On_dbTblGrpAdd_cmb_Database_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.dbTblGrpAdd.On_CmbDatabase_SelectedIndexChanged(True)
    End Sub

    Private Sub On_dbTblGrpAdd_cmb_Table_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Only a table selection the picker accepts rebuilds the panel. The chosen picker is
        ' passed on, so the change handler reads that picker's connections.
        Dim isSuccessfulTableSelection As Boolean = Me.dbTblGrpAdd.OnCmbTable_SelectedIndexChanged(False)
        If isSuccessfulTableSelection Then
            Me.cmbTableViewQuery_SelectedValueChanged(Me.dbTblGrpAdd)
        End If
    End Sub

    Private Sub On_tblDBGrp_cmb_Server_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.tblDBGrp.OnCmbServer_SelectedIndexChanged()
    End Sub

    Private Sub On_tblDBGrp_cmb_Database_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.tblDBGrp.On_CmbDatabase_SelectedIndexChanged(True)
    End Sub

    Private Sub On_tblDBGrp_cmb_Table_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Same as the Add Record picker, but for tblDBGrp.
        Dim isSuccessfulTableSelection As Boolean = Me.tblDBGrp.OnCmbTable_SelectedIndexChanged(False)
        If isSuccessfulTableSelection Then
            Me.cmbTableViewQuery_SelectedValueChanged(Me.tblDBGrp)
        End If
    End Sub

#End Region

#Region "winglue initialization"
    ''' <summary>
    ''' Runs on each Load. It relies on _currentBindingControl being set by the base class before it
    ''' is called.
    ''' </summary>
    Protected Overrides Sub InitializePrivateMembers()
        MyBase.InitializePrivateMembers()

        ' The criteria row counter starts at 1 because the row numbers are used
        ' in the names of the generated row controls.
        Me._criteriaTableRowsIndex = 1

        'initialize the locals that will contain the passthrough info.
        Me._dataSource = _currentBindingControl.GetPassthrough(DATASOURCE_ATTRIBUTE)
        ' A missing passthrough leaves these as whatever GetPassthrough returns. Later comparisons
        ' against "" and the constants treat them as not set.
        Me._dataSourceArg = _currentBindingControl.GetPassthrough(DATASOURCEARG_ATTRIBUTE)

        'typically this is a url
        If _dataSource = URLPARAM Then
            ' The stored argument becomes the prefill of the URL parameter textbox drawn by
            ' AddButtonRow.
            _urlParam = _dataSourceArg
        End If

        ' Both flags are recomputed by the next PopulateCriteriaTable.
        Me._queryDefCriteriaRowAdded = False
        Me._nonQueryDefCriteriaRowAdded = False

        ' Each list is replaced by a fresh one, so no entries survive from an earlier Load.
        Me._KeyNames = Nothing
        Me._KeyNames = New ArrayList
        Me._buttonLabelTexts = Nothing
        Me._buttonLabelTexts = New ArrayList

        'state var for all table record or table controls
        Me._otherRecordOrTableControls = New ArrayList
    End Sub

    ' Infer the actual datasource when it's not explicitly set
    ' NOTE: For ADD_RECORD and URLPARAM, the DataSource attribute
    ' will always be explicitly set.
    Private Sub InferDataSource()
        ' Leaves an explicit data source unchanged and otherwise guesses one from the panel state.
        ' For example, "url" matches URLPARAM here and is kept, while an empty value falls through
        ' to the guess below.
        Dim lcaseDataSource As String = InvariantLCase(_dataSource)

        ' The first five values are compared in lower case, and the two ID-field values are
        ' compared exactly.
        If lcaseDataSource <> InvariantLCase(USE_CUSTOM) AndAlso _
        lcaseDataSource <> InvariantLCase(USE_EDITRECORD) AndAlso _
        lcaseDataSource <> InvariantLCase(URLPARAM) AndAlso _
        lcaseDataSource <> InvariantLCase(ADD_RECORD) AndAlso _
        lcaseDataSource <> InvariantLCase(PARENT_FK) AndAlso _
        _dataSource <> PARENT_ID_FIELD AndAlso _
        _dataSource <> CHILD_ID_FIELD Then

            ' Since we don't know the actual datasource value, we will
            ' guess from the setting of the control.

            If CurrentBindingContext = BindingType.Table Then
                ' This is a table binder
                _dataSource = USE_TABLEORQUERY

            ElseIf _currentCompositor.GetQueryDefinition() IsNot Nothing Then
                ' We already have associated a table/query to this binding tag
                _dataSource = USE_TABLEORQUERY

            ElseIf GetSelectedItemValue(tblDBGrp.cmbTable) <> _parentRecordTable AndAlso _
            (_parentRecordTBF IsNot Nothing AndAlso _parentRecordTBF.Type <> TABLETYPES.VIRTUAL) Then
                ' We selected a table using the drop down box
                _dataSource = USE_TABLEORQUERY

            Else
                ' In all other cases, we will default the
                ' datasource to the parent
                _dataSource = USE_PARENT
            End If

        End If
    End Sub

    ''' <summary>
    ''' Writes the panel's choices to the binding control. A failed link sets DialogResult.None so
    ''' the binder dialog stays open.
    ''' </summary>
    Friend Overrides Sub SaveBindings()
        Dim selectedTable As String
        Dim selectedServer As String
        Dim selectedDB As String

        ' Infer the datasource, and set it accordingly.
        InferDataSource()

        Dim dbTblGrp As tableDatabaseGroup

        ' The Add Record radio decides which picker supplies the table, server and database.
        If Me.rbtnAddRecord.Checked Then
            dbTblGrp = Me.dbTblGrpAdd
        Else
            dbTblGrp = Me.tblDBGrp
        End If
        selectedTable = GetSelectedItemValue(dbTblGrp.cmbTable)
        selectedServer = GetSelectedItemValue(dbTblGrp.cmbServers)
        selectedDB = GetSelectedItemValue(dbTblGrp.cmbDatabase)

        ' A placeholder in any of the three combos means nothing was chosen, so an empty Table
        ' attribute is stored.
        If IsNothing(selectedTable) OrElse _
           InvariantUCase(selectedTable).Equals(InvariantUCase("<Please select a table>")) OrElse _
           InvariantUCase(selectedServer).Equals(InvariantUCase("<Please select a server>")) OrElse _
           InvariantUCase(selectedDB).Equals(InvariantUCase("<Please select a database>")) Then
            selectedTable = ""
        End If

        _currentBindingControl.SetAttribute("Table", selectedTable)

        _currentBindingControl.SetPassthrough(DATASOURCE_ATTRIBUTE, _dataSource, True)
        ' An empty argument removes the passthrough instead of storing "", so no stale argument
        ' stays on the tag.
        If _dataSourceArg = "" Then
            _currentBindingControl.RemovePassthrough(DATASOURCEARG_ATTRIBUTE)
        Else
            _currentBindingControl.SetPassthrough(DATASOURCEARG_ATTRIBUTE, _dataSourceArg, True)
        End If

        ' Only a valid table that is not linked yet is linked. If linking fails, the method
        ' returns before the where-clause tables or the query are saved.
        If dbTblGrp.IsSelectedTableValid() AndAlso _
            Not dbTblGrp.IsSelectedTableLinked Then
            ' The selected table is not linked, so we need to link it.
            Dim status As Boolean = dbTblGrp.LinkNewServer(False)
            If Not status Then
                _binder.DialogResult = DialogResult.None
                Return
            End If

            'Mark the new table as in use
            Dim schemaManager As SchemaManagement.SchemaManager
            ' Failures while marking the table in use are swallowed, and the save goes on.
            Try
                schemaManager = Common.SchemaMgr
                Dim selectedTableDef As XmlTableDefinition = schemaManager.GetCurrentlyLinkedTableDefinition(selectedTable)
                XmlTableDefinition.SetInUse(selectedTableDef, Nothing, "", True)
            Catch ex As Exception
            End Try
        End If

        'Link the tables in where clause for Dynamic table operations
        Dim linkStatus As Boolean = Me.CheckAndLinkTables(Me.WhereClauseTables)
        ' Unlike the table link above, a failure here does not return. The query-definition steps
        ' below still run.
        If Not linkStatus Then
            _binder.DialogResult = DialogResult.None
        End If

        ' Query updates need the current table definition. Without one, both steps below are
        ' skipped.
        If _currentBindingControl.CurrentTableDef IsNot Nothing Then
            ' Named queries
            If _currentBindingControl.CurrentTableDef.Type = TABLETYPES.VIRTUAL Then
                ' For a virtual table the query definition is also written into the stored table
                ' definition.
                UpdateNamedQuery()
            End If

            ' Save a where clause applied from the where clause properties dialog,
            ' also when the selected table did not change.
            If _HasNewWhereClause Then
                ' Stores the current query definition in the compositor.
                _currentBindingControl.ComponentDef.setQueryDefinitionInCompositor(_currentBindingControl.CurrentCompositorName, _currentBindingControl.CurrentQueryDef)
                _HasNewWhereClause = False
            End If
        End If

    End Sub

    ''' <summary>
    ''' Serialises the current query definition to XML, sets it on the linked definition of the
    ''' current virtual table, and saves that definition. It uses a new SchemaManager built from the
    ''' application name.
    ''' </summary>
    Private Sub UpdateNamedQuery()
        'this is called when a query is selected for use.
        Dim schemaManager As New SchemaManagement.SchemaManager(ApplicationFunctions.GetApplicationName)
        Dim xmlTableDef As XmlTableDefinition = schemaManager.GetCurrentlyLinkedTableDefinition(_currentBindingControl.CurrentTableDef.TableName)
        Dim queryDefStr As String = Tbf.TableDefinitionRoutines.GetXmlStrFromQueryDefinition(_currentBindingControl.CurrentQueryDef)
        xmlTableDef.SetQueryDefinition(queryDefStr)
        ApplicationFunctions.SaveTableDefinition(xmlTableDef)
    End Sub

    ''' <summary>
    ''' Link the tables in the where clause for Dynamic and ML
    ''' </summary>
    ''' <param name="tableListWithConnection">Hashtable with table name as key and connection object as value</param>
    ''' <returns>TRUE if the linking is success. FALSE otherwise.</returns>
    Private Function CheckAndLinkTables(ByVal tableListWithConnection As Hashtable) As Boolean
        ' Walks the table names collected from the where clauses. Each unlinked table is linked
        ' with the connection its clause came from. An empty table returns True.
        Dim enumerator As IEnumerator
        enumerator = tableListWithConnection.Keys.GetEnumerator
        While enumerator.MoveNext
            Dim tableName As String = CType(enumerator.Current, String)
            Dim connection As BaseClasses.Configuration.DatabaseConnection = CType(tableListWithConnection.Item(tableName), BaseClasses.Configuration.DatabaseConnection)
            If Not ApplicationFunctions.IsTableLinked(tableName, connection) Then
                ' The selected table is not linked, so we need to link it.
                Dim warnings As ArrayList = Nothing
                ' warnings is filled by the call. Only the first warning is shown, and any tables
                ' after the failing one are not processed.
                ApplicationFunctions.LinkTableUsingConnection(tableName, connection, False, True, warnings)
                If Not IsNothing(warnings) AndAlso _
                   warnings.Count > 0 Then
                    MessageBox.Show(warnings(0).ToString, "Unable to link", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return False
                End If
            End If
        End While
        Return True
    End Function

    ''' <summary>
    ''' Enables the where-clause controls, with exceptions for the add rows. The Add WHERE button is
    ''' named with the add-button prefix, so when a URL or FK row exists it falls to the second
    ''' branch. Example: with one URL criteria row the row index is 2, so that button keeps its
    ''' current state.
    ''' </summary>
    Private Sub EnableWhereClausesPanel()

        For Each ctrl As Control In Me.pnlWhereClauses.Controls
            If ctrl.Text = ADD_WHERE_BUTTON_TEXT AndAlso Not _nonQueryDefCriteriaRowAdded Then
                ctrl.Enabled = True
            ElseIf ctrl.Name.StartsWith(Me.ADD_BUTTON_NAME_PREFIX) OrElse ctrl.Name.StartsWith(Me.ADD_BUTTON_LABEL_NAME_PREFIX) OrElse ctrl.Name = TEXTBOX_NAME Then
                ' _criteriaTableRowsIndex below 2 means no criteria row has been drawn since the
                ' last reset.
                If _criteriaTableRowsIndex < 2 Then
                    ctrl.Enabled = True
                End If

            Else
                ctrl.Enabled = True
            End If
        Next

    End Sub

    ''' <summary>
    ''' Disables every control in the where-clause panel except InfoTip controls.
    ''' </summary>
    Private Sub DisableWhereClausesPanel()
        For Each ctrl As Control In Me.pnlWhereClauses.Controls
            If Not (TypeOf ctrl Is InfoTip) Then
                ctrl.Enabled = False
            End If
        Next
    End Sub

    ''' <summary>
    ''' Collects every Record or Table attribute group of the component except the current
    ''' compositor, matching on Name without regard to case.
    ''' </summary>
    Private Sub FindOtherRecordOrTableControlsInPage()
        ' No filtering is performed on the controls
        ' other than being record or table controls.
        Me._otherRecordOrTableControls.Clear()
        ' Type and Name are compared in lower case, so "record" and "Record" both match.
        For Each rc As ComponentAttributeGroup In Me._currentBindingControl.ComponentDef.GetAttributeGroups.Values
            If InvariantLCase(rc.GetAttribute("Type", Nothing)) = InvariantLCase("Record") OrElse _
               InvariantLCase(rc.GetAttribute("Type", Nothing)) = InvariantLCase("Table") Then
                If InvariantLCase(rc.GetAttribute("Name", Nothing)) <> InvariantLCase(_currentCompositor.GetAttribute("Name", Nothing)) Then
                    _otherRecordOrTableControls.Add(rc)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns the other record or table controls whose Table attribute equals tableName, ignoring
    ''' case. Controls without a Table attribute are skipped, and no match gives an empty array.
    ''' </summary>
    Private Function FindParentRecordOrTableControls(ByVal tableName As String) As ComponentAttributeGroup()
        Dim result As New List(Of ComponentAttributeGroup)
        For Each rc As ComponentAttributeGroup In Me._otherRecordOrTableControls
            If rc.IsAttributePresent("Table") AndAlso _
               InvariantLCase(rc.GetAttribute("Table", Nothing)) = InvariantLCase(tableName) Then
                result.Add(rc)
            End If
        Next
        Return result.ToArray
    End Function

    ''' <summary>
    ''' Returns Nothing instead of throwing when the table data cannot be read. InferDataSource then
    ''' treats the parent table as unknown.
    ''' </summary>
    Private Function GetTableDefinition(ByVal tableName As String) As XmlTableDefinition
        Dim tableDef As XmlTableDefinition
        Try
            tableDef = ApplicationFunctions.GetTableData(tableName, False)
        Catch ex As Exception
            tableDef = Nothing
        End Try
        Return tableDef
    End Function

#End Region

#Region "Enums"

    ''' <summary>
    ''' Selects the caption, width and click handler of a row in AddButtonRow. Only AddURLParam rows
    ''' get the textbox and info tip.
    ''' </summary>
    Private Enum AddButtonTypes
        AddURLParam = 0
        AddFK = 1
        AddOtherCriteria = 2
    End Enum

    ''' <summary>
    ''' Kind of binding the panel edits. The values are 0 for a field value, 1 for a record and 2
    ''' for a table.
    ''' </summary>
    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
    Friend Enum BindingType
        FieldValue = 0
        Record = 1
        Table = 2
    End Enum
#End Region

    '//////////////////////////////////////////control methods///////////////////////////////////
    Friend Sub txtURLTextBox_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Save the url parameter specified by the user
        Me._urlParam = CType(sender, TextBox).Text
    End Sub

    'Generic Row button onClick handler
    Friend Sub btnURLRow_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Adding the URL row stores URL as the data source and the typed name as its argument.
        ' PopulateCriteriaTable then shows a primary-key row only when the selected table has
        ' primary keys.
        Dim whereClauseIndex As String = GetClauseIDFromButton(CType(sender, Button))
        _dataSource = URLPARAM
        _dataSourceArg = _urlParam

        PopulateCriteriaTable()

        PopulateAddWhereClauseTable()

    End Sub

    ' This function gets called when the user clicks on a
    ' "Add Row" + label specifying the
    ' descriptive text for a foreign key
    Friend Sub btnKeyRow_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The digits after the button prefix give the row number. FK rows are drawn first from 0,
        ' so the number is the row's index in _KeyNames.
        Dim fkIndex As String

        fkIndex = GetClauseIDFromButton(CType(sender, Button))

        'Store some info about the foreign key
        Dim rpfk As RecordPanelForeignKey = CType(_KeyNames(Integer.Parse(fkIndex)), RecordPanelForeignKey)

        ' A parent-child key adds a parent query to this control, and any other key adds a child
        ' query. In both cases the key name and the other control's name are passed.
        If rpfk.IsParentChildRelationship Then
            _currentBindingControl.AddQueryByParentControlNameAndParentIdField(rpfk.FK.Name, rpfk.ParentRecordControl.GetAttribute("Name", Nothing))
        Else
            _currentBindingControl.AddQueryByChildControlNameAndChildIdField(rpfk.FK.Name, rpfk.ParentRecordControl.GetAttribute("Name", Nothing))
        End If

        ' Redrawing both panels shows the new row and disables the remaining FK and URL add rows.
        PopulateCriteriaTable()

        PopulateAddWhereClauseTable()

    End Sub

    ' This function gets called when the user clicks on a
    ' "Add Row" + label specifying the descriptive text for any
    ' field and value not based on a FK
    Friend Sub btnAddFilterCriteria_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The table is written to the Table attribute before the dialog opens, even if the dialog
        ' is later cancelled. Without a table, server and database, only a message is shown.
        If GetSelectedItemValue(Me.tblDBGrp.cmbTable) <> "" Then
            _currentBindingControl.SetAttribute("Table", GetSelectedItemValue(Me.tblDBGrp.cmbTable))
            If Not (BaseClasses.Utils.StringUtils.InvariantUCase(GetSelectedItemValue(Me.tblDBGrp.cmbServers)).Equals(BaseClasses.Utils.StringUtils.InvariantUCase("<Please select a server>")) OrElse _
                BaseClasses.Utils.StringUtils.InvariantUCase(GetSelectedItemValue(Me.tblDBGrp.cmbDatabase)).Equals(BaseClasses.Utils.StringUtils.InvariantUCase("<Please select a database>"))) Then
                Dim result As DialogResult

                'Instantiate custom dialog.
                Dim dlgWhereClause As New FilterClauseEditor(CType(Me.tblDBGrp.cmbServers.SelectedItem, RichListItem), CType(Me.tblDBGrp.cmbDatabase.SelectedItem, RichListItem), False)
                ' The dialog opens in add mode, centred on its parent. On OK its query definition
                ' replaces the current one and the binder is marked dirty.
                dlgWhereClause.CurrentDialogType = FilterClauseEditor.DialogType.PropertiesDialog
                dlgWhereClause.Mode = ADD_BUTTON_TEXT
                dlgWhereClause.StartPosition = FormStartPosition.CenterParent
                ' For a virtual table (a named query) the dialog is told to add an alias.
                If _currentBindingControl.CurrentTableDef.Type = TABLETYPES.VIRTUAL Then
                    dlgWhereClause.ShouldAddAlias = True
                End If
                result = dlgWhereClause.ShowDialog()

                If result = DialogResult.OK Then
                    _currentBindingControl.Binder.CbfIsDirty = True
                    _currentBindingControl.CurrentQueryDef = dlgWhereClause.GetQueryDefn

                    ' Remember that the where clause has to be saved, also when
                    ' the selected table does not change.
                    _HasNewWhereClause = True
                End If

                ' The panels are redrawn whether the dialog returned OK or not.
                PopulateCriteriaTable()

                PopulateAddWhereClauseTable()
            Else
                MessageBox.Show("Please select a server and database.", "Missing server or database", MessageBoxButtons.OK)
            End If
        Else
            MessageBox.Show("Please select a table, view, or query before adding clauses.", "No table selected", MessageBoxButtons.OK)
        End If
    End Sub

    ''' <summary>
    ''' Query-definition rows are drawn first, numbered from 1, so the number in the edit button's
    ''' name is the clause's position. For example, GENNED_btnEdit3 opens clause 3.
    ''' </summary>
    Friend Sub btnEditCriteriaFromQdefRow(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim whereClauseIndex As String = GetClauseIDFromButton(CType(sender, Button))
        Dim whereClauseId As Integer = Integer.Parse(whereClauseIndex)

        ' Same server and database placeholder check as the add handler.
        If Not (BaseClasses.Utils.StringUtils.InvariantUCase(GetSelectedItemValue(Me.tblDBGrp.cmbServers)).Equals(BaseClasses.Utils.StringUtils.InvariantUCase("<Please select a server>")) OrElse _
                BaseClasses.Utils.StringUtils.InvariantUCase(GetSelectedItemValue(Me.tblDBGrp.cmbDatabase)).Equals(BaseClasses.Utils.StringUtils.InvariantUCase("<Please select a database>"))) Then
            Dim result As DialogResult

            'Instantiate custom dialog.
            Dim dlgWhereClause As New FilterClauseEditor(CType(Me.tblDBGrp.cmbServers.SelectedItem, RichListItem), CType(Me.tblDBGrp.cmbDatabase.SelectedItem, RichListItem), False)
            dlgWhereClause.CurrentDialogType = FilterClauseEditor.DialogType.PropertiesDialog
            dlgWhereClause.Mode = "Edit"
            If _currentBindingControl.CurrentTableDef.Type = TABLETYPES.VIRTUAL Then
                dlgWhereClause.ShouldAddAlias = True
            End If
            ' The dialog edits the clause at this position.
            dlgWhereClause.ClauseID = whereClauseId
            dlgWhereClause.StartPosition = FormStartPosition.CenterParent
            result = dlgWhereClause.ShowDialog()

            If result = DialogResult.OK Then
                _currentBindingControl.Binder.CbfIsDirty = True
                _currentBindingControl.CurrentQueryDef = dlgWhereClause.GetQueryDefn
            End If

            PopulateCriteriaTable()

            PopulateAddWhereClauseTable()
        Else
            MessageBox.Show("Please select a server and database.", "Missing server or database", MessageBoxButtons.OK)
        End If
    End Sub

    ''' <summary>
    ''' Handles the delete button of URL, parent and child rows. RemoveQuerys removes the control's
    ''' parent and child queries.
    ''' </summary>
    Friend Sub btnDeleteCriteriaRow(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim whereClauseIndexStr As String = GetClauseIDFromButton(CType(sender, Button))
        Dim whereClauseIndex As Integer = Integer.Parse(whereClauseIndexStr)
        Dim criteriaClause As String = GetClauseTextFromLabel(whereClauseIndex)
        Dim response As DialogResult
        response = MessageBox.Show("Remove """ & criteriaClause & """ clause?", "Remove ""Where"" Clause", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
        If response = DialogResult.Yes Then
            _currentBindingControl.RemoveQuerys()
            ' Clearing a URL data source stops PopulateCriteriaTable from drawing the primary-key
            ' row. The empty value is re-inferred later.
            If Me._dataSource = Me.URLPARAM Then
                Me._dataSource = ""
            End If
            PopulateCriteriaTable()

            PopulateAddWhereClauseTable()
        End If
    End Sub

    Friend Sub btnDeleteCriteriaFromQdefRow(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Any where clause in the query definition blocks deletion here. The message points the
        ' user to the control's Configure button.
        If _currentBindingControl.CurrentQueryDef.whereClauses.Count > 0 Then
            Dim message As String = "You cannot delete a WhereClause in a Query here. "
            message &= "Use the Configure button of the control to change the data source."
            MessageBox.Show(message, "Remove ""Where"" Clause")
            Return
        End If

        Dim whereClauseIndexStr As String = GetClauseIDFromButton(CType(sender, Button))
        Dim whereClauseIndex As Integer = Integer.Parse(whereClauseIndexStr)
        whereClauseIndex = whereClauseIndex - _namedQueryClauseCount

        Dim criteriaClause As String = GetClauseTextFromLabel(whereClauseIndex)
        Dim response As DialogResult
        response = MessageBox.Show("Remove """ & criteriaClause & """ clause?", "Remove ""Where"" Clause", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
        If response = DialogResult.Yes Then
            DeleteCriteriaClause(whereClauseIndex)
            ' When the last clause is gone the query definition is set to Nothing. InferDataSource
            ' and the redraw then no longer see a query.
            If _currentBindingControl.CurrentQueryDef.whereClauses.Count = 0 Then
                _currentBindingControl.CurrentQueryDef = Nothing
            End If
            InferDataSource()
            PopulateCriteriaTable()
            PopulateAddWhereClauseTable()
        End If
    End Sub

    ''' <summary>
    ''' The lazy prefix lets the greedy digit group take every trailing digit. For example,
    ''' "GENNED_btnDelete12" gives "12". A name without trailing digits gives "", on which callers'
    ''' Integer.Parse throws.
    ''' </summary>
    Private Function GetClauseIDFromButton(ByVal btn As Button) As String
        Dim regClauseID As New Regex("^.*?(\d+)$")
        Dim name As String
        Dim match As Match
        Dim grp As Group

        name = btn.Name

        match = regClauseID.Match(name)
        grp = match.Groups(1)

        Return grp.ToString
    End Function

    'get the text associated with a certain entry in the where clause
    Private Function GetClauseTextFromLabel(ByVal clauseID As Integer) As String
        Dim ctrl As Control

        For Each ctrl In Me.pnlSelectRecords.Controls()
            If ctrl.Name = "GENNED_lblText" & clauseID Then
                Return CType(ctrl, Label).Text
            End If
        Next

        'if no label is found just return the empty string.
        Return ""
    End Function

    ''' <summary>
    ''' Removes the where clause at this position from the current query definition.
    ''' </summary>
    Private Sub DeleteCriteriaClause(ByVal clauseID As Integer)
        Dim clause As ComponentDefinitionTypes.QueryDefinition = _currentBindingControl.CurrentQueryDef
        clause.RemoveWhereClause(clauseID)
    End Sub

    ''' <summary>
    ''' Maps each table used by a where clause to the connection of that clause. Built by
    ''' PopulateWhereClauseTables and consumed by CheckAndLinkTables in SaveBindings.
    ''' </summary>
    Private _whereClauseTables As Hashtable
    Private Property WhereClauseTables() As Hashtable
        Get
            Return _whereClauseTables
        End Get
        Set(ByVal Value As Hashtable)
            _whereClauseTables = Value
        End Set
    End Property

    ''' <summary>
    ''' Populates the WhereClauseTables hashtable for the given querydef
    ''' </summary>
    ''' <param name="queryDef"></param>
    ''' <remarks>This Hashtable contains table name as key and
    ''' database connection object as value in which table is located</remarks>
    Private Function PopulateWhereClauseTables(ByVal queryDef As ComponentDefinitionTypes.QueryDefinition) As Boolean
        ' Rebuilt from scratch. Clauses are read by 1-based position, and a table used in several
        ' clauses keeps the connection of the first clause that names it.
        Me.WhereClauseTables.Clear()
        'clauseID is index not key
        Dim index As Integer
        Dim startWhereClause As Integer = 1
        For index = startWhereClause To queryDef.whereClauses.Count

            Dim currentWhereClause As IDictionary = CType(queryDef.GetWhereClause(index), IDictionary)
            'Get the table names in currentWhereClause
            Dim listOfTables As ArrayList = CType(FilterClauseEditor.GetTableNamesFromCurrentWhereClauseForPropertiesDialog(currentWhereClause, queryDef), ArrayList)
            'Get the Database connection for the WhereClause
            Dim clauseConnection As BaseClasses.Configuration.DatabaseConnection = FilterClauseEditor.GetConnectionObjFromCurrentWhereClause(currentWhereClause)
            ' The connection object is read first and then removed from the clause dictionary.
            FilterClauseEditor.RemoveConnectionObjFromCurrentWhereClause(currentWhereClause)

            For i As Integer = 0 To listOfTables.Count - 1
                Dim currentTable As String = CType(listOfTables.Item(i), String)
                If Not Me.WhereClauseTables.Contains(currentTable) Then
                    Me.WhereClauseTables.Add(currentTable, clauseConnection)
                End If
            Next i

        Next
    End Function

    ''' <summary>
    ''' Rebuilds all criteria rows in a fixed order: query-definition clauses, the URL primary-key
    ''' row, the parent row, then the child rows. Row numbers follow this order, which the edit
    ''' handler relies on.
    ''' </summary>
    Private Sub PopulateCriteriaTable()
        Dim whereClauseIndex As Integer

        Me.SuspendLayout()

        ResetSelectRecordsPanel()
        ' Height is reset here, and ExpandSelectRecordsPanel and AddButtonRow grow the panel again
        ' as rows are drawn.
        Me.Height = ORIGINAL_QUERY_PANEL_HEIGHT

        'first add where clauses
        Dim queryDef As ComponentDefinitionTypes.QueryDefinition = _currentBindingControl.CurrentQueryDef
        Dim whereClauses As Integer = 0
        If Not queryDef Is Nothing Then
            whereClauses = queryDef.whereClauses.Count
            PopulateWhereClauseTables(queryDef)
        Else
            Me.WhereClauseTables.Clear()
        End If

        If Not queryDef Is Nothing Then
            whereClauseIndex = 0

            For Each clause As DictionaryEntry In queryDef.whereClauses
                ' Add a row to the select records pnl for each criteria
                AddCriteriaTableRow(clause, whereClauseIndex < queryDef.whereClauses.Count - 1, False)
                whereClauseIndex = whereClauseIndex + 1
                _queryDefCriteriaRowAdded = True
            Next

        End If

        ' The description is fixed text naming Primary_Key, not the actual key columns. With no
        ' table item selected the cast yields Nothing, the member access throws, and the Catch
        ' below skips the row.
        If Me._dataSource = Me.URLPARAM Then
            ' Append a WHERE clause with a primary key checking with the URL
            ' i.e. ProductID = Request.QueryString("empid")
            Dim pk As ArrayList
            Dim description As String

            Try

                pk = Me.GetPrimaryKeys(CType(tblDBGrp.cmbTable.SelectedItem, RichListItem).Text)

                If Not IsNothing(pk) AndAlso pk.Count > 0 Then
                    description = "Primary_Key = Request.QueryString(" & ControlChars.Quote & Me._dataSourceArg & ControlChars.Quote & ")"
                    AddCriteriaTableRow(description, False, False)
                    _nonQueryDefCriteriaRowAdded = True
                End If
            Catch ex As Exception
                Dim pk1 As String = ex.Message
            End Try
        End If

        Try
            ' The parent row describes the parent foreign key of the selected table, followed by
            ' the parent control's name.
            If Me._currentBindingControl.GetQueryParentIdField <> "" Then
                'Query panel has a parent
                Dim description As String = GetDescriptiveFKText(Me._currentBindingControl.GetQueryParentIdField, CType(tblDBGrp.cmbTable.SelectedItem, RichListItem).Value, True)
                description += " (in " & _currentBindingControl.GetQueryParentControlName & " panel)"
                AddCriteriaTableRow(description, False, False)
                _nonQueryDefCriteriaRowAdded = True
            End If
        Catch ex As Exception
            ' The control may not have a parent query.
        End Try

        Try
            ' For a child query the key lives in the child control's table. That table is found by
            ' scanning the sub-component groups for a Record or Table group with the child
            ' control's name.
            If Me._currentBindingControl.GetQueryChildIdField <> "" Then
                'Query panel has a child
                Dim fkName As String = Me._currentBindingControl.GetQueryChildIdField
                Dim kvp As DictionaryEntry
                Dim cag As ComponentAttributeGroup
                Dim tblname As String

                For Each kvp In Me._currentBindingControl.ComponentDef.subComponentAttributeGroups
                    cag = CType(kvp.Value, ComponentAttributeGroup)
                    If cag.IsAttributePresent("Type") Then
                        If cag.GetAttribute("Type", Nothing) = "Record" OrElse cag.GetAttribute("Type", Nothing) = "Table" Then
                            If cag.IsAttributePresent("Table") AndAlso cag.IsAttributePresent("Name") AndAlso _
                                cag.GetAttribute("Name", Nothing) = Me._currentBindingControl.GetQueryChildControlName Then
                                tblname = cag.GetAttribute("Table", Nothing)

                                Dim description As String = GetDescriptiveFKText(fkName, tblname, False)
                                description += " (in " & _currentBindingControl.GetQueryChildControlName & " panel)"
                                AddCriteriaTableRow(description, False, False)
                            End If
                        End If
                    End If
                Next
                ' The flag is set once a child ID field exists, even if no matching child control
                ' was found.
                _nonQueryDefCriteriaRowAdded = True
            End If
        Catch ex As Exception
            ' The control may not have a child query.
        End Try

        ' Pairs with SuspendLayout at the start, so all rows are laid out in one pass.
        Me.ResumeLayout()

    End Sub

    ' Adds a row to the select records pnl for a where criteria and
    ' maps the row to a clause
    Private Sub AddCriteriaTableRow(ByVal clause As DictionaryEntry, _
                                    ByVal IncludeAndText As Boolean, _
                                    Optional ByVal disableButtons As Boolean = False)

        ' Clauses from the query definition always count as query-definition rows, so their edit
        ' button is wired and their delete button is disabled.
        Me.lblWhere.Visible = True

        AddCriteriaTableRow(TextifyClause(clause), IncludeAndText, True, disableButtons)
    End Sub

    ' Adds a row to the select records pnl for the given clause text
    Private Sub AddCriteriaTableRow(ByVal clauseText As String, _
                                    ByVal IncludeAndText As Boolean, _
                                    Optional ByVal IsFromQueryDef As Boolean = True, _
                                    Optional ByVal disableButtons As Boolean = False)

        ' Draws the edit button, delete button, text label and optional AND label for one criteria
        ' row, then advances the row number. The edit button works only for query-definition rows,
        ' and the delete button only for other rows, both only while a table is selected.
        Me.lblWhere.Visible = True

        Dim btnEdit As Button
        btnEdit = New Button
        btnEdit.Name = "GENNED_btnEdit" & _criteriaTableRowsIndex
        btnEdit.Image = Main.MainForm.LoadImageResource("icon_edit.gif")

        ' For example, the third row (index 3) gives 112 + 2 * 28 = 168.
        Dim rowY As Integer = STARTING_CRITERIA_ROW_Y_POS + (_criteriaTableRowsIndex - 1) * Me.CRITERIA_ROW_OFFSET

        btnEdit.Location = New Point(CRITERIA_ROW_EDIT_BUTTON_X_POS, rowY)
        btnEdit.Size = New Size(CRITERIA_ROW_BUTTON_WIDTH, CRITERIA_ROW_BUTTON_HEIGHT)

        If IsFromQueryDef Then
            AddHandler btnEdit.Click, AddressOf btnEditCriteriaFromQdefRow
        Else
            btnEdit.Enabled = False
        End If

        ' With no table selected the edit dialog could not resolve the columns, so the button is
        ' disabled.
        If disableButtons OrElse GetSelectedItemValue(Me.tblDBGrp.cmbTable) = "" Then
            btnEdit.Enabled = False
        End If

        pnlSelectRecords.Controls.Add(btnEdit)

        Dim btnDel As Button
        btnDel = New Button
        btnDel.Name = "GENNED_btnDelete" & _criteriaTableRowsIndex
        btnDel.Image = Main.MainForm.LoadImageResource("icon_delete.gif")

        btnDel.Location = New Point(CRITERIA_ROW_DELETE_BUTTON_X_POS, rowY)
        btnDel.Size = New Size(CRITERIA_ROW_BUTTON_WIDTH, CRITERIA_ROW_BUTTON_HEIGHT)
        If IsFromQueryDef Then
            AddHandler btnDel.Click, AddressOf Me.btnDeleteCriteriaFromQdefRow
        Else
            AddHandler btnDel.Click, AddressOf Me.btnDeleteCriteriaRow
        End If

        ' Query-definition rows are always drawn with a disabled delete button.
        If disableButtons OrElse GetSelectedItemValue(Me.tblDBGrp.cmbTable) = "" OrElse IsFromQueryDef = True Then
            btnDel.Enabled = False
        End If

        pnlSelectRecords.Controls.Add(btnDel)

        'add text to criteria row
        Dim lblText As Label
        lblText = New Label
        ' The row number in the name lets GetClauseTextFromLabel find this label again for the
        ' delete prompt.
        lblText.Name = "GENNED_lblText" & _criteriaTableRowsIndex

        lblText.Location = New Point(CRITERIA_ROW_TEXT_X_POS, rowY + CRITERIA_LABEL_Y_OFFSET)
        lblText.TextAlign = ContentAlignment.MiddleLeft
        lblText.AutoSize = True
        lblText.Text = clauseText
        pnlSelectRecords.Controls.Add(lblText)
        If IncludeAndText Then
            Dim lblAnd As Label
            lblAnd = New Label
            lblAnd.Name = "GENNED_lblAndText" & _criteriaTableRowsIndex
            lblAnd.Text = "AND"
            lblAnd.AutoSize = True
            lblAnd.TextAlign = ContentAlignment.MiddleLeft
            ' The AND label is placed just after the auto-sized clause text, 10 pixels to the
            ' right.
            lblAnd.Location = New Point(CRITERIA_ROW_TEXT_X_POS + lblText.Size.Width + CRITERIA_ROW_AND_X_OFFSET, rowY + CRITERIA_ROW_AND_Y_OFFSET)
            pnlSelectRecords.Controls.Add(lblAnd)
        End If
        ' Increment the row index.
        _criteriaTableRowsIndex = _criteriaTableRowsIndex + 1

        ' Uses the already incremented row number, so the panel ends just below this row.
        ExpandSelectRecordsPanel()
    End Sub

    ' Transforms a query clause into a displayable criteria
    ' NOTE: If we are really going to support multiple query types,
    ' then this function will have to branch out to handle each query
    ' type.
    Private Function TextifyClause(ByVal clause As DictionaryEntry) As String
        ' Builds "Field Operator Operand" for display. Brackets are dropped and underscores become
        ' spaces. Example: Field "[Orders].[Ship_Date]", Operator "=", a Constant "x" gives
        ' Orders.Ship Date = "x".
        Dim strBuilder As String
        Dim queryDescr As String
        Dim operandType As Object
        Dim queryHash As Hashtable

        ' begin storing the query description
        strBuilder = CType(clause.Value, Hashtable).Item("Field").ToString.Replace("[", "").
                                                                            Replace("]", "").
                                                                            Replace("_", " ").
                                                                            Replace(" .", ".")

        strBuilder &= " " & CType(clause.Value, Hashtable).Item("Operator").ToString & _
                                  " "

        'Handle the 'IS NULL' case.
        If CType(clause.Value, Hashtable).Item("Operator").ToString = "IS NULL" Or _
           CType(clause.Value, Hashtable).Item("Operator").ToString = "IS NOT NULL" Then
            Return strBuilder
        End If

        queryHash = CType(clause.Value, Hashtable)
        operandType = queryHash.Item("Operand.Type")
        ' A clause without an operand type shows only the field and operator.
        If IsNothing(operandType) Then
            Return strBuilder
        End If

        Select Case operandType.ToString

            Case FIELD_SELECTOR_OPERAND
                ' Show the value of the field selector.
                queryDescr = CType(clause.Value, Hashtable).Item("Operand.Value").ToString.Replace("[", "").
                                                                                          Replace("]", "").
                                                                                          Replace("_", " ").
                                                                                          Replace(" .", ".")

                ' For a virtual table, strip the view name from the picked field.
                If _currentBindingControl.CurrentTableDef.Type = TABLETYPES.VIRTUAL AndAlso _
                    queryDescr.StartsWith(_currentBindingControl.CurrentTableDef.TableName) Then
                    queryDescr = queryDescr.Replace(_currentBindingControl.CurrentTableDef.TableName & ".", "")
                End If
                strBuilder += queryDescr
            Case FORMULA_OPERAND
                strBuilder += CType(clause.Value, Hashtable).Item("Operand.Value").ToString
            Case CONSTANT_OPERAND
                strBuilder += ControlChars.Quote & CType(clause.Value, Hashtable).Item("Operand.Value").ToString & ControlChars.Quote
            ' Query-string operands show as URL("name") and the logged-in user shows as UserId().
            ' An operand type not listed here adds nothing.
            Case QUERYSTRING_OPERAND
                strBuilder += "URL(" & ControlChars.Quote & CType(clause.Value, Hashtable).Item("Operand.Value").ToString & ControlChars.Quote & ")"
            Case LOGGED_IN_USER_OPERAND
                strBuilder += "UserId()"
            Case BUILTIN_FUNCTION_OPERAND, CUSTOM_FUNCTION_OPERAND
                strBuilder += CType(clause.Value, Hashtable).Item("Operand.Value").ToString
        End Select

        Return strBuilder
    End Function

    ''' <summary>
    ''' The loop runs backwards because RemoveAt shifts the later controls down one index.
    ''' </summary>
    Private Sub ResetSelectRecordsPanel()
        Dim lblIndex As Integer
        'remove all generated controls since we are starting from scratch
        For lblIndex = Me.pnlSelectRecords.Controls.Count - 1 To 0 Step -1
            If Me.pnlSelectRecords.Controls(lblIndex).Name.StartsWith(Me.GENNED_SELECT_PANEL_CONTROL_PREFIX) Then
                Me.pnlSelectRecords.Controls.RemoveAt(lblIndex)
            End If
        Next
        ' The row number and both flags return to their empty state, and the two panels go back to
        ' their original height and position.
        Me.lblWhere.Visible = False
        ' Reset the row index.
        _criteriaTableRowsIndex = 1
        ' Reset the flags.

        Me._queryDefCriteriaRowAdded = False
        Me._nonQueryDefCriteriaRowAdded = False

        ' Resize the select records panel.
        pnlSelectRecords.Height = INITIAL_SELECT_PANEL_HEIGHT

        ' Move the where clauses panel.
        pnlWhereClauses.Location = New Point(pnlWhereClauses.Location.X, BUTTON_PANEL_ORIGINAL_Y_LOCATION)
    End Sub

    ''' <summary>
    ''' Sizes the select panel from the next row number and puts the where-clause panel 7 pixels
    ''' under it. Example: after two rows the index is 3, so the height is 112 + 2 * 28 = 168.
    ''' </summary>
    Private Sub ExpandSelectRecordsPanel()

        ' Resize the select records panel.

        pnlSelectRecords.Height = STARTING_CRITERIA_ROW_Y_POS + (_criteriaTableRowsIndex - 1) * CRITERIA_ROW_OFFSET

        ' Move the where clauses panel.
        pnlWhereClauses.Location = New Point(pnlWhereClauses.Location.X, pnlSelectRecords.Location.Y + pnlSelectRecords.Height + 7)

    End Sub

    ''' <summary>
    ''' Looks up a foreign key by name among the explicit keys of childTable and describes it. An
    ''' empty string is returned when no key matches. GetFKs shows a message when the table is not
    ''' linked.
    ''' </summary>
    Private Function GetDescriptiveFKText(ByVal FKName As String, ByVal childTable As String, ByVal isParetnChildRelationship As Boolean) As String
        Dim fk As ForeignKey
        For Each fk In Me.GetFKs(childTable)
            If fk.Name = FKName Then
                Return GetDescriptiveFKText(fk, isParetnChildRelationship)
            End If
        Next
        Return ""
    End Function

    ' Determines if the binding control is an information type display panel
    Private Function IsInformationDisplayPanel() As Boolean
        Return False
    End Function

    ' Sets the datasource based on the passthrough data
    Private Sub SetInitialDatasourceFieldValues()
        Dim pk As String
        ' Sets the radio buttons from the data source read on Load. The Add Record and the Select
        ' Records-with-Parent or TableOrQuery cases call the click handlers directly, so their
        ' enabling runs as if the user had clicked.
        Select Case _dataSource
            Case Me.ADD_RECORD
                rbtnAddRecord.Checked = True
                rbtnAddRecord_Click(Me, Nothing)
            Case Me.URLPARAM
                ' Since we do not know the actual data source, we always default
                ' to using the select record radio button
                rbtnSelectRecords.Checked = True
                SetSelectRecordEnabled()
            Case Me.USE_PARENT, Me.USE_TABLEORQUERY
                rbtnSelectRecords.Checked = True
                ' The click handler clears and re-infers the data source, so a Parent value may
                ' become TableOrQuery here.
                rbtnSelectRecords_Click(Me, Nothing)

                ' Reads the foreign key name from the compositor.
                pk = ""
                Try
                    If Me.CurrentBindingContext = BindingType.Table Then
                        pk = _currentBindingControl.GetPassthrough(Me.PARENT_ID_FIELD)
                    Else
                        pk = _currentBindingControl.GetPassthrough(Me.PARENT_FK)
                    End If
                Catch ex As Exception
                End Try
            ' The panel for an explicit key or ID-field source is enabled without changing the
            ' radio buttons or the data source.
            Case PARENT_FK, PARENT_ID_FIELD, CHILD_ID_FIELD
                SetSelectRecordEnabled()

            Case USE_CUSTOM, USE_EDITRECORD
                ' Do nothing.  The panel should be disabled

            Case Else ' This defaults to using the Parent relationship
                ' An empty or unknown data source takes the Select Records path, which re-infers
                ' it.
                rbtnSelectRecords.Checked = True
                rbtnSelectRecords_Click(Me, Nothing)
        End Select

    End Sub

    ''' <summary>
    ''' Acts only on a selected item that carries Info. The first accepted table is set without a
    ''' connection. A table in the same database keeps the previous connection. A table in another
    ''' database needs confirmation when where clauses exist.
    ''' </summary>
    Private Sub cmbTableViewQuery_SelectedValueChanged(ByVal tableDBGrp As tableDatabaseGroup)
        If Not tableDBGrp.cmbTable.SelectedItem Is Nothing AndAlso _
        Not IsNothing(CType(tableDBGrp.cmbTable.SelectedItem, RichListItem).Info) Then
            'This is called when a table or view has been selected for use.

            If _currentTableName <> "" Then
                Dim dbconnection As BaseClasses.Configuration.DatabaseConnection
                Dim prevDBconnection As BaseClasses.Configuration.DatabaseConnection
                Dim databaseName As String = ""
                Dim prevDatabaseName As String = ""
                ' Both connections are looked up by table name in this picker's list. A missing
                ' one leaves its database name "".
                dbconnection = tableDBGrp.GetDBConnectionForSpecifiedTableInDropDown(GetSelectedItemValue(tableDBGrp.cmbTable))
                prevDBconnection = tableDBGrp.GetDBConnectionForSpecifiedTableInDropDown(_currentTableName)

                If Not IsNothing(dbconnection) Then
                    databaseName = dbconnection.ConnectionName
                End If

                If Not IsNothing(prevDBconnection) Then
                    prevDatabaseName = prevDBconnection.ConnectionName
                End If

                If databaseName <> prevDatabaseName Then
                    'If they are in a different DataBase, then clear the where clauses.
                    Dim result As DialogResult
                    ' Without where clauses there is nothing to lose, so the switch goes ahead
                    ' without a prompt.
                    If IsNothing(_currentCompositor.QueryDefinition) OrElse _currentCompositor.QueryDefinition.whereClauses.Count = 0 Then
                        result = DialogResult.OK
                    Else
                        ' Cancel is the default button, so pressing Enter keeps the old table.
                        result = MessageBox.Show("You have selected a table that is in a different database than the previous table selection. Clear ""WHERE"" clauses?", _
                                                  "Clear ""WHERE"" clauses?", MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation, _
                                                  MessageBoxDefaultButton.Button2)
                    End If

                    If result = DialogResult.OK Then
                        Me.Height = ORIGINAL_QUERY_PANEL_HEIGHT
                        _KeyNames = Nothing
                        _KeyNames = New ArrayList()

                        _currentTableName = GetSelectedItemValue(tableDBGrp.cmbTable)
                        ' reset the table definitions for the control and compositor
                        _currentBindingControl.SetTableDef(_currentTableName, dbconnection)

                        'reset the button labels
                        _buttonLabelTexts = Nothing
                        _buttonLabelTexts = New ArrayList

                        'clear the querydef
                        _currentCompositor.QueryDefinition = Nothing
                        ' The query definition was cleared just above, so the redraw shows no
                        ' criteria rows.
                        PopulateCriteriaTable()
                        PopulateAddWhereClauseTable()

                    Else
                        ' On Cancel the combo is set back to the previous table.
                        SetSelectedItemValue(tableDBGrp.cmbTable, _currentTableName, False)
                    End If
                Else
                    ' Same reset as above, but keeps the query definition and uses the previous
                    ' table's connection.
                    Me.Height = ORIGINAL_QUERY_PANEL_HEIGHT
                    _KeyNames = Nothing
                    _KeyNames = New ArrayList()
                    _currentTableName = GetSelectedItemValue(tableDBGrp.cmbTable)
                    _currentBindingControl.SetTableDef(_currentTableName, prevDBconnection)

                    'reset the button labels
                    _buttonLabelTexts = Nothing
                    _buttonLabelTexts = New ArrayList
                    PopulateCriteriaTable()
                    PopulateAddWhereClauseTable()
                End If
            Else
                ' The first table since Load, when _currentTableName is still "".
                Me.Height = ORIGINAL_QUERY_PANEL_HEIGHT
                _KeyNames = Nothing
                _KeyNames = New ArrayList()
                _currentTableName = GetSelectedItemValue(tableDBGrp.cmbTable)
                _currentBindingControl.SetTableDef(_currentTableName)

                'reset the button labels
                _buttonLabelTexts = Nothing
                _buttonLabelTexts = New ArrayList
                PopulateCriteriaTable()
                PopulateAddWhereClauseTable()

            End If
        End If
        'Keep the where clauses panel disabled when the Add Record radio button is selected.
        If rbtnAddRecord.Checked = True Then
            ' The rebuild above creates enabled controls, so they are disabled again while Add
            ' Record is selected.
            DisableWhereClausesPanel()
        End If
    End Sub

    ''' <summary>
    ''' Selects the add mode: the data source becomes AddRecord, the Add Record picker is enabled,
    ''' and the select section and its picker are disabled.
    ''' </summary>
    Private Sub rbtnAddRecord_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtnAddRecord.Click
        ' Initialize the select records pnl
        _dataSource = ADD_RECORD

        'setting the panels and labels of the Add Record to Active
        Me.pnlAddRecord.BackColor = Color.White
        Me.lblAddRecordText1.Enabled = True
        Me.lblAddRecordText2.Enabled = True
        Me.lblAddRecordText3.Enabled = True

        'setting the panels and labels of the Select Records to Inactive
        Me.pnlSelectRecords.BackColor = SystemColors.Control
        Me.lblSelectRecordsText1.Enabled = False
        Me.lblSelectRecordsFromText.Enabled = False
        Me.lblRecordOrRecords.Enabled = False
        Me.pnlSelectRecords.Enabled = False

        'Deactivating the where clause section
        DisableWhereClausesPanel()

        Me.tblDBGrp.Enabled = False
        Me.dbTblGrpAdd.Enabled = True

    End Sub

    ''' <summary>
    ''' Clearing the data source first makes InferDataSource choose Parent or TableOrQuery from the
    ''' current state, instead of keeping AddRecord.
    ''' </summary>
    Private Sub rbtnSelectRecords_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtnSelectRecords.Click
        _dataSource = ""
        InferDataSource()
        SetSelectRecordEnabled()

    End Sub

    ''' <summary>
    ''' Mirror of the Add Record click: the select section and tblDBGrp become active and
    ''' dbTblGrpAdd is disabled.
    ''' </summary>
    Private Sub SetSelectRecordEnabled()
        'setting the panels and labels of the Add Record to Inactive
        Me.pnlAddRecord.BackColor = SystemColors.Control
        Me.lblAddRecordText1.Enabled = False
        Me.lblAddRecordText2.Enabled = False
        Me.lblAddRecordText3.Enabled = False

        Me.pnlSelectRecords.BackColor = Color.White
        Me.lblSelectRecordsText1.Enabled = True
        Me.lblSelectRecordsFromText.Enabled = True
        Me.lblRecordOrRecords.Enabled = True
        Me.pnlSelectRecords.Enabled = True

        'activate where section
        EnableWhereClausesPanel()
        Me.tblDBGrp.Enabled = True
        Me.dbTblGrpAdd.Enabled = False
    End Sub

    ''' <summary>
    ''' Returns the primary columns of the table's definition from the picker. Nothing is returned
    ''' for an empty name or a table the picker has no definition for.
    ''' </summary>
    Private Function GetPrimaryKeys(ByVal tableName As String) As ArrayList
        If tableName = "" Then
            Return Nothing
        End If
        Dim currentDefinition As XmlTableDefinition = Me.tblDBGrp.GetDefForTableInDropDown(tableName)
        If Not IsNothing(currentDefinition) Then
            Return currentDefinition.GetPrimaryColumns
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Fills the panel once its binder hosts it: the table lists with the tag's table chosen, the
    ''' record or table control around the tag, the data source read from the tag, and the rows.
    ''' </summary>
    Private Sub QueryPanel_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Skipped inside the forms designer, where no binding control exists.
        If Me.Site IsNot Nothing AndAlso Me.Site.DesignMode Then Return
        InitializePrivateMembers()
        PopulateTableDatabaseGroup()
        ' Without a parent compositor both parent fields stay Nothing. InferDataSource then falls
        ' back to Parent.
        If _currentBindingControl.ParentCompositor IsNot Nothing Then
            _parentRecordTable = _currentBindingControl.ParentCompositor.TableName
            _parentRecordTBF = GetTableDefinition(_parentRecordTable)
        End If

        ' Choosing the tag's table runs the table change handler, which draws the rows for it.
        Dim tableName As String = _currentBindingControl.GetAttribute("Table")
        Dim dbName As String = ""
        ' When the tag's table has no connection name the pickers are left unselected.
        If tableName <> "" Then dbName = GetDBConnectionNameFromGivenTable(tableName)
        If dbName <> "" Then
            Dim connection As BaseClasses.Configuration.DatabaseConnection = WizardUtils.GetDBConnectionObject(dbName)
            ' Clearing the name makes the fired change handler treat this as a first selection, so
            ' no database-change prompt appears.
            _currentTableName = ""
            Me.tblDBGrp.SelectServer(connection.DatabaseServerDisplayName)
            Me.tblDBGrp.SelectDatabase(connection.DatabaseName)
            Me.tblDBGrp.SelectTable(tableName)
        End If

        ' Runs after the table is selected, so InferDataSource sees the tag's table. The two
        ' panels are then redrawn for the final data source.
        SetInitialDatasourceFieldValues()
        PopulateCriteriaTable()
        PopulateAddWhereClauseTable()
    End Sub

    ''' <summary>
    ''' Rebuilds the add rows of the where clauses panel: one per foreign key to another record or
    ''' table control of the page (first, so a row's number is its index in _KeyNames), the URL
    ''' parameter row and the Add WHERE button.
    ''' </summary>
    Private Sub PopulateAddWhereClauseTable()
        ' Listeners get ButtonListCleared before the rows are rebuilt and ButtonAdded after each
        ' row. Counters, origin and lists are reset first, so row numbers restart at 0.
        Me.pnlWhereClauses.Controls.Clear()
        OnButtonListCleared(Nothing)
        _buttonCount = 0
        _buttonStartPoint = New Point(STARTING_X_POS, STARTING_Y_POS)
        _buttonLabelTexts = New ArrayList
        _KeyNames = New ArrayList
        ' Each row adds VERTICAL_OFFSET, so three rows give 2 + 3 * 28 = 86.
        Me.pnlWhereClauses.Height = STARTING_Y_POS

        AddFKButtons(GetSelectedItemValue(Me.tblDBGrp.cmbTable))
        ' The URL row always follows the FK rows.
        AddButtonRow("Primary_Key = URL parameter", AddButtonTypes.AddURLParam, Nothing)
        ' The Add WHERE row has no label text, so only its button is added.
        AddButtonRow("", AddButtonTypes.AddOtherCriteria, Nothing)

        ' Rows are created enabled, so Add Record mode disables them again.
        If Me.rbtnAddRecord.Checked Then
            DisableWhereClausesPanel()
        End If
    End Sub

#Region " Add button triggering events and methods "
    ''' <summary>
    ''' Builds FK add rows in two passes. First, explicit keys of the selected table whose parent
    ''' table is shown by another control, as parent-child rows. Then, for each other control with a
    ''' table, that table's keys whose parent is this tag's Table, as child rows.
    ''' </summary>
    Private Sub AddFKButtons(ByVal childTable As String)
        'First find all record controls in the page
        Me._otherRecordOrTableControls.Clear()
        ' The list is filled here, and FindParentRecordOrTableControls reads it below.
        Me.FindOtherRecordOrTableControlsInPage()
        Dim rc As ComponentAttributeGroup

        Dim currentTable As String = GetSelectedItemValue(Me.tblDBGrp.cmbTable)
        If currentTable <> "" Then
            Dim tbf As XmlTableDefinition = Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(currentTable)
            If Not tbf Is Nothing Then
                Dim fks As ArrayList = tbf.GetForeignKeys(False, ForeignKey.ForeignKeyType.Explicit)
                For Each fk As ForeignKey In fks

                    For Each rc In Me.FindParentRecordOrTableControls(fk.ParentTable)

                        'check if there's a where clause with this control
                        Dim hasWhereClause As Boolean = False

                        ' A control already querying this compositor by name is skipped. Otherwise
                        ' the row is offered when both controls sit in the same InsideControl, or
                        ' when this compositor sits inside that control. Two controls with no
                        ' InsideControl both give "" and qualify.
                        If Not rc.HasQuerys() OrElse rc.GetQueryControlName() <> Me._currentCompositor.GetAttribute("Name", Nothing) Then

                            'use insideControl attr instead
                            Dim insideControlOfcurrent As String = ""
                            Dim insideControlOfThiskey As String = ""

                            If Me._currentCompositor.IsAttributePresent("InsideControl") Then
                                insideControlOfcurrent = Me._currentCompositor.GetAttribute("InsideControl", Nothing)
                            End If

                            If rc.IsAttributePresent("InsideControl") Then
                                insideControlOfThiskey = rc.GetAttribute("InsideControl", Nothing)
                            End If

                            If insideControlOfThiskey = insideControlOfcurrent OrElse insideControlOfcurrent = rc.GetAttribute("Name", Nothing) Then
                                hasWhereClause = True
                            End If

                        End If

                        If hasWhereClause Then
                            Dim text As String = GetDescriptiveFKText(fk, True) & ControlChars.NewLine & " (shows records related to the " & rc.GetAttribute("Name", Nothing) & " panel)"
                            'supply the compositor of the record control to the RecordPanelForeignKey
                            AddButtonRow(text, AddButtonTypes.AddFK, rc)
                            ' Added right after its row, so the entry's index equals the row
                            ' number put into the button name.
                            _KeyNames.Add(New RecordPanelForeignKey(rc, fk, True))
                        End If
                    Next
                Next
            End If

            'add the other record/table control based fk relationships
            For Each rc In Me._otherRecordOrTableControls
                If rc.IsAttributePresent("Table") Then
                    Dim hasWhereClause As Boolean = False

                    ' Same eligibility test as in the first pass.
                    If Not rc.HasQuerys() OrElse rc.GetQueryControlName() <> Me._currentCompositor.GetAttribute("Name", Nothing) Then

                        'use insideControl attr instead
                        Dim oldname As String = ""
                        Dim thisname As String = ""

                        If Me._currentCompositor.IsAttributePresent("InsideControl") Then
                            oldname = Me._currentCompositor.GetAttribute("InsideControl", Nothing)
                        End If

                        If rc.IsAttributePresent("InsideControl") Then
                            thisname = rc.GetAttribute("InsideControl", Nothing)
                        End If

                        If thisname = oldname OrElse oldname = rc.GetAttribute("Name", Nothing) Then
                            hasWhereClause = True
                        End If

                    End If

                    If hasWhereClause Then

                        ' tbf is reused for the other control's table, and an unlinked table is
                        ' skipped.
                        tbf = Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(rc.GetAttribute("Table", Nothing))
                        If tbf Is Nothing Then Continue For
                        Dim fks As ArrayList = tbf.GetForeignKeys(False, ForeignKey.ForeignKeyType.Explicit)
                        For Each fk As ForeignKey In fks
                            ' Matched exactly against this tag's Table attribute, not ignoring
                            ' case.
                            If Me._currentBindingControl.GetAttribute("Table") = fk.ParentTable Then
                                Dim text As String = GetDescriptiveFKText(fk, False) & ControlChars.NewLine & " (shows records related to the " & rc.GetAttribute("Name", Nothing) & " panel)"
                                AddButtonRow(text, AddButtonTypes.AddFK, rc)
                                _KeyNames.Add(New RecordPanelForeignKey(rc, fk, False))
                            End If
                        Next
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Describes a key as "Child.col = Parent.col" for a parent-child relation, or the reverse. The
    ''' child column is found by InternalName parsed as an index. The loop rewrites the text for
    ''' each column, so it holds the key's last column pair.
    ''' </summary>
    Private Function GetDescriptiveFKText(ByVal fk As ForeignKey, ByVal isParentChildRelationship As Boolean) As String
        Dim group As ForeignKeyColumn
        Dim childTableCol As ColumnDefinition
        Dim criteriaText As String
        Dim cols As ArrayList

        cols = fk.Columns
        criteriaText = ""
        Me.Height = 0
        For Each group In fk.Columns
            childTableCol = fk.ChildTable.GetColumns(Integer.Parse(group.InternalName))
            If isParentChildRelationship Then
                criteriaText = fk.ChildTable.TableName & "." & childTableCol.UniqueName & _
                " = " & fk.ParentTable & "." & group.ParentName
            Else
                criteriaText = fk.ParentTable & "." & group.ParentName & _
                    " = " & fk.ChildTableName & "." & childTableCol.UniqueName
            End If

        Next

        Return criteriaText
    End Function

    ''' <summary>
    ''' Returns the explicit foreign keys of a linked table. For a table that is not linked it warns
    ''' the user and returns an empty list, so callers can still loop over the result.
    ''' </summary>
    Private Function GetFKs(ByVal tableName As String) As ArrayList
        Dim tbf As XmlTableDefinition = Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
        If Not tbf Is Nothing Then
            Return tbf.GetForeignKeys(False, ForeignKey.ForeignKeyType.Explicit)
        End If
        MessageBox.Show("No table definition found for """ & tableName & """.  Please make sure that this table is properly linked.", _
            "Unknown Table:" & tableName, MessageBoxButtons.OK)
        Return New ArrayList
    End Function

    ''' <summary>
    ''' StartEdit and EndEdit form a pair: the wait cursor and suspended layout set here are undone
    ''' by EndEdit, which also gives focus back to the panel.
    ''' </summary>
    Private Sub StartEdit()
        Me.Cursor = Cursors.WaitCursor
        Me.SuspendLayout()
    End Sub

    Private Sub EndEdit()
        Me.ResumeLayout()
        Me.Cursor = Cursors.Default
        Me.Select()
    End Sub

    'Adds the label and generic button and then modifies them based on the buttonType parameter.
    Private Sub AddButtonRow(ByVal descriptiveText As String, ByVal buttonType As AddButtonTypes, ByVal parentRC As ComponentAttributeGroup)
        'create the button.  All the button types will use this button
        Dim positionPoint As Point
        ' Draws one add row at y = 2 + row * 28: the button, an optional label, and for the URL
        ' row a textbox and info tip. It then grows the panel and its parent.
        Dim btn As Button

        btn = New Button
        ' The row number suffix is what GetClauseIDFromButton later reads.
        btn.Name = ADD_BUTTON_NAME_PREFIX & _buttonCount
        Dim label As Label
        Dim labelPos As Point
        Dim InfoTip As InfoTip
        Dim xPosLabel As Integer
        Dim txtBox As TextBox
        Dim yPos As Integer
        'Sets all the properties of the button control.
        yPos = _buttonStartPoint.Y + _buttonCount * VERTICAL_OFFSET

        ' For example, the second row (_buttonCount 1) is at y = 2 + 28 = 30.
        positionPoint = New Point(_buttonStartPoint.X, yPos)
        btn.Location = positionPoint

        btn.Height = BUTTON_HEIGHT

        'Sets button properties specific to the row type
        Select Case buttonType
            Case AddButtonTypes.AddURLParam
                btn.Text = ADD_BUTTON_TEXT
                btn.Width = BUTTON_WIDTH
                AddHandler btn.Click, AddressOf btnURLRow_Click
            Case AddButtonTypes.AddFK
                btn.Text = ADD_BUTTON_TEXT
                btn.Width = BUTTON_WIDTH
                AddHandler btn.Click, AddressOf btnKeyRow_Click
            Case AddButtonTypes.AddOtherCriteria
                btn.Text = ADD_WHERE_BUTTON_TEXT
                btn.Width = BUTTON_WHERE_WIDTH
                AddHandler btn.Click, AddressOf btnAddFilterCriteria_Click
        End Select

        btn.FlatStyle = FlatStyle.System
        Me.pnlWhereClauses.Controls.Add(btn)
        xPosLabel = _buttonStartPoint.X + LABEL_X_OFFSET

        'Add the label of the button control.
        label = New Label()

        ' An empty text leaves the label unnamed and not added. The label object still exists, so
        ' the width and enabling code below can use it.
        If descriptiveText <> "" Then
            label.Name = ADD_BUTTON_LABEL_NAME_PREFIX & _buttonCount
            label.Text = descriptiveText
            Me._buttonLabelTexts.Add(descriptiveText)
            labelPos = New Point(xPosLabel, yPos + LABEL_Y_OFFSET)
            label.Height = LABEL_HEIGHT
            ' FK texts span two lines, so they get a fixed wide label. Other labels size to their
            ' text.
            If buttonType = AddButtonTypes.AddFK Then
                label.Width = LABEL_WIDTH
            Else
                label.AutoSize = True
            End If
            label.Location = labelPos
            label.TextAlign = ContentAlignment.TopLeft
            label.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
            Me.pnlWhereClauses.Controls.Add(label)
        End If

        'add the text box for URLPARAM only
        If buttonType = AddButtonTypes.AddURLParam Then

            'create a textbox
            txtBox = New TextBox()
            txtBox.Name = Me.TEXTBOX_NAME

            ' The textbox is prefilled with the stored parameter name, so a rebuild keeps what the
            ' user typed.
            If _urlParam <> "" Then
                txtBox.Text = _urlParam
            End If

            'position it relative to the previous label created
            txtBox.Size = New Size(Me.TEXTBOX_WIDTH, Me.TEXTBOX_HEIGHT)
            ' The textbox sits 8 pixels right of the label, so its position depends on the label's
            ' width at this point.
            txtBox.Location = New Point(xPosLabel + label.Width + TEXTBOX_X_OFFSET, yPos)
            txtBox.TextAlign = HorizontalAlignment.Left
            AddHandler txtBox.Leave, AddressOf txtURLTextBox_Leave
            Me.pnlWhereClauses.Controls.Add(txtBox)

            'add a infotip to the control
            InfoTip = New InfoTip()
            InfoTip.Name = "URLInfoTip"

            InfoTip.InfoText = "Use this to enter the name of the query string parameter name," & "<br>" & _
                                            " e.g. ""empName"" for ""...&empName=<value>"""

            InfoTip.Location = New Point(txtBox.Location.X + TEXTBOX_WIDTH + INFOTIP_X_OFFSET, yPos)
            Me.pnlWhereClauses.Controls.Add(InfoTip)

        End If

        'Enable/disable first row button if panel is disabled
        Select Case buttonType
            ' Only one URL or FK criteria row is allowed. Once one is drawn, these rows are added
            ' disabled, and the Add WHERE row is left as created.
            Case AddButtonTypes.AddFK
                btn.Enabled = Not _nonQueryDefCriteriaRowAdded
                label.Enabled = Not _nonQueryDefCriteriaRowAdded
            Case AddButtonTypes.AddURLParam
                btn.Enabled = Not _nonQueryDefCriteriaRowAdded
                label.Enabled = Not _nonQueryDefCriteriaRowAdded
                txtBox.Enabled = Not _nonQueryDefCriteriaRowAdded
        End Select

        'changed control size to accommodate a new row
        Me.pnlWhereClauses.Height += VERTICAL_OFFSET
        ' The panel ends at the bottom of the where-clause panel, and its parent is kept 10 pixels
        ' taller. Me.Parent must already be set when rows are drawn.
        Me.Height = Me.pnlWhereClauses.Top + Me.pnlWhereClauses.Height

        OnButtonAdded(Nothing)
        Me.Parent.Height = Me.Height + 10
        'Increment the buttonCounter
        _buttonCount = _buttonCount + 1

    End Sub

    ''' <summary>
    ''' Delegates to NamingPolicy, and DecodeTableName reverses the shape of its result.
    ''' </summary>
    Friend Shared Function EncodeTableName(ByVal tableName As String) As String
        Return NamingPolicy.GetTableAccessTypeName(tableName)
    End Function

    ''' <summary>
    ''' Returns the text between the first dot and "Access,". For example, "Ns.OrdersAccess, Asm"
    ''' gives dot 2 and Access 9, so Substring(3, 6) returns "Orders". A name without "Access,"
    ''' yields a negative length and throws.
    ''' </summary>
    Friend Shared Function DecodeTableName(ByVal encodedTableName As String) As String
        Dim dotIndex As Integer = encodedTableName.IndexOf(".")
        Dim accessTypeIndex As Integer = encodedTableName.IndexOf("Access,")
        Return encodedTableName.Substring(dotIndex + 1, accessTypeIndex - dotIndex - 1)
    End Function

#Region " Button Added Event "
    ''' <summary>
    ''' Raised once per add row drawn, always with Nothing as the event arguments.
    ''' </summary>
    Friend Event ButtonAdded(ByVal sender As Object, ByVal e As EventArgs)

    Protected Overridable Sub OnButtonAdded(ByVal e As EventArgs)
        RaiseEvent ButtonAdded(Me, e)
    End Sub

    ''' <summary>
    ''' Raised at the start of each add-row rebuild, before any ButtonAdded events.
    ''' </summary>
    Friend Event ButtonListCleared(ByVal sender As Object, ByVal e As EventArgs)

    Protected Overridable Sub OnButtonListCleared(ByVal e As EventArgs)
        RaiseEvent ButtonListCleared(Me, e)
    End Sub

#End Region

#End Region

End Class
End Namespace
