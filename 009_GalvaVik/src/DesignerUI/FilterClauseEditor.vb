' Runs a Windows Forms dialog that lets the user build or edit one WHERE clause: a left-hand table
' field, a comparison operator, and a right-hand operand that is either another table field or a
' typed formula. On Load the two DatabaseTableFieldGroup controls are filled from the server,
' database and alias lists. In edit mode, the clause numbered ClauseID is then read back from the
' wizard's QueryDefinition into the controls. On OK the selection is validated and turned into a
' Hashtable keyed by TableAlias, Field, Operator, Operand.Type, Operand.Value, CompareDFKA,
' IgnoreBlankString and the connection, which is added to or replaces a clause in the query
' definition. Mode, ClauseID, ShouldAddAlias, AllowableLeftTables, DefaultTablename, DataSource,
' DataSourceFields and CurrentDialogType are read during Load and by the reference builders, so
' callers set them before showing the form.
Imports GalvaVik.Designer
Imports GalvaVik.Designer.CodeGenerator
Imports BaseClasses.Utils
Imports TABLETYPES = GalvaVik.Designer.Definition.TABLETYPES

Namespace DesignerUI
''' <summary>
''' Holds the dialog's state between Load and OK. The two field groups, the operator combo, the
''' operand radios and the query definition are all read and written through the fields below, so
''' every handler after Load assumes Load has already run.
''' </summary>
Friend Class FilterClauseEditor
#Region "Member Variables"
    ''' <summary>
    ''' Holds MODE_ADD or MODE_EDIT. Load tests only for MODE_EDIT and OK tests only for MODE_ADD.
    ''' An unset mode therefore loads like an add but saves as a replacement of clause _clauseID.
    ''' </summary>
    Private _mode As String
    Friend Const MODE_ADD = "Add"
    Friend Const MODE_EDIT = "Edit"

    ''' <summary>
    ''' Message and title that callers can show when the dialog cannot be loaded for want of a
    ''' chosen server and database.
    ''' </summary>
    Friend Const Cannot_Load_FilterClauseEditor As String = "Please select a server and database."
    Friend Const Cannot_Load_FilterClauseEditor_Title As String = "Missing server or database"

    ''' <summary>
    ''' Key passed to GetWhereClause when loading in edit mode and to UpdateWhereClause on OK. It is
    ''' not used when adding, where a new key is computed from the clause count instead.
    ''' </summary>
    Private _clauseID As Integer
    Private _ShouldAddAlias As Boolean = False ' False is the default value because 1. Panel Wizard will never add aliases 2. Query Wizard has already taken care of alias adding before getting into this dialog

    ''' <summary>
    ''' Read by GetFullFieldReferenceNameForPropertiesDialog and
    ''' PopulateNonVirtualTableListPlusThisNQ, which both dereference it directly, so it must be
    ''' assigned before either of them runs.
    ''' </summary>
    Private _currentBindingControl As TagBinderBase
    ''' <summary>
    ''' When this definition is a virtual table, PopulateNonVirtualTableListPlusThisNQ inserts it at
    ''' the top of the table list it builds.
    ''' </summary>
    Private _currentTableDef As SchemaManagement.XmlTableDefinition
    ''' <summary>
    ''' _Server and _Database come from the constructor and seed both field groups on Load.
    ''' _Server.Info is also attached to every right-hand alias item built during Load.
    ''' </summary>
    Private _Server As RichListItem
    Private _Database As RichListItem
    Private _schema As SchemaManagement.XmlTableDefinition
    Private _connectionName As String
    ''' <summary>
    ''' Names the query in the bracketed references built for the query wizard.
    ''' PopulateNonVirtualTableList also skips the alias with this name.
    ''' </summary>
    Private _queryName As String
    Private _tableInfo As SchemaManagement.TableSchemaManager
#End Region

#Region "Properties"
    Friend Property Mode() As String
        Get
            Return _mode
        End Get
        Set(ByVal Value As String)
            _mode = Value
        End Set
    End Property

    Friend Property ClauseID() As Integer
        Get
            Return _clauseID
        End Get
        Set(ByVal Value As Integer)
            _clauseID = Value
        End Set
    End Property

    ''' <summary>
    ''' Read only while loading. When True, Load appends left-hand tables and builds right-hand
    ''' alias items from the wizard's column definitions. When False, AllowableLeftTables stays as
    ''' the caller supplied it and the right-hand alias list passed to the groups is empty.
    ''' </summary>
    Friend Property ShouldAddAlias() As Boolean
        Get
            Return _ShouldAddAlias
        End Get
        Set(ByVal Value As Boolean)
            _ShouldAddAlias = Value
        End Set
    End Property

#Region "Shared dialog constructor"

    ''' <summary>
    ''' Each operator is a web ListItem: cmbOperator displays its Text, and its Value is what gets
    ''' stored under the Operator key. Edit mode maps a stored Value back to the Text, so changing
    ''' either side of an item changes how existing clauses are recognised.
    ''' </summary>
    Private _listItemEquals As System.Web.UI.WebControls.ListItem = New _
        System.Web.UI.WebControls.ListItem("is equal to", "=")
    Private _listItemNotEquals As System.Web.UI.WebControls.ListItem = New _
        System.Web.UI.WebControls.ListItem("is not equal to", "!=")
    Private _listItemLessThan As System.Web.UI.WebControls.ListItem = New _
        System.Web.UI.WebControls.ListItem("is less than", "<")
    Private _listItemGreaterThan As System.Web.UI.WebControls.ListItem = New _
        System.Web.UI.WebControls.ListItem("is greater than", ">")
    Private _listItemLessThanOrEqualTo As System.Web.UI.WebControls.ListItem = New _
        System.Web.UI.WebControls.ListItem("is less than or equal to", "<=")
    Private _listItemGreaterThanOrEqualTo As System.Web.UI.WebControls.ListItem = New _
        System.Web.UI.WebControls.ListItem("is greater than or equal to", ">=")
    ''' <summary>
    ''' The two null tests take no operand. Their Values are compared throughout the dialog to skip
    ''' operand storage, disable the right-hand controls and bypass operand validation.
    ''' </summary>
    Private _listItemIsNull As System.Web.UI.WebControls.ListItem = New _
        System.Web.UI.WebControls.ListItem("is NULL", "IS NULL")
    Private _listItemIsNotNull As System.Web.UI.WebControls.ListItem = New _
        System.Web.UI.WebControls.ListItem("is not NULL", "IS NOT NULL")
    Private _listItemLike As System.Web.UI.WebControls.ListItem = New _
        System.Web.UI.WebControls.ListItem("is like", "LIKE")
    Private _listItemNotLike As System.Web.UI.WebControls.ListItem = New _
        System.Web.UI.WebControls.ListItem("is not like", "NOT LIKE")
    ''' <summary>
    ''' Starts with and ends with are stored as the literal values LIKE START_WITH and LIKE END_WITH
    ''' rather than as a LIKE pattern. Contains and does not contain store their lower-case phrases
    ''' as the value.
    ''' </summary>
    Private _listItemStartsWith As System.Web.UI.WebControls.ListItem = New _
        System.Web.UI.WebControls.ListItem("starts with", "LIKE START_WITH")
    Private _listItemEndsWith As System.Web.UI.WebControls.ListItem = New _
        System.Web.UI.WebControls.ListItem("ends with", "LIKE END_WITH")
    Private _listItemContains As System.Web.UI.WebControls.ListItem = New _
        System.Web.UI.WebControls.ListItem("contains", "contains")
    Private _listItemDoesNotContain As System.Web.UI.WebControls.ListItem = New _
        System.Web.UI.WebControls.ListItem("does not contain", "does not contain")
    Private _listItemLoggedInUserID As System.Web.UI.WebControls.ListItem = New _
        System.Web.UI.WebControls.ListItem("LoggedInUserID", "LoggedInUserID")

    ''' <summary>
    ''' Builds the form, sets the performance tip, locks the server and database choices, and
    ''' attaches the formula context menu. The server and database are only stored here; they reach
    ''' the field groups when the form loads. NeedQuery is handed to both field groups before they
    ''' are populated.
    ''' </summary>
    Friend Sub New(ByVal server As RichListItem, ByVal database As RichListItem, Optional ByVal NeedQuery As Boolean = True)
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' put the image and tip text in the InfoTip control
        InfoTip1.Image = CType( _
            Main.MainForm.LoadImageResource("PerformanceMeter.png"), System.Drawing.Image)

        InfoTip1.InfoText = "Your GalvaVik Designer generated application will be faster if you create indices on the database columns that you use in your WHERE clauses."

        AddQueryInTableList(NeedQuery)

        ' Set the server and the database
        _Server = server
        _Database = database

        ' KeyPreview lets the form's KeyDown handler see F1 before the focused child control does,
        ' which Dialog_KeyPress relies on to open help.
        Me.KeyPreview = True

        CustomizeDBTblFieldGrps()

        ' cbf, pageDef and tableSd stay Nothing unless the current wizard's type is exactly
        ' QueryWizard; because this is a GetType comparison, a derived wizard type does not match.
        ' SetContextMenu receives whatever values are left.
        Dim cbf As Cdf.ComponentAttributeGroup
        Dim pageDef As Cdf.ComponentDefinition
        Dim tableSd As SchemaManagement.XmlTableDefinition
        If PageBuilderWizardDialog.Instance.CurrentWizard.GetType() Is GetType(QueryWizard) Then
            Dim qw As QueryWizard = CType(PageBuilderWizardDialog.Instance.CurrentWizard, QueryWizard)
            pageDef = qw.PageCBF
            cbf = qw.CurrentControlCBF

            ' An empty InsideControl means the control is not nested in a data source compositor,
            ' so no default table context is looked up.
            If cbf.InsideControl <> "" Then
                Dim dataSrcCbf As Cdf.ComponentAttributeGroup = qw.PageCBF.GetCompositor( _
                    cbf.InsideControl, False)
                ' A Table compositor with the control inside its item template passes through the
                ' empty Then branch to the table lookup, and so does a Record compositor. Any
                ' other compositor, including a Table without the item template flag, jumps to
                ' SkipDefaultContext and leaves tableSd Nothing.
                If dataSrcCbf.Type = "Table" AndAlso cbf.InsideItemTemplate Then
                ElseIf dataSrcCbf.Type <> "Record" Then
                    GoTo SkipDefaultContext
                End If
                tableSd = PageBuilderWizardDialog.Instance.SchemaManager.GetCurrentlyLinkedTableDefinition( _
                    dataSrcCbf.TableName)
            End If
        End If
SkipDefaultContext:

        ' The two context menu calls differ only in their fourth and fifth Boolean flags, which
        ' are True only when the page uses a single table.
        If PageBuilderWizardDialog.Instance.MultipleTablesUsed() Then
            FormulaTabInPagesTab.SetContextMenu(Me.txtFormula, tableSd, pageDef, cbf, _
                True, False, False, False, False, False, False)
        Else
            FormulaTabInPagesTab.SetContextMenu(Me.txtFormula, tableSd, pageDef, cbf, _
                True, False, False, True, True, False, False)
        End If

    End Sub

    ''' <summary>
    ''' Gives both field groups the same NeedToAddQuery setting. It is called from the constructor,
    ''' ahead of the StartPopulatingDBTblFldGrp calls made on Load.
    ''' </summary>
    Private Sub AddQueryInTableList(ByVal needQuery As Boolean)
        dbTblFieldGrpLHS.NeedToAddQuery = needQuery
        dbTblFieldGrpRHS.NeedToAddQuery = needQuery
    End Sub

    ''' <summary>
    ''' Selects the same server and database in both groups. Each group's database is chosen only if
    ''' SelectServer returned a positive count for that group, so a server missing on one side
    ''' leaves that side's database untouched.
    ''' </summary>
    Private Sub PreSelectServerDatabase(ByVal serverDisplayName As String, ByVal databaseName As String)
        ' Preselect the server and database for both the LHS and RHS.
        If dbTblFieldGrpLHS.tblDBGroup.SelectServer(serverDisplayName, True) > 0 Then
            dbTblFieldGrpLHS.tblDBGroup.SelectDatabase(databaseName, True)
        End If
        If dbTblFieldGrpRHS.tblDBGroup.SelectServer(serverDisplayName, True) > 0 Then
            dbTblFieldGrpRHS.tblDBGroup.SelectDatabase(databaseName, True)
        End If
    End Sub

    ''' <summary>
    ''' Hides labels in both groups (the left passes True as its first flag, the right False) and
    ''' disables all four server and database combos, so the user can pick only tables and fields.
    ''' SelectTableAndField keeps this locked state intact.
    ''' </summary>
    Private Sub CustomizeDBTblFieldGrps()
        ' Hide or show some labels in the LHS and RHS 
        dbTblFieldGrpLHS.HideLabelsInDBTblFieldGrp(dbTblFieldGrpLHS, True, True, True)
        dbTblFieldGrpRHS.HideLabelsInDBTblFieldGrp(dbTblFieldGrpRHS, False, True, True)

        ' Disable the combo boxes for the server and database.
        dbTblFieldGrpLHS.tblDBGroup.cmbServers.Enabled = False
        dbTblFieldGrpLHS.tblDBGroup.cmbDatabase.Enabled = False
        dbTblFieldGrpRHS.tblDBGroup.cmbServers.Enabled = False
        dbTblFieldGrpRHS.tblDBGroup.cmbDatabase.Enabled = False
    End Sub

#End Region
#End Region

#Region "Methods"

    ''' <summary>
    ''' Points a field group at a table and field. The server and database come from the table
    ''' definition's connection, and each selection step runs only if the previous one returned a
    ''' positive count. The field is selected only after a table matched.
    ''' </summary>
    Private Sub SelectTableAndField( _
        ByVal dbTblFieldGrp As DatabaseTableFieldGroup, _
        ByVal tableName As String, _
        ByVal fieldName As String, _
        ByVal tableAliasName As String)

        ' First of all, determine if the table exists in the list.
        Dim sd As SchemaManagement.XmlTableDefinition = dbTblFieldGrp.tblDBGroup.GetDefForTableInDropDown( _
            tableName)

        ' When the drop-down holds no definition for tableName, the field is still looked up in
        ' whichever table the group currently shows.
        If Not IsNothing(sd) Then ' the table is found
            Dim dbConn As BaseClasses.Configuration.DatabaseConnection
            ' The combos' Enabled flags are captured before the selection calls and written back
            ' afterwards. Whatever those calls do to Enabled, the locked state set in
            ' CustomizeDBTblFieldGrps is therefore kept.
            Dim csrChanged, databaseChanged As Boolean
            csrChanged = dbTblFieldGrp.tblDBGroup.cmbServers.Enabled
            databaseChanged = dbTblFieldGrp.tblDBGroup.cmbDatabase.Enabled

            dbConn = sd.Connection

            ' Select the server.  If this succeed, select the database.  If that succeed, select the table.
            If dbTblFieldGrp.tblDBGroup.SelectServer(dbConn.DatabaseServerDisplayName, True) > 0 Then
                If dbTblFieldGrp.tblDBGroup.SelectDatabase(dbConn.DatabaseName, True) > 0 Then
                    ' The alias is tried first, and OrElse means the real table name is tried only
                    ' when the alias gives no match. Example: for alias Mgr over table Employees,
                    ' Mgr is selected if listed, otherwise Employees.
                    If (dbTblFieldGrp.tblDBGroup.SelectTable(tableAliasName, True) > 0) OrElse _
                       (dbTblFieldGrp.tblDBGroup.SelectTable(tableName, True) > 0) Then
                        ' Fill up the field list.  
                        dbTblFieldGrp.SelectField(fieldName)
                    End If
                End If
            End If

            dbTblFieldGrp.tblDBGroup.cmbServers.Enabled = csrChanged
            dbTblFieldGrp.tblDBGroup.cmbDatabase.Enabled = databaseChanged
        Else ' the table is not found
            dbTblFieldGrp.SelectField(fieldName)
        End If
    End Sub

    ''' <summary>
    ''' All load-time work happens in On_Panel_Wizard_Editor_Load, so every dialog property it reads
    ''' must be set before the form is shown.
    ''' </summary>
    Private Sub FilterClauseEditor_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        On_Panel_Wizard_Editor_Load()
    End Sub

    ''' <summary>
    ''' Strips the connection object that the panel-wizard and properties-dialog save paths store
    ''' under connectionKey, for callers that need the clause without it.
    ''' </summary>
    Friend Shared Function RemoveConnectionObjFromCurrentWhereClause(ByVal currentWhereClause As IDictionary) As Boolean
        currentWhereClause.Remove(connectionKey)
    End Function

    ''' <summary>
    ''' Reads back the connection stored under connectionKey. For the Hashtable clauses built here,
    ''' a missing key reads as Nothing, so the result is then Nothing.
    ''' </summary>
    Friend Shared Function GetConnectionObjFromCurrentWhereClause(ByVal currentWhereClause As IDictionary) As BaseClasses.Configuration.DatabaseConnection
        Return CType(currentWhereClause.Item(connectionKey), BaseClasses.Configuration.DatabaseConnection)
    End Function

    ''' <summary>
    ''' Key under which the save paths store the left-hand DatabaseConnection object in each clause
    ''' dictionary.
    ''' </summary>
    Friend Const connectionKey As String = "DatabaseConnection"

    ''' <summary>
    ''' Returns the tables a stored clause touches. The first entry is the table behind the Field's
    ''' alias. A second is added when Operand.Type is FieldReference (compared case-insensitively)
    ''' and Operand.Value is not empty: the table behind that operand's alias. Example: a Field on
    ''' alias O with a FieldReference to alias C gives the tables mapped from O and C. Any exception
    ''' clears the list, so callers get an empty list rather than a partial one.
    ''' </summary>
    Friend Shared Function GetTableNamesFromCurrentWhereClauseForPropertiesDialog( _
                                                                ByVal currentWhereClause As IDictionary, _
                                                                ByVal qDef As Cdf.ComponentDefinitionTypes.QueryDefinition) As System.Collections.ArrayList
        GetTableNamesFromCurrentWhereClauseForPropertiesDialog = New _
               System.Collections.ArrayList
        Dim singleTableName As String = ""
        Dim relatedTableName As String = ""

        Try
            Dim operType As String = CType(currentWhereClause("Operand.Type"), String)
            Dim fieldName As String = CType(currentWhereClause("Field"), String)
            singleTableName = FilterClauseEditor.GetTableNameForReferenceName(fieldName, qDef)
            GetTableNamesFromCurrentWhereClauseForPropertiesDialog.Add(singleTableName)

            If StringUtils.InvariantUCase(operType).Equals(StringUtils.InvariantUCase("FieldReference")) Then
                Dim fieldOperandValue = CType(currentWhereClause("Operand.Value"), String)
                If fieldOperandValue <> "" Then
                    relatedTableName = FilterClauseEditor.GetTableNameForReferenceName(fieldOperandValue, qDef)
                    GetTableNamesFromCurrentWhereClauseForPropertiesDialog.Add(relatedTableName)
                End If
            End If
        Catch ex As Exception
            GetTableNamesFromCurrentWhereClauseForPropertiesDialog.Clear()
        End Try


    End Function

    ''' <summary>
    ''' Same result as the properties-dialog variant, reusing fieldName for the operand value. Any
    ''' exception likewise clears the list, so callers never see only the left table from a clause
    ''' that failed halfway.
    ''' </summary>
    Friend Shared Function GetTableNamesFromCurrentWhereClauseForPanelWizard( _
                                                                ByVal currentWhereClause As IDictionary, _
                                                                ByVal queryDef As Cdf.ComponentDefinitionTypes.QueryDefinition) As _
                                                                System.Collections.ArrayList

        GetTableNamesFromCurrentWhereClauseForPanelWizard = New _
               System.Collections.ArrayList

        Dim singleTableName As String = ""
        Dim relatedTableName As String = ""

        Try
            Dim operType As String = CType(currentWhereClause("Operand.Type"), String)
            Dim fieldName As String = CType(currentWhereClause("Field"), String)
            singleTableName = FilterClauseEditor.GetTableNameForReferenceName(fieldName, queryDef)
            GetTableNamesFromCurrentWhereClauseForPanelWizard.Add(singleTableName)

            If StringUtils.InvariantUCase(operType).Equals(StringUtils.InvariantUCase("FieldReference")) Then
                fieldName = CType(currentWhereClause("Operand.Value"), String)
                If fieldName <> "" Then
                    relatedTableName = FilterClauseEditor.GetTableNameForReferenceName(fieldName, queryDef)
                    GetTableNamesFromCurrentWhereClauseForPanelWizard.Add(relatedTableName)
                End If
            End If
        Catch ex As Exception
            GetTableNamesFromCurrentWhereClauseForPanelWizard.Clear()
        End Try
    End Function

    ''' <summary>
    ''' Looks the alias up among the wizard's loaded tables by exact, case-sensitive key comparison
    ''' and returns that DatabaseTable's TableName. An unknown alias gives an empty string, not
    ''' Nothing.
    ''' </summary>
    Friend Shared Function FindActualTableName(ByVal aliasName As String) As String
        ' Loop thru all the loaded tables and try to find the match
        Dim dte As DictionaryEntry
        For Each dte In PageBuilderWizardDialog.Instance.DBTables
            If CType(dte.Key, String) = aliasName Then
                ' If found, return the actual table name
                Return (CType(dte.Value, GalvaVik.Designer.DatabaseTable)).TableName
            End If
        Next

        Return ""
    End Function

    ''' <summary>
    ''' Maps a name through qdef.tableAliases: keys are compared case-insensitively with aliasName,
    ''' and the matching entry's value is returned. With no query definition or no matching key, the
    ''' input comes back unchanged. Example: with the entry orders -&gt; Orders_T, input ORDERS
    ''' returns Orders_T and input Items returns Items.
    ''' </summary>
    Friend Shared Function GetTableNameFromAlias(ByVal qdef As Cdf.ComponentDefinitionTypes.QueryDefinition, _
                                                 ByVal aliasName As String) As String
        Dim actualTable As String

        If qdef Is Nothing Then
            Return aliasName
        End If

        For Each actualTable In qdef.tableAliases.Keys
            If (StringUtils.InvariantLCase(actualTable) = StringUtils.InvariantLCase(aliasName)) Then
                Dim thisAlias As String = CType(qdef.tableAliases( _
                    CType(actualTable, Object)), String)
                Return thisAlias
            End If
        Next

        Return aliasName
    End Function

    ''' <summary>
    ''' Loads the dialog. It decides where focus will go, takes the wizard's current query
    ''' definition and optionally builds alias lists from the wizard's column definitions. It then
    ''' populates both field groups and, in edit mode, restores the left field, operator, operand
    ''' and checkboxes from the stored clause. The groups must be populated before
    ''' SelectTableAndField runs, and PopulateOperatorList must run before an operator can be found
    ''' by its text.
    ''' </summary>
    Private Sub On_Panel_Wizard_Editor_Load()
        Dim currentWhereClause As IDictionary
        Dim trueWEnabled As Integer
        ' Focus goes to the left field combo only when adding with a default table name. The
        ' Integer 1 converts to True and 0 to False in the Boolean below.
        If Mode = MODE_EDIT OrElse IsNothing(_defaultTablename) Then
            trueWEnabled = 0
        Else
            trueWEnabled = 1
        End If
        Dim lhsTableNameEnabled As Boolean = trueWEnabled
        ' May be Nothing here. The add path on OK treats that as no query yet and creates a new
        ' definition.
        _currentQueryDef = PageBuilderWizardDialog.Instance.QueryDef
        Dim rhsList As System.Collections.ArrayList
        Dim vCol As AliasColumnDefinition


        rhsList = New System.Collections.ArrayList()
        ' AllowableLeftTables must already hold a list when this runs, because entries are
        ' appended to it in place. Each table name and alias is added at most once, and virtual
        ' tables are not added by table name.
        If ShouldAddAlias Then
            For Each vCol In PageBuilderWizardDialog.Instance.ColumnDefs
                If vCol.TableDef.TableName <> "" Then
                    If AllowableLeftTables.IndexOf(vCol.TableDef.TableName) < 0 AndAlso _
                       vCol.TableDef.Type <> TABLETYPES.VIRTUAL Then
                        AllowableLeftTables.Add(vCol.TableDef.TableName)
                    End If
                End If
                ' An alias equal to the table class name only becomes a left-hand choice. Any
                ' other alias also becomes a right-hand item whose text is the alias and whose
                ' value is the class name, else the table name, else the alias itself. Example:
                ' alias Mgr over class Employees gives the item (Mgr, Employees).
                If vCol.TableAliasName <> "" AndAlso vCol.TableAliasName = vCol.TableClassName Then
                    If vCol.TableAliasName <> "" AndAlso AllowableLeftTables.IndexOf(vCol.TableAliasName) < 0 Then
                        AllowableLeftTables.Add(vCol.TableAliasName)
                    End If
                Else
                    If vCol.TableAliasName <> "" AndAlso AllowableLeftTables.IndexOf(vCol.TableAliasName) < 0 Then
                        AllowableLeftTables.Add(vCol.TableAliasName)
                    End If
                    If rhsList.IndexOf(vCol.TableAliasName) < 0 AndAlso vCol.TableAliasName <> "" Then
                        Dim item As RichListItem = Nothing
                        If vCol.TableClassName = "" Then
                            If IsNothing(vCol.TableDef) Then
                                item = New RichListItem(vCol.TableAliasName, vCol.TableAliasName, _Server.Info)
                            Else
                                item = New RichListItem(vCol.TableAliasName, vCol.TableDef.TableName, _Server.Info)
                            End If
                        Else
                            item = New RichListItem(vCol.TableAliasName, vCol.TableClassName, _Server.Info)
                        End If
                        rhsList.Add(item)
                    End If
                End If
            Next
        End If

        ' Both groups receive identical inputs. Which of them acts as the operand is decided later
        ' by the radio handlers enabling or disabling the right-hand group.
        dbTblFieldGrpLHS.StartPopulatingDBTblFldGrp(_Server, _Database, rhsList, _
                                                    DefaultTablename, _
                                                        AllowableLeftTables, DataSource, DataSourceFields)
        dbTblFieldGrpRHS.StartPopulatingDBTblFldGrp(_Server, _Database, rhsList, _
                                             DefaultTablename, _
                                                AllowableLeftTables, DataSource, DataSourceFields)

        Dim ppwd As PageBuilderWizardDialog
        ppwd = PageBuilderWizardDialog.Instance

        Dim fldName As String
        Dim tblAliasName As String
        Dim tableName As String
        If Mode = MODE_EDIT Then
            Me.Text = "Edit WHERE Clause"
            ' The stored Field reference is split into alias and field, and the alias is mapped to
            ' a table name through the query's aliases before both are selected in the left group.
            currentWhereClause = _currentQueryDef.GetWhereClause(ClauseID)
            Dim s As String = CStr(currentWhereClause("Field"))
            fldName = ImlTableComponent.ExtractFieldValueFromOperandValue(s)
            tblAliasName = ImlTableComponent.ExtractFieldTableAliasFromOperandValue(s)
            tableName = GetTableNameFromAlias(_currentQueryDef, tblAliasName)
            If rhsList.Count > 0 Then
                SelectTableAndField(dbTblFieldGrpLHS, tableName, fldName, tblAliasName)
            Else
                SelectTableAndField(dbTblFieldGrpLHS, tableName, fldName, tblAliasName)
            End If
        Else
            Me.Text = "Add WHERE Clause"
        End If
        ' Adds the operator items. Setting SelectedIndex below raises
        ' cmbOperator_SelectedValueChanged, which enables or disables the right-hand side for the
        ' chosen operator.
        PopulateOperatorList()

        If Mode = MODE_EDIT Then
            Dim s As String = currentWhereClause.Item("Operator").ToString()

            ' Maps the stored operator Value to its display Text and selects that entry. A value
            ' matching none of the items leaves the combo without a selection from this step.
            Select Case s
                Case _listItemEquals.Value
                    Me.cmbOperator.SelectedIndex = Me.cmbOperator.FindStringExact(_listItemEquals.Text)

                Case _listItemNotEquals.Value
                    Me.cmbOperator.SelectedIndex = Me.cmbOperator.FindStringExact(_listItemNotEquals.Text)

                Case _listItemLessThan.Value
                    Me.cmbOperator.SelectedIndex = Me.cmbOperator.FindStringExact(_listItemLessThan.Text)

                Case _listItemGreaterThan.Value
                    Me.cmbOperator.SelectedIndex = Me.cmbOperator.FindStringExact(_listItemGreaterThan.Text)

                Case _listItemLessThanOrEqualTo.Value
                    Me.cmbOperator.SelectedIndex = Me.cmbOperator.FindStringExact(_listItemLessThanOrEqualTo.Text)

                Case _listItemGreaterThanOrEqualTo.Value
                    Me.cmbOperator.SelectedIndex = Me.cmbOperator.FindStringExact(_listItemGreaterThanOrEqualTo.Text)

                Case _listItemIsNull.Value
                    Me.cmbOperator.SelectedIndex = Me.cmbOperator.FindStringExact(_listItemIsNull.Text)

                Case _listItemIsNotNull.Value
                    Me.cmbOperator.SelectedIndex = Me.cmbOperator.FindStringExact(_listItemIsNotNull.Text)

                Case _listItemLike.Value
                    Me.cmbOperator.SelectedIndex = Me.cmbOperator.FindStringExact(_listItemLike.Text)

                Case _listItemNotLike.Value
                    Me.cmbOperator.SelectedIndex = Me.cmbOperator.FindStringExact(_listItemNotLike.Text)

                Case _listItemStartsWith.Value
                    Me.cmbOperator.SelectedIndex = Me.cmbOperator.FindStringExact(_listItemStartsWith.Text)

                Case _listItemEndsWith.Value
                    Me.cmbOperator.SelectedIndex = Me.cmbOperator.FindStringExact(_listItemEndsWith.Text)

                Case _listItemContains.Value
                    Me.cmbOperator.SelectedIndex = Me.cmbOperator.FindStringExact(_listItemContains.Text)

                Case _listItemDoesNotContain.Value
                    Me.cmbOperator.SelectedIndex = Me.cmbOperator.FindStringExact(_listItemDoesNotContain.Text)

                Case Else
            End Select
        Else
            ' New clauses start at the first item, is equal to.
            Me.cmbOperator.SelectedIndex = 0
        End If

        ' operandType stays Nothing in add mode and when the clause has no Operand.Type, as with
        ' null-test clauses saved by the panel-wizard create path.
        Dim operandType As String
        If Mode = MODE_EDIT Then
            If Not (currentWhereClause.Item("Operand.Type") Is Nothing) Then
                operandType = currentWhereClause.Item("Operand.Type").ToString()
            End If
        End If

        ' Load the UI from the data model
        If Mode = MODE_EDIT Then
            Dim operatorType As String = currentWhereClause.Item("Operator").ToString()

            If Not (operandType Is Nothing) Then
                ' A right-hand field is restored only for a FieldReference operand under an
                ' operator other than IS NULL and IS NOT NULL. The operator comparison is
                ' case-insensitive.
                If Not StringUtils.InvariantUCase(operatorType).Equals(StringUtils.InvariantUCase(_listItemIsNotNull.Value)) AndAlso _
                   Not StringUtils.InvariantUCase(operatorType).Equals(StringUtils.InvariantUCase(_listItemIsNull.Value)) AndAlso _
                   operandType = "FieldReference" Then
                    fldName = CStr(currentWhereClause.Item("Operand.Value"))
                    If fldName <> "" Then
                        Dim rhsFldName As String
                        Dim rhsTblAliasName As String
                        Dim rhsTableName As String

                        rhsFldName = ImlTableComponent.ExtractFieldValueFromOperandValue(fldName)
                        rhsTblAliasName = ImlTableComponent.ExtractFieldTableAliasFromOperandValue(fldName)
                        rhsTableName = GetTableNameFromAlias(_currentQueryDef, rhsTblAliasName)
                        If rhsList.Count > 0 Then
                            SelectTableAndField(dbTblFieldGrpRHS, rhsTableName, rhsFldName, rhsTblAliasName)
                        Else
                            SelectTableAndField(dbTblFieldGrpRHS, rhsTableName, rhsFldName, rhsTblAliasName)
                        End If
                    End If

                    ' This will also set the state of other radio buttons to false
                    rbtnTableField.Checked = True
                    Me.rbtnTableField_click(Me, Nothing)
                End If
            End If

            ' Each checkbox is set only for the stored text Yes. No, Default or a missing entry
            ' leave it in its initial state.
            Dim s As String = CStr(currentWhereClause.Item("CompareDFKA"))
            If (s = "Yes") Then
                cbCmpDFKA.Checked = True
            End If
            s = CStr(currentWhereClause.Item("IgnoreBlankString"))
            If (s = "Yes") Then
                cbIgnoreBlankStr.Checked = True
            End If
        Else
            ' New clauses default to a table-field operand with Ignore Blank String checked.
            ' rbtnTableField_click then enables the right-hand group and refreshes both
            ' checkboxes.
            rbtnTableField.Checked = True
            cbIgnoreBlankStr.Checked = True
            Me.rbtnTableField_click(Me, Nothing)
        End If

        ' Operand kinds without their own control are shown as formula text. A Constant is wrapped
        ' in double quotes (5 appears as "5"), a QueryString becomes URL("value"), and the
        ' LoggedInUserID built-in becomes UserId(). GetOperandTypeFromUI reports only
        ' FieldReference or Formula, so saving such a clause stores it as a Formula. Any exception
        ' while restoring is caught and the dialog still opens.
        If Mode = MODE_EDIT Then
            Try
                Select Case operandType
                    Case "FieldReference"

                    Case "Constant"
                        rbtnFormula.Checked = True
                        cbIgnoreBlankStr.Checked = False
                        rbtnFormula_Click(Me, Nothing)
                        txtFormula.Text = Chr(34) & currentWhereClause.Item("Operand.Value").ToString() & Chr(34)
                    Case "QueryString"
                        rbtnFormula.Checked = True
                        cbIgnoreBlankStr.Checked = True
                        rbtnFormula_Click(Me, Nothing)
                        txtFormula.Text = "URL(""" & currentWhereClause.Item("Operand.Value").ToString() & """)"
                    Case "BuiltInFunction"
                        Dim builtInFuncVal As String = currentWhereClause.Item("Operand.Value").ToString()
                        If builtInFuncVal = "LoggedInUserID" Then
                            rbtnFormula.Checked = True
                            rbtnFormula_Click(Me, Nothing)
                            txtFormula.Text = "UserId()"
                        Else
                            rbtnTableField.Checked = True
                            rbtnTableField_click(Me, Nothing)
                            cmbOperator_SelectedValueChanged(Nothing, Nothing)
                        End If
                        cbIgnoreBlankStr.Checked = False
                    Case "Formula"
                        rbtnFormula.Checked = True
                        rbtnFormula_Click(Me, Nothing)
                        txtFormula.Text = currentWhereClause.Item("Operand.Value").ToString()
                    Case Else
                        rbtnTableField.Checked = True
                        rbtnTableField_click(Me, Nothing)
                        cmbOperator_SelectedValueChanged(Nothing, Nothing)
                End Select
            Catch
            End Try
        End If

        ' Without the default-table case, focus moves to the left table list only when it offers
        ' more than one entry.
        If lhsTableNameEnabled Then
            dbTblFieldGrpLHS.cmbField.Focus()
        Else
            If Me.dbTblFieldGrpLHS.tblDBGroup.cmbTable.Items.Count > 1 Then
                Me.dbTblFieldGrpLHS.tblDBGroup.cmbTable.Focus()
            End If
        End If
    End Sub

    ''' <summary>
    ''' The query definition the dialog edits. It is taken from the wizard on Load and handed back
    ''' to the wizard by the panel-wizard save paths.
    ''' </summary>
    Dim _currentQueryDef As Cdf.ComponentDefinitionTypes.QueryDefinition

    ''' <summary>
    ''' The default table name to be selected when this dialog is loaded
    ''' </summary>
    Friend Property DefaultTablename() As String
        Get
            Return _defaultTablename
        End Get
        Set(ByVal Value As String)
            _defaultTablename = Value
        End Set
    End Property

    ''' <summary>
    ''' This is to keep track of which tables will be in the LHS' table drop-down list
    ''' </summary>
    Friend Property AllowableLeftTables() As System.Collections.ArrayList
        Get
            Return _allowableLeftTables
        End Get
        Set(ByVal Value As System.Collections.ArrayList)
            _allowableLeftTables = Value
        End Set
    End Property

#Region "Data Panel Wizard related"
    'This is only for Data Panel Wizard and Data Panel Component Builder where there is only
    'ONE or NO nested table at most.  So, in this case, we set the RHS table drop-down list
    'to the original selected table in the Data Grid. 
    Private _defaultTablename As String

    ''' <summary>
    ''' Names a table that validation accepts even when IsTableValid rejects it. The left reference
    ''' for this table is built as [table text].[field value]. ValidateSelection and
    ''' OperandSelectionIsValid compare the selection with its upper-cased form.
    ''' </summary>
    Friend Property DataSource() As String
        Get
            Return _dataSource
        End Get
        Set(ByVal Value As String)
            _dataSource = Value
        End Set
    End Property

    Dim _allowableLeftTables As System.Collections.ArrayList
    Dim _dataSource As String
#End Region

    ''' <summary>
    ''' Passed unchanged to both field groups on Load.
    ''' </summary>
    Friend Property DataSourceFields() As System.Collections.ArrayList
        Get
            Return _dataSourceFields
        End Get
        Set(ByVal Value As System.Collections.ArrayList)
            _dataSourceFields = Value
        End Set
    End Property

    Private _dataSourceFields As System.Collections.ArrayList

    ''' <summary>
    ''' Fills a combo from every alias in the current query except the one named _queryName, using
    ''' the alias as text and the mapped table as value. The item whose alias equals
    ''' initialTableValue is selected. Existing items are kept, layout is suspended only while items
    ''' are added, and _currentQueryDef must be set before calling.
    ''' </summary>
    Friend Sub PopulateNonVirtualTableList(ByVal initialTableValue As String, ByRef tableDropDownList As System.Windows.Forms.ComboBox)
        Dim aliasCollection As IDictionary
        aliasCollection = Me._currentQueryDef.GetAllTableAliases
        Dim tableAlias As DictionaryEntry

        If (tableDropDownList Is Nothing) Then
            Throw New ArgumentNullException("tableDropDownList")
        End If

        ' Add the database table
        tableDropDownList.SuspendLayout()
        Dim item As System.Web.UI.WebControls.ListItem
        For Each tableAlias In aliasCollection
            If CType(tableAlias.Key, String) <> _queryName Then
                item = New System.Web.UI.WebControls.ListItem( _
                        CType(tableAlias.Key, String), _
                        CType(tableAlias.Value, String))
                tableDropDownList.Items.Add(item)
                If (CType(tableAlias.Key, String) = initialTableValue) Then
                    tableDropDownList.SelectedItem = item
                End If
            End If
        Next
        tableDropDownList.ResumeLayout(False)
    End Sub

#Region "Dialog Mode"
    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
    Friend Enum DialogType
        PanelWizard = 0
        QueryWizard
        PropertiesDialog
    End Enum

    Friend Property CurrentDialogType() As DialogType
        Get
            Return _dialogType
        End Get
        Set(ByVal Value As DialogType)
            _dialogType = Value
        End Set
    End Property
    Dim _dialogType As DialogType
#End Region

    ''' <summary>
    ''' The order here is the display order. New clauses select index 0, which keeps equals as the
    ''' default.
    ''' </summary>
    Private Sub PopulateOperatorList()
        cmbOperator.Items.Add(_listItemEquals)
        cmbOperator.Items.Add(_listItemNotEquals)
        cmbOperator.Items.Add(_listItemLessThan)
        cmbOperator.Items.Add(_listItemGreaterThan)
        cmbOperator.Items.Add(_listItemLessThanOrEqualTo)
        cmbOperator.Items.Add(_listItemGreaterThanOrEqualTo)
        cmbOperator.Items.Add(_listItemIsNull)
        cmbOperator.Items.Add(_listItemIsNotNull)
        cmbOperator.Items.Add(_listItemLike)
        cmbOperator.Items.Add(_listItemNotLike)
        cmbOperator.Items.Add(_listItemStartsWith)
        cmbOperator.Items.Add(_listItemEndsWith)
        cmbOperator.Items.Add(_listItemContains)
        cmbOperator.Items.Add(_listItemDoesNotContain)
    End Sub

    ''' <summary>
    ''' Unlike the Click handler, this overload also checks the radio, but it does not refresh the
    ''' two checkboxes.
    ''' </summary>
    Private Sub rbtnTableField_click()
        DisableAllOptions()
        rbtnTableField.Checked = True
        rbtnTableField.Enabled = True
        dbTblFieldGrpRHS.Enabled = True
        dbTblFieldGrpRHS.tblDBGroup.cmbTable.Focus()
    End Sub

    ''' <summary>
    ''' Makes the right-hand field group the operand and refreshes both checkboxes, which depend on
    ''' which radio is checked. It is also called directly with Me and Nothing as arguments from
    ''' Load and the operator handlers.
    ''' </summary>
    Private Sub rbtnTableField_click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtnTableField.Click
        DisableAllOptions()
        rbtnTableField.Enabled = True
        dbTblFieldGrpRHS.Enabled = True
        dbTblFieldGrpRHS.tblDBGroup.cmbTable.Focus()
        UpdateCMPDFKAEnabled()
        UpdateIgnoreBlankStringEnabled()
    End Sub

    ''' <summary>
    ''' Makes the formula box the operand. Because both checkboxes are enabled only for a checked,
    ''' enabled formula radio, refreshing them here can turn them on.
    ''' </summary>
    Private Sub rbtnFormula_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbtnFormula.Click
        DisableAllOptions()
        txtFormula.Enabled = True
        UpdateCMPDFKAEnabled()
        UpdateIgnoreBlankStringEnabled()
        txtFormula.Focus()
    End Sub

    ''' <summary>
    ''' Disables both operand inputs. Each radio handler then re-enables only its own input.
    ''' </summary>
    Private Sub DisableAllOptions()
        dbTblFieldGrpRHS.Enabled = False
        txtFormula.Enabled = False
    End Sub

    ''' <summary>
    ''' Routes OK by mode. Adding with no query definition creates a new one holding this clause as
    ''' clause 1, and adding to an existing one appends. Any other mode replaces clause _clauseID.
    ''' </summary>
    Private Sub OK_Click_For_Panel_Wizard()
        If Mode = MODE_ADD Then
            If IsNothing(_currentQueryDef) Then
                Me.CreateNewQueryDefForPanelWizard()
            Else
                Me.AddClauseToQueryDefForPanelWizard()
            End If
        Else
            Me.ReplaceWhereClauseForPanelWizard(Me._clauseID)
        End If
    End Sub

    ''' <summary>
    ''' A validation failure sets DialogResult to None, which keeps the modal dialog open for
    ''' correction. OK closes it only after the clause has been written.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Dim validationStatus As Boolean = Me.ValidateSelection()
        If validationStatus = True Then
            OK_Click_For_Panel_Wizard()
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Else
            Me.DialogResult = System.Windows.Forms.DialogResult.None
        End If
    End Sub

    ''' <summary>
    ''' Checks the left-hand database, then the table and field, then table validity, operator
    ''' compatibility and the operand. Last, it checks that a table-field operand is not the very
    ''' same field as the left side. Each failing check shows its own message box and skips the
    ''' checks after it.
    ''' </summary>
    Private Function ValidateSelection() As Boolean
        ' Return value
        Dim result As Boolean = True
        Dim dbConn As BaseClasses.Configuration.DatabaseConnection
        Dim errorMessage As String

        ' LHS database 
        Dim dbName As String = BinderUtils.GetSelectedItemValue( _
            Me.dbTblFieldGrpLHS.tblDBGroup.cmbDatabase)
        ' The placeholder text is compared case-insensitively, and an empty value counts the same.
        If StringUtils.InvariantUCase(dbName).Equals(StringUtils.InvariantUCase( _
            "<Please select a database>")) OrElse _
           dbName = "" Then
            MessageBox.Show( _
                "The left-hand side of the WHERE clause is not fully specified.  Please select a database, table and field.", _
                "Missing or Incorrect Information", _
                System.Windows.Forms.MessageBoxButtons.OK)
            Return False
        End If

        ' LHS table
        Dim lhsTable As String = BinderUtils.GetSelectedItemValue( _
            Me.dbTblFieldGrpLHS.tblDBGroup.cmbTable)
        ' LHS field
        Dim lhsField As String = BinderUtils.GetSelectedItemValue( _
            Me.dbTblFieldGrpLHS.cmbField)
        ' The connection stored in the selected left table item's Info.
        dbConn = CType(CType(Me.dbTblFieldGrpLHS.tblDBGroup.cmbTable.SelectedItem, _
            RichListItem).Info, BaseClasses.Configuration.DatabaseConnection)

        ' A table passes if a connection exists and either IsTableValid accepts it or it equals
        ' the upper-cased DataSource. Example: DataSource Orders matches a selected value ORDERS
        ' but not Orders. IsTableValid fills errorMessage, which is shown if this fails.
        Dim tableValid As Boolean = _
            Not IsNothing(dbConn) AndAlso _
                (Designer.ApplicationFunctions.IsTableValid(lhsTable, dbConn, errorMessage) OrElse _
                (Not IsNothing(_dataSource) AndAlso lhsTable = _dataSource.ToUpper()))


        ' Check the form validity
        If Not StringUtils.InvariantUCase(lhsTable).Equals(StringUtils.InvariantUCase( _
            "<Please select a table>")) AndAlso _
            Not (lhsTable = "") AndAlso Not (lhsField = "") AndAlso _
            Not StringUtils.InvariantUCase(lhsField).Equals(StringUtils.InvariantUCase( _
            "<Please select a field>")) Then

            ' The table check only runs once table and field are both chosen, so an invalid table
            ' is reported ahead of operator and operand problems.
            If Not tableValid Then
                result = False
                MessageBox.Show(errorMessage, _
                "Missing or incorrect information", _
                 MessageBoxButtons.OK)
            Else

                ' Make sure that the operator they have selected is compatible with
                ' the type of column selected on the left-hand side.
                If Not OperatorSelectionIsValid(errorMessage) Then
                    result = False
                    MessageBox.Show(errorMessage, _
                    "Invalid Comparison Operator", _
                     MessageBoxButtons.OK)
                Else
                    ' make sure the operand is OK
                    If Not OperandSelectionIsValid(errorMessage) Then
                        result = False
                        MessageBox.Show(errorMessage, _
                        "Missing or Incorrect Information", _
                         MessageBoxButtons.OK)
                    Else

                        ' we will allow an IS NULL comparison to be on the same field
                        ' but don't allow "foo = foo"
                        If rbtnTableField.Checked AndAlso _
                            cmbOperator.Text <> Me._listItemIsNull.Text AndAlso _
                            cmbOperator.Text <> Me._listItemIsNotNull.Text AndAlso _
                        Me.dbTblFieldGrpLHS.cmbField.Text = Me.dbTblFieldGrpRHS.cmbField.Text AndAlso _
                        Me.dbTblFieldGrpLHS.tblDBGroup.cmbTable.Text _
                            = Me.dbTblFieldGrpRHS.tblDBGroup.cmbTable.Text AndAlso _
                        Me.dbTblFieldGrpLHS.tblDBGroup.cmbDatabase.Text _
                            = Me.dbTblFieldGrpRHS.tblDBGroup.cmbDatabase.Text AndAlso _
                        Me.dbTblFieldGrpLHS.tblDBGroup.cmbServers.Text _
                            = Me.dbTblFieldGrpRHS.tblDBGroup.cmbServers.Text Then

                            ' The sameness test compares displayed text of field, table, database
                            ' and server, so two entries showing the same text count as the same
                            ' field.
                            result = False
                            MessageBox.Show("The fields selected on the left-hand side and right-hand side cannot be the same. Please select a different field.", _
                        "Invalid Comparison", _
                         MessageBoxButtons.OK)

                        End If
                    End If
                End If
            End If
        Else
            result = False
            MessageBox.Show( _
                "The left-hand side of the WHERE clause is not fully specified.  Please select a table and field.", _
                "Missing or Incorrect Information", _
                System.Windows.Forms.MessageBoxButtons.OK)
        End If

        Return result
    End Function

#Region "Validate the selection of the dialog"
    ''' <summary>
    ''' Check that the operator is compatible with the type of field that it will
    ''' operate on.  If necessary, returned an error message describing the problem.
    ''' </summary>
    Private Function OperatorSelectionIsValid(ByRef err As String) As Boolean
        ' Checks the selected operator against the left column's type and, for a table-field
        ' operand, against the right column's type. A missing table, field or operator passes here
        ' because ValidateSelection and OperandSelectionIsValid report those. err is set only on
        ' failure, naming the column, its type and the operator text.
        Dim op As System.Web.UI.WebControls.ListItem = _
            CType(cmbOperator.SelectedItem, System.Web.UI.WebControls.ListItem)
        Dim tableName As String = _
            BinderUtils.GetSelectedItemValue(Me.dbTblFieldGrpLHS.tblDBGroup.cmbTable)
        Dim fieldName As String = _
            BinderUtils.GetSelectedItemValue(Me.dbTblFieldGrpLHS.cmbField)
        If tableName = "" OrElse fieldName = "" OrElse op Is Nothing Then
            Return True
        End If

        Dim type As String
        ' Validate the LHS
        If Not OperatorOKForColumnType(op, tableName, fieldName, type) Then
            err = TableNamingManager.GetFieldDisplayText(tableName, fieldName) & _
                " has a column type of " & type & " and therefore cannot be used " & _
                "with the """ & op.Text & """ operator."
            Return False
        End If
        ' A formula operand has no column type to check, so only the left side is validated.
        If Not rbtnTableField.Checked Then
            Return True
        End If

        ' Validate the RHS
        tableName = _
            BinderUtils.GetSelectedItemValue(Me.dbTblFieldGrpRHS.tblDBGroup.cmbTable)
        fieldName = _
        BinderUtils.GetSelectedItemValue(Me.dbTblFieldGrpRHS.cmbField)


        If Not OperatorOKForColumnType(op, tableName, fieldName, type) Then
            err = TableNamingManager.GetFieldDisplayText(tableName, fieldName) & _
                " has a column type of " & type & " and therefore cannot be used " & _
                "with the """ & op.Text & """ operator."
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Decides whether an operator may be applied to a column found by display name through the
    ''' left group's drop-down. colType receives the column's type. If no column is found, colType
    ''' keeps the caller's value, and an empty or Nothing type allows any operator.
    ''' </summary>
    Private Function OperatorOKForColumnType(ByVal op As System.Web.UI.WebControls.ListItem, _
                                    ByVal tableName As String, _
                                    ByVal fieldName As String, _
                                ByRef colType As String) As Boolean

        ' Get the column def
        Dim cd As SchemaManagement.ColumnDefinition

        Dim sd As SchemaManagement.XmlTableDefinition = Me.dbTblFieldGrpLHS.tblDBGroup.GetDefForTableInDropDown(tableName)
        If Not sd Is Nothing Then
            cd = sd.GetColumnByDisplayName(fieldName)
        End If

        ' If it has a col def, get the col def and check the type
        If Not cd Is Nothing Then
            colType = cd.Type

            ' Overridden column types:
            ' - any column can be used with "contains", "does not contain" 
            '   and "starts with"
            ' - full text columns cannot be used with any other operator
            If cd.FullText Then
                If op.Value = _listItemContains.Value Then
                    Return True
                End If
                If op.Value = _listItemDoesNotContain.Value Then
                    Return True
                End If
                If op.Value = _listItemStartsWith.Value Then
                    Return True
                End If
                If op.Value = _listItemDoesNotContain.Value Then
                    Return True
                End If
                ' A full-text Very Large String or Image column rejects ends with here. Other
                ' operators fall through to the type check below; for example, = on such a column
                ' ends as False there.
                If colType = "Very Large String" OrElse _
                        colType = "Image" Then
                    If op.Value = _listItemEndsWith.Value Then
                        Return False
                    End If
                End If
            End If
        End If

        ' Column types
        Select Case colType
            ' Very Large String and Image columns accept only the null tests and the LIKE family.
            ' Equals, the ordering operators, contains and does not contain return False. Example:
            ' a non-full-text Very Large String with is equal to produces the column type error
            ' message.
            Case "Very Large String", "Image"
                If op.Value = Me._listItemIsNull.Value Then
                    Return True
                End If
                If op.Value = Me._listItemIsNotNull.Value Then
                    Return True
                End If
                If op.Value = Me._listItemLike.Value Then
                    Return True
                End If
                If op.Value = Me._listItemNotLike.Value Then
                    Return True
                End If
                If op.Value = Me._listItemStartsWith.Value Then
                    Return True
                End If
                If op.Value = Me._listItemEndsWith.Value Then
                    Return True
                End If
                Return False

            ' Every other type, including an empty or Nothing type, accepts all operators.
            Case Else
                Return True
        End Select
    End Function
#End Region

    ''' <summary>
    ''' Builds a brand-new QueryDefinition containing only this clause under key 1 and publishes it
    ''' to the wizard. The operand is read first because reading a table-field operand also
    ''' registers the right-hand table alias in the new definition. Nothing is written unless there
    ''' is an operand or a null-test operator: a formula of only "= " trims to empty, and no clause
    ''' is stored.
    ''' </summary>
    Private Sub CreateNewQueryDefForPanelWizard()
        Dim currentWhereClause As IDictionary
        Dim operandValue As String

        Dim newQueryDef As Cdf.ComponentDefinitionTypes.QueryDefinition = New Cdf.ComponentDefinitionTypes.QueryDefinition()

        operandValue = GetOperandValueFromUIForPanelWizard(newQueryDef)
        If (operandValue <> "") Or CType(Me.cmbOperator.SelectedItem, System.Web.UI.WebControls.ListItem).Value = _listItemIsNull.Value _
            Or CType(Me.cmbOperator.SelectedItem, System.Web.UI.WebControls.ListItem).Value = _listItemIsNotNull.Value Then

            currentWhereClause = New Hashtable()

            ' With several tables every reference goes through the query name, so the query name
            ' is both the clause's TableAlias and a self-mapped alias. Otherwise the left table's
            ' policy alias is mapped to the selected item's value.
            If PageBuilderWizardDialog.Instance.MultipleTablesUsed Then
                ' Add in the table name for the LHS field
                currentWhereClause.Add("TableAlias", PageBuilderWizardDialog.Instance.QueryName)

                ' Add the table aliases for the query
                newQueryDef.AddTableAlias( _
                    PageBuilderWizardDialog.Instance.QueryName, _
                    PageBuilderWizardDialog.Instance.QueryName)
            Else
                ' Add in the table name for the LHS field
                currentWhereClause.Add("TableAlias", NamingPolicy.GetTableAliasName( _
                    CType(Me.dbTblFieldGrpLHS.tblDBGroup.cmbTable.SelectedItem, _
                                     RichListItem).Text))


                ' Add the table aliases for the query
                newQueryDef.AddTableAlias( _
                    NamingPolicy.GetTableAliasName( _
                    CType(Me.dbTblFieldGrpLHS.tblDBGroup.cmbTable.SelectedItem, _
                                     RichListItem).Text), _
                    CType(Me.dbTblFieldGrpLHS.tblDBGroup.cmbTable.SelectedItem, _
                                     RichListItem).Value)
            End If

            ' Left hand field
            currentWhereClause.Add("Field", GetFullFieldReferenceNameForPanelWizard())

            ' Comparison operator
            currentWhereClause.Add("Operator", CType(Me.cmbOperator.SelectedItem, _
                                             System.Web.UI.WebControls.ListItem).Value)

            ' Right hand operand
            If operandValue <> "" Then
                ' Operand keys are written only for a non-empty operand, so a null-test clause
                ' saved here has no Operand.Type when it is later edited.
                currentWhereClause.Add("Operand.Type", GetOperandTypeFromUI())
                currentWhereClause.Add("Operand.Value", operandValue)
            End If

            ' CompareDFKA records Default when the checkbox is disabled, which is every case
            ' except a foreign-key left column compared with a formula. IgnoreBlankString has no
            ' Default and records No when its checkbox is disabled.
            If cbCmpDFKA.Enabled Then
                If cbCmpDFKA.Checked Then
                    currentWhereClause.Add("CompareDFKA", "Yes")
                Else
                    currentWhereClause.Add("CompareDFKA", "No")
                End If

            Else
                currentWhereClause.Add("CompareDFKA", "Default")
            End If

            If cbIgnoreBlankStr.Enabled Then
                If cbIgnoreBlankStr.Checked Then
                    currentWhereClause.Add("IgnoreBlankString", "Yes")
                Else
                    currentWhereClause.Add("IgnoreBlankString", "No")
                End If
            Else
                currentWhereClause.Add("IgnoreBlankString", "No")
            End If

            ' The connection comes from the left table item's Info and is stored as an object, not
            ' a name. The shared helpers read or remove it under connectionKey.
            Dim dbConn As BaseClasses.Configuration.DatabaseConnection = CType(CType(Me.dbTblFieldGrpLHS.tblDBGroup.cmbTable.SelectedItem, _
                                             RichListItem).Info, BaseClasses.Configuration.DatabaseConnection)

            ' need to track the connection object in the where clause.  This will get added
            ' to the datamodel later on.
            currentWhereClause.Add(connectionKey, dbConn)

            ' The new definition goes to the wizard's QueryDef but not to _currentQueryDef, so
            ' GetQueryDefn still returns Nothing after this path.
            newQueryDef.AddWhereClause(1, currentWhereClause)

            PageBuilderWizardDialog.Instance.QueryDef = newQueryDef

        End If

    End Sub

    ''' <summary>
    ''' Appends this clause to the existing query definition. With several tables it registers both
    ''' the query-name alias and the left table's display text mapped to its value. With one table,
    ''' the policy alias is mapped to the display text. Operand keys are skipped whenever the
    ''' operator is a null test.
    ''' </summary>
    Private Sub AddClauseToQueryDefForPanelWizard()
        Dim currentWhereClause As IDictionary
        Dim operandValue As String

        operandValue = GetOperandValueFromUIForPanelWizard(Me._currentQueryDef)
        If (operandValue <> "") Or CType(Me.cmbOperator.SelectedItem, System.Web.UI.WebControls.ListItem).Value = _listItemIsNull.Value _
            Or CType(Me.cmbOperator.SelectedItem, System.Web.UI.WebControls.ListItem).Value = _listItemIsNotNull.Value Then

            currentWhereClause = New Hashtable()

            If PageBuilderWizardDialog.Instance.MultipleTablesUsed Then
                ' Add in the table alias name for the LHS field
                currentWhereClause.Add("TableAlias", PageBuilderWizardDialog.Instance.QueryName)

                ' Add the table aliases for the query
                _currentQueryDef.AddTableAlias( _
                    PageBuilderWizardDialog.Instance.QueryName, _
                    PageBuilderWizardDialog.Instance.QueryName)

                Dim aliasName As String = CType(Me.dbTblFieldGrpLHS.tblDBGroup.cmbTable.SelectedItem, _
                                 RichListItem).Text
                _currentQueryDef.AddTableAlias(aliasName, _
                        CType(Me.dbTblFieldGrpLHS.tblDBGroup.cmbTable.SelectedItem, _
                                         RichListItem).Value)

            Else
                ' Add in the table alias name for the LHS field
                currentWhereClause.Add("TableAlias", NamingPolicy.GetTableAliasName( _
                    CType(Me.dbTblFieldGrpLHS.tblDBGroup.cmbTable.SelectedItem, _
                                     RichListItem).Text))


                ' Add the table aliases for the query
                _currentQueryDef.AddTableAlias( _
                    NamingPolicy.GetTableAliasName( _
                    CType(Me.dbTblFieldGrpLHS.tblDBGroup.cmbTable.SelectedItem, _
                                     RichListItem).Text), _
                    CType(Me.dbTblFieldGrpLHS.tblDBGroup.cmbTable.SelectedItem, _
                                     RichListItem).Text)

            End If


            ' Left hand field
            currentWhereClause.Add("Field", GetFullFieldReferenceNameForPanelWizard())

            ' Comparison operator
            currentWhereClause.Add("Operator", CType(Me.cmbOperator.SelectedItem, _
                                             System.Web.UI.WebControls.ListItem).Value)

            ' Right hand operand
            If Not (CType(Me.cmbOperator.SelectedItem, System.Web.UI.WebControls.ListItem).Value = _listItemIsNull.Value) AndAlso _
               Not (CType(Me.cmbOperator.SelectedItem, System.Web.UI.WebControls.ListItem).Value = _listItemIsNotNull.Value) Then

                currentWhereClause.Add("Operand.Type", GetOperandTypeFromUI())
                currentWhereClause.Add("Operand.Value", operandValue)
            End If

            If cbCmpDFKA.Enabled Then
                If cbCmpDFKA.Checked Then
                    currentWhereClause.Add("CompareDFKA", "Yes")
                Else
                    currentWhereClause.Add("CompareDFKA", "No")
                End If

            Else
                currentWhereClause.Add("CompareDFKA", "Default")
            End If

            If cbIgnoreBlankStr.Enabled Then
                If cbIgnoreBlankStr.Checked Then
                    currentWhereClause.Add("IgnoreBlankString", "Yes")
                Else
                    currentWhereClause.Add("IgnoreBlankString", "No")
                End If
            Else
                currentWhereClause.Add("IgnoreBlankString", "No")
            End If


            Dim dbConn As BaseClasses.Configuration.DatabaseConnection = CType(CType(Me.dbTblFieldGrpLHS.tblDBGroup.cmbTable.SelectedItem, _
                                             RichListItem).Info, BaseClasses.Configuration.DatabaseConnection)
            ' need to track the connection object in the where clause.  This will get added
            ' to the datamodel later on.
            currentWhereClause.Add(connectionKey, dbConn)

            ' Add the where clause to the query definition
            Dim newClauseID As Integer = _currentQueryDef.whereClauses.Count + 1
            _currentQueryDef.AddWhereClause(newClauseID, currentWhereClause)

            PageBuilderWizardDialog.Instance.QueryDef = _currentQueryDef

        End If


    End Sub

    ''' <summary>
    ''' Query-wizard counterpart of the append path. The clause's TableAlias is _queryName, the left
    ''' table's display text is mapped to itself, and no connection entry is stored. For null tests
    ''' it stores a FieldReference back to the left field itself, such as [Q].[Orders].[Status] when
    ''' _queryName is Q.
    ''' </summary>
    Private Sub AddClauseToQueryDefForQueryWizard()
        Dim currentWhereClause As IDictionary
        Dim operandValue As String

        operandValue = GetOperandValueFromUIForQueryWizard()
        If (operandValue <> "") Or CType(Me.cmbOperator.SelectedItem, System.Web.UI.WebControls.ListItem).Value = _listItemIsNull.Value _
            Or CType(Me.cmbOperator.SelectedItem, System.Web.UI.WebControls.ListItem).Value = _listItemIsNotNull.Value Then

            currentWhereClause = New Hashtable()

            Dim aliasName As String = CType(Me.dbTblFieldGrpLHS.tblDBGroup.cmbTable.SelectedItem, _
                             RichListItem).Text
            ' Add in the table alias name for the LHS field
            currentWhereClause.Add("TableAlias", _queryName)

            ' Add the table aliases for the query
            _currentQueryDef.AddTableAlias( _
                aliasName, _
                CType(Me.dbTblFieldGrpLHS.tblDBGroup.cmbTable.SelectedItem, _
                                 RichListItem).Text)


            ' Left hand field
            currentWhereClause.Add("Field", GetFullFieldReferenceNameForQueryWizard())

            ' Comparison operator
            currentWhereClause.Add("Operator", CType(Me.cmbOperator.SelectedItem, _
                                             System.Web.UI.WebControls.ListItem).Value)

            ' Right hand operand
            If Not (CType(Me.cmbOperator.SelectedItem, System.Web.UI.WebControls.ListItem).Value = _listItemIsNull.Value) AndAlso _
               Not (CType(Me.cmbOperator.SelectedItem, System.Web.UI.WebControls.ListItem).Value = _listItemIsNotNull.Value) Then

                currentWhereClause.Add("Operand.Type", GetOperandTypeFromUI())
                ' The operand is read a second time here, so for a table field the right-hand
                ' alias is registered again.
                currentWhereClause.Add("Operand.Value", GetOperandValueFromUIForQueryWizard())
            Else
                currentWhereClause.Add("Operand.Type", "FieldReference")
                currentWhereClause.Add("Operand.Value", "[" & _queryName & "].[" & dbTblFieldGrpLHS.tblDBGroup.cmbTable.Text & "].[" & dbTblFieldGrpLHS.cmbField.Text & "]")
            End If

            If cbCmpDFKA.Enabled Then
                If cbCmpDFKA.Checked Then
                    currentWhereClause.Add("CompareDFKA", "Yes")
                Else
                    currentWhereClause.Add("CompareDFKA", "No")
                End If

            Else
                currentWhereClause.Add("CompareDFKA", "Default")
            End If

            If cbIgnoreBlankStr.Enabled Then
                If cbIgnoreBlankStr.Checked Then
                    currentWhereClause.Add("IgnoreBlankString", "Yes")
                Else
                    currentWhereClause.Add("IgnoreBlankString", "No")
                End If
            Else
                currentWhereClause.Add("IgnoreBlankString", "No")
            End If

            ' Add the where clause to the query definition
            Dim newClauseID As Integer = _currentQueryDef.whereClauses.Count + 1
            _currentQueryDef.AddWhereClause(newClauseID, currentWhereClause)
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the clause from the controls and stores it under whereClauseID through
    ''' UpdateWhereClause. It uses the same keys as AddClauseToQueryDefForQueryWizard, including the
    ''' self-reference for null tests.
    ''' </summary>
    Private Sub ReplaceWhereClauseForQueryWizard(ByVal whereClauseID As Integer)
        ' Get the filter properties
        Dim currentWhereClause As IDictionary
        currentWhereClause = New Hashtable()

        Dim aliasName As String = CType(Me.dbTblFieldGrpLHS.tblDBGroup.cmbTable.SelectedItem, _
                             RichListItem).Text
        ' Add in the table alias name for the LHS field
        currentWhereClause.Add("TableAlias", _queryName)

        ' Add the table aliases for the query
        _currentQueryDef.AddTableAlias( _
            aliasName, _
            CType(Me.dbTblFieldGrpLHS.tblDBGroup.cmbTable.SelectedItem, _
                             RichListItem).Text)

        ' Left hand field
        currentWhereClause.Add("Field", GetFullFieldReferenceNameForQueryWizard())

        ' Comparison operator
        currentWhereClause.Add("Operator", CType(Me.cmbOperator.SelectedItem, _
                                         System.Web.UI.WebControls.ListItem).Value)

        ' Right hand operand
        If Not (CType(Me.cmbOperator.SelectedItem, System.Web.UI.WebControls.ListItem).Value = _listItemIsNull.Value) AndAlso _
           Not (CType(Me.cmbOperator.SelectedItem, System.Web.UI.WebControls.ListItem).Value = _listItemIsNotNull.Value) Then

            currentWhereClause.Add("Operand.Type", GetOperandTypeFromUI())
            currentWhereClause.Add("Operand.Value", GetOperandValueFromUIForQueryWizard())
        Else
            currentWhereClause.Add("Operand.Type", "FieldReference")
            currentWhereClause.Add("Operand.Value", "[" & _queryName & "].[" & dbTblFieldGrpLHS.tblDBGroup.cmbTable.Text & "].[" & dbTblFieldGrpLHS.cmbField.Text & "]")
        End If

        If cbCmpDFKA.Enabled Then
            If cbCmpDFKA.Checked Then
                currentWhereClause.Add("CompareDFKA", "Yes")
            Else
                currentWhereClause.Add("CompareDFKA", "No")
            End If

        Else
            currentWhereClause.Add("CompareDFKA", "Default")
        End If


        If cbIgnoreBlankStr.Enabled Then
            If cbIgnoreBlankStr.Checked Then
                currentWhereClause.Add("IgnoreBlankString", "Yes")
            Else
                currentWhereClause.Add("IgnoreBlankString", "No")
            End If
        Else
            currentWhereClause.Add("IgnoreBlankString", "No")
        End If

        _currentQueryDef.UpdateWhereClause(whereClauseID, currentWhereClause)
    End Sub


    ''' <summary>
    ''' Panel-wizard replace path. It writes the same keys as the append path, including the
    ''' connection, under the existing whereClauseID and hands the definition back to the wizard.
    ''' With several tables only the query-name alias is registered here, not the left table's
    ''' display text.
    ''' </summary>
    Private Sub ReplaceWhereClauseForPanelWizard(ByVal whereClauseID As Integer)
        ' Get the filter properties
        Dim currentWhereClause As IDictionary
        currentWhereClause = New Hashtable()

        If PageBuilderWizardDialog.Instance.MultipleTablesUsed Then
            ' Add in the table alias name for the LHS field
            currentWhereClause.Add("TableAlias", PageBuilderWizardDialog.Instance.QueryName)

            ' Add the table aliases for the query
            _currentQueryDef.AddTableAlias( _
                PageBuilderWizardDialog.Instance.QueryName, _
                PageBuilderWizardDialog.Instance.QueryName)

        Else
            ' Add in the table alias name for the LHS field
            currentWhereClause.Add("TableAlias", NamingPolicy.GetTableAliasName( _
                CType(Me.dbTblFieldGrpLHS.tblDBGroup.cmbTable.SelectedItem, _
                                 RichListItem).Text))

            ' Add the table aliases for the query
            _currentQueryDef.AddTableAlias( _
                NamingPolicy.GetTableAliasName( _
                CType(Me.dbTblFieldGrpLHS.tblDBGroup.cmbTable.SelectedItem, _
                                 RichListItem).Text), _
                CType(Me.dbTblFieldGrpLHS.tblDBGroup.cmbTable.SelectedItem, _
                                 RichListItem).Text)
        End If

        ' Left hand field
        currentWhereClause.Add("Field", GetFullFieldReferenceNameForPanelWizard())

        ' Comparison operator
        currentWhereClause.Add("Operator", CType(Me.cmbOperator.SelectedItem, _
                                         System.Web.UI.WebControls.ListItem).Value)

        ' Right hand operand
        If Not (CType(Me.cmbOperator.SelectedItem, System.Web.UI.WebControls.ListItem).Value = _listItemIsNull.Value) AndAlso _
           Not (CType(Me.cmbOperator.SelectedItem, System.Web.UI.WebControls.ListItem).Value = _listItemIsNotNull.Value) Then

            currentWhereClause.Add("Operand.Type", GetOperandTypeFromUI())
            currentWhereClause.Add("Operand.Value", GetOperandValueFromUIForPanelWizard(_currentQueryDef))
        End If

        If cbCmpDFKA.Enabled Then
            If cbCmpDFKA.Checked Then
                currentWhereClause.Add("CompareDFKA", "Yes")
            Else
                currentWhereClause.Add("CompareDFKA", "No")
            End If

        Else
            currentWhereClause.Add("CompareDFKA", "Default")
        End If

        If cbIgnoreBlankStr.Enabled Then
            If cbIgnoreBlankStr.Checked Then
                currentWhereClause.Add("IgnoreBlankString", "Yes")
            Else
                currentWhereClause.Add("IgnoreBlankString", "No")
            End If
        Else
            currentWhereClause.Add("IgnoreBlankString", "No")
        End If

        Dim dbConn As BaseClasses.Configuration.DatabaseConnection = CType(CType(Me.dbTblFieldGrpLHS.tblDBGroup.cmbTable.SelectedItem, _
                                         RichListItem).Info, BaseClasses.Configuration.DatabaseConnection)
        ' need to track the connection object in the where clause.  This will get added
        ' to the datamodel later on.
        currentWhereClause.Add(connectionKey, dbConn)

        _currentQueryDef.UpdateWhereClause(whereClauseID, currentWhereClause)

        PageBuilderWizardDialog.Instance.QueryDef = _currentQueryDef
    End Sub


    ''' <summary>
    ''' Properties-dialog replace path. It always uses the left table's policy alias, builds the
    ''' Field through GetFullFieldReferenceNameForPropertiesDialog, and stores the connection like
    ''' the panel-wizard paths.
    ''' </summary>
    Private Sub ReplaceWhereClauseForPropertiesDialog(ByVal whereClauseID As Integer)
        ' Get the filter properties
        Dim currentWhereClause As IDictionary = New Hashtable()

        ' Add in the table alias name for the LHS field
        Dim dbConn As BaseClasses.Configuration.DatabaseConnection
        currentWhereClause.Add("TableAlias", NamingPolicy.GetTableAliasName( _
            CType(Me.dbTblFieldGrpLHS.tblDBGroup.cmbTable.SelectedItem, _
                             RichListItem).Text))

        ' Add the table aliases for the query
        _currentQueryDef.AddTableAlias( _
            NamingPolicy.GetTableAliasName( _
            CType(Me.dbTblFieldGrpLHS.tblDBGroup.cmbTable.SelectedItem, _
                             RichListItem).Text), _
            CType(Me.dbTblFieldGrpLHS.tblDBGroup.cmbTable.SelectedItem, _
                             RichListItem).Text)

        ' Left hand field
        currentWhereClause.Add("Field", GetFullFieldReferenceNameForPropertiesDialog())

        ' Comparison operator
        currentWhereClause.Add("Operator", CType(Me.cmbOperator.SelectedItem, _
                                         System.Web.UI.WebControls.ListItem).Value)

        ' Right hand operand
        If Not (CType(Me.cmbOperator.SelectedItem, System.Web.UI.WebControls.ListItem).Value = _listItemIsNull.Value) AndAlso _
           Not (CType(Me.cmbOperator.SelectedItem, System.Web.UI.WebControls.ListItem).Value = _listItemIsNotNull.Value) Then

            currentWhereClause.Add("Operand.Type", GetOperandTypeFromUI())
            currentWhereClause.Add("Operand.Value", GetOperandValueFromUIForPropertiesDialog())
        End If

        If Me.cbCmpDFKA.Enabled Then
            If cbCmpDFKA.Checked Then
                currentWhereClause.Add("CompareDFKA", "Yes")
            Else
                currentWhereClause.Add("CompareDFKA", "No")
            End If

        Else
            currentWhereClause.Add("CompareDFKA", "Default")
        End If

        If cbIgnoreBlankStr.Enabled Then
            If cbIgnoreBlankStr.Checked Then
                currentWhereClause.Add("IgnoreBlankString", "Yes")
            Else
                currentWhereClause.Add("IgnoreBlankString", "No")
            End If
        Else
            currentWhereClause.Add("IgnoreBlankString", "No")
        End If

        dbConn = CType(CType(Me.dbTblFieldGrpLHS.tblDBGroup.cmbTable.SelectedItem, _
                                         RichListItem).Info, BaseClasses.Configuration.DatabaseConnection)
        ' need to track the connection object in the where clause.  This will get added
        ' to the datamodel later on.
        currentWhereClause.Add(connectionKey, dbConn)

        _currentQueryDef.UpdateWhereClause(whereClauseID, currentWhereClause)

    End Sub

    ''' <summary>
    ''' Returns the operand text for a panel-wizard clause: empty for null tests, the bracketed
    ''' right-hand reference for a table-field operand, or the formula trimmed of spaces and equals
    ''' signs at both ends (" =Price*2 " becomes Price*2). With a table-field operand it also
    ''' registers the right-hand table alias in qDef, so callers pass the definition the clause is
    ''' going into.
    ''' </summary>
    Private Function GetOperandValueFromUIForPanelWizard(ByVal qDef As Cdf.ComponentDefinitionTypes.QueryDefinition) As String
        ' Get the operator
        ' if the operator is IsNull, IsNotNull, then no operand value is necessary
        If BinderUtils.GetSelectedItemValue(Me.cmbOperator) = _listItemIsNull.Value Or _
           BinderUtils.GetSelectedItemValue(Me.cmbOperator) = _listItemIsNotNull.Value Then
            Return ""
        End If

        ' flag. instead of case
        Dim b As Boolean = True

        ' Select Case on True runs the first Case whose radio is checked. With neither checked the
        ' function returns Nothing, which the callers' <> "" test treats like an empty string.
        Select Case b
            Case Me.rbtnTableField.Checked
                If Not qDef Is Nothing Then
                    ' The right-hand operator has a table.  We need to add the
                    ' table to the query definition.
                    If PageBuilderWizardDialog.Instance.MultipleTablesUsed Then
                        qDef.AddTableAlias( _
                            CType(Me.dbTblFieldGrpRHS.tblDBGroup.cmbTable.SelectedItem, _
                                                     RichListItem).Text, _
                            CType(Me.dbTblFieldGrpRHS.tblDBGroup.cmbTable.SelectedItem, _
                                                     RichListItem).Value)

                    Else
                        qDef.AddTableAlias( _
                            NamingPolicy.GetTableAliasName( _
                            CType(Me.dbTblFieldGrpRHS.tblDBGroup.cmbTable.SelectedItem, _
                                                     RichListItem).Text), _
                            CType(Me.dbTblFieldGrpRHS.tblDBGroup.cmbTable.SelectedItem, _
                                                     RichListItem).Value)

                    End If

                End If

                Return GetFullFieldReferenceOperandName()

            Case Me.rbtnFormula.Checked
                Return Me.txtFormula.Text.Trim(New Char() {" "c, "="c})

        End Select

        Return Nothing
    End Function



    ''' <summary>
    ''' Query-wizard variant with the same trimming and null-test handling. The right-hand alias is
    ''' registered in _currentQueryDef as its display text mapped to itself.
    ''' </summary>
    Private Function GetOperandValueFromUIForQueryWizard() As String
        ' Get the operator
        ' if the operator is IsNull, IsNotNull, then no operand value is necessary
        If BinderUtils.GetSelectedItemValue(Me.cmbOperator) = _listItemIsNull.Value Or _
           BinderUtils.GetSelectedItemValue(Me.cmbOperator) = _listItemIsNotNull.Value Then

            Return ""
        End If

        ' flag. instead of case
        Dim b As Boolean = True

        Select Case b
            Case Me.rbtnTableField.Checked
                If Not _currentQueryDef Is Nothing Then
                    ' The right-hand operator has a table.  We need to add the
                    ' table to the query definition.
                    _currentQueryDef.AddTableAlias( _
                       CType(Me.dbTblFieldGrpRHS.tblDBGroup.cmbTable.SelectedItem, _
                                      RichListItem).Text, _
                       CType(Me.dbTblFieldGrpRHS.tblDBGroup.cmbTable.SelectedItem, _
                                      RichListItem).Text)
                End If

                Return GetFullFieldReferenceOperandName()

            Case Me.rbtnFormula.Checked
                Return Me.txtFormula.Text.Trim(New Char() {" "c, "="c})

        End Select

        Return Nothing
    End Function

    ''' <summary>
    ''' Properties-dialog variant. It registers the right-hand table's policy alias, mapped to its
    ''' display text, before returning the reference.
    ''' </summary>
    Private Function GetOperandValueFromUIForPropertiesDialog() As String
        ' Get the operator
        ' if the operator is IsNull, IsNotNull, then no operand value is necessary
        If BinderUtils.GetSelectedItemValue(Me.cmbOperator) = _listItemIsNull.Value Or _
           BinderUtils.GetSelectedItemValue(Me.cmbOperator) = _listItemIsNotNull.Value Then
            Return ""
        End If

        ' flag. instead of case
        Dim b As Boolean = True

        Select Case b
            Case Me.rbtnTableField.Checked
                If Not _currentQueryDef Is Nothing Then
                    ' The right-hand operator has a table.  We need to add the
                    ' table to the query definition.
                    _currentQueryDef.AddTableAlias( _
                            NamingPolicy.GetTableAliasName( _
                            CType(Me.dbTblFieldGrpRHS.tblDBGroup.cmbTable.SelectedItem, _
                                                     RichListItem).Text), _
                            CType(Me.dbTblFieldGrpRHS.tblDBGroup.cmbTable.SelectedItem, _
                                                     RichListItem).Text)
                End If

                Return GetFullFieldReferenceOperandName()

            Case Me.rbtnFormula.Checked
                Return Me.txtFormula.Text.Trim(New Char() {" "c, "="c})

        End Select

        Return Nothing
    End Function


    ''' <summary>
    ''' Only two operand types can come from the UI. With neither radio checked the result is an
    ''' empty string.
    ''' </summary>
    Private Function GetOperandTypeFromUI() As String
        ' flag. instead of True value
        Dim b As Boolean = True

        If b = Me.rbtnTableField.Checked Then
            Return "FieldReference"
        End If
        If b = Me.rbtnFormula.Checked Then
            Return "Formula"
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Builds the bracketed right-hand reference. The properties dialog uses the table's policy
    ''' alias and, for a virtual table, turns each dot in the field text into a bracket break, so
    ''' Customer.Name gives [alias].[Customer].[Name]. The panel wizard uses [QueryName].[table
    ''' text].[field text] with several tables and [alias].[field text] otherwise. The query wizard
    ''' uses [_queryName].[table].[field] from the combo texts.
    ''' </summary>
    Private Function GetFullFieldReferenceOperandName() As String
        If CurrentDialogType = DialogType.PropertiesDialog Then
            Dim sd = dbTblFieldGrpLHS.tblDBGroup.GetDefForTableInDropDown( _
                     BinderUtils.GetSelectedItemValue(Me.dbTblFieldGrpRHS.tblDBGroup.cmbTable))

            If sd.Type = TABLETYPES.VIRTUAL Then
                Return "[" & NamingPolicy.GetTableAliasName(CType(Me.dbTblFieldGrpRHS.tblDBGroup.cmbTable.SelectedItem, _
                             RichListItem).Text) & "].[" & _
                             CType(Me.dbTblFieldGrpRHS.cmbField.SelectedItem, _
                             RichListItem).Text.Replace(".", "].[") & "]"
            Else
                Return "[" & NamingPolicy.GetTableAliasName(CType(Me.dbTblFieldGrpRHS.tblDBGroup.cmbTable.SelectedItem, _
                             RichListItem).Text) & "].[" & _
                             CType(Me.dbTblFieldGrpRHS.cmbField.SelectedItem, _
                             RichListItem).Text & "]"
            End If
        Else

            If CurrentDialogType = DialogType.PanelWizard Then
                If PageBuilderWizardDialog.Instance.MultipleTablesUsed Then
                    Return "[" & PageBuilderWizardDialog.Instance.QueryName() & "].[" & _
                               CType(Me.dbTblFieldGrpRHS.tblDBGroup.cmbTable.SelectedItem, _
                                                           RichListItem).Text & "].[" & _
                               CType(Me.dbTblFieldGrpRHS.cmbField.SelectedItem, _
                                                           RichListItem).Text & "]"
                Else
                    Return "[" & NamingPolicy.GetTableAliasName(CType(Me.dbTblFieldGrpRHS.tblDBGroup.cmbTable.SelectedItem, _
                                 RichListItem).Text) & "].[" & _
                                 CType(Me.dbTblFieldGrpRHS.cmbField.SelectedItem, _
                                 RichListItem).Text & "]"
                End If
            Else
                Return "[" & _queryName & "].[" & dbTblFieldGrpRHS.tblDBGroup.cmbTable.Text & "].[" & dbTblFieldGrpRHS.cmbField.Text & "]"
            End If
        End If
    End Function

    ''' <summary>
    ''' Extracts the alias from a bracketed reference and maps it through GetTableNameFromAlias, so
    ''' an unmapped alias is returned as it is.
    ''' </summary>
    Friend Shared Function GetTableNameForReferenceName(ByVal tableAndField As String, _
                                                 ByVal qDef As Cdf.ComponentDefinitionTypes.QueryDefinition) As String
        GetTableNameForReferenceName = ""
        Dim aliasName As String = ImlTableComponent.ExtractFieldTableAliasFromOperandValue(tableAndField)
        GetTableNameForReferenceName = FilterClauseEditor.GetTableNameFromAlias(qDef, aliasName)
    End Function

    ''' <summary>
    ''' Field part of a reference; the counterpart of GetTableNameForReferenceName.
    ''' </summary>
    Private Function GetFieldNameForReferenceName(ByVal tableAndField As String) As String
        Return ImlTableComponent.ExtractFieldValueFromOperandValue(tableAndField)
    End Function

    ''' <summary>
    ''' Builds the left-hand reference for panel-wizard clauses. The DataSource table gives [table
    ''' text].[field value]. A virtual table uses the field text, bracketed per part only when a dot
    ''' appears after the first character: Orders.Total becomes [Orders].[Total] while Total stays
    ''' bare. Other tables give [table text].[field value] with several tables, or [policy
    ''' alias].[field value] otherwise. The left side uses the field item's Value where the
    ''' right-hand builder uses its Text.
    ''' </summary>
    Private Function GetFullFieldReferenceNameForPanelWizard() As String
        Dim fullFieldReference As String
        Dim sd = dbTblFieldGrpLHS.tblDBGroup.GetDefForTableInDropDown( _
                     BinderUtils.GetSelectedItemValue(Me.dbTblFieldGrpLHS.tblDBGroup.cmbTable))

        If Not IsNothing(_dataSource) AndAlso _dataSource = _
            BinderUtils.GetSelectedItemValue(Me.dbTblFieldGrpLHS.tblDBGroup.cmbTable) Then
            fullFieldReference = _
                "[" & CType(Me.dbTblFieldGrpLHS.tblDBGroup.cmbTable.SelectedItem, RichListItem).Text & "]" & _
                "." & _
                "[" & CType(Me.dbTblFieldGrpLHS.cmbField.SelectedItem, RichListItem).Value & "]"

        ElseIf sd.Type = TABLETYPES.VIRTUAL Then
            Dim fieldName As String = CType(Me.dbTblFieldGrpLHS.cmbField.SelectedItem, RichListItem).Text
            If fieldName.IndexOf(".") > 0 Then
                fieldName = "[" & fieldName.Replace(".", "].[") & "]"
            End If
            fullFieldReference = fieldName
        Else
            If PageBuilderWizardDialog.Instance.MultipleTablesUsed Then
                fullFieldReference = "[" & CType(Me.dbTblFieldGrpLHS.tblDBGroup.cmbTable.SelectedItem, _
                    RichListItem).Text & "].[" & _
                    CType(Me.dbTblFieldGrpLHS.cmbField.SelectedItem, _
                    RichListItem).Value & "]"
            Else
                fullFieldReference = "[" & NamingPolicy.GetTableAliasName(CType(Me.dbTblFieldGrpLHS.tblDBGroup.cmbTable.SelectedItem, _
                    RichListItem).Text) & "].[" & _
                    CType(Me.dbTblFieldGrpLHS.cmbField.SelectedItem, _
                    RichListItem).Value & "]"
            End If

        End If


        Return fullFieldReference
    End Function

    ''' <summary>
    ''' Query-wizard left reference: [table text].[field text]. It carries no query name, unlike the
    ''' TableAlias and the operand references of that wizard.
    ''' </summary>
    Private Function GetFullFieldReferenceNameForQueryWizard() As String
        Return "[" & CType(Me.dbTblFieldGrpLHS.tblDBGroup.cmbTable.SelectedItem, _
                         RichListItem).Text & "].[" & _
                         CType(Me.dbTblFieldGrpLHS.cmbField.SelectedItem, _
                         RichListItem).Text & "]"
    End Function

    ''' <summary>
    ''' Properties-dialog left reference. A virtual selected table gives [alias].[dotted field
    ''' parts]. Otherwise, when the bound control's own table is virtual, the table's display text
    ''' is kept unaliased with the field value. In every other case the policy alias and the field
    ''' text are used.
    ''' </summary>
    Private Function GetFullFieldReferenceNameForPropertiesDialog() As String

        Dim containerIsTable As Boolean = False

        If _currentBindingControl.CurrentTableDef.Type = TABLETYPES.VIRTUAL Then
            ' This is a nested table control.  We don't drop the alias part even in this case
            containerIsTable = True
        End If
        Dim sd = dbTblFieldGrpLHS.tblDBGroup.GetDefForTableInDropDown( _
                     BinderUtils.GetSelectedItemValue(Me.dbTblFieldGrpLHS.tblDBGroup.cmbTable))

        If sd.Type = TABLETYPES.VIRTUAL Then
            Return "[" & NamingPolicy.GetTableAliasName(CType(Me.dbTblFieldGrpLHS.tblDBGroup.cmbTable.SelectedItem, _
                         RichListItem).Text) & "].[" & _
                         CType(Me.dbTblFieldGrpLHS.cmbField.SelectedItem, _
                         RichListItem).Text.Replace(".", "].[") & "]"

        ElseIf containerIsTable Then
            Return "[" & CType(Me.dbTblFieldGrpLHS.tblDBGroup.cmbTable.SelectedItem, _
                         RichListItem).Text & "].[" & _
                         CType(Me.dbTblFieldGrpLHS.cmbField.SelectedItem, _
                         RichListItem).Value & "]"
        Else

            Return "[" & NamingPolicy.GetTableAliasName(CType(Me.dbTblFieldGrpLHS.tblDBGroup.cmbTable.SelectedItem, _
                                RichListItem).Text) & "].[" & _
                                CType(Me.dbTblFieldGrpLHS.cmbField.SelectedItem, _
                                RichListItem).Text & "]"
        End If


    End Function

    ''' <summary>
    ''' Looks the table up through the shared schema manager rather than the dialog's drop-downs, so
    ''' it works without a dialog instance.
    ''' </summary>
    Friend Shared Function GetSelectedTableDef(ByVal tableName As String) As Designer.SchemaManagement.XmlTableDefinition
        Return SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)

    End Function


#Region "event handlers"

    ''' <summary>
    ''' When the selected operator's value contains NULL (case-insensitive), the whole right-hand
    ''' side is disabled. Otherwise everything is re-enabled and the checked radio's handler
    ''' reapplies its state and focus. Focus is finally returned to the operator combo in both
    ''' cases.
    ''' </summary>
    Private Sub cmbOperator_SelectedValueChangedForQueryWizard(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If Not IsNothing(cmbOperator.SelectedItem) AndAlso _
           StringUtils.InvariantUCase(CType(cmbOperator.SelectedItem, _
                System.Web.UI.WebControls.ListItem).Value.ToString()).IndexOf(StringUtils.InvariantUCase("NULL")) >= 0 Then

            dbTblFieldGrpRHS.Enabled = False
            Me.rbtnTableField.Enabled = False
            Me.rbtnFormula.Enabled = False
            Me.txtFormula.Enabled = False
        Else
            dbTblFieldGrpRHS.Enabled = True
            Me.rbtnTableField.Enabled = True
            If Me.rbtnTableField.Checked = True Then
                rbtnTableField_click(sender, e)
            End If
            Me.rbtnFormula.Enabled = True
            If Me.rbtnFormula.Checked = True Then
                rbtnFormula_Click(sender, e)
            End If
            Me.txtFormula.Enabled = True

            ' need to set the focus to the enabled controls
            If Me.rbtnFormula.Checked Then
                rbtnFormula_Click(Me, Nothing)
            Else
                rbtnTableField_click(Me, Nothing)
            End If
        End If
        cmbOperator.Focus()
    End Sub

    ''' <summary>
    ''' Matches only the exact IS NULL and IS NOT NULL values. Enabling a radio does not enable its
    ''' input; that is left to the checked radio's click handler.
    ''' </summary>
    Private Sub cmbOperator_SelectedValueChangedForPanelWizard(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Select Case BinderUtils.GetSelectedItemValue(Me.cmbOperator)
            Case Me._listItemIsNull.Value, Me._listItemIsNotNull.Value
                DisableAllOptions()
                Me.rbtnTableField.Enabled = False
                Me.rbtnFormula.Enabled = False

            Case Else
                Me.rbtnTableField.Enabled = True
                If Me.rbtnTableField.Checked = True Then
                    rbtnTableField_click(sender, e)
                End If

                Me.rbtnFormula.Enabled = True
                If Me.rbtnFormula.Checked = True Then
                    rbtnFormula_Click(sender, e)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Applies the same rules as the panel-wizard handler, as a separate entry point for the
    ''' properties dialog.
    ''' </summary>
    Private Sub cmbOperator_SelectedValueChangedForPropertiesDialog(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Select Case BinderUtils.GetSelectedItemValue(Me.cmbOperator)
            Case Me._listItemIsNull.Value, Me._listItemIsNotNull.Value
                DisableAllOptions()
                Me.rbtnTableField.Enabled = False
                Me.rbtnFormula.Enabled = False

            Case Else
                Me.rbtnTableField.Enabled = True
                If Me.rbtnTableField.Checked = True Then
                    rbtnTableField_click(sender, e)
                End If

                Me.rbtnFormula.Enabled = True
                If Me.rbtnFormula.Checked = True Then
                    rbtnFormula_Click(sender, e)
                End If
        End Select

    End Sub

    ''' <summary>
    ''' Dispatches on CurrentDialogType, with the panel-wizard handler as the fallback for any other
    ''' value. It then refreshes both checkboxes, whose enabled state depends on the operand
    ''' controls just changed.
    ''' </summary>
    Private Sub cmbOperator_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbOperator.SelectedValueChanged
        If CurrentDialogType = DialogType.QueryWizard Then
            cmbOperator_SelectedValueChangedForQueryWizard(sender, e)
        ElseIf CurrentDialogType = DialogType.PropertiesDialog Then
            cmbOperator_SelectedValueChangedForPropertiesDialog(sender, e)
        Else
            cmbOperator_SelectedValueChangedForPanelWizard(sender, e)
        End If
        UpdateCMPDFKAEnabled()
        UpdateIgnoreBlankStringEnabled()
    End Sub

    ''' <summary>
    ''' Help for this dialog is keyed by the FilterClauseEditor topic; F1 reaches here through
    ''' Dialog_KeyPress.
    ''' </summary>
    Private Sub btnHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnHelp.Click
        HelpMenuHandler.ShowHelp(Me, "FilterClauseEditor")
    End Sub


    ''' <summary>
    ''' Fills a combo with the non-virtual tables of the database that the bound control's Table
    ''' attribute belongs to. When the current table is virtual, it is then inserted at index 0 and
    ''' selected if it equals initialTableValue. Example: a current virtual table NestedOrders with
    ''' initial value NestedOrders ends up first and selected.
    ''' </summary>
    Friend Sub PopulateNonVirtualTableListPlusThisNQ(ByVal initialTableValue As String, _
            ByRef tableDropDownList As System.Windows.Forms.ComboBox, _
            Optional ByVal clearList As Boolean = True, _
            Optional ByVal insertPleaseSelect As Boolean = True)

        Dim connName As String = BinderUtils.GetDBConnectionNameFromGivenTable(_currentBindingControl.GetAttribute("Table"))
        TagBinderBase.PopulateNonVirtualTableListFromSpecificDatabase(connName, initialTableValue, tableDropDownList, clearList, insertPleaseSelect)

        If _currentTableDef IsNot Nothing AndAlso _currentTableDef.Type = TABLETYPES.VIRTUAL Then
            tableDropDownList.Items.Insert(0, New System.Web.UI.WebControls.ListItem(_currentTableDef.TableName))
            If initialTableValue = _currentTableDef.TableName Then
                tableDropDownList.SelectedIndex = 0
            End If
        End If
    End Sub
    ''' <summary>
    ''' Validates the right-hand operand for the checked radio. A null-test operator needs none. A
    ''' table-field operand needs a database, table and field that are not placeholders, plus a
    ''' table that IsTableValid accepts or that equals the upper-cased DataSource. A formula only
    ''' has to be non-empty, so whitespace passes here, and with neither radio checked the
    ''' fall-through message asks for an operand.
    ''' </summary>
    Private Function OperandSelectionIsValid( _
        ByRef err As String _
        ) As Boolean
        ' If the operator is 'IsNull' or 'IsNotNull', there is not operand
        ' to check
        Dim LI As System.Web.UI.WebControls.ListItem = _
            CType(Me.cmbOperator.SelectedItem, System.Web.UI.WebControls.ListItem)
        If LI.Value = _listItemIsNull.Value OrElse _
           LI.Value = _listItemIsNotNull.Value Then
            Return True
        End If

        ' verify that the user has selected an operand
        Select Case True
            Case rbtnTableField.Checked

                Dim dbConn As BaseClasses.Configuration.DatabaseConnection
                Dim selectedOption As String

                ' check the database
                selectedOption = _
                    BinderUtils.GetSelectedItemValue( _
                        Me.dbTblFieldGrpRHS.tblDBGroup.cmbDatabase)
                If StringUtils.InvariantUCase(selectedOption).Equals(StringUtils.InvariantUCase( _
                    "<Please select a database>")) OrElse _
                   selectedOption = "" Then
                    err = "The right-hand side of the WHERE clause is not fully " & _
                        "specified.  Please select a database, table and field."
                    Return False
                End If

                ' check the table
                selectedOption = _
                    BinderUtils.GetSelectedItemValue( _
                        Me.dbTblFieldGrpRHS.tblDBGroup.cmbTable)
                ' The right-hand connection is read from the selected table item before the
                ' placeholder test. IsTableValid fills err when it rejects the table.
                dbConn = CType(CType(Me.dbTblFieldGrpRHS.tblDBGroup.cmbTable.SelectedItem, _
                    RichListItem).Info, BaseClasses.Configuration.DatabaseConnection)

                ' Check the table
                Dim fieldName As String = BinderUtils.GetSelectedItemValue(Me.dbTblFieldGrpRHS.cmbField)
                If StringUtils.InvariantUCase(selectedOption).Equals(StringUtils.InvariantUCase( _
                    "<Please select a table>")) OrElse _
                   selectedOption = "" OrElse _
                   fieldName = "" OrElse StringUtils.InvariantUCase(fieldName).Equals( _
                             StringUtils.InvariantUCase("<Please select a field>")) Then

                    err = "The right-hand side of the WHERE clause is not fully " & _
                        "specified.  Please select a table and field."
                    Return False
                Else
                    If Not Designer.ApplicationFunctions.IsTableValid(selectedOption, _
                        dbConn, err) AndAlso (IsNothing(_dataSource) OrElse selectedOption <> _dataSource.ToUpper()) Then
                        Return False
                    End If
                End If

                Return True

            Case rbtnFormula.Checked
                ' if the formula is a constant, check that the user has entered
                ' some value
                If txtFormula.Text = "" Then
                    err = "Please select a constant value for the right-hand-side operand."
                    Return False
                End If

                Return True

        End Select


        err = "Please select an operand for the right-hand-side."
        Return False
    End Function


    ''' <summary>
    ''' Sorts a combo in place by setting Sorted. When asked and an item was selected, it reselects
    ''' the first item matching both the old text and value; otherwise it selects index 0, which
    ''' needs a non-empty list.
    ''' </summary>
    Private Sub SortListItems( _
        ByRef cmbList As System.Windows.Forms.ComboBox, _
        ByVal retainSelection As Boolean _
        )
        ' Get the current value (if necessary)
        Dim retainSelectedItem As Boolean = False
        Dim currentValue As String
        Dim currentText As String
        If retainSelection AndAlso Not (cmbList.SelectedItem Is Nothing) Then
            retainSelectedItem = True
            currentValue = CType(cmbList.SelectedItem, System.Web.UI.WebControls.ListItem).Value
            currentText = CType(cmbList.SelectedItem, System.Web.UI.WebControls.ListItem).Text
        End If

        ' sort the list
        cmbList.Sorted = True

        ' if necessary, reselect the initially selected item
        Dim index As Integer
        Dim listItem As System.Web.UI.WebControls.ListItem
        If retainSelection AndAlso retainSelectedItem Then
            index = 0
            For Each listItem In cmbList.Items
                If listItem.Text = currentText AndAlso _
                        listItem.Value = currentValue Then
                    cmbList.SelectedIndex = index
                    Exit Sub
                End If
                index += 1
            Next
        Else
            cmbList.SelectedIndex = 0
        End If


    End Sub

#End Region

    ''' <summary>
    ''' Only plain F1 opens help. KeyData includes the modifier bits, so with Shift, Ctrl or Alt
    ''' held the first comparison already fails.
    ''' </summary>
    Private Sub Dialog_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyData = Keys.F1 AndAlso Not e.Shift AndAlso Not e.Control AndAlso Not e.Alt Then
            Me.btnHelp.PerformClick()
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Returns _currentQueryDef as loaded from the wizard and changed by the append and replace
    ''' paths. After the create path it is still Nothing, and the new definition exists only on
    ''' PageBuilderWizardDialog.Instance.QueryDef.
    ''' </summary>
    Friend Function GetQueryDefn() As Cdf.ComponentDefinitionTypes.QueryDefinition
        Return _currentQueryDef
    End Function

    Private Sub btnVideo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnVideo.Click
        HelpMenuHandler.ShowVideo("Video:CreatingDataFilter")
    End Sub


#Region "Event handlers"

    ' Enable/disable the Compare with Display Foreign Key As Value checkbox
    ' based on the type of column that's selected in the field drop-down list.
    Private Sub UpdateCMPDFKAEnabled()
        ' The checkbox starts disabled, and each early exit leaves it disabled: no left group, no
        ' table definition, no matching column, or a column without a foreign key. It is enabled
        ' only for a foreign-key column compared with a formula.
        cbCmpDFKA.Enabled = False
        If dbTblFieldGrpLHS Is Nothing Then
            Exit Sub
        End If

        Dim sd As SchemaManagement.XmlTableDefinition = dbTblFieldGrpLHS.tblDBGroup.GetDefForTableInDropDown( _
              BinderUtils.GetSelectedItemValue(Me.dbTblFieldGrpLHS.tblDBGroup.cmbTable))
        If sd Is Nothing Then
            Exit Sub
        End If

        ' The field item's display text is matched against any of the column's names.
        Dim cd As SchemaManagement.ColumnDefinition = sd.GetColumnByAnyName(CType(Me.dbTblFieldGrpLHS.cmbField.SelectedItem, _
                        RichListItem).Text)
        If cd Is Nothing Then
            Exit Sub
        End If

        If cd.ForeignKey Is Nothing Then
            Exit Sub
        End If

        ' Enable only if RHS is a constant.
        If rbtnFormula.Enabled AndAlso rbtnFormula.Checked Then
            cbCmpDFKA.Enabled = True
        End If
    End Sub

    ' Enable/disable the Ignore Blank String checkbox
    Private Sub UpdateIgnoreBlankStringEnabled()
        ' Ignore Blank String applies only to a formula operand that is both enabled and checked.
        ' A null-test operator, which disables the formula radio, therefore disables it too.
        If rbtnFormula.Enabled AndAlso rbtnFormula.Checked Then
            cbIgnoreBlankStr.Enabled = True
        Else
            cbIgnoreBlankStr.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' A change of the left field can change whether the column has a foreign key, so both
    ''' checkboxes are recomputed.
    ''' </summary>
    Private Sub dbTblFieldGrpLHS_FieldHasChanged() Handles dbTblFieldGrpLHS.FieldHasChanged
        Me.UpdateCMPDFKAEnabled()
        Me.UpdateIgnoreBlankStringEnabled()
    End Sub
#End Region    'Event handlers

#Region "Constant validation"
    ''' <summary>
    ''' Checks that the constant in txtConstant fits column fieldName of tableName, and reformats it
    ''' in the textbox for some column types. When the constant radio is not checked, True is
    ''' returned at once. The table definition comes from the connection object if one is given,
    ''' otherwise from connectionName. On failure, errorMessage names the expected type and the
    ''' textbox gets focus; on success errorMessage is left untouched.
    ''' </summary>
    Friend Shared Function ValidateConstant(ByRef errorMessage As String, _
                                     ByRef rbtnConstant As System.Windows.Forms.RadioButton, _
                                     ByRef txtConstant As System.Windows.Forms.TextBox, _
                                     ByVal tableName As String, _
                                     ByVal fieldName As String, _
                                     ByVal connectionName As String, _
                                    Optional ByVal connection As BaseClasses.Configuration.DatabaseConnection = Nothing) As Boolean
        Dim schemaManager As SchemaManagement.SchemaManager
        Dim xmlTableDef As SchemaManagement.XmlTableDefinition
        Dim columnDef As SchemaManagement.ColumnDefinition
        Dim tblDefLoader As GalvaVik.Designer.TableDefinitionLoader
        Dim columnValue As BaseClasses.Data.ColumnValue
        Dim colType As String = ""
        Dim type As String = ""
        Dim valid As Boolean = True

        tblDefLoader = New GalvaVik.Designer.TableDefinitionLoader
        Try
            If Not rbtnConstant.Checked Then
                Return True
            End If

            ' Get the column definition (ie., design-time data model) for 
            ' both the Nested and the Related tables.  The Related table might be the
            ' same as the Nested table if the caller is using the WHERE editor for a 
            ' filter on a table.  In this case, the caller only passes in the nested table.
            schemaManager = SchemaManagement.Common.SchemaMgr


            If IsNothing(connection) Then
                xmlTableDef = Designer.ApplicationFunctions.GetTableDefinition( _
                    tableName, connectionName, False)
            Else
                xmlTableDef = Designer.ApplicationFunctions.GetTableDefinition( _
                    tableName, connection, False)
            End If

            ' Next with the nested and related table definitions, we create 
            ' BaseClasses table definitions.
            Dim baseClassTableDef As BaseClasses.Data.TableDefinition
            ' A linked table's runtime definition comes from the loader. An unlinked one is
            ' created from the design definition's XML after a temporary application short name is
            ' set.
            If Designer.ApplicationFunctions.IsTableLinked(tableName, xmlTableDef.Connection) Then
                baseClassTableDef = tblDefLoader.GetTableDefinition(tableName)
            Else
                Dim aw As Designer.Definition = xmlTableDef.aw
                aw.SetAppShortName("TempName")
                Dim newTableDef As String = aw.GetXml()

                baseClassTableDef = tblDefLoader.CreateTableDefinitionForUnlinkedTable(newTableDef, _
                    False, False)
            End If

            ' A field that is not found, or a constant that is empty after trimming, leaves valid
            ' True, so such input passes.
            columnDef = xmlTableDef.GetColumnByDisplayName(fieldName)
            If Not IsNothing(columnDef) Then
                Dim inputStringValue = txtConstant.Text.Trim()

                Dim baseColumn As BaseClasses.Data.BaseColumn = Nothing
                baseColumn = DesignerUI.Dialogs.FieldPropertiesDialog.GetDataColumn( _
                    tableName, columnDef)

                Dim test As Boolean = True
                If Not IsNothing(baseColumn) And inputStringValue <> "" Then
                    Try
                        colType = columnDef.Type
                        type = colType

                        ' Parsing is attempted only for columns without a foreign key name. For
                        ' foreign-key columns, valid stays True at this point.
                        If columnDef.ForeignKeyName Is Nothing _
                                OrElse columnDef.ForeignKeyName = "" Then
                            Try
                                ' A parse exception clears test, which later suppresses the
                                ' foreign-key retry. The failure then surfaces when columnValue is
                                ' read below, and the outer catch sets valid to False.
                                columnValue = baseColumn.ParseValue(inputStringValue)
                            Catch cva As System.Exception
                                test = False
                            End Try

                            If columnValue.ToString = "" Then
                                valid = False
                            Else
                                valid = baseColumn.IsValidValue(columnValue)
                            End If
                        End If

                        If valid Then
                            ' For the listed types, the parsed value is formatted and written back
                            ' into the textbox, and an empty formatted result counts as invalid.
                            ' Credit card numbers are formatted but not written back.
                            Select Case columnDef.Type
                                Case "Credit Card Number"
                                    inputStringValue = baseColumn.FormatValue(columnValue)
                                Case _
                                    "Country", "Currency", "Email", _
                                    "File", "Number", "Latitude", "Longitude", _
                                    "Percentage", "Web Url", "USA Phone Number", _
                                    "USA State", "USA Zip Code"
                                    inputStringValue = baseColumn.FormatValue(columnValue)
                                    If inputStringValue.ToString = "" Then
                                        valid = False
                                    Else
                                        txtConstant.Text = inputStringValue
                                    End If
                            End Select
                        End If

                    Catch ex As System.Exception
                        valid = False

                    End Try
                    ' If the value parsed but was rejected, it is retried against the column's
                    ' foreign-key display column in the foreign table. The type in the error
                    ' message then joins both types with or, such as Number or Text.
                    If test AndAlso Not valid Then
                        Try
                            valid = True
                            baseColumn = Nothing

                            If Not IsNothing(columnDef.ForeignKeyColumnDisplay) AndAlso _
                               columnDef.ForeignKeyColumnDisplay <> "" Then

                                If IsNothing(connection) Then
                                    xmlTableDef = Designer.ApplicationFunctions.GetTableDefinition( _
                                        columnDef.ForeignKeyTable, connectionName, False)
                                Else
                                    xmlTableDef = Designer.ApplicationFunctions.GetTableDefinition( _
                                        columnDef.ForeignKeyTable, connection, False)
                                End If

                                columnDef = xmlTableDef.GetColumnByDisplayName(columnDef.ForeignKeyColumnDisplay)
                                If Not IsNothing(columnDef) Then
                                    baseColumn = DesignerUI.Dialogs.FieldPropertiesDialog.GetDataColumn( _
                                    tableName, columnDef)
                                End If
                            End If

                            ' Without a display column to retry against, the retry fails outright.
                            If IsNothing(baseColumn) Then
                                valid = False
                            End If
                            If Not IsNothing(baseColumn) And inputStringValue <> "" Then
                                colType = columnDef.Type
                                type = type & " or " & colType
                                columnValue = baseColumn.ParseValue(inputStringValue)

                                If columnValue.ToString = "" Then
                                    valid = False
                                Else
                                    valid = baseColumn.IsValidValue(columnValue)
                                End If

                                If valid Then
                                    Select Case columnDef.Type
                                        Case "Credit Card Number"
                                            inputStringValue = baseColumn.FormatValue(columnValue)
                                        Case _
                                            "Country", "Currency", "Email", _
                                            "File", "Number", "Latitude", "Longitude", _
                                            "Percentage", "Web Url", "USA Phone Number", _
                                            "USA State", "USA Zip Code"
                                            inputStringValue = baseColumn.FormatValue(columnValue)
                                            If inputStringValue.ToString = "" Then
                                                valid = False
                                            Else
                                                txtConstant.Text = inputStringValue
                                            End If
                                    End Select
                                End If
                            End If

                        Catch e As System.Exception
                            valid = False

                        End Try
                    End If
                End If
            End If

        Catch ex As System.Exception
            valid = False
        End Try

        ' Select and Focus put the cursor back in the textbox so the user can correct the
        ' constant.
        If Not valid Then
            errorMessage = "Invalid constant value entered.  Please enter a constant that is a valid " & type & "."
            txtConstant.Select()
            txtConstant.Focus()
        End If

        Return valid
    End Function

#End Region

    ''' <summary>
    ''' While the formula box has focus the form has no accept button, so Enter does not trigger OK
    ''' mid-edit. LostFocus restores btnOK as the accept button.
    ''' </summary>
    Private Sub txtFormula_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFormula.GotFocus
        Me.AcceptButton = Nothing
    End Sub

    Private Sub txtFormula_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFormula.LostFocus
        Me.AcceptButton = Me.btnOK
    End Sub

    ''' <summary>
    ''' Opens the formula help topic linked from the dialog.
    ''' </summary>
    Private Sub lblHelpLink_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblHelpLink.LinkClicked
        HelpMenuHandler.ShowHelp(Me, "OnlineHelp_Part_4_Formula")
    End Sub


End Class
End Namespace
