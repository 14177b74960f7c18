' Declares the state that MainForm keeps: flags and counters, saved wizard sizes and positions,
' migration lists, toolbar and menu images, menu items and toolbar buttons, docking managers and
' their contents, delegate fields, events and constants. No member here runs code. Every field
' starts at its language default (Nothing, False, 0, or an empty Size or Point) except
' _lastCustomizationItem, which starts as "Code", and _initialActivation, which starts True.
' Controls declared WithEvents can be bound by Handles clauses. Plain Friend control fields such
' as objOutputArea, objTreeView and seeAlsoCtl need AddHandler instead.
Imports System.Net
Imports System.Resources
Imports System.Threading

Imports Microsoft.Win32
Imports WF = System.Windows.Forms

Imports GalvaVik.Designer
Imports Genghis.Windows.Forms
Imports Khendys.Controls
Imports Crownwood.DotNetMagic.Controls
Imports Crownwood.DotNetMagic.Docking
Imports Crownwood.DotNetMagic.Common
Imports EO.WebBrowser

Imports ActiproSoftware.SyntaxEditor
Imports ActiproSoftware.Products.SyntaxEditor
Imports GalvaVik.DesignerUI.Main

Namespace DesignerUI.Main
Partial Friend Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Starts False, like every Boolean field in this class that has no initializer.
    ''' </summary>
    Private _setOverwriteROFilesToFalsePending As Boolean

    ''' <summary>
    ''' Typed Integer rather than Boolean, so it begins at 0 and can hold more than two values.
    ''' </summary>
    Private _canOverwriteReadOnlyFiles As Integer

    ''' <summary>
    ''' Page and table counts start at 0 when the form is created, and nothing here limits their
    ''' range.
    ''' </summary>
    Private _numberOfPages As Integer
    Private _numberOfTables As Integer
    Private _lastBinderTab As BindingWizard.StartingTab

    ' Holds a reference to a pre-configured project resolver to be used when .NET
    ' language lists, info tips, and other IntelliSense is used throughout the application.
    Private _dotNetProjectResolver As ActiproSoftware.SyntaxEditor.AdvanceDotNetProjectResolver
    ' Holds a reference to the Binding wizard's Mode
    Private _lastBinderMode As BindingWizard.BindingMode
    ' The view the Code tab shows, Code or Docs: Code until Docs is chosen
    Private _lastCustomizationItem As String = "Code"

    ' Migration status form
    Private _undefinedAppinfoMigration As ArrayList

    ''' <summary>
    ''' The 60 and 62 lists are untyped ArrayList fields that stay Nothing until assigned, so code
    ''' must create or check them before calling Add or reading Count. Their elements come back as
    ''' Object and need casting.
    ''' </summary>
    Private _undefinedAppinfoMigration60 As ArrayList
    Private _notPresentAppinfoMigration60 As ArrayList

    ''' <summary>
    ''' These have the same shape as the 60 pair above: Nothing until assigned, with untyped
    ''' elements.
    ''' </summary>
    Private _undefinedAppinfoMigration62 As ArrayList
    Private _notPresentAppinfoMigration62 As ArrayList
    ''' <summary>
    ''' Holds at most one MigrationUtils object at a time and is Nothing until assigned.
    ''' </summary>
    Private _currentMigrationUtils As GalvaVik.Designer.MigrationUtils

    ''' <summary>
    ''' Size and Point are structures, so these four fields start as a 0x0 size and a (0,0)
    ''' location, never Nothing. Assigning one copies the value, so a later move of a window does
    ''' not change the saved field.
    ''' </summary>
    Private _pageBuilderTableWizardSize As System.Drawing.Size
    Private _htmlSnippetEditordLocation As System.Drawing.Point
    Private _htmlSnippetEditordSize As System.Drawing.Size
    Private _pageBuilderWizardLocation As System.Drawing.Point

    ''' <summary>
    ''' Each of these "current" references holds one object at a time and is Nothing until assigned,
    ''' so reads need a Nothing check.
    ''' </summary>
    Private _currentPageBuilderPanel As PageBuilderPanel
    Private _currentStateManager As StateManager
    Private _currentDesignAndPreviewPage As DesignAndPreviewPage

    ' prompt to disable CodeAccessSecurity
    Private _promptToDisableSecurity As Boolean

    ' prompt for visual studio
    Private _promptForVisualStudio As Boolean

    'free version
    Private _isFreeEnhanced As Boolean

    'node expand/ collapse in the tree
    Private _changingAppExplorerNode As Boolean

    'for resizing table view in the tablesAndFields dialogue
    Private _currentSourcePanelHeight As Integer

    ' For status messaging control
    Private _ShouldDisplayStatusMessage As Boolean

    ' Hold CustomizationWizContainer size & location
    Private _customizationWizardSize As Size
    ''' <summary>
    ''' These are structures like the page-builder fields above, so an unset wizard size reads as
    ''' Size.Empty (0,0) and can be told apart from a saved one.
    ''' </summary>
    Private _customizationWizardLocation As Point

    'build from the commandline 
    Private _autoBuildCCWRequested As Boolean
    ''' <summary>
    ''' The two command-line build flags are independent Booleans, so both can be True at once.
    ''' </summary>
    Private _autoBuildTelescopeRequested As Boolean

    ''' <summary>
    ''' The port is kept as text, so it needs parsing before any numeric use or comparison.
    ''' </summary>
    Private _portNumber As String
    ''' <summary>
    ''' Shared, so one slot serves every MainForm in the process. It is Nothing until an instance is
    ''' stored, and storing a second form overwrites the first.
    ''' </summary>
    Private Shared _instance As MainForm

    ''' <summary>
    ''' A Friend field, so any code in the assembly can read or replace the URL directly without
    ''' going through a property.
    ''' </summary>
    Friend currentPageURL As String

    ''' <summary>
    ''' Declared Public, but MainForm is Friend, so only code in the same assembly can subscribe.
    ''' RaiseEvent with no subscribers does nothing.
    ''' </summary>
    Public Event CBFHasChanged As CBFHasChangedEventHandler


    ' WebServerProcessId for creating hyperlinks
    Private _webServerProcessId As Integer

    ''' <summary>
    ''' Delegate fields are Nothing until assigned. Calling Invoke on one that is still Nothing
    ''' throws NullReferenceException, so assignment must come before any call through them.
    ''' </summary>
    Private _lockDesignerUI As LockDesignerUIDelegate
    Private _unLockDesignerUI As UnLockDesignerUIDelegate
    Private _refreshTree As RefreshTreeDelegate
    Private _runApplication As RunApplicationDelegate
    Private _subscriptionRenewalSub As SubscriptionRenewalDelegate
    Private _runCurrentPage As RunCurrentPageDelegate
    Private _buildApplication As BuildApplicationDelegate
    ''' <summary>
    ''' A non-generic Hashtable: Add with an existing key throws ArgumentException, the indexer
    ''' overwrites instead, and values come back as Object. It is Nothing until created.
    ''' </summary>
    Private _configWizardPreviousSelectedValues As Hashtable
    ''' <summary>
    ''' Shadows hides any base member of the same name, so these events can be reached only through
    ''' a MainForm reference, not through a Form or Control reference.
    ''' </summary>
    Friend Shadows Event BuildComplete As BuildCompleteEventHandler
    Friend Shadows Event BuildStart As BuildStartEventHandler
    ' These delegate fields are set in the constructor.
    Private _CloseStatusDialog As CloseStatusDialogDelegate
    ''' <summary>
    ''' A delegate field like these can be passed to Control.Invoke or BeginInvoke, which runs it on
    ''' the thread that owns the form's window handle.
    ''' </summary>
    Private _RaiseBuildCompleteEvent As RaiseBuildCompleteEventDelegate
    Private _RaiseBuildStartEvent As RaiseBuildStartEventDelegate
    'Required by the Windows Form Designer

    Public IsContentPageListShown As Boolean

    'Images
    ' Holds image for NewPage Toolbar buton
    Friend imageNew As System.Drawing.Image
    ''' <summary>
    ''' Image fields start as Nothing. A ToolStripItem given one while it is still Nothing simply
    ''' shows no image.
    ''' </summary>
    Friend imageNewApplication As System.Drawing.Image
    Friend imageOpenApplication As System.Drawing.Image
    Friend imageEditApplication As System.Drawing.Image
    Friend imageCreatePages As System.Drawing.Image
    ' ToolStripMenuItem Images 
    Friend imageMenuAppInfo As System.Drawing.Image
    ''' <summary>
    ''' Images are held by reference, so one Image object may be shown by several items, and
    ''' disposing it affects every item that uses it.
    ''' </summary>
    Friend imageMenuThemeSelection As System.Drawing.Image
    Friend imageMenuDatabase As System.Drawing.Image
    Friend imageMenuStartPage As System.Drawing.Image
    Friend imageMenuTables As System.Drawing.Image
    Friend imageConfigureMenus As System.Drawing.Image
    Friend imageRoleBasedSecurity As System.Drawing.Image
    Friend imageEmailServerSetup As System.Drawing.Image
    Friend imageConfigurePage As System.Drawing.Image
    Friend imageComponentBindings As System.Drawing.Image
    Friend imageDeletePage As System.Drawing.Image
    Friend imageRefreshTree As System.Drawing.Image
    Friend imageVisualStudioIcon As System.Drawing.Image
    Friend imageVisualStudio2010Icon As System.Drawing.Image
    Friend imageVisualStudio2012Icon As System.Drawing.Image
    Friend imageDeployIcon As System.Drawing.Image
    ' Hold Menu images
    Friend imageScanTables As System.Drawing.Image
    Friend imageAcceptSchemaChanges As System.Drawing.Image
    Friend imageAcceptAllSchemaChanges As System.Drawing.Image
    Friend imageCreateQuery As System.Drawing.Image
    Friend imageCodeTelescope As System.Drawing.Image
    Friend imageCodeDocumentation As System.Drawing.Image
    Friend imageCodeCustomization As System.Drawing.Image
    Friend imageGenerate As System.Drawing.Image
    Friend imageStoredProcedures As System.Drawing.Image
    ' Hold Menu images
    Friend imageRun As System.Drawing.Image
    Friend imageAppInfo As System.Drawing.Image
    Friend imageMsiInstaller As System.Drawing.Image
    ' Hold Cancel image
    Friend imageCancel As System.Drawing.Image
    Friend imageDocumentationDialog As System.Drawing.Image
    '    imageHelp no longer used.
    Friend imageHelp As System.Drawing.Image
    Friend imageExclamation As System.Drawing.Image
    '   imageHelpContents no longer used
    Friend imageHelpContents As System.Drawing.Image
    '   imageSearchKnowledgeBase no longer used
    Friend imageSearchKnowledgeBase As System.Drawing.Image
    Friend imagePdf As System.Drawing.Image
    Friend imageHtml As System.Drawing.Image
    Friend imageShoppingCart As System.Drawing.Image
    Friend imageVideos As System.Drawing.Image
    Friend imageSupport As System.Drawing.Image
    Friend imageAddPanel As System.Drawing.Image
    Friend imageOverride As System.Drawing.Image

    ' Images used for Docking
    Private _dockingImages As System.Windows.Forms.ImageList

    ' Images for Editing
    Friend imageSave As System.Drawing.Image
    Friend imageCut As System.Drawing.Image
    Friend imageCopy As System.Drawing.Image
    Friend imagePaste As System.Drawing.Image
    Friend imageDelete As System.Drawing.Image
    Friend imageUndo As System.Drawing.Image
    Friend imageRedo As System.Drawing.Image
    Friend imageComponentProperties As System.Drawing.Image
    Friend imagePanelProperties As System.Drawing.Image
    Friend imageMoveUp As System.Drawing.Image
    Friend imageMoveDown As System.Drawing.Image
    Friend imageMoveLeft As System.Drawing.Image
    Friend imageMoveRight As System.Drawing.Image
    Friend imageTriangleDown As System.Drawing.Image
    Friend imageRecordPanel As System.Drawing.Image
    Friend imageTablePanel As System.Drawing.Image
    Friend imageTextBox As System.Drawing.Image
    Friend imageLabel As System.Drawing.Image
    Friend imageLiteral As System.Drawing.Image
    Friend imageDropDownList As System.Drawing.Image
    Friend imageRadioButtonList As System.Drawing.Image
    Friend imageListBox As System.Drawing.Image
    Friend imagePushButton As System.Drawing.Image
    Friend imageImageButton As System.Drawing.Image
    Friend imageLinkButton As System.Drawing.Image
    Friend imageCheckbox As System.Drawing.Image
    Friend imageImage As System.Drawing.Image
    Friend imageFileUpload As System.Drawing.Image
    ' Page builder wizard images
    Friend imageNewTable As System.Drawing.Image
    Friend imageNewRow As System.Drawing.Image
    Friend imageNewColumn As System.Drawing.Image
    Friend imageNewFilter As System.Drawing.Image
    Friend imageNewMenu As System.Drawing.Image
    ' Holds image for Open IMB Button
    Friend imageOpen As System.Drawing.Image
    Friend imageDeploy As System.Drawing.Image
    Friend imageAspxPage As System.Drawing.Image
    Friend imageEditionIconEnterprise As System.Drawing.Image
    Friend imageEditionIconFree As System.Drawing.Image
    ' Show Tables & Fields Dialog
    Friend imageTablesAndFields As System.Drawing.Image

    ' MenuItems WFC4
    Friend WithEvents miFile As Genghis.Windows.Forms.CoolMenuItem
    ''' <summary>
    ''' A Handles clause binds to whatever object a WithEvents field holds at the time. Assigning a
    ''' new CoolMenuItem to the field moves the handlers to it and detaches them from the old item.
    ''' </summary>
    Friend WithEvents miFile_New As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miFile_New_Application As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miFile_New_Page As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miFile_New_DatabaseConnection As Genghis.Windows.Forms.CoolMenuItem

    Friend WithEvents miFile_OpenApplication As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miFile_CloseApplication As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miFile_Save As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miFile_RecentApplications As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miFile_Exit As Genghis.Windows.Forms.CoolMenuItem

    Friend WithEvents miEdit As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miEdit_Undo As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miEdit_Redo As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miEdit_Cut As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miEdit_Copy As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miEdit_Paste As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miEdit_Delete As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miEdit_SelectAll As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miEdit_Find As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miEdit_FindNext As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miEdit_Replace As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miEdit_GoTo As Genghis.Windows.Forms.CoolMenuItem

    Friend WithEvents miView As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miView_ApplicationExplorer As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miView_SafeCodeFilesOnly As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miView_AllCodeFiles As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miView_SeeAlso As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miView_Refresh As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miView_LineNumbers As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miView_Toolbox As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miView_Property As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miView_LivePreview As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miView_TablesAndFields As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miView_DesignMode As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miView_SecurityEnabled As Genghis.Windows.Forms.CoolMenuItem

    Friend WithEvents miBuild_BuildBeforeRunning As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miBuild_RunAfterBuild As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miBuild_OverrideReadOnly As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miBuild_CancelSeperator As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miBuild_Cancel As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miBuild_UsePreCompilation As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miBuild_AspNetReg As Genghis.Windows.Forms.CoolMenuItem

    Friend WithEvents miDeploy As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miDeploy_EditAssemblyInfo As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miDeploy_DeploymentWizard As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miDeploy_RunTroubleShootingWizard As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miDeploy_DeployToProduction As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miDeploy_Troubleshooting As Genghis.Windows.Forms.CoolMenuItem

    Friend WithEvents miHelp As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miHelp_Contents As Genghis.Windows.Forms.CoolMenuItem

    Friend WithEvents miHelp_SearchKnowledgeBase As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miHelp_Part_1 As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miHelp_Part_2 As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miHelp_Part_3 As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miHelp_Part_4Formula As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miHelp_Part_4 As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miHelp_Part_5 As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miHelp_Part_6 As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miHelp_Part_7 As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miHelp_Part_8 As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miHelp_Part_9 As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miHelp_Part_10 As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miHelp_PrintableManual As Genghis.Windows.Forms.CoolMenuItem

    Friend WithEvents miHelp_Support_TrainingVideos As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miHelp_Support_TechnicalSupport As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miHelp_Support_UserForum As Genghis.Windows.Forms.CoolMenuItem

    Friend WithEvents miHelp_Download_OptionalThemes As Genghis.Windows.Forms.CoolMenuItem

    Friend WithEvents miHelp_Buy As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miHelp_Activate As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miHelp_About As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miHelp_SystemInfo As Genghis.Windows.Forms.CoolMenuItem
    Friend WithEvents miHelp_YourApplicationDocumentation As Genghis.Windows.Forms.CoolMenuItem

    ' Used for enabling/disabling cut, copy, paste, etc.
    Friend editManager As GalvaVik.CSharpUtilities.MenuManagers.EditMenuManager

    '' CoolBar WFC4
    Friend WithEvents tbbNewApplication As System.Windows.Forms.ToolStripButton
    ''' <summary>
    ''' tbbOpenApplicationMenu is a ToolStripDropDownButton and carries its own DropDownItems list,
    ''' while tbbOpenApplication is a plain ToolStripButton that only raises Click.
    ''' </summary>
    Friend WithEvents tbbOpenApplication As System.Windows.Forms.ToolStripButton
    Friend WithEvents tbbOpenApplicationMenu As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents tbbDocumentation As System.Windows.Forms.ToolStripButton
    Friend WithEvents tbbSep1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tbbNew As System.Windows.Forms.ToolStripButton
    Friend WithEvents tbbNewMenu As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents tbbSave As System.Windows.Forms.ToolStripButton
    Friend WithEvents tbbSep2 As System.Windows.Forms.ToolStripSeparator

    Friend WithEvents tbbSep4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tbbRefreshTree As System.Windows.Forms.ToolStripButton
    Friend WithEvents tbbLivePreview As System.Windows.Forms.ToolStripButton
    Friend WithEvents tbbDesignMode As System.Windows.Forms.ToolStripButton
    Friend WithEvents tbbTableAndFields As System.Windows.Forms.ToolStripButton
    Friend WithEvents tbbBuild As System.Windows.Forms.ToolStripButton
    Friend WithEvents tbbRun As System.Windows.Forms.ToolStripButton
    ''' <summary>
    ''' tbbRunMenu, like tbbNewMenu, is a drop-down button whose DropDownItems collection can hold
    ''' ToolStripMenuItem children.
    ''' </summary>
    Friend WithEvents tbbRunMenu As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents tbbSep5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tbbVisualStudio As System.Windows.Forms.ToolStripButton
    Friend WithEvents tbbDeploy As System.Windows.Forms.ToolStripButton
    Friend WithEvents tbbSecurityEnabled As System.Windows.Forms.ToolStripButton

    Friend WithEvents tbbSep7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tbbSep8 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tbbSep9 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tbbSep10 As System.Windows.Forms.ToolStripSeparator

    Friend WithEvents tbbUndo As System.Windows.Forms.ToolStripButton
    Friend WithEvents tbbRedo As System.Windows.Forms.ToolStripButton
    Friend WithEvents tbbBack As System.Windows.Forms.ToolStripButton
    Friend WithEvents tbbForward As System.Windows.Forms.ToolStripButton

    Friend WithEvents tbbCountbuild As System.Windows.Forms.ToolStripButton

    'Menu items for run buttons 

    Friend WithEvents miRun_Application2 As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' These run items are ToolStripMenuItem, not CoolMenuItem, so they fit ToolStrip drop-down
    ''' menus rather than the CoolMenuItem menu above.
    ''' </summary>
    Friend WithEvents miRun_Current_Page2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miRun_RuntTroubleShootingWizard2 As System.Windows.Forms.ToolStripMenuItem

    'Make the companion keyboard shortcuts we create work more Designer-handled keystrokes
    Friend SuppressShortcutRepeat As Integer

    ' The Main TabControl
    Friend WithEvents objMainTabControl As DesignerMainTabControl
    Friend WithEvents objMainTabControl1 As DesignerMainTabControl

    ' For the outputarea
    Friend WithEvents objOutputAreaDockingManager As Crownwood.DotNetMagic.Docking.DockingManager
    Friend WithEvents objOutputAreaContent As Crownwood.DotNetMagic.Docking.Content

    ' The Output Area
    Friend objOutputArea As Khendys.Controls.ExRichTextBox

    ' For the status messages in the status bar
    Friend statusManager As StatusMessageManager
    Private _addStatusMessage As AddStatusMessageDelegate

    ' Help the rich text box write only one line at a time.
    Private _richTextMutex As Mutex
    Private _statusMessageShow As StatusMessageShowHandler

    ' For docking the tree area
    Friend WithEvents objDockingManager As Crownwood.DotNetMagic.Docking.DockingManager
    Friend objDockingManagerProgrammedHide As Boolean

    Friend WithEvents objTreeViewContent As Crownwood.DotNetMagic.Docking.Content

    ' Auto-hide Tree control                                
    Friend objTreeView As DesignerTreeView

    ' The See Also Control on the Docking Manager            
    Friend WithEvents objSeeAlsoContent As Crownwood.DotNetMagic.Docking.Content
    ''' <summary>
    ''' seeAlsoCtl is not declared WithEvents, so no Handles clause can bind to it, and its events
    ''' must be wired with AddHandler.
    ''' </summary>
    Friend seeAlsoCtl As SeeAlso

    ''' <summary>
    ''' A handler stored in a field can be passed to AddHandler and later passed as the same
    ''' instance to RemoveHandler on the same event source.
    ''' </summary>
    Private _MainEntityChangeHandler As EntityChangeEventHandler
    Private _MainBuildProgressEventHandler As BuildProgressEventHandler

    ' The Page Properties Control
    Friend WithEvents objPagePropertiesTabControl As PagePropertiesPage
    Friend WithEvents objPagePropertiesSourcePage As PagePropertiesSourcePage

    ' Web Browser Control
    Friend WithEvents objWebBrowserControl As WebBrowserControl

    ''' <summary>
    ''' Both messages are Const, so their text is copied into each use at compile time.
    ''' </summary>
    Friend Const buildFailedMsg As String = "Build failed. Click for details."
    Friend Const buildSuccessMsg As String = "Build completed successfully."

    ''' <summary>
    ''' Determines whether the initialization had been performed with regards to this MainForm
    ''' </summary>  
    Private _isActivated As Boolean
    ''' <summary>
    ''' _initialActivation is the only one of these three flags that starts True. _isActivated and
    ''' _initialized start False.
    ''' </summary>
    Private _initialized As Boolean
    Private _initialActivation As Boolean = True

    ' Timer to reset Overwrite Read only to false. Q show last dialog and set OJnly Once to false

    ' AppWizardDlg
    Dim _AppWizardDlg As AppWizardDlg

    ' Status Dialog
    Private _StatusDlg As StatusDialog

    ' Delegate function to handle statusDialog close operations
    Private _ProcessingDone As ProcessingDoneDelegate

    '  Used to disable the X close button
    Private Const WM_SYSCOMMAND As Integer = &H112S
    ''' <summary>
    ''' &amp;H112S is a Short literal (274) widened to Integer. &amp;HF060 is the Integer 61536,
    ''' whereas the same digits with an S suffix would give a negative Short.
    ''' </summary>
    Private Const SC_CLOSE As Integer = &HF060

    ' Property public member that tells whether the system is connected to the   
    Private _isInternetAvailable As Boolean

    ' Property public member  thet tell whether we should use proxy or not 
    Private _useProxy As Boolean

    ' Proxy Object 
    Private _proxyObj As System.Net.WebProxy

    ' Time Out Value
    Private _requestTimeOutValue As Integer
    ''' <summary>
    ''' A Friend Const, so every use in the assembly receives this exact text at compile time.
    ''' </summary>
    Friend Const userAgent As String = "Mozilla/4.0 (compatible; MSIE 6.0; Windows NT 5.1; SV1; .NET CLR 1.1.4322)"

    ' request Attempt Counter
    Private _connectionAttempCounter As Integer

    ''' <summary>
    ''' The path starts and ends with a backslash, so base &amp; codeTelescopeHTMLfolder &amp;
    ''' fileName gives exactly one separator on each side when base has no trailing backslash. Being
    ''' Protected, it is also visible to derived classes.
    ''' </summary>
    Protected Const codeTelescopeHTMLfolder As String = "\DesignerUI\CodeTelescope\Html\"

    ''' <summary>
    ''' Like the other delegate fields, it is Nothing until assigned and cannot be invoked before
    ''' then.
    ''' </summary>
    Private _EndOpenApplication As EndOpenApplicationDelegate

End Class
End Namespace
