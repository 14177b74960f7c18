Imports System.IO
Imports System.ComponentModel
Imports GalvaVik.Designer
Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.Cdf.Constants
Imports BaseClasses.Configuration

Namespace DesignerUI
''' <summary>
''' The Security Wizard (Tools > Security Wizard), shown by SecurityWizardTypeDialog. Its steps are
''' kept under "Intro", "Step0" (security type), "Step1" (user table), "Step2" (roles table),
''' "Step2sp" (SharePoint groups), "Step2rm" (role manager) and "Step3" (page permissions). The
''' type chosen decides the path; Finish saves the security settings: the user and role tables in
''' their definitions, the security type in Web.config, the pages' required roles, and the sign-in
''' and signed-out pages.
''' </summary>
Friend Class SecurityWizard
    Inherits TSWizards.BaseWizard

    Friend Enum EditMode
        NewApplication
    End Enum

    ''' <summary>True while the wizard's dialog is open.</summary>
    Friend Shared isInWizard As Boolean
    ''' <summary>Set when the finished wizard changed what the generated code depends on.</summary>
    Friend Shared NeedRebuild As Boolean

    ''' <summary>Whether the licence allows Active Directory security.</summary>
    Friend Shared ReadOnly Property ADEnabled() As Boolean
        Get
            Return LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.ActiveDirectorySecurity)
        End Get
    End Property

    ''' <summary>The security types: radio button text, Web.config AuthenticationType and RoleManagement.</summary>
    Private Shared ReadOnly SecurityTypes As String(,) = { _
        {"&No security", "None", "None"}, _
        {"&Role-based security with users and roles from your database", "ProprietorySecurity", "ProprietoryRoles"}, _
        {"&Active Directory security with Windows users and groups", "ActiveDirectory", "WindowsUsersGroups"}, _
        {"&SharePoint security with site groups", "SharePoint", "SharePoint"}}

    Private _mode As EditMode
    Private _parentDlg As Form
    Private _originalType As String
    Private _originalRoles As String
    Private _finished As Boolean

    Private _introStep As SecurityIntroStep
    Private _typeStep As SecurityTypeStep
    Private _userStep As UserTableStep
    Private _rolesStep As RolesTableStep
    Private _spStep As SharePointConfigStep
    Private _roleManagerStep As RoleManagerConfigStep
    Private _pagesStep As PagesSecurityStep

    Friend Sub New(ByVal mode As EditMode, ByVal parentDlg As Form)
        MyBase.New()
        _mode = mode
        _parentDlg = parentDlg
        _originalType = RoleBasedSecurityType.secType
        _originalRoles = RoleBasedSecurityType.roleType
        FirstStepName = "Intro"
        CreateSteps()
    End Sub

    Friend ReadOnly Property WizardNextButton() As Control
        Get
            Return Me.next
        End Get
    End Property

    Friend ReadOnly Property WizardCancelButton() As Control
        Get
            Return Me.cancel
        End Get
    End Property

    ''' <summary>The role-based (database users and roles) choice of the security type step.</summary>
    Friend ReadOnly Property rbtnRBS() As RadioButton
        Get
            Return _typeStep.TypeButtons(1)
        End Get
    End Property

    Friend Function GetStep(ByVal name As String) As TSWizards.BaseStep
        Return CType(Steps(name), TSWizards.BaseStep)
    End Function

    ''' <summary>The unique name of the table chosen in the user table step.</summary>
    Friend ReadOnly Property UserTableUniqueName() As String
        Get
            Return SelectedTable(_userStep.tblDBGroup.cmbTable)
        End Get
    End Property

    ''' <summary>The name of the table chosen in the user table step.</summary>
    Friend ReadOnly Property UserTable() As String
        Get
            Return TableNamingManager.GetTableNameFromTableUniqueName(UserTableUniqueName)
        End Get
    End Property

    Friend ReadOnly Property UserIDField() As String
        Get
            Return _userStep.UserIDField
        End Get
    End Property

    Private Shared Function SelectedTable(ByVal tables As ComboBox) As String
        Dim item As RichListItem = TryCast(tables.SelectedItem, RichListItem)
        If item Is Nothing Then Return ""
        Return item.Value
    End Function

    Private Shared Function LinkedTable(ByVal uniqueName As String) As XmlTableDefinition
        If uniqueName = "" Then Return Nothing
        Return Designer.SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(TableNamingManager.GetTableNameFromTableUniqueName(uniqueName))
    End Function

#Region "Steps"

    Private Sub CreateSteps()
        _introStep = New SecurityIntroStep
        _typeStep = New SecurityTypeStep(_originalType)
        _userStep = New UserTableStep
        _rolesStep = New RolesTableStep
        _spStep = New SharePointConfigStep
        _roleManagerStep = New RoleManagerConfigStep
        _pagesStep = New PagesSecurityStep
        Dim info As Image = Main.MainForm.LoadImageResource("InformationSelection.gif")
        Dim infoOff As Image = Main.MainForm.LoadImageResource("InformationSelectionDisabled.gif")
        Dim table As Image = Main.MainForm.LoadImageResource("TableSelection.gif")
        Dim tableOff As Image = Main.MainForm.LoadImageResource("TableSelectionDisabled.gif")
        AddStep("Intro", _introStep, info, infoOff, "Intro", True)
        AddStep("Step0", _typeStep, info, infoOff, "Security Type", True)
        AddStep("Step1", _userStep, table, tableOff, "Users", False)
        AddStep("Step2", _rolesStep, table, tableOff, "Roles", False)
        AddStep("Step2sp", _spStep, table, tableOff, "SharePoint", False)
        AddStep("Step2rm", _roleManagerStep, table, tableOff, "Role Manager", False)
        AddStep("Step3", _pagesStep, Main.MainForm.LoadImageResource("FinishStep.gif"), Main.MainForm.LoadImageResource("FinishStepDisabled.gif"), "Pages", False)
        _introStep.NextStep = "Step0"
        _typeStep.PreviousStep = "Intro"
        AddHandler _userStep.ShowStep, AddressOf OnShowUserStep
        AddHandler _rolesStep.ShowStep, AddressOf OnShowRolesStep
        AddHandler _pagesStep.ShowStep, AddressOf OnShowPagesStep
        SetPath()
    End Sub

    ''' <summary>The AuthenticationType of the security type chosen.</summary>
    Friend ReadOnly Property SelectedSecurityType() As String
        Get
            Return SecurityTypes(_typeStep.SelectedIndex, 1)
        End Get
    End Property

    ''' <summary>Links the steps of the chosen type: users and roles, role manager, or SharePoint, then pages.</summary>
    Friend Sub SetPath()
        Dim path As String()
        Select Case SelectedSecurityType
            Case "ProprietorySecurity"
                path = New String() {"Step0", "Step1", "Step2", "Step3"}
            Case "ActiveDirectory"
                path = New String() {"Step0", "Step2rm", "Step3"}
            Case "SharePoint"
                path = New String() {"Step0", "Step2sp", "Step3"}
            Case Else
                path = New String() {"Step0"}
        End Select
        For Each name As String In New String() {"Step1", "Step2", "Step2sp", "Step2rm", "Step3"}
            DisableStep(GetStep(name))
        Next
        For i As Integer = 0 To path.Length - 1
            Dim s As TSWizards.BaseStep = GetStep(path(i))
            If i > 0 Then
                EnableStep(s)
                s.PreviousStep = path(i - 1)
            End If
            s.NextStep = If(i < path.Length - 1, path(i + 1), "")
            s.IsFinish = (i = path.Length - 1)
        Next
        FinishEnabled = (path.Length = 1)
    End Sub

    ''' <summary>The chosen type goes to Web.config at once, as the later steps read it from there.</summary>
    Friend Sub ApplySecurityType()
        Dim index As Integer = _typeStep.SelectedIndex
        WriteSecurityType(SecurityTypes(index, 1), SecurityTypes(index, 2))
    End Sub

    Private Shared Sub WriteSecurityType(ByVal authentication As String, ByVal roles As String)
        Dim settings As New WebConfigSettings(False)
        settings.SetAppSetting(ApplicationSettings.ConfigurationKey.AuthenticationType, authentication)
        settings.SetAppSetting(ApplicationSettings.ConfigurationKey.RoleManagement, roles)
        settings.Save(False)
    End Sub

    Private Sub OnShowUserStep(ByVal sender As Object, ByVal e As TSWizards.ShowStepEventArgs)
        _userStep.OnShow()
    End Sub

    Private Sub OnShowRolesStep(ByVal sender As Object, ByVal e As TSWizards.ShowStepEventArgs)
        _rolesStep.SelectedDatabaseInUserTableStep = TryCast(_userStep.tblDBGroup.cmbDatabase.SelectedItem, RichListItem)
        _rolesStep.OnShowRolesTableStep()
    End Sub

    ''' <summary>
    ''' The pages step lists the roles of the tables chosen, so their choices are put into the
    ''' table definitions first (saved on Finish).
    ''' </summary>
    Private Sub OnShowPagesStep(ByVal sender As Object, ByVal e As TSWizards.ShowStepEventArgs)
        If SelectedSecurityType = "ProprietorySecurity" Then
            ApplyTables()
            Dim userDef As XmlTableDefinition = LinkedTable(UserTableUniqueName)
            Dim roleDef As XmlTableDefinition = LinkedTable(SelectedTable(_rolesStep.tblDBGroup.cmbTable))
            _pagesStep.UserTableDefinition = userDef
            _pagesStep.UserRolesTableDefinition = roleDef
            _pagesStep.RolesTableDefinition = RoleListTable(roleDef)
            _pagesStep.RoleTableDBConnection = _rolesStep.RoleTableDBConnection
        End If
        _pagesStep.OnShowPageStep()
    End Sub

    ''' <summary>The table the role column points to, or the user-role table itself.</summary>
    Private Shared Function RoleListTable(ByVal roleDef As XmlTableDefinition) As XmlTableDefinition
        If roleDef Is Nothing Then Return Nothing
        Dim roleColumn As ColumnDefinition = roleDef.GetColumnByAnyName(roleDef.RoleRoleId)
        If roleColumn Is Nothing OrElse roleColumn.ForeignKey Is Nothing Then Return roleDef
        Return Designer.SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(roleColumn.ForeignKey.ParentTable)
    End Function

    ''' <summary>
    ''' Marks the chosen user and role tables (and only them) with the fields chosen, and as user-type
    ''' tables, among which the build looks for the roles table.
    ''' </summary>
    Private Sub ApplyTables()
        Dim userDef As XmlTableDefinition = LinkedTable(UserTableUniqueName)
        Dim roleDef As XmlTableDefinition = LinkedTable(SelectedTable(_rolesStep.tblDBGroup.cmbTable))
        For Each def As XmlTableDefinition In Designer.SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinitions(False)
            If def IsNot userDef AndAlso def.Definition.GetIsUserTable() Then def.Definition.SetIsUserTable(False)
            If def IsNot roleDef AndAlso def.IsRoleTable Then def.Definition.SetIsRoleTable(False)
            If def IsNot userDef AndAlso def IsNot roleDef AndAlso Definition.isUserType(def.GetTableType()) Then def.Type = Definition.SetUserType(def.GetTableType(), False)
        Next
        If userDef IsNot Nothing Then
            userDef.Type = Definition.SetUserType(userDef.GetTableType(), True)
            userDef.Definition.SetIsUserTable(True)
            userDef.Definition.SetUserUserIDField(_userStep.UserIDField)
            userDef.Definition.SetUserUserNameField(_userStep.UserNameField)
            userDef.Definition.SetUserPasswordField(_userStep.UserPasswordField)
            userDef.Definition.SetUserEmailField(_userStep.EmailField)
        End If
        If roleDef IsNot Nothing Then
            roleDef.Type = Definition.SetUserType(roleDef.GetTableType(), True)
            roleDef.Definition.SetIsRoleTable(True)
            roleDef.Definition.SetRoleUserIDField(_rolesStep.UserIDField)
            roleDef.Definition.SetRoleRoleIDField(_rolesStep.RoleIDField)
        End If
    End Sub

#End Region

#Region "Buttons"

    Protected Overrides Sub OnHelpClicked(ByVal e As EventArgs)
        Dim key As String = "SecurityWizard"
        If CurrentStep IsNot Nothing Then key &= CurrentStep.Name
        HelpMenuHandler.ShowHelp(Me, key)
    End Sub

    Friend Sub RequestHelp(ByVal e As EventArgs)
        OnHelpClicked(e)
    End Sub

    Protected Overrides Sub OnCancelClicked(ByVal e As EventArgs)
        CloseFormWithoutSaving()
        _parentDlg.Close()
    End Sub

    ''' <summary>Unless Finish saved, the security type Web.config had before the wizard is put back.</summary>
    Friend Sub CloseFormWithoutSaving()
        If _finished Then Return
        _finished = True
        If RoleBasedSecurityType.secType <> _originalType OrElse RoleBasedSecurityType.roleType <> _originalRoles Then
            WriteSecurityType(_originalType, _originalRoles)
        End If
    End Sub

    ''' <summary>Finish: the current step validates, then the security settings are saved and the dialog closes.</summary>
    Protected Overrides Sub OnFinishClicked(ByVal e As EventArgs)
        Dim validation As New CancelEventArgs()
        If CurrentStep IsNot Nothing Then CurrentStep.OnValidateStep(validation)
        If validation.Cancel Then Return
        Cursor = Cursors.WaitCursor
        Try
            ApplySecurityType()
            Select Case SelectedSecurityType
                Case "ProprietorySecurity"
                    If Not _userStep.LinkTableIfNecessary() OrElse Not _rolesStep.LinkTableIfNecessary() Then Return
                    ApplyTables()
                    For Each def As XmlTableDefinition In Designer.SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinitions(False)
                        If def.FilePath <> "" Then def.SaveXML(def.FilePath)
                    Next
                    ' BaseClasses' sign-in reads the users from the table class this names.
                    Dim settings As New WebConfigSettings(False)
                    settings.SetAppSetting(ApplicationSettings.ConfigurationKey.UserIdentityTable, NamingPolicy.GetTableAccessTypeName(TableNamingManager.GetTableUniqueName(LinkedTable(UserTableUniqueName))))
                    settings.Save(False)
                Case "ActiveDirectory"
                    _roleManagerStep.SaveSettings(validation)
                Case "SharePoint"
                    _spStep.SaveSettings(validation)
            End Select
            If validation.Cancel Then Return
            If SelectedSecurityType <> "None" Then
                SavePagePermissions(_pagesStep.GetChangedPagePermissions())
                _pagesStep.UpdateDesignerSettings()
                CreateSignInPages(DeviceSizeEnum.Large)
                CreateSignOutPages(DeviceSizeEnum.Large)
            End If
            NeedRebuild = True
            _finished = True
            _parentDlg.DialogResult = DialogResult.OK
            _parentDlg.Close()
        Catch ex As Exception
            MessageBox.Show("Error saving security settings:  " & ex.Message, "Security Wizard", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Writes each changed page's required roles (keyed by its .xml path) into the page's
    ''' LoginRequired: in its definition, or in the layout's page settings where it has none.
    ''' </summary>
    Private Shared Sub SavePagePermissions(ByVal permissions As Hashtable)
        For Each entry As DictionaryEntry In permissions
            Dim xmlPath As String = CStr(entry.Key)
            Dim roles As String = CStr(entry.Value)
            If File.Exists(xmlPath) Then
                Dim page As New ComponentDefinition(xmlPath)
                page.CreateOrUpdateSelfAttribute("LoginRequired", roles)
                If PageBuilder.PageUtils.IsWriteAllowed(xmlPath, False, True, "saved", False) Then page.PrintToFile(xmlPath)
            Else
                Dim htmlPath As String = Path.ChangeExtension(xmlPath, ".html")
                If Not File.Exists(htmlPath) OrElse Not PageBuilder.PageUtils.IsWriteAllowed(htmlPath, False, True, "saved", False) Then Continue For
                Dim html As String = PanelTemplateManager.SetAttributeValue(RoleBasedSecurityWizardUtils.GetLayoutHTML(htmlPath), "BaseClasses:BasePageSettings", "LoginRequired", roles)
                SharedUtils.WriteTextFile(htmlPath, html, False, True, "UTF8")
            End If
        Next
    End Sub

#End Region

#Region "Sign-in and signed-out pages"

    ''' <summary>
    ''' Makes the application's sign-in page for the device size from the project template where it
    ''' is missing; with no sign-in page set yet, the page builder sets the security folder's
    ''' SignIn page.
    ''' </summary>
    Friend Shared Sub CreateSignInPages(ByVal deviceSize As DeviceSizeEnum)
        If String.IsNullOrEmpty(ApplicationFunctions.GetSignInPage(deviceSize)) Then SecurityPageBuilder(deviceSize, "Sign In", "SignIn").SetApplicationSignInPage()
        CreatePageFromTemplate(ApplicationFunctions.GetSignInPage(deviceSize))
    End Sub

    Friend Shared Sub CreateSignOutPages(ByVal deviceSize As DeviceSizeEnum)
        If String.IsNullOrEmpty(ApplicationFunctions.GetSignedOutPage(deviceSize)) Then SecurityPageBuilder(deviceSize, "Sign Out", "SignOut").SetApplicationSignOutPage()
        CreatePageFromTemplate(ApplicationFunctions.GetSignedOutPage(deviceSize))
    End Sub

    ''' <summary>The page builder of the application's page of the panel type in its security folder.</summary>
    Private Shared Function SecurityPageBuilder(ByVal deviceSize As DeviceSizeEnum, ByVal panelType As String, ByVal pageName As String) As PreDefinedPageBuilder
        Dim page As New PreDefinedPageProperties()
        page.ApplicationSourceDirectory = SharedUtils.GetApplicationDirectory()
        page.DestinationDirectory = ApplicationFunctions.GetSecurityDirectory(False)
        page.DestinationLayoutPageName = pageName
        page.DeviceSize = deviceSize
        page.PanelProps.PanelTemplateObj = New PanelTemplate()
        page.PanelProps.PanelTemplateObj.PanelType = panelType
        Return New PreDefinedPageBuilder(page, Nothing)
    End Function

    ''' <summary>
    ''' Copies the page's files (layout, definition, page and its code-behind) from the project
    ''' template into the application, each only where the application lacks it, with the
    ''' template's namespace and name replaced by the application's.
    ''' </summary>
    Private Shared Sub CreatePageFromTemplate(ByVal pageUrl As String)
        If String.IsNullOrEmpty(pageUrl) Then Return
        Dim relative As String = pageUrl.Replace("/"c, Path.DirectorySeparatorChar).TrimStart("."c, Path.DirectorySeparatorChar)
        Dim basePath As String = relative.Substring(0, relative.Length - Path.GetExtension(relative).Length)
        Dim language As String = "vb"
        If AppInfoSettings.Current.GetCodeLanguageFromString() = System.Management.CodeLanguage.CSharp Then language = "cs"
        For Each ext As String In New String() {".html", ".xml", Path.GetExtension(relative), Path.GetExtension(relative) & "." & language}
            Dim source As String = Path.Combine(ApplicationFunctions.GetApplicationProjectTemplatePath(), basePath & ext)
            Dim target As String = Path.Combine(SharedUtils.GetApplicationDirectory(), basePath & ext)
            If Not File.Exists(source) OrElse File.Exists(target) Then Continue For
            Directory.CreateDirectory(Path.GetDirectoryName(target))
            Dim text As New System.Text.StringBuilder(CommonUtils.ReadTextFile(source))
            Dim projectNamespace As String = ApplicationFunctions.GetApplicationNamespace()
            Dim appName As String = ApplicationFunctions.GetApplicationName()
            text.Replace("{ProjectNamespace}", projectNamespace)
            text.Replace("ProjectNamespace", projectNamespace)
            text.Replace("{ProjectTemplate}", appName)
            text.Replace("ProjectTemplate", appName)
            SharedUtils.WriteTextFile(target, text.ToString(), False, True, "UTF8")
        Next
    End Sub

#End Region

    ''' <summary>The security type step ("Step0"): one radio button for each type; Active Directory needs its licence.</summary>
    Private Class SecurityTypeStep
        Inherits TSWizards.BaseStep

        Friend TypeButtons As New List(Of RadioButton)

        Friend Sub New(ByVal currentType As String)
            MyBase.New()
            StepTitle = "Security Type"
            StepDescription = "Select how users of your application sign in and which roles they have."
            For i As Integer = 0 To SecurityTypes.GetLength(0) - 1
                Dim button As New RadioButton()
                button.Name = "rbtnType" & i
                button.Text = SecurityTypes(i, 0)
                button.AutoSize = True
                button.Location = New Point(24, 80 + 28 * i)
                button.Checked = (SecurityTypes(i, 1) = currentType)
                AddHandler button.CheckedChanged, AddressOf TypeChanged
                TypeButtons.Add(button)
                Controls.Add(button)
            Next
            TypeButtons(1).Name = "rbtnRBS"
            TypeButtons(2).Enabled = ADEnabled
            If SelectedIndex = 0 AndAlso currentType <> "None" Then TypeButtons(1).Checked = True
        End Sub

        Friend ReadOnly Property SelectedIndex() As Integer
            Get
                For i As Integer = 0 To TypeButtons.Count - 1
                    If TypeButtons(i).Checked Then Return i
                Next
                Return 0
            End Get
        End Property

        Private Sub TypeChanged(ByVal sender As Object, ByVal e As EventArgs)
            If CType(sender, RadioButton).Checked AndAlso Wizard IsNot Nothing Then CType(Wizard, SecurityWizard).SetPath()
        End Sub

        Public Overrides Sub OnValidateStep(ByVal e As CancelEventArgs)
            CType(Wizard, SecurityWizard).ApplySecurityType()
        End Sub
    End Class

End Class
End Namespace
