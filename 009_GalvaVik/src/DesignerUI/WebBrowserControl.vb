' Hosts an ActiveX web browser inside a panel and shows HTML previews in it by writing each HTML
' string to a newly named temp file in the application folder and navigating to that file. Temp
' names combine a shared counter, taken once per control, with a per-control counter. Each control
' can therefore delete its own leftovers by pattern, both when its first file is named and when a
' preview finishes loading. Navigation state is tracked with an in-progress flag and a pending URL
' that DocumentComplete and GotoQueuedUpUnnavigationURL load once the current load ends. The
' control also keeps scroll offsets, a context menu chosen by preview type, and a goto menu that
' is offered only once the page's application is built.
Imports System.IO
Imports System.Text
Imports System.Threading
Imports System.Diagnostics
Imports System.Runtime.InteropServices
Imports System.Drawing
Imports System.Windows.Forms

Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.SharedUtils
Imports GalvaVik.Designer.CommonUtils
Imports GalvaVik.Designer.NamingPolicy
Imports GalvaVik.Designer.ApplicationFunctions
Imports BaseClasses.Utils.StringUtils
Imports GalvaVik.DesignerUI.PageBuilder.PageUtils
Imports GalvaVik.DesignerUI.Main
Imports GalvaVik.DesignerUI.Main.MainForm

Namespace DesignerUI

Partial Friend Class WebBrowserControl

    ''' <summary>
    ''' Prefix of every temp preview file name built by GetNewTempFilePath. The same text, followed
    ''' by a shared index and a wildcard, forms the cleanup patterns and the substring that
    ''' DocumentComplete looks for.
    ''' </summary>
    Friend Const LANRODEXPreviewSuffix As String = "%lanrodex_page_preview%_"
    ''' <summary>
    ''' Name ending of the older preview files, which CleanupPre20TempFiles removes through
    ''' LANRODEXPreviewPatternPre20.
    ''' </summary>
    Friend Const LANRODEXPreviewSuffixPre20 As String = ".preview.html"
    ''' <summary>
    ''' Wildcard form "*.preview.html" passed to Directory.GetFiles. CleanupFiles compares its
    ''' pattern to this exact text to decide whether to also sweep subfolders and the
    ''' GetApplicationPath folder.
    ''' </summary>
    Friend Const LANRODEXPreviewPatternPre20 As String = "*" & LANRODEXPreviewSuffixPre20

    ''' <summary>
    ''' Created in InitializeBrowser and docked to fill pnlContents. Every navigation in this class
    ''' goes through this instance.
    ''' </summary>
    Private WithEvents _webBrowser As AxSHDocVw.AxWebBrowser = Nothing

    Private _bindingInProgress As Boolean = False
    ''' <summary>
    ''' True from the moment Navigate starts a load until DocumentComplete fires, or until the retry
    ''' in Navigate also fails. GotoQueuedUpUnnavigationURL will not navigate while it is set.
    ''' </summary>
    Private _navigationInProgress As Boolean = False
    ''' <summary>
    ''' URL waiting to be loaded; the empty string means nothing is pending. While it is non-empty,
    ''' CleanupMyTempFiles deletes nothing and DocumentComplete navigates to it after the current
    ''' load.
    ''' </summary>
    Private _unnavigatedURL As String = ""
    ''' <summary>
    ''' Scroll offsets are kept as strings. ResetScrollPosition sets both to "0", except that
    ''' ScrollLeft becomes "9999" for a right-to-left editor.
    ''' </summary>
    Friend _scrollTop As String = "0"
    Friend _scrollLeft As String = "0"
    ''' <summary>
    ''' Editor whose page this browser previews. It is read for right-to-left layout, the page file
    ''' path, the component binding and the selected record panel, and Cleanup clears it.
    ''' </summary>
    Private _editor As PageBuilder.HTMLEditor = Nothing

    Friend Const SHOW_HTML_TEXT As String = "Show &HTML"
    Friend Const HIDE_HTML_TEXT As String = "Hide &HTML"

    Friend Property Editor() As PageBuilder.HTMLEditor
        Get
            Return _editor
        End Get
        Set(ByVal value As PageBuilder.HTMLEditor)
            _editor = value
        End Set
    End Property

    Friend Property [ScrollTop]() As String
        Get
            Return _scrollTop
        End Get
        Set(ByVal value As String)
            _scrollTop = value
        End Set
    End Property

    Friend Property [ScrollLeft]() As String
        Get
            Return _scrollLeft
        End Get
        Set(ByVal value As String)
            _scrollLeft = value
        End Set
    End Property

    ''' <summary>
    ''' Exposes the hosted browser. GotoQueuedUpUnnavigationURL navigates through it directly,
    ''' bypassing the cursor handling and flag setting in Navigate.
    ''' </summary>
    Friend ReadOnly Property WebBrowser() As AxSHDocVw.AxWebBrowser
        Get
            Return _webBrowser
        End Get
    End Property

    Friend Property ShowHideHTMLMenuItemText() As String
        Get
            Return ""
        End Get
        Set(ByVal value As String)
        End Set
    End Property

    ''' <summary>
    ''' Per-control counter for the second number in temp file names. GetNewTempFilePath increments
    ''' it before each name is tried, so the first name uses 1.
    ''' </summary>
    Private _tempFileIndex As Integer = 0
    ''' <summary>
    ''' Shared counter value this control took when naming its first temp file. The value 0 means
    ''' none has been taken yet, which is what makes GetNewTempFilePath fetch one and run cleanup.
    ''' </summary>
    Private _tempSharedFileIndex As Integer = 0
    ''' <summary>
    ''' Class-wide counter handed out by NextSharedPrefix. It starts at 0 and is incremented before
    ''' it is returned, so the first control gets 1 and no control is handed 0.
    ''' </summary>
    Private Shared _sharedTempFileIndex As Integer = 0
    Private Shared _supressScrollPositionSaving As Boolean = False

    ''' <summary>
    ''' Each read advances the shared counter by one, so two reads give different values. For
    ''' example, after controls have taken 1 and 2, the next read returns 3.
    ''' </summary>
    Private ReadOnly Property NextSharedPrefix() As Integer
        Get
            SyncLock Me
                _sharedTempFileIndex += 1
                Return _sharedTempFileIndex
            End SyncLock
        End Get
    End Property

    Private WithEvents _mainFormInstance As MainForm

    Friend Property MainFormInstance() As MainForm
        Get
            Return _mainFormInstance
        End Get
        Set(ByVal value As MainForm)
            _mainFormInstance = value
        End Set
    End Property
    ''' <summary>
    ''' Builds a full path in the application folder for the next preview file. The first call per
    ''' control takes a shared index and deletes any files left under that index. The loop then
    ''' bumps the per-control index until it finds a name with no existing file. If 10001 names in a
    ''' row already exist, the last one tried is returned anyway.
    ''' </summary>
    Private Function GetNewTempFilePath() As String
        ' The shared index must be set before cleanup, because CleanupMyTempFiles builds its
        ' pattern from it.
        If _tempSharedFileIndex = 0 Then
            _tempSharedFileIndex = NextSharedPrefix()
            CleanupMyTempFiles()
        End If
        Dim fileName As String = ""
        Dim count As Integer = 0
        Do
            _tempFileIndex += 1
            ' For example, with shared index 3 and per-control index 7 the name is
            ' "%lanrodex_page_preview%_3_7.html".
            fileName = GetApplicationPath("\", LANRODEXPreviewSuffix & _tempSharedFileIndex & "_" & _tempFileIndex & ".html", "")
            If Not File.Exists(fileName) Then
                Exit Do
            End If
            ' count bounds the search and grows only for names already on disk.
            count += 1
        Loop While count <= 10000

        Return fileName
    End Function

    ''' <summary>
    ''' Reports True unconditionally, so the GoBackImplementation and RemoveContextHandler calls
    ''' guarded by it run each time.
    ''' </summary>
    Friend Shared ReadOnly Property IsMSHTMLDllPresent() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Asks the browser to step back one history entry. Any exception is swallowed so that callers
    ''' carry on with their update or navigation.
    ''' </summary>
    Private Sub GoBackImplementation()
        Try
            _webBrowser.GoBack()
        Catch ex As Exception
            '' Ignore
        End Try
    End Sub

    Private Function UpdateWithoutTempFile( _
        ByRef htmlString As String, _
        Optional ByVal click As Boolean = True) As Boolean


        Dim updatedContents As Boolean = False
        If Not _supressScrollPositionSaving Then
            _supressScrollPositionSaving = True
        End If

        Return updatedContents

    End Function

    ''' <summary>
    ''' Writes the HTML as UTF-8 to a new temp file and points the browser at it. Returns True once
    ''' navigation has been requested. A failure while naming or writing the file is logged as an
    ''' error and yields False, and no navigation is attempted.
    ''' </summary>
    Private Function UpdateWithTempFile( _
            ByRef htmlString As String) As Boolean
        Dim updatedContents As Boolean = False
        Try
            Dim fileName As String = GetNewTempFilePath()

            WriteTextFile(fileName, htmlString, _
                          False, True, "UTF8")
            Navigate("file:///" & fileName.Replace("\", "/"))
            updatedContents = True
        Catch tempEx As Exception
            LogException(tempEx, "", _
                       "HTMLEditor.UpdateWithTempFile", _
                       EventLogEntryType.Error)
        End Try
        Return updatedContents

    End Function

    Private Sub RemoveContextHandler()
        Try

        Catch tempEx As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Shows new HTML by first stepping the browser back, with errors ignored, and then loading the
    ''' HTML through a temp file.
    ''' </summary>
    Friend Sub UpdateContent( _
        ByRef htmlString As String, _
        Optional ByVal click As Boolean = True)
        Dim updatedContents As Boolean = False
        Try
            If IsMSHTMLDllPresent Then
                GoBackImplementation()
            End If
        Catch tempEx As Exception
        End Try
        ' updatedContents is not changed after its declaration, so the temp file route is taken on
        ' every call.
        If Not updatedContents Then

            updatedContents = UpdateWithTempFile(htmlString)
        End If

        If IsMSHTMLDllPresent Then
            RemoveContextHandler()
        End If
    End Sub

    ''' <summary>
    ''' Convenience overload that passes the builder's current text to the string version.
    ''' </summary>
    Friend Sub UpdateContent( _
        ByRef htmlBuilder As StringBuilder, _
        Optional ByVal click As Boolean = True)
        UpdateContent(htmlBuilder.ToString, click)
    End Sub

    Friend Sub SaveScrollPosition()
    End Sub

    ''' <summary>
    ''' An editor flagged right-to-left gets "9999" for ScrollLeft instead of "0", and a missing
    ''' editor counts as left-to-right. ScrollTop is reset to "0" in both cases.
    ''' </summary>
    Friend Sub ResetScrollPosition()
        If Not IsNothing(Editor) AndAlso Editor.IsRightToLeft Then
            _scrollLeft = "9999"
        Else
            _scrollLeft = "0"
        End If
        _scrollTop = "0"
    End Sub

    ''' <summary>
    ''' Selects what SetContextMenu builds: None clears the menu, and the three preview kinds share
    ''' the same preview menu.
    ''' </summary>
    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
    Friend Enum ContextMenuType
        None = 0
        PagePreview = 1
        MenuPreview = 2
        StartPagePreview = 3
    End Enum

    ''' <summary>
    ''' Action stored in GotoItem.ItemAction, which goes with the item to InsertOrEditCode.
    ''' </summary>
    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
    Friend Enum GotoItemAction
        Edit = 0
        View = 1
        Insert = 2
        CCW = 3
    End Enum

    ''' <summary>
    ''' Kind of generated class a GotoItem refers to, stored in GotoItem.customizationType.
    ''' </summary>
    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
    Friend Enum GotoItemType
        PageClass = 0
        TableControlClass = 1
        BaseTableControlClass = 2
        RecordControlClass = 3
        BaseRecordControlClass = 4
    End Enum

    ''' <summary>
    ''' Which goto menu ShowGotoMenu was asked for; it is kept in _gotoMenuType and read back
    ''' through GetGotoMenuType.
    ''' </summary>
    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
    Friend Enum GotoMenuType
        None = 0
        GotoCode = 1
        GotoDocs = 2
        GotoCCW = 3
    End Enum

    Private Enum PagePreviewMenuType
        BindableTag = 0
        TableCell = 1
    End Enum

    ''' <summary>
    ''' Returns the type recorded by the last SetContextMenu call; ShowContextMenu branches on it.
    ''' </summary>
    Friend ReadOnly Property GetContextMenuType() As ContextMenuType
        Get
            Return _contextMenuType
        End Get
    End Property

    Private _gotoMenuType As GotoMenuType
    Friend ReadOnly Property GetGotoMenuType() As GotoMenuType
        Get
            Return _gotoMenuType
        End Get
    End Property

    ''' <summary>
    ''' Lets callers see whether a load started by Navigate has not yet completed.
    ''' </summary>
    Friend ReadOnly Property NavigationInProgress() As Boolean
        Get
            Return _navigationInProgress
        End Get
    End Property

    ''' <summary>
    ''' The browser is created after InitializeComponent and placed into pnlContents. The
    ''' constructor ends with no context menu and with the type recorded as None.
    ''' </summary>
    Friend Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call
        InitializeBrowser()
        SetContextMenu(ContextMenuType.None)
    End Sub

    ''' <summary>
    ''' Gives the browser an initial 150x150 size and then docks it to fill pnlContents, so the
    ''' panel's size governs its actual bounds.
    ''' </summary>
    Private Sub InitializeBrowser()
        _webBrowser = New AxSHDocVw.AxWebBrowser()
        _webBrowser.Enabled = True
        _webBrowser.Size = New Size(150, 150)
        _webBrowser.Dock = DockStyle.Fill
        pnlContents.Controls.Add(_webBrowser)
    End Sub

    ''' <summary>
    ''' Drops the references to the editor and both menus. The browser and any temp files are left
    ''' as they are.
    ''' </summary>
    Friend Sub Cleanup()

        Me.Editor = Nothing
        _contextMenu = Nothing
        _gotoMenu = Nothing

    End Sub

    ''' <summary>
    ''' Data holder describing a code location and what to do there. GoToCodeTab passes it, with a
    ''' source file path, to codeTelescopeUserControl.InsertOrEditCode.
    ''' </summary>
    Friend Class GotoItem
        Friend customizationType As GotoItemType
        Friend ClassName As String
        Friend MethodName As String
        Friend ItemAction As GotoItemAction
        Friend ItemName As String
        Friend ItemType As String
        Friend Sub New( _
            ByVal vcustomizationType As GotoItemType, _
            ByVal vClassName As String, _
            ByVal vMethodName As String, _
            ByVal vItemAction As GotoItemAction, _
            ByVal vItemName As String, _
            ByVal vItemType As String)
            customizationType = vcustomizationType
            ClassName = vClassName
            MethodName = vMethodName
            ItemAction = vItemAction
            ItemName = vItemName
            ItemType = vItemType
        End Sub
    End Class

    ''' <summary>
    ''' Replaced by a new MenuStrip each time UpdateGotoMenu gets past its build check; Cleanup sets
    ''' it to Nothing.
    ''' </summary>
    Private _gotoMenu As MenuStrip

    ''' <summary>
    ''' Decides whether the goto menu can be shown for the editor's current selection. When the page
    ''' is not built, it shows a warning box and returns False. Otherwise it derives table and row
    ''' control names from the selected record panel and scans the binding's compositors in up to
    ''' three passes, each of which resets the flag. After the scans the result is set to True, so
    ''' False comes only from an unbuilt page or an exception.
    ''' </summary>
    Friend Function UpdateGotoMenu() As Boolean
        ' _editor must be set here. This call sits outside the Try, so a missing editor raises to
        ' the caller instead of yielding False.
        If Not IsPageBuilt(_editor.FullFilePath) Then
            MessageBox.Show("This information is not available until the application is built.", _
                            "Application Not Built", _
                            MessageBoxButtons.OK, MessageBoxIcon.Warning, _
                            MessageBoxDefaultButton.Button2)
            Return False
        End If

        Dim updatedContextMenu As Boolean = False

        Try

            Dim addedItem As Boolean = False
            Dim showGotoMenuStrip As Boolean = False

            ' A new MenuStrip replaces any earlier one on each call. The images are loaded only
            ' once, because LoadGotoMenuImages checks whether its list already exists.
            _gotoMenu = New MenuStrip
            LoadGotoMenuImages()

            Dim sBindingTargetName As String = _editor.ComponentBinding.GetSelfAttribute("Name", Nothing)
            ' The most recent selection must have a RecordPanel. If it does not, the exception is
            ' caught below and the function returns False.
            Dim sRecordPanelName As String = _editor.MostRecentlySelectedItem(False).RecordPanel.Name
            Dim sTableControlName As String = ""
            Dim sRowName As String = ""
            ' For a record panel, the row name is the panel name. For a table panel, the row name
            ' is the table name plus "Row", e.g. "OrdersTable" gives "OrdersTableRow". A
            ' placeholder panel sets the names to Nothing, and any other tag leaves both empty;
            ' either way the matching scan below is skipped.
            Select Case _editor.MostRecentlySelectedItem(False).RecordPanel.Item.TagName
                Case "GEN:RECORD"
                    sRowName = _editor.MostRecentlySelectedItem(False).RecordPanel.Name
                    If _editor.MostRecentlySelectedItem(False).RecordPanel.IsPlaceHolder Then
                        sRowName = Nothing
                    End If
                Case "GEN:TABLE"
                    sTableControlName = _editor.MostRecentlySelectedItem(False).RecordPanel.Name
                    sRowName = sTableControlName & "Row"
                    If _editor.MostRecentlySelectedItem(False).RecordPanel.IsPlaceHolder Then
                        sTableControlName = Nothing
                        sRowName = Nothing
                    End If
            End Select

            Dim compositor As ComponentAttributeGroup
            Dim compositorName As String
            Dim compositorType As String
            Dim sInsideRowName As String
            Dim compositorInsideRowType As String

            ' Handle Goto Code first

            Dim popupMenu As ToolStripDropDown = Nothing

            ' Assume that the presence of a method is determined by the presence of at least one button
            ' Search for all the compositors with Type="Button" and Type="ImageButton"

            updatedContextMenu = False
            ' First pass: compositors that have a Type but no InsideControl count here, and a
            ' Button or ImageButton among them sets the flag.
            For Each compositor In _editor.ComponentBinding.GetCompositors("")
                ' Don't consider ancestry, all we want to know is if ANY one has one of those
                compositorName = compositor.GetAttribute("Name", Nothing)
                If Not IsNothing(compositorName) AndAlso _
                   compositorName.Length > 0 Then
                    If compositor.IsAttributePresent("Type") _
                       AndAlso Not compositor.IsAttributePresent("InsideControl") Then
                        ' This is on the form (base form)
                        compositorType = compositor.GetAttribute("Type", Nothing)
                        Select Case compositorType
                            Case "Button", "ImageButton"
                                If Not updatedContextMenu Then
                                    updatedContextMenu = True
                                End If
                            Case Else
                                ' Do Nothing
                        End Select
                    End If
                End If
            Next

            ' We only need to search on compositors for the table control if we are dealing with a Table

            If Not IsNothing(sTableControlName) AndAlso sTableControlName.Length > 0 Then
                Dim sBaseTCControlClassName As String = GetBaseControlClassName(sTableControlName)

                ' Assume that the presence of a method is determined by the presence of at least one button
                ' Search for all the compositors with Type="Button" and Type="ImageButton"
                updatedContextMenu = False
                ' Table pass: a compositor counts only when its InsideControl equals the table
                ' name, compared case-insensitively through InvariantUCase. Button, ImageButton
                ' and FieldFilter set the flag; CategoryFilter and DateFilter do not.
                For Each compositor In _editor.ComponentBinding.GetCompositors("")
                    sInsideRowName = compositor.GetAttribute("Name", Nothing)
                    ' Don't consider ancestry, all we want to know is if ANY one has one of those
                    If Not IsNothing(sInsideRowName) AndAlso _
                       sInsideRowName.Length > 0 Then
                        If compositor.IsAttributePresent("Type") _
                           AndAlso compositor.IsAttributePresent("InsideControl") _
                           AndAlso InvariantUCase(compositor.GetAttribute("InsideControl", Nothing)).Equals(InvariantUCase(sTableControlName)) Then
                            ' A missing InsideItemTemplate attribute is treated the same as
                            ' "false", placing the compositor on the table control itself rather
                            ' than in the item template.
                            If Not compositor.IsAttributePresent("InsideItemTemplate") _
                                OrElse InvariantUCase(compositor.GetAttribute("InsideItemTemplate", Nothing)).Equals(InvariantUCase("false")) Then

                                ' This is a compositor inside the TC control
                                compositorInsideRowType = compositor.GetAttribute("Type", Nothing)
                                Select Case compositorInsideRowType
                                    Case "Button", "ImageButton"
                                        If Not updatedContextMenu Then
                                            updatedContextMenu = True
                                        End If
                                    Case "FieldFilter"
                                        If Not updatedContextMenu Then
                                            updatedContextMenu = True
                                        End If
                                    Case "CategoryFilter"
                                    Case "DateFilter"
                                    Case Else
                                        ' Do Nothing

                                End Select
                            End If
                        End If
                    End If
                Next
            End If

            If Not IsNothing(sRowName) AndAlso sRowName.Length > 0 Then
                Dim sBaseRowControlClassName As String = GetBaseControlClassName(sRowName)

                ' Assume that the presence of a method is determined by the presence of at least one button or field
                ' Search for all the Buttons and ImageButtons that have InsideControl = sRowName
                updatedContextMenu = False

                ' Row pass: the flag is reset and then set by a Button or ImageButton inside the
                ' row that is marked InsideItemTemplate true. The second check below also sets it
                ' for a Button, ImageButton, or drop-down FieldValue inside the row.
                For Each compositor In _editor.ComponentBinding.GetCompositors("")
                    sInsideRowName = compositor.GetAttribute("Name", Nothing)
                    ' Don't consider ancestry, all we want to know is if ANY one has one of those
                    If Not IsNothing(sInsideRowName) AndAlso _
                       sInsideRowName.Length > 0 Then
                        ' Boolean.TrueString is "True". Comparing upper-cased values makes "true",
                        ' "TRUE" and "True" all match.
                        If compositor.IsAttributePresent("Type") AndAlso _
                           compositor.IsAttributePresent("InsideControl") AndAlso _
                           InvariantUCase(compositor.GetAttribute("InsideControl", Nothing)).Equals(InvariantUCase(sRowName)) AndAlso _
                           compositor.IsAttributePresent("InsideItemTemplate") AndAlso _
                           InvariantUCase(compositor.GetAttribute("InsideItemTemplate", Nothing)).Equals(InvariantUCase(Boolean.TrueString)) Then
                            compositorInsideRowType = compositor.GetAttribute("Type", Nothing)
                            Select Case compositorInsideRowType
                                Case "Button", "ImageButton"
                                    If Not updatedContextMenu Then
                                        updatedContextMenu = True
                                    End If
                                Case "FieldValue"

                            End Select
                        End If
                        ' This second test has no item-template condition, so a button inside the
                        ' row counts here even when InsideItemTemplate is missing or false.
                        If Not IsNothing(sInsideRowName) AndAlso _
                           sInsideRowName.Length > 0 AndAlso _
                           compositor.IsAttributePresent("Type") AndAlso _
                           compositor.IsAttributePresent("InsideControl") AndAlso _
                           InvariantUCase(compositor.GetAttribute("InsideControl", Nothing)).Equals(InvariantUCase(sRowName)) Then
                            ' This is a compositor inside the Row
                            compositorInsideRowType = compositor.GetAttribute("Type", Nothing)
                            Select Case compositorInsideRowType
                                Case "FieldValue"
                                    Dim sFieldDisplayStyle As String = compositor.GetAttribute("FieldDisplayStyle", Nothing)
                                    ' Only drop-down FieldValue compositors count. A FieldValue
                                    ' with another display style, or with no FieldDisplayStyle
                                    ' attribute, leaves the flag unchanged.
                                    If sFieldDisplayStyle = "DropDownList" Then
                                        If Not updatedContextMenu Then
                                            updatedContextMenu = True
                                        End If
                                    End If
                                Case "Button", "ImageButton"
                                    If Not updatedContextMenu Then
                                        updatedContextMenu = True
                                    End If
                                Case Else
                                    ' Do Nothing

                            End Select
                        End If
                    End If
                Next
            End If

            ' Whatever the passes concluded, the result is set to True here, so reaching this line
            ' means the menu is offered.
            updatedContextMenu = True
            Return updatedContextMenu
        Catch tempEx As Exception
            ' Any exception during the scans, such as a missing selection, makes the menu
            ' unavailable.
            updatedContextMenu = False
        End Try

        Return updatedContextMenu
    End Function


    Private _gotoImageLst As ImageList
    ''' <summary>
    ''' Loads the four goto images into _gotoImageLst in the order edit, view, insert, docs, so
    ''' indexes 0 to 2 line up numerically with GotoItemAction Edit, View and Insert. Later calls do
    ''' nothing because the list already exists.
    ''' </summary>
    Private Sub LoadGotoMenuImages()
        If IsNothing(_gotoImageLst) Then
            Dim iCodeEdit As Image = LoadImageResource("Code_Edit.gif")
            Dim iCodeView As Image = LoadImageResource("Code_View.gif")
            Dim iCodeInsert As Image = LoadImageResource("Code_Insert.gif")
            Dim iDocs As Image = LoadImageResource("text_code.gif")
            _gotoImageLst = New ImageList
            _gotoImageLst.Images.Add(iCodeEdit)
            _gotoImageLst.Images.Add(iCodeView)
            _gotoImageLst.Images.Add(iCodeInsert)
            _gotoImageLst.Images.Add(iDocs)
        End If
    End Sub

    ''' <summary>
    ''' Switches the current cursor to the wait cursor. CursorNotBusy restores the Default cursor
    ''' held in _currentStatusOfCursor, not the cursor that was current before this call.
    ''' </summary>
    Private Sub CursorBusy()
        Dim tempCursor As Cursor
        tempCursor = System.Windows.Forms.Cursor.Current
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
    End Sub

    Private _currentStatusOfCursor As Cursor = Cursors.Default
    Private Sub CursorNotBusy()
        System.Windows.Forms.Cursor.Current = _currentStatusOfCursor
    End Sub

    ''' <summary>
    ''' Maps a page's layout file to its source file and asks the code view to insert or edit the
    ''' code described by item. Returns False without calling it when the layout file does not
    ''' exist; otherwise it returns whatever InsertOrEditCode returns.
    ''' </summary>
    Private Function GoToCodeTab(ByVal layoutFilePath As String, ByVal item As GotoItem) As Boolean
        If File.Exists(layoutFilePath) Then
            Dim sourceFilePath As String = GetSourceFilePathFromLayoutPath(layoutFilePath)
            Return codeTelescopeUserControl.InsertOrEditCode(sourceFilePath, item)
        End If

        Return False
    End Function

    Private _contextMenu As ContextMenuStrip
    Private _contextMenuType As ContextMenuType
    ''' <summary>
    ''' None drops the menu, and the three preview types all go through CreatePreviewContextMenu, so
    ''' they share one ContextMenuStrip. The type is recorded afterwards in every case. For a value
    ''' outside the enum, the current menu is kept.
    ''' </summary>
    Friend Sub SetContextMenu(ByVal menuType As ContextMenuType)
        Select Case menuType
            Case ContextMenuType.None
                _contextMenu = Nothing

            Case ContextMenuType.PagePreview
                CreatePreviewContextMenu()
            Case ContextMenuType.MenuPreview
                CreatePreviewContextMenu()
            Case ContextMenuType.StartPagePreview
                CreatePreviewContextMenu()
            Case Else
        End Select

        _contextMenuType = menuType

    End Sub


#Region "Context Menu Preview"

    ''' <summary>
    ''' Single preview menu shared by all preview context types; CreatePreviewContextMenu creates
    ''' it.
    ''' </summary>
    Friend WithEvents ctxMenuPreview As ContextMenuStrip = Nothing

    Friend imgFieldProperties As Image
    Friend imgEditHTML As Image
    Friend imgNewTable, imgNewRow, imgNewColumn, imgNewRecordPanel, imgNewTablePanel As Image
    Friend imgDelete As Image
    Friend imgMoveUp, imgMoveDown As Image
    Friend imgMoveLeft, imgMoveRight As Image
    Friend imgAlignLeft, imgAlignCenter, imgAlignRight As Image

    Private _ctxMenuPreviewCreated As Boolean = False
    Private _ctxMenuPreviewImages As ImageList = Nothing
    ''' <summary>
    ''' Loads the preview menu images into fields and then into a new ImageList, where an image's
    ''' index is its Add position. Field properties is 0, the four moves are 1 to 4, delete is 5,
    ''' new record panel 6, new table panel 7, new row 8, new column 9, new table 10, edit HTML 11,
    ''' and the three alignments 12 to 14. Inserting an image earlier in the list would shift every
    ''' later index.
    ''' </summary>
    Private Sub LoadImages()

        imgFieldProperties = LoadImageResource("toolbar_pageproperties.gif")
        imgEditHTML = LoadImageResource("form_blue.png")
        imgMoveUp = LoadImageResource("arrow_up_blue.png")
        imgMoveDown = LoadImageResource("arrow_down_blue.png")
        imgMoveLeft = LoadImageResource("arrow_left_blue.png")
        imgMoveRight = LoadImageResource("arrow_right_blue.png")
        imgDelete = LoadImageResource("icon_delete.gif")
        imgNewRecordPanel = LoadImageResource("recordpanel.gif")
        imgNewTablePanel = LoadImageResource("table.png")
        imgNewRow = LoadImageResource("row_add.png")
        imgNewColumn = LoadImageResource("column_add.png")
        imgNewTable = LoadImageResource("table_add.png")
        imgAlignLeft = LoadImageResource("AlignLeft.gif")
        imgAlignCenter = LoadImageResource("AlignCenter.gif")
        imgAlignRight = LoadImageResource("AlignRight.gif")

        _ctxMenuPreviewImages = New ImageList
        _ctxMenuPreviewImages.Images.Add(imgFieldProperties)
        _ctxMenuPreviewImages.Images.Add(imgMoveUp)
        _ctxMenuPreviewImages.Images.Add(imgMoveDown)
        _ctxMenuPreviewImages.Images.Add(imgMoveLeft)
        _ctxMenuPreviewImages.Images.Add(imgMoveRight)
        _ctxMenuPreviewImages.Images.Add(imgDelete)
        _ctxMenuPreviewImages.Images.Add(imgNewRecordPanel)
        _ctxMenuPreviewImages.Images.Add(imgNewTablePanel)
        _ctxMenuPreviewImages.Images.Add(imgNewRow)
        _ctxMenuPreviewImages.Images.Add(imgNewColumn)
        _ctxMenuPreviewImages.Images.Add(imgNewTable)
        _ctxMenuPreviewImages.Images.Add(imgEditHTML)

        _ctxMenuPreviewImages.Images.Add(imgAlignLeft)
        _ctxMenuPreviewImages.Images.Add(imgAlignCenter)
        _ctxMenuPreviewImages.Images.Add(imgAlignRight)

    End Sub

    ''' <summary>
    ''' While _ctxMenuPreviewCreated is False, the images are loaded and a new menu is created. In
    ''' either case _contextMenu then points at ctxMenuPreview.
    ''' </summary>
    Private Sub CreatePreviewContextMenu()
        If Not _ctxMenuPreviewCreated Then
            LoadImages()


            ctxMenuPreview = New ContextMenuStrip

        End If
        _contextMenu = ctxMenuPreview
    End Sub

#End Region


    ''' <summary>
    ''' Deletes files matching pattern in the application directory, logging each failed deletion as
    ''' a warning and carrying on with the rest. Only for the older preview pattern does it also
    ''' sweep subfolders and the GetApplicationPath folder. Any other error, such as a folder that
    ''' cannot be listed, is logged as an error and ends the sweep.
    ''' </summary>
    Private Shared Sub CleanupFiles( _
        ByVal pattern As String)

        Try
            Dim folderPath As String = GetApplicationDirectory()
            If Directory.Exists(folderPath) Then
                Dim filePaths() As String
                Dim filePath As String
                filePaths = Directory.GetFiles(folderPath, pattern)
                For Each filePath In filePaths
                    Try
                        DeleteFileConditionally(filePath, False, False)
                    Catch deleteEx As Exception
                        LogException(deleteEx, "file deletion1", _
                                   "HTMLEditor.CleanupFiles", _
                                   EventLogEntryType.Warning)
                    End Try
                Next
                ' Subfolders are searched one level deep only, because GetDirectories without
                ' options lists only the top-level folders.
                If pattern = LANRODEXPreviewPatternPre20 Then
                    ' Processing for Pre20 Stuff only
                    Dim dirs() As String = Directory.GetDirectories(folderPath)
                    Dim dir As String = ""
                    For Each dir In dirs
                        filePaths = Directory.GetFiles(dir, pattern)
                        For Each filePath In filePaths
                            Try
                                DeleteFileConditionally(filePath, False, False)
                            Catch deleteEx As Exception
                                LogException(deleteEx, "file deletion1", _
                                           "HTMLEditor.CleanupFiles", _
                                           EventLogEntryType.Warning)
                            End Try
                        Next
                    Next
                End If
            End If

            If pattern = LANRODEXPreviewPatternPre20 Then
                ' Processing for Pre20 Stuff only
                folderPath = GetApplicationPath("", "", "")
                If Directory.Exists(folderPath) Then
                    Dim filePaths() As String
                    Dim filePath As String
                    filePaths = Directory.GetFiles(folderPath, pattern)
                    For Each filePath In filePaths
                        Try
                            DeleteFileConditionally(filePath, False, False)
                        Catch deleteEx As Exception
                            LogException(deleteEx, "file deletion1", _
                                       "HTMLEditor.CleanupFiles", _
                                       EventLogEntryType.Warning)
                        End Try
                    Next
                End If
            End If

        Catch tempEx As Exception
            LogException(tempEx, "file deletion2", _
                       "HTMLEditor.CleanupFiles", _
                       EventLogEntryType.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Shared, so no control instance is needed. Removes files matching "*.preview.html" from the
    ''' application directory, its direct subfolders and the GetApplicationPath folder.
    ''' </summary>
    Friend Shared Sub CleanupPre20TempFiles()
        Try
            CleanupFiles(WebBrowserControl.LANRODEXPreviewPatternPre20)
        Catch tempEx As Exception
            LogException(tempEx, "", _
                       "HTMLEditor.CleanupPre20TempFiles", _
                       EventLogEntryType.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Removes the preview files of every control, matching LANRODEXPreviewSuffix followed by
    ''' anything and ".html". Because this is not the older pattern, only the application directory
    ''' itself is searched.
    ''' </summary>
    Friend Shared Sub CleanupTempFiles()
        Try
            CleanupFiles(WebBrowserControl.LANRODEXPreviewSuffix & "*.html")
        Catch tempEx As Exception
            LogException(tempEx, "", _
                       "HTMLEditor.CleanupTempFiles", _
                       EventLogEntryType.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Removes only the preview files carrying this control's shared index, and deletes nothing
    ''' while a URL is pending. If it is called before the control has a shared index, the pattern
    ''' uses 0, which NextSharedPrefix never hands out, so no file matches.
    ''' </summary>
    Friend Sub CleanupMyTempFiles()
        Try
            If _unnavigatedURL <> "" Then
            Else
                ' The underscore after the index keeps instances apart. For index 3 the pattern is
                ' "%lanrodex_page_preview%_3_*.html", which does not match files of instance 31
                ' ("…_31_2.html").
                CleanupFiles(WebBrowserControl.LANRODEXPreviewSuffix & _tempSharedFileIndex & "_" & "*.html")
            End If

        Catch tempEx As Exception
            LogException(tempEx, "file deletion3", _
                       "HTMLEditor.CleanupMyTempFiles", _
                       EventLogEntryType.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the pending URL only when no navigation is running. The field is cleared before
    ''' navigating so the same URL is not loaded twice. The browser is called directly, so
    ''' _navigationInProgress is not set and no wait cursor is shown.
    ''' </summary>
    Friend Sub GotoQueuedUpUnnavigationURL()
        If _navigationInProgress Then
        ElseIf _unnavigatedURL <> "" Then
            Dim url As String = _unnavigatedURL
            _unnavigatedURL = ""
            WebBrowser.Navigate(url)
        End If
    End Sub
    ''' <summary>
    ''' Runs when a page finishes loading. When nothing is pending and the loaded URL contains a
    ''' backslash followed by the preview prefix, this control's temp files are passed to cleanup.
    ''' The in-progress flag is then cleared, and any pending URL is loaded through Navigate. Errors
    ''' go to PagePropertiesPageUtils.HandleException.
    ''' </summary>
    Private Sub webBrowser_DocumentComplete( _
        ByVal sender As Object, _
        ByVal e As AxSHDocVw.DWebBrowserEvents2_DocumentCompleteEvent)
        Try
            Dim urlString As String = CStr(e.uRL)
            If _unnavigatedURL = "" Then
                If urlString.IndexOf("\" & LANRODEXPreviewSuffix) >= 0 Then
                    CleanupMyTempFiles()
                End If
            End If
            ' The flag must be cleared before the pending URL is handled; clearing it after the
            ' Navigate call would overwrite the True that Navigate sets for the new load.
            _navigationInProgress = False
            If _unnavigatedURL <> "" Then
                Dim url As String = _unnavigatedURL
                _unnavigatedURL = ""
                Navigate(url)
            End If
        Catch tempEx As Exception
            PagePropertiesPageUtils.HandleException(tempEx)
        End Try

    End Sub


    ''' <summary>
    ''' Loads url in the browser under a wait cursor that the Finally block restores. It first steps
    ''' back in history, then drops any pending URL and marks navigation as in progress. A failed
    ''' navigate is logged and retried once; if the retry also fails, the in-progress flag is
    ''' cleared so the control is not left waiting for a DocumentComplete.
    ''' </summary>
    Friend Sub Navigate(ByVal url As String)
        Dim tempCursor As Cursor = System.Windows.Forms.Cursor.Current
        Try
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            If _webBrowser.Busy Then
            Else
            End If
            Try
                If IsMSHTMLDllPresent Then
                    GoBackImplementation()
                End If
            Catch tempEx As Exception
                '' Ignore
            End Try

            ' Clearing this here means that a direct Navigate call discards any URL that was
            ' pending.
            _unnavigatedURL = ""
            _navigationInProgress = True
            Try
                _webBrowser.Navigate(url)
            Catch navigateEx As Exception
                LogException(navigateEx, "", _
                           "HTMLEditor.Navigate", _
                           EventLogEntryType.Warning)
                ' The three-second pause blocks the calling thread before the single retry.
                System.Threading.Thread.Sleep(3000)
                Try
                    _webBrowser.Navigate(url)
                Catch navigateEx2 As Exception
                    LogException(navigateEx2, "", _
                               "HTMLEditor.Navigate", _
                               EventLogEntryType.Error)

                    ' Make sure that no more navigating is being done on this control
                    _navigationInProgress = False
                End Try
            End Try

        Finally
            System.Windows.Forms.Cursor.Current = tempCursor
        End Try
    End Sub

    ''' <summary>
    ''' Target file and tag for the menus. ShowContextMenu and ShowGotoMenu keep them only when both
    ''' are non-empty; otherwise they reset both to Nothing.
    ''' </summary>
    Private _ctxMenuFileNameTarget As String
    Private _ctxMenuTagNameTarget As String
    ''' <summary>
    ''' With a menu present and a preview type recorded, it focuses this control and then hands
    ''' focus back to the editor, if there is one.
    ''' </summary>
    Friend Sub ShowContextMenu()
        If Not IsNothing(_ctxMenuFileNameTarget) AndAlso Not (_ctxMenuFileNameTarget = "") AndAlso Not IsNothing(_ctxMenuTagNameTarget) AndAlso Not (_ctxMenuTagNameTarget = "") Then
        Else
            _ctxMenuFileNameTarget = Nothing
            _ctxMenuTagNameTarget = Nothing
        End If
        If _contextMenu Is Nothing Then
        Else
            Select Case GetContextMenuType

                Case ContextMenuType.PagePreview, ContextMenuType.MenuPreview, ContextMenuType.StartPagePreview
                    Me.Focus()
                    Dim loc As Point = System.Windows.Forms.Cursor.Position
                    Dim mainInstance As MainForm = MainForm.Instance
                    If Not IsNothing(_editor) Then
                        _editor.RestoreFocus()
                    End If
                Case Else

            End Select
        End If

    End Sub

    ''' <summary>
    ''' Clears both targets and the editor's selection, so ShowContextMenu runs with no targets and
    ''' nothing selected.
    ''' </summary>
    Friend Sub ShowStandardContextMenu()
        _ctxMenuFileNameTarget = Nothing

        _ctxMenuTagNameTarget = Nothing

        If IsNothing(_editor) Then
        Else
            _editor.DeselectAll(True)
        End If

        ShowContextMenu()
    End Sub

    ''' <summary>
    ''' Records the requested goto type and builds the goto menu; focus is handed back to the editor
    ''' only when UpdateGotoMenu succeeds. UpdateGotoMenu reads _editor without a null check, so an
    ''' editor must be set before this is called.
    ''' </summary>
    Friend Sub ShowGotoMenu(ByVal menuType As GotoMenuType)

        If Not IsNothing(_ctxMenuFileNameTarget) AndAlso Not (_ctxMenuFileNameTarget = "") AndAlso Not IsNothing(_ctxMenuTagNameTarget) AndAlso Not (_ctxMenuTagNameTarget = "") Then
        Else
            _ctxMenuFileNameTarget = Nothing
            _ctxMenuTagNameTarget = Nothing
        End If
        _gotoMenuType = menuType

        Me.Focus()

        If UpdateGotoMenu() Then
            Dim loc As Point = System.Windows.Forms.Cursor.Position
            Dim mainInstance As MainForm = MainForm.Instance
            If Not IsNothing(_editor) Then
                _editor.RestoreFocus()
            End If
        Else
        End If


    End Sub

End Class

End Namespace
