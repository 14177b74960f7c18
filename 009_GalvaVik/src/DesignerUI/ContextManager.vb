' Keeps the main window's menus, toolbar buttons, title and selected tab in line with what the
' designer is doing: no valid license, no application open, an application open, a tree node
' selected, a build or relink running, or the UI locked. Every routine reaches the single main
' form through MainForm.Instance and sets Enabled, Checked or Visible flags on its items directly.
' The shared state is the lock flag and the save state. LockDesignerUI must be paired with
' UnLockDesignerUI, which clears the lock before RestoreMenuEnabling so that the open and no-open
' layouts, which return early while locked, actually run. Tree-node selection drives the per-page
' rules for run and build current page, delete and layout-page enabling.
#Region "Imports"
Imports System.Text
Imports GalvaVik.Designer
Imports GalvaVik.DesignerUI.Main
#End Region

Namespace DesignerUI

#Region "ContextManager class"
  ''' <summary>
  ''' All members are Shared, so one UI context exists per process and every caller sees the same
  ''' lock flag and save state.
  ''' </summary>
  Friend Class ContextManager

  #Region "Members"

    #Region "public members"
      ''' <summary>
      ''' Save state recorded in SaveContext. Every assignment in this class writes Disabled; the
      ''' two in-progress values are not set anywhere in this class.
      ''' </summary>
      <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
      Friend Enum SaveState
        [Disabled]
        [FileEditInProgress]
        [DatabaseEditInProgress]
      End Enum
    #End Region

    #Region "private members"
      ''' <summary>
      ''' True between LockDesignerUI and UnLockDesignerUI. Most routines that turn menus back on
      ''' check it and return without changes, so a tree click or tab change cannot re-enable menus
      ''' that a long operation disabled.
      ''' </summary>
      Private Shared _isUILocked As Boolean
      ''' <summary>
      ''' Backing store for SaveContext. It starts as Disabled, the enum's first value and so its
      ''' default.
      ''' </summary>
      Private Shared _saveContext As SaveState
    #End Region

  #End Region

  #Region "Properties"
    ''' <summary>
    ''' Read-only for callers; only LockDesignerUI and UnLockDesignerUI change the flag.
    ''' </summary>
    Friend Shared ReadOnly Property IsUILocked() As Boolean
      Get
        Return _isUILocked
      End Get
    End Property

    ''' <summary>
    ''' The setter only stores the value and makes no menu change of its own.
    ''' </summary>
    Friend Shared Property SaveContext() As SaveState
      Get
        Return _saveContext
      End Get
      Set(ByVal value As SaveState)
        _saveContext = value
        Dim mf As Main.MainForm = Main.MainForm.Instance
      End Set
    End Property

  #End Region

  #Region "Public methods"

    ''' <summary>
    ''' Called when unlocking. It picks the open-application or no-application layout from
    ''' ApplicationFunctions.IsApplicationOpen. Both targets return immediately while IsUILocked is
    ''' True, so the lock must already be cleared when this runs.
    ''' </summary>
    Friend Shared Sub RestoreMenuEnabling()
      If Designer.ApplicationFunctions.IsApplicationOpen Then
        ContextManager.SetOpenApplication()
      Else
        ContextManager.SetNoOpenApplication()
      End If
    End Sub

#Region "Title Methods"
    ''' <summary>
    ''' Builds "[app - ][page - ]GalvaVik Designer V&lt;major.minor.build&gt;[ &lt;level&gt;
    ''' Edition]". For example, app "Orders" with page "Default.aspx" gives "Orders - Default.aspx -
    ''' GalvaVik Designer V" plus the version.
    ''' </summary>
    Friend Shared Sub SetTitle()
      Dim mf As Main.MainForm = Main.MainForm.Instance
      Dim pageName As String = ""
      Dim productLevel As String
      Dim appName As String

      ' The page segment comes from the text of the tree's selected node. With no tree or no
      ' selection it stays empty and is left out of the title.
      If Not (mf.objTreeView Is Nothing) AndAlso Not (mf.objTreeView.SelectedNode Is Nothing) Then
        pageName = mf.objTreeView.SelectedNode.Text
      End If

      Dim sb As New StringBuilder()

      productLevel = LicenseFeatures.GetProductLevel
      appName = ApplicationFunctions.GetApplicationName

      ' A Nothing or empty application name drops the leading segment entirely, so the title never
      ' starts with a bare separator.
      If Not IsNothing(appName) AndAlso appName.Length > 0 Then
        sb.Append(appName & " - ")
      End If

      If pageName <> "" Then
        sb.Append(pageName & " - ")
      End If

      ' The fixed label and version are always present; only the application, page and edition
      ' parts are optional.
      sb.Append("GalvaVik Designer V")
      sb.Append(SharedUtils.GetVersionMajorMinorBuild())

      ' The edition suffix is added for any non-empty level except Enterprise. For example,
      ' application "Orders", no selected page and level "Standard" give "Orders - " followed by
      ' the label, the version and " Standard Edition".
      If Not IsNothing(productLevel) AndAlso productLevel.Length > 0 Then
        If productLevel <> LicenseFeatures.Levels.Enterprise Then
          sb.Append(" ")
          sb.Append(productLevel)
          sb.Append(" Edition")
        End If
      End If

      ' The build-count button is hidden for any level that differs from the trial feature string.
      ' This routine only ever hides it and never makes it visible again.
      If productLevel <> LicenseFeatures.GetFeatureString(LicenseFeatures.Features.Trial) Then
        mf.tbbCountbuild.Visible = False
      End If

      mf.Text = sb.ToString
    End Sub

#End Region

#Region "License Updated Event Handler"
    ''' <summary>
    ''' After a license change, the start page is refreshed first and the title is then rebuilt,
    ''' because the edition suffix and the build-count button both depend on the product level.
    ''' </summary>
    Friend Shared Sub SetLicnseContextUpdated()
      Dim mf As Main.MainForm = Main.MainForm.Instance
      mf.objMainTabControl.UpdateStartPage()
      ContextManager.SetTitle()
    End Sub

    Friend Shared Sub UpdateSecurityEnabledMenu()
      Dim mf As Main.MainForm = Main.MainForm.Instance

      ' The security item starts disabled and unchecked, so every early exit leaves it off: no
      ' application name, or an authentication type that is missing, blank or "None".
      mf.miView_SecurityEnabled.Checked = False
      mf.miView_SecurityEnabled.Enabled = False

      If ApplicationFunctions.GetApplicationName() = "" Then
        Exit Sub
      End If

      ' Settings are read through a WebConfigSettings instance created with False. A missing
      ' AuthenticationType entry is treated the same as "None".
      Dim wcs As WebConfigSettings = New WebConfigSettings(False)
      Dim ais2 As AppSettingsItem = wcs.GetAppSetting(BaseClasses.Configuration.ApplicationSettings.ConfigurationKey.AuthenticationType)
      If ais2 Is Nothing OrElse ais2.Value Is Nothing OrElse ais2.Value.Trim = "" OrElse ais2.Value = "None" Then
        mf.miView_SecurityEnabled.Checked = False
        mf.miView_SecurityEnabled.Enabled = False
      ElseIf Not wcs Is Nothing Then
        'check to see if this configuration value exists
        Dim securityEnabled As Boolean = False
        Dim ais As AppSettingsItem = wcs.GetAppSetting(BaseClasses.Configuration.ApplicationSettings.ConfigurationKey.SecurityDisabled)
        ' A missing, empty or non-Boolean SecurityDisabled value is written back as "False", so
        ' later reads find a valid entry. When TryParse fails it leaves the local Boolean False.
        If ais Is Nothing OrElse ais.Value = "" OrElse Not System.Boolean.TryParse(ais.Value, securityEnabled) Then
          'if not , lets set one and enable it
          wcs.SetAppSetting(BaseClasses.Configuration.ApplicationSettings.ConfigurationKey.SecurityDisabled, Boolean.FalseString)
        End If
        ' The item is checked when the SecurityDisabled value read above is absent, unparseable or
        ' parses as False, and unchecked only when it parses as True. For example, "false" parses
        ' to False and the item is checked; "True" leaves it unchecked. The local still holds the
        ' value read before the write-back, so that value decides.
        If ais Is Nothing OrElse ais.Value = "" OrElse Not System.Boolean.TryParse(ais.Value, securityEnabled) OrElse securityEnabled = False Then
          'if not enabled , lets enable it
          mf.miView_SecurityEnabled.Checked = True
        Else
          mf.miView_SecurityEnabled.Checked = False
        End If
        mf.miView_SecurityEnabled.Enabled = True
      End If

    End Sub
#End Region


#Region "Set Menuitem status based on current open applications"
    ''' <summary>
    ''' Puts the UI into the no-license layout. Unlike the open and no-open layouts it makes no
    ''' IsUILocked check, so it applies even during a lock. Most menu items and toolbar buttons are
    ''' disabled, tabs are removed, the tree is cleared and hidden, and the start page is refreshed.
    ''' </summary>
    Friend Shared Sub SetNoValidLicense()
      Dim mf As Main.MainForm = Main.MainForm.Instance

      mf.miFile_New.Enabled = False
      mf.miFile_New_Application.Enabled = False
      mf.miFile_New_DatabaseConnection.Enabled = False
      mf.miDatabase_New_DatabaseConnection.Enabled = False
      mf.miFile_New_Page.Enabled = False
      mf.miFile_OpenApplication.Enabled = False
      mf.miFile_CloseApplication.Enabled = False
      mf.miFile_Save.Enabled = False
      ' The stored save state goes to Disabled together with the save item and the save button.
      ContextManager.SaveContext = SaveState.Disabled

      mf.miEdit_Copy.Enabled = False
      mf.miEdit_Cut.Enabled = False
      mf.EnableOrDisableDeleteButton(False)
      mf.miEdit_Find.Enabled = False
      mf.miEdit_FindNext.Enabled = False
      mf.miEdit_GoTo.Enabled = False
      mf.miEdit_Paste.Enabled = False
      mf.miEdit_Redo.Enabled = False
      mf.miEdit_Replace.Enabled = False
      mf.miEdit_SelectAll.Enabled = False
      mf.miEdit_Undo.Enabled = False
      ' Passing False disables the delete button, unless the UI is locked, in which case the call
      ' does nothing.
      ContextManager.SetLayoutPageSelected(False)

      mf.miView_ApplicationExplorer.Enabled = False
      mf.miView_Toolbox.Enabled = False
      mf.miView_Property.Enabled = False
      mf.miView_Output.Enabled = False

      mf.miView_Refresh.Enabled = False
      mf.miView_LineNumbers.Enabled = False
      mf.miView_SafeCodeFilesOnly.Enabled = False
      mf.miView_AllCodeFiles.Enabled = False

      mf.miTools_ConvertToWS.Enabled = False
      mf.miTools_ConvertToWAP.Enabled = False
      mf.miTools_ConvertToWAPSP.Enabled = False
      mf.miTools_ApplicationWizard.Enabled = False
      mf.miTools_RoleBasedSecurity.Enabled = False
      mf.miTools_EmailServerSetup.Enabled = False

      mf.miView_Files.Enabled = False

      mf.miView_DatabaseFieldOrder.Enabled = False

      mf.miTools_ConfigureStartPage.Enabled = False

      ' The schema relink and virtual-key items go off through the shared helper, which keeps this
      ' list the same as in the other disabling layouts.
      DisableDatabaseOptions(mf)

      mf.miCustomize_CodeTelescope.Enabled = False
      mf.miCustomize_LaunchVisualStudio.Enabled = False

      mf.miDatabase.Enabled = False

      mf.miBuild_BuildCurrentPage.Enabled = False
      mf.miBuild_Build.Enabled = False
      mf.miBuild_RebuildAll.Enabled = False
      mf.miBuild_RegenerateStoredProcedures.Enabled = False
      mf.miBuild_RunApplication.Enabled = False
      mf.miBuild_RunCurrentPage.Enabled = False
      mf.miDeploy_EditAssemblyInfo.Enabled = False
      mf.miDeploy_DeploymentWizard.Enabled = False
      mf.tbbDeploy.Enabled = False

      mf.miBuild_AspNetReg.Enabled = False
      mf.miBuild_BuildBeforeRunning.Enabled = False
      mf.miBuild_RunAfterBuild.Enabled = False
      mf.miTools_ApplicationOptions.Enabled = False
      ' the IsUILocked code should be independent of the xx_stopbuild code, they should all be separate
      ' so as not to confuse the Enabling/Disabling of toolbar/menu
      ' on the other hand it is even possible that at that time when IsUILocked we can
      ' Stop the build operation maybe ?????? but that opens a huge can of worms
      mf.miBuild_OverrideReadOnly.Enabled = False
      ContextManager.SetCancelEnabled(False)

      mf.tbbOpenApplication.Enabled = False
      mf.tbbNewApplication.Enabled = False
      mf.tbbSave.Enabled = False
      mf.tbbRefreshTree.Enabled = False

      mf.tbbLivePreview.Enabled = False
      mf.tbbDesignMode.Enabled = False
      mf.tbbTableAndFields.Enabled = False

      ' The View live-preview and design-mode items stay enabled, while the matching toolbar
      ' buttons are disabled and unchecked.
      mf.miView_LivePreview.Enabled = True
      mf.miView_DesignMode.Enabled = True

      mf.tbbLivePreview.Checked = False
      mf.tbbDesignMode.Checked = False

      mf.miView_SecurityEnabled.Enabled = False
      mf.tbbBuild.Enabled = False
      mf.tbbRun.Enabled = False
      mf.tbbRunMenu.Enabled = False
      mf.tbbNew.Enabled = False
      mf.tbbNewMenu.Enabled = False
      mf.tbbVisualStudio.Enabled = False
      mf.tbbDocumentation.Enabled = False
      mf.tbbRedo.Enabled = False
      mf.tbbUndo.Enabled = False

      mf.UpdateSecurityEnabledButton(False)
      mf.tbbForward.Enabled = False
      mf.tbbBack.Enabled = False

      mf.tbbCountbuild.Enabled = False
      ' Tabs are removed and the tree is cleared and hidden, so nothing from a previously open
      ' application stays on screen.
      TabInterface.RemoveTabs(False)

      mf.objMainTabControl.UpdateStartPage()

      mf.objTreeView.Clear()
      ContextManager.ShowMainTreeView(False)

      Exit Sub
    End Sub

    ''' <summary>
    ''' Layout for a running designer with no application, left untouched while locked. New and open
    ''' application, exit, activation, build-before-running, run-after-build and override-read-only
    ''' stay available. Items that need an application are disabled, tabs and tree are cleared, and
    ''' the start page is selected.
    ''' </summary>
    Friend Shared Sub SetNoOpenApplication()
      If ContextManager.IsUILocked Then
        Exit Sub
      End If

      Dim mf As Main.MainForm = Main.MainForm.Instance

      mf.miFile_New.Enabled = True
      mf.miFile_New_Application.Enabled = True
      mf.miFile_New_DatabaseConnection.Enabled = False
      mf.miDatabase_New_DatabaseConnection.Enabled = False
      mf.miFile_New_Page.Enabled = False
      mf.miFile_OpenApplication.Enabled = True
      mf.miFile_CloseApplication.Enabled = False
      mf.miFile_Save.Enabled = False
      mf.miFile_Exit.Enabled = True
      ' The recent-applications list is refreshed here and in SetOpenApplication.
      FileMenuHandler.UpdateRecentApplications()

      ContextManager.SaveContext = SaveState.Disabled
      mf.miEdit_Copy.Enabled = False
      mf.miEdit_Cut.Enabled = False
      mf.EnableOrDisableDeleteButton(False)
      mf.miEdit_Find.Enabled = False
      mf.miEdit_FindNext.Enabled = False
      mf.miEdit_GoTo.Enabled = False
      mf.miEdit_Paste.Enabled = False
      mf.miEdit_Redo.Enabled = False
      mf.miEdit_Replace.Enabled = False
      mf.miEdit_SelectAll.Enabled = False
      mf.miEdit_Undo.Enabled = False
      ContextManager.SetLayoutPageSelected(False)

      mf.miView_ApplicationExplorer.Enabled = False
      mf.miView_Toolbox.Enabled = False
      mf.miView_Property.Enabled = False
      mf.miView_Output.Enabled = False
      mf.miView_SeeAlso.Enabled = False

      mf.miView_Refresh.Enabled = False
      mf.miView_LineNumbers.Enabled = False
      mf.miView_SafeCodeFilesOnly.Enabled = False
      mf.miView_AllCodeFiles.Enabled = False
      ' The security item is recomputed rather than simply disabled. With no application name it
      ' ends disabled and unchecked.
      ContextManager.UpdateSecurityEnabledMenu()

      mf.miTools_ApplicationWizard.Enabled = False

      mf.miTools_ConvertToWS.Enabled = False
      mf.miTools_ConvertToWAP.Enabled = False
      mf.miTools_ConvertToWAPSP.Enabled = False
      mf.miTools_RoleBasedSecurity.Enabled = False
      mf.miTools_EmailServerSetup.Enabled = False
      mf.miView_Files.Enabled = False
      mf.miView_DatabaseFieldOrder.Enabled = False

      mf.miTools_ConfigureStartPage.Enabled = False

      mf.miCustomize_CodeTelescope.Enabled = False
      mf.miCustomize_LaunchVisualStudio.Enabled = False
      mf.miDatabase.Enabled = False

      DisableDatabaseOptions(mf)

      mf.miBuild_AspNetReg.Enabled = False
      mf.miBuild_BuildCurrentPage.Enabled = False
      mf.miBuild_Build.Enabled = False
      mf.miBuild_RebuildAll.Enabled = False
      mf.miBuild_RegenerateStoredProcedures.Enabled = False
      mf.miBuild_RunApplication.Enabled = False
      mf.miBuild_RunCurrentPage.Enabled = False
      mf.miDeploy_EditAssemblyInfo.Enabled = False
      mf.miDeploy_DeploymentWizard.Enabled = False
      mf.tbbDeploy.Enabled = False
      mf.miBuild_RunCurrentPage.Enabled = False
      mf.miBuild_RunTroubleShootingWizard.Enabled = False
      mf.miDeploy_RunTroubleShootingWizard.Enabled = False
      mf.miBuild_RunDebugDialog.Enabled = False
      mf.miBuild_RunTuningDialog.Enabled = False

      ' if switched to false, then I need to take care of setting BuildbeforeRunning,RunAfterBuild and UseServer properly
      mf.miBuild_BuildBeforeRunning.Enabled = True
      mf.miBuild_RunAfterBuild.Enabled = True
      mf.miBuild_OverrideReadOnly.Enabled = True
      mf.miTools_ApplicationOptions.Enabled = False
      mf.miTools_BatchMeisterWizard.Enabled = False

      ' The pre-compilation item is hidden here; SetOpenApplicationMenus makes it visible again.
      mf.miBuild_UsePreCompilation.Visible = False


      mf.miHelp_Activate.Enabled = True
      ' the IsUILocked code should be independent of the xx_stopbuild code, they should all be separate
      ' so as not to confuse the Enabling/Disabling of toolbar/menu
      ' on the other hand it is even possible that at that time when IsUILocked we can
      ' Stop the build operation maybe ?????? but that opens a huge can of worms
      ContextManager.SetCancelEnabled(False)

      mf.tbbNewApplication.Enabled = True
      mf.tbbOpenApplication.Enabled = True

      mf.tbbNew.Enabled = False
      mf.tbbNewMenu.Enabled = False
      mf.tbbSave.Enabled = False
      mf.tbbRefreshTree.Enabled = False

      mf.tbbLivePreview.Enabled = False
      mf.tbbDesignMode.Enabled = False
      mf.tbbTableAndFields.Enabled = False

      mf.miView_LivePreview.Enabled = True
      mf.miView_DesignMode.Enabled = True

      mf.tbbBuild.Enabled = False
      mf.tbbRun.Enabled = False
      mf.tbbRunMenu.Enabled = False
      mf.tbbVisualStudio.Enabled = False
      mf.tbbDocumentation.Enabled = False
      mf.tbbRedo.Enabled = False
      mf.tbbUndo.Enabled = False

      mf.UpdateSecurityEnabledButton(False)
      mf.tbbForward.Enabled = False
      mf.tbbBack.Enabled = False

      mf.tbbCountbuild.Enabled = True

      ' The tree is cleared and hidden, tabs are removed, the start page is selected and the work
      ' area is cleared before SetTitle runs, so the title is rebuilt after the page context is
      ' gone. The page segment is taken from the tree's selected node.
      mf.objTreeView.Clear()

      ContextManager.ShowMainTreeView(False)
      TabInterface.RemoveTabs(False)

      ContextManager.SetStartPageTabSelected()
      WorkAreaManager.ClearWorkArea()

      ContextManager.SetTitle()

      ' Last step: the stored application short name is cleared from the shared session state.
      Designer.SessionState.Item("AppShortName") = Nothing
    End Sub

    ''' <summary>
    ''' Disables the three schema relink items and the two virtual-key creation items.
    ''' EnableDatabaseOptions sets the same five items to True.
    ''' </summary>
    Private Shared Sub DisableDatabaseOptions(ByVal mf As Main.MainForm)
      mf.miTools_Relink_SearchAllSchema.Enabled = False
      mf.miTools_Relink_RefreshAllSchema.Enabled = False
      mf.miTools_Relink_RefreshSelectedSchema.Enabled = False

      mf.miDatabase_New_VirtualForeignKey.Enabled = False
      mf.miDatabase_New_VirtualPrimaryKey.Enabled = False
    End Sub

    Private Shared Sub EnableDatabaseOptions(ByVal mf As Main.MainForm)
      mf.miTools_Relink_SearchAllSchema.Enabled = True
      mf.miTools_Relink_RefreshAllSchema.Enabled = True
      mf.miTools_Relink_RefreshSelectedSchema.Enabled = True

      mf.miDatabase_New_VirtualForeignKey.Enabled = True
      mf.miDatabase_New_VirtualPrimaryKey.Enabled = True
    End Sub

    ''' <summary>
    ''' Applies the open-application layout and does nothing while locked. Save starts disabled and
    ''' design mode starts checked. With enableMenus False, only this small toolbar set changes and
    ''' the full enabling in SetOpenApplicationMenus is skipped. The title is rebuilt at the end,
    ''' and the refresh flag is raised on the table properties page.
    ''' </summary>
    Friend Shared Sub SetOpenApplication(Optional ByVal enableMenus As Boolean = True)
      If ContextManager.IsUILocked Then
        Exit Sub
      End If

      Dim mf As Main.MainForm = Main.MainForm.Instance

      mf.miFile_Save.Enabled = False
      mf.tbbSave.Enabled = False
      mf.tbbDesignMode.Checked = True
      mf.tbbLivePreview.Enabled = True
      mf.tbbDesignMode.Enabled = True
      mf.tbbTableAndFields.Enabled = True
      FileMenuHandler.UpdateRecentApplications()

      ContextManager.SaveContext = SaveState.Disabled
      ContextManager.SetLayoutPageSelected(False)

      If enableMenus Then
        SetOpenApplicationMenus()
      End If

      ' the IsUILocked code should be independent of the xx_stopbuild code, they should all be separate
      ' so as not to confuse the Enabling/Disabling of toolbar/menu
      ' on the other hand it is even possible that at that time when IsUILocked we can
      ' Stop the build operation maybe ?????? but that opens a huge can of worms
      ContextManager.SetCancelEnabled(False)

      ContextManager.SetTitle()
      TableProperties.TablePropertiesPage.refreshDatabaseProperties = True
    End Sub

    ''' <summary>
    ''' Enables the menus and buttons that need an application, and does nothing while locked.
    ''' Deploy items need a non-empty application name, convert items follow the project type, and
    ''' the pre-compilation and security items are settled at the end by their own routines.
    ''' </summary>
    Friend Shared Sub SetOpenApplicationMenus()

      If ContextManager.IsUILocked Then
        Exit Sub
      End If

      Dim mf As Main.MainForm = Main.MainForm.Instance

      mf.miFile_New.Enabled = True
      mf.miFile_New_Application.Enabled = True
      mf.miFile_New_DatabaseConnection.Enabled = True
      mf.miDatabase_New_DatabaseConnection.Enabled = True

      mf.miFile_New_Page.Enabled = True

      mf.miFile_OpenApplication.Enabled = True
      mf.miFile_CloseApplication.Enabled = True
      mf.miFile_Save.Enabled = False
      mf.miFile_Exit.Enabled = True

      mf.miView_ApplicationExplorer.Enabled = True

      mf.miView_SafeCodeFilesOnly.Enabled = True
      mf.miView_AllCodeFiles.Enabled = True

      mf.miView_Toolbox.Enabled = True
      mf.miView_Property.Enabled = True
      mf.miView_Output.Enabled = True
      mf.miView_SeeAlso.Enabled = True

      mf.miView_Refresh.Enabled = True

      mf.miTools_ApplicationWizard.Enabled = True

      mf.miTools_RoleBasedSecurity.Enabled = True
      mf.miTools_EmailServerSetup.Enabled = True

      mf.miView_Files.Enabled = True
      mf.miBuild_AspNetReg.Enabled = True

      mf.miView_DatabaseFieldOrder.Enabled = True

      mf.miTools_ConfigureStartPage.Enabled = True

      EnableDatabaseOptions(mf)

      mf.miCustomize_CodeTelescope.Enabled = True

      mf.miCustomize_LaunchVisualStudio.Enabled = True
      mf.miDatabase.Enabled = True

      mf.miHelp_Activate.Enabled = True

      mf.miBuild_BuildCurrentPage.Enabled = True
      mf.miBuild_Build.Enabled = True
      mf.miBuild_RebuildAll.Enabled = True
      mf.miBuild_RegenerateStoredProcedures.Enabled = True
      mf.miBuild_RunApplication.Enabled = True
      mf.miBuild_RunCurrentPage.Enabled = True
      mf.miDeploy_EditAssemblyInfo.Enabled = True
      ' The deployment wizard and the deploy button are enabled only when GetApplicationName
      ' returns a non-empty string.
      mf.miDeploy_DeploymentWizard.Enabled = Not (ApplicationFunctions.GetApplicationName() = "")
      mf.tbbDeploy.Enabled = Not (ApplicationFunctions.GetApplicationName() = "")
      ' Requires AppInfoSettings.Current to be set, because EnableConvertApplicationMenus reads
      ' the project type from it without a check.
      EnableConvertApplicationMenus()

      mf.miBuild_OverrideReadOnly.Enabled = True

      ' if switched to false, then I need to take care of setting BuildbeforeRunning,RunAfterBuild and UseServer properly
      mf.miBuild_BuildBeforeRunning.Enabled = True
      mf.miBuild_RunAfterBuild.Enabled = True
      mf.miTools_ApplicationOptions.Enabled = True
      mf.miTools_BatchMeisterWizard.Enabled = True

      ' VSTO: if this is ever switched to true, then I need to handle Run Current Page
      ' The following would then have to be actually handled in ApplyChangesToDesignerSettings for elements like UsePrecompilation
      mf.miBuild_UsePreCompilation.Visible = True

      mf.tbbNewApplication.Enabled = True
      mf.tbbOpenApplication.Enabled = True

      mf.tbbRefreshTree.Enabled = True

      mf.tbbBuild.Enabled = True

      mf.tbbDesignMode.Checked = True
      mf.tbbLivePreview.Enabled = True
      mf.tbbVisualStudio.Enabled = True
      mf.tbbDocumentation.Enabled = True

      ' The button image index comes from GetVSVersion when it returns a string: "VS2013" and
      ' "VS2012" give 21, "VS2010" gives 18, and any other string gives 16. With no string it
      ' falls back to the framework setting: v3_5 or v4_0 give 16, v4_5 gives 18, and anything
      ' else gives 21.
      Dim vsVersion As String = VS2005SolutionFile.GetVSVersion()
      ' in general, always assume VS2010.....and if there are problems, then change it and see
      ' Default IDE75 should be used here (VS2005).....so always start with VS2005, and change the property depending on what we find in the solution file
      ' VSTO: not needed in Silverlight
      If Not String.IsNullOrEmpty(vsVersion) Then
        Select Case vsVersion
          Case "VS2013"
            mf.tbbVisualStudio.ImageIndex = 21
          Case "VS2012"
            ' Small hack to match 2012 to 2013.  If 2012 is ever implemented, change the image in the case above
            mf.tbbVisualStudio.ImageIndex = 21
          Case "VS2010"
            mf.tbbVisualStudio.ImageIndex = 18
          Case Else
            mf.tbbVisualStudio.ImageIndex = 16
        End Select
      Else
        If (DesignerSettings.Current.FrameworkVersion = DesignerSettings.WhichFrameworkVersion.v3_5)  OrElse (DesignerSettings.Current.FrameworkVersion = DesignerSettings.WhichFrameworkVersion.v4_0) Then
          mf.tbbVisualStudio.ImageIndex = 16
        ElseIf DesignerSettings.Current.FrameworkVersion = DesignerSettings.WhichFrameworkVersion.v4_5 Then
          mf.tbbVisualStudio.ImageIndex = 18
        Else
          mf.tbbVisualStudio.ImageIndex = 21
        End If
      End If

      mf.tbbRun.Enabled = True
      mf.tbbRunMenu.Enabled = True
      mf.tbbCountbuild.Enabled = True
      mf.miRun_Application2.Enabled = True

      ' Run current page is turned on here unless a build is running. SetDesignerTreeNodeSelected
      ' and UpdateRunCurrentPageEnableStatus later narrow it to Aspx and Html nodes.
      EnableDisableRunCurrentPage(True)
      mf.miBuild_RunTroubleShootingWizard.Enabled = True
      mf.miDeploy_RunTroubleShootingWizard.Enabled = True
      mf.miBuild_RunDebugDialog.Enabled = True
      mf.miBuild_RunTuningDialog.Enabled = True

      mf.tbbNewApplication.Enabled = True
      mf.tbbOpenApplication.Enabled = True

      mf.tbbNew.Enabled = True
      mf.tbbNewMenu.Enabled = True
      ' The security button is enabled only while BuildMenuHandler.StopBuild is False.
      mf.UpdateSecurityEnabledButton(Not BuildMenuHandler.StopBuild)

      ' The toolbar toggles are copied from the View menu check marks, overriding the Checked True
      ' set on design mode earlier.
      mf.tbbLivePreview.Checked = mf.miView_LivePreview.Checked
      mf.tbbDesignMode.Checked = mf.miView_DesignMode.Checked

      ' These two run last because each can override items set above: pre-compilation can end
      ' checked and disabled, and the security item can end disabled.
      SetPreCompileMenu()
      ContextManager.UpdateSecurityEnabledMenu()

    End Sub

    ''' <summary>
    ''' Sets the pre-compilation item from the project type. Each guard returns without any change:
    ''' no application settings, no main form or item, an unsuccessful open, or no application name.
    ''' </summary>
    Friend Shared Sub SetPreCompileMenu()
      If Designer.AppInfoSettings.Current Is Nothing Then
        Exit Sub
      End If
      If Main.MainForm.Instance Is Nothing Then
        Exit Sub
      End If
      If Main.MainForm.Instance.miBuild_UsePreCompilation Is Nothing Then
        Exit Sub
      End If
      If Main.MainForm.IsOpenSuccessful = False Then
        Exit Sub
      End If
      If ApplicationFunctions.GetApplicationName() = "" Then
        Exit Sub
      End If

      ' For web site projects, the item is enabled and checked from the stored UsePreCompilation
      ' setting only when running under IIS with an acceptable IIS version; otherwise it keeps
      ' whatever state it had. Every other project type gets the item checked and disabled.
      If Designer.AppInfoSettings.Current.GetAppType() = SharedUtils.ApplicationProjectType.WebSite Then
        If DesignerSettings.Current.RunUsingIIS AndAlso WebServerUtils.IISVersionOK() Then
          Main.MainForm.Instance.miBuild_UsePreCompilation.Enabled = True
          Main.MainForm.Instance.miBuild_UsePreCompilation.Checked = DesignerSettings.Current.UsePreCompilation
        End If
      Else
        Main.MainForm.Instance.miBuild_UsePreCompilation.Checked = True
        Main.MainForm.Instance.miBuild_UsePreCompilation.Enabled = False
      End If

    End Sub


    ''' <summary>
    ''' Drives the delete button and does nothing while locked. The selected argument survives only
    ''' when the tree's current selected node is Aspx, Master or Ascx, or when no node is selected;
    ''' any other node type forces False. For example, a Folder node with selected True gives False.
    ''' </summary>
    Friend Shared Sub SetLayoutPageSelected(ByVal selected As Boolean)
      If ContextManager.IsUILocked Then
        Exit Sub
      End If
      Dim mf As Main.MainForm = Main.MainForm.Instance
      Dim currentSelectedNode As DesignerTreeNode = CType(mf.objTreeView.CurrentSelectedNode, DesignerTreeNode)

      If Not IsNothing(currentSelectedNode) Then
        Select Case (currentSelectedNode.NodeType)
          Case DesignerTreeNode.TreeNodeType.Aspx, DesignerTreeNode.TreeNodeType.Master, DesignerTreeNode.TreeNodeType.Ascx
            'Do nothing
          Case Else
            selected = False
        End Select
      End If
      mf.EnableOrDisableDeleteButton(selected)
    End Sub

    ''' <summary>
    ''' Run and build current page are allowed only for Aspx and Html nodes. Nothing and every other
    ''' node type give False.
    ''' </summary>
    Friend Shared Function CanEnableRunCurrentPage(ByVal node As DesignerTreeNode) As Boolean
      If IsNothing(node) Then Return False

      Select Case node.NodeType
        Case DesignerTreeNode.TreeNodeType.Aspx, DesignerTreeNode.TreeNodeType.Html
          Return True
        Case Else
          Return False
      End Select
    End Function

    ''' <summary>
    ''' Skipped entirely during a build, so build-time disabling is not undone. The build-menu run
    ''' item copies the run-menu item, so the two always match.
    ''' </summary>
    Friend Shared Sub EnableDisableRunCurrentPage(ByVal isEnabled As Boolean)
      If BuildProgressEventHandler.BuildInProgress Then Exit Sub

      Dim mf As Main.MainForm = Main.MainForm.Instance

      mf.miRun_Current_Page2.Enabled = isEnabled
      mf.miBuild_RunCurrentPage.Enabled = mf.miRun_Current_Page2.Enabled
    End Sub

    ''' <summary>
    ''' Same build guard as EnableDisableRunCurrentPage, applied to the build-current-page item
    ''' only.
    ''' </summary>
    Friend Shared Sub EnableDisableBuildCurrentPage(ByVal isEnabled As Boolean)
      If BuildProgressEventHandler.BuildInProgress Then Exit Sub

      Dim mf As Main.MainForm = Main.MainForm.Instance
      mf.miBuild_BuildCurrentPage.Enabled = isEnabled
    End Sub

    ''' <summary>
    ''' Makes no lock or build check. The deploy items need both isEnabled and a non-empty
    ''' application name.
    ''' </summary>
    Friend Shared Sub EnableDisableForPreviewPage(ByVal isEnabled As Boolean)

      Dim mf As Main.MainForm = Main.MainForm.Instance

      mf.miBuild_RunUsingDWS.Enabled = isEnabled
      mf.miBuild_RunUsingIIS.Enabled = isEnabled
      mf.miDeploy_DeploymentWizard.Enabled = isEnabled AndAlso (Not ApplicationFunctions.GetApplicationName = "")
      mf.tbbDeploy.Enabled = isEnabled AndAlso (Not ApplicationFunctions.GetApplicationName = "")
    End Sub

    ''' <summary>
    ''' Sets only the two server-choice items, with no lock or build check.
    ''' </summary>
    Friend Shared Sub EnableDisableUseServerMenus(ByVal isEnabled As Boolean)
      Dim mf As Main.MainForm = Main.MainForm.Instance
      mf.miBuild_RunUsingDWS.Enabled = isEnabled
      mf.miBuild_RunUsingIIS.Enabled = isEnabled
    End Sub

    ''' <summary>
    ''' Enables only the conversions away from the current project type. A web site can go to WAP; a
    ''' .NET web application can go to WS or WAPSP; a SharePoint web application can go to WAP. Any
    ''' other type disables all three.
    ''' </summary>
    Friend Shared Sub EnableConvertApplicationMenus()
      Select Case Designer.AppInfoSettings.Current.GetAppType()
        Case SharedUtils.ApplicationProjectType.WebSite
          Main.MainForm.Instance.miTools_ConvertToWS.Enabled = False
          Main.MainForm.Instance.miTools_ConvertToWAP.Enabled = True
          Main.MainForm.Instance.miTools_ConvertToWAPSP.Enabled = False
        Case SharedUtils.ApplicationProjectType.WebApplicationForDotNet
          Main.MainForm.Instance.miTools_ConvertToWS.Enabled = True
          Main.MainForm.Instance.miTools_ConvertToWAP.Enabled = False
          Main.MainForm.Instance.miTools_ConvertToWAPSP.Enabled = True
        Case SharedUtils.ApplicationProjectType.WebApplicationForSharePoint
          Main.MainForm.Instance.miTools_ConvertToWS.Enabled = False
          Main.MainForm.Instance.miTools_ConvertToWAP.Enabled = True
          Main.MainForm.Instance.miTools_ConvertToWAPSP.Enabled = False
        Case Else
          Main.MainForm.Instance.miTools_ConvertToWS.Enabled = False
          Main.MainForm.Instance.miTools_ConvertToWAP.Enabled = False
          Main.MainForm.Instance.miTools_ConvertToWAPSP.Enabled = False
      End Select

    End Sub

    ''' <summary>
    ''' Updates menus for a newly selected tree node, then hands the node to WorkAreaManager.
    ''' Nothing happens while locked, for Nothing, or for Folder nodes, which return before any
    ''' change.
    ''' </summary>
    Friend Shared Sub SetDesignerTreeNodeSelected(ByVal treeNode As DesignerTreeNode, Optional ByVal forceRefresh As Boolean = False)
      If ContextManager.IsUILocked Then
        Exit Sub
      End If

      If Not IsNothing(treeNode) Then
        If treeNode.NodeType = DesignerTreeNode.TreeNodeType.Folder Then Exit Sub

        Dim mf As Main.MainForm = Main.MainForm.Instance
        ContextManager.SaveContext = SaveState.Disabled
        Dim focusInTreeView As Boolean = mf.objTreeView.ContainsFocus

        ' Delete is reset to disabled first; the Select below re-enables it only for node types
        ' that allow it.
        ContextManager.SetLayoutPageSelected(False)

        ' From Run Current Page->Build Current Page.....so we need now
        Dim isCurrentPageButtonEnabled As Boolean = CanEnableRunCurrentPage(treeNode)

        ' One Aspx/Html test drives both run current page and build current page, and each call is
        ' skipped during a build.
        If Not BuildProgressEventHandler.BuildInProgress Then
          ContextManager.EnableDisableRunCurrentPage(isCurrentPageButtonEnabled)
        End If

        If Not BuildProgressEventHandler.BuildInProgress Then
          ContextManager.EnableDisableBuildCurrentPage(isCurrentPageButtonEnabled)
        End If

        ' For page and code-behind types, the layout request is True only when the node has a
        ' CBFFile. SetLayoutPageSelected still checks the tree's current node, so when that node
        ' is Html or code-behind the request resolves to False. Database queries can be deleted
        ' and connections cannot; other types keep delete disabled.
        Select Case treeNode.NodeType
          Case DesignerTreeNode.TreeNodeType.Ascx, DesignerTreeNode.TreeNodeType.Master
            ContextManager.SetLayoutPageSelected(Not IsNothing(treeNode.CBFFile))
          Case DesignerTreeNode.TreeNodeType.Aspx
            ContextManager.SetLayoutPageSelected(Not IsNothing(treeNode.CBFFile))
          Case DesignerTreeNode.TreeNodeType.DatabaseQuery
            mf.EnableOrDisableDeleteButton(True)
          Case DesignerTreeNode.TreeNodeType.DatabaseConnection
            mf.EnableOrDisableDeleteButton(False)
          Case DesignerTreeNode.TreeNodeType.DatabaseField
          Case DesignerTreeNode.TreeNodeType.DatabaseTable
          Case DesignerTreeNode.TreeNodeType.DatabaseView
          Case DesignerTreeNode.TreeNodeType.Generic
          Case DesignerTreeNode.TreeNodeType.Folder
            If (mf.objTreeView.CanDeleteFolder(treeNode)) Then
              mf.EnableOrDisableDeleteButton(True)
            End If
          Case DesignerTreeNode.TreeNodeType.Html
            ContextManager.SetLayoutPageSelected(Not IsNothing(treeNode.CBFFile))
          Case DesignerTreeNode.TreeNodeType.VisualBasicClass
          Case DesignerTreeNode.TreeNodeType.VisualBasicCodeBehind
            ContextManager.SetLayoutPageSelected(Not IsNothing(treeNode.CBFFile))
          Case DesignerTreeNode.TreeNodeType.Sql
          Case DesignerTreeNode.TreeNodeType.CSharpClass
          Case DesignerTreeNode.TreeNodeType.CSharpCodeBehind
            ContextManager.SetLayoutPageSelected(Not IsNothing(treeNode.CBFFile))
          Case DesignerTreeNode.TreeNodeType.Image
          Case DesignerTreeNode.TreeNodeType.StyleSheet
          Case DesignerTreeNode.TreeNodeType.Config
          Case DesignerTreeNode.TreeNodeType.Report
          Case DesignerTreeNode.TreeNodeType.Word
        End Select

        ' Before the page switch, an existing StateManager saves its state to files; one is
        ' created on first use. Either way it then tracks the node's CBFFile, which may be
        ' Nothing.
        If Not mf.CurrentStateManager Is Nothing Then
          mf.CurrentStateManager.StoreStateToFiles(True, "")
          mf.CurrentStateManager.SetNewPage(treeNode.CBFFile)
        Else
          mf.CurrentStateManager = New StateManager()
          mf.CurrentStateManager.SetNewPage(treeNode.CBFFile)
        End If

        ' The work area is updated after the menus and page state, and forceRefresh is passed
        ' through.
        WorkAreaManager.SetDesignerTreeNodeSelected(treeNode, forceRefresh)
      End If

    End Sub

    ''' <summary>
    ''' Shows and enables the cancel item and its separator together, or hides and disables both.
    ''' </summary>
    Friend Shared Sub SetCancelEnabled(ByVal enabled As Boolean)

      Dim mf As Main.MainForm = Main.MainForm.Instance

      mf.miBuild_CancelSeperator.Enabled = enabled
      mf.miBuild_CancelSeperator.Visible = enabled
      mf.miBuild_Cancel.Enabled = enabled
      mf.miBuild_Cancel.Visible = enabled

    End Sub


   ''' <summary>
   ''' Turns the build-sensitive items on or off as a group for build start and end. When enabling,
   ''' deploy depends on the application name and the convert items depend on the project type. When
   ''' disabling, all of those go off. The build-count button is always left enabled.
   ''' </summary>
   Friend Shared Sub EnableDisableDesignerUI(ByVal setEnabledTo As Boolean)

      Dim mf As Main.MainForm = Main.MainForm.Instance

      mf.miFile_New_Application.Enabled = setEnabledTo
      mf.miFile_OpenApplication.Enabled = setEnabledTo
      mf.miFile_New_DatabaseConnection.Enabled = setEnabledTo
      mf.miFile_CloseApplication.Enabled = setEnabledTo
      mf.miFile_Save.Enabled = setEnabledTo

      mf.miTools_Relink_SearchAllSchema.Enabled = setEnabledTo
      mf.miTools_Relink_RefreshAllSchema.Enabled = setEnabledTo
      mf.miTools_Relink_RefreshSelectedSchema.Enabled = setEnabledTo
      mf.miTools_ApplicationOptions.Enabled = setEnabledTo
      mf.miTools_ApplicationWizard.Enabled = setEnabledTo
      mf.miTools_RoleBasedSecurity.Enabled = setEnabledTo
      mf.miDatabase_New_VirtualForeignKey.Enabled = setEnabledTo
      mf.miDatabase_New_VirtualPrimaryKey.Enabled = setEnabledTo
      mf.miDatabase_New_DatabaseConnection.Enabled = setEnabledTo

      mf.miCustomize_LaunchVisualStudio.Enabled = setEnabledTo
      mf.miCustomize_CodeCustomizationWizard.Enabled = setEnabledTo

      mf.miBuild_BuildCurrentPage.Enabled = setEnabledTo
      mf.miBuild_Build.Enabled = setEnabledTo
      mf.miBuild_RebuildAll.Enabled = setEnabledTo
      mf.miBuild_RegenerateStoredProcedures.Enabled = setEnabledTo
      mf.miBuild_RunApplication.Enabled = setEnabledTo
      mf.miBuild_RunCurrentPage.Enabled = setEnabledTo
      mf.miBuild_AspNetReg.Enabled = setEnabledTo

      mf.miDeploy_EditAssemblyInfo.Enabled = setEnabledTo
      If setEnabledTo Then
        mf.miDeploy_DeploymentWizard.Enabled = Not (ApplicationFunctions.GetApplicationName() = "")
        mf.tbbDeploy.Enabled = Not (ApplicationFunctions.GetApplicationName() = "")
        EnableConvertApplicationMenus()
      Else
        mf.miDeploy_DeploymentWizard.Enabled = False
        mf.tbbDeploy.Enabled = False
        mf.miTools_ConvertToWS.Enabled = False
        mf.miTools_ConvertToWAP.Enabled = False
        mf.miTools_ConvertToWAPSP.Enabled = False
      End If

      mf.miRun_Application2.Enabled = setEnabledTo
      mf.miRun_Current_Page2.Enabled = setEnabledTo
      mf.miRun_RuntTroubleShootingWizard2.Enabled = setEnabledTo
      mf.miHelp_Activate.Enabled = setEnabledTo

      mf.tbbNewApplication.Enabled = setEnabledTo
      mf.tbbOpenApplication.Enabled = setEnabledTo
      mf.tbbBuild.Enabled = setEnabledTo
      mf.tbbRun.Enabled = setEnabledTo
      mf.tbbRunMenu.Enabled = setEnabledTo
      mf.tbbVisualStudio.Enabled = setEnabledTo
      mf.tbbCountbuild.Enabled = True

      ' Pending window messages are processed before the security button is updated.
      Windows.Forms.Application.DoEvents()
      ' The security button is enabled only when setEnabledTo is True and StopBuild is False.
      mf.UpdateSecurityEnabledButton(setEnabledTo And Not BuildMenuHandler.StopBuild)

      If Not setEnabledTo Then
        mf.tbbRedo.Enabled = False
        mf.tbbUndo.Enabled = False

        mf.miEdit_Redo.Enabled = False
        mf.miEdit_Undo.Enabled = False

        MainForm.Instance.tbbForward.Enabled = False
        MainForm.Instance.tbbBack.Enabled = False
      Else
        ' On enable, undo/redo and navigation buttons are set by the current StateManager, which
        ' must already exist. On disable they are forced off.
        mf.CurrentStateManager.UpdateButtons(False)
      End If
  
    End Sub

    ''' <summary>
    ''' Starts a long operation. It sets the wait cursor on the main form and on the optional status
    ''' dialog, disables the menus, disables the tree, main panel and tab control, and then sets the
    ''' lock flag. The flag is set after SetMenuDisabling because that routine's
    ''' SetLayoutPageSelected call returns early once locked. Each call must be balanced by
    ''' UnLockDesignerUI.
    ''' </summary>
    Friend Shared Sub LockDesignerUI(Optional ByRef sd As StatusDialog = Nothing)
      MainForm.Instance.Cursor = Cursors.WaitCursor
      If Not IsNothing(sd) Then
        sd.Cursor = Cursors.WaitCursor
      End If
      SetMenuDisabling()
      MainForm.Instance.objTreeView.Enabled = False
      MainForm.Instance.objMainPanel.Enabled = False
      MainForm.Instance.objMainTabControl.Enabled = False
      _isUILocked = True
     ' Pending messages are processed so the disabled controls and wait cursor are repainted
     ' before the caller's work begins.
     Windows.Forms.Application.DoEvents()

    End Sub



    ''' <summary>
    ''' Ends the lock. The flag is cleared first because RestoreMenuEnabling leads to routines that
    ''' do nothing while locked.
    ''' </summary>
    Friend Shared Sub UnLockDesignerUI()
      _isUILocked = False
      MainForm.Instance.objTreeView.Enabled = True
      MainForm.Instance.objMainPanel.Enabled = True
      MainForm.Instance.objMainTabControl.Enabled = True
      ' needs to change back to the way it means before not my way anymore
      MainForm.Instance.Cursor = Cursors.Default

      RestoreMenuEnabling()

      ' The main form is reactivated only when it or its application wizard dialog is the active
      ' form, so focus stays put when another window is in front.
      If Windows.Forms.Form.ActiveForm Is MainForm.Instance _
        OrElse (Not IsNothing(MainForm.Instance.AppWizDialog) _
        AndAlso Windows.Forms.Form.ActiveForm Is MainForm.Instance.AppWizDialog) Then
        MainForm.Instance.Activate()

      End If

    End Sub

    ''' <summary>
    ''' Build start disables the whole build-sensitive group; SetBuildNotInProgress re-enables it.
    ''' </summary>
    Friend Shared Sub SetBuildInProgress()
      ContextManager.EnableDisableDesignerUI(False)
    End Sub

    Friend Shared Sub SetBuildNotInProgress()
      ContextManager.EnableDisableDesignerUI(True)
    End Sub

    ''' <summary>
    ''' Disabling layout used by LockDesignerUI; it makes no lock check of its own. The View
    ''' live-preview, design-mode and tables-and-fields items, and the build-count button, stay
    ''' enabled.
    ''' </summary>
    Friend Shared Sub SetMenuDisabling()
      Dim mf As Main.MainForm = Main.MainForm.Instance

      mf.miFile_New.Enabled = False
      mf.miFile_OpenApplication.Enabled = False
      mf.miFile_New_DatabaseConnection.Enabled = False
      mf.miDatabase_New_DatabaseConnection.Enabled = False
      mf.miFile_New_Page.Enabled = False
      mf.miFile_CloseApplication.Enabled = False
      mf.miFile_Save.Enabled = False
      Main.MainForm.Instance.miFile_Exit.Enabled = False

      mf.miEdit_Redo.Enabled = False
      mf.miEdit_Undo.Enabled = False
      mf.miEdit_Cut.Enabled = False
      mf.miEdit_Copy.Enabled = False
      mf.miEdit_Paste.Enabled = False
      mf.EnableOrDisableDeleteButton(False)
      mf.miEdit_SelectAll.Enabled = False
      mf.miEdit_Find.Enabled = False
      mf.miEdit_FindNext.Enabled = False
      mf.miEdit_Replace.Enabled = False
      mf.miEdit_GoTo.Enabled = False

      mf.miView_Refresh.Enabled = False
      ContextManager.SetLayoutPageSelected(False)

      mf.miTools_ApplicationWizard.Enabled = False

      mf.miTools_RoleBasedSecurity.Enabled = False
      mf.miTools_EmailServerSetup.Enabled = False
      mf.miView_Files.Enabled = False

      mf.miView_DatabaseFieldOrder.Enabled = False

      mf.miTools_ConfigureStartPage.Enabled = False

      DisableDatabaseOptions(mf)

      mf.miCustomize_CodeTelescope.Enabled = False
      mf.miCustomize_LaunchVisualStudio.Enabled = False
      mf.miDatabase.Enabled = False

      mf.miBuild_BuildCurrentPage.Enabled = False
      mf.miBuild_Build.Enabled = False
      mf.miBuild_RebuildAll.Enabled = False
      mf.miBuild_RegenerateStoredProcedures.Enabled = False
      mf.miBuild_RunApplication.Enabled = False
      mf.miBuild_RunCurrentPage.Enabled = False
      mf.miDeploy_EditAssemblyInfo.Enabled = False
      mf.miDeploy_DeploymentWizard.Enabled = False
      mf.tbbDeploy.Enabled = False
      mf.miBuild_AspNetReg.Enabled = False
      mf.miBuild_BuildBeforeRunning.Enabled = False
      mf.miBuild_RunAfterBuild.Enabled = False
      mf.miBuild_OverrideReadOnly.Enabled = False
      mf.miTools_ApplicationOptions.Enabled = False

      mf.miTools_ConvertToWS.Enabled = False
      mf.miTools_ConvertToWAP.Enabled = False
      mf.miTools_ConvertToWAPSP.Enabled = False

      mf.miHelp_Activate.Enabled = False
      mf.tbbOpenApplication.Enabled = False

      mf.tbbRefreshTree.Enabled = False

      mf.tbbBuild.Enabled = False

      mf.tbbRun.Enabled = False
      mf.tbbRunMenu.Enabled = False
      mf.tbbDesignMode.Enabled = False
      mf.tbbTableAndFields.Enabled = False
      mf.tbbLivePreview.Enabled = False

      mf.miView_LivePreview.Enabled = True
      mf.miView_DesignMode.Enabled = True
      mf.miView_TablesAndFields.Enabled = True

      mf.tbbVisualStudio.Enabled = False
      mf.tbbDocumentation.Enabled = False

      mf.tbbNew.Enabled = False
      mf.tbbNewMenu.Enabled = False

      mf.tbbRedo.Enabled = False
      mf.tbbUndo.Enabled = False

      mf.UpdateSecurityEnabledButton(False)
      mf.tbbForward.Enabled = False
      mf.tbbBack.Enabled = False
      mf.tbbCountbuild.Enabled = True
    End Sub

    ''' <summary>
    ''' Disables structural actions while a relink runs, but leaves the edit items and save alone.
    ''' No lock check is made.
    ''' </summary>
    Friend Shared Sub SetRelinkInProgress()
      Dim mf As Main.MainForm = Main.MainForm.Instance

      mf.miFile_New.Enabled = False
      mf.miFile_OpenApplication.Enabled = False
      mf.miFile_New_DatabaseConnection.Enabled = False
      mf.miDatabase_New_DatabaseConnection.Enabled = False

      mf.miFile_New_Page.Enabled = False

      mf.miFile_CloseApplication.Enabled = False

      ' mf.miFile_Save.Enabled is answered by SaveCurrentPage
      ContextManager.SetLayoutPageSelected(False)
      mf.miView_Refresh.Enabled = False

      mf.miTools_ApplicationWizard.Enabled = False
      mf.miTools_ConvertToWS.Enabled = False
      mf.miTools_ConvertToWAP.Enabled = False
      mf.miTools_ConvertToWAPSP.Enabled = False
      mf.miTools_RoleBasedSecurity.Enabled = False

      mf.miTools_ConfigureStartPage.Enabled = False

      DisableDatabaseOptions(mf)

      mf.miBuild_AspNetReg.Enabled = False
      mf.miBuild_BuildCurrentPage.Enabled = False
      mf.miBuild_Build.Enabled = False
      mf.miBuild_RebuildAll.Enabled = False
      mf.miBuild_RegenerateStoredProcedures.Enabled = False
      mf.miBuild_RunApplication.Enabled = False
      mf.miBuild_RunCurrentPage.Enabled = False
      mf.miDeploy_EditAssemblyInfo.Enabled = False
      mf.miDeploy_DeploymentWizard.Enabled = False
      mf.tbbDeploy.Enabled = False
      ' if switched to false, then I need to to take care of setting BuildbeforeRunning,RunAfterBuild and UseServer properly
      mf.miBuild_BuildBeforeRunning.Enabled = False
      mf.miBuild_RunAfterBuild.Enabled = False
      mf.miBuild_OverrideReadOnly.Enabled = False
      mf.miTools_ApplicationOptions.Enabled = False

      ' The cancel item and its separator are hidden during a relink.
      ContextManager.SetCancelEnabled(False)

      mf.tbbOpenApplication.Enabled = False
      mf.tbbRefreshTree.Enabled = False

      mf.tbbBuild.Enabled = False

      mf.tbbRun.Enabled = False
      mf.tbbRunMenu.Enabled = False
      mf.tbbVisualStudio.Enabled = False
      mf.tbbNew.Enabled = False
      mf.tbbNewMenu.Enabled = False
      mf.tbbRedo.Enabled = False
      mf.tbbUndo.Enabled = False
      mf.UpdateSecurityEnabledButton(False)
      MainForm.Instance.tbbForward.Enabled = False
      mf.tbbBack.Enabled = False

      ' mf.tbbCountbuild.Enabled = False causes an infinite loop that freezes the UI for a while
      mf.tbbCountbuild.Enabled = True
    End Sub

    ''' <summary>
    ''' Unlink uses exactly the relink layout.
    ''' </summary>
    Friend Shared Sub SetUnlinkInProgress()
      SetRelinkInProgress()
    End Sub


    ''' <summary>
    ''' Switches to the start page and sets the menus for it. A disposed StartFocus control on the
    ''' current tab is cleared before the switch, and any exception from the switch is swallowed.
    ''' The tab changes even while locked; only the menu changes after it are skipped.
    ''' </summary>
    Friend Shared Sub SetStartPageTabSelected()
      Dim mf As Main.MainForm = Main.MainForm.Instance

      If Not mf.objMainTabControl.tabctrlTabs.SelectedTab Is Nothing Then
        If Not mf.objMainTabControl.tabctrlTabs.SelectedTab.StartFocus Is Nothing Then
          If mf.objMainTabControl.tabctrlTabs.SelectedTab.StartFocus.IsDisposed Then
            mf.objMainTabControl.tabctrlTabs.SelectedTab.StartFocus = Nothing
          End If
        End If
      End If

      Try
        mf.objMainTabControl.tabctrlTabs.SelectedTab = mf.objMainTabControl.tabpageStartPage
      Catch ex As Exception
        ' hope this does not happen as it is due to DotNetMagic 15.5
        ' apparently a  bug in DotNetMagic
        ' maybe GetTab(mf.objMainTabControl.tabpageStartPage.Name) does not work reliably , so definitely not safe and not secure
      End Try

      If ContextManager.IsUILocked Then
        Exit Sub
      End If

      ' The new-application items are re-enabled only outside a build. The open and IDE buttons
      ' also need an open application.
      If Not BuildProgressEventHandler.BuildInProgress Then
        mf.miFile_New_Application.Enabled = True
        mf.tbbNewApplication.Enabled = True

        If ApplicationFunctions.IsApplicationOpen Then
          mf.tbbOpenApplication.Enabled = True
          mf.tbbVisualStudio.Enabled = True
        End If
      End If

      mf.miFile_New_Page.Enabled = False
      mf.miFile_New_DatabaseConnection.Enabled = False
      mf.miDatabase_New_DatabaseConnection.Enabled = False

      mf.EnableOrDisableDeleteButton(False)
      mf.miView_ApplicationExplorer.Enabled = False
      mf.miView_Toolbox.Enabled = False
      mf.miView_Property.Enabled = False
      mf.miView_SeeAlso.Enabled = False
      mf.miView_LineNumbers.Enabled = False
      mf.miView_SafeCodeFilesOnly.Enabled = False
      mf.miView_AllCodeFiles.Enabled = False
      ' Refresh stays available on the start page only while an application is open.
      mf.miView_Refresh.Enabled = ApplicationFunctions.IsApplicationOpen
      DisableDatabaseOptions(mf)

      mf.miBuild_RunCurrentPage.Enabled = False
      If ApplicationFunctions.IsApplicationOpen Then
        mf.tbbRefreshTree.Enabled = True
      End If

      ' Undo/redo and page run/build go off because the start page has no page context.
      mf.EnableOrDisableUndoButton(False)
      mf.EnableOrDisableRedoButton(False)

      ContextManager.EnableDisableRunCurrentPage(False)
      ContextManager.EnableDisableBuildCurrentPage(False)
      mf.objMainTabControl.UpdateStartPage()

    End Sub

    ''' <summary>
    ''' Selects the design-and-preview tab, or does nothing when the tab control does not exist yet.
    ''' </summary>
    Friend Shared Sub SetApplicationTabSelected()
      Dim mf As Main.MainForm = Main.MainForm.Instance
      If mf.objMainTabControl Is Nothing Then Exit Sub
      SetPrimaryTabSelected(mf.objMainTabControl.tabPageDesignAndPreview)
    End Sub

    ''' <summary>
    ''' Selects a main tab and enables page-level menus. A disposed StartFocus control is cleared on
    ''' both the current and the target tab before the switch, and exceptions from the switch are
    ''' swallowed. Menu changes are skipped while locked.
    ''' </summary>
    Friend Shared Sub SetPrimaryTabSelected(ByVal selectedTabPage As Crownwood.DotNetMagic.Controls.TabPage)
      Dim mf As Main.MainForm = Main.MainForm.Instance

      If Not mf.objMainTabControl.tabctrlTabs.SelectedTab Is Nothing Then
        If Not mf.objMainTabControl.tabctrlTabs.SelectedTab.StartFocus Is Nothing Then
          If mf.objMainTabControl.tabctrlTabs.SelectedTab.StartFocus.IsDisposed Then
            mf.objMainTabControl.tabctrlTabs.SelectedTab.StartFocus = Nothing
          End If
        End If
      End If

      If Not selectedTabPage Is Nothing Then
        If Not selectedTabPage.StartFocus Is Nothing Then
          If selectedTabPage.StartFocus.IsDisposed Then
            selectedTabPage.StartFocus = Nothing
          End If
        End If
      End If

      Try
        mf.objMainTabControl.tabctrlTabs.SelectedTab = selectedTabPage
      Catch ex As Exception
        ' hope this does not happen as it is due to DotNetMagic 15.5
        ' apparently a  bug in DotNetMagic
        ' maybe GetTab(mf.objMainTabControl.tabpageStartPage.Name) does not work reliably , so definitely not safe and not secure
      End Try

      If ContextManager.IsUILocked Then
        Exit Sub
      End If


      Dim selectedTreeNode As DesignerTreeNode = CType(mf.objTreeView.CurrentSelectedNode, DesignerTreeNode)

      ' Delete is enabled here for any selected node type.
      mf.EnableOrDisableDeleteButton(True)
      mf.miView_ApplicationExplorer.Enabled = True
      mf.miView_SeeAlso.Enabled = True
      ContextManager.EnableShowLineNumbers()
      mf.miView_SafeCodeFilesOnly.Enabled = True
      mf.miView_AllCodeFiles.Enabled = True
      mf.miView_Refresh.Enabled = ApplicationFunctions.IsApplicationOpen
      ' Creation, database and IDE items are re-enabled only outside a build.
      If Not BuildProgressEventHandler.BuildInProgress Then
        mf.miFile_New_DatabaseConnection.Enabled = True
        mf.miDatabase_New_DatabaseConnection.Enabled = True
        mf.miFile_New_Application.Enabled = True
        mf.miFile_New_Page.Enabled = True
        mf.miBuild_RunCurrentPage.Enabled = True
        mf.miBuild_RunCurrentPage.Enabled = True

        ' in general, always assume VS2010.....and if there are problems, then change it and see
        ' Default IDE75 should be used here (VS2005).....so always start with VS2005, and change the property depending on what we find in the solution file
        ' VSTO: not needed in Silverlight
        Dim vsVersion As String = VS2005SolutionFile.GetVSVersion()
        ' Same image-index mapping as in SetOpenApplicationMenus, from the version string or,
        ' failing that, from the framework setting.
        If Not String.IsNullOrEmpty(vsVersion) Then
          Select Case vsVersion
            Case "VS2013"
              mf.tbbVisualStudio.ImageIndex = 21
            Case "VS2012"
              ' Small hack to match 2012 to 2013.  If 2012 is ever implemented, change the image in the case above
              mf.tbbVisualStudio.ImageIndex = 21
            Case "VS2010"
              mf.tbbVisualStudio.ImageIndex = 18
            Case Else
              mf.tbbVisualStudio.ImageIndex = 16
          End Select
        Else
          If (DesignerSettings.Current.FrameworkVersion = DesignerSettings.WhichFrameworkVersion.v3_5)  OrElse (DesignerSettings.Current.FrameworkVersion = DesignerSettings.WhichFrameworkVersion.v4_0) Then
            mf.tbbVisualStudio.ImageIndex = 16
          ElseIf DesignerSettings.Current.FrameworkVersion = DesignerSettings.WhichFrameworkVersion.v4_5 Then
            mf.tbbVisualStudio.ImageIndex = 18
          Else
            mf.tbbVisualStudio.ImageIndex = 21
          End If
        End If

        ContextManager.EnableDatabaseOptions(mf)
        mf.tbbNewApplication.Enabled = True
        mf.tbbOpenApplication.Enabled = True
        If ApplicationFunctions.IsApplicationOpen Then
          mf.tbbVisualStudio.Enabled = True

          mf.tbbDocumentation.Enabled = True
        End If

      End If
      If ApplicationFunctions.IsApplicationOpen Then
        mf.tbbRefreshTree.Enabled = True
      End If
      ' Run and build current page are recomputed from the tree's selected node, overriding the
      ' True set on run current page above.
      UpdateRunCurrentPageEnableStatus(mf)
      UpdateBuildCurrentPageEnableStatus(mf)

    End Sub

    ''' <summary>
    ''' Enables run current page for an Aspx or Html selection. A missing tree, missing selection or
    ''' non-DesignerTreeNode selection disables it, still subject to the build guard in
    ''' EnableDisableRunCurrentPage.
    ''' </summary>
    Friend Shared Sub UpdateRunCurrentPageEnableStatus(ByRef mf As Main.MainForm)

      If IsNothing(mf) Then Exit Sub

      If Not IsNothing(mf.objTreeView) AndAlso Not IsNothing(mf.objTreeView.CurrentSelectedNode) _
        AndAlso TypeOf mf.objTreeView.CurrentSelectedNode Is DesignerTreeNode Then

        Dim node As DesignerTreeNode = CType(mf.objTreeView.CurrentSelectedNode, DesignerTreeNode)
        If Not BuildProgressEventHandler.BuildInProgress Then
          Dim isEnabled As Boolean = CanEnableRunCurrentPage(node)
          EnableDisableRunCurrentPage(isEnabled)
        End If
      Else
        EnableDisableRunCurrentPage(False)
      End If
    End Sub

    ''' <summary>
    ''' Mirrors UpdateRunCurrentPageEnableStatus for build current page, using the same Aspx/Html
    ''' rule.
    ''' </summary>
    Friend Shared Sub UpdateBuildCurrentPageEnableStatus(ByRef mf As Main.MainForm)

      If IsNothing(mf) Then Exit Sub

      If Not IsNothing(mf.objTreeView) AndAlso Not IsNothing(mf.objTreeView.CurrentSelectedNode) _
        AndAlso TypeOf mf.objTreeView.CurrentSelectedNode Is DesignerTreeNode Then

        Dim node As DesignerTreeNode = CType(mf.objTreeView.CurrentSelectedNode, DesignerTreeNode)
        If Not BuildProgressEventHandler.BuildInProgress Then
          Dim isEnabled As Boolean = CanEnableRunCurrentPage(node)
          EnableDisableBuildCurrentPage(isEnabled)
        End If
      Else
        EnableDisableBuildCurrentPage(False)
      End If
    End Sub

    ''' <summary>
    ''' Shows the application explorer only when its View item is checked; hiding is unconditional.
    ''' The programmed-hide flag is True only for the duration of HideContent, so anything reading
    ''' it during that call sees a hide made from here.
    ''' </summary>
    Friend Shared Sub ShowMainTreeView(ByVal show As Boolean)
      ' bring up Treeview only if menu is check 
      ' for initialization during startup
      ' and for menu selection in case it is not checked
      Dim mf As Main.MainForm = Main.MainForm.Instance

      If show Then

        If mf.miView_ApplicationExplorer.Checked Then
          mf.objDockingManager.ShowContent(mf.objTreeViewContent)
        End If
      Else
        mf.objDockingManagerProgrammedHide = True
        mf.objDockingManager.HideContent(mf.objTreeViewContent)
        mf.objDockingManagerProgrammedHide = False
      End If

    End Sub
   
    ''' <summary>
    ''' Same show/hide rule as ShowMainTreeView, applied to the See Also pane and its View item.
    ''' </summary>
    Friend Shared Sub ShowMainSeeAlso(ByVal show As Boolean)
      ' bring up See Also pane only if menu is check 
      ' for initialization during startup
      ' and for menu selection in case it is not checked
      Dim mf As Main.MainForm = Main.MainForm.Instance

      If show Then
        If mf.miView_SeeAlso.Checked Then
          mf.objDockingManager.ShowContent(mf.objSeeAlsoContent)
        End If
      Else
        mf.objDockingManagerProgrammedHide = True
        mf.objDockingManager.HideContent(mf.objSeeAlsoContent)
        mf.objDockingManagerProgrammedHide = False
      End If
    End Sub
    ''' <summary>
    ''' The toolbox and property items are enabled only when a design-and-preview page exists, its
    ''' tab is selected and live preview is off. Every other case disables both.
    ''' </summary>
    Friend Shared Sub UpdateBlockEditorDockingMenu()


      If Main.MainForm.Instance Is Nothing Then
        Exit Sub
      End If

      If Main.MainForm.Instance.CurrentDesignAndPreviewPage Is Nothing Then
        Main.MainForm.Instance.miView_Toolbox.Enabled = False
        Main.MainForm.Instance.miView_Property.Enabled = False
        Exit Sub
      End If
      ' the docking menu should be enabled if and only if the Design and Preview tab is active
      ' or it is the start page
      If TabInterface.IsDesignAndPreviewTabSelected(False) Then
        If Main.MainForm.Instance.CurrentDesignAndPreviewPage.ShowLivePreview Then
          Main.MainForm.Instance.miView_Toolbox.Enabled = False
          Main.MainForm.Instance.miView_Property.Enabled = False
        Else
          Main.MainForm.Instance.miView_Toolbox.Enabled = True
          Main.MainForm.Instance.miView_Property.Enabled = True
        End If
      Else
        Main.MainForm.Instance.miView_Toolbox.Enabled = False
        Main.MainForm.Instance.miView_Property.Enabled = False
      End If

    End Sub

    ''' <summary>
    ''' Shows or hides every output area content and keeps the View item's check mark in step.
    ''' </summary>
    Friend Shared Sub ShowOutputArea(ByVal show As Boolean)
      Dim mf As Main.MainForm = Main.MainForm.Instance

      If show Then
        mf.objOutputAreaDockingManager.ShowAllContents()
        mf.miView_Output.Checked = True
      Else
        mf.objOutputAreaDockingManager.HideAllContents()
        mf.miView_Output.Checked = False
      End If
    End Sub

    ''' <summary>
    ''' The Enabled state follows whether the current tab needs line numbers; the check mark always
    ''' follows the stored setting.
    ''' </summary>
    Friend Shared Sub EnableShowLineNumbers()
      Dim mf As Main.MainForm = Main.MainForm.Instance
      If TabInterface.NeedLineNumbers() Then
        mf.miView_LineNumbers.Enabled = True
      Else
        mf.miView_LineNumbers.Enabled = False
      End If
      mf.miView_LineNumbers.Checked = Designer.DesignerSettings.Current.ShowLineNumbers
    End Sub

    ''' <summary>
    ''' The setting is saved whether or not the current tab uses line numbers. On the
    ''' design-and-preview tab the block editor is also updated directly, which assumes
    ''' CurrentDesignAndPreviewPage exists when that tab is selected.
    ''' </summary>
    Friend Shared Sub ShowLineNumbers(ByVal show As Boolean)
      Dim mf As Main.MainForm = Main.MainForm.Instance

      If TabInterface.NeedLineNumbers Then
        TabInterface.ShowLineNumbers(show)
      End If

      Designer.DesignerSettings.Current.ShowLineNumbers = show
      If mf.objMainTabControl.tabctrlTabs.SelectedTab Is mf.objMainTabControl.tabPageDesignAndPreview Then
        mf.CurrentDesignAndPreviewPage.blockEditor.ShowLineNumberForCode(show)
      End If
    End Sub
#End Region
  #End Region

  End Class
#End Region

End Namespace
