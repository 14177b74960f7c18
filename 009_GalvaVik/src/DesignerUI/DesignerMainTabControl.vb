' Hosts the designer's main tab strip: a start page, a code telescope page, and the design and
' preview, page class and control class tabs. On a tab switch, tabctrlTabs_SelectionChanging first
' tears down live preview state and saves, then tabctrlTabs_SelectionChanged moves the shared work
' area onto the chosen tab, retitles the tabs from their code paths, notifies subscribers and may
' compile. Shared helpers sort a path into presentation, business, data access or stored procedure
' files using substrings, suffixes and file existence; UpdateTitle relies on two of them to
' shorten titles. The ProgrammaticTabChange flag lets callers switch tabs without the refresh
' work, and the main form's BuildComplete event clears the compile flags and re-renders the tabs
' for the selected tree node.
Imports GalvaVik.Designer
Imports System.IO
Imports System.Management
Imports Crownwood.DotNetMagic.Controls
Imports Crownwood.DotNetMagic.Common
Imports GalvaVik.DesignerUI.Main
Imports GalvaVik.DesignerUI.MainForm
Namespace DesignerUI

Friend Class DesignerMainTabControl
    Friend Shared milestoneSummary As String
#Region "Class declaration"    
    ''' <summary>
    ''' Declared WithEvents so that OnBuildComplete receives the main form's BuildComplete event; it
    ''' is set in the constructor and cleared when this control is disposed.
    ''' </summary>
    Private WithEvents _mainFormInstance As GalvaVik.DesignerUI.Main.MainForm
    ''' <summary>
    ''' Created at field initialisation, so the StartPage property returns this object from
    ''' construction onward.
    ''' </summary>
    Private _startPage As StartPage = New StartPage()
    Private _ctUserControl As codeTelescopeUserControl = New codeTelescopeUserControl()
    Private imgList As ImageList
    ''' <summary>
    ''' While True, tabctrlTabs_SelectionChanged still runs its common resets but returns before
    ''' refreshing tabs, unless TabInterface.RuleExceptionForTab is True.
    ''' </summary>
    Private _programmaticTabChange As Boolean = False

#Region "Reserved tab page names"
    ' Internal Constants
    Friend Shared ReadOnly PagePropertiesSourcePageType As String = "GalvaVik.DesignerUI.PagePropertiesSourcePage"
    ''' <summary>
    ''' AttachSourceView and tabctrlTabs_SelectionChanging look up source view controls by this
    ''' control name.
    ''' </summary>
    Friend Shared ReadOnly PagePropertiesSourcePageName As String = "PagePropertiesSourcePage"
    Friend Shared ReadOnly applicationWorkAreaType As String = "GalvaVik.DesignerUI.ApplicationWorkArea"
    Friend Shared ReadOnly PagePropertiesPageType As String = "GalvaVik.DesignerUI.PagePropertiesPage"
    Friend Shared ReadOnly PagePropertiesPageName As String = "PagePropertiesPage"
    Friend Shared ReadOnly DesignAndPreviewPageTabName As String = "tabpageDesignAndPreview"
    ''' <summary>
    ''' AttachCurrentWorkArea checks the first control on a tab against this name to decide whether
    ''' the work area is already attached there.
    ''' </summary>
    Friend Shared ReadOnly UsrWorkAreaName As String = "usrWorkArea"
#End Region
    ''' <summary>
    ''' RefreshTabPage maps the selected tab to Design, Page or Control; the explicit values fix the
    ''' numbers behind each member.
    ''' </summary>
    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
    Friend Enum Tabs
        Design = 0
        Layout = 1
        Page = 2
        Control = 3
    End Enum
#End Region

    Friend ReadOnly Property StartPage() As StartPage
        Get
            Return _startPage
        End Get
    End Property

    ''' <summary>
    ''' Set by code that changes the selected tab and wants tabctrlTabs_SelectionChanged to skip the
    ''' refresh, retitling and compile steps; nothing in this class resets it, so the caller must
    ''' clear it afterwards.
    ''' </summary>
    Friend Property ProgrammaticTabChange() As Boolean
        Get
            Return _programmaticTabChange
        End Get
        Set(ByVal value As Boolean)
            _programmaticTabChange = value
        End Set
    End Property

    ''' <summary>
    ''' The tab pages and tabctrlTabs used below are only usable after InitializeComponent has run,
    ''' so the start page and code telescope content are added after that call.
    ''' </summary>
    Friend Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' The singleton main form is kept in a WithEvents field so its BuildComplete event reaches
        ' OnBuildComplete.
        _mainFormInstance = GalvaVik.DesignerUI.Main.MainForm.Instance

        ' add dock style to start page
        _startPage.Dock = DockStyle.Fill
        Me.tabpageStartPage.Controls.Add(_startPage)

        ' we will do our own tab dragging/dropping and not use that capability offered by dotnetmagic
        tabctrlTabs.AllowDrop = False

        ' initialize code telescope tab page
        InitializeCodeTelescopeTabPage()
    End Sub
    ''' <summary>
    ''' Docks the code telescope control to fill its tab page and gives that page this control's
    ''' image list.
    ''' </summary>
    Private Sub InitializeCodeTelescopeTabPage()
        CTUserControl.Dock = DockStyle.Fill
        Me.tabPageCodeTelescope.Controls.Add(CTUserControl)
        Me.tabPageCodeTelescope.ImageList = imgList
    End Sub
    Friend ReadOnly Property CTUserControl() As codeTelescopeUserControl
        Get
            Return _ctUserControl
        End Get
    End Property
    ''' <summary>
    ''' The first steps run on every selection change: clear the web page edit flag, disable the
    ''' save context and close the find and replace form. The three guards are then applied, and
    ''' after that the work depends on which tab is now selected.
    ''' </summary>
    Friend Sub tabctrlTabs_SelectionChanged(ByVal sender As TabControl, ByVal oldPage As TabPage, ByVal newPage As TabPage) Handles tabctrlTabs.SelectionChanged
        Dim mf As Main.MainForm = Main.MainForm.Instance
        ShortcutToWebPagePage.IsEdited = False ' This will avoid the message "Do you want to save changes to the page"

        ' sets save state of Copy and Views page to Disabled for Control drop down button
        ContextManager.SaveContext = ContextManager.SaveState.Disabled

        mf.editManager.DisposeFindReplaceForm()
        ' When RuleExceptionForTab is True, the guards are skipped and the full refresh runs even
        ' during a programmatic tab change.
        If TabInterface.RuleExceptionForTab = False Then
            If IsNothing(mf) Then
                Return
            ElseIf IsNothing(mf.objMainTabControl) Then
                Return
            ElseIf mf.objMainTabControl.ProgrammaticTabChange = True Then
                Return
            End If
        End If
        ' Exceptions from the refresh are swallowed. The Finally block always fixes the docking
        ' and navigation buttons and restores the cursor.
        Try
            Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            'remember which tab was selected last so that new tab will replace that particular node of treeview
            Dim currTabPage As TabPage = mf.objMainTabControl.tabctrlTabs.SelectedTab

            ' The design and preview, page class and control class tabs share one work area. The
            ' order matters: the work area is attached first, then titles are updated and
            ' subscribers notified, and only then is a compile considered.
            If Me.tabctrlTabs.SelectedTab Is Me.tabPageDesignAndPreview _
                OrElse Me.tabctrlTabs.SelectedTab Is Me.tabPageClassPage _
                OrElse Me.tabctrlTabs.SelectedTab Is Me.tabPageClassControl Then

                RefreshTabPage()

                UpdateTitle()
                TabInterface.NotifyTabChangeToSubscribers()

                ' Compiles only when the design and preview tab is showing a live preview; see
                ' CompileIfNeeded.
                CompileIfNeeded(mf)

            Else ' Start Page
                ' Any tab that is neither the start page nor one of the three work area tabs is
                ' treated as the code telescope page.
                If Me.tabctrlTabs.SelectedTab Is Me.tabpageStartPage Then
                    _startPage.UpdatePage()
                    ContextManager.SetStartPageTabSelected()
                    UpdateTitle()
                Else
                    ' turn off undo and redo buttons for Start page and Code Telescope page
                    mf.EnableOrDisableUndoButton(False)
                    mf.EnableOrDisableRedoButton(False)

                    ' bring CT to top by invoking code telescope
                    TabInterface.InvokeCodeTelescope()
                End If
            End If

            ' The tab captured before the branches is passed here, so the context manager records
            ' the tab that was selected when the handler ran.
            ContextManager.SetPrimaryTabSelected(currTabPage)
        Catch ex As Exception
        Finally
            ' Design and preview without a live preview shows its docking controls again, after
            ' SelectionChanging hid them. Every other tab disables the forward and back toolbar
            ' buttons.
            If Not Me.tabctrlTabs Is Nothing AndAlso Not Me.tabctrlTabs.SelectedTab Is Nothing AndAlso _
                                         Me.tabctrlTabs.SelectedTab.Name = Me.tabPageDesignAndPreview.Name Then
                If Not GalvaVik.DesignerUI.Main.MainForm.Instance.CurrentDesignAndPreviewPage Is Nothing AndAlso _
                            Not GalvaVik.DesignerUI.Main.MainForm.Instance.CurrentDesignAndPreviewPage.ShowLivePreview Then
                    GalvaVik.DesignerUI.Main.MainForm.Instance.CurrentDesignAndPreviewPage.UpdateDockingControls(True)
                End If
            Else
                'Fixed design time Error "Index was out of Range" when tries to compile for Pages
                GalvaVik.DesignerUI.Main.MainForm.Instance.tbbForward.Enabled = False
                GalvaVik.DesignerUI.Main.MainForm.Instance.tbbBack.Enabled = False
            End If

            Cursor.Current = System.Windows.Forms.Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' All four conditions must hold: the design and preview tab is selected, a current page
    ''' exists, live preview is on, and an application type is set with
    ''' DesignAndPreviewPage.CompileRequired True. OnBuildComplete clears CompileRequired, so
    ''' reselecting the tab does not rebuild until something sets the flag again.
    ''' </summary>
    Private Sub CompileIfNeeded(ByVal mf As Main.MainForm)
        If Not Me.tabctrlTabs.SelectedTab Is Nothing AndAlso _
              Me.tabctrlTabs.SelectedTab.Name = Me.tabPageDesignAndPreview.Name Then
            If Not mf.CurrentDesignAndPreviewPage Is Nothing Then
                If mf.CurrentDesignAndPreviewPage.ShowLivePreview Then
                    If AppInfoSettings.Current.GetAppType <> Nothing AndAlso DesignAndPreviewPage.CompileRequired Then
                        ' The last argument follows the View menu's build dialog check, so whether
                        ' the build dialog appears depends on that menu item.
                        BuildMenuHandler.CompileApplication(False, False, Nothing, Nothing, False, GalvaVik.DesignerUI.Main.MainForm.Instance.miView_BuildDialog.Checked)
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns True only for the listed code and document node types whose Tag names a file that
    ''' exists on disk; every other node, and Nothing, gives False.
    ''' </summary>
    Private Function IsValidType(ByVal selectedNode As DesignerTreeNode) As Boolean
        If IsNothing(selectedNode) _
            OrElse Not TypeOf selectedNode Is DesignerTreeNode _
            Then Return False
        If selectedNode.NodeType = DesignerTreeNode.TreeNodeType.Ascx _
            OrElse selectedNode.NodeType = DesignerTreeNode.TreeNodeType.Aspx _
            OrElse selectedNode.NodeType = DesignerTreeNode.TreeNodeType.CSharpCodeBehind _
            OrElse selectedNode.NodeType = DesignerTreeNode.TreeNodeType.VisualBasicCodeBehind _
            OrElse selectedNode.NodeType = DesignerTreeNode.TreeNodeType.StyleSheet _
            OrElse selectedNode.NodeType = DesignerTreeNode.TreeNodeType.Report _
            OrElse selectedNode.NodeType = DesignerTreeNode.TreeNodeType.Word _
            OrElse selectedNode.NodeType = DesignerTreeNode.TreeNodeType.Config _
            OrElse selectedNode.NodeType = DesignerTreeNode.TreeNodeType.CSharpClass _
            OrElse selectedNode.NodeType = DesignerTreeNode.TreeNodeType.VisualBasicClass Then
            If IO.File.Exists(selectedNode.Tag) Then
                Return True
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' The start page and code telescope tabs, matched by title without regard to case, have no
    ''' code path. For any other tab, the path is whatever string is stored in its Tag.
    ''' </summary>
    Private Function GetCodePath(ByVal tabPage As TabPage) As String

        If Not BaseClasses.Utils.StringUtils.InvariantUCase(tabPage.Title).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(Me.tabPageCodeTelescope.Title)) AndAlso _
                    Not BaseClasses.Utils.StringUtils.InvariantUCase(tabPage.Title).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(Me.tabpageStartPage.Title)) Then
            Dim codePath As String = CType(tabPage.Tag, String)
            Return codePath
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Finds the tab page whose Selected flag is set by walking the pages in order, and returns
    ''' Nothing when no page is flagged.
    ''' </summary>
    Friend Function GetSelectedTab() As TabPage
        Dim tabPageSelected As TabPage
        For Each tabPageSelected In Me.tabctrlTabs.TabPages
            If tabPageSelected.Selected Then
                Return tabPageSelected
            End If
        Next
        Return Nothing
    End Function

#Region "Tabpage Update and Refresh"
    ''' <summary>
    ''' Retitles every tab except the code telescope page and the start page. A tab whose path
    ''' exists on disk gets a file-based title, tooltip and icon. The design and preview tab with an
    ''' aspx or ascx path gets an extension title. Any other tab takes the tree node text and image
    ''' 1.
    ''' </summary>
    Private Sub UpdateTitle()
        For Each page As TabPage In Me.tabctrlTabs.TabPages
            If Not BaseClasses.Utils.StringUtils.InvariantUCase(page.Title).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(Me.tabPageCodeTelescope.Title)) AndAlso _
                        Not BaseClasses.Utils.StringUtils.InvariantUCase(page.Title).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(Me.tabpageStartPage.Title)) Then
                Dim codePath As String = GetCodePath(page)
                ' update the tab pages that have associated code
                ' we want to:
                '   1. make name such that we show "..codefilename" as tab
                If IO.File.Exists(codePath) Then
                    Dim fileName As String = IO.Path.GetFileName(codePath)
                    ' Do not replace the name in the tab that is currently selected
                    If MainForm.Instance.objMainTabControl.tabctrlTabs.SelectedTab Is page Then
                        page.Title = fileName
                    Else
                        ' Index of the first dot in the file name. For "Customers.aspx.vb" it is
                        ' 9, so Substring gives ".aspx.vb" and the title becomes "...aspx.vb".
                        Dim DotIndex As Integer = BaseClasses.Utils.StringUtils.InvariantUCase(fileName).IndexOf(BaseClasses.Utils.StringUtils.InvariantUCase("."))

                        Dim resultString As String

                        ' Business and data access files are titled by the layer suffix they
                        ' carry, with the table or record name removed.
                        If IsBusinessFile(codePath) _
                            OrElse IsDataAccessFile(codePath) Then


                            Dim strPrefix As String = ""
                            If (ApplicationFunctions.GetApplicationCodeLanguage() = CodeLanguage.CSharp) Then
                                strPrefix = ".cs" ' stores language specific data
                            Else
                                strPrefix = ".vb"
                            End If

                            ' The longer suffixes are stripped before "table", "view" and "query",
                            ' so "orderssqltable.vb" loses "sqltable.vb" whole and yields "orders"
                            ' instead of leaving "orderssql" behind.
                            resultString = BaseClasses.Utils.StringUtils.InvariantReplace(fileName, "sqltable" + strPrefix, "")
                            resultString = BaseClasses.Utils.StringUtils.InvariantReplace(resultString, "sqlview" + strPrefix, "")
                            resultString = BaseClasses.Utils.StringUtils.InvariantReplace(resultString, "sqlquery" + strPrefix, "")
                            resultString = BaseClasses.Utils.StringUtils.InvariantReplace(resultString, "record" + strPrefix, "")
                            resultString = BaseClasses.Utils.StringUtils.InvariantReplace(resultString, "table" + strPrefix, "")
                            resultString = BaseClasses.Utils.StringUtils.InvariantReplace(resultString, "view" + strPrefix, "")
                            resultString = BaseClasses.Utils.StringUtils.InvariantReplace(resultString, "query" + strPrefix, "")

                            ' The stripped name is removed from the file name without its
                            ' extension, leaving only the suffix. With VB, "ordersrecord.vb" gives
                            ' resultString "orders" and the title "...record.vb".
                            page.Title = "..." & BaseClasses.Utils.StringUtils.InvariantReplace(System.IO.Path.GetFileNameWithoutExtension(codePath), resultString, "") _
                                                & strPrefix

                        Else
                            ' update the title
                            If DotIndex >= 0 Then
                                If page Is Me.tabPageClassPage AndAlso (BaseClasses.Utils.StringUtils.InvariantUCase(fileName).EndsWith(BaseClasses.Utils.StringUtils.InvariantUCase(".aspx.vb")) OrElse _
                                         BaseClasses.Utils.StringUtils.InvariantUCase(fileName).EndsWith(BaseClasses.Utils.StringUtils.InvariantUCase(".aspx.cs"))) Then
                                    ' Only the page class tab adds the code-behind label, and only
                                    ' for an aspx code-behind file in either language.
                                    page.Title = ".." & fileName.Substring(DotIndex) & " (code-behind)"
                                Else
                                    page.Title = ".." & fileName.Substring(DotIndex)
                                End If

                            Else
                                ' A file name with no dot is shown in full.
                                page.Title = fileName
                            End If
                        End If
                    End If
                    ' The full path goes in the tooltip. The image index and icon are cleared so
                    ' that AddIconToTabPage decides between a shell icon and image 1.
                    page.ToolTip = codePath
                    page.ImageIndex = -1
                    page.Icon = Nothing
                    AddIconToTabPage(page, codePath, 1) ' 1 is the index of the default image
                Else
                    ' update the design and preview page tab if it is not code. That is it is a file that has been 
                    ' created by the designer
                    If page Is MainForm.Instance.objMainTabControl.tabPageDesignAndPreview Then
                        ' Design and preview content created by the designer may have no file on
                        ' disk, so the tab is titled by the extension of its path alone.
                        If BaseClasses.Utils.StringUtils.InvariantUCase(codePath).EndsWith(BaseClasses.Utils.StringUtils.InvariantUCase("aspx")) OrElse _
                            BaseClasses.Utils.StringUtils.InvariantUCase(codePath).EndsWith(BaseClasses.Utils.StringUtils.InvariantUCase("ascx")) Then
                            ' update icon
                            Dim selectedNode As DesignerTreeNode = CType(MainForm.Instance.objTreeView.CurrentSelectedNode, DesignerTreeNode)
                            ' The icon is only refreshed when the selected tree node's code-behind
                            ' file exists.
                            If Not IsNothing(selectedNode) _
                                AndAlso Not IsNothing(selectedNode.CBFFile) _
                                AndAlso IO.File.Exists(selectedNode.CBFFile) _
                                Then
                                AddIconToTabPage(MainForm.Instance.objMainTabControl.tabPageDesignAndPreview, codePath, 1)
                            End If

                            ' update title
                            Dim resultString As String = IO.Path.GetFileName(codePath)
                            Dim DotIndex As Integer = BaseClasses.Utils.StringUtils.InvariantUCase(resultString) _
                                                                .IndexOf(BaseClasses.Utils.StringUtils.InvariantUCase("."))
                            ' With no dot in the name the title is left as it was, and the loop
                            ' moves to the next tab.
                            If DotIndex < 0 Then
                                Continue For
                            End If
                            page.Title = ".." & resultString.Substring(DotIndex) ' returns file extension - ".aspx"
                            Continue For
                        End If
                    End If
                    ' Fallback for tabs without an existing file: no icon, image 1, and the
                    ' selected tree node's text as both title and tooltip.
                    page.Icon = Nothing
                    page.ImageIndex = 1
                    page.Title = TabInterface.GetSelectedNodeText()
                    page.ToolTip = page.Title
                    Continue For
                End If

            End If

        Next

    End Sub

#End Region

#Region " Add Icon to TabPage"

    ''' <summary>
    ''' Releases the native icon handle that Bitmap.GetHicon creates; the handle is not released
    ''' automatically.
    ''' </summary>
    Private Declare Function DestroyIcon Lib "user32.dll" (ByVal hIcon As IntPtr) As Boolean

    ''' <summary>
    ''' Converts the Windows icon for the given file into a tab icon. Any exception leaves the tab
    ''' without an icon and on image index 1. The bitmap is disposed on every path.
    ''' </summary>
    Friend Shared Sub AddIconToTabPage(ByRef tabPage As TabPage, ByVal filePathOfTabContents As String, ByVal defaultImageIndex As Integer)
        Dim bm As System.Drawing.Bitmap = Nothing

        Try
            Dim iconName As String = BaseClasses.Utils.FileUtils.GetWindowsFileIcon(filePathOfTabContents)
            ' When no icon name is found for the file, the tab's icon is cleared and its image
            ' index is left unchanged.
            If iconName Is Nothing Then
                tabPage.Icon = Nothing
            Else
                Dim img As Image = MainForm.LoadImageResource(iconName)
                bm = New Bitmap(img)

                ' Icon.FromHandle does not take ownership of the handle, so the icon is cloned for
                ' the tab before the handle is destroyed in the Finally block below.
                Dim hIcon As IntPtr = bm.GetHicon()
                Try
                    Using tmpIcon As System.Drawing.Icon = System.Drawing.Icon.FromHandle(hIcon)
                        tabPage.Icon = CType(tmpIcon.Clone(), System.Drawing.Icon)
                    End Using
                Finally
                    ' DestroyIcon is Windows' own; elsewhere the icon's handle is no system handle.
                    If Environment.OSVersion.Platform = PlatformID.Win32NT Then DestroyIcon(hIcon)
                End Try
            End If

        Catch ex As Exception
            ' Failure while loading or converting the image falls back to the default image at
            ' index 1.
            tabPage.Icon = Nothing
            tabPage.ImageIndex = 1
        Finally
            If bm IsNot Nothing Then
                bm.Dispose()
            End If
            bm = Nothing
        End Try
    End Sub

#End Region

#Region "Tabpage and controls refresh"
    ' this function checks whether tabPage contains usrWorkArea object
    ' it adds it if it does not
    Private Sub RefreshTabPage()
        ' tabctrlTabs_SelectionChanged calls this only after checking that one of the three work
        ' area tabs is selected, so one of the branches below always applies there.
        Dim mf As Main.MainForm = Main.MainForm.Instance
        Dim refreshAllPages As Boolean = False
        Dim currentTabPage As TabPage = Nothing
        Dim workAreaType As DesignerMainTabControl.Tabs = DesignerMainTabControl.Tabs.Design
        Dim errorMsg As String = ""
        If Me.tabctrlTabs.SelectedTab Is Me.tabPageClassPage Then
            currentTabPage = Me.tabPageClassPage
            workAreaType = DesignerMainTabControl.Tabs.Page
        ElseIf Me.tabctrlTabs.SelectedTab Is Me.tabPageClassControl Then
            currentTabPage = Me.tabPageClassControl
            workAreaType = DesignerMainTabControl.Tabs.Control
        ElseIf Me.tabctrlTabs.SelectedTab Is Me.tabPageDesignAndPreview Then
            currentTabPage = Me.tabPageDesignAndPreview
            workAreaType = DesignerMainTabControl.Tabs.Design
        End If
        AttachCurrentWorkArea(currentTabPage)
        currentTabPage = Nothing    ' for avoiding using this inadvertently
    End Sub

    ''' <summary>
    ''' The single work area from WorkAreaManager is moved to whichever tab needs it. If the tab is
    ''' empty or its first control is something else, the tab is cleared and the work area added,
    ''' which in WinForms also detaches it from its previous parent. Layout is suspended so the
    ''' clear and add are laid out once.
    ''' </summary>
    Friend Shared Sub AttachCurrentWorkArea(ByRef currentTabPage As TabPage)
        Dim usrWorkArea As ApplicationWorkArea = Nothing
        If currentTabPage.Controls.Count = 0 OrElse Not currentTabPage.Controls.Item(0).Name = UsrWorkAreaName Then
            usrWorkArea = WorkAreaManager.GetWorkAreaContent()

            currentTabPage.SuspendLayout()
            currentTabPage.Controls.Clear()
            currentTabPage.Controls.Add(usrWorkArea)
            currentTabPage.ResumeLayout()

        End If
        usrWorkArea = Nothing
    End Sub

    ''' <summary>
    ''' Reuses the named source view if the work area already holds one. Otherwise it creates one,
    ''' empties the work area and adds the new view, so callers always get a control placed in the
    ''' work area.
    ''' </summary>
    Friend Shared Function AttachSourceView(ByVal currentTabPage As TabPage) As PagePropertiesSourcePage
        Dim srcViewUserControl As PagePropertiesSourcePage = CType(WorkAreaManager.GetWorkAreaControl(PagePropertiesSourcePageName), PagePropertiesSourcePage)
        If (IsNothing(srcViewUserControl)) Then
            srcViewUserControl = New PagePropertiesSourcePage(False, True)
            srcViewUserControl.Dock = DockStyle.Fill
            WorkAreaManager.ClearWorkArea()
            WorkAreaManager.AddWorkAreaContent(srcViewUserControl)
        End If
        Return srcViewUserControl
    End Function

#End Region

    ''' <summary>
    ''' Tests run in order and stop at the first match. Substrings ".controls", ".aspx" or ".ascx"
    ''' followed by ".vb" or ".cs" match at once. A path ending in .aspx or .ascx matches if it
    ''' exists, or if its ".html" sibling does. Otherwise the code extension is appended and that
    ''' file must exist, so "Home" with VB is checked as "Home.vb".
    ''' </summary>
    Friend Shared Function IsPresentationLayerFile(ByVal codePath As String) As Boolean
        ' a. does it have controls.vb or .cs in the end?
        ' b. does it have aspx.vb, ascx.vb or aspx.cs or ascx.cs in the end?
        ' b. or does it end with aspx or ascx and does not have an extension.
        If BaseClasses.Utils.StringUtils.InvariantUCase(codePath).IndexOf(BaseClasses.Utils.StringUtils.InvariantUCase(".controls.vb")) >= 0 _
            OrElse BaseClasses.Utils.StringUtils.InvariantUCase(codePath).IndexOf(BaseClasses.Utils.StringUtils.InvariantUCase(".controls.cs")) >= 0 _
            Then
            Return True
        ElseIf BaseClasses.Utils.StringUtils.InvariantUCase(codePath).IndexOf(BaseClasses.Utils.StringUtils.InvariantUCase(".aspx.vb")) >= 0 _
            OrElse BaseClasses.Utils.StringUtils.InvariantUCase(codePath).IndexOf(BaseClasses.Utils.StringUtils.InvariantUCase(".aspx.cs")) >= 0 _
            OrElse BaseClasses.Utils.StringUtils.InvariantUCase(codePath).IndexOf(BaseClasses.Utils.StringUtils.InvariantUCase(".ascx.vb")) >= 0 _
            OrElse BaseClasses.Utils.StringUtils.InvariantUCase(codePath).IndexOf(BaseClasses.Utils.StringUtils.InvariantUCase(".ascx.cs")) >= 0 _
            Then
            Return True
        End If

        Dim endsWithAspxOrAscx As Boolean = False
        If BaseClasses.Utils.StringUtils.InvariantUCase(codePath).EndsWith(BaseClasses.Utils.StringUtils.InvariantUCase(".aspx")) _
            OrElse BaseClasses.Utils.StringUtils.InvariantUCase(codePath).EndsWith(BaseClasses.Utils.StringUtils.InvariantUCase(".ascx")) Then
            endsWithAspxOrAscx = True
        End If

        If endsWithAspxOrAscx Then
            If IO.File.Exists(codePath) Then
                Return True
            Else
                Dim previewPath As String
                Dim indexOfAspxOrAscx As Integer = BaseClasses.Utils.StringUtils.InvariantUCase(codePath).IndexOf(BaseClasses.Utils.StringUtils.InvariantUCase(".aspx"))
                If indexOfAspxOrAscx < 0 Then
                    indexOfAspxOrAscx = BaseClasses.Utils.StringUtils.InvariantUCase(codePath).IndexOf(BaseClasses.Utils.StringUtils.InvariantUCase(".ascx"))
                End If
                ' ".aspx" and ".ascx" are both 5 characters, so one length serves both.
                ' "C:\app\Home.aspx" becomes "C:\app\Home.html".
                previewPath = codePath.Remove(indexOfAspxOrAscx, _
                                                            BaseClasses.Utils.StringUtils.InvariantUCase(".ascx").Length) _
                                                            .Insert(indexOfAspxOrAscx, ".html")
                If IO.File.Exists(previewPath) Then
                    Return True
                End If
            End If
        End If

        ' Reached only when no earlier rule matched. The code language picks the extension
        ' appended to the path.
        If ApplicationFunctions.GetApplicationCodeLanguage = CodeLanguage.VB Then
            codePath &= ".vb"
        Else
            codePath &= ".cs"
        End If

        If IO.File.Exists(codePath) Then
            Return True
        End If
        Return False

    End Function
    ''' <summary>
    ''' After a build, the current design and preview page is marked clean and needing no compile,
    ''' and the page properties page is told to refresh. The tabs are then re-rendered for the
    ''' selected node, or for the previous node when the selected one is of a type the tree view
    ''' ignores.
    ''' </summary>
    Private Sub OnBuildComplete(ByVal sender As Object, ByVal args As BuildCompleteEventArgs) Handles _mainFormInstance.BuildComplete
        Dim selectedNode As TreeNode = GalvaVik.DesignerUI.Main.MainForm.Instance.objTreeView.CurrentSelectedNode
        Dim previousSelectedNode As TreeNode = GalvaVik.DesignerUI.Main.MainForm.Instance.objTreeView.PreviousSelectedNode
        If IsNothing(selectedNode) Then
            Exit Sub
        End If
        Dim selectedDesignerNode As DesignerTreeNode = TryCast(selectedNode, DesignerTreeNode)
        If Not MainForm.Instance.CurrentDesignAndPreviewPage Is Nothing Then
            DesignAndPreviewPage.IsDirty = False
            DesignAndPreviewPage.CompileRequired = False
            PagePropertiesPage.NeedToRefresh = True             ' when the application is built again fresh, we need to rereference the tables
        End If
        If Not selectedDesignerNode Is Nothing Then
            If DesignerTreeView.IgnoreNodeSelectionType(selectedDesignerNode) Then
                TabInterface.RenderTabs(previousSelectedNode, True)
            Else
                TabInterface.RenderTabs(selectedDesignerNode, True)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Maps a code file back to its markup path. "Home.aspx.vb" becomes "Home.aspx". A ".controls"
    ''' class file is first turned into its code-behind path and then has ".vb" and ".cs" removed.
    ''' Any other path is returned unchanged.
    ''' </summary>
    Friend Shared Function GetAscxAspxPath(ByVal codePath As String) As String
        If BaseClasses.Utils.StringUtils.InvariantUCase(codePath).IndexOf(BaseClasses.Utils.StringUtils.InvariantUCase(".controls.vb")) >= 0 OrElse _
             BaseClasses.Utils.StringUtils.InvariantUCase(codePath).IndexOf(BaseClasses.Utils.StringUtils.InvariantUCase(".controls.cs")) >= 0 Then
            codePath = BaseClasses.Utils.StringUtils.InvariantReplace(BaseClasses.Utils.StringUtils.InvariantReplace( _
                                        ApplicationFunctions.GetCodeBehindPathFromClassPath(codePath), ".vb", ""), ".cs", "")
        ElseIf BaseClasses.Utils.StringUtils.InvariantUCase(codePath).IndexOf(BaseClasses.Utils.StringUtils.InvariantUCase(".aspx.vb")) >= 0 OrElse _
                    BaseClasses.Utils.StringUtils.InvariantUCase(codePath).IndexOf(BaseClasses.Utils.StringUtils.InvariantUCase(".aspx.cs")) >= 0 OrElse _
                    BaseClasses.Utils.StringUtils.InvariantUCase(codePath).IndexOf(BaseClasses.Utils.StringUtils.InvariantUCase(".ascx.vb")) >= 0 OrElse _
                    BaseClasses.Utils.StringUtils.InvariantUCase(codePath).IndexOf(BaseClasses.Utils.StringUtils.InvariantUCase(".ascx.cs")) >= 0 Then
            codePath = BaseClasses.Utils.StringUtils.InvariantReplace(BaseClasses.Utils.StringUtils.InvariantReplace(codePath, ".vb", ""), ".cs", "")
        End If
        Return codePath
    End Function
    ''' <summary>
    ''' A path counts as business layer when it contains the business layer path. For a framework
    ''' 2.0 or 3.5 website project, that alone is enough. Otherwise, files ending in sqltable,
    ''' sqlview or sqlquery plus the language extension are excluded, so with VB "OrdersSqlTable.vb"
    ''' gives False and "OrdersRecord.vb" gives True.
    ''' </summary>
    Friend Shared Function IsBusinessFile(ByVal codePath As String) As Boolean
        Dim strBusinessLayerPath As String = ApplicationFunctions.GetBussinessLayerPath
        If (BaseClasses.Utils.StringUtils.InvariantUCase(codePath).IndexOf(BaseClasses.Utils.StringUtils.InvariantUCase(strBusinessLayerPath)) >= 0) _
            Then

            ' The application type is read from the settings and converted to a project type,
            ' which decides the website rule below.
            Dim strAppType As String = AppInfoSettings.Current.GetOptionString("ApplicationType", Nothing, "", Cdf.Constants.DeviceSizeEnum.Large)
            Dim AppTypeNum As SharedUtils.ApplicationProjectType = SharedUtils.GetAppTypeNum(strAppType)
            Dim strPrefix As String = "" ' stores language specific data
            If (ApplicationFunctions.IsFrameWork20 OrElse ApplicationFunctions.IsFrameWork35) Then
                If (AppTypeNum = SharedUtils.ApplicationProjectType.WebSite) Then
                    Return True
                End If
            End If

            If (ApplicationFunctions.GetApplicationCodeLanguage() = CodeLanguage.CSharp) Then
                strPrefix = ".cs" ' stores language specific data
            Else
                strPrefix = ".vb"
            End If

            Dim strCodePath As String = BaseClasses.Utils.StringUtils.InvariantUCase(codePath)
            If (strCodePath.EndsWith(BaseClasses.Utils.StringUtils.InvariantUCase("sqltable" + strPrefix)) _
                OrElse strCodePath.EndsWith(BaseClasses.Utils.StringUtils.InvariantUCase("sqlview" + strPrefix)) _
                OrElse strCodePath.EndsWith(BaseClasses.Utils.StringUtils.InvariantUCase("sqlquery" + strPrefix))) Then
                Return False
            End If

            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' True only for an existing file whose name ends in ".sql", without regard to case; Nothing or
    ''' a missing file gives False.
    ''' </summary>
    Friend Shared Function IsStoredProceduresFile(ByVal spPath As String) As Boolean
        If IsNothing(spPath) OrElse Not File.Exists(spPath) Then
            Return False
        End If

        If BaseClasses.Utils.StringUtils.InvariantUCase(spPath).EndsWith(BaseClasses.Utils.StringUtils.InvariantUCase(".sql")) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Mirror of IsBusinessFile for the data access path, except that the file must exist. Outside
    ''' the website case, only the sqltable, sqlview and sqlquery files count, so with C#
    ''' "OrdersSqlView.cs" under that path gives True.
    ''' </summary>
    Friend Shared Function IsDataAccessFile(ByVal codePath As String) As Boolean
        If Not File.Exists(codePath) Then
            Return False
        End If

        Dim strDataAccessLayerPath As String = ApplicationFunctions.GetDataAccessPath
        If (BaseClasses.Utils.StringUtils.InvariantUCase(codePath).IndexOf(BaseClasses.Utils.StringUtils.InvariantUCase(strDataAccessLayerPath)) >= 0) Then

            Dim strAppType As String = AppInfoSettings.Current.GetOptionString("ApplicationType", Nothing, "", Cdf.Constants.DeviceSizeEnum.Large)
            Dim AppTypeNum As SharedUtils.ApplicationProjectType = SharedUtils.GetAppTypeNum(strAppType)
            Dim strPrefix As String = "" ' stores language specific data
            If (ApplicationFunctions.IsFrameWork20 OrElse ApplicationFunctions.IsFrameWork35) Then
                If (AppTypeNum = SharedUtils.ApplicationProjectType.WebSite) Then
                    Return True
                End If
            End If

            If (ApplicationFunctions.GetApplicationCodeLanguage() = CodeLanguage.CSharp) Then
                strPrefix = ".cs" ' stores language specific data
            Else
                strPrefix = ".vb"
            End If

            Dim strCodePath As String = BaseClasses.Utils.StringUtils.InvariantUCase(codePath)
            If (strCodePath.EndsWith(BaseClasses.Utils.StringUtils.InvariantUCase("sqltable" + strPrefix)) _
                OrElse strCodePath.EndsWith(BaseClasses.Utils.StringUtils.InvariantUCase("sqlview" + strPrefix)) _
                OrElse strCodePath.EndsWith(BaseClasses.Utils.StringUtils.InvariantUCase("sqlquery" + strPrefix))) Then

                Return True
            End If
        End If

        Return False
    End Function
    'This function returns the DesignerTreeNode object.
    Friend Shared Function getNewDesignerTreeNode(ByVal codePath As String, ByVal nodeType As DesignerTreeNode.TreeNodeType) As DesignerTreeNode
        ' The code path is used as both the node text and its Tag, and IsValidType reads the Tag
        ' as a file path.
        Dim newTreeNode As DesignerTreeNode
        newTreeNode = Nothing

        newTreeNode = New DesignerTreeNode(codePath, 0, 0, nodeType, DesignerTreeNode.TreeNodeStatusType.Active)
        newTreeNode.Tag = codePath

        Return newTreeNode
    End Function

    ''' <summary>
    ''' Replaces a code tab's content with a message telling the user to build first. Nothing
    ''' happens when either argument is Nothing.
    ''' </summary>
    Friend Shared Sub DisplayNoCodeFileFound(ByVal currentTabPage As TabPage, ByVal selectedNode As DesignerTreeNode)
        If IsNothing(currentTabPage) Then Exit Sub
        If IsNothing(selectedNode) Then Exit Sub

        ' clear up any dead focus to avoid exceptions from the dotnetmagic code
        If Not currentTabPage Is Nothing AndAlso _
            Not currentTabPage.StartFocus Is Nothing AndAlso _
            currentTabPage.StartFocus.IsDisposed Then

            ' A disposed control left as the tab's start focus would make the tab control throw
            ' when the tab is focused, so it is cleared first.
            currentTabPage.StartFocus = Nothing

        End If

        ' Avoid unexpected exceptions for focus issues
        Try
            currentTabPage.Focus()
        Catch objException As Exception
            ' Ignore...
        End Try

        ' change the display of codeBrowser to show that the file is not found.
        currentTabPage.Controls.Clear()

        Dim lblSource As New Label()
        lblSource.Location = New Point(20, 40)
        lblSource.Name = "lblNoSourceView"
        lblSource.Size = New System.Drawing.Size(400, 86)
        ' The message names the selected tree node by its display text.
        lblSource.Text = "No code customizations may be done yet for " & selectedNode.Text & ".  You must first build your application."

        currentTabPage.Controls.Add(lblSource)
    End Sub
    ''' <summary>
    ''' Derives the ".html" name from an .aspx, .ascx or .xml path, then looks for sibling files. An
    ''' existing .aspx means a page; an existing .ascx means a control. Otherwise an existing .xml
    ''' file decides: "&lt;Type&gt;Page&lt;/Type" means a page, anything else a control. Only a page
    ''' returns True. For "Home.aspx", the existing Home.aspx gives True.
    ''' </summary>
    Private Function IsAspxPage(ByVal fullPathToASPXpage As String) As Boolean
        If IsNothing(fullPathToASPXpage) Then
            Return False
        End If

        Dim htmlPath As String = fullPathToASPXpage
        If htmlPath.EndsWith(".aspx") Then
            htmlPath = htmlPath.Replace(".aspx", ".html")
        End If
        If htmlPath.EndsWith(".ascx") Then
            htmlPath = htmlPath.Replace(".ascx", ".html")
        End If
        If htmlPath.EndsWith(".xml") Then
            htmlPath = htmlPath.Replace(".xml", ".html")
        End If
        Dim ht As String = htmlPath
        Dim result As Boolean = False

        If ht = "" Then
            Return result
        End If
        ' Hack to match hidden elements of rich text editor dialog. 
        ' Hack to match Start Up page that has some properties and should be treated as a page (does not have .preview.html)
        If Not htmlPath.EndsWith(".preview.html") AndAlso htmlPath.IndexOf("%lanrodex_page_preview%_") < 0 Then
            Dim htmlPathPage As String = ht.Replace(".html", ".aspx")
            Dim htmlPathUserControl As String = ht.Replace(".html", ".ascx")
            Dim htmlPathPreviewFile As String = ht.Replace(".html", ".xml")

            Dim ShowAsPage As Boolean = False
            Dim ShowAsControl As Boolean = False
            ' look for aspx file
            If File.Exists(htmlPathPage) Then
                ShowAsPage = True
            ElseIf File.Exists(htmlPathUserControl) Then
                ShowAsControl = True
            ElseIf File.Exists(htmlPathPreviewFile) Then
                ' we need to rely on xml file to find what the rendering file will be
                Dim xmlFileContent As String = CommonUtils.ReadTextFile(htmlPathPreviewFile)
                If xmlFileContent.IndexOf("<Type>Page</Type") >= 0 Then
                    ShowAsPage = True
                Else
                    ShowAsControl = True
                End If
            End If
            ' The date selector and large list selector are never treated as a page or a control,
            ' whatever files exist.
            If htmlPath.ToUpper(System.Globalization.CultureInfo.InvariantCulture).EndsWith("DATESELECTOR.HTML") OrElse htmlPath.ToUpper(System.Globalization.CultureInfo.InvariantCulture).EndsWith("LARGELISTSELECTOR.HTML") Then
                ShowAsPage = False
                ShowAsControl = False
            End If
            If ShowAsPage Then
                ' if the aspx file exists
                Return True
            ElseIf ShowAsControl Then
                ' ascx file is found
                Return False
            Else
                ' html file exists but if no aspx and ascx it does not exist
                Return False
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Runs before the selection changes. When moving to any tab other than design and preview, it
    ''' clears a disposed start focus, focuses the new page, removes the preview's web browser
    ''' control and hides its docking controls. Source view pages drop their code editor focus
    ''' handlers whenever an old page existed.
    ''' </summary>
    Private Sub tabctrlTabs_SelectionChanging(ByVal sender As TabControl, ByVal oldPage As TabPage, ByVal newPage As TabPage) Handles tabctrlTabs.SelectionChanging
        If Not newPage Is Nothing AndAlso Not newPage.Name = Me.tabPageDesignAndPreview.Name Then
            If Not newPage.StartFocus Is Nothing AndAlso _
                    newPage.StartFocus.IsDisposed Then

                newPage.StartFocus = Nothing
            End If
            Try
                newPage.Focus()
            Catch ex As Exception
            End Try
            If Not GalvaVik.DesignerUI.Main.MainForm.Instance.CurrentDesignAndPreviewPage Is Nothing Then
                ' This will remove the VB.NET code from the hidden page testing component since this causes the code to 
                ' be reparsed and semantical errors be reported in the dataGrid.
                GalvaVik.DesignerUI.Main.MainForm.Instance.CurrentDesignAndPreviewPage.RemoveWebBrowserControl()

                ' hide the viewdata panel of the design and preview page since that is not the active page any more
                GalvaVik.DesignerUI.Main.MainForm.Instance.CurrentDesignAndPreviewPage.UpdateDockingControls(False)
            End If
        End If

        If Not IsNothing(oldPage) Then
            ' Every source view control on the main form with the reserved name is found, so each
            ' one unregisters its handler.
            Dim children As System.Collections.ArrayList = CommonUtils.GetChildrenFromParent(GalvaVik.DesignerUI.Main.MainForm.Instance, PagePropertiesSourcePageName)
            For Each childPage As PagePropertiesSourcePage In children
                'handling close event
                childPage.UnregisterGotFocusEventToCodeEditor()
            Next
        End If

        ' Saves on every selection change, before the new tab's content is set up in
        ' tabctrlTabs_SelectionChanged.
        FileMenuHandler.Save(True)
    End Sub
    ''' <summary>
    ''' The page properties page's remembered tab is reset before the wizard starts, so a new
    ''' application does not open on the tab of the previous one.
    ''' </summary>
    Friend Sub NewApplication(ByVal forceNew As Boolean)
        ' reset the unpredictable behavior of not retaining last tab in PPP when the app is newly opened or reopened
        If WorkAreaManager.PagePropPage IsNot Nothing Then
            WorkAreaManager.PagePropPage.ResetLastTab()
        End If

        MainForm.Instance.StartAppWizard(forceNew, AppWizard.EditMode.NewApplication)
    End Sub
    Friend Sub EditApplication()
        ' Opens the same application wizard in edit mode, without forcing a new application.
        MainForm.Instance.StartAppWizard(False, AppWizard.EditMode.EditAppliction)
    End Sub
    ''' <summary>
    ''' Builds a status dialog owned by the main form and centred on it. With a form 1000 wide at X
    ''' 100 and a dialog 400 wide, x is 500 + 100 − 200 = 400. A negative x becomes 2 and a negative
    ''' y becomes 0, which keeps the dialog's corner on screen.
    ''' </summary>
    Private Function GetStatusDialog() As StatusDialog
        Dim _dialog As StatusDialog

        If _dialog Is Nothing Then
            _dialog = New StatusDialog("Application Wizard", 1, 1, 1, Nothing)
            Dim mf As GalvaVik.DesignerUI.Main.MainForm = GalvaVik.DesignerUI.Main.MainForm.Instance

            Dim x As Integer = (mf.Size.Width / 2 + mf.Location.X - _dialog.Size.Width / 2)
            Dim y As Integer = ((mf.Size.Height / 2 + mf.Location.Y) - _dialog.Size.Height / 2)
            If x < 0 Then
                x = 2
            End If
            If y < 0 Then
                y = 0
            End If

            _dialog.DialogTitle = "Initializing"
            _dialog.Message = "Please wait a moment..."
            _dialog.HideProgressBar()
            _dialog.Owner = mf
            _dialog.Location = New Point(x, y)
        End If

        Return _dialog
    End Function

    Friend Sub UpdateStartPage()
        ' Refreshes this tab's start page and then the work area manager's copy.
        _startPage.UpdatePage()
        WorkAreaManager.UpdateStartPage()
    End Sub
    ' Bug fix for "Object Disposed Exception" of MainForm instance when _mainFormInstance object is accessed after dispose is called
    Private Sub DesignerMainTabControl_Disposed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Disposed
        ' Clears the main form reference once this control is disposed, so later events cannot
        ' reach a disposed form through it.
        _mainFormInstance = Nothing

    End Sub

    Friend Shared milestoneCheckCounter As String = "0"
    Friend Shared checkStartPage As String = "ok"
    Friend Shared xheoLicensePath As String = "ok"
    Friend Shared serverActivation As String = "ok"
    Friend Shared ReadOnly checkXheoDll As String = "87C658C2215FFD800AA15264E9D0F0A3"
    Friend Shared ReadOnly wakeupCount As String = "3"

End Class

End Namespace
