' Provides a modal Windows Forms dialog for adding or editing a geographic proximity WHERE clause
' in the page builder wizard's shared QueryDef; the clause holds an origin formula, the "<="
' operator, a radius formula and a table alias. The constructor attaches formula context menus to
' the two text boxes and picks a default radius from the configured distance unit. The Load
' handler then either fills the fields from the clause at ClauseID (edit) or sets add-mode
' defaults. OK validates and normalises the text, then appends a clause to, or replaces one in,
' PageBuilderWizardDialog.Instance.QueryDef. Mode and ClauseID can only be set after New returns,
' so they must be assigned before the form is shown.
Imports GalvaVik.Designer
Imports GalvaVik.Designer.SchemaManagement

Namespace DesignerUI
Friend Class ProximityEditor

    Inherits System.Windows.Forms.Form

#Region "Constructor and initialization/uninitialization"

    ''' <summary>
    ''' Holds MODE_ADD or MODE_EDIT; Load treats anything other than exactly "Edit" as add, while OK
    ''' treats anything other than exactly "Add" as a replace of the clause at ClauseID.
    ''' </summary>
    Private _mode As String
    Friend Const MODE_ADD As String = "Add"
    Friend Const MODE_EDIT As String = "Edit"
    Friend Const Cannot_Load_ProximityEditor As String = "Please select a server and database."
    Friend Const Cannot_Load_ProximityEditor_Title As String = "Missing server or database"

    Friend Property Mode() As String
        Get
            Return _mode
        End Get
        Set(ByVal Value As String)
            _mode = Value
        End Set
    End Property

    ''' <summary>
    ''' Key of the where clause that Load reads in edit mode and that OK replaces in
    ''' ReplaceWhereClauseForPanelWizard.
    ''' </summary>
    Private _clauseID As Integer

    Friend Property ClauseID() As Integer
        Get
            Return _clauseID
        End Get
        Set(ByVal Value As Integer)
            _clauseID = Value
        End Set
    End Property

    Private _ShouldAddAlias As Boolean = False

    Friend Property ShouldAddAlias() As Boolean
        Get
            Return _ShouldAddAlias
        End Get
        Set(ByVal Value As Boolean)
            _ShouldAddAlias = Value
        End Set
    End Property

    ''' <summary>
    ''' Dictionary key under which a where clause stores its DatabaseConnection; the shared
    ''' Get/Remove helpers below both use it.
    ''' </summary>
    Friend Const connectionKey As String = "DatabaseConnection"

    Dim _currentBindingControl As TagBinderBase
    Private _currentQueryDef As Cdf.ComponentDefinitionTypes.QueryDefinition
    ''' <summary>
    ''' SetClauseParameters reads TableName from this when only one table is used, so the caller
    ''' must assign it before OK in that case.
    ''' </summary>
    Public _currentTableDef As SchemaManagement.XmlTableDefinition
    Private _listItemLoggedInUserID As New System.Web.UI.WebControls.ListItem("LoggedInUserID", "LoggedInUserID")

#Region "#Property Databound Controls"
    Private _Server As RichListItem
    Private _Database As RichListItem
    Private _schema As SchemaManagement.XmlTableDefinition
    Private _connectionName As String
    ''' <summary>
    ''' Alias key that PopulateNonVirtualTableList leaves out of the table list.
    ''' </summary>
    Private _queryName As String
    Private _tableInfo As SchemaManagement.TableSchemaManager

#End Region

    ''' <summary>
    ''' Mode is still at its initial value while New runs, so the unit-based default radius is
    ''' always written here; in edit mode Load later overwrites it with the stored radius.
    ''' </summary>
    Friend Sub New(ByVal server As RichListItem, ByVal database As RichListItem, Optional ByVal NeedQuery As Boolean = True)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' The info tip's layout and image are set in code after InitializeComponent, so these
        ' values replace any designer settings.
        With InfoTip1
            .Location = New Drawing.Point(24, 179)
            .Name = "InfoTip1"
            .Size = New System.Drawing.Size(20, 11)
            .TabIndex = 2
            .Image = DesignerUI.Main.MainForm.LoadImageResource("PerformanceMeter.png")
            .InfoText = "Your GalvaVik Designer generated application will be faster if you create indices on the database columns that you use in your WHERE clauses. Best Geo-Proximity performance is achieved by using a composite index on the latitude and longitude columns."

        End With

        'store params in member vars
        _Server = server
        _Database = database

        ' Lets the form see key presses before the focused control does, which Dialog_KeyPress
        ' needs to catch F1 while a text box has focus.
        Me.KeyPreview = True
        Dim theCtrlDef As Cdf.ComponentDefinition
        Dim theCurrentControl As Cdf.ComponentAttributeGroup
        Dim clickedTable As XmlTableDefinition = Nothing
        Dim thePageWizard As QueryWizard
        ' The exact type is compared, so a subclass of QueryWizard does not match; in that case
        ' the control definitions and clickedTable stay Nothing and the context menus are built
        ' without them.
        If PageBuilderWizardDialog.Instance.CurrentWizard.GetType Is GetType(QueryWizard) Then
            thePageWizard = CType(PageBuilderWizardDialog.Instance.CurrentWizard, QueryWizard)
            theCtrlDef = thePageWizard.PageCBF
            theCurrentControl = thePageWizard.CurrentControlCBF

            ' For a control nested in another control, the linked table comes from the container:
            ' a "Table" container only when the control is in its item template, or a "Record"
            ' container; any other container jumps to SetupContextMenu with clickedTable still
            ' Nothing.
            If theCurrentControl.InsideControl <> "" Then
                Dim theInsideDatagrid As Cdf.ComponentAttributeGroup = thePageWizard.PageCBF.GetCompositor(theCurrentControl.InsideControl, False)
                ' The empty branch is deliberate: it lets a Table container with an item template
                ' fall through to the table lookup below.
                If theInsideDatagrid.Type = "Table" AndAlso theCurrentControl.InsideItemTemplate Then
                ElseIf theInsideDatagrid.Type <> "Record" Then
                    GoTo SetupContextMenu
                End If

                clickedTable = PageBuilderWizardDialog.Instance.SchemaManager.GetCurrentlyLinkedTableDefinition(theInsideDatagrid.TableName)
            End If
        End If
SetupContextMenu:
        ' For the moment, don't provide Lookup fields in the context menu.
        If PageBuilderWizardDialog.Instance.MultipleTablesUsed Then
            FormulaTabInPagesTab.SetContextMenu(txtRadiusFormula, clickedTable, theCtrlDef, theCurrentControl, True, False, False, False, False, False, False)
            FormulaTabInPagesTab.SetContextMenu(txtOriginFormula, clickedTable, theCtrlDef, theCurrentControl, True, False, False, False, False, False, False)
        Else
            FormulaTabInPagesTab.SetContextMenu(txtRadiusFormula, clickedTable, theCtrlDef, theCurrentControl, True, False, False, True, True, False, False)
            FormulaTabInPagesTab.SetContextMenu(txtOriginFormula, clickedTable, theCtrlDef, theCurrentControl, True, False, False, True, True, False, False)
        End If

        ' The label shows the unit from the query panel, while the default radius below depends
        ' only on the DefaultDistanceUnit app setting.
        Dim unit As String = PageBuilderQueryPanel.GetGeoproximityUnit()
        Dim radius As String = "5"
        Dim theWebConfigSettings As New WebConfigSettings(False)
        Dim unitSetting As AppSettingsItem
        unitSetting = theWebConfigSettings.GetAppSetting(BaseClasses.Configuration.ApplicationSettings.ConfigurationKey.DefaultDistanceUnit)
        ' Prefixes are tested on the lowercased value in order, so longer names win over short
        ' ones: "nm" matches before "mi", and "miles" hits the mile branch before the bare "m"
        ' test. Examples: "km" gives 100, "meters" gives 100000, an empty value gives 50, and an
        ' unmatched value such as "cm" or a missing setting keeps "5".
        If Not IsNothing(unitSetting) Then
            Dim settingValue As String = unitSetting.Value.ToLowerInvariant
            If settingValue.StartsWith("nauticalmile") OrElse settingValue.StartsWith("nm") Then
                radius = "50"
            ElseIf settingValue.StartsWith("mile") OrElse settingValue.StartsWith("mi") OrElse settingValue.Length = 0 Then
                radius = "50"
            ElseIf settingValue.StartsWith("feet") OrElse settingValue.StartsWith("foot") OrElse settingValue.StartsWith("ft") Then
                radius = "250000"
            ElseIf settingValue.StartsWith("yard") OrElse settingValue.StartsWith("yd") Then
                radius = "80000"
            ElseIf settingValue.StartsWith("kilometer") OrElse settingValue.StartsWith("km") Then
                radius = "100"
            ElseIf settingValue.StartsWith("meter") OrElse settingValue.StartsWith("m") Then
                radius = "100000"
            End If
        End If
        If Me.Mode <> MODE_EDIT Then
            txtRadiusFormula.Text = radius
        End If
        ' For example, a unit of "km" produces the label "Radius (km):".
        lblRadius.Text = "Radius (" & unit & "):"
    End Sub

#End Region

    ''' <summary>
    ''' Selects server, database, table and then field in a DatabaseTableFieldGroup for a table
    ''' found in its dropdown. The table is tried by alias first and then by real name, and each
    ''' step runs only if the previous selection returned a positive count. The enabled state of the
    ''' server and database combos is captured first and restored afterwards, so these selections
    ''' leave it unchanged. If the table is not in the dropdown, only the field is selected.
    ''' </summary>
    Private Sub SelectTableAndField(ByVal dbTblFieldGrp As DatabaseTableFieldGroup, ByVal tableName As String, ByVal fieldName As String, ByVal tableAliasName As String)
        Dim theTableDef As SchemaManagement.XmlTableDefinition = dbTblFieldGrp.tblDBGroup.GetDefForTableInDropDown(tableName)
        If Not IsNothing(theTableDef) Then
            Dim prevServerEnabled As Boolean = dbTblFieldGrp.tblDBGroup.cmbServers.Enabled
            Dim prevDatabaseEnabled As Boolean = dbTblFieldGrp.tblDBGroup.cmbDatabase.Enabled
            Dim theConn As BaseClasses.Configuration.DatabaseConnection = theTableDef.Connection
            If dbTblFieldGrp.tblDBGroup.SelectServer(theConn.DatabaseServerDisplayName, True) > 0 Then
                If dbTblFieldGrp.tblDBGroup.SelectDatabase(theConn.DatabaseName, True) > 0 Then
                    If dbTblFieldGrp.tblDBGroup.SelectTable(tableAliasName, True) > 0 OrElse dbTblFieldGrp.tblDBGroup.SelectTable(tableName, True) > 0 Then
                        dbTblFieldGrp.SelectField(fieldName)
                    End If
                End If
            End If
            dbTblFieldGrp.tblDBGroup.cmbServers.Enabled = prevServerEnabled
            dbTblFieldGrp.tblDBGroup.cmbDatabase.Enabled = prevDatabaseEnabled
        Else
            dbTblFieldGrp.SelectField(fieldName)
        End If
    End Sub

    ''' <summary>
    ''' All initialisation that depends on Mode and ClauseID runs here, not in the constructor,
    ''' because those properties are only set after construction.
    ''' </summary>
    Private Sub ProximityEditor_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On_Panel_Wizard_Editor_Load()
    End Sub

    ''' <summary>
    ''' Drops the connection entry so the clause dictionary holds only clause attributes.
    ''' </summary>
    Friend Shared Function RemoveConnectionObjFromCurrentWhereClause(ByVal currentWhereClause As IDictionary) As Boolean
        currentWhereClause.Remove(connectionKey)
    End Function

    ''' <summary>
    ''' A value under connectionKey that is not a DatabaseConnection throws InvalidCastException.
    ''' </summary>
    Friend Shared Function GetConnectionObjFromCurrentWhereClause(ByVal currentWhereClause As IDictionary) As BaseClasses.Configuration.DatabaseConnection
        Return CType(currentWhereClause(connectionKey), BaseClasses.Configuration.DatabaseConnection)
    End Function

    ''' <summary>
    ''' Resolves an alias to its table name with a case-insensitive match over qdef.tableAliases.
    ''' Example: with aliases {"Cust" -&gt; "Customers"}, "cust" returns "Customers", while "Orders"
    ''' has no match and comes back unchanged. A Nothing qdef also returns the alias itself.
    ''' </summary>
    Friend Shared Function GetTableNameFromAlias(ByVal qdef As Cdf.ComponentDefinitionTypes.QueryDefinition, ByVal aliasName As String) As String
        If qdef Is Nothing Then
            Return aliasName
        End If
        Dim tableAliasName As String
        For Each tableAliasName In qdef.tableAliases.Keys
            If BaseClasses.Utils.StringUtils.InvariantLCase(tableAliasName) = BaseClasses.Utils.StringUtils.InvariantLCase(aliasName) Then
                Dim theTableName As String = CStr(qdef.tableAliases.Item(tableAliasName))
                Return theTableName
            End If
        Next
        Return aliasName
    End Function
    Private Sub On_Panel_Wizard_Editor_Load()
        ' IIf returns Object, so the result is converted to Boolean; it is True whenever Mode is
        ' not exactly MODE_EDIT.
        Dim bAddMode As Boolean = IIf(Me.Mode <> MODE_EDIT, True, False)

        Dim theActiveCurrentWhereClause As IDictionary

        ' Guarantees a shared QueryDef before it is cached in _currentQueryDef, so after Load, OK
        ' in add mode appends to this definition rather than building a new one.
        If PageBuilderWizardDialog.Instance.QueryDef Is Nothing Then
            PageBuilderWizardDialog.Instance.QueryDef = New Cdf.ComponentDefinitionTypes.QueryDefinition
        End If

        _currentQueryDef = PageBuilderWizardDialog.Instance.QueryDef

        Dim alreadyBoundTableDefs As New ArrayList
        With PageBuilderWizardDialog.Instance
            If Me.Mode = MODE_EDIT Then
                Me.Text = "Edit Geographic Proximity Clause"
                ' Origin and Radius are the keys SetClauseParameters writes; DirectCast throws if
                ' either stored value is not a String.
                theActiveCurrentWhereClause = _currentQueryDef.GetWhereClause(ClauseID)
                Dim origin As String = DirectCast(theActiveCurrentWhereClause.Item("Origin"), String)
                Dim radius As String = DirectCast(theActiveCurrentWhereClause.Item("Radius"), String)
                txtOriginFormula.Text = origin
                txtRadiusFormula.Text = radius
            Else
                Me.Text = "Add Geographic Proximity Clause"
                ' The add-mode origin defaults to the browser-location formula, which
                ' ValidateSelection later ties to the BrowserLocation option.
                txtOriginFormula.Text = "GetBrowserLocation()"
            End If

        End With
        ' In add mode focus goes to the radius so it can be typed at once; when editing, OK is
        ' focused so Enter accepts the loaded clause.
        If bAddMode Then
            txtRadiusFormula.Focus()
        Else
            btnOK.Focus()
        End If
    End Sub


#Region "Virtual Table Foreign Key Functionality"
    Private _defaultTablename As String
    Friend Property DefaultTablename() As String
        Get
            Return _defaultTablename
        End Get
        Set(ByVal Value As String)
            _defaultTablename = Value
        End Set
    End Property

    Private _allowableLeftTables As ArrayList
    Friend Property AllowableLeftTables() As ArrayList
        Get
            Return _allowableLeftTables
        End Get
        Set(ByVal Value As ArrayList)
            _allowableLeftTables = Value
        End Set
    End Property

    Private _dataSource As String
    Friend Property DataSource() As String
        Get
            Return _dataSource
        End Get
        Set(ByVal Value As String)
            _dataSource = Value
        End Set
    End Property

    Private _dataSourceFields As ArrayList
    Friend Property DataSourceFields() As ArrayList
        Get
            Return _dataSourceFields
        End Get
        Set(ByVal Value As ArrayList)
            _dataSourceFields = Value
        End Set
    End Property

    ''' <summary>
    ''' Fills a WinForms ComboBox with System.Web ListItem objects built from every alias in the
    ''' current query definition. Each item's text is the alias and its value is the table name, and
    ''' the alias equal to _queryName is skipped. _currentQueryDef must already be set by Load,
    ''' because it is used before the argument check. Items are appended without clearing, so a
    ''' second call duplicates them. The item whose alias equals initialTableValue becomes the
    ''' selection.
    ''' </summary>
    Friend Sub PopulateNonVirtualTableList(ByVal initialTableValue As String, ByRef tableDropDownList As ComboBox)
        Dim theTableAliases As IDictionary = _currentQueryDef.GetAllTableAliases()
        If tableDropDownList Is Nothing Then
            Throw New ArgumentNullException("tableDropDownList")
        End If

        tableDropDownList.SuspendLayout()

        Dim theItemList As IDictionaryEnumerator = theTableAliases.GetEnumerator()
        Dim theDictionaryEntry As DictionaryEntry
        Dim theListItem As System.Web.UI.WebControls.ListItem
        While theItemList.MoveNext()
            theDictionaryEntry = CType(theItemList.Current, DictionaryEntry)
            If CStr(theDictionaryEntry.Key) <> _queryName Then
                theListItem = New System.Web.UI.WebControls.ListItem(CStr(theDictionaryEntry.Key), CStr(theDictionaryEntry.Value))
                tableDropDownList.Items.Add(theListItem)
                If CStr(theDictionaryEntry.Key) = initialTableValue Then
                    tableDropDownList.SelectedItem = theListItem
                End If
            End If
        End While

        tableDropDownList.ResumeLayout(False)

    End Sub
#End Region

#Region "Dialog Type Property"

    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
    Friend Enum DialogType
        PanelWizard
        QueryWizard
        PropertiesDialog
    End Enum

    Private _dialogType As DialogType

    Friend Property CurrentDialogType() As DialogType
        Get
            Return _dialogType
        End Get
        Set(ByVal Value As DialogType)
            _dialogType = Value
        End Set
    End Property

#End Region

#Region "Panel Wizard"

    ''' <summary>
    ''' The clause is built from the text boxes, which ValidateSelection has already normalised in
    ''' place.
    ''' </summary>
    Private Sub OK_Click_For_Panel_Wizard()
        If Me.Mode = MODE_ADD Then
            If IsNothing(_currentQueryDef) Then
                CreateNewQueryDefForPanelWizard()
            Else
                AddClauseToQueryDefForPanelWizard()
            End If
        Else
            ReplaceWhereClauseForPanelWizard(_clauseID)
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Setting DialogResult to OK closes the modal form; None keeps it open so the user can correct
    ''' the field that validation focused.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        If ValidateSelection() Then
            OK_Click_For_Panel_Wizard()
            DialogResult = System.Windows.Forms.DialogResult.OK
        Else
            DialogResult = System.Windows.Forms.DialogResult.None
        End If
    End Sub

    ''' <summary>
    ''' Normalises both text boxes in place before checking them: trim, drop one leading "=", then
    ''' any number of leading "+". For example " = ++ 10 " becomes "10" and "=-5" becomes "-5",
    ''' which the negative check then rejects. The checks are textual only and never parse the
    ''' radius as a number. Each failure shows a message, focuses the offending box and returns
    ''' False at once.
    ''' </summary>
    Private Function ValidateSelection() As Boolean
        Dim passesValidation As Boolean = True
        txtOriginFormula.Text = txtOriginFormula.Text.Trim
        txtRadiusFormula.Text = txtRadiusFormula.Text.Trim
        Dim radius As String = txtRadiusFormula.Text
        If radius.StartsWith("=") Then
            radius = radius.Substring(1).Trim
            txtRadiusFormula.Text = radius
        End If
        While radius.StartsWith("+")
            radius = radius.Substring(1).Trim
            txtRadiusFormula.Text = radius
        End While
        If txtRadiusFormula.Text = "" Then
            passesValidation = False
            txtRadiusFormula.Focus()
            MessageBox.Show("The radius has is not fully specified.  Please type a numeric radius or right-click to select a formula.", "Missing or Incorrect Information", MessageBoxButtons.OK)
            Return False
        End If
        If txtOriginFormula.Text = "" Then
            passesValidation = False
            txtOriginFormula.Focus()
            MessageBox.Show("The origin has is not fully specified.  Please right-click to select a formula to retrieve your location string.", "Missing or Incorrect Information", MessageBoxButtons.OK)
            Return False
        End If
        If radius.StartsWith("-") Then
            passesValidation = False
            txtRadiusFormula.Focus()
            MessageBox.Show("The radius cannot be a negative number. Please type a non-negative radius.", "Negative Radius", MessageBoxButtons.OK)
            Return False
        End If
        ' The option is read before the usage test, and an empty default means a missing option is
        ' not treated as disabled.
        Dim browserLocationOptionValue As String = AppInfoSettings.Current().GetOptionString("BrowserLocation", _
            "GeneralAppOptions/Geolocation", "", Cdf.Constants.DeviceSizeEnum.Large)
        ' Both fields are searched case-insensitively; if neither mentions either browser-location
        ' function, no option check is needed.
        If Not txtOriginFormula.Text.ToUpperInvariant.Contains("GETBROWSERLOCATION") AndAlso _
            Not txtOriginFormula.Text.ToUpperInvariant.Contains("CLEARBROWSERLOCATION") AndAlso _
            Not txtRadiusFormula.Text.ToUpperInvariant.Contains("GETBROWSERLOCATION") AndAlso _
            Not txtRadiusFormula.Text.ToUpperInvariant.Contains("CLEARBROWSERLOCATION") Then
            Return True
        End If
        ' Only the exact value "false", in any case, triggers the prompt; accepting it turns the
        ' option on, flags RegenerateAll, saves the settings and resets the build state, while
        ' Cancel fails validation.
        If browserLocationOptionValue.ToLowerInvariant = "false" Then
            If MessageBox.Show("You are attempting to use the GetBrowserLocation() function, " & _
                "which requires enabling the Browser Location Application Generation Option. " & _
                "OK to enable Browser Location?", "Browser Location Disabled", MessageBoxButtons.OKCancel, _
                MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = DialogResult.OK Then
                AppInfoSettings.Current.SetOptionValue("BrowserLocation", True, "GeneralAppOptions/Geolocation", Cdf.Constants.DeviceSizeEnum.Large)
                AppInfoSettings.Current.SetOptionValue("RegenerateAll", "True", Nothing, Cdf.Constants.DeviceSizeEnum.Large)
                AppInfoSettings.Current.SaveAppSettings()
                StateManager.ChangeType = StateManager.BuildStatus.None
            Else
                passesValidation = False
                Return False
            End If
        End If
        Return passesValidation
    End Function

    ''' <summary>
    ''' Strips a single leading "=" after trimming; text already normalised by ValidateSelection
    ''' passes through unchanged, so "=10" and "10" both give "10".
    ''' </summary>
    Private Function FormatFormula(ByVal formula As String) As String
        formula = formula.Trim
        If formula.StartsWith("=") Then
            formula = formula.Substring(1).Trim
        End If
        Return formula
    End Function

    ''' <summary>
    ''' Hashtable.Add throws ArgumentException on a duplicate key, so each caller passes a fresh
    ''' table. With multiple tables the alias is the query name mapped to itself; otherwise it is
    ''' NamingPolicy's alias for the current table mapped to that table name. Either alias is also
    ''' registered on _currentQueryDef.
    ''' </summary>
    Private Sub SetClauseParameters(ByVal clauseAttributes As Hashtable)
        clauseAttributes.Add("Origin", FormatFormula(txtOriginFormula.Text))
        clauseAttributes.Add("Operator", "<=")
        clauseAttributes.Add("Radius", FormatFormula(txtRadiusFormula.Text))
        If PageBuilderWizardDialog.Instance.MultipleTablesUsed Then
            clauseAttributes.Add("TableAlias", PageBuilderWizardDialog.Instance.QueryName)
            _currentQueryDef.AddTableAlias(PageBuilderWizardDialog.Instance.QueryName, PageBuilderWizardDialog.Instance.QueryName)
        Else
            clauseAttributes.Add("TableAlias", NamingPolicy.GetTableAliasName(_currentTableDef.TableName))
            _currentQueryDef.AddTableAlias(NamingPolicy.GetTableAliasName(_currentTableDef.TableName), _currentTableDef.TableName)
        End If
    End Sub

    ''' <summary>
    ''' Builds a query definition holding only this clause, at position 1, and makes it the wizard's
    ''' shared QueryDef.
    ''' </summary>
    Private Sub CreateNewQueryDefForPanelWizard()
        ' create a new clause
        Dim theQueryDef As New Cdf.ComponentDefinitionTypes.QueryDefinition
        Dim clauseAttributes As New Hashtable()
        SetClauseParameters(clauseAttributes)
        theQueryDef.AddWhereClause(1, clauseAttributes)
        PageBuilderWizardDialog.Instance.QueryDef = theQueryDef
    End Sub 'CreateNewQueryDefForPanelWizard

    ''' <summary>
    ''' Appends after the existing clauses: with two where clauses the new one goes to position 3.
    ''' </summary>
    Private Sub AddClauseToQueryDefForPanelWizard()

        Dim clauseAttributes As New Hashtable()

        ' set parameters for the new clause
        SetClauseParameters(clauseAttributes)

        ' determine position
        Dim pos As Integer = _currentQueryDef.whereClauses.Count + 1

        ' add clause
        _currentQueryDef.AddWhereClause(pos, clauseAttributes)
        ' Writes the updated definition back so the wizard sees the new clause.
        PageBuilderWizardDialog.Instance.QueryDef = _currentQueryDef
    End Sub 'AddClauseToQueryDefForPanelWizard

    ''' <summary>
    ''' Replaces the clause's attributes with an empty Hashtable, without reading the text boxes or
    ''' writing the definition back to the wizard.
    ''' </summary>
    Private Sub ReplaceWhereClauseForQueryWizard(ByVal clauseID As Integer)
        Dim clauseAttributes As IDictionary = New Hashtable()
        _currentQueryDef.UpdateWhereClause(clauseID, clauseAttributes)
    End Sub

    ''' <summary>
    ''' Rebuilds every attribute from the text boxes, so the replaced clause keeps nothing from its
    ''' previous attributes.
    ''' </summary>
    Private Sub ReplaceWhereClauseForPanelWizard(ByVal clauseID As Integer)
        Dim clauseAttributes As New Hashtable()
        SetClauseParameters(clauseAttributes)
        _currentQueryDef.UpdateWhereClause(clauseID, clauseAttributes)
        PageBuilderWizardDialog.Instance.QueryDef = _currentQueryDef
    End Sub

    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHelp.Click
        HelpMenuHandler.ShowHelp(Me, "ProximityEditor")
    End Sub

    ''' <summary>
    ''' F1 with no modifier keys triggers the Help button, so both routes share one help topic.
    ''' </summary>
    Private Sub Dialog_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyClass.KeyDown

        If e.KeyData = Keys.F1 AndAlso Not e.Shift AndAlso Not e.Control AndAlso Not e.Alt Then
            Me.btnHelp.PerformClick()
        End If

    End Sub

    Private Sub btnVideo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnVideo.Click
        HelpMenuHandler.ShowVideo("Video:CreatingDataFilter")
    End Sub

    Private Sub lblHelpLink_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblHelpLink.LinkClicked
        HelpMenuHandler.ShowHelp(Me, "OnlineHelp_Part_4_Formula")
    End Sub

    Private Sub lblOrigin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblOrigin.Click

    End Sub
End Class

End Namespace
