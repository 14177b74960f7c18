#Region " Imports "

Imports System.IO
Imports System.Reflection
Imports System.Xml
Imports BaseClasses.Utils.StringUtils
Imports GalvaVik.Designer
Imports GalvaVik.Designer.CustomEventArgs
Imports Microsoft.Licensing

#End Region

Namespace DesignerUI.Main
	Partial Friend Class MainForm
		Inherits System.Windows.Forms.Form

#Region " Class Data "

#Region " Static Data "

		Private Shared MyLocation As String = "MainForm"
		Private Shared freeMsg As String = "The schema of the sample database you are using has been changed." & vbNewLine & " Applications using this database in Trial Edition will no longer" & vbNewLine & " be able to use the complete feature set of GalvaVik Designer."

		''' <summary>
		''' Both migration tables stay Nothing until a load succeeds, and they are shared by every
		''' MainForm.
		''' </summary>
		Private Shared _MigrationPanelPath As Hashtable = Nothing
		Private Shared _MigrationXSLTemplate As Hashtable = Nothing
		Friend Shared WebBrowserSyncLockObj As New Object

		Private Shared _splashProcessId As Integer = 0
		Private Shared _isOpenSuccessful As Boolean = False

#End Region

#Region " Instance Data "

#Region " Designer Instance Data "
		'The following flag is used by the changed event handler for the width and height of the splitter between the Table property definition 
		'pane (Table Structure Tab) and the table definition property grid (Field Details). This flag is reset to false when the user chooses
		'to delete a field.
		'marker -- This variable is accessed by DesignerTabControl, DesignerTabPage, DesignerToolbar, DesignerTreeView and PageClass (this file)

		'When the user chooses to open an existing application or open the application wizard dialog, it is OK to transparently 
		'make read-only files writable. This denotes permission to overwrite read only files. When this flag is -1, it indicates
		'that this permission needs to be set from the registry.
		'marker -- This variable is accessed by DesignerTabControl, DesignerToolbar, DesignerTreeView, Main.Designer (this class) and PageClass (this file)

#End Region

		'marker -- the following three variables are used to save Property Page and other dialogs sizes, so that when you reopen them,
		'they  are in the same size. They are accessed by SelectControlIDDialog, BindingWizard (which has several forms) and DesignAndPreviewPage

		'marker -- the following three variables are used to save Property Page and other dialogs locatiomns, so that when you reopen them,
		'they  are in the same location. They are accessed by SelectControlIDDialog and BindingWizard (which has several forms)

		'marker -- Accessed by Binder (this class) and DesignerTabControl

		'marker -- accessed by DesignerTabControl, EditDesignerFile, TabPageDesignerFile, ApplicationManager and PageClass

		'marker -- Accessed by DesignerTabControl only

		'marker -- Accessed by PlatformTreeNode (this class) and Main.Designer (this class)

		'marker -- Accessed by PlatformTreeNode (this class) and Main.Designer (this class)

#End Region

#Region " Controls "
#End Region

#End Region

#Region " Designer Instance Properties "

		Friend Property SetOverwriteROFilesToFalsePending() As Boolean
			Get
				Return _setOverwriteROFilesToFalsePending
			End Get
			Set(ByVal Value As Boolean)
				_setOverwriteROFilesToFalsePending = Value
			End Set
		End Property

		''' <summary>
		''' Backed by a tri-state Integer: -1 means not read yet, 1 means allowed, 0 means not
		''' allowed. Any other value reads as False.
		''' </summary>
		Friend Property CanOverwriteReadOnlyFiles() As Boolean
			Get
				' The first read while the field is -1 copies
				' DesignerSettings.Current.OverrideReadOnly and caches it. Later changes to that
				' setting are not seen until the field is -1 again.
				If _canOverwriteReadOnlyFiles = -1 Then
					If DesignerSettings.Current.OverrideReadOnly Then
						_canOverwriteReadOnlyFiles = 1
					Else
						_canOverwriteReadOnlyFiles = 0
					End If
				End If
				If _canOverwriteReadOnlyFiles = 1 Then
					Return True
				End If
				Return False
			End Get
			Set(ByVal Value As Boolean)
				If Value Then
					_canOverwriteReadOnlyFiles = 1
				Else
					_canOverwriteReadOnlyFiles = 0
				End If
				' The setter stores into AppInfoSettings, not into DesignerSettings, which is
				' where the unset value is read from.
				AppInfoSettings.Current.CanOverwriteReadOnlyFiles = Value
			End Set
		End Property

		Friend Property NumberOfPages() As Integer
			Get
				Return _numberOfPages
			End Get
			Set(ByVal Value As Integer)
				_numberOfPages = Value
			End Set
		End Property

		Friend Property NumberOfTables() As Integer
			Get
				Return _numberOfTables
			End Get
			Set(ByVal Value As Integer)
				_numberOfTables = Value
			End Set
		End Property

		Friend Property LastBinderTab() As BindingWizard.StartingTab
			Get
				Return _lastBinderTab
			End Get
			Set(ByVal Value As BindingWizard.StartingTab)
				_lastBinderTab = Value
			End Set
		End Property

		Friend Property DotNetProjectResolver() As ActiproSoftware.SyntaxEditor.AdvanceDotNetProjectResolver
			Get
				Return _dotNetProjectResolver
			End Get
			Set(ByVal Value As ActiproSoftware.SyntaxEditor.AdvanceDotNetProjectResolver)
				_dotNetProjectResolver = Value
			End Set
		End Property

		Friend Property LastBinderMode() As BindingWizard.BindingMode
			Get
				Return _lastBinderMode
			End Get
			Set(ByVal Value As BindingWizard.BindingMode)
				_lastBinderMode = Value
			End Set
		End Property

		Friend Property LastCustomizationItem() As String
			Get
				Return _lastCustomizationItem
			End Get
			Set(ByVal Value As String)
				_lastCustomizationItem = Value
			End Set
		End Property

		Friend Property UndefinedAppinfoMigration() As ArrayList
			Get
				Return _undefinedAppinfoMigration
			End Get
			Set(ByVal Value As ArrayList)
				_undefinedAppinfoMigration = Value
			End Set
		End Property

		Friend Property UndefinedAppinfoMigration60() As ArrayList
			Get
				Return _undefinedAppinfoMigration60
			End Get
			Set(ByVal Value As ArrayList)
				_undefinedAppinfoMigration60 = Value
			End Set
		End Property

		Friend Property NotPresentAppinfoMigration60() As ArrayList
			Get
				Return _notPresentAppinfoMigration60
			End Get
			Set(ByVal Value As ArrayList)
				_notPresentAppinfoMigration60 = Value
			End Set
		End Property

		Friend Property UndefinedAppinfoMigration62() As ArrayList
			Get
				Return _undefinedAppinfoMigration62
			End Get
			Set(ByVal Value As ArrayList)
				_undefinedAppinfoMigration62 = Value
			End Set
		End Property

		Friend Property NotPresentAppinfoMigration62() As ArrayList
			Get
				Return _notPresentAppinfoMigration62
			End Get
			Set(ByVal Value As ArrayList)
				_notPresentAppinfoMigration62 = Value
			End Set
		End Property

		Friend Property CurrentMigrationUtils() As MigrationUtils
			Get
				Return _currentMigrationUtils
			End Get
			Set(ByVal Value As MigrationUtils)
				_currentMigrationUtils = Value
			End Set
		End Property

		Friend Property PageBuilderTableWizardSize() As Size
			Get
				Return _pageBuilderTableWizardSize
			End Get
			Set(ByVal Value As Size)
				_pageBuilderTableWizardSize = Value
			End Set
		End Property

		Friend Property HTMLSnippetEditorLocation() As Point
			Get
				Return _htmlSnippetEditordLocation
			End Get
			Set(ByVal Value As Point)
				_htmlSnippetEditordLocation = Value
			End Set
		End Property

		Friend Property HTMLSnippetEditorSize() As Size
			Get
				Return _htmlSnippetEditordSize
			End Get
			Set(ByVal Value As Size)
				_htmlSnippetEditordSize = Value
			End Set
		End Property

		Friend Property PageBuilderWizardLocation() As Point
			Get
				Return _pageBuilderWizardLocation
			End Get
			Set(ByVal Value As Point)
				_pageBuilderWizardLocation = Value
			End Set
		End Property

		Friend Property CurrentPageBuilderPanel() As PageBuilderPanel
			Get
				Return _currentPageBuilderPanel
			End Get
			Set(ByVal Value As PageBuilderPanel)
				_currentPageBuilderPanel = Value
			End Set
		End Property

		Friend Property CurrentStateManager() As StateManager
			Get
				Return _currentStateManager
			End Get
			Set(ByVal Value As StateManager)
				_currentStateManager = Value
			End Set
		End Property

		Friend Property CurrentDesignAndPreviewPage() As DesignAndPreviewPage
			Get
				Return _currentDesignAndPreviewPage
			End Get
			Set(ByVal Value As DesignAndPreviewPage)
				_currentDesignAndPreviewPage = Value
			End Set
		End Property

		Friend Property PromptToDisableSecurity() As Boolean
			Get
				Return _promptToDisableSecurity
			End Get
			Set(ByVal Value As Boolean)
				_promptToDisableSecurity = Value
			End Set
		End Property

		Friend Property PromptForVisualStudio() As Boolean
			Get
				Return _promptForVisualStudio
			End Get
			Set(ByVal Value As Boolean)
				_promptForVisualStudio = Value
			End Set
		End Property

		Friend Property IsFreeEnhanced() As Boolean
			Get
				Return _isFreeEnhanced
			End Get
			Set(ByVal Value As Boolean)
				_isFreeEnhanced = Value
			End Set
		End Property

#End Region

#Region " Migration files "
		''' <summary>
		''' Lazily parses the PanelPathConversions/Path entries of Migration60.xml into a fileName
		''' -&gt; newPath table. Any exception is swallowed and Nothing is returned, for example a
		''' missing file, no MigrationData root, a missing attribute, or a duplicate fileName
		''' rejected by Hashtable.Add. The cache then stays Nothing, so the next call parses the
		''' file again.
		''' </summary>
		Friend Shared ReadOnly Property MigrationPanelPath() As Hashtable
			Get
				Try
					If IsNothing(_MigrationPanelPath) Then
						Dim filePath As String = SharedUtils.GetDesignerPath("Xml", "Migration60.xml")
						Dim doc As New XmlDocument
						doc.Load(filePath)
						Dim rootNode As XmlNode = doc.SelectSingleNode("MigrationData")
						Dim namesTable As New Hashtable
						' Children other than PanelPathConversions are skipped, and inside it only
						' Path elements are read.
						For Each panelNode As XmlNode In rootNode.ChildNodes
							Select Case panelNode.LocalName
								Case "PanelPathConversions"
									For Each pathNode As XmlNode In panelNode.ChildNodes
										Select Case pathNode.LocalName
											Case "Path"
												' Keys are kept exactly as written, so lookups in
												' this table are case-sensitive, unlike
												' MigrationXSLTemplate.
												namesTable.Add(pathNode.Attributes("fileName").Value, pathNode.Attributes("newPath").Value)
										End Select
									Next 'Path
								Case Else
							End Select  'PanelPathConversions
						Next  'Panel
						' Assigned only after the whole file has parsed, so a failed parse never
						' leaves a partial table cached.
						MainForm._MigrationPanelPath = namesTable
					End If
				Catch ex As Exception
				End Try

				Return MainForm._MigrationPanelPath
			End Get
		End Property
		''' <summary>
		''' Same lazy load and failure rules as MigrationPanelPath. It reads
		''' XslTemplateNameConversions/ConvertName entries into an oldName -&gt; newXSLTemplateName
		''' table.
		''' </summary>
		Friend Shared ReadOnly Property MigrationXSLTemplate() As Hashtable
			Get
				Try
					If IsNothing(_MigrationXSLTemplate) Then
						Dim filePath As String = SharedUtils.GetDesignerPath("Xml", "Migration60.xml")
						Dim doc As New XmlDocument
						doc.Load(filePath)
						Dim rootNode As XmlNode = doc.SelectSingleNode("MigrationData")
						Dim namesTable As New Hashtable
						For Each xslNode As XmlNode In rootNode.ChildNodes
							Select Case xslNode.LocalName
								Case "XslTemplateNameConversions"
									For Each cNode As XmlNode In xslNode.ChildNodes
										Select Case cNode.LocalName
											Case "ConvertName"
												' Keys are lowercased with InvariantLCase, so
												' callers must lowercase the name they look up. Two
												' oldName values differing only in case collide and
												' make Add throw, which leaves the whole table
												' Nothing.
												namesTable.Add(InvariantLCase(cNode.Attributes("oldName").Value), cNode.Attributes("newXSLTemplateName").Value)
										End Select
									Next
								Case Else
							End Select
						Next
						MainForm._MigrationXSLTemplate = namesTable
					End If
				Catch ex As Exception
				End Try

				Return MainForm._MigrationXSLTemplate
			End Get
		End Property
#End Region

#Region " Designer Instance Properties "
		'marker -- Accessed by TreeHandler and TreeNodeBase (but not other instances of TreeNodeBase that don't support the new menu registry model)
		Friend Property ChangingAppExplorerNode() As Boolean
			Get
				Return _changingAppExplorerNode
			End Get
			Set(ByVal Value As Boolean)
				_changingAppExplorerNode = Value
			End Set
		End Property
#End Region

		'marker -- accessed by DesignerTabControl (this class) and the three Wizard classes
		Friend Property CurrentSourcePanelHeight() As Integer
			Get
				Return _currentSourcePanelHeight
			End Get
			Set(ByVal Value As Integer)
				_currentSourcePanelHeight = Value
			End Set
		End Property

		'This toggle is needed because the status message should only be cleared
		'by the appropriate object having set it. It's equivalent to a quick mutex.
		'marker -- accessed by FTPManager and WebConfigServer
		Friend Property ShouldDisplayStatusMessage() As Boolean
			Get
				Return _ShouldDisplayStatusMessage
			End Get
			Set(ByVal Value As Boolean)
				_ShouldDisplayStatusMessage = Value
			End Set
		End Property

		''' <summary>
		''' Scrolling over the form re-registers the got-focus handler on the code editor of the
		''' selected tab's page properties source page, if that tab has one.
		''' </summary>
		Private Sub MainForm_MouseWheel(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Me.MouseWheel
			If Not objMainTabControl Is Nothing Then
				If Not objMainTabControl.GetSelectedTab() Is Nothing Then
					Dim pg As PagePropertiesSourcePage = CType(CommonUtils.GetFirstChildFromParent(objMainTabControl.GetSelectedTab, DesignerMainTabControl.PagePropertiesSourcePageName), PagePropertiesSourcePage)
					If Not IsNothing(pg) Then
						pg.RegisterGotFocusEventToCodeEditor()
					End If
				End If
			End If

		End Sub

		''' <summary>
		''' Despite its name this handles KeyDown. The focus re-registration is skipped while the
		''' tree view has focus.
		''' </summary>
		Private Sub MainForm_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
			If Not (objMainTabControl Is Nothing) AndAlso Not (objMainTabControl.GetSelectedTab Is Nothing) AndAlso Not objTreeView.Focused Then
				Dim pg As PagePropertiesSourcePage = CType(CommonUtils.GetFirstChildFromParent(objMainTabControl.GetSelectedTab, DesignerMainTabControl.PagePropertiesSourcePageName), PagePropertiesSourcePage)
				If Not IsNothing(pg) Then
					pg.RegisterGotFocusEventToCodeEditor()
				End If
			End If

			' KeyData carries the modifier bits, so only a bare F1 matches. Shift+F1 or Ctrl+F1 do
			' not open help.
			If Not IsNothing(e) AndAlso e.KeyData = Keys.F1 Then
				If Not IsNothing(miHelp_Contents) AndAlso Not e.Shift AndAlso Not e.Control AndAlso Not e.Alt Then
					miHelp_Contents.PerformClick()
				End If
			End If

			' Ctrl+Alt+Shift+8 opens the page property dialog on the Styles tab in Advanced mode
			' for the node selected in the current design-and-preview page.
			If e.Alt AndAlso e.Shift AndAlso e.Control AndAlso e.KeyCode = Keys.D8 AndAlso Not CurrentDesignAndPreviewPage Is Nothing AndAlso Not CurrentDesignAndPreviewPage.blockEditor Is Nothing Then
				CurrentDesignAndPreviewPage.blockEditor.ShowPagePropertyDialog(CurrentDesignAndPreviewPage.GetSelectedTreeNode.Text, BindingWizard.StartingTab.Styles, False, BindingWizard.BindingMode.Advanced, 650)
			End If

		End Sub


#Region " Customization Wizard (BuildAndTestTab) Instance Data "

#End Region

		'the Telescope web server will only be started and used when this flag is true

		'holds the web server's port number. If this variable is not an empty string then
		'the web server has been started and is running. 

		'holds the web server's process id. If this variable is not zero then the web
		'server has been started and is running.

#Region " Customization Wizard (BuildAndTestTab) Instance Properties "

		Friend Property CustomizationWizardSize() As Size
			Get
				Return _customizationWizardSize
			End Get
			Set(ByVal Value As Size)
				_customizationWizardSize = Value
			End Set
		End Property

		Friend Property CustomizationWizardLocation() As Point
			Get
				Return _customizationWizardLocation
			End Get
			Set(ByVal Value As Point)
				_customizationWizardLocation = Value
			End Set
		End Property

		Friend Property AutoBuildCCWRequested() As Boolean
			Get
				Return _autoBuildCCWRequested
			End Get
			Set(ByVal Value As Boolean)
				_autoBuildCCWRequested = Value
			End Set
		End Property

		Friend Property AutoBuildTelescopeRequested() As Boolean
			Get
				Return _autoBuildTelescopeRequested
			End Get
			Set(ByVal Value As Boolean)
				_autoBuildTelescopeRequested = Value
			End Set
		End Property

		Friend Property PortNumber() As String
			Get
				Return _portNumber
			End Get
			Set(ByVal Value As String)
				_portNumber = Value
			End Set
		End Property

		Friend Property WebServerProcessId() As Integer
			Get
				Return _webServerProcessId
			End Get
			Set(ByVal Value As Integer)
				_webServerProcessId = Value
			End Set
		End Property

#End Region

#Region " Customization Wizard (BuildAndTestTab) Shared Properties "
		Public Shared ReadOnly Property Instance() As MainForm
			Get
				Return _instance
			End Get
		End Property
#End Region

#Region " Shared Properties "

		'marker -- Accessed only by BuildStatusForm.buildCompleteProgressBar_ValueChanged
		Friend Shared Property SplashProcessId() As Integer
			Get
				Return _splashProcessId
			End Get
			Set(ByVal Value As Integer)
				_splashProcessId = Value
			End Set
		End Property

		Friend Shared Property IsOpenSuccessful() As Boolean
			Get
				Return _isOpenSuccessful
			End Get
			Set(ByVal Value As Boolean)
				_isOpenSuccessful = Value
			End Set
		End Property

		Friend Shared Property IsOffline() As Boolean
			Get
				Return _isOffline
			End Get
			Set(ByVal Value As Boolean)
				_isOffline = Value
			End Set
		End Property

#End Region

#Region " System Checks "
		''' <summary>
		''' Returns False only when an exit-on-fail check throws. Warn-on-fail checks show a warning
		''' and still return True. The splash screen is closed before each message box so it cannot
		''' hide the dialog.
		''' </summary>
		Friend Shared Function RunSystemChecks() As Boolean
			Try
				SystemCheck.RunExitOnFailChecks()
			Catch ex As Exception
				MainForm.FindAndKillSplashScreen()
				MessageBox.Show(ex.Message, "Initialization Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
				Return False
			End Try

			Try
				' Closed here too on the success path, so the warn checks and any warning run
				' without the splash.
				MainForm.FindAndKillSplashScreen()
				SystemCheck.RunWarnOnFailChecks()
			Catch ex As Exception
				MessageBox.Show(ex.Message, "Initialization Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)
			End Try

			Return True
		End Function
#End Region

#Region " DoMain and Entry point "

		<System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
		Friend Shared Sub DoMain(ByVal args() As String)
			SLMRuntime.ExecuteMethod(Nothing, "FE6363B5BCC141E190F667E9D5B376C4", "", New Object() {args}, Nothing, Nothing)
		End Sub

		Private Shared _isOffline As Boolean = False

		''' <summary>
		''' Decides IsOffline by resolving the vendor host name. Once offline, the flag is never
		''' cleared here. The lookup runs only when requireFlg is True or OfflineCheckRequired is
		''' set, and OfflineCheckRequired is cleared after every run.
		''' </summary>
		Friend Shared Sub SetOfflineProp(Optional requireFlg As Boolean = False)
			If (IsOffline) Then
				OfflineCheckRequired = False
				Exit Sub
			End If
			If (Not requireFlg AndAlso Not OfflineCheckRequired) Then
				Exit Sub
			End If
			Dim connected As Boolean
			Dim iteration As Int32
			connected = True
			iteration = 0
			' At most two attempts (iteration 0 and 1), and the loop leaves early on the first
			' success. Example: the first lookup throws, the second returns the expected host
			' name, so the result is online.
			While (iteration <> 2)
				Try
					Dim ipHostInfo = Net.Dns.GetHostByName("designer-vendor.example")
					' The lookup counts as connected only if the resolved host name equals the
					' queried name, ignoring case. A resolver that answers with another name
					' counts as offline.
					connected = String.Equals(ipHostInfo.HostName(), "designer-vendor.example", System.StringComparison.InvariantCultureIgnoreCase)
					If (connected) Then
						Exit While
					End If
				Catch ex As Exception
					' Any exception, such as no network or an unknown host, counts as a failed
					' attempt instead of propagating.
					connected = False
				End Try
				iteration = iteration + 1
			End While
			' Taken from the last attempt only, so one success among the two is enough.
			IsOffline = Not connected
			OfflineCheckRequired = False
		End Sub

#Region " Customization Wizard (BuildAndTestTab) Shared Data "

		Friend Shared OfflineCheckRequired As Boolean = False

#End Region

		'Is used to determine whether certain actions (such as pressing F5 is OK)
		'It's unsafe, for example, to start another process while in a dialog
		Private Shared _DialogIsOpen As Boolean = False

		Friend Shared Property DialogIsOpen() As Boolean
			Get
				Return _DialogIsOpen
			End Get
			Set(ByVal Value As Boolean)
				_DialogIsOpen = Value
			End Set
		End Property

		Private Shared _appDialogIsOpen As Boolean = False

		Friend Shared Property AppwizardDialogIsOpen() As Boolean
			Get
				Return _appDialogIsOpen
			End Get
			Set(ByVal Value As Boolean)
				_appDialogIsOpen = Value
			End Set
		End Property

		Private Shared firstTimeForNewMenu As Boolean = True

#End Region

#Region " Main Form and ToolBar Form Handle Setup "

		Private Shared ReadOnly eventLogSource As String = "GalvaVik"

		Private Shared startAppwizFlg As Boolean = False 'When true: avoids the endless loop in starting IDE

#End Region

		Private Shared ignoreStartAppwizFlg As Boolean = False

#Region " Refresh Toolbar State "

		Private Shared _exiting As Boolean = False
		Private Shared _requestDeactivate As Boolean = False

#End Region

#Region " CreateMembershipUserDialog "

		Private Shared _useDefaultCredentialsForProxy As Boolean = False
		Private Shared _isCredentialCheckFlagInitialized As Boolean = False

#End Region

#Region " Events and delegates "

#Region " TreeView->MainForm "

#End Region

#Region " MainForm->ToolBar "
		Friend ReadOnly Property LockDesignerUI() As LockDesignerUIDelegate
			Get
				Return _lockDesignerUI
			End Get
		End Property

		Friend ReadOnly Property UnLockDesignerUI() As UnLockDesignerUIDelegate
			Get
				Return _unLockDesignerUI
			End Get
		End Property

		Friend ReadOnly Property RefreshTree() As RefreshTreeDelegate
			Get
				Return _refreshTree
			End Get
		End Property

#End Region

#Region " MainForm->TreeView "
		Friend ReadOnly Property RunApplication() As RunApplicationDelegate
			Get
				Return _runApplication
			End Get
		End Property

		Friend ReadOnly Property SubscriptionRenewalSub() As SubscriptionRenewalDelegate
			Get
				Return _subscriptionRenewalSub
			End Get
		End Property

		Friend ReadOnly Property RunCurrentPage() As RunCurrentPageDelegate
			Get
				Return _runCurrentPage
			End Get
		End Property

		Friend ReadOnly Property BuildApplication() As BuildApplicationDelegate
			Get
				Return _buildApplication
			End Get
		End Property

		''' <summary>
		''' LockDesignerUI is called with a Nothing status dialog.
		''' </summary>
		Friend Sub HandleLockDesignerUI()
			Dim status As StatusDialog = Nothing
			ContextManager.LockDesignerUI(status)
		End Sub

		Friend Sub HandleUnLockDesignerUI()
			ContextManager.UnLockDesignerUI()
		End Sub

		Friend Sub HandleRefreshTree()
			Me.objTreeView.RefreshRoot("", True)
		End Sub

		''' <summary>
		''' The start page URL is read and cleared before running. Each URL is used for one run
		''' only, and a later run without a new URL passes Nothing.
		''' </summary>
		Friend Sub HandleRunApplication()
			Dim startPageUrl As String = BuildMenuHandler._startPageUrl
			BuildMenuHandler._startPageUrl = Nothing
			BuildMenuHandler.RunApplication(True, startPageUrl)
		End Sub
		Friend Sub HandleSubscriptionRenewal()
			HelpMenuHandler.SubscriptionRenewal()
		End Sub
		''' <summary>
		''' Same read-and-clear as HandleRunApplication, for the go-to-page URL.
		''' </summary>
		Friend Sub HandleRunCurrentPage()
			Dim gotoPageUrl As String = BuildMenuHandler._gotoPageUrl
			BuildMenuHandler._gotoPageUrl = Nothing
			BuildMenuHandler.RunApplication(True, gotoPageUrl)
		End Sub

		''' <summary>
		''' With a status dialog, done is handed to BuildApplication. Without one, done is set here
		''' once BuildApplication returns, whatever its outcome, so a waiter on done is released.
		''' </summary>
		Friend Sub HandleBuildApplication(Optional ByRef done As System.Threading.AutoResetEvent = Nothing, Optional ByRef owner As Form = Nothing, Optional ByRef buildDlg As Designer.BuildStatusDialog = Nothing)
			If Not IsNothing(buildDlg) Then
				BuildMenuHandler.BuildApplication(False, False, False, True, Nothing, DesignerSettings.Current.UsePreCompilation, owner, buildDlg, done, False, True, False)
			Else
				BuildMenuHandler.BuildApplication(False, False, False, True, Nothing, DesignerSettings.Current.UsePreCompilation, owner, Nothing, Nothing, False, True, False)
				If Not IsNothing(done) Then
					done.Set()
				End If
			End If
		End Sub

		''' <summary>
		''' Each read returns a new delegate bound to this form instance.
		''' </summary>
		Friend ReadOnly Property ProcessBuildApplicationOnAppwizProp() As ProcessBuildApplicationOnAppwizDelegate
			Get
				Return AddressOf ProcessBuildApplicationOnAppwiz
			End Get
		End Property
#End Region

#End Region

#Region " Methods "

		''' <summary>
		''' Raise the CBFHasChanged event
		''' </summary>
		Friend Sub RaiseCBFHasChangedEvent()
			RaiseEvent CBFHasChanged()
		End Sub
#End Region

#Region " Application Wizard Support "


		''' <summary>
		''' Do BuildApplication and let the app wizard know when the html generation is done
		''' </summary>
		Friend Sub ProcessBuildApplicationOnAppwiz(ByRef buildDlg As GalvaVik.Designer.BuildStatusDialog, ByVal appwiz As AppWizard, ByVal wait As Threading.AutoResetEvent)
			' Runs the build for the application wizard with the wizard dialog as owner. On
			' failure (a refused build never starts, so it never signals wait) wait is signalled,
			' and if the build is still flagged in progress, a failed BuildCompleteEventArgs
			' is raised on the UI thread so nothing waiting for completion is left waiting.
			If (buildDlg Is Nothing) Then
				' Without a dialog, BuildAll is passed as False.
				If (Not BuildMenuHandler.BuildApplication(False, False, False, False, Nothing, DesignerSettings.Current.UsePreCompilation, Me.AppWizDialog, buildDlg, wait, False, True, False)) Then
					If wait IsNot Nothing Then wait.Set()
					If MainForm.Instance IsNot Nothing AndAlso BuildProgressEventHandler.BuildInProgress Then
						' Invoke blocks this thread until the UI thread has raised the event.
						MainForm.Instance.Invoke(MainForm.Instance.RaiseBuildCompleteEvent, New Object() {Nothing, New BuildCompleteEventArgs(False, False)})
					End If
				End If
			Else
				If (Not BuildMenuHandler.BuildApplication(False, buildDlg.BuildAll, False, False, Nothing, DesignerSettings.Current.UsePreCompilation, Me.AppWizDialog, buildDlg, wait, False, True, False)) Then
					If wait IsNot Nothing Then wait.Set()
					' A created dialog is closed. If it was never created, the designer UI is
					' unlocked directly through Invoke instead.
					If (buildDlg.Created) Then
						buildDlg.Close()
					Else
						Instance.Invoke(Instance.UnLockDesignerUI)
					End If
					If MainForm.Instance IsNot Nothing AndAlso BuildProgressEventHandler.BuildInProgress Then
						MainForm.Instance.Invoke(MainForm.Instance.RaiseBuildCompleteEvent, New Object() {Nothing, New BuildCompleteEventArgs(False, False)})
					End If
				End If
			End If
		End Sub

#End Region

	End Class
End Namespace
