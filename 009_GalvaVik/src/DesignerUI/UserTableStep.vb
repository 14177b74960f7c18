' A wizard step where the user picks the server, database and table that hold user accounts, and
' then the columns for user name, password, user ID and email. On construction it wires the
' embedded tblDBGroup combos to this step's handlers and fills the server list. It then restores
' any user table already linked in the schema by selecting its server, then its database, then its
' table. Each server or database change clears and disables the four field combos, and a
' successful table selection refills them from tblDBGroup.Fields. OnValidateStep requires a valid
' table and three of the fields before the wizard may move on.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports GalvaVik.Designer
Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.DesignerUI.Main

Namespace DesignerUI
''' <summary>
''' The step is shown inside a TSWizards wizard. It reads and writes the shared schema manager
''' through tblDBGroup and SchemaManagement.Common.SchemaMgr.
''' </summary>
Friend Class UserTableStep

    Inherits TSWizards.BaseStep

    ' Internal vars containing most recent User field info
    Private _currentUserIDField As String = ""
    ''' <summary>
    ''' These values are set only by GetCurrentUserData, from a user table already linked in the
    ''' schema. They stay empty when no such table exists. OnValidateStep compares the email value
    ''' against the live combo to decide whether a rebuild is needed.
    ''' </summary>
    Private _currentEmailField As String = ""
    Private _currentPasswordField As String = ""
    Private _currentUserNameField As String = ""

    Friend ReadOnly Property CurrentUserIDField() As String
        Get
            Return _currentUserIDField
        End Get
    End Property
    Friend ReadOnly Property CurrenEmailField() As String
        Get
            Return _currentEmailField
        End Get
    End Property
    Friend ReadOnly Property CurrentUserPasswordField() As String
        Get
            Return _currentPasswordField
        End Get
    End Property
    Friend ReadOnly Property CurrentUserNameField() As String
        Get
            Return _currentUserNameField
        End Get
    End Property

    ' Current User field selection in user interface
    Friend ReadOnly Property UserIDField() As String
        Get
            ' The selected item must be a System.Web.UI.WebControls.ListItem, as filled by
            ' RoleBasedSecurityWizardUtils.PopulateFieldList, or the cast throws. With nothing
            ' selected, the value loaded from the linked table is returned instead, so callers
            ' still get the previous field.
            If Me.cmbUserIDField.SelectedItem IsNot Nothing Then
                Return (CType(Me.cmbUserIDField.SelectedItem, System.Web.UI.WebControls.ListItem)).Value
            Else
                Return _currentUserIDField
            End If
        End Get
    End Property
    Friend ReadOnly Property EmailField() As String
        Get
            If Me.cmbEmailField.SelectedItem IsNot Nothing Then
                Return (CType(Me.cmbEmailField.SelectedItem, System.Web.UI.WebControls.ListItem)).Value
            Else
                Return _currentEmailField
            End If
        End Get
    End Property
    Friend ReadOnly Property UserPasswordField() As String
        Get
            If Me.cmbPasswordField.SelectedItem IsNot Nothing Then
                Return (CType(Me.cmbPasswordField.SelectedItem, System.Web.UI.WebControls.ListItem)).Value
            Else
                Return _currentPasswordField
            End If
        End Get
    End Property
    Friend ReadOnly Property UserNameField() As String
        Get
            If Me.cmbUserNameField.SelectedItem IsNot Nothing Then
                Return (CType(Me.cmbUserNameField.SelectedItem, System.Web.UI.WebControls.ListItem)).Value
            Else
                Return _currentUserNameField
            End If
        End Get
    End Property

    ''' <summary>
    ''' Order matters here. Controls must exist before the info tips and the table group are
    ''' configured. Handlers are attached before the server list is filled. The linked-table restore
    ''' runs last because it selects entries from that filled list.
    ''' </summary>
    Friend Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        lblWarning.Text = "Note: Not all database field types may be selected"
        lblWarning.Text += ControlChars.NewLine & "as User Name, Password and Email fields."

        'Instantiate InfoTip controls
        InitializeInfoTips()
        CustomizeTableDatabaseGroup()
        PopulateTableDatabaseGroup()
        GetCurrentUserData()
    End Sub

    ''' <summary>
    ''' Places four info icons in a column at x 340, 24 pixels apart (y 149, 173, 197, 221), each
    ''' next to its field combo. They are kept out of the tab order so keyboard focus moves only
    ''' between the inputs.
    ''' </summary>
    Private Sub InitializeInfoTips()
        usrInfoTipUserName.AutomaticDelay = CType(500, Short)
        usrInfoTipUserName.AutoPopDelay = CType(5000, Short)
        usrInfoTipUserName.InfoText = "Corresponds to the unique User Name entered on the Sign In page." & ControlChars.NewLine & _
                                      "Note: some table schemas may store the User ID and/or User Name in the same field."
        usrInfoTipUserName.InitialDelay = CType(500, Short)
        usrInfoTipUserName.Location = New System.Drawing.Point(340, 149)
        usrInfoTipUserName.Name = "usrInfoTipUserName"
        usrInfoTipUserName.Size = New System.Drawing.Size(16, 16)
        usrInfoTipUserName.TabIndex = 4
        usrInfoTipUserName.TabStop = False

        usrInfoTipPassword.AutomaticDelay = CType(500, Short)
        usrInfoTipPassword.AutoPopDelay = CType(5000, Short)
        usrInfoTipPassword.InfoText = "Corresponds to the Password entered on the Sign In page."
        usrInfoTipPassword.InitialDelay = CType(500, Short)
        usrInfoTipPassword.Location = New System.Drawing.Point(340, 173)
        usrInfoTipPassword.Name = "usrInfoTipPassword"
        usrInfoTipPassword.Size = New System.Drawing.Size(16, 16)
        usrInfoTipPassword.TabIndex = 7
        usrInfoTipPassword.TabStop = False

        usrInfoTipUserID.AutomaticDelay = CType(500, Short)
        usrInfoTipUserID.AutoPopDelay = CType(5000, Short)
        usrInfoTipUserID.InfoText = "This is the Id field that uniquely identifies a user." & ControlChars.NewLine & _
                                    "Note: some table schemas may store the User ID and/or User Name in the same field."
        usrInfoTipUserID.InitialDelay = CType(500, Short)
        usrInfoTipUserID.Location = New System.Drawing.Point(340, 197)
        usrInfoTipUserID.Name = "usrInfoTipUserID"
        usrInfoTipUserID.Size = New System.Drawing.Size(16, 16)
        usrInfoTipUserID.TabIndex = 10
        usrInfoTipUserID.TabStop = False

        usrInfoTipEmail.AutomaticDelay = CType(500, Short)
        usrInfoTipEmail.AutoPopDelay = CType(5000, Short)
        usrInfoTipEmail.InfoText = "This is the field that has the email address of a user."
        usrInfoTipEmail.InitialDelay = CType(500, Short)
        usrInfoTipEmail.Location = New System.Drawing.Point(340, 221)
        usrInfoTipEmail.Name = "usrInfoTipEmail"
        usrInfoTipEmail.Size = New System.Drawing.Size(16, 16)
        usrInfoTipEmail.TabIndex = 13
        usrInfoTipEmail.TabStop = False

        Me.Controls.Add(usrInfoTipUserID)
        Me.Controls.Add(usrInfoTipEmail)
        Me.Controls.Add(usrInfoTipPassword)
        Me.Controls.Add(usrInfoTipUserName)

        ' SetChildIndex 0 moves each icon to the front of the z-order so no other control covers
        ' it. The email icon, moved last, ends up frontmost.
        Me.Controls.SetChildIndex(usrInfoTipUserName, 0)
        Me.Controls.SetChildIndex(usrInfoTipPassword, 0)
        Me.Controls.SetChildIndex(usrInfoTipUserID, 0)
        Me.Controls.SetChildIndex(usrInfoTipEmail, 0)

        tblDBGroup.AddSvrDlg = Nothing
    End Sub

    Private Sub PopulateTableDatabaseGroup()
        ' The server list is filled from the shared schema manager, so it offers the connections
        ' that manager knows about.
        Me.tblDBGroup.InitializeServerList(Designer.SchemaManagement.Common.SchemaMgr, False, Nothing, Nothing)
    End Sub

    Private Sub CustomizeTableDatabaseGroup()
        Dim strInfoServers As String = "Select the database containing the user table."
        Dim strInfoTable As String = "Select the table that contains your list of users."

        Me.tblDBGroup.InfoTipTable.InfoText = strInfoTable

        ' With UseMnemonic on, an ampersand in these label texts becomes an access key instead of
        ' being shown literally.
        Me.tblDBGroup.lblDatabase.UseMnemonic = True
        Me.tblDBGroup.lblTable.UseMnemonic = True

        ' These handlers run in addition to the group's own logic. Each one clears this step's
        ' field combos before forwarding to tblDBGroup, so fields from a previous table never stay
        ' visible.
        AddHandler Me.tblDBGroup.cmbTable.SelectedIndexChanged, AddressOf tblDBGroup_cmbUserTable_SelectedIndexChanged
        AddHandler Me.tblDBGroup.cmbDatabase.SelectedIndexChanged, AddressOf tblDBGroup_cmbDatabase_SelectedIndexChanged
        AddHandler Me.tblDBGroup.cmbServers.SelectedIndexChanged, AddressOf tblDBGroup_cmbServer_SelectedIndexChanged
    End Sub

    ''' <summary>
    ''' Returns True at once when the chosen table is already linked. Otherwise it returns whether
    ''' tblDBGroup managed to link a new server for it.
    ''' </summary>
    Friend Function LinkTableIfNecessary() As Boolean
        If tblDBGroup.IsSelectedTableLinked Then
            Return True
        Else
            Return (tblDBGroup.LinkNewServer(False))
        End If
    End Function

    Private Sub EnableFieldSelection(ByVal enabled As Boolean)
        cmbUserNameField.Enabled = enabled
        cmbPasswordField.Enabled = enabled
        cmbUserIDField.Enabled = enabled
        cmbEmailField.Enabled = enabled
        If Not IsNothing(SecurityWizardTypeDialog.Instance.CurrentWizard) Then
            ' Email is disabled only when rbtnRBS is unchecked and the email combo has no selected
            ' value. In every other case it follows the enabled argument. This check is skipped
            ' when no wizard is current.
            cmbEmailField.Enabled = Not (Not SecurityWizardTypeDialog.Instance.CurrentWizard.rbtnRBS.Checked AndAlso String.IsNullOrEmpty(cmbEmailField.SelectedValue))
        End If
    End Sub

    ''' <summary>
    ''' Walks every linked table definition and keeps those of a user type or VIRTUAL type that are
    ''' flagged as user tables. For each match it stores the table, database and server as
    ''' tblDBGroup's "last" values, loads the four field names, and cascades server, database and
    ''' table selection. The cascade stops at the first level that fails to select. If several
    ''' tables match, the later ones overwrite the earlier ones.
    ''' </summary>
    Private Sub GetCurrentUserData()
        Dim arrLinkedTableDefnList As List(Of XmlTableDefinition) = SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinitions(False)

        Dim linkedTable As XmlTableDefinition
        Dim tableName As String = ""
        Dim databaseName As String = ""
        Dim databaseServerName As String = ""
        Dim linkedTableIndex As Integer = 0
        Dim t As Definition

        For linkedTableIndex = 0 To arrLinkedTableDefnList.Count - 1
            linkedTable = arrLinkedTableDefnList.Item(linkedTableIndex)
            tableName = linkedTable.TableName
            databaseName = linkedTable.Connection.DatabaseName()
            databaseServerName = linkedTable.Connection.DatabaseServerDisplayName()
            t = linkedTable.TableDefinition
            If Definition.isUserType(CType(linkedTable.Type, [Enum]).ToString) OrElse linkedTable.Type = Definition.TABLETYPES.VIRTUAL Then
                If t.GetIsUserTable Then
                    Me.tblDBGroup.SetLastTable(tableName)
                    Me.tblDBGroup.SetLastDatabase(databaseName)
                    Me.tblDBGroup.SetLastServer(databaseServerName)

                    Me._currentUserIDField = t.GetUserUserIDField()
                    Me._currentPasswordField = t.GetUserPasswordField()
                    Me._currentUserNameField = t.GetUserUserNameField()
                    Me._currentEmailField = t.GetUserEmailField()

                    If Me.tblDBGroup.LastServer <> "" Then
                        If SelectServer(Me.tblDBGroup.LastServer) Then
                            ' SelectDatabase has no declared return type, so its result is
                            ' converted to Boolean here.
                            If CBool(SelectDatabase(Me.tblDBGroup.LastDatabase)) Then
                                SelectTable(Me.tblDBGroup.LastTable)
                            End If
                        End If
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' A combo is refilled only when it is empty or the chosen table differs from
    ''' tblDBGroup.LastTable. When a stored field name exists, index 0 is chosen first. If the table
    ''' is the last one, the stored name is then looked up exactly. Example: stored "Login" found at
    ''' position 3 selects item 3. A name that is not found gives -1, which leaves nothing selected.
    ''' </summary>
    Private Sub PopulateFieldLists()

        If Me.cmbUserNameField.Items.Count = 0 OrElse CType(Me.tblDBGroup.cmbTable.SelectedItem, RichListItem).Value <> Me.tblDBGroup.LastTable Then
            RoleBasedSecurityWizardUtils.PopulateFieldList(CType(Me.tblDBGroup.cmbTable.SelectedItem, RichListItem).Value, Me.cmbUserNameField, True)
            If Me._currentUserNameField <> "" Then
                Me.cmbUserNameField.SelectedIndex = 0
                If CType(Me.tblDBGroup.cmbTable.SelectedItem, RichListItem).Value = Me.tblDBGroup.LastTable Then
                    Me.cmbUserNameField.SelectedIndex = cmbUserNameField.FindStringExact(Me._currentUserNameField)
                End If
            End If
        End If

        If Me.cmbPasswordField.Items.Count = 0 OrElse CType(Me.tblDBGroup.cmbTable.SelectedItem, RichListItem).Value <> Me.tblDBGroup.LastTable Then
            RoleBasedSecurityWizardUtils.PopulateFieldList(CType(Me.tblDBGroup.cmbTable.SelectedItem, RichListItem).Value, Me.cmbPasswordField, True)
            If Me._currentPasswordField <> "" Then
                Me.cmbPasswordField.SelectedIndex = 0
                If CType(Me.tblDBGroup.cmbTable.SelectedItem, RichListItem).Value = Me.tblDBGroup.LastTable Then
                    Me.cmbPasswordField.SelectedIndex = cmbPasswordField.FindStringExact(Me._currentPasswordField)
                End If
            End If
        End If

        If Me.cmbEmailField.Items.Count = 0 OrElse CType(Me.tblDBGroup.cmbTable.SelectedItem, RichListItem).Value <> Me.tblDBGroup.LastTable Then
            RoleBasedSecurityWizardUtils.PopulateFieldList(CType(Me.tblDBGroup.cmbTable.SelectedItem, RichListItem).Value, Me.cmbEmailField, True)
            If Me._currentEmailField <> "" Then
                Me.cmbEmailField.SelectedIndex = 0
                If CType(Me.tblDBGroup.cmbTable.SelectedItem, RichListItem).Value = Me.tblDBGroup.LastTable Then
                    Me.cmbEmailField.SelectedIndex = cmbEmailField.FindStringExact(Me._currentEmailField)
                End If
            End If
        End If

        If Me.cmbUserIDField.Items.Count = 0 OrElse CType(Me.tblDBGroup.cmbTable.SelectedItem, RichListItem).Value <> Me.tblDBGroup.LastTable Then
            ' The user ID list is the only one filled with False as the third argument, so it is
            ' built differently from the other three.
            RoleBasedSecurityWizardUtils.PopulateFieldList(CType(Me.tblDBGroup.cmbTable.SelectedItem, RichListItem).Value, Me.cmbUserIDField, False)
            If Me._currentUserIDField <> "" Then
                Me.cmbUserIDField.SelectedIndex = 0
                If CType(Me.tblDBGroup.cmbTable.SelectedItem, RichListItem).Value = Me.tblDBGroup.LastTable Then
                    Me.cmbUserIDField.SelectedIndex = cmbUserIDField.FindStringExact(Me._currentUserIDField)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' This overload always rebuilds all four combos from the given list, whatever they currently
    ''' hold. Selection then follows the same index-0-then-exact-match rule as the overload without
    ''' arguments.
    ''' </summary>
    Private Sub PopulateFieldLists(ByVal fieldList As ArrayList)
        RoleBasedSecurityWizardUtils.PopulateFieldList(fieldList, Me.cmbUserNameField, True, True)
        If Me._currentUserNameField <> "" Then
            Me.cmbUserNameField.SelectedIndex = 0
            If CType(Me.tblDBGroup.cmbTable.SelectedItem, RichListItem).Value = Me.tblDBGroup.LastTable Then
                Me.cmbUserNameField.SelectedIndex = cmbUserNameField.FindStringExact(Me._currentUserNameField)
            End If
        End If

        RoleBasedSecurityWizardUtils.PopulateFieldList(fieldList, Me.cmbPasswordField, True, True)
        If Me._currentPasswordField <> "" Then
            Me.cmbPasswordField.SelectedIndex = 0
            If CType(Me.tblDBGroup.cmbTable.SelectedItem, RichListItem).Value = Me.tblDBGroup.LastTable Then
                Me.cmbPasswordField.SelectedIndex = cmbPasswordField.FindStringExact(Me._currentPasswordField)
            End If
        End If

        RoleBasedSecurityWizardUtils.PopulateFieldList(fieldList, Me.cmbEmailField, True, True)
        If Me._currentEmailField <> "" Then
            Me.cmbEmailField.SelectedIndex = 0
            If CType(Me.tblDBGroup.cmbTable.SelectedItem, RichListItem).Value = Me.tblDBGroup.LastTable Then
                Me.cmbEmailField.SelectedIndex = cmbEmailField.FindStringExact(Me._currentEmailField)
            End If
        End If

        RoleBasedSecurityWizardUtils.PopulateFieldList(fieldList, Me.cmbUserIDField, False, True)
        If Me._currentUserIDField <> "" Then
            Me.cmbUserIDField.SelectedIndex = 0
            If CType(Me.tblDBGroup.cmbTable.SelectedItem, RichListItem).Value = Me.tblDBGroup.LastTable Then
                Me.cmbUserIDField.SelectedIndex = cmbUserIDField.FindStringExact(Me._currentUserIDField)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Field selection is re-enabled only when a user name field is already chosen. The offline
    ''' check below then looks at the connection behind the selected server.
    ''' </summary>
    Friend Sub OnShow()
        If Not String.IsNullOrEmpty(Me.cmbUserNameField.Text) Then
            EnableFieldSelection(True)
        End If

        'Check to see if datasource configured for Security Wizard is online
        Dim selectedServer As RichListItem = CType(Me.tblDBGroup.cmbServers.SelectedItem, RichListItem)
        If Not (selectedServer Is Nothing) Then
            Dim selectedDatabaseConnection As BaseClasses.Configuration.DatabaseConnection = CType(selectedServer.Info, BaseClasses.Configuration.DatabaseConnection)

            If Not selectedDatabaseConnection Is Nothing Then
                ' Each object on the path to the tree view is tested for Nothing, so the check is
                ' simply skipped when the main form or its tree is not available.
                If Not MainForm.Instance Is Nothing AndAlso Not MainForm.Instance.objTreeView Is Nothing AndAlso MainForm.Instance.objTreeView.IsDatabaseOffline(selectedDatabaseConnection) Then
                    Dim configurationErrorText As String = "Unable to connect to " & selectedDatabaseConnection.DatabaseName() & _
                    " database on " & selectedDatabaseConnection.DatabaseServerDisplayName() & _
                    " server.  Please make sure your database is running and your database account is still valid." & _
                    "  Also, the Microsoft SQL Server name could either be " + selectedDatabaseConnection.DatabaseServerDisplayName() + " or " + selectedDatabaseConnection.DatabaseServerDisplayName + "\[instance name]."

                    WizardUtils.ShowError(Me.Parent, "Error Connecting to Database", configurationErrorText)
                    ' Turning off Finish keeps the wizard from completing while the data source
                    ' cannot be reached.
                    Wizard.FinishEnabled = False
                End If
            End If
        End If

    End Sub

    Private Sub tblDBGroup_cmbUserTable_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        Me.Cursor = Cursors.WaitCursor
        ' Continues only if tblDBGroup accepts the new table. Otherwise the field combos are
        ' emptied and disabled below, so no fields from a stale table can be chosen.
        If Me.tblDBGroup.OnCmbTable_SelectedIndexChanged(True) Then
            Me.errProvider.SetError(Me.tblDBGroup.cmbTable, "")
            Dim tableName As String = CType(Me.tblDBGroup.cmbTable.SelectedItem, RichListItem).Value
            Dim dsn As BaseClasses.Configuration.DatabaseConnection = CType(CType(Me.tblDBGroup.cmbDatabase.SelectedItem, RichListItem).Info, BaseClasses.Configuration.DatabaseConnection)

            PopulateFieldLists(Me.tblDBGroup.Fields)
            EnableFieldSelection(True)
            ' A table other than the last linked one gets guessed user name, password and user ID
            ' fields. Email is not guessed. The last linked table keeps the stored choices made
            ' while the lists were filled.
            If CType(Me.tblDBGroup.cmbTable.SelectedItem, RichListItem).Value <> Me.tblDBGroup.LastTable Then
                ' Guess at the best options for user name, password id fields
                RoleBasedSecurityWizardUtils.FindLikelyUserNameField(Me.cmbUserNameField, Me.tblDBGroup.cmbTable.SelectedItem.ToString)
                RoleBasedSecurityWizardUtils.FindLikelyPasswordField(Me.cmbPasswordField, Me.tblDBGroup.cmbTable.SelectedItem.ToString)
                RoleBasedSecurityWizardUtils.FindLikelyUserIDField(Me.cmbUserIDField, Me.tblDBGroup.cmbTable.SelectedItem.ToString)
            Else
                Me.cmbUserNameField.FindStringExact(_currentUserNameField)
                Me.cmbPasswordField.FindStringExact(_currentPasswordField)
                Me.cmbEmailField.FindStringExact(_currentEmailField)
                Me.cmbUserIDField.FindStringExact(_currentUserIDField)
            End If
        Else
            ClearFieldSelections()
            EnableFieldSelection(False)
        End If
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' The combo's index is read before tblDBGroup.SelectServer runs. When the returned index
    ''' equals the current one, the combo raises no change event, so the handler is called directly.
    ''' Returns True whenever some server ends up selected, even one other than the requested name.
    ''' </summary>
    Private Function SelectServer(ByVal serverDisplayName As String) As Boolean
        ClearFieldSelections()
        EnableFieldSelection(False)
        If Me.tblDBGroup.cmbServers.SelectedIndex = Me.tblDBGroup.SelectServer(serverDisplayName, False) Then
            Me.tblDBGroup_cmbServer_SelectedIndexChanged(New Object, New EventArgs)
        End If

        If Me.tblDBGroup.cmbServers.SelectedIndex < 0 Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Works like SelectServer, one level down. It clears the fields, selects the database by name,
    ''' calls the handler directly when the index does not change, and reports whether any database
    ''' is selected.
    ''' </summary>
    Private Function SelectDatabase(ByVal databaseName As String)
        ClearFieldSelections()
        EnableFieldSelection(False)
        If Me.tblDBGroup.cmbDatabase.SelectedIndex = Me.tblDBGroup.SelectDatabase(databaseName, False) Then
            Me.tblDBGroup_cmbDatabase_SelectedIndexChanged(New Object, New EventArgs)
        End If

        If Me.tblDBGroup.cmbDatabase.SelectedIndex < 0 Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Works like SelectDatabase for the table level. The direct handler call is what refills the
    ''' field combos when the table index does not change.
    ''' </summary>
    Private Function SelectTable(ByVal tableName As String)
        ClearFieldSelections()
        EnableFieldSelection(False)
        If Me.tblDBGroup.cmbTable.SelectedIndex = Me.tblDBGroup.SelectTable(tableName, False) Then
            Me.tblDBGroup_cmbUserTable_SelectedIndexChanged(New Object, New EventArgs)
        End If

        If Me.tblDBGroup.cmbTable.SelectedIndex < 0 Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Clearing comes before delegating so that the field combos are empty while tblDBGroup reloads
    ''' the databases for the new server.
    ''' </summary>
    Private Sub tblDBGroup_cmbServer_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        ClearFieldSelections()
        EnableFieldSelection(False)
        Me.tblDBGroup.OnCmbServer_SelectedIndexChanged()
    End Sub

    Private Sub tblDBGroup_cmbDatabase_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        ClearFieldSelections()
        EnableFieldSelection(False)
        Me.tblDBGroup.On_CmbDatabase_SelectedIndexChanged(True)
    End Sub

    ''' <summary>
    ''' Removes the items themselves, not just the selection, so the field lists must be rebuilt by
    ''' PopulateFieldLists before anything can be chosen again.
    ''' </summary>
    Private Function ClearFieldSelections() As Boolean
        cmbUserNameField.Items.Clear()
        cmbPasswordField.Items.Clear()
        cmbEmailField.Items.Clear()
        cmbUserIDField.Items.Clear()
    End Function

    ''' <summary>
    ''' Focus starts on the table combo each time the step is initialised.
    ''' </summary>
    Protected Overrides Sub OnInitializeStep(ByVal e As System.EventArgs)
        tblDBGroup.cmbTable.Focus()
        tblDBGroup.cmbTable.Select()
    End Sub

    ''' <summary>
    ''' Any new choice in a field combo removes that combo's error marker left by a failed
    ''' validation.
    ''' </summary>
    Private Sub cmbUserIDField_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbUserIDField.SelectedIndexChanged
        Me.errProvider.SetError(cmbUserIDField, "")
    End Sub

    Private Sub cmbEmailField_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbEmailField.SelectedIndexChanged
        Me.errProvider.SetError(cmbEmailField, "")
    End Sub

    Private Sub cmbPasswordField_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbPasswordField.SelectedIndexChanged
        Me.errProvider.SetError(cmbPasswordField, "")
    End Sub

    Private Sub cmbUserNameField_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbUserNameField.SelectedIndexChanged
        Me.errProvider.SetError(cmbUserNameField, "")
    End Sub

    ''' <summary>
    ''' All error markers are cleared first so that markers from an earlier failed attempt do not
    ''' stay. With no table selected, the name stays empty and selectedDatabase is never assigned.
    ''' Each check only sets a flag, so every missing field is marked before one message box is
    ''' shown.
    ''' </summary>
    Public Overrides Sub OnValidateStep(ByVal e As System.ComponentModel.CancelEventArgs)
        Dim strItemError As String = ""
        Dim bError As Boolean = False
        Dim msgCaption As String = "Missing Fields"
        Dim msgText As String = "Please select values for all fields in User step."

        Me.errProvider.SetError(Me.tblDBGroup.cmbTable, "")
        Me.errProvider.SetError(Me.cmbUserIDField, "")
        Me.errProvider.SetError(Me.cmbPasswordField, "")
        Me.errProvider.SetError(Me.cmbEmailField, "")
        Me.errProvider.SetError(Me.cmbUserNameField, "")

        Dim selectedDatabase As BaseClasses.Configuration.DatabaseConnection
        Dim tableToValidate As RichListItem
        Dim tableToValidateName As String

        tableToValidate = CType(Me.tblDBGroup.cmbTable.SelectedItem, RichListItem)
        tableToValidateName = ""
        If Not (tableToValidate Is Nothing) Then
            tableToValidateName = tableToValidate.Text
            selectedDatabase = CType(tableToValidate.Info, BaseClasses.Configuration.DatabaseConnection)
        End If

        ' Only a name that passes TableNamingManager.IsTableUniqueName is checked against the
        ' database. When that check fails, its message replaces the generic "Missing Fields" text
        ' and caption.
        If TableNamingManager.IsTableUniqueName(tableToValidateName) Then
            If Not ApplicationFunctions.IsTableValid(tableToValidateName, selectedDatabase, strItemError) Then
                Me.errProvider.SetError(Me.tblDBGroup.cmbTable, strItemError)
                bError = True
                msgText = strItemError
                msgCaption = "Invalid Table, View, or Query"
            End If
        Else
            errProvider.SetError(tblDBGroup.cmbTable, "Please select a value.")
            bError = True
        End If

        ' Email is the one field not checked here, so validation passes with it left blank.
        If Me.cmbUserIDField.Text = "" Then
            Me.errProvider.SetError(Me.cmbUserIDField, "Please select a value.")
            bError = True
        End If
        If Me.cmbPasswordField.Text = "" Then
            Me.errProvider.SetError(Me.cmbPasswordField, "Please select a value.")
            bError = True
        End If
        If Me.cmbUserNameField.Text = "" Then
            Me.errProvider.SetError(Me.cmbUserNameField, "Please select a value.")
            bError = True
        End If
        If bError Then
            MessageBox.Show(msgText, msgCaption, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            e.Cancel = True
            Return
        Else
            ' On success, the email combo's text is compared with the field loaded at
            ' construction. Example: loaded "EmailAddr", now "Mail", so SecurityWizard.NeedRebuild
            ' is set. Other field changes do not set it here.
            If Me.CurrenEmailField <> Me.cmbEmailField.Text Then
                SecurityWizard.NeedRebuild = True
            End If
        End If
    End Sub

End Class
End Namespace
