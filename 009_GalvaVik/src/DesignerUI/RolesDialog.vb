' A modal WinForms dialog for editing a comma-separated list of required roles, read back through
' Value. The constructor stores the input and runs InitializeUserControls, which reads the
' RoleManagement and AuthenticationType web.config settings, picks the matching SecuritySettings
' control and loads it. LoadBindings then hands the roles to that control as semicolon-separated
' text inside a tag chosen by role manager. btnOK1 re-queries the role list by pattern and maximum
' count. OK runs SaveBindings, which strips the tags and writes the comma form to Value; Cancel
' puts OriginalValue back.
Imports GalvaVik.Designer
Imports GalvaVik.Tools

Namespace DesignerUI
Friend Class RolesDialog

    ''' <summary>
    ''' Starts True, and no shown code changes it; SaveBindings does nothing while it is False.
    ''' </summary>
    Dim _databaseReachable As Boolean = True
    Dim _errorMessage As String = ""
    ''' <summary>
    ''' Raised around control loading in LoadSecuritySettings and LoadBindings so that change events
    ''' fired during setup can be told apart from user edits.
    ''' </summary>
    Dim _ignoreEvents As Boolean = False
    ''' <summary>
    ''' Cleared at the end of LoadBindings and after each save; SaveBindings treats it as one of
    ''' three signals that the roles were edited.
    ''' </summary>
    Private _Changed As Boolean = False
    ''' <summary>
    ''' Baseline for change detection: the incoming roles after commas become semicolons but before
    ''' any tag is added.
    ''' </summary>
    Private _OriginalRoles As String = ""
    ''' <summary>
    ''' Placeholder only: InitializeUserControls overwrites this and _pageSize from the text boxes
    ''' before any role list is loaded.
    ''' </summary>
    Dim _searchString As String = "a*"
    Dim _pageSize As Integer = 100
    Dim _selectedOnly As Boolean = True
    ''' <summary>
    ''' Role manager name from web.config, such as "ProprietoryRoles", "SharePoint",
    ''' "WindowsUsersGroups", "AzMan" or "None"; it decides which SecuritySettings control is built.
    ''' </summary>
    Private roleMan As String = ""
    ''' <summary>
    ''' Authentication type from web.config; the value "None" switches the dialog to its inactive
    ''' panel.
    ''' </summary>
    Private secType As String = ""

    Private _requiredRoles As String
    Private _value As String
    Private _originalValue As String
    Private compDefinition As GalvaVik.Designer.Cdf.ComponentDefinition
    Private compAttrGrp As GalvaVik.Designer.Cdf.ComponentAttributeGroup
    Private _setCheckBoxes As Boolean = False

    ''' <summary>
    ''' Only records the flag; it takes effect the next time btnOK1 rebuilds the role list.
    ''' </summary>
    Private Sub chkSelectedOnly_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSelectedOnly.CheckedChanged
        _selectedOnly = chkSelectedOnly.Checked
    End Sub

    Private _programmaticChange As Boolean = False

    Private Sub InitializeUserControls()
        ' Each info tip opens after 500 ms and hides after 5000 ms.
        csInfoTipPagesSecurity.AutomaticDelay = 500
        csInfoTipPagesSecurity.AutoPopDelay = 5000
        csInfoTipPagesSecurity.InitialDelay = 500
        csInfoTipPagesSecurity.InfoText = "Set Search  to" + vbCrLf + " - '*' to display all roles" + vbCrLf + " - 'abc*' to display all roles beginning with 'abc'" + vbCrLf + " - '*abc' to display all roles ending with 'abc'" + vbCrLf + " - '*abc*' to display all roles containing 'abc'" + vbCrLf + "Set Max to limit number of non-standard roles displayed"

        Dim manager As New System.ComponentModel.ComponentResourceManager(GetType(RolesDialog))
        usrInfoHeaderInfoTip.AutomaticDelay = 500
        usrInfoHeaderInfoTip.AutoPopDelay = 5000
        usrInfoHeaderInfoTip.InfoText = manager.GetString("usrInfoHeaderInfoTip.InfoText")
        usrInfoHeaderInfoTip.InitialDelay = 500

        usrInactiveInfoTip.AutomaticDelay = 500
        usrInactiveInfoTip.AutoPopDelay = 5000
        usrInactiveInfoTip.InfoText = manager.GetString("usrInactiveInfoTip.InfoText")
        usrInactiveInfoTip.InitialDelay = 500

        usrInfoFooterInfoTip.AutomaticDelay = 500
        usrInfoFooterInfoTip.AutoPopDelay = 5000
        usrInfoFooterInfoTip.InfoText = "Footer ITip."
        usrInfoFooterInfoTip.InitialDelay = 500

        ' The "selected roles only" choice is restored from the saved designer settings.
        chkSelectedOnly.Checked = DesignerSettings.Current.SecuritySelectedRolesOnly
        _selectedOnly = DesignerSettings.Current.SecuritySelectedRolesOnly
        _programmaticChange = False

        Dim settings As New WebConfigSettings(False)
        Dim appSetting As AppSettingsItem = settings.GetAppSetting(BaseClasses.Configuration.ApplicationSettings.ConfigurationKey.RoleManagement)
        ' A missing RoleManagement setting falls back to "ProprietoryRoles" and is written back to
        ' web.config. A failed save is swallowed, so the default still applies for this session.
        If appSetting Is Nothing Then
            roleMan = "ProprietoryRoles"
            Try
                settings.SetAppSetting(BaseClasses.Configuration.ApplicationSettings.ConfigurationKey.RoleManagement, "ProprietoryRoles")
                settings.Save(False)
            Catch ex As Exception

            End Try
        Else
            roleMan = appSetting.Value
        End If
        Dim appSettingType As AppSettingsItem = settings.GetAppSetting(BaseClasses.Configuration.ApplicationSettings.ConfigurationKey.AuthenticationType)
        ' Same fallback for AuthenticationType, with "ProprietorySecurity" as the default.
        If appSettingType Is Nothing Then
            secType = "ProprietorySecurity"
            Try
                settings.SetAppSetting(BaseClasses.Configuration.ApplicationSettings.ConfigurationKey.AuthenticationType, "ProprietorySecurity")
                settings.Save(False)
            Catch ex As Exception

            End Try
        Else
            secType = appSettingType.Value
        End If

        ' Every branch restores the saved search pattern, or "*" when it is empty, and the saved
        ' maximum. When nothing is saved the maximum is 200 for proprietary roles, "None" and
        ' unknown managers, and 100 for the SharePoint, Windows and AzMan lists. The branches
        ' differ in which SecuritySettings subclass they build and at what size, and only the
        ' unknown-manager branch uses the parameterless constructor without turning on check
        ' boxes.
        Select Case roleMan
            Case "ProprietoryRoles"
                If DesignerSettings.Current.SecurityRolesSearchPattern = "" Then
                    Me.tbxPattern.Text = "*"
                Else
                    Me.tbxPattern.Text = DesignerSettings.Current.SecurityRolesSearchPattern
                End If
                If DesignerSettings.Current.SecurityRolesQty = "" Then
                    Me.tbxQty.Text = 200.ToString
                Else
                    Me.tbxQty.Text = DesignerSettings.Current.SecurityRolesQty
                End If
                SecuritySettings1 = New SecuritySettings(500, 288)
                Me.SecuritySettings1.SetCheckBoxes = True
            Case "None"
                If DesignerSettings.Current.SecurityRolesSearchPattern = "" Then
                    Me.tbxPattern.Text = "*"
                Else
                    Me.tbxPattern.Text = DesignerSettings.Current.SecurityRolesSearchPattern
                End If
                If DesignerSettings.Current.SecurityRolesQty = "" Then
                    Me.tbxQty.Text = 200.ToString
                Else
                    Me.tbxQty.Text = DesignerSettings.Current.SecurityRolesQty
                End If
                SecuritySettings1 = New SecuritySettings(500, 288)
                Me.SecuritySettings1.SetCheckBoxes = True
            Case "SharePoint"
                If DesignerSettings.Current.SecurityRolesSearchPattern = "" Then
                    Me.tbxPattern.Text = "*"
                Else
                    Me.tbxPattern.Text = DesignerSettings.Current.SecurityRolesSearchPattern
                End If
                If DesignerSettings.Current.SecurityRolesQty = "" Then
                    Me.tbxQty.Text = 100.ToString
                Else
                    Me.tbxQty.Text = DesignerSettings.Current.SecurityRolesQty
                End If
                SecuritySettings1 = New SPSecuritySettings(500, 296)
                Me.SecuritySettings1.SetCheckBoxes = True
            Case "WindowsUsersGroups"
                If DesignerSettings.Current.SecurityRolesSearchPattern = "" Then
                    Me.tbxPattern.Text = "*"
                Else
                    Me.tbxPattern.Text = DesignerSettings.Current.SecurityRolesSearchPattern
                End If
                If DesignerSettings.Current.SecurityRolesQty = "" Then
                    Me.tbxQty.Text = 100.ToString
                Else
                    Me.tbxQty.Text = DesignerSettings.Current.SecurityRolesQty
                End If
                SecuritySettings1 = New ActiveDirectorySecuritySettings(500, 288)
                Me.SecuritySettings1.SetCheckBoxes = True
            Case "AzMan"
                If DesignerSettings.Current.SecurityRolesSearchPattern = "" Then
                    Me.tbxPattern.Text = "*"
                Else
                    Me.tbxPattern.Text = DesignerSettings.Current.SecurityRolesSearchPattern
                End If
                If DesignerSettings.Current.SecurityRolesQty = "" Then
                    Me.tbxQty.Text = 100.ToString
                Else
                    Me.tbxQty.Text = DesignerSettings.Current.SecurityRolesQty
                End If
                SecuritySettings1 = New AzManSecuritySettings(500, 288)
                Me.SecuritySettings1.SetCheckBoxes = True
            Case Else
                If DesignerSettings.Current.SecurityRolesSearchPattern = "" Then
                    Me.tbxPattern.Text = "*"
                Else
                    Me.tbxPattern.Text = DesignerSettings.Current.SecurityRolesSearchPattern
                End If
                If DesignerSettings.Current.SecurityRolesQty = "" Then
                    Me.tbxQty.Text = 200.ToString
                Else
                    Me.tbxQty.Text = DesignerSettings.Current.SecurityRolesQty
                End If
                SecuritySettings1 = New SecuritySettings()
        End Select

        ' The first role query uses whatever the text boxes now hold, so the saved quantity must
        ' be an integer.
        _pageSize = Integer.Parse(tbxQty.Text)
        _searchString = tbxPattern.Text
        _programmaticChange = True

        SecuritySettings1.Location = New System.Drawing.Point(9, 80)
        ' The control is sized from the dialog and anchored on all four sides, so it grows and
        ' shrinks with the dialog.
        SecuritySettings1.Size = New System.Drawing.Size(Me.Width - 10, Me.Height - 200)
        SecuritySettings1.MinimumSize = New System.Drawing.Size(411, 50)
        SecuritySettings1.TabIndex = 7
        SecuritySettings1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        ' The control is created here rather than by the designer, so it has to be added to
        ' pnlContent before LoadSecuritySettings configures it.
        Me.pnlContent.Controls.Add(Me.SecuritySettings1)
        LoadSecuritySettings()
    End Sub

    ''' <summary>
    ''' Either connects the roles control to its role tables or, when security is unavailable, moves
    ''' OK onto the inactive panel. The Finally block clears _ignoreEvents even if a table lookup
    ''' throws.
    ''' </summary>
    Private Sub LoadSecuritySettings()
        Try
            _ignoreEvents = True
            SetInfoHeaderText()
            ' Security counts as active only when the user table exists and the authentication
            ' type is not "None".
            If IsAppSecurityConfigured And (secType <> "None") Then
                SecuritySettings1.SetTableDefn(DesignerUI.SecurityBinder.GetUserRoleTableDefinition, DesignerUI.SecurityBinder.GetRoleTableDefinition)
                If RoleBasedSecurityType.secType = "ProprietorySecurity" Then
                    ' With proprietary security and no role table definition, the search and
                    ' refresh controls are disabled because there is nothing to query.
                    If SecuritySettings1.RoleTableDefn Is Nothing Then
                        EnableDisableSearchControls(False)
                    Else
                        EnableDisableSearchControls(True)
                    End If
                Else
                    EnableDisableSearchControls(True)
                End If

                SecuritySettings1.SetTableDefn(DesignerUI.SecurityBinder.GetUserRoleTableDefinition, DesignerUI.SecurityBinder.GetRoleTableDefinition)
                SecuritySettings1.RoleTableDBConnection = DesignerUI.SecurityBinder.GetRoleTableDBConnection

                tbxPattern.Focus()
            Else
                Me.pnlInactive.SuspendLayout()
                ' OK is moved onto the inactive panel at (420, 372) so that the dialog can still
                ' be closed while the panel covers the content.
                Me.OK_Button.Location = New System.Drawing.Point(420, 372)
                Me.pnlInactive.Controls.Add(Me.OK_Button)
                Me.pnlInactive.ResumeLayout()
            End If
        Finally
            _ignoreEvents = False
        End Try
    End Sub

    Private Sub EnableDisableSearchControls(ByVal enable As Boolean)
        tbxQty.Enabled = enable
        tbxPattern.Enabled = enable
        btnOK1.Enabled = enable
        gbxRoleControls.Enabled = enable
        chkSelectedOnly.Enabled = enable
    End Sub

    ''' <summary>
    ''' Sets the header text for the current security and role-manager combination, then places the
    ''' header info tip 5 pixels to the right of the label's final width.
    ''' </summary>
    Private Sub SetInfoHeaderText()
        Dim strPageTag As String = "this page or component"
        Me.SecuritySettings1.Visible = True

        If secType = "ProprietorySecurity" Then
            If roleMan = "ProprietoryRoles" Then

            ElseIf roleMan = "None" Then
                Me.lblPermissions.Text = "Role-based security type is set to 'None'." & System.Environment.NewLine & "Any previously assigned roles are treated as 'Signed-in users'."
                ' The label is widened by 130 pixels to fit the longer two-line message.
                Me.lblPermissions.Size = New System.Drawing.Size(Me.lblPermissions.Size.Width + 130, Me.lblPermissions.Size.Height)
            End If
        ElseIf secType = "None" Then
            UpdateInactivePanel("Use the Application Security Wizard to enable security.")
            Me.lblSecurityNotConfigured.Text = "Use the Application Security Wizard to enable security."
        End If

        usrInfoHeaderInfoTip.Location = New System.Drawing.Point(lblPermissions.Location.X + lblPermissions.Width + 5, usrInfoHeaderInfoTip.Location.Y)
    End Sub

    ''' <summary>
    ''' Shows the inactive panel with a custom message and places the inactive info tip 5 pixels to
    ''' the right of that message.
    ''' </summary>
    Private Sub UpdateInactivePanel(ByVal text As String)
        Me.SuspendLayout()
        Me.lblSecurityNotConfigured.Visible = False
        pnlInactive.BringToFront()
        pnlInactive.Visible = True

        lblTagUnsecurable.BringToFront()
        lblTagUnsecurable.Visible = True
        lblTagUnsecurable.Text = text

        usrInactiveInfoTip.Location = New System.Drawing.Point(lblTagUnsecurable.Location.X + lblTagUnsecurable.Width + 5, lblTagUnsecurable.Location.Y)
        Me.ResumeLayout()
    End Sub

    ''' <summary>
    ''' True only when ApplicationFunctions reports that the user table is present.
    ''' </summary>
    Private ReadOnly Property IsAppSecurityConfigured() As Boolean
        Get
            Dim value As Boolean = False
            value = ApplicationFunctions.IsUserTablePresent

            Return value
        End Get
    End Property


    ''' <summary>
    ''' Feeds the incoming roles to the roles control. For example, "Admin,Sales" under
    ''' ProprietoryRoles becomes "Admin;Sales" and then "&lt;PRoles&gt;Admin;Sales&lt;/PRoles&gt;".
    ''' A role manager not listed in the Select Case passes the semicolon form through without a
    ''' tag.
    ''' </summary>
    Private Sub LoadBindings()
        _ignoreEvents = True
        ' Passing True for the tag marks it as securable, so only the "security not configured"
        ' state can show here.
        UpdateInactivePanel(IsAppSecurityConfigured And (secType <> "None"), True)
        SecuritySettings1.InitializeRadioButtons()
        RequiredRoles = RequiredRoles.Replace(",", ";")
        _OriginalRoles = RequiredRoles

        Dim settings As New WebConfigSettings(False)
        ' Unlike InitializeUserControls, a missing setting here is read as "None", which is still
        ' wrapped in the PRoles tag.
        Dim roleManager As String = "None"
        Dim appSetting As AppSettingsItem = settings.GetAppSetting(BaseClasses.Configuration.ApplicationSettings.ConfigurationKey.RoleManagement)
        If appSetting Is Nothing Then
            roleManager = "None"
        Else
            roleManager = appSetting.Value
        End If

        Select Case roleManager
            Case "ProprietoryRoles"
                RequiredRoles = "<PRoles>" & RequiredRoles & "</PRoles>"
            Case "WindowsUsersGroups"
                RequiredRoles = "<WUG>" & RequiredRoles & "</WUG>"
            Case "SharePoint"
                RequiredRoles = "<SP>" & RequiredRoles & "</SP>"
            Case "AzMan"
                RequiredRoles = "<AM>" & RequiredRoles & "</AM>"
            Case "None"
                RequiredRoles = "<PRoles>" & RequiredRoles & "</PRoles>"
        End Select

        ' The list has to be loaded before the required roles are applied, so that those roles can
        ' be checked against its entries.
        SecuritySettings1.InitializeRolesList(_pageSize, _searchString, _selectedOnly, True)

        SecuritySettings1.InitializeRequiredRoles(RequiredRoles)
        _ignoreEvents = False
        ' Cleared last so that events raised while the controls were loading do not count as
        ' edits.
        _Changed = False
    End Sub

    ''' <summary>
    ''' Reads RequiredRoles from a component attribute group and returns "Everyone" when that
    ''' property is absent; surrounding spaces are trimmed.
    ''' </summary>
    Private Function LoadRequiredRoles() As String
        Dim value As String = "Everyone"

        Dim compAttrGrp As New GalvaVik.Designer.Cdf.ComponentAttributeGroup(compDefinition)
        If compAttrGrp.IsPropertyExists("RequiredRoles", False) Then
            value = compAttrGrp.GetPropertyString("RequiredRoles", False, Nothing)
        End If

        Return Trim(value)
    End Function

    ''' <summary>
    ''' Hides everything first and then shows at most one state. The unsecurable-tag message wins
    ''' over the not-configured message, and it takes its wording from the node selected in
    ''' BindingWizard's tree.
    ''' </summary>
    Private Sub UpdateInactivePanel(ByVal bIsSecurityConfigured As Boolean, ByVal bIsTagSecurable As Boolean)
        Me.SuspendLayout()
        lblTagUnsecurable.Visible = False
        lblSecurityNotConfigured.Visible = False
        pnlInactive.Visible = False
        pnlInactive.SendToBack()
        If Not bIsTagSecurable Then
            pnlInactive.BringToFront()
            pnlInactive.Visible = True
            lblTagUnsecurable.BringToFront()
            lblTagUnsecurable.Visible = True
            lblTagUnsecurable.Text = BindingWizard.Instance.treeBinderMain.SelectedNode.Text & " cannot have security properties."
            usrInactiveInfoTip.Location = New System.Drawing.Point(lblTagUnsecurable.Location.X + lblTagUnsecurable.Width + 5, lblTagUnsecurable.Location.Y)
        ElseIf Not bIsSecurityConfigured Then
            pnlInactive.BringToFront()
            pnlInactive.Visible = True
            lblSecurityNotConfigured.BringToFront()
            lblSecurityNotConfigured.Visible = True
            usrInactiveInfoTip.Location = New System.Drawing.Point(lblSecurityNotConfigured.Location.X + lblSecurityNotConfigured.Width + 5, lblSecurityNotConfigured.Location.Y)
        End If
        Me.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Runs when the form loads, after the constructor has finished, and gives the dialog a new
    ''' component definition and attribute group.
    ''' </summary>
    Private Sub RolesDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        compDefinition = New GalvaVik.Designer.Cdf.ComponentDefinition
        compAttrGrp = New GalvaVik.Designer.Cdf.ComponentAttributeGroup(compDefinition)
    End Sub


    ''' <summary>
    ''' The order of calls matters. InitializeComponent creates the controls, RequiredRoles must be
    ''' set before LoadBindings reads it, and InitializeUserControls must build SecuritySettings1
    ''' before LoadBindings uses it.
    ''' </summary>
    Public Sub New(ByVal value As String)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        OriginalValue = value
        Me.Value = value
        RequiredRoles = value
        InitializeUserControls()
        LoadBindings()
    End Sub

    ''' <summary>
    ''' Holds the roles in whichever form the current step needs: comma-separated,
    ''' semicolon-separated or tag-wrapped.
    ''' </summary>
    Private Property RequiredRoles() As String
        Get
            Return _requiredRoles
        End Get
        Set(ByVal value As String)
            _requiredRoles = value
        End Set
    End Property

    ''' <summary>
    ''' The dialog's result. It ends as comma-separated roles when a save goes through, and as
    ''' OriginalValue otherwise.
    ''' </summary>
    Public Property Value() As String
        Get
            Return _value
        End Get
        Set(ByVal value As String)
            _value = value
        End Set
    End Property
    Public Property OriginalValue() As String
        Get
            Return _originalValue
        End Get
        Set(ByVal Value As String)
            _originalValue = value
        End Set
    End Property

    ''' <summary>
    ''' Resetting Value to OriginalValue first means that every early exit below leaves the caller's
    ''' input unchanged. Saving happens only when a change shows in _Changed, in the control's own
    ''' flag, or in a roles string that differs from the baseline.
    ''' </summary>
    Private Sub SaveBindings()
        Value = OriginalValue
        RequiredRoles = SecuritySettings1.GetRequiredRolesFromUI()

        If _Changed OrElse SecuritySettings1.Changed OrElse (_OriginalRoles <> RequiredRoles) Then
            ' Nothing is saved while the inactive panel is showing, because security is
            ' unavailable or the tag cannot be secured.
            If pnlInactive.Visible Then
                Exit Sub
            End If
            If Not _databaseReachable Then
                Exit Sub
            End If
            ' Without the role-based security feature, a changed role set is refused: the notice
            ' is shown and the control is reset to the original roles, so Value stays at
            ' OriginalValue.
            If Not LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.RoleBasedSecurity) AndAlso _OriginalRoles <> RequiredRoles Then
                LicenseManager.ShowFeatureMessage(LicenseFeatures.Features.RoleBasedSecurity)
                SecuritySettings1.InitializeRequiredRoles(_OriginalRoles)
            Else
                SaveRequiredRoles(RequiredRoles)
            End If

            _Changed = False
        End If
    End Sub

    ''' <summary>
    ''' Takes the roles from the control with their tags removed and turns semicolons back into
    ''' commas. For example, "&lt;PRoles&gt;Admin;Sales&lt;/PRoles&gt;" becomes "Admin,Sales", which
    ''' is then stored in Value.
    ''' </summary>
    Private Sub SaveRequiredRoles(ByVal roles As String)
        If Len(RequiredRoles) < 1 Then
            RequiredRoles = Nothing
        End If
        RequiredRoles = removeTags(_requiredRoles)
        RequiredRoles = RequiredRoles.Replace(";", ",")
        Value = RequiredRoles
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        SaveBindings()
        Me.Close()
    End Sub

    Private Sub btnOK1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK1.Click
        ' A blank maximum and a maximum of 0 both become 1000. Negative or non-numeric input shows
        ' an error and stops the refresh.
        If tbxQty.Text.Trim() = "" Then
            _pageSize = 1000
        Else
            Dim parsedQty As Integer
            Dim parse As Boolean = Integer.TryParse(tbxQty.Text.Trim(), parsedQty)
            If Not parse OrElse parsedQty < 0 Then
                System.Windows.Forms.MessageBox.Show("Please enter a number between 0 and " + System.Int32.MaxValue.ToString + ".", "Invalid Maximum Roles", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            _pageSize = parsedQty
        End If
        If _pageSize = 0 Then _pageSize = 1000

        ' A blank pattern becomes "*", which matches every role.
        If tbxPattern.Text.Trim() = "" Then
            _searchString = "*"
        Else
            _searchString = tbxPattern.Text.Trim()
        End If

        ' Value is updated here with semicolons, before OK. Cancel and OK restore OriginalValue first.
        RequiredRoles = removeTags(_requiredRoles)
        RequiredRoles = RequiredRoles.Replace(",", ";")
        Value = RequiredRoles

        ' The current check-box selection is read before the list is rebuilt and then applied
        ' again, so that running a new search does not lose the user's picks.
        Dim tempString As String = SecuritySettings1.GetRequiredRolesFromUI()
        SecuritySettings1.InitializeRolesList(_pageSize, _searchString, _selectedOnly, True)

        SecuritySettings1.InitializeRequiredRoles(tempString)
    End Sub

    ''' <summary>
    ''' Ignores its argument and works on the roles the control currently holds. Each pass removes
    ''' the span from the first "&lt;" to the first "&gt;". For example,
    ''' "&lt;PRoles&gt;Admin;Sales&lt;/PRoles&gt;" loses characters 0 to 7, then 11 to 19 of the
    ''' remainder, leaving "Admin;Sales".
    ''' </summary>
    Private Function removeTags(ByVal tmpRoles As String) As String
        tmpRoles = SecuritySettings1.GetRequiredRolesFromUI()

        While tmpRoles.Contains("<") And tmpRoles.Contains(">")
            Dim index As Integer
            Dim index2 As Integer
            index = tmpRoles.IndexOf("<")
            index2 = tmpRoles.IndexOf(">")
            tmpRoles = tmpRoles.Remove(index, (index2 - index) + 1)
        End While
        Return tmpRoles
    End Function

    ''' <summary>
    ''' Leaves the caller's original string as the result.
    ''' </summary>
    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Value = OriginalValue
    End Sub

    Private Sub Help_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Help_Button.Click
        ' Opens the help topic keyed "PageSecurityProperties".
        HelpMenuHandler.ShowHelp(Me, "PageSecurityProperties")
    End Sub


End Class
End Namespace
