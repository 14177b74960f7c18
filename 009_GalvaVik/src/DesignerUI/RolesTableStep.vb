' Lets the user pick the table that holds user roles, plus its role-ID and user-ID columns, inside
' a security wizard. On construction it looks for a linked table already marked as a roles table
' and uses it as the default. Each showing through OnShowRolesTableStep selects a table and the
' two fields. On the first visit these are the configured ones; on later visits they are the last
' ones chosen. It then locks the server and database controls and counts the visit, and that
' counter decides which path later calls take. Picking a table refills the field combos and
' guesses likely fields. OnValidateStep then checks the table, the required fields, linkability
' and the user-ID foreign key, and asks before the configured roles table is replaced.
Imports BaseClasses.Utils.StringUtils
Imports GalvaVik.Designer

Namespace DesignerUI

#Region "Configure Roles"
Partial Friend Class RolesTableStep
  Inherits TSWizards.BaseStep

  ''' <summary>
  ''' Role-ID field captured each time the step is shown; OnValidateStep compares it with
  ''' CurrentRoleIDField to decide whether the pages step must rebuild its roles tree.
  ''' </summary>
  Private _lastRoleIDField As String
  Private _currentRoleIDField As String
  Private _currentUserIDField As String
  Private _currentTable As String
  ''' <summary>
  ''' Incremented at the end of every OnShowRolesTableStep; while it is zero the first-visit path
  ''' selects configured values, and OnValidateStep skips its table and field checks.
  ''' </summary>
  Private _numberOfTimesRolesStepVisited As Integer
  ''' <summary>
  ''' These configured values come from GetCurrentRoleData and stay empty when no roles table
  ''' exists, which also suppresses the reset warning; they are used again to restore the selection
  ''' when the user declines a reset.
  ''' </summary>
  Private _configuredRolesTable As String
  Private _configuredRoleField As String
  Private _configuredUserField As String
  Private _configuredDatabaseConnectionName As String
  ''' <summary>
  ''' Table most recently accepted by cmbRolesTable_SelectedIndexChanged; it decides whether field
  ''' lists are refilled and guessed, and is set to "" when a table selection fails so the next
  ''' valid one counts as new.
  ''' </summary>
  Private _lastRolesTable As String
  ''' <summary>
  ''' Set once the user answers Yes to the reset warning, so later validations do not ask again.
  ''' </summary>
  Private _ignoreWarningMessage As Boolean = False

  Friend Property CurrentRoleIDField As String
    Get
      Return _currentRoleIDField
    End Get
    Set(value As String)
      _currentRoleIDField = value
    End Set
  End Property

  Friend Property CurrentUserIDField As String
    Get
      Return _currentUserIDField
    End Get
    Set(value As String)
      _currentUserIDField = value
    End Set
  End Property

  Friend Property CurrentTable As String
    Get
      Return _currentTable
    End Get
    Set(value As String)
      _currentTable = value
    End Set
  End Property

  ''' <summary>
  ''' Returns True only while the visit counter is zero, which includes the whole first
  ''' OnShowRolesTableStep because the counter is bumped as its last step.
  ''' </summary>
  Private Function IsRolesStepVisitedForFirstTime() As Boolean
    If _numberOfTimesRolesStepVisited > 0 Then
      Return False
    End If
    Return True
  End Function

  Friend ReadOnly Property NumberOfTimesRolesStepVisited As Integer
    Get
      Return _numberOfTimesRolesStepVisited
    End Get
  End Property

  Friend ReadOnly Property LastRolesTable() As String
    Get
      Return _lastRolesTable
    End Get
  End Property

  '''
  ''' Specifies who's likely to be the Role ID Database Column.
  '''
  Friend ReadOnly Property RoleIDField() As String
    Get
      ' The selected item must be a ListItem for this cast; with nothing selected, e.g. after
      ' ClearFieldSelection, the value stored in _currentRoleIDField is returned instead.
      If cmbRoleIDField.SelectedItem IsNot Nothing Then
        Return (DirectCast(cmbRoleIDField.SelectedItem, System.Web.UI.WebControls.ListItem)).Value
      Else
        Return _currentRoleIDField
      End If
    End Get
  End Property

  '''
  ''' Specifies who's likely to be the UserID Database Column.
  '''
  Friend ReadOnly Property UserIDField() As String
    Get
      ' Same fallback as RoleIDField, using _currentUserIDField when the user combo has no
      ' selection.
      If cmbUserIDField.SelectedItem IsNot Nothing Then
        Return (DirectCast(cmbUserIDField.SelectedItem, System.Web.UI.WebControls.ListItem)).Value
      Else
        Return _currentUserIDField
      End If
    End Get
  End Property

  '''
  ''' Specifies the selected database server and database
  '''
  Private _dbConn As BaseClasses.Configuration.DatabaseConnection
  Friend Property RoleTableDBConnection() As BaseClasses.Configuration.DatabaseConnection
    Get

      ' The getter reads the connection from the Info of the selected database item, returning
      ' Nothing when no database is selected.
      If IsNothing(Me.tblDBGroup.cmbDatabase.SelectedItem) Then
        Return Nothing
      End If
      Return DirectCast(DirectCast(Me.tblDBGroup.cmbDatabase.SelectedItem, RichListItem).Info, BaseClasses.Configuration.DatabaseConnection)

    End Get
    Set(ByVal value As BaseClasses.Configuration.DatabaseConnection)
      _dbConn = value
    End Set
  End Property

  Friend Sub New()
    MyBase.New()
    InitializeComponent()
    InitializeInfoTips()
    ' Runs before CustomizeTableDatabaseGroup attaches the table handler, so selections made while
    ' loading configured data do not reach cmbRolesTable_SelectedIndexChanged through the event;
    ' SelectTable may still call it directly.
    GetCurrentRoleData()
    ' Keeps the counter at zero after loading, so the first OnShowRolesTableStep takes the
    ' first-visit path.
    _numberOfTimesRolesStepVisited = 0

    CustomizeTableDatabaseGroup()

    CustomizeTblDBGrpUI()
  End Sub

  Private Sub InitializeInfoTips()

    Me.usrInfoTipRoleID.AutomaticDelay = 500
    Me.usrInfoTipRoleID.AutoPopDelay = 5000
    Me.usrInfoTipRoleID.InfoText = "This is an Id field that uniquely identifies a role."
    Me.usrInfoTipRoleID.InitialDelay = 500
    ' The two tips sit at x 340, one row apart (y 150 and 175), beside the role-ID and user-ID
    ' combos.
    Me.usrInfoTipRoleID.Location = New System.Drawing.Point(340, 150)
    Me.usrInfoTipRoleID.Name = "usrInfoTipRoleID"
    Me.usrInfoTipRoleID.Size = New System.Drawing.Size(16, 16)
    Me.usrInfoTipRoleID.TabIndex = 4
    Me.usrInfoTipRoleID.TabStop = False
    '
    'usrInfoTipUserID

    Me.usrInfoTipUserID.AutomaticDelay = 500
    Me.usrInfoTipUserID.AutoPopDelay = 5000
    Me.usrInfoTipUserID.InfoText = "This is a user Id field that is used to join with the User table."
    Me.usrInfoTipUserID.InitialDelay = 500
    Me.usrInfoTipUserID.Location = New System.Drawing.Point(340, 175)
    Me.usrInfoTipUserID.Name = "usrInfoTipUserID"
    Me.usrInfoTipUserID.Size = New System.Drawing.Size(16, 16)
    Me.usrInfoTipUserID.TabIndex = 7
    Me.usrInfoTipUserID.TabStop = False

    Me.Controls.Add(Me.usrInfoTipUserID)
    Me.Controls.Add(Me.usrInfoTipRoleID)
    ' Child index 0 puts each tip at the front of the z-order so other controls added by
    ' InitializeComponent do not cover it.
    Me.Controls.SetChildIndex(Me.usrInfoTipUserID, 0)
    Me.Controls.SetChildIndex(Me.usrInfoTipRoleID, 0)

    ' Hide the Add Server button.
    Me.tblDBGroup.AddSvrDlg = Nothing

  End Sub

#Region "Process Current DB Data"

  Private Sub GetCurrentRoleData()
    Dim tables As List(Of GalvaVik.Designer.SchemaManagement.XmlTableDefinition) = ApplicationFunctions.GetLinkedNonVirtualTables(True)
    Dim tableDef As GalvaVik.Designer.SchemaManagement.XmlTableDefinition
    Dim databaseName As String
    Dim serverName As String = ""
    Dim tableName As String = ""
    databaseName = ""
    Dim def As Definition

    ' Every matching table overwrites the configured values, so if several tables are flagged as
    ' roles tables the last one in the list wins.
    For i As Integer = 0 To tables.Count - 1
      tableDef = tables(i)
      If tableDef IsNot Nothing AndAlso tableDef.Connection IsNot Nothing Then
        serverName = tableDef.Connection.DatabaseServerDisplayName
        tableName = tableDef.TableName
        databaseName = tableDef.Connection.DatabaseName
        def = tableDef.aw
        ' Only user-type tables flagged as role tables count; their role and user fields become
        ' both the configured and the current values before the table group and combos are
        ' selected.
        If Definition.isUserType(tableDef.Type) AndAlso def.GetIsRoleTable() Then
          tblDBGroup.SetLastTable(tableName)
          tblDBGroup.SetLastDatabase(databaseName)
          tblDBGroup.SetLastServer(serverName)
          _configuredRolesTable = tableName
          _configuredRoleField = def.GetRoleRoleIDField()
          _configuredUserField = def.GetRoleUserIDField()
          _configuredDatabaseConnectionName = tableDef.Connection.ConnectionName
          _currentRoleIDField = _configuredRoleField
          _currentUserIDField = _configuredUserField
          _currentTable = _configuredRolesTable
          InitializeTableDatabaseGroup()
          SelectCurrentRoleID()
          SelectCurrentUserID()
        End If
      End If
    Next
  End Sub

  Private Sub PopulateFieldLists(ByVal fieldList As ArrayList)
    ' A combo is refilled only when it is empty or the selected table differs from
    ' _lastRolesTable, so choosing the same table again keeps the existing list and selection.
    If cmbUserIDField.Items.Count = 0 OrElse DirectCast(tblDBGroup.cmbTable.SelectedItem, RichListItem).Value <> _lastRolesTable Then
      RoleBasedSecurityWizardUtils.PopulateFieldList(fieldList, cmbUserIDField, True, False)
      ' The remembered field is restored only when the table equals _lastRolesTable ignoring case,
      ' so a newly chosen table starts from the guesses made in
      ' cmbRolesTable_SelectedIndexChanged.
      If _currentUserIDField <> "" AndAlso InvariantUCase(DirectCast(tblDBGroup.cmbTable.SelectedItem, RichListItem).Value).Equals(InvariantUCase(_lastRolesTable)) Then
        cmbUserIDField.SelectedIndex = cmbUserIDField.FindStringExact(_currentUserIDField)
      End If
    End If

    If cmbRoleIDField.Items.Count = 0 OrElse DirectCast(tblDBGroup.cmbTable.SelectedItem, RichListItem).Value <> _lastRolesTable Then
      RoleBasedSecurityWizardUtils.PopulateFieldList(fieldList, cmbRoleIDField, True, False)
      If _currentRoleIDField <> "" AndAlso InvariantUCase(DirectCast(tblDBGroup.cmbTable.SelectedItem, RichListItem).Value).Equals(InvariantUCase(_lastRolesTable)) Then
        cmbRoleIDField.SelectedIndex = cmbRoleIDField.FindStringExact(_currentRoleIDField)
      End If
    End If

    ' When the roles table is the user table itself no separate user-ID join column is needed, so
    ' that combo is hidden; OnValidateStep likewise skips the user-ID requirement in this case.
    Dim securityWiz As SecurityWizard = CType(Wizard, SecurityWizard)
    If securityWiz.UserTableUniqueName = DirectCast(tblDBGroup.cmbTable.SelectedItem, RichListItem).Value Then
      lblUserIDField.Visible = False
      cmbUserIDField.Visible = False
      usrInfoTipUserID.Visible = False
      lblInstructions.Text = "Select the field that identifies roles in the User Roles table."
    Else
      lblUserIDField.Visible = True
      cmbUserIDField.Visible = True
      usrInfoTipUserID.Visible = True
      lblInstructions.Text = "Select the fields that identify roles and users in the User Roles table."
    End If
  End Sub

#End Region

#Region "Table Database Group"

  Private Sub CustomizeTableDatabaseGroup()
    ' These handlers are attached in code, unlike the field combos, which use Handles clauses.
    AddHandler tblDBGroup.cmbTable.SelectedIndexChanged, AddressOf cmbRolesTable_SelectedIndexChanged
    AddHandler tblDBGroup.cmbDatabase.SelectedIndexChanged, AddressOf cmbRolesDatabase_SelectedIndexChanged
    AddHandler tblDBGroup.cmbServers.SelectedIndexChanged, AddressOf cmbRolesServer_SelectedIndexChanged

  End Sub

  ''' <summary>
  ''' Sets the table info tip text and lets the database and table labels use access-key mnemonics.
  ''' </summary>
  Private Sub CustomizeTblDBGrpUI()
    Dim server_error, db_error, table_info As String
    server_error = "User table and roles table must be in the same server."
    db_error = "User table and roles table must be in the same database."


    table_info = "Select the table that contains your list of roles."
    Me.tblDBGroup.InfoTipTable.InfoText = table_info

    Me.tblDBGroup.lblDatabase.UseMnemonic = True
    Me.tblDBGroup.lblTable.UseMnemonic = True


  End Sub

  Private Sub cmbRolesDatabase_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    tblDBGroup.On_CmbDatabase_SelectedIndexChanged(False)
  End Sub

  Private Sub cmbRolesServer_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    tblDBGroup.OnCmbServer_SelectedIndexChanged()
  End Sub

  Private Sub InitializeTableDatabaseGroup()

    SelectCurrentServerAndDatabase()

    'First time the user is visiting this step, we should show the configured table as the default. 
    'Otherwise, we should show the last selection
    'This is to support navigation like from this step (user selects a table), next (reach user table step), back button in user table step,
    'back button button click in this step again. As the standard behavior, we should show the last roles table that user selects for security wizard
    Dim current As RichListItem
    Dim roleTableToSelect As String = ""

    ' On the first visit the configured roles table is selected; on later visits the last table
    ' the user chose is selected.
    If IsRolesStepVisitedForFirstTime() Then
      roleTableToSelect = _configuredRolesTable
    Else
      roleTableToSelect = _lastRolesTable
    End If

    current = DirectCast(tblDBGroup.cmbTable.SelectedItem, RichListItem)

    ' Nothing is selected when the table combo has no current item; an empty target, such as no
    ' configured roles table on the first visit, falls back to the placeholder entry.
    If Not IsNothing(current) AndAlso roleTableToSelect <> "" Then
      SelectTable(roleTableToSelect)
    ElseIf Not IsNothing(current) Then
      'select <Please select>.
      SelectTable("<Please select a table>")
    End If

  End Sub

  ''' <summary>
  ''' Locks server, database and More, so the roles table can only come from the database chosen in
  ''' the user table step.
  ''' </summary>
  Private Function EnableOrDisableControlsInTblDBGroup() As Boolean

    'In Roles step, disable the Server, Database dropdwown and TableGroup fields
    Me.tblDBGroup.cmbServers.Enabled = False
    Me.tblDBGroup.cmbDatabase.Enabled = False
    Me.tblDBGroup.btnMore.Enabled = False

  End Function

  Private _previousSelectedDatabaseInUserTableStep As RichListItem
  Private _selectedDatabaseInUserTableStep As RichListItem

  Friend Property PreviousDatabaseInUserTableStep As RichListItem
    Get
      Return _previousSelectedDatabaseInUserTableStep
    End Get
    Set(value As RichListItem)
      _previousSelectedDatabaseInUserTableStep = value
    End Set
  End Property

  Friend Property SelectedDatabaseInUserTableStep As RichListItem
    Get
      Return _selectedDatabaseInUserTableStep
    End Get
    Set(value As RichListItem)
      ' Each assignment shifts the old value into the previous slot: setting A and then B leaves
      ' previous A and current B, which SelectCurrentServerAndDatabase compares.
      _previousSelectedDatabaseInUserTableStep = _selectedDatabaseInUserTableStep
      _selectedDatabaseInUserTableStep = value
    End Set
  End Property

  Private Function SelectCurrentServerAndDatabase() As Boolean
    Dim currentSelectedDatabase As RichListItem = SelectedDatabaseInUserTableStep
    Dim previousSelectedDatabase As RichListItem = PreviousDatabaseInUserTableStep
    ' Server and database items are added and selected only when the user-table database is set
    ' and differs (case-insensitive Value) from the previous one. For example, previous "Sales"
    ' and current "SALES" adds nothing. The function returns True in every case.
    If Not IsNothing(currentSelectedDatabase) Then
      If IsNothing(previousSelectedDatabase) _
        OrElse InvariantUCase(previousSelectedDatabase.Value).Equals(InvariantUCase(currentSelectedDatabase.Value)) = False Then
        Dim newDBConn = DirectCast(currentSelectedDatabase.Info, BaseClasses.Configuration.DatabaseConnection)
        Dim newServer = New RichListItem(newDBConn.DatabaseServerDisplayName, newDBConn.DatabaseServer, newDBConn)
        Dim newDb = New RichListItem(newDBConn.DatabaseName, newDBConn.DatabaseName, newDBConn)
        tblDBGroup.cmbServers.Items.Add(newServer)
        tblDBGroup.SelectServer(newServer.Text, False)

        tblDBGroup.cmbDatabase.Items.Add(newDb)
        tblDBGroup.SelectDatabase(newDb.Text, True)
      End If
    Else
      'Do nothing. We are in role step, so currentSelectedDatabase in user table setp does not
      'make any sense
    End If

    Return True
  End Function

  'This function uses the given table string to update the key fields.
  Private Function SelectTable(ByVal tableName As String) As Integer

    ' The left operand is read before tblDBGroup.SelectTable runs, so the handler is invoked
    ' directly only when the returned value equals the index from before the call, as when
    ' re-selecting the table already shown, where a change event would not fire.
    If tblDBGroup.cmbTable.SelectedIndex = tblDBGroup.SelectTable(tableName, False) Then
      Me.cmbRolesTable_SelectedIndexChanged(New Object, New System.EventArgs)
    End If

  End Function

#End Region

  Private Sub EnableFieldSelection(ByVal enabled As Boolean)
    cmbRoleIDField.Enabled = enabled
    cmbUserIDField.Enabled = enabled
  End Sub

  Private Sub ClearFieldSelection()
    cmbRoleIDField.Items.Clear()
    cmbUserIDField.Items.Clear()
  End Sub

  Private Sub cmbRolesTable_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    Me.Cursor = Cursors.WaitCursor
    ' On success the fields are refilled, and likely fields are guessed only for a table other
    ' than _lastRolesTable; returning to the same table keeps the user's field choices.
    If tblDBGroup.OnCmbTable_SelectedIndexChanged(True) Then
      errProvider.SetError(tblDBGroup.cmbTable, "")
      EnableFieldSelection(True)
      PopulateFieldLists(tblDBGroup.Fields)
      If DirectCast(tblDBGroup.cmbTable.SelectedItem, RichListItem).Value <> _lastRolesTable Then
        RoleBasedSecurityWizardUtils.FindLikelyRoleIDField(cmbRoleIDField, tblDBGroup.cmbTable.SelectedItem.ToString())
        RoleBasedSecurityWizardUtils.FindLikelyUserIDField(cmbUserIDField, tblDBGroup.cmbTable.SelectedItem.ToString())
        _lastRolesTable = DirectCast(tblDBGroup.cmbTable.SelectedItem, RichListItem).Value
      End If
    Else
      ' Clearing _lastRolesTable makes the next successful selection count as a new table, so its
      ' fields are refilled and guessed.
      _lastRolesTable = ""
      ClearFieldSelection()
      EnableFieldSelection(False)
    End If
    Me.Cursor = Cursors.Default
  End Sub

  Private Sub cmbRoleIDField_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbRoleIDField.SelectedIndexChanged
    errProvider.SetError(cmbRoleIDField, "")
    ' Stores the chosen text so later visits can restore it through SelectCurrentRoleID and
    ' PopulateFieldLists.
    CurrentRoleIDField = cmbRoleIDField.Text
  End Sub

  Private Sub cmbUserIDField_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbUserIDField.SelectedIndexChanged
    errProvider.SetError(cmbUserIDField, "")
    CurrentUserIDField = cmbUserIDField.Text
  End Sub

  Friend Function LinkTableIfNecessary() As Boolean
    ' Returns True without linking when the table is already linked; otherwise the result of
    ' LinkNewServer(False) is returned.
    If tblDBGroup.IsSelectedTableLinked Then
      Return True
    End If
    Return tblDBGroup.LinkNewServer(False)
  End Function

  Private Property IgnoreWarningMessage As Boolean
    Get
      Return _ignoreWarningMessage
    End Get
    Set(value As Boolean)
      _ignoreWarningMessage = value
    End Set
  End Property

  Public Overrides Sub OnValidateStep(ByVal e As System.ComponentModel.CancelEventArgs)
    Dim hasMissingFields As Boolean = False
    errProvider.SetError(tblDBGroup.cmbTable, "")
    errProvider.SetError(cmbRoleIDField, "")
    errProvider.SetError(cmbUserIDField, "")

    ' The full checks run only after the step has been shown at least once; with a zero count only
    ' the foreign-key check runs, and only when a configured roles table exists.
    If _numberOfTimesRolesStepVisited > 0 Then
      ' A real table is selected only when the selection is not the placeholder text, compared
      ' ignoring case.
      If Not IsNothing(tblDBGroup.cmbTable.SelectedItem) AndAlso Not InvariantUCase(DirectCast(tblDBGroup.cmbTable.SelectedItem, RichListItem).Text).Equals(InvariantUCase("<Please select a table>")) Then
        Dim errorMessage As String
        Dim dbConn As BaseClasses.Configuration.DatabaseConnection
        Dim selectedTable As RichListItem = DirectCast(tblDBGroup.cmbTable.SelectedItem, RichListItem)
        dbConn = DirectCast(selectedTable.Info, BaseClasses.Configuration.DatabaseConnection)
        errorMessage = ""
        ' IsTableValid fills errorMessage, which is shown on the table combo through the error
        ' provider.
        If Not ApplicationFunctions.IsTableValid(selectedTable.Text, dbConn, errorMessage) Then
          errProvider.SetError(tblDBGroup.cmbTable, errorMessage)
          hasMissingFields = True
        End If

        If cmbRoleIDField.Text = "" Then
          errProvider.SetError(cmbRoleIDField, "Please select a value.")
          hasMissingFields = True
        End If

        Dim securityWiz As SecurityWizard = CType(Wizard, SecurityWizard)
        ' The user-ID field is required only when the roles table is not the user table, matching
        ' the hidden combo in PopulateFieldLists.
        If securityWiz.UserTableUniqueName <> tblDBGroup.CurrentTable AndAlso cmbUserIDField.Text = "" Then
          errProvider.SetError(cmbUserIDField, "Please select a value.")
          hasMissingFields = True
        End If

        ' All missing fields are flagged first, so one message box covers every error.
        If hasMissingFields Then
          MessageBox.Show("Please select values for all fields in Roles step.", "Missing Fields", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
          e.Cancel = True
        End If

        ' Linkability and then the foreign key are checked only while nothing has cancelled, so at
        ' most one more dialog appears.
        If Not e.Cancel Then
          ValidateRoleTableLinkable(e)
        End If

        If Not e.Cancel Then
          ValidateUserIdFK(e)
        End If
      ElseIf IsNothing(tblDBGroup.cmbTable.SelectedItem) OrElse InvariantUCase(DirectCast(tblDBGroup.cmbTable.SelectedItem, RichListItem).Text).Equals(InvariantUCase("<Please select a table>")) Then
        errProvider.SetError(tblDBGroup.cmbTable, "Please select a value.")
        hasMissingFields = True
        MessageBox.Show("Please select a table in Roles step.", "Missing Fields", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        e.Cancel = True
      End If
      ' Replacing an existing configured roles table, compared ignoring case, needs confirmation;
      ' answering No cancels and restores the configured table and fields, while Yes is remembered
      ' for the rest of the wizard.
      If Not e.Cancel AndAlso _configuredRolesTable <> "" AndAlso Not IsNothing(tblDBGroup.cmbTable.SelectedItem) AndAlso Not InvariantUCase(DirectCast(tblDBGroup.cmbTable.SelectedItem, RichListItem).Value).Equals(InvariantUCase(_configuredRolesTable)) Then
        If _configuredRolesTable <> "" AndAlso Not IgnoreWarningMessage Then
          Dim warningMessage As String = "Do you wish to reset the Roles table?" & vbCrLf & vbCrLf & "Note: Some controls may have security set at the individual control level and resetting the Roles table will cause them to work improperly.  Please use the Properties dialog to reset security for these controls individually."
          If MessageBox.Show(warningMessage, "Warning", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) <> DialogResult.Yes Then
            e.Cancel = True
            tblDBGroup.SelectTable(_configuredRolesTable, False)
            ' Fields are restored only in combos that are visible and enabled, matching the rule
            ' used by SelectCurrentRoleID.
            If cmbRoleIDField.Visible AndAlso cmbRoleIDField.Enabled Then
              cmbRoleIDField.SelectedIndex = cmbRoleIDField.FindStringExact(_configuredRoleField)
            End If
            If cmbUserIDField.Visible AndAlso cmbUserIDField.Enabled Then
              cmbUserIDField.SelectedIndex = cmbUserIDField.FindStringExact(_configuredUserField)
            End If
          Else
            IgnoreWarningMessage = True
          End If
        End If
      End If
    ElseIf _configuredRolesTable <> "" AndAlso Not e.Cancel Then
      ValidateUserIdFK(e)
    End If

    If Not e.Cancel Then
      ' A change of role field or table since the step was shown makes the pages step ("Step3")
      ' rebuild its roles tree.
      If CurrentRoleIDField <> _lastRoleIDField OrElse CurrentTable <> _lastRolesTable Then
        Dim securityWiz As SecurityWizard = CType(Wizard, SecurityWizard)
        Dim pagesStep As PagesSecurityStep = CType(securityWiz.GetStep("Step3"), PagesSecurityStep)
        pagesStep.ForceInitializeOfRolesTree = True
      End If
    End If
  End Sub

  Private Sub ValidateUserIdFK(ByVal e As System.ComponentModel.CancelEventArgs)
    Dim columnNode As System.Xml.XmlNode
    Dim def As Definition
    Dim selectedTable As RichListItem
    Dim tableDef As GalvaVik.Designer.SchemaManagement.XmlTableDefinition = Nothing
    Dim userIdFieldName As String
    Dim securityWiz As SecurityWizard = CType(Wizard, SecurityWizard)
    userIdFieldName = securityWiz.UserIDField
    selectedTable = DirectCast(tblDBGroup.cmbTable.SelectedItem, RichListItem)
    Dim dbConn As BaseClasses.Configuration.DatabaseConnection
    Dim displayName, columnNum As String
    Dim fkFound As Boolean
    Dim fks As System.Xml.XmlNodeList
    Dim fk As System.Xml.XmlElement
    Dim fkColumn, fkName, fkTable, sourceXml As String

    ' The definition comes from source XML for a linked table, is built from the selected
    ' connection for an unlinked one, or falls back to the configured roles table when nothing is
    ' selected.
    If selectedTable IsNot Nothing Then
      If tblDBGroup.IsSelectedTableLinked Then
        sourceXml = ""
        ApplicationFunctions.GetSourceXML(tblDBGroup.CurrentTable, tableDef, sourceXml)
      Else
        dbConn = DirectCast(selectedTable.Info, BaseClasses.Configuration.DatabaseConnection)
        tableDef = ApplicationFunctions.GetTableDefinitionForNonLinkedTable(tblDBGroup.CurrentTable, dbConn, False)
      End If
    ElseIf _configuredRolesTable <> "" Then
      tableDef = ApplicationFunctions.GetTableDefinition(_configuredRolesTable, _configuredDatabaseConnectionName, False)
    End If

    def = tableDef.aw
    For Each columnNode In def.ColumnDefinition.ChildNodes
      columnNum = columnNode.Attributes("ColumnNum").Value
      displayName = def.GetValue(columnNum, Definition.columnTags.DISPLAY_NAME)
      fkFound = False
      ' Only columns whose display name equals UserIDField are checked, and only when the roles
      ' table is not the user table; each failing column shows its own message.
      If displayName = UserIDField AndAlso tblDBGroup.CurrentTable <> securityWiz.UserTableUniqueName Then
        fks = def.GetColumnFks(CInt(columnNum))
        If fks IsNot Nothing Then
          For Each fk In fks
            fkName = ""
            If fk("columnFKName") IsNot Nothing Then
              fkName = fk("columnFKName").InnerText
            End If
            fkTable = ""
            If fk("columnFKTable") IsNot Nothing Then
              fkTable = fk("columnFKTable").InnerText
            End If
            fkColumn = fk("columnFKColumn").InnerText
            If fk("columnFKColumn") IsNot Nothing Then
              fkColumn = fk("columnFKColumn").InnerText
            End If
            ' A key counts only if it points at the wizard's user table and at the user-ID column
            ' chosen in the wizard.
            If fkTable = securityWiz.UserTable AndAlso fkColumn = userIdFieldName Then
              fkFound = True
            End If
          Next
        End If

        If Not fkFound Then
          e.Cancel = True
          MessageBox.Show("The required foreign key relationship between fields " & _
            TableNamingManager.GetFieldDisplayText(securityWiz.UserTableUniqueName, userIdFieldName) & _
            " and " & _
            TableNamingManager.GetFieldDisplayText(tblDBGroup.CurrentTable, UserIDField) & _
            " is missing." & vbCrLf & "Please check your database schema, add a virtual foreign key between the two fields, or select another table.", _
            "Missing Fields", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
        End If
      End If
    Next
  End Sub

  Private Sub ValidateRoleTableLinkable(ByVal e As System.ComponentModel.CancelEventArgs)
    ' An already linked table needs no check; otherwise IsTableLinkable reports the reason shown
    ' in the message.
    If tblDBGroup.IsSelectedTableLinked Then
      Return
    End If

    Dim dbConn As BaseClasses.Configuration.DatabaseConnection
    Dim errorMessage As String = Nothing
    Dim isLinkable As Boolean
    Dim selectedTable As RichListItem = DirectCast(tblDBGroup.cmbTable.SelectedItem, RichListItem)
    dbConn = DirectCast(selectedTable.Info, BaseClasses.Configuration.DatabaseConnection)
    isLinkable = TableProperties.TabUtils.IsTableLinkable(tblDBGroup.CurrentTable, dbConn, errorMessage)
    If Not isLinkable Then
      e.Cancel = True
      MessageBox.Show("The role table cannot be linked due to the following error: " & errorMessage & ".", "Table cannot be linked", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
    End If
  End Sub

  Private Sub SelectCurrentRoleID()
    ' Skipped for a hidden, disabled or empty combo. FindStringExact returns -1 when the name is
    ' absent, which leaves no item selected, so a configured field missing from a new table ends
    ' up unselected.
    If cmbRoleIDField.Visible AndAlso cmbRoleIDField.Enabled AndAlso cmbRoleIDField.Items.Count > 0 Then
      If IsRolesStepVisitedForFirstTime() Then
        cmbRoleIDField.SelectedIndex = cmbRoleIDField.FindStringExact(_configuredRoleField)
      Else
        cmbRoleIDField.SelectedIndex = cmbRoleIDField.FindStringExact(_currentRoleIDField)
      End If
    End If
  End Sub

  Private Sub SelectCurrentUserID()
    If cmbUserIDField.Visible AndAlso cmbUserIDField.Enabled AndAlso cmbUserIDField.Items.Count > 0 Then
      If IsRolesStepVisitedForFirstTime() Then
        cmbUserIDField.SelectedIndex = cmbUserIDField.FindStringExact(_configuredUserField)
      Else
        cmbUserIDField.SelectedIndex = cmbUserIDField.FindStringExact(_currentUserIDField)
      End If
    End If
  End Sub

  Private Function PaidAVisitToRolesStep() As Object
    ' Called last in OnShowRolesTableStep, so the first-visit checks made earlier in that call
    ' still see zero.
    _numberOfTimesRolesStepVisited += 1
  End Function

  Friend Sub OnShowRolesTableStep()
    ' The table is selected first because its handler may refill the field combos before the
    ' fields are chosen.
    InitializeTableDatabaseGroup()
    SelectCurrentRoleID()
    ' Snapshot taken after the role field is restored, so OnValidateStep only detects changes the
    ' user makes while on the step.
    _lastRoleIDField = CurrentRoleIDField
    SelectCurrentUserID()
    EnableOrDisableControlsInTblDBGroup()
    tblDBGroup.cmbTable.Focus()
    PaidAVisitToRolesStep()
  End Sub

End Class
#End Region

End Namespace
