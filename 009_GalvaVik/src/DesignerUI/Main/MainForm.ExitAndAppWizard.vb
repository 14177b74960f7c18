' Implements the main designer form's shutdown path, the lifetime of its application wizard
' dialog, and the notifications sent when the wizard or a build finishes. OnExit runs the exit
' sequence: it cancels any build, saves work, stores view settings, closes the open application
' and calls Application.Exit, with an 8-second timer that throws if the exit stalls.
' StartAppWizard and LoadAppWizard share one cached wizard and its status dialog, and
' ClearAppWizard disposes both so that the next call builds them again. HandleProcessingDone and
' ObjectRefreshSub broadcast entity-change events and coordinate with waiting threads through
' AutoResetEvent signals. The remaining helpers read and add proxy entries in the appSettings
' section of Designer.config.
#Region "Imports"

Imports System.ComponentModel
Imports System.Threading
Imports System.IO
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports System.Management
Imports System.Reflection

Imports ActiproSoftware.SyntaxEditor
Imports DevComponents.DotNetBar
Imports GalvaVik.Cdf.CodeGen
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Logging
Imports GalvaVik.DesignerUI.Utils

Imports GalvaVik.UISupport
Imports GalvaVik.ComponentDefinition.HtmlComponent
Imports GalvaVik.Designer.Cdf.Constants
Imports GalvaVik.LayoutDefinition
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlBuilder
Imports BaseClasses.Utils
Imports System.Configuration
Imports System.Web.UI

#End Region

Namespace DesignerUI.Main
	Partial Friend Class MainForm
		Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

#End Region



#Region "Exit"

		''' <summary>
		''' Watchdog for OnExit, which starts the timer with an 8000 ms interval just before
		''' Application.Exit. If this form is still running when the timer fires, the timer is
		''' stopped so the tick cannot repeat, and an exception is thrown to break out of the
		''' stalled shutdown.
		''' </summary>
		Private Sub Timer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) _
		Handles _tim.Tick
			_tim.Stop()
			Throw New Exception("GalvaVik Designer is taking too long to exit.  This exception is being thrown to prevent an infinite loop.  Please use the Windows Task Manager to end the GalvaVik Designer process.  If you see this happen again, please report this to GalvaVik Technical Support.")
		End Sub

		''' <summary>
		''' Returns True when exit may continue. With no build running the result is True at once.
		''' If live preview is showing on the selected design tab, the result is whatever
		''' StopBuildAndSwitchToDesign returns. Otherwise the user is asked, with No as the default
		''' button; answering Yes cancels the build and returns True. Any exception returns False,
		''' which OnExit treats as a refusal to exit.
		''' </summary>
		Friend Shared Function CancelBuild() As Boolean
			Try
				If BuildProgressEventHandler.BuildInProgress Then
					If MainForm.Instance.CurrentDesignAndPreviewPage IsNot Nothing AndAlso _
							TabInterface.IsDesignAndPreviewTabSelected(False) AndAlso MainForm.Instance.CurrentDesignAndPreviewPage.ShowLivePreview Then
						Return MainForm.Instance.CurrentDesignAndPreviewPage.StopBuildAndSwitchToDesign()
					Else
						If DialogResult.Yes = _
							MessageBox.Show( _
								"Are you sure you want to close the application while it is building? If you close the application, please ""Rebuild All"" the next time you open this application to avoid errors.", _
								"Close Application", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) Then
							BuildMenuHandler.CancelBuild(True)
							Return True
						Else
							Return False
						End If
					End If
				End If
				Return True
			Catch ex As System.Exception
				Return False
			End Try
		End Function

		''' <summary>
		''' Shared shutdown flag. OnExit sets it True once saving succeeds, sets it back to False on
		''' every return path, and also resets it in each of its catch blocks.
		''' </summary>
		Friend Shared Property Exiting() As Boolean
			Get
				Return _exiting
			End Get
			Set(ByVal value As Boolean)
				_exiting = value
			End Set
		End Property

		''' <summary>
		''' When this flag is set, OnExit skips the activation-client call.
		''' </summary>
		Private Shared ReadOnly Property RequestDeactivate() As Boolean
			Get
				Return _requestDeactivate
			End Get
		End Property

		''' <summary>
		''' Method is called when the user first chooses to exit or close the
		''' application - when they click on the Close button or select Exit from the File menu.
		''' It is also called when user selects to restart.
		''' </summary>
		Friend Function OnExit(Optional ByVal cancelFlg As Boolean = False) As Boolean

			' Before the exit checks run, an application on the Cameleon theme has the theme name
			' from the pages/theme system setting copied into DesignerSettings. An empty setting
			' leaves the stored colour unchanged.
			If AppInfoSettings.Current IsNot Nothing AndAlso SharedUtils.IsCameleonTheme(AppInfoSettings.Current.GetOptionString("Theme", Nothing, "", DeviceSizeEnum.Large)) Then
				Dim config As New WebConfigSettings(False)
				Dim themeFromConfig As String = config.GetSystemSetting("pages", "theme")
				If Not String.IsNullOrEmpty(themeFromConfig) Then
					DesignerSettings.Current.CameleonSelectedColor = themeFromConfig
				End If
			End If

			'Check for Second Key Requirement 
			If (Tools.LicenseManager._secondKeyRequired <> "") Then
				' A pending second key is saved as a client key before exit. This happens even if
				' the exit is later abandoned.
				Tools.LicenseManager.SaveClientKey(Tools.LicenseManager._secondKeyRequired, False)
			End If

			' Cancel cancelable threads that may be running in the background.
			If Not BuildMenuHandler.StopBuild AndAlso Not CancelBuild() Then
				' Reached only when no stop has been requested and CancelBuild refused, so nothing
				' has been saved or closed yet.
				Exiting = False
				Return False
			End If

			' A failed save aborts the exit. From here on, Exiting stays True until the method
			' ends or a caught error resets it.
			If Not (FileMenuHandler.Save()) Then
				Exiting = False
				Return False
			Else
				Exiting = True
			End If

			' Skipped when deactivation was requested or the caller passed cancelFlg. Any
			' exception from the activation client is swallowed, so a failure here never stops the
			' exit.
			If Not RequestDeactivate AndAlso Not cancelFlg Then
				DesignerSettings.Current.SplitterDistance3 = 500

				Try
					Dim activationproxy As New Tools.ac
					WebServiceUtils.ConfigureWebProxy(activationproxy)
					Dim rqInfo As Tools.sTR
					rqInfo = Tools.ActivationClient.GetRequestInfo(Nothing, 0)
					Dim rcRecord As New Tools.sRC
					rcRecord.S = Tools.ActivationClient.BuildVerify(False, "")
					Dim rc As String = rcRecord.S
				Catch ex As Exception

				End Try

			End If

			' Any exception while saving settings or closing the application resets Exiting but
			' still falls through to the watchdog and Application.Exit below. A settings failure
			' therefore does not cancel the exit.
			Try
				Dim dockFileSaved As Boolean = False
				If CurrentDesignAndPreviewPage IsNot Nothing Then
					dockFileSaved = CurrentDesignAndPreviewPage.SaveDockingConfig()
				End If
				' Toolbox and property-window visibility are recorded only when the docking layout
				' was actually saved, which keeps the two in step.
				If dockFileSaved Then
					DesignerSettings.Current.ViewToolbox = miView_Toolbox.Checked
					DesignerSettings.Current.ViewProperty = miView_Property.Checked
				End If

				DesignerSettings.Current.ViewAppExplorer = miView_ApplicationExplorer.Checked
				DesignerSettings.Current.ViewSeeAlso = miView_SeeAlso.Checked
				DesignerSettings.Current.ViewLivePreview = miView_LivePreview.Checked
				DesignerSettings.Current.ViewTablesAndFields = miView_TablesAndFields.Checked
				DesignerSettings.Current.ViewBuildDialog = miView_BuildDialog.Checked
				DesignerSettings.Current.SortFieldsAlphabetically = miView_DisplayAlphabetized.Checked

				If CurrentDesignAndPreviewPage IsNot Nothing AndAlso
				 CurrentDesignAndPreviewPage.blockEditor IsNot Nothing AndAlso CurrentDesignAndPreviewPage.blockEditor.DataGridEditor IsNot Nothing Then
					' The formula editor height is taken from the data grid editor's splitter
					' position, and only when the whole chain of editors exists.
					Dim FormulaEditorHeight As Integer = CurrentDesignAndPreviewPage.blockEditor.DataGridEditor.SplitContainer1.SplitterDistance
					DesignerSettings.Current.FormulaEditorHeight = FormulaEditorHeight
				End If

				' The last-open application is captured before CloseApplication and written back
				' afterwards. The value remembered for the next start is therefore the one in
				' effect before closing.
				Dim CurrentLastOpenApplication As String = DesignerSettings.Current.LastOpenApplication

				Try
					'Get the Application Name
					Dim ApplicationName As String = If(AppInfoSettings.Current Is Nothing, "", AppInfoSettings.Current.GetOptionString("Name", Nothing, "", DeviceSizeEnum.Large))
					' The close runs only when the open application has a non-empty Name option. A
					' failure here resets Exiting but continues with the remaining saves.
					If ApplicationName <> "" Then
						FileMenuHandler.CloseApplication(False, True)
					End If
				Catch ex As Exception
					Exiting = False

				End Try

				objTreeView.Clear()
				DesignerSettings.Current.LastOpenApplication = CurrentLastOpenApplication

				SaveDockingManagerConfig()
				SaveOutputAreaDockingConfig()
				'Saves any unanalyzed or unrecorded usage info.
				Tracking.EndTracking()

			Catch ex As Exception
				Exiting = False
			End Try

			' Starts the 8-second watchdog, so Timer_Tick throws if Application.Exit does not
			' finish shutting the form down in time.
			_tim = New System.Windows.Forms.Timer
			_tim.Interval = 8000
			_tim.Start()
			Try
				Application.Exit()
			Catch ex As Exception
				Exiting = False
			End Try
			' Every path that gets here returns True, even if some save step above failed.
			Exiting = False
			Return True
		End Function

		''' <summary>
		''' Turns the FreeStartup dialog result into control flow. Yes returns normally, OK throws a
		''' plain Exception, and any other result throws ApplicationException, so callers must
		''' handle both exception types.
		''' </summary>
		Private Sub ShowFreeStartup(ByVal msg As String)
			Dim result As DialogResult
			Dim dlg As New GalvaVik.DesignerUI.Dialogs.FreeStartup
			result = dlg.ShowDialog()
			Select Case result
				Case DialogResult.OK
					Throw New Exception

				Case DialogResult.Yes

				Case Else
					msg = "Invalid dialog result."
					Throw New ApplicationException(msg)
			End Select
		End Sub

#End Region

#Region "WindowProc"

		'''<summary>Kills the splash screen process if one was started.</summary>
		Friend Shared Sub KillSplashScreen()
			' Runs only if a splash process id was recorded. FindAndKillSplashScreen is passed to
			' ThreadWithTimeout with a 20-second limit at the lowest thread priority.
			If SplashProcessId > 0 Then
				Dim threadKiller As ThreadStart
				'kick off the thread which waits to kill the splash screen
				threadKiller = New ThreadStart(AddressOf MainForm.FindAndKillSplashScreen)

				Dim timerThread As New BaseClasses.Utils.ThreadWithTimeout
				'wait for up to 20 secs for the splash screen to be killed
				timerThread.Run(threadKiller, 20, System.Threading.ThreadPriority.Lowest)
			End If
		End Sub 'KillSplashScreen

		' Finds splash screen and kills it
		Friend Shared Sub FindAndKillSplashScreen()
			Dim myProcess As System.Diagnostics.Process
			Try
				Dim procArray() As Process
				' Looks up processes by name and kills every process returned for that name. If
				' none are found the method returns at once, and errors while killing (for
				' example, a process that has already exited) are ignored.
				procArray = System.Diagnostics.Process.GetProcessesByName("GalvaVik Designer")
				If procArray.Length <= 0 Then
					'Process could not be found
					Exit Sub
				End If
				For Each myProcess In procArray
					myProcess.Kill()
				Next

			Catch e As Exception
				'if we errored, it really doesn't matter because the process is already gone
			End Try
		End Sub 'FindAndKillSplashScreen

#End Region

#Region "App Wizard"

		''' <summary>
		''' Cached wizard instance. It is Nothing until StartAppWizard or LoadAppWizard creates it,
		''' and ClearAppWizard sets it back to Nothing.
		''' </summary>
		Friend ReadOnly Property AppWizDialog() As AppWizardDlg
			Get
				Return _AppWizardDlg
			End Get
		End Property

		Friend Sub StartAppWizard(ByVal forceNew As Boolean, ByVal mode As AppWizard.EditMode)
			' Convenience overload with no initial step and no new connection requested.
			StartAppWizard(forceNew, mode, "", False)
		End Sub

		Friend Sub StartAppWizard(ByVal forceNew As Boolean, ByVal mode As AppWizard.EditMode, ByVal initialVisibleStep As String, ByVal createNewConnection As Boolean)
			' Pending work must save first; if the save fails, the wizard is not shown and nothing
			' is reported.
			If (Not (FileMenuHandler.Save())) Then
				Exit Sub
			End If

			' Intellisense loading is stopped before the modal wizard opens.
			DotNetProjectResolver.StopIntellisenseLoading()

			Dim dlg As StatusDialog

			Try
				' An existing wizard is discarded when a new application is requested or forceNew
				' is set. For example, NewApplication mode with a cached dialog clears it, and the
				' branch below then builds a fresh one.
				If ((_AppWizardDlg IsNot Nothing AndAlso mode = AppWizard.EditMode.NewApplication) OrElse forceNew) Then
					ClearAppWizard()
				End If

				If (_AppWizardDlg Is Nothing) Then
					dlg = GetStatusDialog()
					' A new wizard is handed a status dialog to report initialisation progress,
					' and the status dialog is then owned by the wizard.
					_AppWizardDlg = New AppWizardDlg(mode, initialVisibleStep, createNewConnection, dlg)
					dlg.Owner = _AppWizardDlg
				Else
					' A reused wizard gets a new initial step only for a new application or when a
					' step is named, so an empty step leaves the previous one in place.
					' CreateNewConnection is updated on every reuse.
					If (mode = AppWizard.EditMode.NewApplication OrElse initialVisibleStep <> "") Then
						_AppWizardDlg.InitialVisibleStep = initialVisibleStep
					End If
					_AppWizardDlg.CreateNewConnection = createNewConnection
				End If

				' FinishProcessing is cleared on every show, so a finish flag left over from an
				' earlier session does not carry into this one.
				_AppWizardDlg.FinishProcessing = False

				TableNamingManager.Restart()

				' Modal, with this form as owner, so the call blocks until the wizard closes.
				_AppWizardDlg.ShowDialog(Me)

			Catch ex As System.Exception
				Throw ex

			Finally
				' The status dialog is closed whether the wizard returned normally or threw.
				If dlg IsNot Nothing Then
					dlg.Close()
				End If
			End Try
		End Sub

		Friend Sub DoNotReloadCodeEditor()
			' The call is forwarded only while the class-control or class-page tab is selected; on
			' any other tab it does nothing.
			If Not IsNothing(Me.objMainTabControl) AndAlso Not IsNothing(Me.objPagePropertiesSourcePage) Then
				If (Me.objMainTabControl.GetSelectedTab Is Me.objMainTabControl.tabPageClassControl _
						OrElse Me.objMainTabControl.GetSelectedTab Is Me.objMainTabControl.tabPageClassPage) Then
					Me.objPagePropertiesSourcePage.DoNotReloadCodeEditor()
				End If
			End If
		End Sub
		''' <summary>
		''' Returns Nothing if saving fails. Otherwise it creates an edit-mode wizard on first use
		''' without showing it, and returns the cached instance on later calls.
		''' </summary>
		Friend Function LoadAppWizard() As AppWizardDlg
			If (Not (FileMenuHandler.Save())) Then
				Return Nothing
			End If

			Dim dlg As StatusDialog

			Try
				If (_AppWizardDlg Is Nothing) Then
					dlg = GetStatusDialog()
					_AppWizardDlg = New AppWizardDlg(AppWizard.EditMode.EditAppliction, "", False, dlg)
					dlg.Owner = _AppWizardDlg
				End If

				Return _AppWizardDlg

			Catch ex As System.Exception
				Throw ex

			Finally
				If dlg IsNot Nothing Then
					' Unlike StartAppWizard, the status dialog is only hidden here, not closed.
					dlg.Hide()
				End If
			End Try
		End Function

		''' <summary>
		''' Each read returns a delegate bound to this form's ClearAppWizard, so it can be handed to
		''' code that does not hold the form.
		''' </summary>
		Friend ReadOnly Property ClearAppWizardDelegateInstance() As ClearAppWizardDelegate
			Get
				Return AddressOf Me.ClearAppWizard
			End Get
		End Property
		''' <summary>
		''' Disposes and clears both dialogs, so the next StartAppWizard or LoadAppWizard call
		''' builds new ones. Calling it again when both are already Nothing does nothing.
		''' </summary>
		Friend Sub ClearAppWizard()
			If _AppWizardDlg IsNot Nothing Then
				_AppWizardDlg.Dispose()
				_AppWizardDlg = Nothing
			End If

			If _StatusDlg IsNot Nothing Then
				_StatusDlg.Dispose()
				_StatusDlg = Nothing
			End If
		End Sub

#End Region

		''' <summary>
		''' Builds a status dialog centred over the main form. For a form at (100, 50) of size
		''' 1000x800 and a 300x100 dialog, X = 500 + 100 - 150 = 450 and Y = 400 + 50 - 50 = 400.
		''' </summary>
		Private Function GetStatusDialog() As StatusDialog
			Dim statusDlg As StatusDialog = Nothing
			If (statusDlg Is Nothing) Then
				statusDlg = New StatusDialog("Application Wizard", 1, 1, 1, Nothing)
				With MainForm.Instance
					' Adjust the startup position of the Wizard if needed 
					Dim mdiClientAreaCenterX As Double = .Size.Width / 2
					Dim mdiClientAreaCenterY As Double = .Size.Height / 2

					Dim i As Integer = mdiClientAreaCenterX + .Location.X - (statusDlg.Size.Width / 2)
					Dim j As Integer = mdiClientAreaCenterY + .Location.Y - (statusDlg.Size.Height / 2)

					' Off-screen positions are clamped: a negative X becomes 2 and a negative Y
					' becomes 0.
					If (i < 0) Then i = 2
					If (j < 0) Then j = 0
					statusDlg.DialogTitle = "Initializing"
					statusDlg.Message = "Please wait a moment..."
					statusDlg.HideProgressBar()
					statusDlg.Location = New Point(i, j)
				End With
			End If

			Return statusDlg
		End Function

		' Called after the app wizard and/or the builder are done
		Friend ReadOnly Property ProcessingDone() As ProcessingDoneDelegate
			Get
				' Delegate handed out so the wizard or builder can call this form back when it
				' finishes.
				Return _ProcessingDone
			End Get
		End Property

		''' <summary>
		''' Clears the cancelable build thread, refreshes the tree root and unlocks the UI before
		''' any change events are raised.
		''' </summary>
		Private Sub HandleProcessingDone(ByVal buildDlg As BuildStatusDialog)
			BuildMenuHandler.CancelableThread = Nothing

			' Redraw the themes nodes because file after building contain the link to the stylesheet
			'(The default them has a stylesheet but custom themes do not.)
			objTreeView.RefreshRoot("", True)

			ContextManager.UnLockDesignerUI()

			Dim EC As EntityChangeEventArgs
			' An All/Added event is raised through the main change handler first.
			EC = New EntityChangeEventArgs(EntityChangeEventArgs.EntityType.All, EntityChangeEventArgs.EntityAction.Added, "", False)
			Me.MainEntityChangeHandler.RaiseEntityChangeEvent(Me, EC)


			' The same kind of event is then sent through ExecuteEntityChangeEventDelegate.
			' WaitOne blocks this thread until the handler sets done, so the steps below run only
			' after the handler has finished.
			EC = New EntityChangeEventArgs(EntityChangeEventArgs.EntityType.All, EntityChangeEventArgs.EntityAction.Added, "", False)
			Dim done As New AutoResetEvent(False)
			EntityChangeEventHandler.ExecuteEntityChangeEventDelegate(Me, EC, done)
			done.WaitOne()

			' I am not sure about this code.  Did it to stop activate middle of building, 
			' but it might not be good now since this method is not always called on the UI Thread.
			If Object.ReferenceEquals(Me.ActiveForm, MainForm.Instance) OrElse _
				( _
					Not (IsNothing(MainForm.Instance.AppWizDialog)) AndAlso _
					Object.ReferenceEquals(Me.ActiveForm, MainForm.Instance.AppWizDialog) _
				) Then
				' The form is reactivated only if it, or the wizard dialog, is already the active
				' form.
				Me.Activate()
			End If

			' Run-after-build fires when there is no build dialog, when it is hidden, or when it
			' is visible with the errors/warnings button disabled. A visible dialog with that
			' button enabled suppresses the run.
			If buildDlg Is Nothing OrElse (buildDlg.Visible AndAlso Not (buildDlg.btnErrorsOrWarnings.Enabled)) OrElse Not (buildDlg.Visible) Then
				If (DesignerSettings.Current.RunAfterBuild) Then
					BuildMenuHandler.RunApplication("")
				End If
			End If

			' change the open application flag
			Dim applicationName As String = ApplicationFunctions.GetApplicationName()
			' The open-application flag is set only when a non-empty application name exists.
			If Not IsNothing(applicationName) AndAlso applicationName.Length > 0 Then
				ContextManager.SetOpenApplication(True)
			End If
		End Sub

		Friend ReadOnly Property ObjectRefresh() As ObjectRefreshDelegate
			Get
				Return AddressOf Me.ObjectRefreshSub
			End Get
		End Property

		''' <summary>
		''' Raises Changed, Renamed and Deleted events in that order, one for each flag that is set.
		''' Each is sent through both the delegate path and the main handler. Done is set last, so a
		''' caller waiting on it resumes only after all of them have been raised.
		''' </summary>
		Private Sub ObjectRefreshSub(ByVal changed As Boolean, ByVal renamed As Boolean, ByVal deleted As Boolean, ByRef done As AutoResetEvent)
			Dim EC As EntityChangeEventArgs

			If changed Then
				EC = New EntityChangeEventArgs(EntityChangeEventArgs.EntityType.All, EntityChangeEventArgs.EntityAction.Changed, "", False)
				Dim done2 As New AutoResetEvent(False)
				EntityChangeEventHandler.ExecuteEntityChangeEventDelegate(Me, EC, done2)
				Me.MainEntityChangeHandler.RaiseEntityChangeEvent(Me, EC)
			End If
			If renamed Then
				EC = New EntityChangeEventArgs(EntityChangeEventArgs.EntityType.All, EntityChangeEventArgs.EntityAction.Renamed, "", False)
				Dim done2 As New AutoResetEvent(False)
				EntityChangeEventHandler.ExecuteEntityChangeEventDelegate(Me, EC, done2)
				Me.MainEntityChangeHandler.RaiseEntityChangeEvent(Me, EC)
			End If
			If deleted Then
				EC = New EntityChangeEventArgs(EntityChangeEventArgs.EntityType.All, EntityChangeEventArgs.EntityAction.Deleted, "", False)
				Dim done2 As New AutoResetEvent(False)
				EntityChangeEventHandler.ExecuteEntityChangeEventDelegate(Me, EC, done2)
				Me.MainEntityChangeHandler.RaiseEntityChangeEvent(Me, EC)
			End If
			done.Set()
		End Sub

		Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
			' Intercept System Close Command
			If (m.Msg = WM_SYSCOMMAND) Then
				Dim cmd1 As IntPtr = m.WParam
				' The low four bits of the system command word are masked off before comparing, so
				' that variants of SC_CLOSE match.
				Dim cmd As Int32 = cmd1.ToInt32() And &HFFF0
				If (cmd = SC_CLOSE) Then ' a close window command... 
					' Ignore if Exit is disabled
					If (Not Me.miFile_Exit.Enabled) Then
						' While the File > Exit item is disabled, the close command is swallowed,
						' so the title-bar close button and the system menu Close do nothing.
						Return
					End If
				End If
			End If

			' Every other message, and any close while Exit is enabled, goes to the base form.
			MyBase.WndProc(m)
		End Sub


		Friend Sub RefreshTemplateUiItems()
			' Clears the panel template cache.
			PanelTemplateManager.ClearCache()
		End Sub

		Friend Function CanConnectToDesignerDatabse() As Boolean
			Try
				' Connectivity is tested by fetching the linked tables. Any failure is shown to
				' the user as an error and reported as False.
				ApplicationFunctions.GetLinkedTables(False, True)
				Return True
			Catch ex As Exception
				WizardUtils.ShowError(Me, "Cannot Connect To Designer Database", ex.Message)
				Return False
			End Try
		End Function

		' I can't decide whether its wise to have this overload.
		' If the task thread modifies the properties of the EntityChangeEventArgs there is no way to
		' aggregate them with our lock.
		Friend Sub HandleEntityChange(ByVal sender As Object, ByVal e As EntityChangeEventArgs, ByRef done As AutoResetEvent)
			' Runs the handler and then signals done, so a thread waiting on the event resumes.
			' HandleEntityChange catches its own exceptions, so done is set even when handling
			' fails.
			HandleEntityChange(sender, e)
			done.Set()
		End Sub

		Protected Sub HandleEntityChange(ByVal sender As Object, ByVal e As EntityChangeEventArgs)
			Try
				Me.ShouldEntityChangeForceInitialize(sender, e)
			Catch ex As Exception
				Dim info As String = "type:" & e.Type & " Action: " & e.Action & " Name:" & e.Name
				' Errors are logged with the event's type, action and name instead of being passed
				' on to the caller.
				CommonUtils.LogEvent("Error while handling refresh event", info, "EntityChangeEventHandler.RaiseEntityChangeEvent", ex, EventLogEntryType.Error)
			End Try
		End Sub

		''' <summary>
		''' Returns True only for Theme events raised by another sender. Events this form raised
		''' itself always give False.
		''' </summary>
		Protected Function ShouldEntityChangeForceInitialize(ByVal sender As Object, ByVal e As EntityChangeEventArgs) As Boolean
			If sender IsNot Me Then
				Select Case e.Type
					Case EntityChangeEventArgs.EntityType.Theme
						Return True
				End Select
			End If
			Return False
		End Function

		Friend Shared Function GetAppSettingsNode(ByVal XMLDoc As System.Xml.XmlDocument) As System.Xml.XmlNode
			Dim result As System.Xml.XmlNode

			' The XPath runs from the document root: appSettings must be a direct child of a root
			' configuration element. Because of the throw below, callers never receive Nothing.
			result = XMLDoc.SelectSingleNode("child::configuration/child::appSettings")

			If (result Is Nothing) Then

				Throw New Exception("'configuration' and/or 'appSettings' node not found in XML file!")
			End If

			Return result
		End Function


		'''<summary>Adds any missing request time-out and proxy settings to the designer configuration file.</summary>
		Private Sub CreateProxySettingsInDesignerConfig()
			Dim sAppSettingFilePath As String
			Dim bUseCustomProxySettings As String
			Dim node As System.Xml.XmlNode
			Dim nodeList As System.Xml.XmlNodeList
			sAppSettingFilePath = ""
			sAppSettingFilePath = Designer.SharedUtils.GetDesignerPath("", "Designer.config")
			' If Designer.config does not exist, nothing is created.
			If Not File.Exists(sAppSettingFilePath) Then
				Exit Sub
			End If
			Dim sRequestTimeOut As String
			sRequestTimeOut = ""
			sRequestTimeOut = "RequestTimeOut"
			bUseCustomProxySettings = ""
			bUseCustomProxySettings = "UseCustomProxySettings"
			Dim bRequestTimeOutExists As Boolean
			Dim bUseCustomProxySettingsExists As Boolean
			Dim ReturnXMLDoc As System.Xml.XmlDocument
			Dim AppSettingNode As System.Xml.XmlNode
			Dim bProxyAddressExists As Boolean
			Dim sProxyAddress As String
			sProxyAddress = ""
			sProxyAddress = "ProxyAddress"
			Dim bUserNameForProxyServerExists As Boolean
			Dim sUserNameForProxyServer As String
			sUserNameForProxyServer = ""
			sUserNameForProxyServer = "UserNameForProxyServer"
			Dim bPasswordForProxyServerExists As Boolean
			Dim sPasswordForProxyServer As String
			sPasswordForProxyServer = ""
			sPasswordForProxyServer = "PasswordForProxyServer"
			Dim bDomainForProxyServerExists As Boolean
			Dim sDomainForProxyServer As String
			sDomainForProxyServer = ""
			sDomainForProxyServer = "DomainForProxyServer"
			Dim sAddToolName As String
			sAddToolName = "add"
			Dim sKey As String
			sKey = "key"
			Dim sValue As String
			sValue = "value"
			ReturnXMLDoc = New System.Xml.XmlDocument
			' With no resolver, external DTDs and entities referenced by the file are not fetched
			' while loading.
			ReturnXMLDoc.XmlResolver = Nothing
			ReturnXMLDoc.LoadXml(CacheUtils.GetFile(sAppSettingFilePath))
			AppSettingNode = MainForm.GetAppSettingsNode(ReturnXMLDoc)
			bRequestTimeOutExists = False
			bUseCustomProxySettingsExists = False
			bProxyAddressExists = False
			bUserNameForProxyServerExists = False
			bPasswordForProxyServerExists = False
			bDomainForProxyServerExists = False
			nodeList = AppSettingNode.ChildNodes
			' Detects which of the six proxy/timeout keys already exist by looking for a "key"
			' attribute on each child element. Both the attribute name and its value are compared
			' case-insensitively, so <add KEY="proxyaddress"/> counts as ProxyAddress being
			' present.
			For Each node In nodeList
				If node.Attributes Is Nothing Then Continue For
				Dim innerAttribute As System.Xml.XmlAttribute
				For Each innerAttribute In node.Attributes
					If (BaseClasses.Utils.StringUtils.InvariantUCase(innerAttribute.Name).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(sKey))) Then
						If (BaseClasses.Utils.StringUtils.InvariantUCase(innerAttribute.InnerText).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(sRequestTimeOut))) Then
							bRequestTimeOutExists = True
						ElseIf (BaseClasses.Utils.StringUtils.InvariantUCase(innerAttribute.InnerText).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(bUseCustomProxySettings))) Then
							bUseCustomProxySettingsExists = True
						ElseIf (BaseClasses.Utils.StringUtils.InvariantUCase(innerAttribute.InnerText).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(sProxyAddress))) Then
							bProxyAddressExists = True
						ElseIf (BaseClasses.Utils.StringUtils.InvariantUCase(innerAttribute.InnerText).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(sUserNameForProxyServer))) Then
							bUserNameForProxyServerExists = True
						ElseIf (BaseClasses.Utils.StringUtils.InvariantUCase(innerAttribute.InnerText).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(sPasswordForProxyServer))) Then
							bPasswordForProxyServerExists = True
						ElseIf (BaseClasses.Utils.StringUtils.InvariantUCase(innerAttribute.InnerText).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(sDomainForProxyServer))) Then
							bDomainForProxyServerExists = True
						End If
					End If
				Next
			Next


			' Each missing key is appended as an <add key=... value=...> element and reached
			' through LastChild. The file is rewritten after each addition, so with all six
			' missing it is written six times, each time with all additions made so far.
			If Not bRequestTimeOutExists Then
				' Create the second node
				AppSettingNode.AppendChild(ReturnXMLDoc.CreateElement(sAddToolName))

				' Get a reference to the second node
				AppSettingNode.LastChild.Attributes.Append(ReturnXMLDoc.CreateAttribute(sKey)).Value = sRequestTimeOut
				' RequestTimeOut defaults to "10000000", UseCustomProxySettings to "False", and
				' the four remaining keys to empty values.
				AppSettingNode.LastChild.Attributes.Append(ReturnXMLDoc.CreateAttribute(sValue)).Value = "10000000"

				' Save to file.
				Try
					Designer.SharedUtils.WriteXmlFile(sAppSettingFilePath, ReturnXMLDoc)
				Catch ex1 As Exception
					' Write failures are rethrown with the original exception as the inner
					' exception.
					Throw New Exception("Unable to save application settings: " & ex1.Message, ex1)
				End Try
			End If

			If Not bUseCustomProxySettingsExists Then

				' Create the second node
				AppSettingNode.AppendChild(ReturnXMLDoc.CreateElement(sAddToolName))

				' Get a reference to the second node
				AppSettingNode.LastChild.Attributes.Append(ReturnXMLDoc.CreateAttribute(sKey)).Value = bUseCustomProxySettings
				AppSettingNode.LastChild.Attributes.Append(ReturnXMLDoc.CreateAttribute(sValue)).Value = "False"

				' Save to file.
				Try
					Designer.SharedUtils.WriteXmlFile(sAppSettingFilePath, ReturnXMLDoc)
				Catch ex2 As Exception
					Throw New Exception("Unable to save application settings: " & ex2.Message, ex2)
				End Try
			End If
			If Not bProxyAddressExists Then

				' Create the second node
				AppSettingNode.AppendChild(ReturnXMLDoc.CreateElement(sAddToolName))

				' Get a reference to the second node
				AppSettingNode.LastChild.Attributes.Append(ReturnXMLDoc.CreateAttribute(sKey)).Value = sProxyAddress
				AppSettingNode.LastChild.Attributes.Append(ReturnXMLDoc.CreateAttribute(sValue)).Value = ""

				' Save to file.
				Try
					Designer.SharedUtils.WriteXmlFile(sAppSettingFilePath, ReturnXMLDoc)
				Catch ex3 As Exception
					Throw New Exception("Unable to save application settings: " & ex3.Message, ex3)
				End Try
			End If


			If Not bUserNameForProxyServerExists Then

				' Create the second node
				AppSettingNode.AppendChild(ReturnXMLDoc.CreateElement(sAddToolName))

				' Get a reference to the second node
				AppSettingNode.LastChild.Attributes.Append(ReturnXMLDoc.CreateAttribute(sKey)).Value = sUserNameForProxyServer
				AppSettingNode.LastChild.Attributes.Append(ReturnXMLDoc.CreateAttribute(sValue)).Value = ""

				' Save to file.
				Try
					Designer.SharedUtils.WriteXmlFile(sAppSettingFilePath, ReturnXMLDoc)
				Catch ex4 As Exception
					Throw New Exception("Unable to save application settings: " & ex4.Message, ex4)
				End Try
			End If
			If Not bPasswordForProxyServerExists Then

				' Create the second node
				AppSettingNode.AppendChild(ReturnXMLDoc.CreateElement(sAddToolName))

				' Get a reference to the second node
				AppSettingNode.LastChild.Attributes.Append(ReturnXMLDoc.CreateAttribute(sKey)).Value = sPasswordForProxyServer
				AppSettingNode.LastChild.Attributes.Append(ReturnXMLDoc.CreateAttribute(sValue)).Value = ""

				' Save to file.
				Try
					Designer.SharedUtils.WriteXmlFile(sAppSettingFilePath, ReturnXMLDoc)

				Catch ex5 As Exception
					Throw New Exception("Unable to save application settings: " & ex5.Message, ex5)
				End Try
			End If
			If Not bDomainForProxyServerExists Then

				' Create the second node
				AppSettingNode.AppendChild(ReturnXMLDoc.CreateElement(sAddToolName))

				' Get a reference to the second node
				AppSettingNode.LastChild.Attributes.Append(ReturnXMLDoc.CreateAttribute(sKey)).Value = sDomainForProxyServer
				AppSettingNode.LastChild.Attributes.Append(ReturnXMLDoc.CreateAttribute(sValue)).Value = ""

				' Save to file.
				Try
					Designer.SharedUtils.WriteXmlFile(sAppSettingFilePath, ReturnXMLDoc)
				Catch ex6 As Exception
					Throw New Exception("Unable to save application settings: " & ex6.Message, ex6)
				End Try
			End If

		End Sub

		''' <summary>
		''' Returns the ProxyAddress value from Designer.config. It returns an empty string when the
		''' file is missing, the key is absent, its value is empty, or any error occurs, including
		''' the exception GetAppSettingsNode throws when appSettings is missing.
		''' </summary>
		Private Shared Function GetURI() As String
			Dim URI As String = ""
			Dim sAppSettingFilePath As String = ""
			sAppSettingFilePath = Designer.SharedUtils.GetDesignerPath("", "Designer.config")
			If Not File.Exists(sAppSettingFilePath) Then
				Return URI
			End If

			Try
				Dim proxyAddress As String = ""
				proxyAddress = "ProxyAddress"

				Dim sAddToolName As String = "add"
				Dim sKey As String = "key"
				Dim sValue As String = "value"

				Dim ReturnXMLDoc As New System.Xml.XmlDocument
				ReturnXMLDoc.XmlResolver = Nothing
				ReturnXMLDoc.LoadXml(CacheUtils.GetFile(sAppSettingFilePath))
				Dim AppSettingNode As System.Xml.XmlNode

				AppSettingNode = MainForm.GetAppSettingsNode(ReturnXMLDoc)

				If (IsNothing(AppSettingNode)) Then
					Return URI
				End If

				Dim nodeList As System.Xml.XmlNodeList
				nodeList = AppSettingNode.ChildNodes

				Dim node As System.Xml.XmlNode
				Dim toolNodeRequired As System.Xml.XmlNode = Nothing
				For Each node In nodeList
					If node.Attributes Is Nothing Then Continue For
					Dim innerAttribute As System.Xml.XmlAttribute
					For Each innerAttribute In node.Attributes
						If (BaseClasses.Utils.StringUtils.InvariantUCase(innerAttribute.Name).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(sKey))) Then
							If (BaseClasses.Utils.StringUtils.InvariantUCase(innerAttribute.InnerText).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(proxyAddress))) Then
								' If several entries carry the ProxyAddress key, the last one in
								' document order wins.
								toolNodeRequired = node
							End If
						End If
					Next
				Next
				If Not IsNothing(toolNodeRequired) Then
					Dim innerAttribute As System.Xml.XmlAttribute

					For Each innerAttribute In toolNodeRequired.Attributes
						' Only the "value" attribute is read, and empty values are skipped, so the
						' result stays an empty string.
						If (BaseClasses.Utils.StringUtils.InvariantUCase(innerAttribute.Name).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(sValue))) Then
							If (Not BaseClasses.Utils.StringUtils.InvariantUCase(innerAttribute.InnerText).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(""))) Then
								URI = innerAttribute.InnerText
							End If
						End If
					Next
				End If

			Catch ex2 As Exception
				URI = ""
			End Try
			Return URI
		End Function


	End Class

End Namespace
