Imports GalvaVik.Designer
Imports GalvaVik.DesignerUI.Main
Imports GalvaVik.DesignerUI.PageBuilder
Imports System.IO
Imports Crownwood.DotNetMagic.Controls

Namespace DesignerUI
''' <summary>
''' The designer's primary tabs (MainForm.objMainTabControl): which one is shown, the file each work
''' tab holds (its Tag and ToolTip), and the code tab's editor, where code parsers jump to and
''' insert code.
''' </summary>
Friend Class TabInterface

    Friend Enum PrimaryTabs
        StartPage
        DesignAndPreview
        ClassPage
        ClassControl
        CodeTelescope
    End Enum

    ''' <summary>
    ''' Set while server code (a rule) renders the tabs: a programmatic tab change then still
    ''' refreshes the tab.
    ''' </summary>
    Friend Shared RuleExceptionForTab As Boolean

    Private Shared ReadOnly Property Tabs() As DesignerMainTabControl
        Get
            If MainForm.Instance Is Nothing Then Return Nothing
            Return MainForm.Instance.objMainTabControl
        End Get
    End Property

    Private Shared Function IsSelected(ByVal page As TabPage) As Boolean
        Return Tabs IsNot Nothing AndAlso Tabs.tabctrlTabs.SelectedTab Is page
    End Function

#Region "Which tab is shown"

    ''' <summary>
    ''' True when the design and preview tab is shown; unless tabOnly is set, its work area must
    ''' also hold the page's design and preview.
    ''' </summary>
    Friend Shared Function IsDesignAndPreviewTabSelected(ByVal tabOnly As Boolean) As Boolean
        If Tabs Is Nothing OrElse Not IsSelected(Tabs.tabPageDesignAndPreview) Then Return False
        If tabOnly Then Return True
        Dim page As DesignAndPreviewPage = MainForm.Instance.CurrentDesignAndPreviewPage
        Dim area As Control.ControlCollection = Tabs.usrWorkArea.pnlApplicationWorkArea.Controls
        Return page IsNot Nothing AndAlso area.Count > 0 AndAlso area(0) Is page
    End Function

    Friend Shared Function IsDesignAndPreviewTabSelected2(ByVal tabOnly As Boolean) As Boolean
        Return IsDesignAndPreviewTabSelected(tabOnly)
    End Function

    ''' <summary>True when a tab holding the application work area (design, page or control class) is shown.</summary>
    Friend Shared Function IsApplicationTabSelected() As Boolean
        If Tabs Is Nothing Then Return False
        Return IsSelected(Tabs.tabPageDesignAndPreview) OrElse IsSelected(Tabs.tabPageClassPage) OrElse IsSelected(Tabs.tabPageClassControl)
    End Function

    Friend Shared Function IsStartTabSelected() As Boolean
        Return Tabs IsNot Nothing AndAlso IsSelected(Tabs.tabpageStartPage)
    End Function

    Friend Shared Function IsControlPageSelected() As Boolean
        Return Tabs IsNot Nothing AndAlso IsSelected(Tabs.tabPageClassControl)
    End Function

    Friend Shared Function GetSelectedNodeText() As String
        If MainForm.Instance Is Nothing OrElse MainForm.Instance.objTreeView.CurrentSelectedNode Is Nothing Then Return ""
        Return MainForm.Instance.objTreeView.CurrentSelectedNode.Text
    End Function

    Friend Shared Sub SelectPrimaryTab(ByVal tab As PrimaryTabs)
        If Tabs Is Nothing Then Return
        Dim page As TabPage = Tabs.tabpageStartPage
        Select Case tab
            Case PrimaryTabs.DesignAndPreview
                page = Tabs.tabPageDesignAndPreview
            Case PrimaryTabs.ClassPage
                page = Tabs.tabPageClassPage
            Case PrimaryTabs.ClassControl
                page = Tabs.tabPageClassControl
            Case PrimaryTabs.CodeTelescope
                page = Tabs.tabPageCodeTelescope
        End Select
        ContextManager.SetPrimaryTabSelected(page)
    End Sub

    ''' <summary>Brings the menus and toolbar back in line with the tab shown.</summary>
    Friend Shared Sub UpdateContextManager()
        If Tabs Is Nothing OrElse Tabs.tabctrlTabs.SelectedTab Is Nothing Then Return
        ContextManager.SetPrimaryTabSelected(Tabs.tabctrlTabs.SelectedTab)
    End Sub

    Friend Shared Sub InvokeCodeTelescope()
        Tabs.CTUserControl.SetTelescopeTabSelected()
    End Sub

    ''' <summary>
    ''' The code editors of the newly shown tab listen again for focus (SelectionChanging stopped
    ''' them for the tab left).
    ''' </summary>
    Friend Shared Sub NotifyTabChangeToSubscribers()
        For Each source As PagePropertiesSourcePage In CommonUtils.GetChildrenFromParent(MainForm.Instance, DesignerMainTabControl.PagePropertiesSourcePageName)
            If source.Visible Then source.RegisterGotFocusEventToCodeEditor()
        Next
    End Sub

#End Region

#Region "Rendering the tabs of a node"

    ''' <summary>
    ''' Shows the node in its work tab: a code-behind in the page class tab, a controls class in the
    ''' control class tab, anything else in the design and preview tab. The tab takes the node's
    ''' file (Tag and ToolTip) and name, and the work area the node's content.
    ''' </summary>
    Friend Shared Sub RenderTabs(ByVal node As TreeNode, ByVal forceRefresh As Boolean)
        Dim designerNode As DesignerTreeNode = TryCast(node, DesignerTreeNode)
        If designerNode Is Nothing OrElse Tabs Is Nothing Then Return
        Dim filePath As String = Nothing
        If node.Tag IsNot Nothing Then filePath = node.Tag.ToString()
        Dim page As TabPage = Tabs.tabPageDesignAndPreview
        Select Case designerNode.NodeType
            Case DesignerTreeNode.TreeNodeType.VisualBasicCodeBehind, DesignerTreeNode.TreeNodeType.CSharpCodeBehind
                page = Tabs.tabPageClassPage
            Case DesignerTreeNode.TreeNodeType.VisualBasicClass, DesignerTreeNode.TreeNodeType.CSharpClass
                If filePath IsNot Nothing AndAlso filePath.ToLowerInvariant().Contains(".controls.") Then
                    page = Tabs.tabPageClassControl
                Else
                    page = Tabs.tabPageClassPage
                End If
        End Select
        page.Tag = filePath
        page.ToolTip = filePath
        page.Title = node.Text
        If Not IsSelected(page) Then
            Tabs.ProgrammaticTabChange = True
            Try
                ContextManager.SetPrimaryTabSelected(page)
            Finally
                Tabs.ProgrammaticTabChange = False
            End Try
        End If
        DesignerMainTabControl.AttachCurrentWorkArea(page)
        WorkAreaManager.SetDesignerTreeNodeSelected(designerNode, forceRefresh)
    End Sub

    ''' <summary>
    ''' The work tabs let go of their files (application closed). The design tab keeps its own
    ''' unless removeDesignTab is set.
    ''' </summary>
    Friend Shared Sub RemoveTabs(ByVal removeDesignTab As Boolean)
        If Tabs Is Nothing Then Return
        For Each page As TabPage In New TabPage() {Tabs.tabPageClassPage, Tabs.tabPageClassControl}
            page.Tag = Nothing
            page.ToolTip = Nothing
            page.Title = ""
            page.Controls.Clear()
        Next
        If removeDesignTab Then
            Tabs.tabPageDesignAndPreview.Tag = Nothing
            Tabs.tabPageDesignAndPreview.ToolTip = Nothing
        End If
    End Sub

#End Region

#Region "Code tab"

    ''' <summary>The code view in the work area; Nothing when none is shown.</summary>
    Friend Shared Function GetCurrentSourcePage() As PagePropertiesSourcePage
        If Tabs Is Nothing Then Return Nothing
        Return TryCast(WorkAreaManager.GetWorkAreaControl(DesignerMainTabControl.PagePropertiesSourcePageName), PagePropertiesSourcePage)
    End Function

    ''' <summary>The code-behind of a page tab's file: "Orders.aspx" gives "Orders.aspx.vb" (or .cs).</summary>
    Friend Shared Function getCodePathForPageTabPage(ByVal pagePath As String) As String
        If ApplicationFunctions.GetApplicationCodeLanguage() = System.Management.CodeLanguage.CSharp Then
            Return pagePath & ".cs"
        End If
        Return pagePath & ".vb"
    End Function

    Friend Shared Function NeedLineNumbers() As Boolean
        Return IsApplicationTabSelected() AndAlso GetCurrentSourcePage() IsNot Nothing
    End Function

    Friend Shared Sub ShowLineNumbers(ByVal show As Boolean)
        For Each source As PagePropertiesSourcePage In CommonUtils.GetChildrenFromParent(MainForm.Instance, DesignerMainTabControl.PagePropertiesSourcePageName)
            source.ShowLineNumbers(show)
        Next
    End Sub

    ''' <summary>The code view showing the parser's file, after selecting that file in the tree where needed.</summary>
    Private Shared Function ShowFile(ByVal filePath As String, ByVal reload As Boolean) As PagePropertiesSourcePage
        If filePath Is Nothing OrElse filePath = "" Then Return Nothing
        Dim source As PagePropertiesSourcePage = GetCurrentSourcePage()
        If source IsNot Nothing AndAlso String.Equals(source.SourceFilepath, filePath, StringComparison.OrdinalIgnoreCase) Then
            If reload Then source.RefreshContents()
            Return source
        End If
        If MainForm.Instance.objTreeView.SelectNodeByPath(filePath) Is Nothing Then Return Nothing
        source = GetCurrentSourcePage()
        If source Is Nothing OrElse Not String.Equals(source.SourceFilepath, filePath, StringComparison.OrdinalIgnoreCase) Then Return Nothing
        Return source
    End Function

    ''' <summary>Shows the parser's file in the code tab, the cursor at cursorPosition where given.</summary>
    Friend Shared Function JumpToCode(ByVal parser As CodeParser, ByVal cursorPosition As Integer) As Boolean
        If ShowFile(parser.FilePath, False) Is Nothing Then Return False
        If cursorPosition < 0 Then Return True
        Return SetCursorPosition(parser, cursorPosition, cursorPosition)
    End Function

    ''' <summary>Shows the file again as written to disk, the cursor at insertionPosition.</summary>
    Friend Shared Function JumpToCodeAfterUpdate(ByVal parser As CodeParser, ByVal filePath As String, ByVal insertionPosition As Integer, ByVal scrollPosition As Integer) As Boolean
        If ShowFile(filePath, True) Is Nothing Then Return False
        If insertionPosition < 0 Then Return True
        Return SetCursorPosition(parser, insertionPosition, scrollPosition)
    End Function

    ''' <summary>Scrolls the code view of the parser's file to scrollPosition and puts the cursor at cursorPosition.</summary>
    Friend Shared Function SetCursorPosition(ByVal parser As CodeParser, ByVal cursorPosition As Integer, ByVal scrollPosition As Integer) As Boolean
        Dim source As PagePropertiesSourcePage = GetCurrentSourcePage()
        If source Is Nothing OrElse Not String.Equals(source.SourceFilepath, parser.FilePath, StringComparison.OrdinalIgnoreCase) Then Return False
        Dim editor As ActiproSoftware.SyntaxEditor.SyntaxEditor = source.SourceControl
        Dim length As Integer = editor.Document.Text.Length
        If scrollPosition >= 0 Then
            editor.Caret.Offset = Math.Min(scrollPosition, length)
            editor.SelectedView.ScrollToCaret()
        End If
        editor.Caret.Offset = Math.Max(0, Math.Min(cursorPosition, length))
        editor.SelectedView.ScrollToCaret()
        editor.Focus()
        Return True
    End Function

    ''' <summary>
    ''' Puts codeToInsert into the parser's text at insertionPosition, in place of codeToReplace where
    ''' given (which must stand there), and parses it again. saveToDisk writes the file; jumpToCodeTab
    ''' shows the new text in the code tab, the cursor at cursorPosition, except during a build: the
    ''' build merges generated code on its own thread and writes the file itself, and the code tab is
    ''' the UI thread's. lineNumberAfterTelescope gets the cursor's line (1-based).
    ''' </summary>
    Friend Shared Function InsertCode(ByVal parser As CodeParser, ByVal filePath As String, ByVal codeToInsert As String, _
            ByVal insertionPosition As Integer, ByVal cursorPosition As Integer, ByVal scrollPosition As Integer, _
            ByVal codeToReplace As String, ByVal jumpToCodeTab As Boolean, ByVal saveToDisk As Boolean, _
            ByRef lineNumberAfterTelescope As Integer) As Boolean
        Dim contents As String = parser.Contents
        If contents Is Nothing OrElse insertionPosition < 0 OrElse insertionPosition > contents.Length Then Return False
        If codeToReplace <> "" Then
            If insertionPosition + codeToReplace.Length > contents.Length OrElse _
               String.CompareOrdinal(contents, insertionPosition, codeToReplace, 0, codeToReplace.Length) <> 0 Then Return False
            contents = contents.Remove(insertionPosition, codeToReplace.Length)
        End If
        contents = contents.Insert(insertionPosition, codeToInsert)
        If saveToDisk Then
            If Not PageUtils.IsWriteAllowed(filePath, False, True, "saved", False) Then Return False
            SharedUtils.WriteTextFile(filePath, contents, False, True, "UTF8")
        End If
        parser.setContents(contents)
        parser.Refresh(False)
        If cursorPosition >= 0 Then
            lineNumberAfterTelescope = parser.GetNumberOfCarriageReturns(contents.Substring(0, Math.Min(cursorPosition, contents.Length))) + 1
        End If
        If jumpToCodeTab AndAlso Not BuildProgressEventHandler.BuildInProgress Then
            Dim source As PagePropertiesSourcePage = ShowFile(filePath, saveToDisk)
            If source Is Nothing Then Return False
            If Not saveToDisk Then source.SourceControl.Document.Text = contents
            If cursorPosition >= 0 Then Return SetCursorPosition(parser, cursorPosition, scrollPosition)
        End If
        Return True
    End Function

#End Region

End Class
End Namespace
