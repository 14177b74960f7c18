Imports GalvaVik.Designer
Imports GalvaVik.Designer.Logging
Imports GalvaVik.Tools

Namespace DesignerUI.Main
Partial Friend Class MainForm
  Inherits Form

#Region "Event Handlers"

#Region "Build Menu Handlers"

  Private Sub miBuild_RunUsingDWS_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miBuild_RunUsingDWS.Click
    If Not DesignerSettings.Current.RunUsingIIS Then
      Me.miBuild_UsePreCompilation.Enabled = False
      Exit Sub
    End If
    Me.miBuild_UsePreCompilation.Enabled = False
    DesignerSettings.Current.RunUsingIIS = Not DesignerSettings.Current.RunUsingIIS
    Me.miBuild_RunUsingIIS.Checked = DesignerSettings.Current.RunUsingIIS
    Me.miBuild_RunUsingDWS.Checked = Not DesignerSettings.Current.RunUsingIIS

    WebServerUtils.SetIIS(DesignerSettings.Current.RunUsingIIS)

    If TabInterface.IsDesignAndPreviewTabSelected(False) Then
      If DesignerUI.Main.MainForm.Instance.CurrentDesignAndPreviewPage Is Nothing Then
        DesignerUI.Main.MainForm.Instance.objPagePropertiesTabControl.RefreshDesignAndPreviewTab(False)
      End If
      DesignerUI.Main.MainForm.Instance.CurrentDesignAndPreviewPage.RefreshTree(False, True)
    End If
  End Sub

  Private Sub miBuild_RunApplication_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miBuild_RunApplication.Click
    If Not SaveBlockEditor() Then Exit Sub

    Me.objOutputArea.Clear()
    BuildMenuHandler.RunApplication(False, Nothing)

  End Sub

  Private Sub miBuild_BuildBeforeRunning_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miBuild_BuildBeforeRunning.Click
    DesignerSettings.Current.GenerateOnRun = Not DesignerSettings.Current.GenerateOnRun
    Me.miBuild_BuildBeforeRunning.Checked = DesignerSettings.Current.GenerateOnRun
  End Sub

  Private Sub miBuild_RunAfterBuild_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miBuild_RunAfterBuild.Click
    DesignerSettings.Current.RunAfterBuild = Not DesignerSettings.Current.RunAfterBuild
    Me.miBuild_RunAfterBuild.Checked = DesignerSettings.Current.RunAfterBuild
  End Sub

  Private Sub miBuild_OverrideReadOnly_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miBuild_OverrideReadOnly.Click
    Dim popupDialog As New SourceControl
    Dim dlgResult As DialogResult = popupDialog.ShowDialog()

    If dlgResult = DialogResult.OK Then
      DesignerSettings.Current.OverrideReadOnly = SourceControl.canOverWrite
      CanOverwriteReadOnlyFiles = SourceControl.canOverWrite
    End If
  End Sub

  Private Sub miBuild_UsePreCompilation_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miBuild_UsePreCompilation.Click
    DesignerSettings.Current.UsePreCompilation = Not DesignerSettings.Current.UsePreCompilation
    Me.miBuild_UsePreCompilation.Checked = DesignerSettings.Current.UsePreCompilation
  End Sub

  Private Sub miTools_ApplicationOptions_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miTools_ApplicationOptions.Click
    If DialogIsOpen Then Exit Sub
    Dim openedCorrectly As Boolean = False
    Dim appSettings As AppInfoSettings = Nothing
    BuildMenuHandler.ApplicationOptions(openedCorrectly, appSettings, True, False)
  End Sub

  Private Sub miBuild_Cancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miBuild_Cancel.Click
    BuildMenuHandler.CancelBuild(True)
  End Sub

  Private Sub miHelp_Contents_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miHelp_Contents.Click
    HelpMenuHandler.Contents(True, 1)
  End Sub

  Private Sub miDeploy_EditAssemblyInfo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miDeploy_EditAssemblyInfo.Click
    BuildMenuHandler.EditAssemblyInfo(False)
  End Sub

  Private Sub miDeploy_DeploymentWizard_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miDeploy_DeploymentWizard.Click
    BuildMenuHandler.GenerateDeploymentWizard()
  End Sub

  Private Sub miDeploy_RunTroubleShootingWizard_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miDeploy_RunTroubleShootingWizard.Click
    If DialogIsOpen Then Exit Sub
    WebBrowserUtils.RunTroubleShootingWizard()
  End Sub

  Private Sub miDeploy_DeployToProduction_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miDeploy_DeployToProduction.Click
    HelpMenuHandler.ShowHelp(Me, "DeployingApplications")
  End Sub

  Private Sub miDeploy_Troubleshooting_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miDeploy_Troubleshooting.Click
    HelpMenuHandler.ShowHelp(Me, "TroubleshootingApplication")
  End Sub

#End Region

#Region "Help Menu Handlers"

  Private Sub miHelp_SearchKnowledgeBase_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miHelp_SearchKnowledgeBase.Click
    HelpMenuHandler.SearchKnowledgeBase()
  End Sub

  Private Sub miHelp_Part_1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miHelp_Part_1.Click
    HelpMenuHandler.Contents(False, 1)
  End Sub

  Private Sub miHelp_Part_2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miHelp_Part_2.Click
    HelpMenuHandler.Contents(False, 2)
  End Sub

  Private Sub miHelp_Part_3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miHelp_Part_3.Click
    HelpMenuHandler.Contents(False, 3)
  End Sub

  Private Sub miHelp_Part_4Formula_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miHelp_Part_4Formula.Click
    HelpMenuHandler.ShowHelp(Me, "OnlineHelp_Part_4_Formula")
  End Sub

  Private Sub miHelp_Part_4_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miHelp_Part_4.Click
    HelpMenuHandler.Contents(False, 4)
  End Sub

  Private Sub miHelp_Part_5_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miHelp_Part_5.Click
    HelpMenuHandler.Contents(False, 5)
  End Sub

  Private Sub miHelp_Part_6_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miHelp_Part_6.Click
    HelpMenuHandler.Contents(False, 6)
  End Sub

  Private Sub miHelp_Part_7_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miHelp_Part_7.Click
    HelpMenuHandler.Contents(False, 7)
  End Sub

  Private Sub miHelp_Part_8_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miHelp_Part_8.Click
    HelpMenuHandler.Contents(False, 8)
  End Sub

  Private Sub miHelp_Part_9_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miHelp_Part_9.Click
    HelpMenuHandler.Contents(False, 9)
  End Sub

  Private Sub miHelp_Part_10_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miHelp_Part_10.Click
    HelpMenuHandler.Contents(False, 10)
  End Sub

  Private Sub miHelp_PrintableManual_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miHelp_PrintableManual.Click
    HelpMenuHandler.PrintableManual()
  End Sub

  Private Sub miHelp_TrainingVideos_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miHelp_Support_TrainingVideos.Click
    HelpMenuHandler.ShowVideo("Video:TrainingVideo")
  End Sub

  Private Sub miHelp_TechnicalSupport_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miHelp_Support_TechnicalSupport.Click
    HelpMenuHandler.TechnicalSupport()
  End Sub

  Private Sub miHelp_UserForum_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miHelp_Support_UserForum.Click
    HelpMenuHandler.UserForum()
  End Sub

  Private Sub miBuild_AspNetReg_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miBuild_AspNetReg.Click
    HelpMenuHandler.AspNetRegIIS()
  End Sub

  Private Sub miHelp_Download_OptionalThemes_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miHelp_Download_OptionalThemes.Click
    If LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.AdditionalPageStyles) = False Then
      LicenseManager.ShowFeatureMessage(LicenseFeatures.Features.AdditionalPageStyles)
      Return
    End If
    HelpMenuHandler.DownloadOptionalThemes()
  End Sub

  Private Sub miHelp_Buy_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miHelp_Buy.Click
    HelpMenuHandler.Buy()
  End Sub

  Private Sub miHelp_Activate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miHelp_Activate.Click
    HelpMenuHandler.Activate()
  End Sub

  Private Sub miHelp_About_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miHelp_About.Click
    HelpMenuHandler.AboutDialog()
  End Sub

  Private Sub miCustomize_Baseclasses_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miCustomize_OnlineBaseclasses.Click
    HelpMenuHandler.OnlineBaseClasses()
  End Sub

  Private Sub miHelp_SystemInfo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miHelp_SystemInfo.Click
    Using dialog As New SystemInfoDialog()
      dialog.ShowDialog()
    End Using
  End Sub

#End Region

#End Region

#Region "Tool Bar and Main Menu Enable/Disable"

  Friend Sub EnableOrDisableButtons(ByVal enableStates As DesignerUI.Main.MainForm.ToolbarEnableState)
    If ContextManager.IsUILocked() Then Exit Sub

    If enableStates.Save Then
      ContextManager.SaveContext = ContextManager.SaveState.FileEditInProgress
    Else
      ContextManager.SaveContext = ContextManager.SaveState.Disabled
    End If

    If Me.miEdit_Delete.Text = "&Delete" Then
      Me.EnableOrDisableDeleteButton(enableStates.Delete)
    End If
  End Sub

  Friend Sub UpdateSecurityEnabledButton(ByVal flag As Boolean)
    ' This routine does two things ..
    ' 1. This tracks if user has selected off/on from Show I/O screen by passing in param. 
    ' 2. It is also used at startup when not in Show I/O screen and this param is ignored.

    If flag = False Then 'turned off 
      Me.tbbSecurityEnabled.Enabled = False
      Me.miView_SecurityEnabled.Enabled = False
      Me.tbbSecurityEnabled.Text = "Security: Off"
      Me.miView_SecurityEnabled.Checked = False
      Me.tbbSecurityEnabled.ToolTipText = ""
      Exit Sub
    End If
    Dim settings As New WebConfigSettings(False)
    Dim value As Boolean = False
    If Not settings Is Nothing Then

      Dim setting As AppSettingsItem = settings.GetAppSetting(BaseClasses.Configuration.ApplicationSettings.ConfigurationKey.AuthenticationType)

      If Not setting Is Nothing AndAlso Not setting.Value Is Nothing AndAlso Not (setting.Value.Trim = "") AndAlso Not setting.Value = "None" Then

        Me.tbbSecurityEnabled.Enabled = True
        Me.miView_SecurityEnabled.Enabled = True
        Dim src As Image = LoadImageResource("Standard16.gif")

        ' Set tbbSecurityEnabled, miView_SecurityEnabled Text and Image
        setting = settings.GetAppSetting(BaseClasses.Configuration.ApplicationSettings.ConfigurationKey.SecurityDisabled)
        If Not setting Is Nothing Then
          If setting.Value = "" Then GoTo ShowSecurityOn
          If Not Boolean.TryParse(setting.Value, value) Then GoTo ShowSecurityOn
          If value = True Then GoTo ShowSecurityOff
        End If

ShowSecurityOn:
        Me.tbbSecurityEnabled.Text = "Security: On"
        Me.miView_SecurityEnabled.Checked = True
        Me.tbbSecurityEnabled.Image = GetSubImage(src, 53, New System.Drawing.Size(16, 16))
        Me.tbbSecurityEnabled.ToolTipText = "Switch Off Security"
        Exit Sub

ShowSecurityOff:
        Me.tbbSecurityEnabled.Text = "Security: Off"
        Me.miView_SecurityEnabled.Checked = False
        Me.tbbSecurityEnabled.Image = GetSubImage(src, 63, New System.Drawing.Size(16, 16))
        Me.tbbSecurityEnabled.ToolTipText = "Switch On Security"
        Exit Sub
      Else
        Me.tbbSecurityEnabled.Enabled = False
        Me.miView_SecurityEnabled.Enabled = False
        Me.miView_SecurityEnabled.Checked = False
      End If
    Else
      ' In all other cases - disable 
      Me.tbbSecurityEnabled.Enabled = False
      Me.miView_SecurityEnabled.Enabled = False
      Me.tbbSecurityEnabled.Text = "Security: Off"
      Me.miView_SecurityEnabled.Checked = False
    End If
  End Sub

  Friend Sub EnableOrDisableDeleteButton(ByVal flag As Boolean)
    If ContextManager.IsUILocked OrElse BuildProgressEventHandler.BuildInProgress Then Exit Sub

    Me.miEdit_Delete.Enabled = flag
  End Sub

  Friend Sub EnableOrDisableUndoButton(ByVal flag As Boolean)
    If ContextManager.IsUILocked Then Exit Sub

    Me.tbbUndo.Enabled = flag
    Me.miEdit_Undo.Enabled = flag
  End Sub

  Friend Sub EnableOrDisableRedoButton(ByVal flag As Boolean)
    If ContextManager.IsUILocked Then Exit Sub

    Me.tbbRedo.Enabled = flag
    Me.miEdit_Redo.Enabled = flag
  End Sub

  Friend Sub EnableOrDisableSaveButton(ByVal flag As Boolean)
    If ContextManager.IsUILocked Then Exit Sub

    Me.tbbSave.Enabled = flag
    Me.miFile_Save.Enabled = flag
  End Sub

#End Region

#Region "Main Form Initialization, Activation and Window Moves"

  Friend Shared Sub StatusBarMessage(ByVal text As String)
    Dim form As MainForm = MainForm.Instance
    form.objMainStatusBar.Text = text
  End Sub

  Friend Sub ObjmainStatusbar_Clicked(ByVal sender As Object, ByVal e As EventArgs) Handles objMainStatusBar.Click
    If objMainStatusBar.Text = buildFailedMsg Then
      Dim strErrors As String = ""
      If BuildMenuHandler.Errors.Count > 0 Then
        For Each err As String In BuildMenuHandler.Errors
          strErrors = strErrors & err & ControlChars.NewLine
        Next
      End If
      BuildMenuHandler.Errors.Clear()
      StatusMessage.Show(StatusMessage.MessageLevel.InternalError, strErrors, StatusMessage.MessagePriority.High, True)
    End If
  End Sub

  Friend Sub InitializeMainForm()

    startAppwizFlg = False
    Dim startupMessage As String = Nothing
    Dim dialogMessage As String = ""
    Dim mainWindowInitializationError As Boolean = False
    Dim mainWindowInitialized As Boolean = False
    Try
      Dim s As StatusDialog = Nothing
      ContextManager.LockDesignerUI(s)

      BaseClasses.Utils.MiscUtils.InitializeEventLogging(eventLogSource)

      Dim aGoodLicenseExists As Boolean = False
      ContextManager.SetNoValidLicense()
      mainWindowInitialized = True
      Dim activationFinished As Boolean = False

      If DesignerSettings.Current.ConnectionState = False Then
        IsOffline = False
        SetOfflineProp(True)
        ' Set the connection state to be the default "connected"
        If Not IsOffline Then DesignerSettings.Current.ConnectionState = True
      End If

      While Not aGoodLicenseExists And Not mainWindowInitializationError
        Dim skipActivation As Boolean = False
        Try
          LicenseManager.GetLicense()

          Try
            LicenseManager.CheckLicense()
          Catch ex As Exception
            Dim buttons As MessageBoxButtons = MessageBoxButtons.YesNo
            If ex.Message.Contains("on another machine") OrElse ex.Message.Contains("No license was found") Then
              buttons = MessageBoxButtons.OK
              mainWindowInitializationError = True
            End If
            Dim dlg As DialogResult = MessageBox.Show(ex.Message, "License Problem", buttons)
            If dlg = DialogResult.No Then
              ' if they refuse to give activation new key then exit the designer.
              mainWindowInitializationError = True
            ElseIf Not (IsNothing(XheoLicensedComponent.License)) Then
              XheoLicensedComponent.ClearAll()
              LicenseManager.SaveClientKey("", True)
            End If
            Throw ex
          End Try

          LicenseFeatures._productLevel = XheoLicensedComponent.License.Type
          If XheoLicensedComponent.License.Type = "Subscriber" Then
            LicenseFeatures._productLevel = "Enterprise"
          End If
          LicenseFeatures.SetFeatures(True)

          If LicenseManager.IsTrial(Nothing) AndAlso activationFinished = False Then
            'test for demo mode
            ShowFreeStartup(startupMessage)
          End If

          If ActivationClient.RequiresActivateVerify() Then
            Try
              Dim s2 As Tools.sRC = ActivationClient.ActivateVerify(False, "")
              If s2.S Then
                aGoodLicenseExists = True
                If ActivationClient.BuildNum > 0 Then
                  Instance.UpdateToolBarBuildCount(ActivationClient.BuildNum)
                End If
              Else
                Dim msg1 As String = s2.M
                msg1 = msg1 & ControlChars.NewLine & HelpMenuHandler.GetErrorIDInfoMsg("")
                MessageBox.Show(msg1, "License Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                aGoodLicenseExists = False
              End If
            Catch ex1 As Exception
              aGoodLicenseExists = True
            End Try
          Else
            aGoodLicenseExists = True
          End If
        Catch ex As Exception
          aGoodLicenseExists = False
        End Try
        If Not aGoodLicenseExists And Not skipActivation And Not mainWindowInitializationError Then
          ' Show Activation screen with appropriate message
          ActivationDialog.IsInitializing = True
          Dim activationDialogObject As New ActivationDialog
          ActivationDialog.IsInitializing = False

          Dim activationResult As DialogResult = activationDialogObject.ShowDialog(Me)
          activationFinished = True
          If ActivationClient.BuildNum > 0 Then
            Instance.UpdateToolBarBuildCount(ActivationClient.BuildNum)
          End If
          If activationResult = DialogResult.Cancel Then
            startAppwizFlg = False
            ignoreStartAppwizFlg = True
            mainWindowInitializationError = True
          End If
        End If
      End While

      If Not mainWindowInitializationError Then
        Cursor.Current = Cursors.WaitCursor
        ContextManager.SetNoOpenApplication()
      Else
        OnExit(True)
      End If

      StatusBarMessage(Nothing)
      If DesignerSettings.Current.FirstApplication Then
        Tracking.EndTracking()
      End If
      If Not mainWindowInitializationError AndAlso Not ignoreStartAppwizFlg Then
        If LicenseManager.IsTrial(Nothing) AndAlso
           Instance.miFile_RecentApplications.MenuItems.Count = 0 Then
          startAppwizFlg = True
        End If
      End If
      ' The new top of tree item sometimes causes this to crash because
      ' of an object disposed exception.  This prevents the crash from 
      ' occuring.
      If Not objMainTabControl.tabctrlTabs.SelectedTab Is Nothing Then
        If Not objMainTabControl.tabctrlTabs.SelectedTab.StartFocus Is Nothing Then
          If objMainTabControl.tabctrlTabs.SelectedTab.StartFocus.IsDisposed Then
            objMainTabControl.tabctrlTabs.SelectedTab.StartFocus = Nothing
          End If
        End If
      End If

      objMainTabControl.Focus()
    Catch ex As Exception
      If mainWindowInitialized = False Then
        dialogMessage = ex.Message
        If Not ex.InnerException Is Nothing Then
          dialogMessage = dialogMessage & ControlChars.NewLine & ex.InnerException.Message
        End If
      End If

    Finally
      ContextManager.UnLockDesignerUI()
    End Try

    If mainWindowInitialized Then Exit Sub
    Dim finalMessage As String = "Application Builder failed to initialize."
    finalMessage = finalMessage & " The program must be run as administrator." & ControlChars.NewLine & ControlChars.NewLine & dialogMessage
    MessageBox.Show(finalMessage, "System failure", MessageBoxButtons.OK, MessageBoxIcon.Error)
    OnExit(True)
  End Sub

  Friend ReadOnly Property IsActivated() As Boolean
    Get
      Return _isActivated
    End Get
  End Property

  Private Sub DesignerMainForm_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
    _isActivated = True

    If _initialActivation Then

      _initialActivation = False
      TracingUtils.LogTracingMessage("Designer:Start", False, 1)

      Me.StartPosition = FormStartPosition.CenterScreen
      If Not DesignerSettings.Current.WindowLocationX = "" AndAlso
         Not DesignerSettings.Current.WindowLocationY = "" Then
        Dim pointX As Int16 = 0
        Dim pointY As Int16 = 0
        Dim resolutionToUseX As String = DesignerSettings.Current.WindowLocationX
        If Not resolutionToUseX = "" Then
          pointX = Convert.ToInt16(resolutionToUseX)
        End If
        Dim resolutionToUseY As String = DesignerSettings.Current.WindowLocationY
        If Not resolutionToUseY = "" Then
          pointY = Convert.ToInt16(resolutionToUseY)
        End If
        Me.Location = New System.Drawing.Point(pointX, pointY)
      End If
      If Not DesignerSettings.Current.WindowWidth = "" AndAlso
         Not DesignerSettings.Current.WindowHeight = "" Then
        Me.Height = Convert.ToInt16(DesignerSettings.Current.WindowHeight)
        Me.Width = Convert.ToInt16(DesignerSettings.Current.WindowWidth)
      Else
        Me.Size = New System.Drawing.Size(1024, 768)
        Me.WindowState = FormWindowState.Maximized
      End If
      If DesignerSettings.Current.WindowState = "maximized" Then
        Me.WindowState = FormWindowState.Maximized
      End If

      KillSplashScreen()

      InitializeMainForm()
      If LicenseManager.IsTrial(Nothing) = False Then
        Tracking.EndTracking()
      End If
    End If

    If TabInterface.IsDesignAndPreviewTabSelected(False) AndAlso
       MainForm.Instance.CurrentDesignAndPreviewPage.ShowLivePreview = False Then
      If Not MainForm.Instance.CurrentStateManager Is Nothing Then
        MainForm.Instance.CurrentStateManager.CheckForOutOfDesignerChanges()
      End If
    End If

    If Not AppInfoSettings.Current Is Nothing AndAlso
       Not String.IsNullOrEmpty(AppInfoSettings.Current.GetOptionString("ApplicationType", Nothing, "", GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large)) Then

      Dim appType As SharedUtils.ApplicationProjectType = AppInfoSettings.Current.GetAppType()
      If appType = SharedUtils.ApplicationProjectType.WebSite OrElse
         appType = SharedUtils.ApplicationProjectType.WebApplicationForDotNet Then

        If Not String.IsNullOrEmpty(SharedUtils.GetApplicationPath("", "", "")) Then
          Dim sln As VS2005SolutionFile = VS2005SolutionFile.Instance("")
          If Not sln Is Nothing AndAlso Not String.IsNullOrEmpty(sln.SolutionFilePath) AndAlso
             System.IO.File.Exists(sln.SolutionFilePath) Then
            sln.CheckForOutOfDesignerChanges()
          Else
            VS2005SolutionFile.ResetInstance()
          End If
        End If
      End If

    End If

    If Not IsNothing(objTreeViewContent) Then
      objTreeView.Activate()
    End If

    If startAppwizFlg = True Then
      ignoreStartAppwizFlg = True
      startAppwizFlg = False
      Instance.StartAppWizard(False, AppWizard.EditMode.NewApplication)
    End If

    objMainTabControl.Focus()
    objMainTabControl.StartPage.Focus()
    objMainTabControl.StartPage.btnNewApplication.Focus()
    _initialized = True
  End Sub

  Private Sub TriggerUIRedraw(ByVal sender As Object, ByVal e As EventArgs)
    Dim ctl As Control = CType(sender, Control)
    RemoveHandler ctl.GotFocus, AddressOf TriggerUIRedraw

    ' HACK: this is a commonly failing call. Avoid throwing an exception if this occcurs.
    ' Only fails under VSIP scenarios.
    Try
      If Not IsNothing(objMainTabControl) AndAlso
         Not IsNothing(objPagePropertiesSourcePage) AndAlso
         (objMainTabControl.GetSelectedTab() Is objMainTabControl.tabPageClassControl OrElse
          objMainTabControl.GetSelectedTab() Is objMainTabControl.tabPageClassPage) AndAlso
         Not IsNothing(objPagePropertiesSourcePage.codeBehindSyntaxEditor) Then

        objPagePropertiesSourcePage.codeBehindSyntaxEditor.Dock = DockStyle.Bottom
        objPagePropertiesSourcePage.codeBehindSyntaxEditor.Dock = DockStyle.Fill
      End If
    Catch
    End Try
  End Sub

  Friend Sub RefreshCodeEditor(Optional ByVal prompt As Boolean = False)
    If Not IsNothing(objMainTabControl) AndAlso
       Not IsNothing(objPagePropertiesSourcePage) AndAlso
       (objMainTabControl.GetSelectedTab() Is objMainTabControl.tabPageClassControl OrElse
        objMainTabControl.GetSelectedTab() Is objMainTabControl.tabPageClassPage) Then
      If prompt = True Then
        objPagePropertiesSourcePage.RefreshContentsForEditorReload()
      Else
        objPagePropertiesSourcePage.RefreshContents()
      End If
    End If
  End Sub

  Private Sub DesignerMainForm_Deactivate(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Deactivate
    _isActivated = False
    If Not IsNothing(objTreeViewContent) Then
      objTreeView.Deactivate()
    End If

    If Not IsNothing(objTreeViewContent) Then
      objTreeView.Deactivate()
    End If
  End Sub

  Private Sub DesignerMainForm_LocationChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.LocationChanged
    If _initialized Then
      If Me.Location.X >= 0 AndAlso Me.Location.Y > 0 Then
        Dim windowLocationX As String = Me.Location.X.ToString
        If Not DesignerSettings.Current.WindowLocationX = windowLocationX Then
          DesignerSettings.Current.WindowLocationX = windowLocationX
        End If
        Dim windowLocationY As String = Me.Location.Y.ToString
        If Not DesignerSettings.Current.WindowLocationY = windowLocationY Then
          DesignerSettings.Current.WindowLocationY = windowLocationY
        End If
      End If
    End If
  End Sub

  Private Sub DesignerMainForm_SizeChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.SizeChanged
    'Capture the Size correctly [there is an issue when the Form is minimized we don't want to save that]
    If _initialized AndAlso (Me.WindowState <> FormWindowState.Minimized) Then
      Dim windowWidth As String = ""
      Dim windowHeight As String = ""
      Dim windowState As String = ""

      If Me.WindowState = FormWindowState.Maximized Then
        windowState = "maximized"
      End If

      If Not DesignerSettings.Current.WindowState = windowState Then
        DesignerSettings.Current.WindowState = windowState
      End If

      'Update the Designer settings when the size has these conditions, (As Sometimes the width and Height incorrectly get 0,0)
      If Me.Width > 0 AndAlso Me.Height > 0 Then
        windowWidth = Me.Width.ToString
        windowHeight = Me.Height.ToString
        If Not (DesignerSettings.Current.WindowWidth = windowWidth) AndAlso
           Not (windowWidth = "") Then
          DesignerSettings.Current.WindowWidth = windowWidth
        End If
        If Not (DesignerSettings.Current.WindowHeight = windowHeight) AndAlso
           Not (windowHeight = "") Then
          DesignerSettings.Current.WindowHeight = windowHeight
        End If
      End If

    End If
  End Sub

  Private Sub MainForm_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
    If Exiting Then Return
    If Not OnExit(False) Then
      e.Cancel = True
    End If
  End Sub

#End Region

#Region "Variable Declarations"

  Private WithEvents _tim As Timer

#End Region

End Class
End Namespace
