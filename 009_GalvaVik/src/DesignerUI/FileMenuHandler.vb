' Drives the designer's File-menu work: creating, opening and closing an application, saving or
' discarding pending edits, and rebuilding the recent-applications menus. Opening starts at the
' folder dialog or a recent-item click. It then passes through the two-argument OpenApplication,
' which settles any running build and closes the current app, into the seven-argument overload,
' which validates version, page style and license before starting an OpenApplicationThread.
' EndOpenApplication then finishes the UI work. The shared string _OpenApplicationStage counts
' these steps and blocks another open until both finishers have run. Save() runs ahead of opening,
' closing and creating, so unsaved edits can veto the switch by returning False.
Imports System
Imports System.IO
Imports System.Collections
Imports System.Drawing
Imports System.Threading
Imports System.Windows.Forms

Imports GalvaVik.Designer
Imports GalvaVik.DesignerUI.Main
Imports DesignerInterface = GalvaVik.Designer

Namespace DesignerUI

	Friend Class FileMenuHandler
		''' <summary>
		''' Open progress counter kept as a string. "0" means idle, and "1" is set when the
		''' seven-argument OpenApplication starts. The Finally blocks of that method and of
		''' EndOpenApplication each add one, and "3" wraps back to "0". The two-argument
		''' OpenApplication refuses to run unless it reads "0".
		''' </summary>
		Friend Shared _OpenApplicationStage As String = "0"
		''' <summary>
		''' Set to "1" while CloseApplication runs and back to "0" in its Finally block;
		''' EndOpenApplication sets "2" once a successful open has finished its UI setup.
		''' </summary>
		Friend Shared _CloseApplicationStage As String = "0"
		''' <summary>
		''' Created on the first successful open and reused afterwards. Each later open points it at
		''' the new application directory and attaches the four handlers that CloseApplication
		''' detaches.
		''' </summary>
		Private Shared _FileSystemWatcher As System.IO.FileSystemWatcher
		''' <summary>
		''' True while a Save overload is running; other code reads it through IsFileSaving.
		''' </summary>
		Private Shared _isFileSaving As Boolean = False

        ''' <summary>
        ''' With an application open, any running build is settled first and the current application
        ''' is closed; CloseApplication saves pending edits itself. With none open, only Save runs,
        ''' and a False result stops the new-application step. Afterwards the main tab control
        ''' resets its tabs and the new-button context menu is rebuilt. Any exception is reported in
        ''' a message box rather than propagated.
        ''' </summary>
        Friend Shared Sub NewApplication()

            Try

				Dim appName As String = ApplicationFunctions.GetApplicationName()
				If (Not IsNothing(appName) AndAlso appName.Length > 0) Then

					' If a build is in progress have user confirm close
					If BuildProgressEventHandler.BuildInProgress Then
						' When the live preview is showing on the selected design tab,
						' StopBuildAndSwitchToDesign handles the build, and its False result means
						' the user cancelled, so nothing is closed. Otherwise the question
						' defaults to No (Button2), and only Yes cancels the build.
						If MainForm.Instance.CurrentDesignAndPreviewPage IsNot Nothing AndAlso TabInterface.IsDesignAndPreviewTabSelected(False) AndAlso MainForm.Instance.CurrentDesignAndPreviewPage.ShowLivePreview Then
							Dim cancelled As Boolean = Not MainForm.Instance.CurrentDesignAndPreviewPage.StopBuildAndSwitchToDesign()
							If cancelled Then
								Return
							End If
						ElseIf MessageBox.Show("Are you sure you want to close the application while it is building? If you close the application, please ""Rebuild All"" the next time you open this application to avoid errors.", "Close Application", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
							BuildMenuHandler.CancelBuild(True)
						Else
							Return
						End If
					End If

					' Closes without asking again and with the default SaveApp of True, so the app
					' settings are written before the tabs are cleared below.
					CloseApplication(False)
				Else
					If Save() = False Then
						Return
					End If
				End If

				Dim m As MainForm = MainForm.Instance

				If (Not IsNothing(m)) Then

					' Clear tabs.
					If (Not IsNothing(m.objMainTabControl)) Then
						m.objMainTabControl.NewApplication(True)
					End If

					' Update new button context menu
					m.SetupNewButtonContextMenu()

				End If

			Catch ex As System.Exception
				MessageBox.Show("Failed creating new application. " & ex.Message, "New Application", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

			End Try

		End Sub

		''' <summary>
		''' Pending edits are saved, and the page properties tab is saved with False, before the
		''' folder dialog is shown. A cancelled dialog makes GetApplicationDirectory return Nothing,
		''' and then nothing is opened. Passing True for usedFolderSelectionDialog lets a failed
		''' open show the dialog again.
		''' </summary>
		Friend Shared Sub OpenApplication()

			If Save() = False Then
				Return
			End If

			Dim m As MainForm = MainForm.Instance
			If (Not IsNothing(m) AndAlso Not IsNothing(m.objPagePropertiesTabControl)) Then
				m.objPagePropertiesTabControl.Save(False)
			End If

			Dim tempPath As String = GetApplicationDirectory()
			If (Not IsNothing(tempPath)) Then
				OpenApplication(tempPath, True)
            End If
        End Sub

        ''' <summary>
        ''' Shared entry point for the folder dialog and the recent-application menus. It returns at
        ''' once unless _OpenApplicationStage is "0", so requests made during an unfinished open are
        ''' ignored. A Nothing path passes the existence check here, and the seven-argument overload
        ''' later rejects it with "Invalid path".
        ''' </summary>
        Friend Shared Sub OpenApplication(ByVal path As String, ByVal usedFolderSelectionDialog As Boolean)

			If Not _OpenApplicationStage = "0" Then
				Return
			End If

			If (Not IsNothing(path) AndAlso Not Directory.Exists(path)) Then
				MessageBox.Show("The directory " & path & " no longer exists.", "Unable to Open Application", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
				Return
			End If

			Dim appName As String = ApplicationFunctions.GetApplicationName()
			Dim canProceed As Boolean = True
			' The build question is asked, and the current application closed, only when an
			' application is already open. canProceed turns False if the user backs out at either
			' prompt, which leaves the open application untouched.
			If (Not IsNothing(appName) AndAlso appName.Length > 0) Then

				' If a build is in progress have user confirm close
				If BuildProgressEventHandler.BuildInProgress Then
					If MainForm.Instance.CurrentDesignAndPreviewPage IsNot Nothing AndAlso TabInterface.IsDesignAndPreviewTabSelected(False) AndAlso MainForm.Instance.CurrentDesignAndPreviewPage.ShowLivePreview Then
						Dim cancelled As Boolean = Not MainForm.Instance.CurrentDesignAndPreviewPage.StopBuildAndSwitchToDesign()
						If cancelled Then
							canProceed = False
						Else
							CloseApplication(False)
						End If
                    ElseIf MessageBox.Show("Are you sure you want to close the application while it is building? If you close the application, please ""Rebuild All"" the next time you open this application to avoid errors.", "Close Application", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
                        BuildMenuHandler.CancelBuild(True)
                        CloseApplication(False)
                    Else
                        canProceed = False
                    End If
                Else
                    ' No build is running, so the current application is closed straight away
                    ' without a prompt.
                    CloseApplication(False)
                End If
            End If

			' The restful flag is cleared before loading, so the previous application's value
			' cannot carry over. EndOpenApplication sets it again from the new application's web
			' config when that setting parses. The call opens an existing application (newApp
			' False) with the application tab, app-wizard clearing and menus all switched on.
			If canProceed Then

                ' Clear restful api setting
                BaseClasses.Configuration.ApplicationSettings.Current.RestfulEnabled = False

                ' Open the application.
                OpenApplication(path, False, True, True, True, usedFolderSelectionDialog, True)
			End If
		End Sub

        ''' <summary>
        ''' Performs the load in a fixed order: clear output, lock the designer UI, validate the
        ''' folder and compare versions. Next it checks the page style files and license, runs
        ''' migration if needed, writes directory and menu options to the AppInfo settings, and then
        ''' starts OpenApplicationThread. Any exception is shown, unless its message is empty or
        ''' "FailedOpeningReadOnlyAppInfo". It also turns keepGoing False, which makes the Finally
        ''' block undo session state and close the half-open application.
        ''' </summary>
        Friend Shared Sub OpenApplication( _
                                ByVal path As String, _
                                ByVal newApp As Boolean, _
                                ByVal openApplicationTab As Boolean, _
                                ByVal clearAppWizard As Boolean, _
                                ByVal enableMenus As Boolean, _
                                ByVal usedFolderSelectionDialog As Boolean, _
                                Optional ByVal clearOutputArea As Boolean = True)

            ' Stays Nothing unless the load reaches the thread's Start. The Finally block uses
            ' this to tell whether an EndOpenApplication increment of the stage counter is still
            ' to come.
            Dim openApplicationThread As Designer.OpenApplicationThread = Nothing

            ' Clear the output area.
            If (clearOutputArea) Then
                MainForm.Instance.objOutputArea.Clear()
            End If

            ' Reload licensed app.
            LicenseFeatures.ResetSampleDB()

			Dim keepGoing As Boolean = True
			Try
				' Marks the open as under way before any step that can throw, so the Finally
				' bookkeeping always starts from "1".
				_OpenApplicationStage = "1"
				MainForm.IsOpenSuccessful = True
				Cursor.Current = Cursors.WaitCursor

                Dim statusChecker As StatusDialog = Nothing
                ContextManager.LockDesignerUI(statusChecker)
                ' DoEvents lets the wait cursor and the locked UI paint before the long-running
                ' work below starts.
                Application.DoEvents()

				Designer.Logging.TracingUtils.LogTracingMessage("Designer:OpenApplication", False, 1)
				WebBrowserControl.CleanupTempFiles()

				Dim m As MainForm = MainForm.Instance
				If (IsNothing(path) OrElse path.Length = 0) Then
					Throw New Exception("Invalid path in OpenApplication()")
				End If

				m.statusManager.Enabled = True
				m.statusManager.AutoShowMessageWindow = True


				WorkAreaManager.ClearWorkArea()

				Dim appNamespace As String = Nothing

				ApplicationLoader.ValidateApplicationDirectory(path)

				Dim appVersion As Version = ApplicationFunctions.GetApplicationVersionExtended(path)

				' A missing application version becomes an empty Version, which is never newer
				' than the designer's. Such folders therefore pass the check below and go on to
				' the migration test.
				If (IsNothing(appVersion)) Then
					appVersion = New Version
				End If

				' Check version numbers of override files, which are stored only in AppInfoExt.xml
				Dim designerVersion As Version = SharedUtils.GetVersion()
				If (designerVersion < appVersion) Then
					Throw New Exception("The application in folder " + path + " was last updated with a newer version of GalvaVik Designer.  Please open the application using GalvaVik Designer version " + appVersion.ToString + " or higher.")
				End If

				' Migration runs in test mode when read-only files may not be overwritten, but a
				' trial license forces TestMode False. Clearing CurrentMigrationUtils drops any
				' helper left from the previous application before a new one is built for this
				' path.
				MigrationUtils.TestMode = Not MainForm.Instance.CanOverwriteReadOnlyFiles
				If (Tools.LicenseManager.IsTrial(Nothing)) Then
					MigrationUtils.TestMode = False
				End If
				MainForm.Instance.CurrentMigrationUtils = Nothing
				Dim appMigrationUtils As New MigrationUtils(path, Nothing)
				Dim designTheme As String
				designTheme = CStr(DesignerInterface.AppInfoSettings.Current.GetOptionValue("Theme"))

                DesignerSettings.Current.SelectedTheme = designTheme

				Dim themePath As String = SharedUtils.GetDesignThemesPath(designTheme, "Shared")
				' The page style must exist under its Shared folder, or the open stops with an
				' explanation. The install steps are appended only when the additional page styles
				' feature is licensed.
				If (Not Directory.Exists(themePath)) Then
					Dim message As String = "The application's page style could not be found." & ControlChars.NewLine
					message &= "Either this is a user defined page style, or it is an Extended page style" & ControlChars.NewLine
					message &= "which has not been installed."
					If LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.AdditionalPageStyles) Then
						message &= " To install Extended page styles:" & ControlChars.NewLine & ControlChars.NewLine
						message &= "Step 1:  Close any open application." & ControlChars.NewLine & ControlChars.NewLine
						message &= "Step 2:  Select Help, Download Extended Page Styles..." & ControlChars.NewLine & ControlChars.NewLine
						message &= "Step 3:  Run the installer and follow the instructions."
					End If
					Throw New Exception(message)
				End If

				Dim IncorrectAndSupportedVersionMessage As String = "The " & designTheme & " page style in " & SharedUtils.GetDesignThemesPath(designTheme, "") & " is not compatible with this version of GalvaVik Designer."

				' Every XML file of the page style must pass ComponentDefinition.IsFileOK and
				' report exactly the designer's major.minor.build version string. A single failing
				' file aborts the open, so a style file whose build differs from the designer's is
				' rejected even if every other file matches.
				Dim themeFiles() As String = System.IO.Directory.GetFiles(themePath, "*.xml")
				For Each themeFile As String In themeFiles
					Dim fi As FileInfo = New FileInfo(themeFile)
					If Not GalvaVik.Designer.Cdf.ComponentDefinition.IsFileOK(fi) Then
						Throw New System.Exception(IncorrectAndSupportedVersionMessage)
					End If
					Dim cd As Designer.Cdf.ComponentDefinition = New Designer.Cdf.ComponentDefinition(themeFile)
					If (cd.GetVersionInString() = SharedUtils.GetVersionMajorMinorBuild()) = False Then
						Throw New System.Exception(IncorrectAndSupportedVersionMessage)
					End If
				Next

                ' A page style the license does not enable is refused, with one exception: under a
                ' trial license, styles accepted by LicenseFeatures.IsSharePointTheme are still
                ' allowed.
                If Not LicenseFeatures.IsThemeEnabled(designTheme) Then
					If Not Tools.LicenseManager.IsTrial(Nothing) OrElse Not LicenseFeatures.IsSharePointTheme(designTheme) Then
						Dim tempMessage As String = "The " & designTheme & " page style in " & SharedUtils.GetDesignThemesPath(designTheme, "")
						tempMessage &= " may not be used with this edition of GalvaVik Designer."
						Throw New System.Exception(tempMessage)
					End If
				End If

				' Applications at version 6.1.1 or lower are refused outright; for example, 6.1.1
				' throws here while 6.2.0 continues. Newer applications must still have no file
				' listed by GetCbfOlderThan and a framework other than v2_0 before the migration
				' wizard is shown.
				If appMigrationUtils.IsMigrationRequired() Then
					If appVersion <= New Version(6, 1, 1) Then
                        Throw New Exception("GalvaVik Designer version " & SharedUtils.GetVersionMajorMinorBuild() & " supports migration from version 6.2.0 and later. ")
					Else
						' must migrate all CBF files first
						Dim oldFiles() As String = MigrationUtils.GetCbfOlderThan(New Version(6, 1, 1))
                        If oldFiles.Count > 0 Then
                            Dim message As String = "GalvaVik Designer version " & SharedUtils.GetVersionMajorMinor() & " supports migration from version 6.2.0 and later. The following pages were created prior to version 6.2.0 and need to be rebuilt in earlier versions of GalvaVik Designer:" & ControlChars.NewLine
                            For Each fileName As String In oldFiles
                                message &= (fileName & ControlChars.NewLine)
                            Next

                            ' The file list goes to the output area instead of a message box. The
                            ' empty exception message that follows fails the Catch block's message
                            ' test, so the user sees only the list.
                            MainForm.Instance.objOutputArea.Clear()
                            MainForm.Instance.objOutputArea.AppendText(message)
                            MainForm.Instance.objOutputAreaDockingManager.ShowContent(MainForm.Instance.objOutputAreaContent)

                            Throw New Exception("")
                        End If

                        If AppInfoSettings.Current.GetFrameworkFromString() = DesignerSettings.WhichFrameworkVersion.v2_0 Then
							Throw New Exception("GalvaVik Designer version " & SharedUtils.GetVersionMajorMinorBuild() & " supports .NET Framework 3.5 and later.  Before migrating this application, please convert it to 3.5 or later from GalvaVik Designer version " & AppInfoSettings.Current.GetVersionAsVersion().ToString & ". ")
						End If

						' Cancelling the wizard leaves through Exit Sub, but the Finally blocks
						' still run. keepGoing False closes the application, and because no thread
						' was created, the stage counter resets straight to "0".
						Dim migrationWizard As New MigrationWizardDialog(path)
						Dim dr As DialogResult = migrationWizard.ShowDialog(MainForm.Instance())

						If (dr <> DialogResult.OK) Then
							keepGoing = False
							Exit Sub
						End If

						' Change version number to current version, saving AppInfoExt.xml with current version number.
						AppInfoSettings.Current.SetOptionValue("Version", SharedUtils.GetVersionMajorMinorBuild())
					End If
				End If

				' The directory is recorded before the thread starts. For a new app, the menu
				' style and type chosen under NewAppOptions are copied into the Default options.
				' For an existing app flagged RegenerateAll, the design page is marked dirty
				' instead.
				AppInfoSettings.Current.SetOptionValue("Directory", path)

				If newApp Then
					Dim menuStyle As Object = AppInfoSettings.Current.GetOptionString("MenuStyle", "NewAppOptions/WebPageControls", "")
                    AppInfoSettings.Current.SetOptionValue("DefaultMenuStyle", menuStyle)
                    Dim menuType As Object = AppInfoSettings.Current.GetOptionString("MenuType", "NewAppOptions/WebPageControls", "")
                    AppInfoSettings.Current.SetOptionValue("DefaultMenuType", menuType)

                    Dim mobileMenuStyle As Object = AppInfoSettings.Current.GetOptionString("MenuStyle", "NewAppOptions/MobilePageControls", "")
                    AppInfoSettings.Current.SetOptionValue("DefaultMobileMenuStyle", mobileMenuStyle)

                Else
                    Dim regenerate As Boolean = AppInfoSettings.Current.GetOptionBoolean("RegenerateAll", Nothing, False)
                    If regenerate Then
                        DesignAndPreviewPage.IsDirty = True
                    End If
                End If
                ' SaveAppSettings persists every option set above, including the read-only
                ' overwrite permission copied from the main form, before the load thread begins.
                AppInfoSettings.Current.CanOverwriteReadOnlyFiles = MainForm.Instance.CanOverwriteReadOnlyFiles

                AppInfoSettings.Current.SaveAppSettings()
                CacheUtils.EnabledTableDefCaching = True

                m.objMainStatusBar.Text = "Opening application " & path & "..."

                ' Only existing applications whose style is non-empty and rejected by
                ' IsSharePointTheme set the designer's current theme. New applications and styles
                ' that IsSharePointTheme accepts leave the setting as it was.
                If Not newApp AndAlso designTheme IsNot Nothing AndAlso designTheme <> "" _
                   AndAlso Not SharedUtils.IsSharePointTheme(designTheme) Then
                    DesignerSettings.Current.Theme = designTheme
                End If

                ' IsOpenSuccessful is cleared just before the thread starts and read just after
                ' Start returns. Unless work triggered by Start sets it True again, the open
                ' counts as failed and the Finally block closes the application. It was set True
                ' at the top, so exceptions thrown before this point leave it True, which allows
                ' the folder dialog to be shown again below.
                MainForm.IsOpenSuccessful = False
				openApplicationThread = New Designer.OpenApplicationThread(path, appNamespace, enableMenus, openApplicationTab, clearAppWizard, usedFolderSelectionDialog, newApp)
				openApplicationThread.Start()

				If MainForm.IsOpenSuccessful = False Then
					keepGoing = False
				End If
				m.SetupNewButtonContextMenu()

				' When the application's target framework is not installed, live preview is turned
				' off. A preview already showing is first switched to edit state and checked for
				' outside changes. Then the preview toolbar button and menu item are disabled.
				If Not CommonUtils.IsFrameworkInstalled(AppInfoSettings.Current.GetFrameworkFromString()) Then
					If keepGoing = True Then
						If m.CurrentDesignAndPreviewPage.ShowLivePreview Then
							m.CurrentDesignAndPreviewPage.SetEditState()
							m.CurrentStateManager.CheckForOutOfDesignerChanges()
						End If
					End If
					ContextManager.EnableDisableForPreviewPage(False)
					m.tbbLivePreview.Enabled = False
					m.miView_LivePreview.Enabled = False
				End If
			Catch ex As Exception
				MainForm.Instance.Cursor = Cursors.Default
				' Exceptions whose message is empty or "FailedOpeningReadOnlyAppInfo" still close
				' the application but show no message box.
				If (ex.Message <> "FailedOpeningReadOnlyAppInfo" AndAlso ex.Message <> "") Then
                    MessageBox.Show(MainForm.Instance(), ex.Message, "Unable to Open Application", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
                keepGoing = False

				' Move back AppInfo.xml.back if failed during Designer Upgrade and 
				' AppInfo.xml is not already present (last step that was done when copying extracted files).
				' Fixes AppInfo.xml missing in page builder for migrated app if migration is canceled later on.
				Dim appInfoPath As String = path + "\AppInfo.xml"
				Dim appInfoBackPath As String = appInfoPath + ".back"
				If (Not System.IO.File.Exists(appInfoPath)) AndAlso (System.IO.File.Exists(appInfoBackPath)) Then
					PageBuilder.PageUtils.MoveFileConditionally(appInfoBackPath, appInfoPath, False, True)
				End If

			Finally

				Try

					' Failure branch: session values are cleared, along with LastOpenApplication
					' when it names this path, so the folder is not remembered as last opened. The
					' UI is unlocked and the app closed with SaveApp False, so its settings are
					' not written. Errors here are swallowed so that the stage counter below still
					' updates.
					If Not keepGoing Then

						SessionState.Item("AppShortName") = ""
						SessionState.Item("AppDirectory") = ""
						SessionState.Item("AppVirtualDirectory") = ""
						SessionState.Item("AppNamespace") = ""
						Try
							If DesignerSettings.Current.LastOpenApplication = path Then
								DesignerSettings.Current.LastOpenApplication = ""
							End If

                            ContextManager.UnLockDesignerUI()

                            CloseApplication(False, False)

							' The dialog is shown again only for dialog-driven opens that failed
							' before the thread started, while IsOpenSuccessful is still True. The
							' stage is forced to "0" first, because otherwise the two-argument
							' overload's guard would ignore the nested call.
							If usedFolderSelectionDialog AndAlso MainForm.IsOpenSuccessful Then
								_OpenApplicationStage = "0"
								OpenApplication()
							End If
						Catch
						End Try

					Else

						' Success branch: the block editor's tabs are reset, and
						' ForceBlockEditorRefresh is set, only when the whole chain down to PTab
						' exists.
						If Not (MainForm.Instance Is Nothing) _
						AndAlso Not (MainForm.Instance.CurrentDesignAndPreviewPage Is Nothing) _
						AndAlso Not (MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor Is Nothing) _
						AndAlso Not (MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.PTab Is Nothing) Then
							MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.ResetTabs()
							BlockEditor.ForceBlockEditorRefresh = True
						End If

						' The watcher is built once to watch subdirectories for last-write,
						' file-name and directory-name changes. Events are paused while its path
						' moves to the new application and the handlers are attached, then
						' resumed. CloseApplication removes the same four handlers, so one open
						' followed by one close leaves none attached.
						If _FileSystemWatcher Is Nothing Then
							_FileSystemWatcher = New FileSystemWatcher
							_FileSystemWatcher.IncludeSubdirectories = True
							_FileSystemWatcher.NotifyFilter = CType(System.IO.NotifyFilters.LastWrite Or System.IO.NotifyFilters.FileName Or System.IO.NotifyFilters.DirectoryName, System.IO.NotifyFilters)
						End If

						_FileSystemWatcher.Path = SharedUtils.GetApplicationDirectory()
						_FileSystemWatcher.EnableRaisingEvents = False
						AddHandler _FileSystemWatcher.Changed, AddressOf FileSystemEventHandler
						AddHandler _FileSystemWatcher.Created, AddressOf FileSystemEventHandler
						AddHandler _FileSystemWatcher.Deleted, AddressOf FileSystemEventHandler
						AddHandler _FileSystemWatcher.Renamed, AddressOf FileSystemEventHandler
						_FileSystemWatcher.EnableRaisingEvents = True

                        ' ShouldCompileApplication is the same flag that FileSystemEventHandler
                        ' raises for source changes, and it is set here for the new application.
                        ' The tree then shows tables or pages according to ViewTablesAndFields.
                        BuildMenuHandler.ShouldCompileApplication = True
                        If Designer.DesignerSettings.Current.ViewTablesAndFields Then
                            MainForm.Instance.objTreeView.ShowDatabaseTab()
                        Else
                            MainForm.Instance.objTreeView.ShowPageTab()
                        End If

                    End If

                Catch ex As Exception
                    Throw ex

                Finally
                    ' Stage bookkeeping. With no thread created, the counter goes straight back to
                    ' "0"; otherwise it is incremented. Worked through: the top of the Try set
                    ' "1", this block makes it "2", and EndOpenApplication's Finally makes it "3",
                    ' which wraps to "0". In either order, two increments from "1" return the
                    ' counter to idle.
                    Dim value As Object = _OpenApplicationStage
                    Monitor.Enter(value)
                    Try
                        If (openApplicationThread Is Nothing) Then
                            _OpenApplicationStage = "0"
                            Exit Try
                        End If
                        _OpenApplicationStage = Convert.ToString(Convert.ToInt32(_OpenApplicationStage) + 1)
                        If _OpenApplicationStage = "3" Then
                            _OpenApplicationStage = "0"
                        End If
                    Finally
                        Monitor.Exit(value)
                    End Try
                End Try

            End Try

        End Sub

        ''' <summary>
        ''' Watcher callback that reacts only to paths ending in .sln, .vbproj, .csproj, .vb or .cs.
        ''' For example, a change to Default.aspx.vb matches the .vb test and sets
        ''' ShouldCompileApplication, while Web.config or a stylesheet is ignored.
        ''' </summary>
        Private Shared Sub FileSystemEventHandler(ByVal source As Object, ByVal e As FileSystemEventArgs)
            If e.FullPath.EndsWith(".sln") OrElse _
               e.FullPath.EndsWith(".vbproj") OrElse _
               e.FullPath.EndsWith(".csproj") OrElse _
               e.FullPath.EndsWith(".vb") OrElse _
               e.FullPath.EndsWith(".cs") Then

                ' Solution file has been modified
                BuildMenuHandler.ShouldCompileApplication = True

            End If
        End Sub

        ''' <summary>
        ''' Finishes an open after the load. On failure it shows the exception, if there is one,
        ''' clears the status bar and returns. On success it enables menus, shows and refills the
        ''' tree for the session's app name and directory, restores the restful flag and last tree
        ''' node, refreshes templates, reserved words and IntelliSense, and marks
        ''' _CloseApplicationStage "2". Exceptions in the success path are swallowed. The Finally
        ''' block unlocks the UI and, in every case, advances the open stage.
        ''' </summary>
        Friend Shared Sub EndOpenApplication(ByVal success As Boolean, _
                               ByVal openApplicationEx As System.Exception, _
                               ByVal enableMenus As Boolean, _
                               ByVal openApplicationTab As Boolean, _
                               ByVal clearAppWizard As Boolean, _
                               ByVal usedFolderSelectionDialog As Boolean, _
                               ByVal newApp As Boolean)


            Dim activeNode As DesignerTreeNode = Nothing
            Try
                If (Not success) Then

                    If (Not openApplicationEx Is Nothing) Then
                        MessageBox.Show(MainForm.Instance(), "Failed to open application. " & openApplicationEx.Message, "Open Application", MessageBoxButtons.OK)
                    End If

                    MainForm.Instance.objMainStatusBar.Text = ""

                    ' Returning here still runs the Finally block below, so a failed load also
                    ' unlocks the UI and advances the stage counter.
                    Return
                End If

                ContextManager.SetOpenApplication(enableMenus)

                ' Copy troubleshooting folder to app.
                ApplicationFunctions.CopyTroubleShootingFolder()

                Designer.Logging.TracingUtils.LogTracingMessage("Designer:OpenApplication succeeded: " + SharedUtils.GetApplicationDirectory(), False, 1)
                ApplicationFunctions.Check508jsSetup()


                ' Show treeview and other widgets
                ContextManager.ShowMainTreeView(True)
                ContextManager.ShowMainSeeAlso(True)

                ' Clear TreeView
                MainForm.Instance.objTreeView.Clear()

                ' Update treeview with the new application name & directory
                MainForm.Instance.objTreeView.ApplicationName = CType(SessionState.Item("AppShortName"), String)
                MainForm.Instance.objTreeView.ApplicationDirectory = CType(SessionState.Item("AppDirectory"), String)

                ' Update restful api setting
                Dim webConfig = New WebConfigSettings(False)
                Dim appSetting As AppSettingsItem = webConfig.GetAppSetting(BaseClasses.Configuration.ApplicationSettings.ConfigurationKey.RestfulEnabled)
                If (Not IsNothing(appSetting)) Then
                    Dim oldValue As Boolean

                    If Boolean.TryParse(appSetting.Value, oldValue) Then
                        BaseClasses.Configuration.ApplicationSettings.Current.RestfulEnabled = oldValue
                    End If
                End If

                TableNamingManager.Restart()

				' Repopulate the treeview with the application files
				MainForm.Instance.objTreeView.RefreshRoot()

                ' Get last selected node from preferences
                Dim selectedNodePath As Object
                ' The last selected node is looked up by its stored path. The Finally block
                ' selects it only when it was found and is neither a folder nor a generic node;
                ' otherwise the start page node is selected.
                selectedNodePath = AppInfoSettings.Current.GetOptionValue("LastTreeNode")
                If Not IsNothing(selectedNodePath) Then
                    activeNode = MainForm.Instance.objTreeView.FindNodeByNodePath(CStr(selectedNodePath))
                End If

                ' Refresh template UI items on toolbar and right click menu.
                MainForm.Instance.RefreshTemplateUiItems()

                If (clearAppWizard) Then
                    MainForm.Instance.ClearAppWizard()
                End If

                ' Refresh the reserved word list enum.
                ReservedWords.Instance.RefreshList()

                ' Reset the Configuration Wizard's previously selected values
                MainForm.Instance.ConfigWizardPreviouslySelectedValues.Clear()

                ' The designer's framework version follows the opened application before
                ' IntelliSense is pointed at the new directory, with the linked-table count as its
                ' last argument.
                DesignerSettings.Current.FrameworkVersion = AppInfoSettings.Current.GetFrameworkFromString()

                ' IntelliSense loads the types of the application that is now open.
                MainForm.Instance.DotNetProjectResolver.InitializeIntellisense(SharedUtils.GetApplicationDirectory(), 0, ApplicationFunctions.GetLinkedTables().Count)

                ' Do a GC to remove data model
                GC.Collect()

                ' Set only when every step above completed; CloseApplication later sets "1" and
                ' then "0".
                _CloseApplicationStage = "2"

            Catch ex As System.Exception

            Finally

                Try
                    MainForm.Instance.objMainStatusBar.Text = ""

                    Cursor.Current = Cursors.Default

                    ' Restore designer to usable state
                    ContextManager.UnLockDesignerUI()

                    ' Refresh App Properties Page
                    PagePropertiesPage.NeedToRefresh = True

                    ' Node selection and the default master page are applied only after a
                    ' successful load, once the UI is unlocked.
                    If success Then

                        If IsNothing(activeNode) OrElse activeNode.NodeType = DesignerTreeNode.TreeNodeType.Folder OrElse activeNode.NodeType = DesignerTreeNode.TreeNodeType.Generic Then
                            MainForm.Instance.objTreeView.SelectStartPageNode()
                        Else
                            MainForm.Instance.objTreeView.CurrentSelectedNode = activeNode
                        End If

                        MainForm.Instance.objTreeView.SelectDefaultMasterPageNode()

                    End If

                Catch ex As Exception
                    Throw ex
                Finally
                    ' The second of the two increments described in OpenApplication's Finally
                    ' block. From "2" the counter reaches "3" and wraps to "0", which frees the
                    ' two-argument overload's guard for the next open.
                    Dim value As Object = _OpenApplicationStage
                    Monitor.Enter(value)
                    Try
                        _OpenApplicationStage = Convert.ToString(Convert.ToInt32(_OpenApplicationStage) + 1)
                        If _OpenApplicationStage = "3" Then
                            _OpenApplicationStage = "0"
                        End If
                    Finally
                        Monitor.Exit(value)
                    End Try
                End Try
            End Try

        End Sub

        ''' <summary>
        ''' Shows the folder browser, starting at the open application's directory, or at
        ''' Defaultdirectory when none is open. On OK, the parent of the chosen folder becomes the
        ''' new default. For example, choosing D:\Apps\Orders finds the last backslash at index 7
        ''' and stores D:\Apps. With no backslash the default is unchanged. Cancel or an error
        ''' returns Nothing.
        ''' </summary>
        Private Shared Function GetApplicationDirectory() As String
			Dim fbrOpen As New FolderBrowserDialog
            Dim dir As String = DesignerSettings.Current.Defaultdirectory

			'Set the Default property of the control
			fbrOpen.RootFolder = Environment.SpecialFolder.MyComputer
            fbrOpen.ShowNewFolderButton = False

            If SharedUtils.GetApplicationDirectory() <> "" Then
                dir = SharedUtils.GetApplicationDirectory()
            End If
            fbrOpen.SelectedPath = dir
            fbrOpen.Description = "Select the location of the application to open."

			Try
				' Show the control
				If fbrOpen.ShowDialog() = DialogResult.OK Then

					Dim tempDir As String = fbrOpen.SelectedPath

                    Dim pos As Integer = tempDir.LastIndexOf("\")
					If pos >= 1 Then
						tempDir = tempDir.Substring(0, pos)
                        DesignerSettings.Current.Defaultdirectory = tempDir
                    End If

					Return fbrOpen.SelectedPath
                Else
                    Return Nothing
                End If
            Catch ex As Exception
                MessageBox.Show("The following error occurred when trying to bring up the folder selection dialog: " + ex.Message, "Error selecting folder", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return Nothing
            End Try

        End Function

        ''' <summary>
        ''' Closes the open application. Save must succeed first, or the method exits with nothing
        ''' closed. promptToClose adds a Yes/No question; without it, the page properties are saved
        ''' and closing goes ahead. SaveApp False skips writing AppInfo settings and
        ''' CloseCurrentApplication, which is how a failed open calls it. _CloseApplicationStage
        ''' reads "1" during the work and "0" afterwards, whatever happens.
        ''' </summary>
        Friend Shared Sub CloseApplication(ByVal promptToClose As Boolean, Optional ByVal SaveApp As Boolean = True)
            Try
                Dim readyToClose As Boolean

                Try
                    _CloseApplicationStage = "1"

                    If Save() = False Then
                        Exit Sub
                    End If

					Dim m As MainForm = MainForm.Instance

					' When a database field node is selected, its formula edits are committed
					' before anything is reset.
					Dim activeNode As DesignerTreeNode = MainForm.Instance.objTreeView.CurrentSelectedNode

                    If activeNode IsNot Nothing Then
                        Select Case activeNode.NodeType
                            Case DesignerTreeNode.TreeNodeType.DatabaseField
                                SaveDatabaseFormulas()
                        End Select
                    End If

                    If (m.CurrentDesignAndPreviewPage IsNot Nothing AndAlso m.CurrentDesignAndPreviewPage.blockEditor IsNot Nothing AndAlso m.CurrentDesignAndPreviewPage.blockEditor.FormulaTab IsNot Nothing) Then
                        'reset variables in red block editor, when app is open
                        m.CurrentDesignAndPreviewPage.blockEditor.FormulaTab.ResetOnNextVisit(Nothing)
                    End If

                    ' Close solution
                    VS2005SolutionFile.CloseSolution(True)

                    If promptToClose Then
                        If MessageBox.Show("Are you sure you want to close the current application?", "Close Application", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                            readyToClose = True
                        Else
                            readyToClose = False
                        End If
                    Else
                        ' Save the app properties for the application
                        If (Not IsNothing(m) AndAlso Not IsNothing(m.objPagePropertiesTabControl)) Then
                            ' Page properties are saved with False while the design-and-preview
                            ' tab is selected, and with True otherwise.
                            If (m.objMainTabControl.tabctrlTabs.SelectedTab Is m.objMainTabControl.tabPageDesignAndPreview) Then
                                m.objPagePropertiesTabControl.Save(False)
                            Else
                                m.objPagePropertiesTabControl.Save(True)
                            End If
                        End If

                        ' Nothing to ask, we are allowed to close.
                        readyToClose = True
                    End If

                    If readyToClose Then

						If (Not m.CurrentDesignAndPreviewPage Is Nothing AndAlso Not m.CurrentDesignAndPreviewPage.VBrowser Is Nothing) Then
							m.CurrentDesignAndPreviewPage.VBrowser._Stop()
                        End If

                        ' Update last selected Style/Theme
                        If Not MainForm.Exiting AndAlso SharedUtils.IsCameleonTheme(AppInfoSettings.Current.GetOptionString("Theme", Nothing, "", GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large)) AndAlso Not String.IsNullOrEmpty(SharedUtils.GetApplicationPath("", "Web.Config", "")) Then
                            Dim webConfig = New WebConfigSettings(False)
                            Dim selectedColor As String = webConfig.GetSystemSetting("pages", "theme")
                            If Not String.IsNullOrEmpty(selectedColor) Then
                                DesignerSettings.Current.CameleonSelectedColor = selectedColor
                            End If
                        End If

                        WebBrowserControl.CleanupTempFiles()

						If (Not IsNothing(m)) Then
                            MainForm.Instance.NumberOfTables = 0
                            MainForm.Instance.NumberOfPages = 0

                            ' Closed the app, reset data model state for licensed apps.
                            LicenseFeatures.ResetSampleDB()

                            ' A fresh StateManager replaces the old one, so this application's
                            ' state is not carried into the next one. PreviousAppPath is recorded
                            ' before the temporary folder is emptied and the block editor tabs are
                            ' reset.
                            m.CurrentStateManager = New StateManager

							' Clear tabs
							If (Not IsNothing(m.CurrentDesignAndPreviewPage)) Then
								m.CurrentDesignAndPreviewPage.PreviousAppPath = SharedUtils.GetApplicationDirectory()
								DesignAndPreviewPage.DeleteTempFolderContents("")

								If (Not m.CurrentDesignAndPreviewPage.blockEditor Is Nothing) Then
									m.CurrentDesignAndPreviewPage.blockEditor.ResetTabs()
								End If
							End If

						End If

						If (Not WorkAreaManager.PagePropPage Is Nothing) Then
							WorkAreaManager.PagePropPage.ResetLastTab()
						End If

                        If SaveApp = True Then
                            'Save Version of Design
                            AppInfoSettings.Current.SaveAppSettings()
                            ApplicationFunctions.CloseCurrentApplication()
                        End If

                        ' Table-definition caching, switched on during open, is turned off, and
                        ' the context switches to having no application before code generation
                        ' threads are stopped.
                        CacheUtils.EnabledTableDefCaching = False
                        ContextManager.SetNoOpenApplication()

                        ' Kill pending code generation threads
                        Designer.CodeGenerator.CodeGenThread.Terminate()

                        ' Remove this event handler before the user switches applications as in new app wizard.
                        ' The watcher exists once File > Open succeeded; an application Finish opened has none.
                        If _FileSystemWatcher IsNot Nothing Then
                            RemoveHandler _FileSystemWatcher.Changed, AddressOf FileSystemEventHandler
                            RemoveHandler _FileSystemWatcher.Created, AddressOf FileSystemEventHandler
                            RemoveHandler _FileSystemWatcher.Deleted, AddressOf FileSystemEventHandler
                            RemoveHandler _FileSystemWatcher.Renamed, AddressOf FileSystemEventHandler
                        End If

                    End If

                Catch ex As System.Exception
                    Throw ex

                End Try

            Finally
                _CloseApplicationStage = "0"
            End Try
        End Sub

        ''' <summary>
        ''' Reports _isFileSaving; Save() clears it in its Finally block, so after that overload it
        ''' reads True only while the save is under way.
        ''' </summary>
        Friend Shared ReadOnly Property IsFileSaving() As Boolean
            Get
                Return _isFileSaving
            End Get
        End Property

        ''' <summary>
        ''' Saves whatever edit SaveContext says is pending, and passes ask on to each page's Save.
        ''' It returns False when any single save refuses, and then SaveContext keeps its value so
        ''' the edit stays pending. Before dispatching, the block editor grid is committed outside
        ''' live preview.
        ''' </summary>
        Friend Shared Function Save(ByVal ask As Boolean) As Boolean
            _isFileSaving = True

            WebBrowserControl.CleanupTempFiles()

            If Not MainForm.Instance.CurrentDesignAndPreviewPage Is Nothing Then
                Dim editor As BlockEditor = MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor
                If Not (editor Is Nothing) AndAlso Not (editor.DataGridEditor1 Is Nothing) Then
                    If Not MainForm.Instance.CurrentDesignAndPreviewPage.ShowLivePreview Then
                        MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CommitChanges()
                    End If
                End If
            End If
            ' The Databases view's Formula tab is saved while a field is chosen, as the page's formula tab is above.
            If WorkAreaManager.FormulaTabInsideDatabasesTab IsNot Nothing Then WorkAreaManager.FormulaTabInsideDatabasesTab.SaveDatabaseFormulaTab()

            ' Each successful save sets SaveContext back to Disabled. Under FileEditInProgress,
            ' the application tab's property page is saved first when that tab is selected, then
            ' the page source page. A saved document whose file name ends in \web.config also
            ' restarts TableNamingManager and refreshes the edit menu.
            Select Case ContextManager.SaveContext
                Case ContextManager.SaveState.Disabled
                    ' Do nothing.
                    Return True

                Case ContextManager.SaveState.FileEditInProgress
                    If TabInterface.IsApplicationTabSelected() Then
                        If (Not IsNothing(MainForm.Instance.objPagePropertiesTabControl)) Then
                            If MainForm.Instance.objPagePropertiesTabControl.Save(ask) Then
                                ContextManager.SaveContext = ContextManager.SaveState.Disabled
                            Else
                                Return False
                            End If
                        ElseIf (Not IsNothing(WorkAreaManager.PagePropPage)) Then
                            If WorkAreaManager.PagePropPage.Save(ask) Then
                                ContextManager.SaveContext = ContextManager.SaveState.Disabled
                            Else
                                Return False
                            End If
                        End If
                    End If

                    If Not WorkAreaManager.PagePropSourcePage Is Nothing Then
                        If WorkAreaManager.PagePropSourcePage.Save(ask) Then
                            ContextManager.SaveContext = ContextManager.SaveState.Disabled

                            If GalvaVik.DesignerUI.Main.MainForm.Instance.objPagePropertiesSourcePage IsNot Nothing _
                                AndAlso GalvaVik.DesignerUI.Main.MainForm.Instance.objPagePropertiesSourcePage.codeBehindSyntaxEditor IsNot Nothing _
                                AndAlso GalvaVik.DesignerUI.Main.MainForm.Instance.objPagePropertiesSourcePage.codeBehindSyntaxEditor.Document IsNot Nothing _
                                AndAlso GalvaVik.DesignerUI.Main.MainForm.Instance.objPagePropertiesSourcePage.codeBehindSyntaxEditor.Document.Filename.EndsWith("\web.config") Then
                                TableNamingManager.Restart()
                                EditMenuHandler.Refresh()
                            End If
                        Else
                            Return False
                        End If
                    ElseIf (Not IsNothing(MainForm.Instance.objPagePropertiesSourcePage)) Then
                        If MainForm.Instance.objPagePropertiesSourcePage.Save(ask) Then
                            ContextManager.SaveContext = ContextManager.SaveState.Disabled
                        Else
                            Return False
                        End If
                    End If
                Case ContextManager.SaveState.DatabaseEditInProgress
                    If WorkAreaManager.TablePropPage.Save() Then
                        ContextManager.SaveContext = ContextManager.SaveState.Disabled
                    Else
                        Return False
                    End If
                ' An unrecognised state is reset to Disabled and treated as saved.
                Case Else
                    ' Panic!
                    ContextManager.SaveContext = ContextManager.SaveState.Disabled
            End Select

            ' Set this flag so that the code behind editor isnt reloaded
            MainForm.Instance.DoNotReloadCodeEditor()
            _isFileSaving = False
            Return True
        End Function

		''' <summary>
		''' Parameterless save used before opening, closing and creating. It commits the block
		''' editor grid outside live preview and any selected database field's formulas, then picks
		''' by main tab. The start page needs nothing, the design-and-preview tab and both class
		''' tabs call Save(True), and any other tab returns True. Any exception gives False, and
		''' _isFileSaving is cleared in every case.
		''' </summary>
		Friend Shared Function Save() As Boolean
			_isFileSaving = True
            Try

                Dim m As MainForm = MainForm.Instance

                If m.CurrentDesignAndPreviewPage IsNot Nothing Then
                    Dim editor As BlockEditor = m.CurrentDesignAndPreviewPage.blockEditor
                    If Not (editor Is Nothing) AndAlso Not (editor.DataGridEditor1 Is Nothing) Then
                        If Not m.CurrentDesignAndPreviewPage.ShowLivePreview Then
                            m.CurrentDesignAndPreviewPage.blockEditor.CommitChanges()
                        End If
                    End If
                End If

                If (Not IsNothing(MainForm.Instance.objTreeView) AndAlso Not IsNothing(MainForm.Instance.objTreeView.CurrentSelectedNode)) Then
                    Dim activeNode As DesignerTreeNode = DirectCast(MainForm.Instance.objTreeView.CurrentSelectedNode, DesignerTreeNode)
                    If activeNode IsNot Nothing Then
                        Select Case activeNode.NodeType
                            Case DesignerTreeNode.TreeNodeType.DatabaseField
                                SaveDatabaseFormulas()
                        End Select
                    End If
                End If

                If (m.objMainTabControl.GetSelectedTab() Is m.objMainTabControl.tabpageStartPage) Then
                    Return True
                ElseIf (m.objMainTabControl.GetSelectedTab() Is m.objMainTabControl.tabPageDesignAndPreview) Then
                    If (Save(True) = False) Then
                        Return False
                    End If
                ElseIf (m.objMainTabControl.GetSelectedTab() Is m.objMainTabControl.tabPageClassControl) Or (m.objMainTabControl.GetSelectedTab() Is m.objMainTabControl.tabPageClassPage) Then
                    If (Save(True) = False) Then
                        Return False
                    End If
                End If

                Return True

            Catch ex As System.Exception
                Return False

            Finally
                _isFileSaving = False
            End Try

        End Function


        ''' <summary>
        ''' Saves each node in the database formula tab's tree; TreeView.Nodes holds only the top
        ''' level. Field properties are written once, and only if at least one SaveNode call
        ''' reported a change. A missing tab, tree or node collection means nothing is saved.
        ''' </summary>
        Friend Shared Sub SaveDatabaseFormulas()
            Dim changesMade = False
            If Not (DatabaseFormulaTabMethods._databaseFormulaTab Is Nothing) Then
                If Not DatabaseFormulaTabMethods._databaseFormulaTab.treeView Is Nothing Then
                    If Not DatabaseFormulaTabMethods._databaseFormulaTab.treeView.Nodes Is Nothing Then
                        For Each node As TreeNode In DatabaseFormulaTabMethods._databaseFormulaTab.treeView.Nodes
                            If DatabaseFormulaTabMethods._databaseFormulaTab.SaveNode(node) Then
                                changesMade = True
                            End If

                        Next
                    End If
                End If
			End If

            If changesMade Then
                GalvaVik.DesignerUI.Dialogs.FieldPropertiesDialog.SaveProperties(GalvaVik.DesignerUI.TableProperties.TablePropertiesPage.fieldProperties)
            End If
        End Sub

        ''' <summary>
        ''' Drops pending edits without saving. Every branch clears ShortcutToWebPagePage.IsEdited
        ''' except a FileEditInProgress whose PagePropPage.Discard returns False. That case also
        ''' keeps SaveContext unchanged, so the edit stays pending.
        ''' </summary>
        Friend Shared Sub Discard()
            WebBrowserControl.CleanupTempFiles()
            Select Case ContextManager.SaveContext
                Case ContextManager.SaveState.Disabled
                    ShortcutToWebPagePage.IsEdited = False

                Case ContextManager.SaveState.FileEditInProgress
                    If (WorkAreaManager.PagePropPage.Discard()) Then
                        ShortcutToWebPagePage.IsEdited = False
                        ContextManager.SaveContext = ContextManager.SaveState.Disabled
                    End If

                Case ContextManager.SaveState.DatabaseEditInProgress
                    ShortcutToWebPagePage.IsEdited = False
                    ContextManager.SaveContext = ContextManager.SaveState.Disabled

                Case Else
                    ' Panic!
                    ShortcutToWebPagePage.IsEdited = False
                    ContextManager.SaveContext = ContextManager.SaveState.Disabled

            End Select

        End Sub

        ''' <summary>
        ''' Rebuilds the File menu's recent list and the open-toolbar drop-down from the five
        ''' RecentApplication settings. Each slot that is non-empty and whose folder still exists
        ''' gets the next number, so numbering has no gaps. With slots 1 and 3 valid and slot 2
        ''' missing, the items read "&amp;1 &lt;slot 1&gt;" and "&amp;2 &lt;slot 3&gt;". Both menus
        ''' show the same text, and the click handlers strip the prefix off again.
        ''' </summary>
        Friend Shared Sub UpdateRecentApplications()
            Dim itemAdded As Boolean
            ' A new drop-down is built on every call and replaces the toolbar button's previous
            ' one at the end.
            Dim contextMenuOpen As New ContextMenuStrip
            With contextMenuOpen
                .Name = "ContextMenuOpen"
                .Size = New Size(61, 4)
            End With

            Dim m As MainForm = MainForm.Instance

            ' Clear the menu items
            m.miFile_RecentApplications.MenuItems.Clear()


            Dim i As Integer
            itemAdded = False
            i = 1

            ' When all five slots are Nothing, the installed sample applications fill the lowest
            ' free slots in a fixed order: VB AcmeOMS, C# AcmeOMS, VB JobApplication, C#
            ' JobApplication. For example, if only the C# AcmeOMS and VB JobApplication folders
            ' exist, they become slots 1 and 2.
            If _
            IsNothing(DesignerSettings.Current.RecentApplication1) AndAlso _
            IsNothing(DesignerSettings.Current.RecentApplication2) AndAlso _
            IsNothing(DesignerSettings.Current.RecentApplication3) AndAlso _
            IsNothing(DesignerSettings.Current.RecentApplication4) AndAlso _
            IsNothing(DesignerSettings.Current.RecentApplication5) Then

                Dim samples As String = SharedUtils.GetCodePath() + "\Sample Applications"
                Dim vbAcmePath As String = samples + "\VB\AcmeOMS"
                Dim cSharpAcmePath As String = samples + "\C#\AcmeOMS"
                Dim vbJobAppPath As String = samples + "\VB\JobApplication"
                Dim cSharpJobAppPath As String = samples + "\C#\JobApplication"

                If (Directory.Exists(vbAcmePath)) Then
                    DesignerSettings.Current.RecentApplication1 = vbAcmePath
                End If
                If (Directory.Exists(cSharpAcmePath)) Then
					If (DesignerSettings.Current.RecentApplication1 Is Nothing) Then
						DesignerSettings.Current.RecentApplication1 = cSharpAcmePath
					Else
						DesignerSettings.Current.RecentApplication2 = cSharpAcmePath
					End If
				End If
                If (Directory.Exists(vbJobAppPath)) Then
					If DesignerSettings.Current.RecentApplication1 Is Nothing Then
						DesignerSettings.Current.RecentApplication1 = vbJobAppPath
					ElseIf DesignerSettings.Current.RecentApplication2 Is Nothing Then
						DesignerSettings.Current.RecentApplication2 = vbJobAppPath
					Else
						DesignerSettings.Current.RecentApplication3 = vbJobAppPath
					End If
				End If
                If (Directory.Exists(cSharpJobAppPath)) Then
					If DesignerSettings.Current.RecentApplication1 Is Nothing Then
						DesignerSettings.Current.RecentApplication1 = cSharpJobAppPath
					ElseIf DesignerSettings.Current.RecentApplication2 Is Nothing Then
						DesignerSettings.Current.RecentApplication2 = cSharpJobAppPath
					ElseIf DesignerSettings.Current.RecentApplication3 Is Nothing Then
						DesignerSettings.Current.RecentApplication3 = cSharpJobAppPath
					Else
						DesignerSettings.Current.RecentApplication4 = cSharpJobAppPath
					End If
				End If

			End If

			If Not IsNothing(DesignerSettings.Current.RecentApplication1) AndAlso DesignerSettings.Current.RecentApplication1.Length > 0 Then
                If (Directory.Exists(DesignerSettings.Current.RecentApplication1)) Then
                    Dim fileToolStripMenuItem As String = "&" & i.ToString & " " & DesignerSettings.Current.RecentApplication1
                    Dim newMenuItem As Genghis.Windows.Forms.CoolMenuItem = New Genghis.Windows.Forms.CoolMenuItem(fileToolStripMenuItem)
                    m.miFile_RecentApplications.MenuItems.Add(newMenuItem)

                    contextMenuOpen.Items.Add(fileToolStripMenuItem, Nothing, AddressOf tbbOpenApplicationMenu_Click)

                    AddHandler CType(newMenuItem, System.Windows.Forms.MenuItem).Click, AddressOf miFile_Recent_Click

					itemAdded = True
					i += 1
				End If
			End If

			If Not IsNothing(DesignerSettings.Current.RecentApplication2) AndAlso DesignerSettings.Current.RecentApplication2.Length > 0 Then
                If (Directory.Exists(DesignerSettings.Current.RecentApplication2)) Then
                    Dim fileToolStripMenuItem As String = "&" & i.ToString & " " & DesignerSettings.Current.RecentApplication2
                    Dim newMenuItem As Genghis.Windows.Forms.CoolMenuItem = New Genghis.Windows.Forms.CoolMenuItem(fileToolStripMenuItem)
                    m.miFile_RecentApplications.MenuItems.Add(newMenuItem)
                    contextMenuOpen.Items.Add(fileToolStripMenuItem, Nothing, AddressOf tbbOpenApplicationMenu_Click)
                    AddHandler CType(newMenuItem, System.Windows.Forms.MenuItem).Click, AddressOf miFile_Recent_Click
                    itemAdded = True
                    i = i + 1
                End If
			End If

			If Not IsNothing(DesignerSettings.Current.RecentApplication3) AndAlso DesignerSettings.Current.RecentApplication3.Length > 0 Then
                If (Directory.Exists(DesignerSettings.Current.RecentApplication3)) Then
                    Dim fileToolStripMenuItem As String = "&" & i.ToString & " " & DesignerSettings.Current.RecentApplication3
                    Dim newMenuItem As Genghis.Windows.Forms.CoolMenuItem = New Genghis.Windows.Forms.CoolMenuItem(fileToolStripMenuItem)
                    m.miFile_RecentApplications.MenuItems.Add(newMenuItem)
                    contextMenuOpen.Items.Add(fileToolStripMenuItem, Nothing, AddressOf tbbOpenApplicationMenu_Click)
                    AddHandler CType(newMenuItem, System.Windows.Forms.MenuItem).Click, AddressOf miFile_Recent_Click
                    itemAdded = True
                    i = i + 1
                End If
			End If

			If Not IsNothing(DesignerSettings.Current.RecentApplication4) AndAlso DesignerSettings.Current.RecentApplication4.Length > 0 Then
                If (Directory.Exists(DesignerSettings.Current.RecentApplication4)) Then
                    Dim fileToolStripMenuItem As String = "&" & i.ToString & " " & DesignerSettings.Current.RecentApplication4
                    Dim newMenuItem As Genghis.Windows.Forms.CoolMenuItem = New Genghis.Windows.Forms.CoolMenuItem(fileToolStripMenuItem)
                    m.miFile_RecentApplications.MenuItems.Add(newMenuItem)
                    contextMenuOpen.Items.Add(fileToolStripMenuItem, Nothing, AddressOf tbbOpenApplicationMenu_Click)
                    AddHandler CType(newMenuItem, System.Windows.Forms.MenuItem).Click, AddressOf miFile_Recent_Click
                    itemAdded = True
                    i = i + 1
                End If
			End If

			If Not IsNothing(DesignerSettings.Current.RecentApplication5) AndAlso DesignerSettings.Current.RecentApplication5.Length > 0 Then
                If (Directory.Exists(DesignerSettings.Current.RecentApplication5)) Then
                    Dim fileToolStripMenuItem As String = "&" & i.ToString & " " & DesignerSettings.Current.RecentApplication5
                    Dim newMenuItem As Genghis.Windows.Forms.CoolMenuItem = New Genghis.Windows.Forms.CoolMenuItem(fileToolStripMenuItem)
                    m.miFile_RecentApplications.MenuItems.Add(newMenuItem)
                    contextMenuOpen.Items.Add(fileToolStripMenuItem, Nothing, AddressOf tbbOpenApplicationMenu_Click)
                    AddHandler CType(newMenuItem, System.Windows.Forms.MenuItem).Click, AddressOf miFile_Recent_Click
                    itemAdded = True
                    i = i + 1
                End If
			End If

			' Enable Recent Applications if they exist
			m.miFile_RecentApplications.Enabled = (m.miFile_RecentApplications.MenuItems.Count > 0)

			m.tbbOpenApplicationMenu.Enabled = (contextMenuOpen.Items.Count > 0)
			m.tbbOpenApplicationMenu.DropDown = contextMenuOpen
			m.tbbOpenApplicationMenu.ToolTipText = "Open a recent application"

			If (Not IsNothing(m.objMainTabControl)) Then
				m.objMainTabControl.UpdateStartPage()
			End If
		End Sub

		''' <summary>
		''' Handles a File menu recent item. After a successful Save, the "&amp;n " prefix is
		''' removed using the item's Mnemonic. For "&amp;2 D:\Apps\Orders" the mnemonic is 2, the
		''' tag is "&amp;2 ", and D:\Apps\Orders is opened. usedFolderSelectionDialog is False, so a
		''' failure here does not show the folder dialog again.
		''' </summary>
		Private Shared Sub miFile_Recent_Click(ByVal sender As Object, ByVal e As System.EventArgs)

			If (Save() = False) Then
				Return
			End If

			Dim menuText As String = CType(sender, Genghis.Windows.Forms.CoolMenuItem).Text
			If Not IsNothing(menuText) Then
				Dim theAppPath As String
				Dim tagText As String = "&" & CStr(CType(sender, Genghis.Windows.Forms.CoolMenuItem).Mnemonic) & " "
				If menuText.StartsWith(tagText) Then
					theAppPath = menuText.Substring(tagText.Length)
				Else
					theAppPath = menuText
				End If
				OpenApplication(theAppPath, False)
			End If
		End Sub

		''' <summary>
		''' The same for the toolbar drop-down. It skips "&amp;" plus two characters, which fits the
		''' single-digit numbers 1 to 5 that UpdateRecentApplications produces. For "&amp;3
		''' D:\Apps\Orders" the substring starts at index 3 and opens D:\Apps\Orders.
		''' </summary>
		Private Shared Sub tbbOpenApplicationMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs)

			If (Save() = False) Then
				Return
			End If

			Dim menuText As String = CType(sender, ToolStripItem).Text
			If Not IsNothing(menuText) Then
				Dim theAppPath As String
				Dim tagText As String
				tagText = "&"
				If menuText.StartsWith(tagText) Then
					theAppPath = menuText.Substring(tagText.Length + "1 ".Length)
				Else
					theAppPath = menuText
				End If
				OpenApplication(theAppPath, False)
			End If
		End Sub

		''' <summary>
		''' Reuses the app wizard in EditAppliction mode, entering at "Step2" instead of its first
		''' step.
		''' </summary>
		Friend Shared Sub NewDatabaseConnection()
			MainForm.Instance.StartAppWizard(False, AppWizard.EditMode.EditAppliction, "Step2", False)
		End Sub

	End Class

End Namespace
