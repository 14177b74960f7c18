Imports System.Text
Imports System.windows.Forms
Imports System.Drawing
Imports System.IO

Imports GalvaVik.Resources
Imports GalvaVik.Designer
Imports GalvaVik.Licensing
Imports GalvaVik.DesignerUI.PageBuilder
Imports DevComponents
Imports DevComponents.DotNetBar

Namespace DesignerUI
    ''' <summary>
    ''' Hosts a WebBrowser inside pnlContents, below pnlHeader, that opens on a placeholder page
    ''' once its window handle exists.
    ''' </summary>
    Friend Class VisualEditorControl

        ''' <summary>
        ''' InitializeComponent must run before InitializeBrowser, because pnlContents is created
        ''' there and the browser is added to it.
        ''' </summary>
        Friend Sub New()
            MyBase.New()

            ' The InitializeComponent() call is required for Windows Forms designer support.
            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call
            InitializeBrowser()
        End Sub

        '-------------------------------------------------------------------------
        '  Browser initialization.
        '-------------------------------------------------------------------------
        Private Sub InitializeBrowser()
            Dim resources As New System.Resources.ResourceManager(Me.GetType)
            _webBrowser = New WebBrowser
            _webBrowser.Enabled = True
            _webBrowser.Size = New Drawing.Size(150, 150)
            ' With Fill docking, the 150x150 size only applies until layout runs; the browser then
            ' takes the whole of pnlContents.
            _webBrowser.Dock = DockStyle.Fill

            Me.pnlContents.Controls.Add(_webBrowser)
        End Sub

        '-------------------------------------------------------------------------
        ' Clean up all resources and memory
        '-------------------------------------------------------------------------
        Friend Sub Cleanup()
            ' Dispose also calls this, so it can run twice. It only clears references, so a repeat
            ' call has no further effect.
            Me.Editor = Nothing
            _contextMenu = Nothing
            _gotoMenu = Nothing
        End Sub

        '-------------------------------------------------------------------------
        '  Properties
        '-------------------------------------------------------------------------
        Friend Property Editor() As HTMLEditor
            Get
                Return _editor
            End Get
            Set(ByVal value As HTMLEditor)
                _editor = value
            End Set
        End Property
        ''' <summary>
        ''' LANRODEXPreviewPatternPre20 is the wildcard form of LANRODEXPreviewSuffixPre20; keep the two in
        ''' step.
        ''' </summary>
        Friend Const LANRODEXPreviewSuffix As String = "%lanrodex_page_preview%_"
        Friend Const LANRODEXPreviewSuffixPre20 As String = ".preview.html"
        Friend Const LANRODEXPreviewPatternPre20 As String = "*.preview.html"
        ''' <summary>
        ''' Scroll offsets are kept as strings and both start at "0".
        ''' </summary>
        Friend Property ScrollTop() As String
            Get
                Return _scrollTop
            End Get
            Set(ByVal value As String)
                _scrollTop = value
            End Set
        End Property
        Friend Property ScrollLeft() As String
            Get
                Return _scrollLeft
            End Get
            Set(ByVal value As String)
                _scrollLeft = value
            End Set
        End Property

        ''' <summary>
        ''' The &amp; marks H as the access key in both texts; keep it on the same letter so the
        ''' shortcut does not change when the text is swapped.
        ''' </summary>
        Friend Const SHOW_HTML_TEXT As String = "Show &HTML"
        Friend Const HIDE_HTML_TEXT As String = "Hide &HTML"

        Friend Property ShowHideHTMLMenuItemText() As String
            Get
                Return Nothing
            End Get
            Set(ByVal value As String)
            End Set
        End Property

        '-------------------------------------------------------------------------
        '  WebBrowser variable
        '-------------------------------------------------------------------------
        Private WithEvents _webBrowser As WebBrowser = Nothing


        ''' <summary>
        ''' Always returns True.
        ''' </summary>
        Friend Shared ReadOnly Property IsMSHTMLDllPresent() As Boolean
            Get
                Return True
            End Get
        End Property

        '-------------------------------------------------------------------------
        '  Visual Editor Control - called by users to update content
        '-------------------------------------------------------------------------
        Friend Sub UpdateContent(ByRef htmlString As String, Optional ByVal click As Boolean = True)
        End Sub

        ''' <summary>
        ''' ToString produces a new string that is passed to the ByRef overload. Changes made to
        ''' that string never reach htmlBuilder.
        ''' </summary>
        Friend Sub UpdateContent(ByRef htmlBuilder As StringBuilder, Optional ByVal click As Boolean = True)
            UpdateContent(htmlBuilder.ToString(), click)
        End Sub

        Friend Sub SaveScrollPosition()
            'Do not call SaveScrollPosition since we do not support popup window
        End Sub

        ''' <summary>
        ''' The vertical offset always goes back to "0". A right-to-left editor gets ("0", "9999")
        ''' and any other case gets ("0", "0"), because right-to-left content starts at the right.
        ''' </summary>
        Friend Sub ResetScrollPosition()
            ' Before an editor is assigned, or after Cleanup clears it, this falls back to the
            ' left-to-right offsets.
            If Not IsNothing(Editor) AndAlso Editor.IsRightToLeft Then
                _scrollLeft = "9999"
            Else
                _scrollLeft = "0"
            End If
            _scrollTop = "0"
        End Sub

        '-------------------------------------------------------------------------
        '  Visual Editor Control - Context menu and command to VC
        ' ************************************************************************
        '    CONTEXT MENU is only enabled for 
        '        PAGE PREVIEW / MENU PREVIEW / START PAGE PREVIEW
        ' *************************************************************************
        'GOTO MENU affects all the TABS:
        '   goto menu is added when we select different components in the page.

        Friend ReadOnly Property GetContextMenuType() As ContextMenuType
            Get
                Return _contextMenuType
            End Get
        End Property

        Friend ReadOnly Property GetGotoMenuType() As GotoMenuType
            Get
                Return _gotoMenuType
            End Get
        End Property


#Region " Private Variables "
        '-------------------------------------------------------------------------
        '  Private Variables
        '-------------------------------------------------------------------------
        Private _bindingInProgress As Boolean = False
        '-------------------------------------------------------------------------
        ' Navigation has not completed before GotoQueuedUpUrl is called
        Friend ReadOnly Property NavigationInProgress() As Boolean
            Get
                Return _navigationInProgress
            End Get
        End Property
        Private _navigationInProgress As Boolean = False

        '-------------------------------------------------------------------------
        Private _unnavigatedURL As String = ""
        ' This is the URL unnavigated to by the WebBrowserControl_Navigating 
        ' event handler after sending BrowserCommands.ShowBrowser.
        ' Accessed by WebBrowserControl_DocumentComplete event handler. 

        Friend _scrollTop As String = "0"
        Friend _scrollLeft As String = "0"
        Private _editor As HTMLEditor = Nothing

#End Region ' Private Variables

#Region " Private Methods "
        '=========================================================================
        '=========================================================================
        '  Private Methods
        '=========================================================================
        '=========================================================================

        Friend Function UpdateGotoMenu() As Boolean
        End Function

        Friend Sub SetContextMenu(ByVal menuType As VisualEditorControl.ContextMenuType)
        End Sub

        Friend Sub GotoQueuedUpUnnavigationURL()
        End Sub

        '-------------------------------------------------------------------------
        Friend Sub ShowContextMenu()
        End Sub

        Friend Sub ShowStandardContextMenu()
            '-- Changed to make right-click context menu show standard menu. 
            '-- Did it this way to avoid making changes to fragile event handler architecture.
        End Sub


        Friend Sub ShowGotoMenu(ByVal gotoMenuType As VisualEditorControl.GotoMenuType)
        End Sub


        ''' <summary>
        ''' These menus are released in Cleanup, which runs again on Dispose.
        ''' </summary>
        Private _contextMenu As MenuStrip
        Private _gotoMenu As MenuStrip
        ' Context menus created on the fly - will be released at the end of preview html

        Private _contextMenuType As ContextMenuType
        Private _gotoMenuType As GotoMenuType
        ' The current context menu type displayed in the preview context menu


        '=========================================================================
        '  Event handlers for the Web Browser
        '  May or may not be active, depending on what's being
        '  previewed (web browser will be inactive on previews of 
        '  virtual directories
        '=========================================================================
        Private Sub WebBrowserControl_HandleCreated(ByVal sender As Object, ByVal e As System.EventArgs) Handles _webBrowser.HandleCreated
            ' HandleCreated fires again whenever the handle is recreated, and each time the
            ' placeholder page is reloaded.
            Dim path As String = SharedUtils.GetCombinedPath("Main", "bin", "nopage.html")
            _webBrowser.Navigate(path, Nothing, Nothing, Nothing)
        End Sub

        Private Sub WebBrowserControl_Navigating(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserNavigatingEventArgs) Handles _webBrowser.Navigating

        End Sub

        Private Sub WebBrowserControl_Navigated(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserNavigatedEventArgs) Handles _webBrowser.Navigated

        End Sub

        Private Sub WebBrowserControl_DocumentComplete(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs) Handles _webBrowser.DocumentCompleted

        End Sub


#End Region ' Private Methods

#Region " shared functions/subs "
        '=========================================================================
        '  shared functions/subs 
        '=========================================================================
        Friend Shared Sub CleanupPre20TempFiles()
        End Sub

        Friend Shared Sub CleanupTempFiles()

        End Sub

        Friend Sub CleanupMyTempFiles()
        End Sub

        Friend Class GotoItem
            Friend Sub New(ByVal vcustomizationType As GotoItemType, ByVal vClassName As String, ByVal vMethodName As String, ByVal vItemAction As VisualEditorControl.GotoItemAction, ByVal vItemName As String, ByVal vItemType As String)
            End Sub
            Friend customizationType As GotoItemType
            Friend ClassName As String
            Friend MethodName As String
            Friend ItemAction As GotoItemAction
            Friend ItemName As String
            Friend ItemType As String
        End Class

#End Region ' shared functions/subs

#Region " shared constants "
        '=========================================================================
        '  shared constants
        '=========================================================================
        Private Enum PagePreviewMenuType
            BindableTag
            TableCell
        End Enum
#End Region ' shared constants

#Region " browser accessors "
        ' Since we no longer need to maintain a collection of all
        ' the web browser's in MainForm both the CoreSUC and WebBrowserControl
        ' have a WebBrowser member. Therefore the hide and show methods of
        ' MainForm no longer need to access the webbrowser member via CoreSUC.
        Friend ReadOnly Property WebBrowser() As WebBrowser
            Get
                ' Returns Nothing after Dispose, because Dispose clears _webBrowser.
                Return Me._webBrowser
            End Get
        End Property
#End Region ' browser accessors

#Region " shared constants "
        <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
        Friend Enum ContextMenuType
            ''' <summary>
            ''' None is the first member and has the value 0, so _contextMenuType starts as None.
            ''' </summary>
            None
            PagePreview
            MenuPreview
            StartPagePreview
        End Enum
        '=========================================================================
        '  shared constants
        '=========================================================================
        <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
        Friend Enum GotoItemAction
            [Edit]
            View
            Insert
            CCW
        End Enum

        <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
        Friend Enum GotoItemType
            PageClass
            TableControlClass
            BaseTableControlClass
            RecordControlClass
            BaseRecordControlClass
        End Enum

        <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
        Friend Enum GotoMenuType
            ''' <summary>
            ''' None is the first member and has the value 0, so _gotoMenuType starts as None.
            ''' </summary>
            None
            GotoCode
            GotoDocs
            GotoCCW
        End Enum
#End Region ' shared constants

    End Class
End Namespace
