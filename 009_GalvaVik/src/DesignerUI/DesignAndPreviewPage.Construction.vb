' Sets up a designer page that pairs a block editor with a browser-based design or live preview,
' and keeps the flags, paths and timers that the rest of the partial class uses to manage preview
' refreshes. The constructor subscribes to the main form's build events and reads the View menu's
' check states. It then builds the controls, docks the block editor and sizes the mobile preview
' image and panel against the top live-control panel. HtmlFileURL turns the layout file path into
' the HTML file to show, preferring a sibling ".html" file when one exists on disk. BuildAll is a
' shared flag, so its value is seen by every page instance.
#Region "Imports"

Imports System.ComponentModel
Imports GalvaVik.Runtime
Imports GalvaVik.Logic
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf
Imports BaseClasses.Utils
Imports System.Threading
Imports System.IO
Imports EnterpriseDT.Net.Ftp
Imports GalvaVik.Utils

#End Region


Namespace DesignerUI

    Partial Friend Class DesignAndPreviewPage
        Inherits System.Windows.Forms.UserControl

        ''' <summary>
        ''' Set in the constructor from the main form's Live Preview menu check, so a new page opens
        ''' in the same mode as the menu.
        ''' </summary>
        Friend ShowLivePreview As Boolean = False
        Private BuildFailedSkipLivePreview As Boolean = False

        Private _previewIsPending As Boolean = False
        Private _forceReinitialize As Boolean = False
        Private _forceRenew As Boolean = False
        Private _forceBrowserFullRefresh As Boolean = False
        Private _inRefreshPreview As Boolean = False

        Private _doNotRefreshPreviewForUrl As String = "" ' this is so we don't keep bouncing between hide and show events
        Private _livePreviewPreviousAppPath As String = ""
        Private _InsertPanel As String = "InsertPanel"
        Friend PreviousAppPath As String = ""

        ''' <summary>
        ''' Filled in once in the constructor as the gap between the URL box's right edge and the
        ''' live-control panel's right edge; for example, a panel 800 wide with the box at X 100 and
        ''' 600 wide gives 100.
        ''' </summary>
        Private _urlBarDistanceFromBorder As Integer = 0
        Private _originalBackgroundColor As System.Drawing.Color = System.Drawing.Color.Black
        Private _isPortraitMobilePreview As Boolean = True

        ''' <summary>
        ''' The option must hold a version string that System.Version can parse, such as "6.0.0",
        ''' because the constructor throws otherwise and creating the page would fail.
        ''' </summary>
        Friend Version60 As New System.Version("6.0.0")
        Friend CurrVersion As New System.Version(AppInfoSettings.Current.GetOptionString( _
              "Version", Nothing, "", _
              GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large))

        Private _URL As String = ""

        Private _isParameterRequired As Boolean = False
        Private _paremeterTableName As String = ""

        Private _treeSize As Integer = 0

        Private _isInitializing As Boolean = False
        Private ExtendedBrowser As MyExtendedBrowserControl = New MyExtendedBrowserControl

        'Required by the Windows Form Designer

        Private _LayoutFileUrl As String = ""
        Private _HtmlFileURL As String = ""

        Private _lastNavigatingURL As String = ""
        Private wizardStepName As String = ""

        Friend objDockingManagerProgrammedHide As Boolean = False

        ''' <summary>
        ''' Declared WithEvents and left Nothing, so any Handles clause binds to whatever timer is
        ''' later assigned to the field.
        ''' </summary>
        Private WithEvents _progressTimer As System.Windows.Forms.Timer = Nothing
        Private WithEvents _killerTimer As System.Windows.Forms.Timer = Nothing
        Private WithEvents _restorePreviewImageTimer As System.Windows.Forms.Timer = Nothing

        Private _timerCount As Integer = 0
        Private _appSize As Integer = 0

        Private _skipFocus As Boolean = False
        Private _navigateTo As Boolean = False
        Private _docCompleteProcessingRequired As Boolean = False

        Private lastDeviceSize As GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum = GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large
        Private lastPageHadError As Boolean = False


        Private _skipMobileNesting As Boolean = False

        Private _leaveWidthAlone As Boolean = False
        Private _alreadyMobileAdjusted As Boolean = False
        Private _insideFilterSection As Boolean = False

        Private _doTitleWidthAdjustNext As Boolean = False
        Private _documentCompleteTimer As Boolean = False

        Private _firstMobileDocumentComplete As Boolean = True
        Private _firstDocumentComplete As Boolean = True
        Private _firstTimerTickDone As Boolean = False

        ''' <summary>
        ''' Built when the field is initialised, so the delegate is already bound to this instance's
        ''' RaiseDisableBrowserEventHandle before the constructor body runs.
        ''' </summary>
        Friend InvokeDisableBrowserDelegate As New RaiseDisableBrowserEventDelegate(AddressOf RaiseDisableBrowserEventHandle)

        Private programmaticSelect As Boolean = False

        ' When opening the live browser, re-entrance can occur when navigating to a page (not reaching document complete; might occur on a slow page)
        Private _inRefreshBlockEditor As Boolean = False ' see comments in RefreshBlockEditor
        Private _tempASPXFile As String = "" ' see comments in RefreshBlockEditor
        Private _tempCodeBehindFile As String = "" ' see comments in RefreshBlockEditor

        Public _WasCodeReset As Boolean = False

        ''' <summary>
        ''' The handlers are attached to the single MainForm.Instance, so that form holds a
        ''' reference to this page for as long as the subscriptions last.
        ''' </summary>
        Friend Sub New(ByVal LayoutFile As String)
            AddHandler GalvaVik.DesignerUI.Main.MainForm.Instance.MainBuildProgressHandler.BuildDialogClosed, AddressOf BuildDialogClosed
            AddHandler GalvaVik.DesignerUI.Main.MainForm.Instance.BuildComplete, AddressOf BuildCompleted
            AddHandler GalvaVik.DesignerUI.Main.MainForm.Instance.BuildStart, AddressOf BuildStarted

            ' Stays True for the whole constructor and is cleared only at its end, so code that
            ' runs during setup can tell it apart from later user changes.
            _isInitializing = True
            _LayoutFileUrl = LayoutFile

            BaseClasses.Utils.MiscUtils.LogApplicationEvent("Before create new browser control", EventLogEntryType.Information, False)
            InitializeComponent()
            BaseClasses.Utils.MiscUtils.LogApplicationEvent("After create new browser control", EventLogEntryType.Information, False)

            ' Both top panels copy the main form's View menu, so a new page matches the mode
            ' currently chosen there.
            DropdownPanel.Visible = GalvaVik.DesignerUI.Main.MainForm.Instance.miView_DesignMode.Checked
            pnlTopLiveControl.Visible = GalvaVik.DesignerUI.Main.MainForm.Instance.miView_LivePreview.Checked
            MobilePreviewImage.Size = GetMobilePreviewImageSize()
            ShowTopPanel()

            pageObjectTree = New System.Windows.Forms.TreeView()
            ' Must come after InitializeComponent, since txtURL and pnlTopLiveControl exist only
            ' from that point.
            _urlBarDistanceFromBorder = pnlTopLiveControl.Width - txtURL.Location.X - txtURL.Size.Width

            Me.SuspendLayout()

            _navigation = New NavigationHistory()
            ShowLivePreview = GalvaVik.DesignerUI.Main.MainForm.Instance.miView_LivePreview.Checked
            RefreshButtonsStatus()

            ' The title is changed only when live preview is on and the text differs, and its
            ' post-text is cleared at the same time.
            If ShowLivePreview AndAlso PreviewTitleBar.Text <> LivePreview Then
                PreviewTitleBar.Text = LivePreview
                PreviewTitleBar.PostText = ""
            End If

            blockEditor = New BlockEditor()
            ' The panel's layout stays suspended while the docking manager is set up and the block
            ' editor is added, so it is laid out once after both are in place.
            BlockEditPanel.SuspendLayout()
            InitializeDockingManager()
            BlockEditPanel.Controls.Add(blockEditor)
            BlockEditPanel.ResumeLayout()

            Me.ResumeLayout()

            ' Size and position are set again after ResumeLayout, so they are worked out against
            ' the settled size of pnlTopLiveControl rather than the sizes it had during setup.
            MobilePreviewImage.Size = GetMobilePreviewImageSize()
            MobilePreviewImage.Location = GetMobilePreviewImageLocation(pnlTopLiveControl)
            PreviewPanel.ClientSize = GetMobilePreviewPanelClientSize()
            PreviewPanel.Location = GetMobilePreviewPanelLocation(pnlTopLiveControl)

            ' Stops a browser thread that is still running before initialisation is marked as
            ' finished.
            If browserThread IsNot Nothing AndAlso browserThread.IsAlive Then
                browserThread.Abort()
            End If

            _isInitializing = False
        End Sub

        'UserControl overrides dispose to clean up the component list.
        <System.Diagnostics.DebuggerNonUserCode()> _
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            Try
                Try
                Catch ex As Exception
                    ' When this control is disposed, sometimes it might be bc of a design-time modification (like moving it to another tab)...
                End Try

                If disposing Then
                    If Not (components Is Nothing) Then
                        components.Dispose()
                    End If
                End If
            Finally
                ' In the Finally block, so the base class is disposed even when disposing the
                ' components list throws.
                MyBase.Dispose(disposing)
            End Try
        End Sub

#Region "Properties"

        Friend ReadOnly Property HtmlFileURL() As String
            Get

                ' A blank or whitespace-only layout path yields an empty string, and no
                ' sibling-file lookup takes place.
                If _LayoutFileUrl.Trim() = "" Then
                    Return ""
                End If

                ' If there's an HTML file with a possibly different file extension, use that instead.

                If _LayoutFileUrl.EndsWith(DesignAndPreviewPage.TypeASPX) Then
                    Dim htmlFile As String
                    ' Removes the last four characters and appends "html", so a path ending in a
                    ' four-character extension such as "Page.aspx" is looked up as "Page.html".
                    htmlFile = _LayoutFileUrl.Substring(0, _LayoutFileUrl.Length - 4) + "html"

                    If System.IO.File.Exists(htmlFile) Then
                        ' A sibling file found on disk is cached in _HtmlFileURL and returned;
                        ' when none exists, control falls through and the layout path itself is
                        ' returned.
                        _HtmlFileURL = htmlFile
                        Return _HtmlFileURL
                    End If
                Else
                    If _LayoutFileUrl.EndsWith(DesignAndPreviewPage.TypeASCX) Then
                        Dim htmlFile As String
                        htmlFile = _LayoutFileUrl.Substring(0, _LayoutFileUrl.Length - 4) + "html"

                        If System.IO.File.Exists(htmlFile) Then
                            _HtmlFileURL = htmlFile
                            Return _HtmlFileURL
                        End If
                    Else
                        ' If there's no ASPX file, look for an HTML file.  There are two kinds we can look for:
                        If _LayoutFileUrl.EndsWith("html") Then
                            ' XXX.html
                            If System.IO.File.Exists(_LayoutFileUrl) Then
                                _HtmlFileURL = _LayoutFileUrl
                                Return _HtmlFileURL
                            End If
                        Else
                            If _LayoutFileUrl.EndsWith("xml") Then
                                ' XXX_layout.html
                                Dim htmlFile As String
                                ' Only three characters are removed for the xml case, so
                                ' "Page_layout.xml" becomes "Page_layout.html".
                                htmlFile = _LayoutFileUrl.Substring(0, _LayoutFileUrl.Length - 3) + "html"
                                If System.IO.File.Exists(htmlFile) Then
                                    _HtmlFileURL = htmlFile
                                    Return _HtmlFileURL
                                End If
                            End If
                        End If
                    End If
                End If

                ' Reached whenever no matching sibling file exists; the layout path is returned
                ' unchanged, even if the file it names is itself missing.
                Return _LayoutFileUrl

            End Get
        End Property

        Friend Property MenuList() As ArrayList
            Set(ByVal value As ArrayList)
                _menuList = value
            End Set
            Get
                Return _menuList
            End Get
        End Property

        Friend Property HeaderList() As ArrayList
            Set(ByVal value As ArrayList)
                _headerList = value
            End Set
            Get
                Return _headerList
            End Get
        End Property

        Friend Property FooterList() As ArrayList
            Set(ByVal value As ArrayList)
                _footerList = value
            End Set
            Get
                Return _footerList
            End Get
        End Property

#End Region ' Properties

#Region "Designer buttons, menus, and events"

        ''' <summary>
        ''' Shared, so setting it on any page changes the value that every DesignAndPreviewPage
        ''' instance reads.
        ''' </summary>
        Friend Shared Property BuildAll() As Boolean
            Get
                Return _buildAll
            End Get
            Set(ByVal value As Boolean)
                _buildAll = value
            End Set
        End Property

#End Region ' Designer Buttons, menus and events

    End Class
End Namespace
