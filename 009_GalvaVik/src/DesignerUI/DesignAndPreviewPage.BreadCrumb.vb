' Drives the live preview area and the breadcrumb and quick-navigation controls of the design
' page. AddWebBrowserControl puts the browser into the preview panel and lays it out for the
' current device size, and RemoveWebBrowserControl reverses that layout. The breadcrumb and the
' dropdown list are rebuilt from pageObjectTree, whose nodes carry PageTreeObject tags holding a
' DataLayout, a parser tag and a row section type. Picking an item in either control selects the
' matching tree node, or navigates to the master page. The shared programmaticSelect flag is
' raised whenever code, not the user, changes a selection, so the change handlers exit early
' instead of navigating again.
Imports System.IO
Imports GalvaVik.Designer
Imports GalvaVik.Designer.CdfUtils
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.Cdf.Generated
Imports GalvaVik.Designer.SharedUtils
Imports GalvaVik.DesignerUI.Main
Imports ComponentFactory.Krypton.Toolkit
Imports System.Windows.Forms
Imports System.Drawing

Namespace DesignerUI
Partial Friend Class DesignAndPreviewPage
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Shows the browser in place of the title bar. The title text is reset to LivePreview only
    ''' when it differs. The first time the browser is placed in the panel it is sized with
    ''' UpdateSize(False); later calls use UpdateSize(True). The panel is then laid out for the
    ''' device size and the resize handler is forced. A change of application directory since the
    ''' last call sends the browser to the placeholder page and marks the page dirty.
    ''' </summary>
    Friend Sub AddWebBrowserControl()
        If PreviewTitleBar.Text <> LivePreview Then
            PreviewTitleBar.Text = LivePreview
            PreviewTitleBar.PostText = ""
        End If
        If PreviewPanel.Controls.Contains(PreviewTitleBar) Then
            PreviewPanel.Controls.Remove(PreviewTitleBar)
        End If
        ' IndexOf returns -1 when VBrowser is not a child, so this branch runs only when the
        ' browser is being placed after a removal or for the first time.
        If PreviewPanel.Controls.IndexOf(VBrowser) < 0 Then
            PreviewPanel.Controls.Add(VBrowser)
            VBrowser.TabIndex = 3

            PreviewPanel.Controls.Add(VBrowser)
            ' we add it so that the size is calculated correctly
            If Not IsNothing(MainForm.Instance) AndAlso _
               Not IsNothing(MainForm.Instance.CurrentDesignAndPreviewPage) AndAlso _
               Not areWeAtDestinationURL() Then
                ' While the browser is not at its destination URL, it is hidden and the mobile
                ' frame image is brought in front. Exceptions are swallowed so that a browser not
                ' yet fully created cannot stop the layout below.
                Try
                    If Not IsNothing(VBrowser) AndAlso Not IsNothing(VBrowser.AxWebBrowser2) Then
                        SetBrowserVisible(False)
                        MobilePreviewImage.BringToFront()
                    End If
                Catch ex As Exception
                End Try
            End If
            UpdateSize(False)
        Else
            UpdateSize(True)
        End If
        Try
            ' The mobile size gives a fixed-size preview placed relative to pnlTopLiveControl on a black
            ' background. Any other device size lets the browser fill the panel.
            If GetDeviceSize() = Constants.DeviceSizeEnum.Small Then
                PreviewPanel.BackColor = Color.Black
                DockingPanel.BackColor = Color.Black
                ' Contains tests whether VBrowser is a descendant of the panel, so the phone frame
                ' image is shown only while the browser sits inside it.
                MobilePreviewImage.Visible = PreviewPanel.Contains(VBrowser)
                PreviewPanel.BorderStyle = BorderStyle.Fixed3D
                ' Undocking is needed so that the ClientSize and Location set below stick; a
                ' docked panel would be resized and moved by its parent.
                PreviewPanel.Dock = DockStyle.None
                MobilePreviewImage.Size = GetMobilePreviewImageSize()
                MobilePreviewImage.Location = GetMobilePreviewImageLocation(pnlTopLiveControl)
                ' The panel's size and position and the image's position are all computed from
                ' helpers, so the browser area stays aligned inside the phone frame relative to
                ' pnlTopLiveControl.
                PreviewPanel.ClientSize = GetMobilePreviewPanelClientSize()
                PreviewPanel.Location = GetMobilePreviewPanelLocation(pnlTopLiveControl)
            Else
                ' Restores the colours saved in _originalBackgroundColor, the same values
                ' RemoveWebBrowserControl puts back.
                PreviewPanel.BackColor = _originalBackgroundColor
                DockingPanel.BackColor = _originalBackgroundColor
                PreviewPanel.BorderStyle = BorderStyle.None
                VBrowser.Location = New Point(0, 0)
                VBrowser.Dock = DockStyle.Fill
            End If
        Catch ex As Exception

        End Try
        ' The resize handler is called directly with a Nothing argument so that positions relative
        ' to pnlTopLiveControl are recomputed now, not only on the next real resize.
        pnlTopLiveControl_Resize(pnlTopLiveControl, Nothing)

        ' A different application directory means another application is open, so the preview is
        ' reset to nopage.html, IsDirty is set and BuildMenuHandler.firstTime is raised so the
        ' next build is treated as a first build.
        If _livePreviewPreviousAppPath <> GetApplicationDirectory() AndAlso Not VBrowser Is Nothing Then
            VBrowser.Navigate(GetCombinedPath("Main", "bin", "nopage.html"))
            IsDirty = True
            BuildMenuHandler.firstTime = True
        End If
        ' Remembered so that the next call can detect a switch of application.
        _livePreviewPreviousAppPath = GetApplicationDirectory()

    End Sub

    ''' <summary>
    ''' Undoes the small-device layout. It runs only while the browser is in the panel: the panel is
    ''' docked back to Fill with the original colours, the frame image is hidden and lastDeviceSize
    ''' goes back to Large. Layout of the parent is suspended so these property changes cause a
    ''' single relayout.
    ''' </summary>
    Friend Sub RemoveWebBrowserControl()
        If Me.PreviewPanel.Controls.Contains(VBrowser) Then
            Try
                Try
                    Me.PreviewPanel.Parent.SuspendLayout()
                    Me.PreviewPanel.Controls.Remove(VBrowser)
                    Me.PreviewPanel.BackColor = _originalBackgroundColor
                    Me.DockingPanel.BackColor = _originalBackgroundColor
                    Me.PreviewPanel.BorderStyle = BorderStyle.None
                    Me.PreviewPanel.Location = New Point(0, 0)
                    Me.PreviewPanel.Dock = DockStyle.Fill
                    Me.MobilePreviewImage.Visible = False
                    lastDeviceSize = Constants.DeviceSizeEnum.Large 'reset it back to all
                Catch ex As Exception
                End Try
            Finally
                ' The Finally block resumes layout on every path, including when the inner block
                ' failed and its exception was swallowed.
                Me.PreviewPanel.Parent.ResumeLayout(True)
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Raises DisableBrowserEvent, which DisableBrowserHandle in this class handles.
    ''' </summary>
    Friend Sub RaiseDisableBrowserEventHandle()
        RaiseEvent DisableBrowserEvent()
    End Sub

    ' Need a boolean flag to stop recursive calls

    Private Sub DisableBrowserHandle() Handles Me.DisableBrowserEvent
        ' Puts the browser back in the panel and points _URL at the placeholder page. Unless IIS
        ' is used, the built-in web server is started first if it is not running; if it cannot be
        ' started, nothing is navigated. A navigation thread is started only when none is alive,
        ' so repeated events do not start a second one.
        If Not Me Is Nothing Then
            If VBrowser Is Nothing Then Exit Sub

            AddWebBrowserControl()
            Try
                If Not WebServerUtils.UseIIS() AndAlso Not WebServerUtils.IsWebserverRunning() Then
                    If Not StartWebServerThread() Then
                        Exit Sub
                    End If
                End If
                _URL = GetCombinedPath("Main", "bin", "nopage.html")

                If browserThread Is Nothing OrElse Not browserThread.IsAlive Then
                    NavigateAndInitinThread()
                End If

            Catch ex As Exception
            End Try
        End If
    End Sub


    ''' <summary>
    ''' Rebuilds the dropdown from pageObjectTree. Its parent container is shown only when the list
    ''' itself ends up visible.
    ''' </summary>
    Private Sub SetQuickNavigationList()
        DropDownNavigationList.Initialize(Me.pageObjectTree)
        DropDownNavigationList.Parent.Visible = DropDownNavigationList.Visible
    End Sub

    ''' <summary>
    ''' Handles a pick in the dropdown. The text is trimmed, and blank or null items are ignored.
    ''' "master page" is matched without regard to case and leads to the master page; any other text
    ''' selects the breadcrumb item and tree node with that name. programmaticSelect stays raised
    ''' during the work so that the breadcrumb handler does not react to the selection changes made
    ''' here.
    ''' </summary>
    Private Sub QuickNavigationList_SelectedIndexChanged(ByVal selectedItem As String) Handles DropDownNavigationList.SelectionChanged
        If programmaticSelect Then Exit Sub

        If (selectedItem Is Nothing) Then Exit Sub
        Select Case selectedItem.Trim
            Case ""
                Exit Sub
            Case Else
                selectedItem = selectedItem.Trim()

                programmaticSelect = True
                If selectedItem.ToLowerInvariant = "master page" Then
                    Dim masterPageName As String = GetMasterPage()
                    Dim url As String = masterPageName
                    ' Only the part from the first backslash onward is looked up. For example,
                    ' "Master Pages\Portal.master" becomes "\Portal.master". A path with no
                    ' backslash, or with one at index 0, is used whole.
                    If Not url Is Nothing AndAlso url.IndexOf("\") > 0 Then
                        url = masterPageName.Substring(masterPageName.IndexOf("\"))
                    End If
                    ' When the master page cannot be found in objTreeView, an error is shown and
                    ' the dropdown is rebuilt to drop the invalid choice.
                    If url = "" OrElse MainForm.Instance.objTreeView.FindNodeByRelativeUrl(url) Is Nothing Then
                        WizardUtils.ShowError(Form.ActiveForm, "Navigation error", _
                                                "Master page " & masterPageName & " does not exist.")
                        SetQuickNavigationList()
                        programmaticSelect = False
                        Exit Sub
                    End If

                    ' The breadcrumb and the dropdown are cleared before the project tree switches
                    ' to the master page, since their contents belong to the page being left.
                    ResetBreadCrumb("")
                    DropDownNavigationList.ResetNavigationList()
                    If masterPageName = "" Then
                        Exit Sub
                    End If
                    Main.MainForm.Instance.objTreeView.SelectNodeByPath(masterPageName)
                Else
                    ' GetBreadCrumbNode falls back to the root item, so this null check only
                    ' guards against a missing root.
                    Dim node As KryptonBreadCrumbItem = GetBreadCrumbNode(selectedItem)
                    If Not node Is Nothing Then
                        Me.BreadCrumbCF.SelectedItem = node
                    End If
                    SetSelectedTreeNode(selectedItem, True)
                End If
                programmaticSelect = False
                Exit Sub
        End Select
    End Sub

    ''' <summary>
    ''' Removes every breadcrumb item below the root and relabels the root with rootName.
    ''' programmaticSelect is held up for the whole method and cleared in Finally, which also runs
    ''' on the early Exit Sub paths. Callers that need the flag afterwards must raise it again.
    ''' </summary>
    Private Sub ResetBreadCrumb(ByVal rootName As String)
        programmaticSelect = True

        Try
            Dim root As KryptonBreadCrumbItem = Me.BreadCrumbCF.RootItem
            If root Is Nothing Then Exit Sub
            If root.Items Is Nothing OrElse root.Items.Count = 0 Then
                root.ShortText = rootName
                Me.BreadCrumbCF.SelectedItem = root
                Exit Sub
            End If
            For Each node As KryptonBreadCrumbItem In root.Items
                ' Descendants of each child are removed depth-first before the root's own list is
                ' cleared.
                ClearBreadCrumbNodeChildren(node)
            Next

            root.Items.Clear()
            root.ShortText = rootName
            Me.BreadCrumbCF.SelectedItem = root
        Catch ex As Exception
        Finally
            programmaticSelect = False
        End Try
    End Sub

    ''' <summary>
    ''' Empties the subtree below bcNode recursively. The loop runs backwards so that RemoveAt does
    ''' not shift the indexes still to be visited; for example, with 3 items it removes index 2,
    ''' then 1, then 0.
    ''' </summary>
    Private Sub ClearBreadCrumbNodeChildren(ByVal bcNode As KryptonBreadCrumbItem)
        If bcNode Is Nothing Then Exit Sub
        If Not bcNode.Items Is Nothing Then
            If bcNode.Items.Count = 0 Then Exit Sub
            For i As Integer = bcNode.Items.Count - 1 To 0 Step -1
                ClearBreadCrumbNodeChildren(bcNode.Items(i))
                bcNode.Items.RemoveAt(i)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the breadcrumb from pageObjectTree. An empty tree on a page with MasterLayout shows
    ''' only "Master Page". A missing CompDef or an empty tree disables the control. A page with
    ''' MasterLayout puts the whole tree, root included, under a "Master Page" root. Otherwise,
    ''' including GridView pages, the root takes the tree root's text and its children are added
    ''' under it. The item matching the selected tree node is then selected.
    ''' </summary>
    Private Sub SetBreadCrumb()
        Me.BreadCrumbCF.SuspendLayout()

        ResetBreadCrumb("")
        ' ResetBreadCrumb has just cleared the flag in its Finally, so it is raised again for the
        ' rest of the rebuild.
        programmaticSelect = True
        Me.BreadCrumbCF.Enabled = True
        Me.BreadCrumbCF.Visible = True

        Dim rootItem As KryptonBreadCrumbItem = BreadCrumbCF.RootItem
        Try
            If (Me.pageObjectTree Is Nothing OrElse Me.pageObjectTree.Nodes Is Nothing OrElse Me.pageObjectTree.Nodes.Count = 0) AndAlso _
            Not Me.CompDef Is Nothing AndAlso Me.CompDef.IsSelfAttributeExisting("MasterLayout") Then
                rootItem.ShortText = "Master Page"
                Me.BreadCrumbCF.SelectedItem = rootItem
                Exit Sub
            End If

            If Me.CompDef Is Nothing OrElse Me.pageObjectTree Is Nothing OrElse Me.pageObjectTree.Nodes.Count = 0 Then
                rootItem.Items.Clear()
                rootItem.ShortText = ""
                Me.BreadCrumbCF.Enabled = False
                Me.BreadCrumbCF.Visible = False
                Exit Sub
            End If

            If Me.CompDef.GetSelfAttribute("Type", Nothing) = ComponentType.GridView.ToString Then
                rootItem.ShortText = pageObjectTree.Nodes(0).Text
                Me.BreadCrumbCF.SelectedItem = rootItem
                rootItem.Items.Clear()
                If pageObjectTree.Nodes.Count > 0 Then
                    For Each childNode As System.Windows.Forms.TreeNode In pageObjectTree.Nodes(0).Nodes
                        AddNodeToBreadCrumb(childNode, rootItem)
                    Next
                End If

            ElseIf Me.CompDef.IsSelfAttributeExisting("MasterLayout") Then
                ' With "Master Page" as the root label, clicking the root leads to the master page
                ' through BreadCrumbCF_SelectedItemChanged, while the page's own tree sits beneath
                ' it.
                rootItem.ShortText = "Master Page"
                Me.BreadCrumbCF.SelectedItem = rootItem
                rootItem.Items.Clear()
                AddNodeToBreadCrumb(pageObjectTree.Nodes(0), rootItem)
            Else
                rootItem.ShortText = pageObjectTree.Nodes(0).Text
                Me.BreadCrumbCF.SelectedItem = rootItem
                rootItem.Items.Clear()
                If pageObjectTree.Nodes.Count > 0 Then
                    For Each childNode As System.Windows.Forms.TreeNode In pageObjectTree.Nodes(0).Nodes
                        AddNodeToBreadCrumb(childNode, rootItem)
                    Next
                End If
            End If

            If pageObjectTree.SelectedNode Is Nothing Then
                Me.BreadCrumbCF.SelectedItem = rootItem
                Exit Sub
            End If

            ' Matching is by text alone, so the first item found depth-first with that text wins.
            ' The root is used when there is no match.
            BreadCrumbCF.SelectedItem = GetBreadCrumbNode(pageObjectTree.SelectedNode.Text)
        Catch ex As Exception
        Finally
            ' The Finally block runs on every exit, including the early Exit Sub paths, so the
            ' flag is cleared and layout resumed each time; it also sets the control hidden on
            ' every path.
            programmaticSelect = False
            Me.BreadCrumbCF.Visible = False
            Me.BreadCrumbCF.ResumeLayout()
        End Try
    End Sub

    ''' <summary>
    ''' Shared entry point that works on MainForm's current page. It rebuilds the breadcrumb, then
    ''' the dropdown, then refreshes the property grid's item list for the block editor's selected
    ''' control when an editor is open. It does nothing when there is no main form or current page,
    ''' and exceptions are swallowed.
    ''' </summary>
    Friend Shared Sub RefreshBreadCrumb()
        If MainForm.Instance Is Nothing Then
            Exit Sub
        End If

        If MainForm.Instance.CurrentDesignAndPreviewPage Is Nothing Then
            Exit Sub
        End If

        Try
            Dim page As DesignAndPreviewPage = MainForm.Instance.CurrentDesignAndPreviewPage
            page.SetBreadCrumb()
            page.SetQuickNavigationList()
            If Not page.blockEditor Is Nothing Then
                page.blockEditor.PropertySheet.SetPropertyGridListItem(page.blockEditor.CompDef, page.blockEditor.PropertySheet.SelectedControlName)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Only tree nodes whose tag yields a DataLayout become breadcrumb items. Other nodes are
    ''' skipped, but their children are attached to the nearest item above them. For example, the
    ''' tree A(layout) &gt; B(no layout) &gt; C(layout) gives the breadcrumb A &gt; C.
    ''' </summary>
    Private Sub AddNodeToBreadCrumb(ByVal node As System.Windows.Forms.TreeNode, ByVal bcItem As KryptonBreadCrumbItem)
        If node Is Nothing Then Exit Sub
        If bcItem Is Nothing Then Exit Sub

        If Not node.Tag Is Nothing AndAlso Not GetDataLayoutFromNode(node) Is Nothing Then
            Dim bcChild As New KryptonBreadCrumbItem(node.Text)
            bcItem.Items.Add(bcChild)
            For Each childNode As System.Windows.Forms.TreeNode In node.Nodes
                AddNodeToBreadCrumb(childNode, bcChild)
            Next
        Else
            For Each childNode As System.Windows.Forms.TreeNode In node.Nodes
                AddNodeToBreadCrumb(childNode, bcItem)
            Next
        End If
    End Sub

    ''' <summary>
    ''' This function returns an empty string if there is no Master Page for the page associated
    ''' with "Me.CompDef".
    ''' If a Master Page is found, the Master Page Name is returned (these are compound
    ''' File Names: "Master Pages\Portal.master"). The Breadcrumb then displays:   Master Page
    ''' rather than the actual Master Page name.
    ''' </summary>
    Private Function GetMasterPage() As String
        ' When the page is itself a master, a relative path is built from its Name; for example,
        ' Name "Portal" gives "../Master Pages/Portal.aspx". That path has no backslash, so
        ' callers look it up whole.
        If Me.CompDef Is Nothing Then Return ""

        Dim type As String = Me.CompDef.GetSelfAttribute("Type", Nothing)
        If type = "Master" Then     ' we have a Masterpage selected. There's is NO Master Page.
            Return "../Master Pages/" & Me.CompDef.GetSelfAttribute("Name", Nothing) & ".aspx"
        End If

        Dim masterLayout As String = ""

        If Not Me.CompDef.IsSelfAttributeExisting("MasterLayout") Then  ' no master page selected
            Return ""
        End If
        masterLayout = Me.CompDef.GetSelfAttribute("MasterLayout", Nothing)
        If masterLayout Is Nothing Then
            Return ""
        End If
        Return masterLayout.Replace("/", "\")   ' we have to map "/" to "\" as per the Windows File System convention
    End Function

    ''' <summary>
    ''' Never returns Nothing while RootItem exists: the root is returned when there are no items or
    ''' no item matches, so callers can assign the result straight to SelectedItem.
    ''' </summary>
    Private Function GetBreadCrumbNode(ByVal name As String) As KryptonBreadCrumbItem
        If Me.BreadCrumbCF.RootItem.Items.Count = 0 Then Return Me.BreadCrumbCF.RootItem

        Dim node As KryptonBreadCrumbItem = GetBreadCrumbNode(Me.BreadCrumbCF.RootItem, name)
        If node Is Nothing Then Return Me.BreadCrumbCF.RootItem
        Return node
    End Function

    ''' <summary>
    ''' Pre-order search that compares ShortText exactly, with case counted. A node is tested before
    ''' its children, and the first match wins.
    ''' </summary>
    Private Function GetBreadCrumbNode(ByVal node As KryptonBreadCrumbItem, ByVal name As String) As KryptonBreadCrumbItem
        If node.ShortText = name Then
            Return node
        Else
            If node.Items Is Nothing OrElse node.Items.Count = 0 Then Return Nothing

            For Each bcItem As KryptonBreadCrumbItem In node.Items
                Dim found As KryptonBreadCrumbItem = GetBreadCrumbNode(bcItem, name)
                If Not found Is Nothing Then
                    Return found
                End If
            Next
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Handles a user pick in the breadcrumb. "Master Page" is compared exactly, unlike the
    ''' case-insensitive check in the dropdown handler, and leads to the master page the same way.
    ''' Any other item syncs the dropdown and selects the tree node. On a failed master lookup, the
    ''' breadcrumb is rebuilt from the tree.
    ''' </summary>
    Private Sub BreadCrumbCF_SelectedItemChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles BreadCrumbCF.SelectedItemChanged
        If programmaticSelect Then Exit Sub

        Try
            Dim selectedItem As String = Me.BreadCrumbCF.SelectedItem.GetShortText()
            If selectedItem = "Master Page" Then
                Dim masterPageName As String = GetMasterPage()
                Dim url As String = masterPageName
                If Not url Is Nothing AndAlso url.IndexOf("\") > 0 Then
                    url = masterPageName.Substring(masterPageName.IndexOf("\"))
                End If
                If url = "" OrElse MainForm.Instance.objTreeView.FindNodeByRelativeUrl(url) Is Nothing Then
                    WizardUtils.ShowError(Form.ActiveForm, "Navigation error", _
                                            "Master page " & masterPageName & " does not exist.")
                    SetBreadCrumb()
                    programmaticSelect = False
                    Exit Sub
                End If

                ResetBreadCrumb("")
                ' ResetBreadCrumb cleared the flag, so it is raised again before the tree
                ' selection changes; otherwise the rebuild that selection triggers could re-enter
                ' this handler.
                programmaticSelect = True     '   BreadCrumb object is programmatically changed.
                Main.MainForm.Instance.objTreeView.SelectNodeByPath(masterPageName)
            Else
                programmaticSelect = True
                DropDownNavigationList.SetSelectedItem(selectedItem)
                SetSelectedTreeNode(selectedItem, True)
            End If
        Catch ex As Exception
        Finally
            ' Cleared on every path, including the early exit after an error message.
            programmaticSelect = False
        End Try

    End Sub

    ''' <summary>
    ''' Selects and returns the first node, in pre-order, whose DataLayout type is in arrOfTypes. A
    ''' null or empty array accepts any node with a layout. When nothing matches, the root is
    ''' selected. An empty or missing tree leaves no selection and returns Nothing.
    ''' </summary>
    Private Function SelectDefaultLayoutNode(ByVal arrOfTypes() As LayoutType) As System.Windows.Forms.TreeNode
        If pageObjectTree Is Nothing OrElse pageObjectTree.Nodes Is Nothing OrElse pageObjectTree.Nodes.Count = 0 Then
            'no nodes there yet. do nothing, just leave selectedNode to Nothing
            If Not pageObjectTree Is Nothing Then pageObjectTree.SelectedNode = Nothing
            Return Nothing
        End If

        Dim foundNode As System.Windows.Forms.TreeNode = GetLayoutNode(pageObjectTree.Nodes(0), arrOfTypes)
        If Not foundNode Is Nothing Then
            pageObjectTree.SelectedNode = foundNode
            Return foundNode
        End If

        pageObjectTree.SelectedNode = pageObjectTree.Nodes(0)
        Return pageObjectTree.Nodes(0)
    End Function

    ''' <summary>
    ''' A node without a layout, or with a layout of another type, is not returned itself, but its
    ''' children are still searched, so matches deep below it are found.
    ''' </summary>
    Private Function GetLayoutNode(ByVal node As System.Windows.Forms.TreeNode, ByVal arrOfTypes() As LayoutType) As System.Windows.Forms.TreeNode
        If Not node Is Nothing AndAlso Not node.Tag Is Nothing Then
            Dim dl As DataLayout = GetDataLayoutFromNode(node)
            If Not dl Is Nothing Then
                If arrOfTypes Is Nothing OrElse arrOfTypes.Length = 0 Then
                    Return node
                End If

                For Each lt As LayoutType In arrOfTypes
                    If dl.Type = lt Then
                        Return node 'found it! return it!
                    End If
                Next
            End If
        End If

        If Not node.Nodes Is Nothing AndAlso node.Nodes.Count > 0 Then
            For Each tn As System.Windows.Forms.TreeNode In node.Nodes
                Dim foundNode As System.Windows.Forms.TreeNode = GetLayoutNode(tn, arrOfTypes)
                If Not foundNode Is Nothing Then
                    Return foundNode
                End If
            Next
        End If

        Return Nothing
    End Function


    ''' <summary>
    ''' A blank or null name returns the root. The root also matches by its text or by its
    ''' DataLayout's Name, so a layout can be found even when the node shows other text. Below the
    ''' root, the search is left to the two-argument overload. Each missing tree or node collection
    ''' returns Nothing.
    ''' </summary>
    Friend Function GetTreeNode(ByVal name As String) As System.Windows.Forms.TreeNode
        If pageObjectTree Is Nothing Then
            Return Nothing
        End If
        If pageObjectTree.Nodes Is Nothing Then
            Return Nothing
        End If
        If pageObjectTree.Nodes.Count = 0 Then
            Return Nothing
        End If

        If name Is Nothing OrElse name.Trim = "" Then
            Return pageObjectTree.Nodes(0)
        End If

        If pageObjectTree.Nodes(0).Text = name Then
            Return pageObjectTree.Nodes(0)
        End If

        If Not pageObjectTree.Nodes(0).Tag Is Nothing Then
            Dim pto As LayoutChangeUtils.PageTreeObject = TryCast(pageObjectTree.Nodes(0).Tag, LayoutChangeUtils.PageTreeObject)
            If Not pto Is Nothing AndAlso pto.DataLayout.Name = name Then
                Return pageObjectTree.Nodes(0)
            End If
        End If

        Return GetTreeNode(pageObjectTree.Nodes(0), name)
    End Function

    ''' <summary>
    ''' Works on the tree returned by LayoutChangeUtils.CloneTree rather than on pageObjectTree's
    ''' own nodes.
    ''' </summary>
    Friend Function GetRootNodeWithPrologEpilog() As System.Windows.Forms.TreeNode
        If pageObjectTree Is Nothing Then Return Nothing
        If pageObjectTree.Nodes Is Nothing OrElse pageObjectTree.Nodes.Count = 0 Then Return Nothing

        Dim treeCopy As TreeView = LayoutChangeUtils.CloneTree(pageObjectTree)

        Dim dl As DataLayout = GetDataLayoutFromNode(treeCopy.Nodes(0))
        ' The root's own layout is preferred when it is the page's layout (PageLayout, as the page
        ' tree takes its root). Otherwise the first PageLayout in LD is used, and Nothing is
        ' returned when there is none.
        If Not dl Is Nothing AndAlso dl.Type = LayoutType.PageLayout Then
            Return LayoutChangeUtils.BuildTreeWithPrologEpilog(treeCopy.Nodes(0), dl)
        End If

        If Not MainForm.Instance.CurrentStateManager.LD Is Nothing Then
            For Each l As DataLayout In MainForm.Instance.CurrentStateManager.LD.Layout
                If l.Type = LayoutType.PageLayout Then
                    Return LayoutChangeUtils.BuildTreeWithPrologEpilog(treeCopy.Nodes(0), l)
                End If
            Next
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' TryCast gives Nothing for a tag of any other type, so such nodes yield Nothing instead of
    ''' throwing.
    ''' </summary>
    Friend Shared Function GetDataLayoutFromNode(ByVal tn As System.Windows.Forms.TreeNode) As DataLayout
        If tn Is Nothing Then Return Nothing
        If tn.Tag Is Nothing Then Return Nothing

        Dim pto As LayoutChangeUtils.PageTreeObject = TryCast(tn.Tag, LayoutChangeUtils.PageTreeObject)

        If Not pto Is Nothing Then
            Return pto.DataLayout
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Same pattern as GetDataLayoutFromNode, but returns the PageTreeObject's parser tag.
    ''' </summary>
    Friend Shared Function GetParserTagFromNode(ByVal tn As System.Windows.Forms.TreeNode) As Parser.Tag
        If tn Is Nothing Then Return Nothing
        If tn.Tag Is Nothing Then Return Nothing

        Dim pto As LayoutChangeUtils.PageTreeObject = TryCast(tn.Tag, LayoutChangeUtils.PageTreeObject)

        If Not pto Is Nothing Then
            Return pto.Tag
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Chains the name lookup with the tag read, so a blank name gives the root node's parser tag
    ''' and an unknown name gives Nothing.
    ''' </summary>
    Friend Function GetParserTag(ByVal name As String) As Parser.Tag
        Dim tn As System.Windows.Forms.TreeNode = GetTreeNode(name)
        If Not tn Is Nothing Then
            Return GetParserTagFromNode(tn)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns True only when the node was changed. An untagged node gets a new PageTreeObject
    ''' built from its text, dl and rst; rst is used only in that case. A tagged node has its layout
    ''' replaced and its subtree updated with UpdateSubTreeForNode. A null node or layout returns
    ''' False.
    ''' </summary>
    Friend Shared Function SetDataLayoutToNode(ByVal tn As System.Windows.Forms.TreeNode, ByVal dl As DataLayout, Optional ByVal rst As RowSectionType = RowSectionType.None) As Boolean
        If tn Is Nothing OrElse dl Is Nothing Then
            Return False
        End If

        If tn.Tag Is Nothing Then
            Dim pto As New LayoutChangeUtils.PageTreeObject(tn.Text, dl, rst, Nothing)
            tn.Tag = pto
            Return True
        End If

        ' Layouts are compared by their XML text, so a different object with the same content
        ' counts as unchanged and the subtree is not rebuilt.
        If DirectCast(tn.Tag, LayoutChangeUtils.PageTreeObject).DataLayout.GetXMLString = dl.GetXMLString Then
            Return False
        End If

        DirectCast(tn.Tag, LayoutChangeUtils.PageTreeObject).DataLayout = dl
        LayoutChangeUtils.UpdateSubTreeForNode(tn)
        Return True
    End Function

    ''' <summary>
    ''' Requires that MainForm.Instance, its current page and at least one tree node exist; the call
    ''' reads Nodes(0) directly.
    ''' </summary>
    Friend Shared Function GetRootDataLayoutFromTree() As DataLayout
        Return GetDataLayoutFromNode(MainForm.Instance.CurrentDesignAndPreviewPage.pageObjectTree.Nodes(0))
    End Function

    ''' <summary>
    ''' Finds the node by the layout's Name, which GetTreeNode also matches against the root's
    ''' DataLayout.Name, and stores the layout there. Returns False for a null layout, an unknown
    ''' name or unchanged content.
    ''' </summary>
    Friend Shared Function UpdateDataLayoutInTree(ByVal dl As DataLayout) As Boolean
        If dl Is Nothing Then
            Return False
        End If

        Dim name As String = dl.Name
        Dim tn As System.Windows.Forms.TreeNode = MainForm.Instance.CurrentDesignAndPreviewPage.GetTreeNode(name)

        Return SetDataLayoutToNode(tn, dl)
    End Function

    ''' <summary>
    ''' For a missing node, a missing tag or a tag of another type, Nothing is returned, which
    ''' converts to the default value of RowSectionType.
    ''' </summary>
    Friend Shared Function GetParentRowTypeFromNode(ByVal tn As System.Windows.Forms.TreeNode) As RowSectionType
        If tn Is Nothing Then Return Nothing
        If tn.Tag Is Nothing Then Return Nothing

        Dim pto As LayoutChangeUtils.PageTreeObject = TryCast(tn.Tag, LayoutChangeUtils.PageTreeObject)

        If Not pto Is Nothing Then
            Return pto.ParentRowSectionType
        End If

        Return Nothing
    End Function
End Class
End Namespace
