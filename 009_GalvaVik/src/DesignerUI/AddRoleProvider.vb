' A dialog that builds a new role provider entry, or edits an existing one, whose connection
' string points at an authorization store. The caller sets the shared roleProvider and isEditMode
' before constructing the form, because New reads both to fill the combo boxes and the compound
' text box. The change handlers copy each control's value into the shared provider and rebuild the
' compound text, with isLocked stopping them from re-entering each other. OK checks the compound
' text, copies it back into the provider and closes with isChanged set; any other close clears the
' shared provider, so the caller reads roleProvider after the dialog to get the result.
Imports AzRolesMan = AZROLESLib
Namespace DesignerUI
Friend Class AddRoleProvider

    ''' <summary>
    ''' Shared, so every instance of the dialog edits the same provider object in place instead of
    ''' returning a copy.
    ''' </summary>
    Friend Shared Property roleProvider() As RoleManagerConfigStep.MyRoleProvider
        Get
            Return _roleProvider
        End Get
        Set(ByVal value As RoleManagerConfigStep.MyRoleProvider)
            _roleProvider = value
        End Set
    End Property

    ''' <summary>
    ''' Must be set before New runs: it decides whether the constructor loads the provider's
    ''' existing values or picks defaults, and it turns off the duplicate name check in btnOK_Click.
    ''' </summary>
    Friend Shared Property isEditMode() As Boolean
        Get
            Return _isEditMode
        End Get
        Set(ByVal value As Boolean)
            _isEditMode = value
        End Set
    End Property

    ''' <summary>
    ''' isLocked stays True for the whole constructor, so filling and selecting combo items does not
    ''' fire the sync handlers, which would overwrite roleProvider and query the stores again.
    ''' </summary>
    Friend Sub New()

        Me.isChanged = False
        Me.isLocked = True
        Me.InitializeComponent()


        ' Add any initialization after the InitializeComponent() call.
        Me.isLocked = True
        Me.isChanged = False
        ' The connection string list is pick-only, while the application combo accepts typed text,
        ' which cbxApplicationName_TextChanged then copies into the provider.
        Me.cbxConnectionStringName.DropDownStyle = ComboBoxStyle.DropDownList
        Me.cbxApplicationName.DropDownStyle = ComboBoxStyle.DropDown

        Try
            ' Edit mode shows the provider's stored values even when they no longer match a
            ' configured connection string or a reachable application, and warns about each
            ' mismatch.
            If _isEditMode Then
                Dim applicationNameAdded As Boolean
                Dim connectionStringFound As Boolean = False
                Me.tbxName.Text = roleProvider.name
                For Each roleConnString As RoleManagerConfigStep.RoleConnString In RoleManagerConfigStep.rolesConnectionStrings
                    If Not roleConnString.notAzManString Then
                        Me.cbxConnectionStringName.Items.Add(roleConnString.name)
                        If roleConnString.name = roleProvider.connectionStringName Then
                            Me.cbxConnectionStringName.SelectedItem = roleConnString.name
                            connectionStringFound = True
                        End If
                    End If
                Next
                applicationNameAdded = False
                If connectionStringFound Then
                    Dim applicationList As List(Of String) = Me.GetApplicationsForString(Me.cbxConnectionStringName.SelectedItem.ToString)
                    If applicationList IsNot Nothing Then
                        For Each a As String In applicationList
                            If a = roleProvider.applicationName Then
                                ' The stored application goes to index 0 so that SelectedIndex = 0
                                ' below picks it; if it is absent, the first store application is
                                ' selected and the block further down inserts the stored name on
                                ' top.
                                Me.cbxApplicationName.Items.Insert(0, a)
                                applicationNameAdded = True
                            Else
                                Me.cbxApplicationName.Items.Add(a)
                            End If
                        Next
                        Me.cbxApplicationName.SelectedIndex = 0
                    End If
                End If
                Dim errorMsg As String = ""
                ' For example, a stored connection string "X" that is not configured and an
                ' application "App" that is missing give the warning "X connection string is not
                ' configured. Application App is unreachable."
                If Not connectionStringFound AndAlso roleProvider.connectionStringName IsNot Nothing AndAlso roleProvider.connectionStringName.Trim <> "" Then
                    Me.cbxConnectionStringName.Items.Insert(0, roleProvider.connectionStringName)
                    Me.cbxConnectionStringName.SelectedIndex = 0
                    errorMsg = roleProvider.connectionStringName & " connection string is not configured."
                End If
                If Not applicationNameAdded AndAlso roleProvider.applicationName IsNot Nothing AndAlso roleProvider.applicationName.Trim <> "" Then
                    Me.cbxApplicationName.Items.Insert(0, roleProvider.applicationName)
                    Me.cbxApplicationName.SelectedIndex = 0
                    errorMsg = errorMsg & " Application " & roleProvider.applicationName & " is unreachable."
                End If
                Me.tbxRoleProvider.Text = roleProvider.GetCompoundString()
                ' Exit Try skips the defaulting for new providers below while still reaching the
                ' unlock at the end.
                If errorMsg.Trim = "" Then Exit Try
                MessageBox.Show(errorMsg, "Role Provider Configuration Warning", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Try
            End If
            ' New mode lists every AzMan connection string, but each one whose store returns
            ' applications overwrites the selection and the provider's values, so the last such
            ' string wins.
            Dim connectionFound As Boolean = False
            For Each roleConnString As RoleManagerConfigStep.RoleConnString In RoleManagerConfigStep.rolesConnectionStrings
                If roleConnString.notAzManString Then Continue For
                Me.cbxConnectionStringName.Items.Add(roleConnString.name)
                Dim applicationList As List(Of String) = Me.GetApplicationsForString(roleConnString.name)
                If applicationList Is Nothing Then Continue For
                connectionFound = True
                Me.cbxConnectionStringName.SelectedItem = roleConnString.name
                Me.cbxApplicationName.Items.Clear()
                For Each app As String In applicationList
                    Me.cbxApplicationName.Items.Add(app)
                Next
                Me.cbxApplicationName.SelectedIndex = 0
                roleProvider.applicationName = Me.cbxApplicationName.SelectedItem
                roleProvider.connectionStringName = roleConnString.name
            Next
            ' If no store yielded applications, the first listed string is selected and the
            ' application name is left blank; with an empty list the provider is left as it was.
            If Not connectionFound Then
                'nothing found!
                If Me.cbxConnectionStringName.Items.Count > 0 Then
                    Me.cbxConnectionStringName.SelectedIndex = 0
                    roleProvider.applicationName = ""
                    roleProvider.connectionStringName = Me.cbxConnectionStringName.SelectedItem
                End If
            End If

            'find the next RoleProvider
            Dim i As Integer = 0
            ' The scan restarts after every rename, so provider order does not matter: with
            ' "RoleManagerAzManProvider" and "RoleManagerAzManProvider1" present, the passes give
            ' i = 1, then i = 2, and finally "RoleManagerAzManProvider2".
            Dim name As String = defaultName
            If RoleManagerConfigStep.roleManager.providers.Count > 0 Then
                Dim nameConflict As Boolean = True
                While nameConflict
                    nameConflict = False
                    For Each p As RoleManagerConfigStep.MyRoleProvider In RoleManagerConfigStep.roleManager.providers
                        If p.name = name Then
                            nameConflict = True
                            i += 1
                            name = defaultName & i.ToString
                            Exit For
                        End If
                    Next
                End While
            End If
            ' Cleared so that a new provider does not carry the flag that btnOK_Click sets when
            ' the user accepts a malformed string.
            roleProvider.doNotReconstruct = False
            Me.tbxName.Text = name
            ' tbxName_TextChanged is suppressed while locked, so the name is copied into the
            ' provider here.
            roleProvider.name = Me.tbxName.Text
            roleProvider.type = defaultType
            Me.tbxRoleProvider.Text = roleProvider.GetCompoundString()
        Catch ex As Exception
        End Try

        Me.isLocked = False
    End Sub

    ''' <summary>
    ''' Finds the connection string by name (the last match wins) and opens the store at its value,
    ''' returning the names of the store's applications. It returns Nothing when the name is
    ''' unknown, the store has no applications, or opening fails after an error message; callers
    ''' treat Nothing as no usable store.
    ''' </summary>
    Private Function GetApplicationsForString(ByVal connString As String) As List(Of String)
        Dim uri As String = ""
        For Each roleConnString As RoleManagerConfigStep.RoleConnString In RoleManagerConfigStep.rolesConnectionStrings
            If roleConnString.name = connString Then uri = roleConnString.GetStringValue
        Next
        If uri = "" Then Return Nothing

        Dim azApplicationCollection As List(Of String) = New List(Of String)
        Try
            Dim roleSource As AzRolesMan.IAzAuthorizationStore = New AzRolesMan.AzAuthorizationStoreClass
            roleSource.Initialize(0, uri, Nothing)
            Dim countAppStore As Integer = roleSource.Applications.Count()
            If countAppStore > 0 Then
                Dim existingAppsCollection As AzRolesMan.IAzApplications = roleSource.Applications
                For Each existingApp As AzRolesMan.IAzApplication In existingAppsCollection
                    azApplicationCollection.Add(existingApp.Name)
                Next
            End If
        Catch ex As Exception
            MessageBox.Show("The policy store referenced by " & connString & " is unreachable because" & Environment.NewLine() & ex.Message, "Configuration Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        If azApplicationCollection.Count > 0 Then Return azApplicationCollection
        Return Nothing
    End Function

    ''' <summary>
    ''' FormClosing would also clear the provider because isChanged is still False; clearing here is
    ''' the same discard done directly.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        _roleProvider.Clear()
    End Sub

    ''' <summary>
    ''' Parses the compound text into a provider and copies it into the shared instance through
    ''' Equal; when the parser returns Nothing, the failure is reported as a missing connection
    ''' string.
    ''' </summary>
    Private Function ReconstructProviderFromString() As Boolean
        Dim prov As RoleManagerConfigStep.MyRoleProvider = RoleManagerConfigStep.GetProviderFromString(Me.tbxRoleProvider.Text)
        If prov IsNot Nothing Then
            _roleProvider.Equal(prov)
            Return True
        Else
            MessageBox.Show("No connection string is selected.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End If
    End Function

    ''' <summary>
    ''' i counts each "=" that starts a scan, k counts those followed by a full quoted pair, and
    ''' quotes counts the double quotes found. Valid text needs i = k = quotes \ 2, four to six
    ''' attributes, an even number of quotes and the four key words as substrings. Example: name="a"
    ''' type="b" connectionStringName="c" applicationName="d" gives i = 4, k = 4 and quotes = 8.
    ''' </summary>
    Private Function IsProviderStringValid(ByVal prString As String) As Boolean
        Dim i As Integer = 0
        Dim j As Integer = 0
        Dim k As Integer = 0
        Dim quotes As Integer = 0
        j = prString.IndexOf("=")
        While j > 0
            i += 1
            j = prString.IndexOf("""", j + 1)
            If j < 0 Then Exit While
            j = prString.IndexOf("""", j + 1)
            If j < 0 Then Exit While
            k += 1
            j = prString.IndexOf("=", j + 1)
        End While
        j = prString.IndexOf("""")
        While j > 0
            quotes += 1
            j = prString.IndexOf("""", j + 1)
        End While
        If i <> quotes \ 2 Or k <> quotes \ 2 Then Return False
        If k <> 4 And k <> 5 And k <> 6 Then Return False
        If quotes Mod 2 <> 0 Then Return False
        If prString.IndexOf("name") < 0 OrElse prString.IndexOf("connectionStringName") < 0 OrElse prString.IndexOf("applicationName") < 0 OrElse prString.IndexOf("type") < 0 Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Text the user keeps despite failing the format check is stored raw, with doNotReconstruct
    ''' set, and skips the field checks. Valid text is parsed back into the provider, then the
    ''' required fields are checked in order, focusing the matching control.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        If Not IsProviderStringValid(Me.tbxRoleProvider.Text) Then
            If MessageBox.Show("Your role provider is not properly formatted.  Do you still wish to use this role provider string?", "Invalid role provider format", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.Yes Then
                _roleProvider.doNotReconstruct = True
                _roleProvider.compoundString = Me.tbxRoleProvider.Text
            Else
                _roleProvider.doNotReconstruct = False
                ' Declining restores the text from the provider's current fields so the user can
                ' edit it again.
                Me.tbxRoleProvider.Text = _roleProvider.GetCompoundString
                Me.tbxRoleProvider.Focus()
                Exit Sub
            End If
        Else
            If Not ReconstructProviderFromString() Then Exit Sub
            If _roleProvider.applicationName = "" Then
                MessageBox.Show("Application name cannot be empty.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Me.cbxApplicationName.Focus()
                Return
            ElseIf _roleProvider.name = "" Then
                MessageBox.Show("Role provider name cannot be empty.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Me.tbxName.Focus()
                Return
            ElseIf _roleProvider.type = "" Then
                MessageBox.Show("Role provider type cannot be empty.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Me.tbxRoleProvider.Focus()
                Return
            ElseIf _roleProvider.connectionStringName = "" Then
                MessageBox.Show("No connection string is selected.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Me.cbxConnectionStringName.Focus()
                Return
            End If
        End If

        ' Duplicate names are rejected only when a new provider is being added.
        If Not _isEditMode Then
            'duplicate name check
            For Each p As RoleManagerConfigStep.MyRoleProvider In RoleManagerConfigStep.roleManager.providers
                If p.name = _roleProvider.name Then
                    MessageBox.Show("A role provider with the same name is present already.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Me.tbxName.Focus()
                    Return
                End If
            Next
        End If
        ' Tells FormClosing to keep the shared provider rather than clear it.
        isChanged = True
        Me.Close()
    End Sub

    ''' <summary>
    ''' Each sync handler ignores events while locked, locks, copies its control's value into the
    ''' provider, rebuilds the compound text and then unlocks.
    ''' </summary>
    Private Sub tbxName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbxName.TextChanged
        If Me.isLocked Then Exit Sub
        Me.isLocked = True
        roleProvider.name = Me.tbxName.Text
        Me.tbxRoleProvider.Text = roleProvider.GetCompoundString
        Me.isLocked = False
    End Sub

    Private Sub cbxConnectionStringName_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbxConnectionStringName.SelectedIndexChanged
        If Me.isLocked Then Exit Sub
        Me.isLocked = True
        roleProvider.connectionStringName = Me.cbxConnectionStringName.SelectedItem.ToString
        Dim applicationList As List(Of String) = Me.GetApplicationsForString(roleProvider.connectionStringName)
        ' Clearing and reselecting application items raises cbxApplicationName events, which the
        ' lock makes those handlers ignore.
        Me.cbxApplicationName.Items.Clear()
        ' If the new store has no applications, the list stays empty and the provider keeps its
        ' previous application name.
        If applicationList IsNot Nothing AndAlso applicationList.Count > 0 Then
            For Each a As String In applicationList
                Me.cbxApplicationName.Items.Add(a)
            Next
            Me.cbxApplicationName.SelectedIndex = 0
            roleProvider.applicationName = Me.cbxApplicationName.SelectedItem.ToString
        End If
        Me.tbxRoleProvider.Text = roleProvider.GetCompoundString
        Me.isLocked = False
    End Sub

    Private Sub cbxApplicationName_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbxApplicationName.SelectedIndexChanged
        If Me.isLocked Then Exit Sub
        Me.isLocked = True
        roleProvider.applicationName = Me.cbxApplicationName.SelectedItem
        Me.tbxRoleProvider.Text = roleProvider.GetCompoundString
        Me.isLocked = False
    End Sub

    Private Sub cbxApplicationName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbxApplicationName.TextChanged
        If Me.isLocked Then Exit Sub
        Me.isLocked = True
        ' Text typed into the editable combo becomes the application name at once.
        roleProvider.applicationName = Me.cbxApplicationName.Text
        Me.tbxRoleProvider.Text = roleProvider.GetCompoundString
        Me.isLocked = False
    End Sub

    Private Sub AddRoleProvider_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Any close without a successful OK, including the window's close button, empties the
        ' shared provider.
        If Not isChanged Then _roleProvider.Clear()
    End Sub

    Private Sub tbxRoleProvider_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tbxRoleProvider.KeyDown
        ' Pressing Enter in the compound text box runs the same path as the OK button.
        If e.KeyCode = Keys.Return Then
            Dim args As System.EventArgs
            args = New EventArgs
            btnOK_Click(sender, args)
        End If
    End Sub

    ''' <summary>
    ''' Set only by a successful OK and read by FormClosing.
    ''' </summary>
    Private isChanged As Boolean
    ''' <summary>
    ''' Re-entry guard shared by the constructor and all sync handlers.
    ''' </summary>
    Private isLocked As Boolean
    Private Const defaultName As String = "RoleManagerAzManProvider"
    Private Const defaultType As String = "System.Web.Security.AuthorizationStoreRoleProvider, System.Web, Version=2.0.0.0, Culture=neutral, publicKeyToken=b03f5f7f11d50a3a"
    ''' <summary>
    ''' Shared backing field, so it keeps its value between dialog instances until Clear or a new
    ''' assignment.
    ''' </summary>
    Private Shared _roleProvider As New RoleManagerConfigStep.MyRoleProvider
    Private Shared _isEditMode As Boolean = False
End Class
End Namespace
