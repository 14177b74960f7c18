' Builds the Edit, View, Database, Tools and Build menus of the main designer form by creating
' CoolMenuItem objects, giving them captions, images and shortcuts, and adding them to the
' top-level items (miEdit, miView, miTools, miBuild) in display order. Items with a "-" caption
' are anonymous separators. The View and Build menus take their initial check states from
' DesignerSettings.Current, and the Build menu also reconciles the IIS versus development server
' choice with what WebServerUtils reports, writing any correction back into the settings. The
' Customize and Deploy initializers are empty because InitializeToolsMenu creates their items.
Imports System.IO
Imports System.Reflection
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices
Imports Genghis.Windows.Forms
Imports GalvaVik.Licensing
Imports GalvaVik.Util
Imports System.Security.Cryptography.X509Certificates
Imports GalvaVik.Designer
Imports GalvaVik.Util.SourceControl
Imports ComponentFactory.Krypton.Navigator

#Region "MainForm Partial"
Namespace DesignerUI.Main
  Partial Friend Class MainForm
    Inherits System.Windows.Forms.Form

#Region "InitializeEditMenu"
    ''' <summary>
    ''' Creates every Edit item and adds all of them to miEdit in one AddRange call, so the array
    ''' order is the on-screen order, with separators between the undo, clipboard, select and search
    ''' groups.
    ''' </summary>
    Private Sub InitializeEditMenu()
      ' Create the Edit-menu related menu items; populate it (all but text-
      ' specific menu items); and adjust text-specific menu items' Visible 
      ' property depending on visibility.

      ' Populate Edit menu.
      ' Create the Edit menu options.
      miEdit_Undo = New CoolMenuItem("&Undo")
      ' The image fields such as imageUndo are read here, so they must already hold their images
      ' when this method runs, or the items get whatever those fields hold at that moment.
      miEdit_Undo.Image = imageUndo
      miEdit_Undo.Shortcut = System.Windows.Forms.Shortcut.CtrlZ
      miEdit_Redo = New CoolMenuItem("&Redo")
      miEdit_Redo.Image = imageRedo
      miEdit_Redo.Shortcut = System.Windows.Forms.Shortcut.CtrlY
      miEdit_Cut = New CoolMenuItem("Cu&t")
      miEdit_Cut.Image = imageCut
      miEdit_Cut.Shortcut = System.Windows.Forms.Shortcut.CtrlX
      miEdit_Copy = New CoolMenuItem("&Copy")
      miEdit_Copy.Image = imageCopy
      miEdit_Copy.Shortcut = System.Windows.Forms.Shortcut.CtrlC
      miEdit_Paste = New CoolMenuItem("&Paste")
      miEdit_Paste.Image = imagePaste
      miEdit_Paste.Shortcut = System.Windows.Forms.Shortcut.CtrlV
      miEdit_Delete = New CoolMenuItem("&Delete")
      miEdit_Delete.Image = imageDelete
      ' Delete is bound to the bare Del key rather than a Ctrl combination, unlike the other
      ' clipboard items.
      miEdit_Delete.Shortcut = System.Windows.Forms.Shortcut.Del
      miEdit_SelectAll = New CoolMenuItem("Select &All")
      ' Select All and the search items get shortcuts but no image.
      miEdit_SelectAll.Shortcut = System.Windows.Forms.Shortcut.CtrlA
      miEdit_Find = New CoolMenuItem("&Find...")
      miEdit_Find.Shortcut = System.Windows.Forms.Shortcut.CtrlF
      miEdit_FindNext = New CoolMenuItem("Find &Next")
      miEdit_FindNext.Shortcut = System.Windows.Forms.Shortcut.F3
      miEdit_Replace = New CoolMenuItem("&Replace...")
      miEdit_Replace.Shortcut = System.Windows.Forms.Shortcut.CtrlH
      miEdit_GoTo = New CoolMenuItem("&Go To...")
      miEdit_GoTo.Shortcut = System.Windows.Forms.Shortcut.CtrlG
      ' Add them to the Edit menu.
      miEdit.MenuItems.AddRange( _
        New CoolMenuItem() {miEdit_Undo, miEdit_Redo, new CoolMenuItem("-"), _
                            miEdit_Cut, miEdit_Copy, miEdit_Paste, miEdit_Delete, _
                            new CoolMenuItem("-"), miEdit_SelectAll, _
                            new CoolMenuItem("-"), _
                            miEdit_Find, miEdit_FindNext, miEdit_Replace, miEdit_GoTo})

      ' Adjust text-specific menu options' Visible property according to
      ' visibility.
      miEdit_Undo.Visible = True
      ' Undo and Redo are made visible unconditionally, whatever the comment above says about
      ' depending on visibility.
      miEdit_Redo.Visible = True

    End Sub
#End Region

#Region "InitializeViewMenu"
    ''' <summary>
    ''' Creates the View items, builds the Files and Database Fields submenus, adds the top-level
    ''' View entries, and then sets check marks, most of them from DesignerSettings.Current.
    ''' </summary>
    Private Sub InitializeViewMenu()
      ' Create the View-menu related menu items; populate them; and set the
      ' initial check status of those that need one.

      ' Populate View menu.
      ' Create the View menu options.
      miView_DesignMode = New CoolMenuItem("Layout E&ditor")
      miView_DesignMode.Shortcut = System.Windows.Forms.Shortcut.CtrlShiftD
      miView_TablesAndFields = New CoolMenuItem("D&atabases")
      miView_LivePreview = New CoolMenuItem("&Live Preview")
      miView_LivePreview.Shortcut = System.Windows.Forms.Shortcut.CtrlShiftL

      miView_ApplicationExplorer = New CoolMenuItem("Application &Explorer")
      miView_ApplicationExplorer.Shortcut = System.Windows.Forms.Shortcut.CtrlShiftE
      miView_Toolbox = New CoolMenuItem("&Toolbox")
      miView_Toolbox.Shortcut = System.Windows.Forms.Shortcut.CtrlShiftX
      miView_Property = New CoolMenuItem("&Properties")
      miView_Property.Shortcut = System.Windows.Forms.Shortcut.CtrlShiftP
      miView_Output = New CoolMenuItem("O&utput")
      miView_Output.Shortcut = System.Windows.Forms.Shortcut.CtrlShiftU
      miView_SeeAlso = New CoolMenuItem("&See Also")
      miView_Files = New CoolMenuItem("&Files")
      miView_DatabaseFieldOrder = New CoolMenuItem("Data&base Fields")
      miView_LineNumbers = New CoolMenuItem("Line &Numbers")
      ' Line Numbers always starts unchecked here and is not read from DesignerSettings in this
      ' method.
      miView_LineNumbers.Checked = False
      miView_SecurityEnabled = New CoolMenuItem("Enable Application &Security")
      miView_BuildDialog = New CoolMenuItem("Always Show &Generating Application Dialog")
      miView_Refresh = New CoolMenuItem("&Refresh")

      ' create sub menus for Files Tree code file view options
      miView_SafeCodeFilesOnly = New CoolMenuItem("Display Safe Source Files &Only")
      ' The two Files submenu options start with exactly one checked: safe source files only.
      miView_SafeCodeFilesOnly.Checked = True
      miView_AllCodeFiles = New CoolMenuItem("Display &All Source Files")
      miView_AllCodeFiles.Checked = False

      ' Add them to the Files menu.
      miView_Files.MenuItems.Add(miView_SafeCodeFilesOnly)
      ' These two items are children of miView_Files, which is itself added to the View menu
      ' further down.
      miView_Files.MenuItems.Add(miView_AllCodeFiles)

      miView_DisplayAlphabetized = New CoolMenuItem("Display &Alphabetically")
      miView_DisplayAlphabetized.Shortcut = System.Windows.Forms.Shortcut.CtrlShiftA
      miView_DisplayInDatabaseFieldOrder = New CoolMenuItem("Displa&y In Database Field Order")
      miView_DisplayInDatabaseFieldOrder.Shortcut = System.Windows.Forms.Shortcut.CtrlShiftQ

      ' Add them to the Database Fields menu.
      miView_DatabaseFieldOrder.MenuItems.Add(miView_DisplayAlphabetized)
      ' The two sort-order items become children of miView_DatabaseFieldOrder, not direct entries
      ' of the View menu.
      miView_DatabaseFieldOrder.MenuItems.Add(miView_DisplayInDatabaseFieldOrder)

      ' The two sort-order checks are kept opposite. If SortFieldsAlphabetically is True, Display
      ' Alphabetically is checked and Display In Database Field Order is not. If it is False, the
      ' reverse holds.
      miView_DisplayAlphabetized.Checked = DesignerSettings.Current.SortFieldsAlphabetically
      miView_DisplayInDatabaseFieldOrder.Checked = Not miView_DisplayAlphabetized.Checked

      Dim delayRemovalForSeeAlso As Boolean = True

      ' Add them to the View menu.
      miView.MenuItems.AddRange( _
        New CoolMenuItem() {miView_TablesAndFields, miView_DesignMode, miView_LivePreview, _
                            New CoolMenuItem("-"), _
                            miView_ApplicationExplorer, miView_Toolbox, miView_Property, _
                            miView_Output, New CoolMenuItem("-"), miView_Files, miView_DatabaseFieldOrder, _
                            miView_LineNumbers, miView_SecurityEnabled, _
                            miView_BuildDialog, New CoolMenuItem("-"), miView_Refresh})

      ' The Refresh shortcut is set after the item has been added to the menu. This works because
      ' the same object that sits in the menu is modified.
      miView_Refresh.Shortcut = System.Windows.Forms.Shortcut.CtrlShiftR

      ' Set checked menu items' checkstate to match the values in DesignerSettings.
      miView_ApplicationExplorer.Checked = DesignerSettings.Current.ViewAppExplorer
      miView_SeeAlso.Checked = DesignerSettings.Current.ViewSeeAlso
      miView_Toolbox.Checked = DesignerSettings.Current.ViewToolbox
      miView_Property.Checked = DesignerSettings.Current.ViewProperty
      miView_LivePreview.Checked = DesignerSettings.Current.ViewLivePreview
      miView_TablesAndFields.Checked = DesignerSettings.Current.ViewTablesAndFields

      ' Layout Editor is checked only when neither Live Preview nor Databases is on. For example,
      ' ViewLivePreview True and ViewTablesAndFields False leaves Design Mode unchecked, and both
      ' False checks it. Or evaluates both settings, which is harmless for plain property reads.
      If DesignerSettings.Current.ViewLivePreview Or DesignerSettings.Current.ViewTablesAndFields Then
        miView_DesignMode.Checked = False
      Else
        miView_DesignMode.Checked = True
      End If

      ' The security item's state is set by ContextManager instead of a settings read, and this
      ' call comes after miView_SecurityEnabled has been created and added above.
      ContextManager.UpdateSecurityEnabledMenu()
      miView_BuildDialog.Checked = DesignerSettings.Current.ViewBuildDialog

    End Sub
#End Region

#Region "InitializeDatabaseMenu"
    ''' <summary>
    ''' Only creates the three Database items. Adding them to a menu is not done in this method.
    ''' </summary>
    Private Sub InitializeDatabaseMenu()
      ' Create the Database-menu related menu items.

      ' Create the Database menu options.
      miDatabase_New_VirtualPrimaryKey = New CoolMenuItem("New Virtual &Primary Key...")
      miDatabase_New_VirtualForeignKey = New CoolMenuItem("New Virtual &Foreign Key...")
      miDatabase_New_DatabaseConnection = New CoolMenuItem("New &Database Server Connection...")

    End Sub
#End Region

#Region "InitializeToolsMenu"
    ''' <summary>
    ''' Builds the Tools menu, which also holds the wizard and configuration items of the Customize
    ''' and Deploy groups and the Database schema submenu.
    ''' </summary>
    Private Sub InitializeToolsMenu()
      ' Create the Tools-menu related menu items and populate them.

      ' Populate Tools menu.
      ' Create the Tools menu options.
      miTools_ApplicationWizard = New CoolMenuItem("Application &Wizard...")
      miTools_ApplicationWizard.Shortcut = System.Windows.Forms.Shortcut.CtrlShiftW
      ' With ShowShortcut False, the Ctrl+Shift+W shortcut is still assigned to the item but is
      ' not displayed next to its caption. The same applies to the Security, Code Customization
      ' and Visual Studio items.
      miTools_ApplicationWizard.ShowShortcut = False
      miTools_ApplicationWizard.Image = imageNewApplication
      miTools_RoleBasedSecurity = New CoolMenuItem("&Security Wizard...")
      miTools_RoleBasedSecurity.Shortcut = System.Windows.Forms.Shortcut.CtrlShiftS
      miTools_RoleBasedSecurity.ShowShortcut = False
      miTools_BatchMeisterWizard = New CoolMenuItem("&Batch Wizard...")
      ' Items whose names carry the miCustomize_, miDeploy_ or miBuild_ prefixes are created here,
      ' which is why InitializeCustomizeMenu and InitializeDeployMenu are empty.
      miCustomize_CodeCustomizationWizard = New CoolMenuItem("&Code Customization Wizard...")
      miCustomize_CodeCustomizationWizard.Shortcut = System.Windows.Forms.Shortcut.CtrlShiftZ
      miCustomize_CodeCustomizationWizard.ShowShortcut = False
      miDeploy_DeploymentWizard = New CoolMenuItem("&Deployment Wizard...")
      miTools_ApplicationOptions = New CoolMenuItem("Configure &Application...")
      miTools_MenuWizard = New CoolMenuItem("Configure &Menu")
      miTools_ConfigureStartPage = New CoolMenuItem("Configure Start &Page...")
      miTools_EmailServerSetup = New CoolMenuItem("Configure &Email Server...")
      miDeploy_EditAssemblyInfo = New CoolMenuItem("Configure Assembly &Information...")
      miBuild_RunTuningDialog = New CoolMenuItem("Configure View S&tate...")
      ' miDatabase is not created here; it must already exist. It receives an image and the three
      ' schema items below, and is then placed as a submenu near the end of the Tools menu.
      miDatabase.Image = imageAcceptAllSchemaChanges
      miTools_Relink_SearchAllSchema = New CoolMenuItem("Synchronize Database Schema (Scan &Only)")
      miTools_Relink_RefreshAllSchema = New CoolMenuItem("&Synchronize Database Schema")
      miTools_Relink_RefreshAllSchema.Image = imageAcceptAllSchemaChanges
      miTools_Relink_RefreshSelectedSchema = New CoolMenuItem("&Accept Changes for Selected Table")

      ' add Database menu options to Database main menu item
      miDatabase.MenuItems.AddRange( _
        New CoolMenuItem() {miTools_Relink_RefreshAllSchema, miTools_Relink_SearchAllSchema, _
                      miTools_Relink_RefreshSelectedSchema})

      ' Launch Visual Studio is created after the Database submenu is filled, but the final
      ' AddRange places it directly after miDatabase.
      miCustomize_LaunchVisualStudio = New CoolMenuItem("Launch Microsoft &Visual Studio...")
      miCustomize_LaunchVisualStudio.Shortcut = System.Windows.Forms.Shortcut.CtrlShiftV
      miCustomize_LaunchVisualStudio.ShowShortcut = False

      miTools_ConvertToWS = New CoolMenuItem("Convert to Web Site")
      miTools_ConvertToWAP = New CoolMenuItem("Convert to Web Application")
      miTools_ConvertToWAPSP = New CoolMenuItem("Convert to Web Application for SharePoint")

      ' The Start Page image is assigned after construction; order does not matter because the
      ' item is added to the menu only at the end.
      miTools_ConfigureStartPage.Image = imageMenuStartPage

      ' Add them to the Tools menu.
      miTools.MenuItems.AddRange( _
        New CoolMenuItem() {miTools_ApplicationWizard, new CoolMenuItem("-"), _
                            miTools_RoleBasedSecurity, miTools_BatchMeisterWizard, _
                            miCustomize_CodeCustomizationWizard, miDeploy_DeploymentWizard, _
                            New CoolMenuItem("-"), miTools_ApplicationOptions, _
                            miTools_MenuWizard, miTools_ConfigureStartPage, miTools_EmailServerSetup, miDeploy_EditAssemblyInfo, _
                            miBuild_RunTuningDialog, New CoolMenuItem("-"), miDatabase, miCustomize_LaunchVisualStudio})

    End Sub
#End Region

#Region "InitializeCustomizeMenu"
    ''' <summary>
    ''' Intentionally empty; its items are created in InitializeToolsMenu.
    ''' </summary>
    Private Sub InitializeCustomizeMenu()
      ' moved to InitializeToolsMenu 
    End Sub
#End Region

#Region "InitializeBuildMenu"
    ''' <summary>
    ''' Creates the Build items, adds them to miBuild one by one in display order, sets their check
    ''' and enabled states from DesignerSettings, and adjusts the RunUsingIIS setting to what the
    ''' machine reports.
    ''' </summary>
    Private Sub InitializeBuildMenu()
      ' Create the Build-menu related menu items and populate them.

      ' Populate Build menu.
      ' Create the Build menu options.
      LoadRunButtonContextMenuImages()
      miBuild_BuildCurrentPage = New CoolMenuItem("Build Current Page Only")
      miBuild_BuildCurrentPage.Image = imageGenerate
      miBuild_BuildCurrentPage.Shortcut = System.Windows.Forms.Shortcut.CtrlF6
      miBuild_Build = New CoolMenuItem("Build")
      miBuild_Build.Image = imageGenerate
      miBuild_Build.Shortcut = System.Windows.Forms.Shortcut.F6
      miBuild_RebuildAll = New CoolMenuItem("&Rebuild All")
      miBuild_RebuildAll.Image = imageGenerate
      miBuild_RegenerateStoredProcedures = New CoolMenuItem("Regenerate and Reload &Stored Procedures")
      miBuild_RunUsingIIS = New CoolMenuItem("Run using &Microsoft IIS")
      miBuild_BuildBeforeRunning = New CoolMenuItem("&Always Build Before Running")
      miBuild_UsePreCompilation = New CoolMenuItem("Always &Pre-compile Before Running")
      miBuild_RunAfterBuild = New CoolMenuItem("Always Build and Run in Application &Wizard")
      miBuild_RunUsingDWS = New CoolMenuItem("Run using &Development Server")
      miBuild_RunCurrentPage = New CoolMenuItem("Run Current Page...")
      miBuild_RunCurrentPage.Image = imageRun
      miBuild_RunCurrentPage.Shortcut = System.Windows.Forms.Shortcut.CtrlF5
      miBuild_RunApplication = New CoolMenuItem("Run Application...")
      miBuild_RunApplication.Image = imageRun
      miBuild_RunApplication.Shortcut = System.Windows.Forms.Shortcut.F5
      miBuild_RunTroubleShootingWizard = New CoolMenuItem("&Troubleshooting Wizard (localhost)...")
      miBuild_RunTroubleShootingWizard.Image = imageExclamation
      miDeploy_RunTroubleShootingWizard = new CoolMenuItem("Tro&ubleshooting Wizard (production)...")
      miDeploy_RunTroubleShootingWizard.Image = imageExclamation
      miBuild_RunDebugDialog = New CoolMenuItem("Tracing and Event &Logging...")
      miBuild_AspNetReg = New CoolMenuItem("Re-register ASP.&NET with IIS...")
      miBuild_OverrideReadOnly = New CoolMenuItem("Source &Control...")
      miBuild_BuildBeforeRunning = New CoolMenuItem("&Always Build Before Running")
      miBuild_UsePreCompilation = New CoolMenuItem("Always &Pre-compile Before Running")
      miBuild_RunAfterBuild = New CoolMenuItem("Always Build and Run in Application &Wizard")
      ' This separator is held in a field, unlike the anonymous "-" items, so the Cancel group can
      ' be addressed separately from the other separators.
      miBuild_CancelSeperator = New CoolMenuItem("-")
      miBuild_Cancel = New CoolMenuItem("Cancel")
      miBuild_Cancel.Image = imageCancel

      ' Add them to the Build menu.
      miBuild.MenuItems.Add(miBuild_BuildCurrentPage)
      miBuild.MenuItems.Add(miBuild_Build)
      miBuild.MenuItems.Add(miBuild_RebuildAll)
      miBuild.MenuItems.Add(miBuild_RegenerateStoredProcedures)
      miBuild.MenuItems.Add(miBuild_OverrideReadOnly)
      miBuild.MenuItems.Add(New CoolMenuItem("-"))
      miBuild.MenuItems.Add(miBuild_RunCurrentPage)
      miBuild.MenuItems.Add(miBuild_RunApplication)
      miBuild.MenuItems.Add(New CoolMenuItem("-"))
      miBuild.MenuItems.Add(miBuild_BuildBeforeRunning)
      miBuild.MenuItems.Add(miBuild_UsePreCompilation)
      miBuild.MenuItems.Add(miBuild_RunAfterBuild)
      miBuild.MenuItems.Add(miBuild_RunUsingDWS)
      miBuild.MenuItems.Add(miBuild_RunUsingIIS)
      miBuild.MenuItems.Add(New CoolMenuItem("-"))
      miBuild.MenuItems.Add(miBuild_RunTroubleShootingWizard)
      miBuild.MenuItems.Add(miDeploy_RunTroubleShootingWizard)
      miBuild.MenuItems.Add(miBuild_RunDebugDialog)
      miBuild.MenuItems.Add(miBuild_AspNetReg)
      miBuild.MenuItems.Add(miBuild_CancelSeperator)
      miBuild.MenuItems.Add(miBuild_Cancel)


      ' Set checked menu items' checkstate to match the values in DesignerSettings.
      miBuild_BuildBeforeRunning.Checked = DesignerSettings.Current.GenerateOnRun
      miBuild_RunAfterBuild.Checked = DesignerSettings.Current.RunAfterBuild
      miBuild_UsePreCompilation.Checked = DesignerSettings.Current.UsePreCompilation
      CanOverwriteReadOnlyFiles = DesignerSettings.Current.OverrideReadOnly

      ' Corrects RunUsingIIS in DesignerSettings.Current. If it is True, IISVersionOK is False and
      ' IsWebserverInstalled is True, it is switched to False. If it is False,
      ' IsWebserverInstalled is False and IISVersionOK is True, it is switched to True. When both
      ' checks return the same value, the setting is left unchanged.
      If DesignerSettings.Current.RunUsingIIS Then
        If Not WebServerUtils.IISVersionOK() AndAlso _
          WebServerUtils.IsWebserverInstalled() Then
          DesignerSettings.Current.RunUsingIIS = False
        End If
      Else
        If Not WebServerUtils.IsWebserverInstalled() AndAlso _
          WebServerUtils.IISVersionOK() Then
          DesignerSettings.Current.RunUsingIIS = True
        End If
      End If

      ' Each run-mode check needs both the setting and a machine check, so both items can end up
      ' unchecked. For example, RunUsingIIS True with IISVersionOK False and IsWebserverInstalled
      ' False is not corrected above, and it leaves the IIS item unchecked because of the version
      ' check and the development server item unchecked because of Not True.
      miBuild_RunUsingIIS.Checked = DesignerSettings.Current.RunUsingIIS AndAlso WebServerUtils.IISVersionOK()
      miBuild_RunUsingDWS.Checked = Not DesignerSettings.Current.RunUsingIIS AndAlso WebServerUtils.IsWebserverInstalled()
      ' Pre-compilation can be toggled only while Run using IIS is checked. This is derived from
      ' the item's computed check, not from the raw setting.
      miBuild_UsePreCompilation.Enabled = miBuild_RunUsingIIS.Checked

      ' Runs after the pre-compile item's Checked and Enabled states are set above, so
      ' ContextManager sees their final values for this initialization.
      ContextManager.SetPreCompileMenu()

    End Sub
#End Region

#Region "InitializeDeployMenu"
    ''' <summary>
    ''' Intentionally empty; its items are created in InitializeToolsMenu.
    ''' </summary>
    Private Sub InitializeDeployMenu()
      ' moved to InitializeToolsMenu 
    End Sub
#End Region

  End Class
End Namespace
#End Region
