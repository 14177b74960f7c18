' Shows a floating copy of a page layout tree for picking a node, and previews each node's layout
' type as an image. The constructor copies the first root of a given TreeView with all its
' descendants, selects the node whose Name matches the source selection, and expands everything.
' Hovering or pressing an arrow key sends a node through GetLayoutType and GetRegionAreaName,
' which build an XPath into LayoutTypeImagePath.xml; the matching entry names the image shown in a
' CustomWindowPopup. A left click or Enter raises SelectedNode and closes the form, while Escape
' or loss of focus closes it without the event, and the shared isClosing flag stops these paths
' from closing twice.
Imports GalvaVik.Designer
Imports GalvaVik.DesignerUI.Main

Namespace DesignerUI
''' <summary>
''' Holds trvTree, which is the copied tree, and one image popup that is reused for every preview.
''' The SelectedNode event is the only result it hands back to callers.
''' </summary>
Friend Class QuickNavigationTree

#Region "Class Variables"
    Private trSize As Size
    ''' <summary>
    ''' Carries the chosen node's Name. A mouse click falls back to the node's Text when the Name
    ''' test fails. Handlers run before the form closes.
    ''' </summary>
    Friend Event SelectedNode(ByVal nodeName As String)
    ''' <summary>
    ''' A single popup per form. It is moved and refilled on each preview and hidden on mouse leave,
    ''' collapse, focus loss and click.
    ''' </summary>
    Private imageToolTip As New CustomWindowPopup
    Private controlNameList As New ArrayList
    ''' <summary>
    ''' Set while a click raises SelectedNode and closes the form, or Escape closes it, so the LostFocus raised during
    ''' that sequence does not call Close again. It is Shared, so the flag is common to all
    ''' instances.
    ''' </summary>
    Private Shared isClosing As Boolean = False
    Dim controlNameList1 As New ArrayList
#End Region

#Region "Constructors"

    ''' <summary>
    ''' Expects the source tree to have at least one node, because only tree.Nodes(0) and its
    ''' subtree are copied. Any further roots are ignored.
    ''' </summary>
    Friend Sub New(ByVal tree As TreeView, _
                   ByVal position As Point, _
                   ByVal size As Size)
        InitializeComponent()

        Me.Size = size
        Me.Location = position

        'Load control name list
        SetControlNameList()
        'Build Tree
        Dim newTempRoot As New TreeNode(tree.Nodes(0).Text)
        ' The copied root gets Text and Name but no Tag, so its Tag is always Nothing.
        ' GetLayoutType and GetRegionAreaName each have a separate branch for such a node.
        newTempRoot.Name = tree.Nodes(0).Name
        Dim sourceNode As TreeNode
        For Each sourceNode In tree.Nodes(0).Nodes
            AddNodes(newTempRoot, sourceNode)
        Next

        'Add new root node with children nodes to treeview in quick navigation
        Me.trvTree.Nodes.Add(newTempRoot)

        'Highlight selected node
        If Not tree.SelectedNode Is Nothing Then
            ' The selection is carried over by Name, not by node reference. It lands on the first
            ' node in preorder that matches, or on none when nothing matches.
            Dim newSelectedNode As TreeNode = GetNodeByName(tree.SelectedNode.Name)
            Me.trvTree.SelectedNode = newSelectedNode
        End If

        ' Full expansion makes visible order cover every node. The arrow-key previews and
        ' GetTypeFromNextNodePanel both walk that order.
        Me.trvTree.ExpandAll()
        Me.Focus()
        ' The tree takes focus so that its KeyDown handler gets the keys and its LostFocus handler
        ' can close the form.
        Me.trvTree.Focus()
    End Sub

    'create an ArrayList to load the control name
    Private Function SetControlNameList()
        ' Runs once per instance from the constructor and appends these fixed names to
        ' controlNameList.
        controlNameList.Add("MainPanel") 'NOXLATE
        controlNameList.Add("HeaderBar") 'NOXLATE
        controlNameList.Add("PageBody") 'NOXLATE
        controlNameList.Add("MenuRegion") 'NOXLATE
        controlNameList.Add("HeaderSecurity") 'NOXLATE
        controlNameList.Add("PageHeaderButtons") 'NOXLATE
        controlNameList.Add("HeaderLanguagePanel") 'NOXLATE
        controlNameList.Add("panelPageTRow") 'NOXLATE
        controlNameList.Add("panelPageBRow") 'NOXLATE
        controlNameList.Add("PaginationModern") 'NOXLATE
        controlNameList.Add("PageNumberPanel") 'NOXLATE
        controlNameList.Add("PageSizePanel") 'NOXLATE
    End Function

#End Region

#Region "Class Functions"
    'Return node based on input node name
    Private Function GetNodeByName(ByVal nodeName As String) As TreeNode
        ' Searches each root in turn with GetSubNodeByName and returns the first hit, so a match
        ' under an earlier root wins. An empty tree gives Nothing.
        If trvTree.Nodes.Count = 0 Then
            Return Nothing
        End If
        Dim rootNode As TreeNode
        For Each rootNode In trvTree.Nodes
            Dim foundNode As TreeNode = GetSubNodeByName(nodeName, rootNode)
            If Not foundNode Is Nothing Then
                Return foundNode
            End If
        Next rootNode
        Return Nothing
    End Function


    ''' <summary>
    ''' Depth-first preorder search that returns the first match. A node is matched on its Name when
    ''' the Name test passes and on its Text otherwise, never on both. For example, a node named
    ''' "Fields1" with text "Fields" is found by "Fields1" but not by "Fields".
    ''' </summary>
    Private Function GetSubNodeByName(ByVal nodeName As String, ByVal parentNode As TreeNode) As TreeNode
        'Check if current node name matches the input node name
        If Not parentNode.Name Is Nothing AndAlso Not parentNode.Name Is "" Then
            If nodeName = parentNode.Name Then
                Return parentNode
            End If
        ElseIf nodeName = parentNode.Text Then
            Return parentNode
        End If


        'Next check this node's children
        If parentNode.Nodes.Count = 0 Then
            ' A leaf that did not match ends this branch of the search, and the caller goes on to
            ' the next sibling.
            Return Nothing
        End If
        Dim childNode As TreeNode
        For Each childNode In parentNode.Nodes
            Dim foundNode As TreeNode = GetSubNodeByName(nodeName, childNode)
            If Not foundNode Is Nothing Then
                Return foundNode
            End If
        Next childNode
        Return Nothing
    End Function

    'Add Nodes
    Private Sub AddNodes(ByVal thisTreeNode As TreeNode, _
                         ByVal sourceTreeNode As TreeNode)
        ' Copies one source node and its whole subtree under thisTreeNode, carrying over Text, Tag
        ' and Name. If either argument is Nothing, nothing is added.
        If sourceTreeNode Is Nothing Then
            Return
        End If
        If thisTreeNode Is Nothing Then
            Return
        End If

        Dim newTreeNode As New TreeNode
        Dim treeObject As LayoutChangeUtils.PageTreeObject
        treeObject = CType(sourceTreeNode.Tag, LayoutChangeUtils.PageTreeObject)
        newTreeNode.Text = sourceTreeNode.Text
        newTreeNode.Tag = sourceTreeNode.Tag
        newTreeNode.Name = sourceTreeNode.Name
        thisTreeNode.Nodes.Add(newTreeNode)
        If sourceTreeNode.Nodes.Count = 0 Then
            Return
        End If
        Dim childTreeNode As TreeNode
        For Each childTreeNode In sourceTreeNode.Nodes
            ' The copy just added is the last child of thisTreeNode, so each source child is
            ' copied beneath it. For a source A with children B and C, A' is added first, then B'
            ' and C' go under A'.
            AddNodes(thisTreeNode.Nodes(thisTreeNode.Nodes.Count - 1), childTreeNode)
        Next childTreeNode
    End Sub
#End Region

#Region "Events"

    Private Sub trvTree_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles trvTree.KeyDown
        ' The handler relies on a node being selected, because both neighbours are read before the
        ' key is examined.
        Dim NextNodeChild As TreeNode = trvTree.SelectedNode.NextVisibleNode
        Dim NodeChild As TreeNode = trvTree.SelectedNode.PrevVisibleNode
        ' Escape closes the form without raising SelectedNode.
        If e.KeyData = Keys.Escape Then
            isClosing = True
            Me.Close()
            isClosing = False
            Return
        ElseIf e.KeyData = Keys.Return Then
            If Not Me.trvTree Is Nothing AndAlso Not trvTree.SelectedNode Is Nothing Then
                ' Enter reports the Name only, with no Text fallback, unlike the mouse click path.
                RaiseEvent SelectedNode(trvTree.SelectedNode.Name)
            End If
            Me.Close()
            Return
        ElseIf e.KeyData = Keys.Down Then

            ' KeyDown arrives before the TreeView moves its selection. So the preview is for the
            ' node the Down key is about to select, not the current one; Up works the same way
            ' with the previous node.
            If Not NextNodeChild Is Nothing Then
                ShowImagePopUp(NextNodeChild)
            End If

        ElseIf e.KeyData = Keys.Up Then

            If Not NodeChild Is Nothing Then
                ShowImagePopUp(NodeChild)
            End If
        End If
    End Sub

    Private Sub trvTree_Click(ByVal sender As Object, _
                              ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) _
                              Handles trvTree.NodeMouseClick
        ' Only left clicks choose a node; other buttons leave the form open.
        If e.Button <> Windows.Forms.MouseButtons.Left Then
            Return
        End If
        ' The flag is set before the event is raised, because handlers or Close may take focus
        ' away. Without it, the LostFocus handler would call Close a second time.
        isClosing = True
        Try
            'this is a click, so save the result and exit
            Try
                ' A node whose Name test fails is reported by its Text, so callers can get either
                ' a Name or a Text.
                If Not e.Node.Name Is Nothing AndAlso Not e.Node.Name Is "" Then
                    RaiseEvent SelectedNode(e.Node.Name)
                Else
                    RaiseEvent SelectedNode(e.Node.Text)
                End If
                Me.Close()
                If imageToolTip.Visible Then imageToolTip.Hide()
            Catch ex As Exception
                ' The popup is hidden on the failure path as well before the exception propagates.
                ' The Finally clears isClosing in every case.
                If imageToolTip.Visible Then imageToolTip.Hide()
                Throw
            End Try
        Finally
            isClosing = False
        End Try
    End Sub

    ''' <summary>
    ''' Bound to both the form and the tree, so focus leaving either one closes the form unless
    ''' isClosing marks a close already in progress. The popup is hidden either way.
    ''' </summary>
    Private Sub QuickNavigationTree_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LostFocus, trvTree.LostFocus
        If imageToolTip.Visible Then imageToolTip.Hide()
        If isClosing Then
        Else
            Me.Close()
        End If
    End Sub

    Private Sub QuickNavigationTree_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.MouseLeave, trvTree.MouseLeave
        If imageToolTip.Visible Then imageToolTip.Hide()
    End Sub

    Private Sub trvTree_AfterCollapse(sender As Object, e As System.Windows.Forms.TreeViewEventArgs) Handles trvTree.AfterCollapse
        If imageToolTip.Visible Then imageToolTip.Hide()
    End Sub

    Private Sub trvTree_NodeMouseHover(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseHoverEventArgs) Handles trvTree.NodeMouseHover
        If Not e.Node Is Nothing Then
            ' Hovering also selects the node, so a later Enter or arrow key starts from the
            ' hovered node.
            trvTree.SelectedNode = e.Node
            ShowImagePopUp(e.Node)

        End If
    End Sub

    ''' <summary>
    ''' Places the popup near the tree's upper right in screen coordinates. For a tree at (0,0) that
    ''' is 200 wide and 240 high, the offset is (160, CInt(240/12) = 20), which PointToScreen then
    ''' converts. When no image is found, the popup is hidden instead.
    ''' </summary>
    Private Function ShowImagePopUp(ByVal treeNode As TreeNode)
        Dim screenLocation As Point = trvTree.Location
        screenLocation.Offset(trvTree.Width - 40, CInt(trvTree.Height / 12))

        screenLocation = Me.PointToScreen(screenLocation)
        Dim layoutTypeImageFile As Image = SetLayoutTypeImagePath(treeNode)

        If Not layoutTypeImageFile Is Nothing Then
            imageToolTip.ShowFloating(layoutTypeImageFile)
            imageToolTip.Location = screenLocation
        Else
            imageToolTip.Hide()
        End If
        ' Repaints the tree after the popup has been shown or hidden over it.
        trvTree.Refresh()
    End Function

    ''' <summary>
    ''' Returns True when NodeName is the prefix nodenm followed only by digits, such as "HEADER2"
    ''' against "HEADER". A name that starts with ACTIONS and ends with PANEL or SEARCH, other than
    ''' ACTIONSPANEL or ACTIONSEARCH, is instead tested against ACTIONS&lt;digits&gt;PANEL or
    ''' ACTIONS&lt;digits&gt;SEARCH, whatever nodenm is. The StartsWith and EndsWith tests are
    ''' case-sensitive, so callers pass upper-case text.
    ''' </summary>
    Private Function IsUnIdentifiedLayoutType(ByVal NodeName As String, ByVal nodenm As String) As Boolean
        Dim layoutTypeRE As New System.Text.RegularExpressions.Regex("^" & nodenm.ToUpper() & "[0-9]*$") 'NOXLATE

        If NodeName.StartsWith("ACTIONS") And NodeName.EndsWith("PANEL") And NodeName <> "ACTIONSPANEL" Then 'NOXLATE
            layoutTypeRE = New System.Text.RegularExpressions.Regex("^ACTIONS[0-9]*PANEL$")  'NOXLATE
            Return layoutTypeRE.IsMatch(NodeName.ToUpper())
        ElseIf NodeName.StartsWith("ACTIONS") And NodeName.EndsWith("SEARCH") And NodeName <> "ACTIONSEARCH" Then 'NOXLATE
            layoutTypeRE = New System.Text.RegularExpressions.Regex("^ACTIONS[0-9]*SEARCH$")  'NOXLATE
            Return layoutTypeRE.IsMatch(NodeName.ToUpper())
        Else
            Return layoutTypeRE.IsMatch(NodeName.ToUpper())
        End If
    End Function

    ''' <summary>
    ''' Maps a node to the LayoutType id used in the XML lookup. Tag-less nodes, children of a
    ''' Panel, Root, PageSectionRegion and field panels return early. BlankPanel and Panel nodes are
    ''' then classified by the prefix of their upper-cased Text, and the result is checked against
    ''' the name pattern. Any other type returns its own type name.
    ''' </summary>
    Private Function GetLayoutType(ByVal treeNode As TreeNode) As String
        Dim treeNodeText As String = treeNode.Text.ToUpper()
        If treeNode.Tag Is Nothing Then
            ' The copied root has no Tag, and "Master page" is returned as its own key. Every
            ' other tag-less node counts as BlankPanel.
            If treeNode.Name = "Master page" Then Return treeNode.Name
            Return "BlankPanel"
        End If

        Dim layoutType As String
        Dim layoutTypeData As String
        Dim currentPageObject As LayoutChangeUtils.PageTreeObject = CType(treeNode.Tag, LayoutChangeUtils.PageTreeObject)

        'Get parent node type
        Dim ParentNode As TreeNode = treeNode.Parent
        ' Any child of a Panel node is reported as "Panel", whatever its own type is.
        If Not ParentNode Is Nothing AndAlso Not ParentNode.Tag Is Nothing Then
            Dim tempPageObject As LayoutChangeUtils.PageTreeObject
            tempPageObject = CType(ParentNode.Tag, LayoutChangeUtils.PageTreeObject)
            If Not tempPageObject.DataLayout Is Nothing AndAlso tempPageObject.DataLayout.Type = Designer.LayoutType.Panel Then
                Return tempPageObject.DataLayout.Type.ToString()
            End If
        End If

        ' Both variables start as the node's own type. layoutType keeps that original value for
        ' the final check, while layoutTypeData is overwritten by the prefix tests.
        layoutType = currentPageObject.DataLayout.Type.ToString()
        layoutTypeData = currentPageObject.DataLayout.Type.ToString()

        If currentPageObject.DataLayout.Type = Designer.LayoutType.Root Then
            Return "RootLayout"
        End If
        Dim nodeNameLayoutType As String = currentPageObject.DataLayout.Name.ToString()

        If currentPageObject.DataLayout.Type = Designer.LayoutType.PageSectionRegion Then
            ' The test is case-insensitive, so a region named "PageFilters" gives "Filters".
            If currentPageObject.DataLayout.Name.ToUpper().Contains("Filters".ToUpper()) Then
                Return "Filters"
            Else
                Return currentPageObject.DataLayout.Type.ToString()
            End If
        End If

        If currentPageObject.DataLayout.Type = Designer.LayoutType.FieldsPanel OrElse currentPageObject.DataLayout.Type = Designer.LayoutType.BlankPanelInline Then
            Return "Fields"
        End If


        ' The prefix tests run in order and the first match wins. A longer name that begins with a
        ' shorter one must therefore come first.
        If layoutTypeData = "BlankPanel" OrElse layoutTypeData = "Panel" Then
            If treeNodeText.StartsWith("Header".ToUpper()) Then
                nodeNameLayoutType = "Header"
                If currentPageObject.DataLayout.PanelControlName = "SelectorTableControl" Then
                    layoutTypeData = "SelectorHeader"
                Else
                    layoutTypeData = "PanelHeader"
                End If
            ElseIf treeNodeText.StartsWith("DialogHeaderPanel".ToUpper) Then
                nodeNameLayoutType = "DialogHeaderPanel"
                If currentPageObject.DataLayout.PanelControlName = "SelectorTableControl" Then
                    layoutTypeData = "SelectorHeader"
                Else
                    layoutTypeData = "PanelHeader"
                End If


            ElseIf treeNodeText.StartsWith("TitleRegionInside".ToUpper()) Then
                ' TITLEREGIONINSIDE also starts with TITLEREGION, which is why it is tested first.
                layoutTypeData = "TitleRegionInside"
                nodeNameLayoutType = "TitleRegionInside"
            ElseIf treeNodeText.StartsWith("TitleRegion".ToUpper()) Then
                layoutTypeData = "TitleRegion"
                nodeNameLayoutType = "TitleRegion"
            ElseIf treeNodeText.StartsWith("PanelSearchBoxPanel".ToUpper()) Then
                ' PANELSEARCHBOXPANEL is tested here, ahead of the plain Panel prefix near the end
                ' that would also match it.
                layoutTypeData = "SelectorHeader"
                nodeNameLayoutType = "PanelSearchBoxPanel"

            ElseIf treeNodeText.StartsWith("ButtonsInside".ToUpper()) Then
                layoutTypeData = "ActionPanel"
                nodeNameLayoutType = "ButtonsInside"
            ElseIf treeNodeText.StartsWith("ActionsPanel".ToUpper()) Then
                layoutTypeData = "ActionPanel"
                nodeNameLayoutType = "ActionsPanel"
            ElseIf treeNodeText.StartsWith("Actions".ToUpper()) And treeNodeText.EndsWith("Panel".ToUpper()) Then
                ' Covers numbered forms such as ACTIONS2PANEL. nodeNameLayoutType takes the whole
                ' text, and the later pattern check then applies the ACTIONS<digits>PANEL rule.
                layoutTypeData = "ActionPanel"
                nodeNameLayoutType = treeNodeText

            ElseIf treeNodeText.StartsWith("ActionSearch".ToUpper()) Then
                ' ACTIONSEARCH also starts with ACTIONS, so it must come before the Actions branch
                ' below. Action, the shortest of these prefixes, is tested last.
                layoutTypeData = "SelectorHeader"
                nodeNameLayoutType = "ActionSearch"
            ElseIf treeNodeText.StartsWith("Actions".ToUpper()) Then
                layoutTypeData = "PanelButton"
                nodeNameLayoutType = "Actions"
            ElseIf treeNodeText.StartsWith("Action".ToUpper()) Then
                layoutTypeData = "ActionPanel"
                nodeNameLayoutType = "Action"

            ElseIf treeNodeText.StartsWith("PageButtonsPanel".ToUpper()) Then
                layoutTypeData = "ActionPanel"
                nodeNameLayoutType = "PageButtonsPanel"
            ElseIf treeNodeText.StartsWith("PageButtonsInside".ToUpper()) Then
                layoutTypeData = "ActionPanel"
                nodeNameLayoutType = "PageButtonsInside"

            ElseIf treeNodeText.StartsWith("Fields".ToUpper()) Then
                layoutTypeData = "Fields"
                nodeNameLayoutType = "Fields"

            ElseIf treeNodeText.StartsWith("PaginationPanel".ToUpper()) Then
                layoutTypeData = "PaginationPanel"
                nodeNameLayoutType = "PaginationPanel"

            ElseIf treeNodeText.StartsWith("Panel".ToUpper()) Then
                nodeNameLayoutType = "Panel"
                layoutTypeData = "Panel"
            Else
                ' Text that matches no prefix falls back to BlankPanel, which skips the pattern
                ' check below.
                layoutTypeData = "BlankPanel"
            End If
        End If

        ' A BlankPanel or Panel node keeps a recognised key only when its Text is that prefix plus
        ' digits. For example, "HEADER3" stays PanelHeader, while "HEADERTOP" also started with
        ' HEADER but becomes BlankPanel.
        If layoutTypeData <> "BlankPanel" Then
            If layoutType = "BlankPanel" OrElse layoutType = "Panel" Then
                If Not IsUnIdentifiedLayoutType(treeNodeText.ToUpper(), nodeNameLayoutType.ToUpper()) Then
                    layoutTypeData = "BlankPanel"
                End If
            End If
        End If

        Return layoutTypeData
    End Function

    ''' <summary>
    ''' Combines the layout key from GetLayoutType with the style and control type from
    ''' GetRegionAreaName to find an image in LayoutTypeImagePath.xml. It returns Nothing when no
    ''' entry matches.
    ''' </summary>
    Private Function SetLayoutTypeImagePath(ByVal node As TreeNode) As Image
        Dim newDoc As New System.Xml.XmlDocument
        ' With no resolver, the load does not fetch external entities or DTDs.
        newDoc.XmlResolver = Nothing
        Dim panelDetails As PanelDescription
        Dim currentPageObject As LayoutChangeUtils.PageTreeObject
        Dim nodeType As String
        Dim layoutTypeData As String
        Dim imageFile As Image
        panelDetails = GetRegionAreaName(node)
        ' For a tag-less node, nodeType stays Nothing and the BlankPanel override below does not
        ' apply.
        If Not node.Tag Is Nothing Then
            currentPageObject = CType(node.Tag, LayoutChangeUtils.PageTreeObject)
            nodeType = currentPageObject.DataLayout.Type.ToString()
        End If

        layoutTypeData = GetLayoutType(node)

        ' A plain BlankPanel shown as a header, title, panel or fields area always uses the Record
        ' style entry, without a control type.
        If nodeType = "BlankPanel" Then
            If layoutTypeData = "PanelHeader" OrElse layoutTypeData = "TitleRegion" OrElse layoutTypeData = "Panel" OrElse layoutTypeData = "Fields" Then
                If Not panelDetails.panelControlType Is Nothing Then
                    panelDetails.panelControlType = Nothing
                    panelDetails.panelStyle = "Record"
                Else
                    panelDetails.panelStyle = "Record"
                End If
            End If
        End If

        ' The XML file is read again on every preview, so changes to it show on the next hover.
        newDoc.Load(SharedUtils.GetDesignerPath("XML", "LayoutTypeImagePath.xml"))

        Dim currentLayoutNode As System.Xml.XmlNode
        ' With no control type, the path stops at PanelStyle; otherwise one more PanelControlType
        ' step is added. For key "Fields", the Modern theme and style "Record", the path is
        ' /Layout/LayoutType[@id='Fields']/Theme[@id='Modern']/PanelStyle[@id='Record'].
        If panelDetails.panelControlType Is Nothing Then
            If SharedUtils.IsModernFamily() Then
                currentLayoutNode = newDoc.DocumentElement.SelectSingleNode("/Layout/LayoutType[@id='" & layoutTypeData & "']/Theme[@id='Modern']/PanelStyle[@id='" & panelDetails.panelStyle & "']")
            Else
                currentLayoutNode = newDoc.DocumentElement.SelectSingleNode("/Layout/LayoutType[@id='" & layoutTypeData & "']/Theme[@id='Classic']/PanelStyle[@id='" & panelDetails.panelStyle & "']")
            End If
        Else
            If SharedUtils.IsModernFamily() Then
                currentLayoutNode = newDoc.DocumentElement.SelectSingleNode("/Layout/LayoutType[@id='" & layoutTypeData & "']/Theme[@id='Modern']/PanelStyle[@id='" & panelDetails.panelStyle & "']/PanelControlType[@id='" & panelDetails.panelControlType & "']")
            Else
                currentLayoutNode = newDoc.DocumentElement.SelectSingleNode("/Layout/LayoutType[@id='" & layoutTypeData & "']/Theme[@id='Classic']/PanelStyle[@id='" & panelDetails.panelStyle & "']/PanelControlType[@id='" & panelDetails.panelControlType & "']")
            End If
        End If

        If Not currentLayoutNode Is Nothing Then
            If Not currentLayoutNode.InnerText.ToString() Is "" Then
                ' The element's text is a file name, which GetDesignerImages resolves before the
                ' image is loaded from disk.
                imageFile = Image.FromFile(SharedUtils.GetDesignerImages("", currentLayoutNode.InnerText.ToString()))
            End If
        End If
        Return imageFile
    End Function
    ''' <summary>
    ''' Maps a PageTreeObject to a layout key from its type and DataLayout.Name. Unlike
    ''' GetLayoutType, it uses case-sensitive Contains and StartsWith tests on the name, not the
    ''' node text.
    ''' </summary>
    Private Function GetLayoutTypeName(ByVal tempPageObject As LayoutChangeUtils.PageTreeObject) As String
        Dim layoutTypeData As String
        layoutTypeData = tempPageObject.DataLayout.Type.ToString()
        ' A region inside a page section becomes TitleRegion or ActionPanel by name, or else keeps
        ' its type name.
        If tempPageObject.DataLayout.Type = Designer.LayoutType.PageSectionRegionInside Then
            If tempPageObject.DataLayout.Name.Contains("TitleRegion") Then
                layoutTypeData = "TitleRegion"
            ElseIf tempPageObject.DataLayout.Name.StartsWith("Action") And tempPageObject.DataLayout.Name.EndsWith("Panel") Then
                layoutTypeData = "ActionPanel"
            Else
                layoutTypeData = tempPageObject.DataLayout.Type.ToString()
            End If
        End If

        ' Order matters here because several names contain others. BlankPanelWithHeader and
        ' PanelHeader both contain "Header", so they are tested before the general Header branch.
        If tempPageObject.DataLayout.Type = Designer.LayoutType.BlankPanel Then
            If tempPageObject.DataLayout.Name.Contains("TitleRegion") Then
                layoutTypeData = "TitleRegion"
            ElseIf tempPageObject.DataLayout.Name.StartsWith("Action") And tempPageObject.DataLayout.Name.EndsWith("Panel") _
                Or tempPageObject.DataLayout.Name.Contains("ButtonsPanel") Then
                ' And binds tighter than Or, so the condition reads as (starts with Action and
                ' ends with Panel) or contains ButtonsPanel.
                layoutTypeData = "ActionPanel"
            ElseIf tempPageObject.DataLayout.Name.Contains("PanelHeader") Then
                layoutTypeData = "PanelHeader"
            ElseIf tempPageObject.DataLayout.Name.Contains("BlankFramePanel") Then
                layoutTypeData = "BlankFramePanel"
            ElseIf tempPageObject.DataLayout.Name.Contains("BlankPanelWithHeader") Then
                'select with quick view -> detail view
                layoutTypeData = "RecordPanel"
            ElseIf tempPageObject.DataLayout.Name.Contains("BlankPanelNoHeader") Then
                'partial layout
                layoutTypeData = "RecordGrid"
            ElseIf tempPageObject.DataLayout.Name.Contains("Header") Then
                If tempPageObject.DataLayout.PanelControlName = "SelectorTableControl" Then
                    layoutTypeData = "SelectorHeader"
                Else
                    layoutTypeData = "PanelHeader"
                End If
            ElseIf tempPageObject.DataLayout.Name.Contains("ActionSearch") Then
                layoutTypeData = "SelectorHeader"
            ElseIf tempPageObject.DataLayout.Name.Contains("PaginationPanel") Then
                layoutTypeData = "PaginationPanel"
            Else
                'other blank panel(TitleRegion, RA).
                'don't set background image for now
                layoutTypeData = Designer.LayoutType.BlankPanel.ToString()
            End If
        End If
        If tempPageObject.DataLayout.Type = Designer.LayoutType.PageSectionRegion Then
            If tempPageObject.DataLayout.Name.Contains("Filters") Then
                ' A PageSectionRegion keeps its type name unless its name contains "Filters".
                layoutTypeData = "Filters"
            End If
        End If
        Return layoutTypeData
    End Function

    ''' <summary>
    ''' Finds the panel style for the XML lookup, starting from Record. The style comes from the
    ''' component that the node, its grandchild or a later node names in the page's component
    ''' definition. A few PanelStyle attribute values then override it. Mobile styles also move the
    ''' base style into panelControlType.
    ''' </summary>
    Private Function GetRegionAreaName(ByVal node As TreeNode) As PanelDescription
        Dim regionDescription As PanelDescription
        Dim currentPageObject As LayoutChangeUtils.PageTreeObject
        Dim compositor As Cdf.ComponentAttributeGroup
        Dim compDefinition As Cdf.ComponentDefinition
        Dim panelstyleName As String
        Dim validDataLayout As Boolean = False
        Dim regionAreaName1 As String

        ' Record stays the style whenever no component is found.
        regionDescription.panelStyle = PanelStyle.Record.ToString()

        ' This is the component definition from the current state manager.
        ' GetTypeFromNextNodePanel checks against the same one.
        compDefinition = MainForm.Instance.CurrentStateManager.CDF

        ' A tag-less node, such as the copied root, takes its style from its first grandchild.
        ' Only a grandchild of type PageScrollRegion changes the style, to Table.
        If node.Tag Is Nothing AndAlso Not node.FirstNode Is Nothing AndAlso Not node.FirstNode.FirstNode Is Nothing Then

            Dim tempPageobject1 As LayoutChangeUtils.PageTreeObject = CType(node.FirstNode.FirstNode.Tag, LayoutChangeUtils.PageTreeObject)
            If Not tempPageobject1.DataLayout.PanelControlName Is "" Then
                compositor = compDefinition.GetCompositor(tempPageobject1.DataLayout.PanelControlName, False)
                panelstyleName = MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CompDef.GetCompositorAttribute(tempPageobject1.DataLayout.PanelControlName, "PanelStyle")

                If tempPageobject1.DataLayout.Type = Designer.LayoutType.PageScrollRegion Then
                    regionDescription.panelStyle = PanelStyle.Table.ToString()
                End If
            End If
        ElseIf Not node.Tag Is Nothing Then
            currentPageObject = CType(node.Tag, LayoutChangeUtils.PageTreeObject)
            ' A page's own layout names the page, no component of it: it takes the next panel's style.
            If compDefinition.IsCompositorExisting(currentPageObject.DataLayout.PanelControlName) Then
                ' The node names a component, so the component's Type becomes the style, and its
                ' PanelStyle attribute feeds the overrides below.
                Dim tempPageobject As LayoutChangeUtils.PageTreeObject = CType(node.Tag, LayoutChangeUtils.PageTreeObject)
                compositor = compDefinition.GetCompositor(tempPageobject.DataLayout.PanelControlName, False)
                panelstyleName = MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CompDef.GetCompositorAttribute(currentPageObject.DataLayout.PanelControlName, "PanelStyle")
                regionDescription.panelStyle = compositor.Type.ToString()
            ElseIf currentPageObject.DataLayout.Type = Designer.LayoutType.BlankPanel Or currentPageObject.DataLayout.Type = Designer.LayoutType.Panel Then
                ' A BlankPanel or Panel without a component of its own keeps the Record style.
                regionAreaName1 = PanelStyle.Record.ToString()

            Else
                ' Starts from the node itself, which names no component, and walks forward in
                ' visible order to the first node that does. If none is found, the style stays
                ' Record.
                Dim treenode1 As TreeNode = GetTypeFromNextNodePanel(node)
                If Not treenode1 Is Nothing Then
                    Dim tempPageobject1 As LayoutChangeUtils.PageTreeObject = CType(treenode1.Tag, LayoutChangeUtils.PageTreeObject)

                    compositor = compDefinition.GetCompositor(tempPageobject1.DataLayout.PanelControlName, False)


                    panelstyleName = MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CompDef.GetCompositorAttribute(tempPageobject1.DataLayout.PanelControlName, "PanelStyle")

                    regionDescription.panelStyle = compositor.Type.ToString()
                End If
            End If
        End If

        ' If no component was looked up, panelstyleName is Nothing. VB compares that as an empty
        ' string, so none of these branches match.
        If panelstyleName = Designer.StyleNameEnum.SearchShowTable.ToString Then
            regionDescription.panelStyle = Designer.StyleNameEnum.SearchShowTable.ToString
            'workflow
        ElseIf panelstyleName = Designer.StyleNameEnum.SearchEditRec_EDTB_Parent.ToString OrElse _
                panelstyleName = Designer.StyleNameEnum.SelectShowRec_DTB_Parent.ToString OrElse _
                panelstyleName = Designer.StyleNameEnum.SelectEditRec_EDTB_Parent.ToString OrElse _
                panelstyleName = Designer.StyleNameEnum.SearchShowRec_DTB_Parent.ToString Then
            If Not node.Tag Is Nothing Then
                ' Workflow styles apply only to nodes whose layout name contains Filter or
                ' ActionsPanel. Other nodes keep the style found above.
                If currentPageObject.DataLayout.Name.Contains("Filter") OrElse currentPageObject.DataLayout.Name.Contains("ActionsPanel") Then
                    regionDescription.panelStyle = PanelStyle.WorkFlow.ToString()
                End If
            End If
            'mobile
        ElseIf panelstyleName = Designer.StyleNameEnum.AddRecMobile_DTB_Child.ToString OrElse _
                panelstyleName = Designer.StyleNameEnum.AddRecMobile_DTB_Parent.ToString OrElse _
                panelstyleName = Designer.StyleNameEnum.EditRecMobile_DTB_Child.ToString OrElse _
                panelstyleName = Designer.StyleNameEnum.EditRecMobile_DTB_Parent.ToString OrElse _
                panelstyleName = Designer.StyleNameEnum.ShowRecMobile_DTB_Child.ToString OrElse _
                panelstyleName = Designer.StyleNameEnum.ShowRecMobile_DTB_Parent.ToString OrElse _
                panelstyleName = Designer.StyleNameEnum.ShowTableMobile_DTB_Child.ToString OrElse _
                panelstyleName = Designer.StyleNameEnum.ShowTableMobile_DTB_Parent.ToString OrElse _
                panelstyleName = Designer.StyleNameEnum.ShowTableMobile.ToString Then
            ' The earlier style becomes the control type. For example, a component of type Table
            ' with a mobile style gives PanelStyle "Mobile" and PanelControlType "Table" in the
            ' XPath.
            regionDescription.panelControlType = regionDescription.panelStyle.ToString()
            regionDescription.panelStyle = PanelStyle.Mobile.ToString()
        ElseIf panelstyleName = Designer.StyleNameEnum.ShowQuickSelectorTable.ToString Then
            regionDescription.panelStyle = "QuickSelector"
        End If


        Return regionDescription
    End Function
    ''' <summary>
    ''' Climbs from a node through parents while the node is a PageSectionRegionInside, and returns
    ''' the first node that is not. A Root node is returned as it is. Each node on the way must
    ''' carry a PageTreeObject Tag.
    ''' </summary>
    Public Function GetPreviousNodePanel(ByVal treeNode As TreeNode) As TreeNode
        Dim newTreeNode As TreeNode = treeNode
        Dim currentPageObject As LayoutChangeUtils.PageTreeObject
        currentPageObject = CType(treeNode.Tag, LayoutChangeUtils.PageTreeObject)
        If currentPageObject.DataLayout.Type = Designer.LayoutType.Root Then
        ElseIf currentPageObject.DataLayout.Type = Designer.LayoutType.PageSectionRegionInside Then
            newTreeNode = GetPreviousNodePanel(treeNode.Parent)
        End If
        Return newTreeNode
    End Function

    ''' <summary>
    ''' A BlankPanel node is replaced by what GetPreviousNodePanel returns for its parent. Any other
    ''' node is returned unchanged.
    ''' </summary>
    Public Function GetPreviousNodePanel1(ByVal treeNode As TreeNode) As TreeNode
        Dim newTreeNode As TreeNode = treeNode
        Dim currentPageObject As LayoutChangeUtils.PageTreeObject
        currentPageObject = CType(treeNode.Tag, LayoutChangeUtils.PageTreeObject)
        If currentPageObject.DataLayout.Type = Designer.LayoutType.Root Then
        ElseIf currentPageObject.DataLayout.Type = Designer.LayoutType.BlankPanel Then
            newTreeNode = GetPreviousNodePanel(treeNode.Parent)
        End If
        Return newTreeNode
    End Function

    ''' <summary>
    ''' Starts with the node itself and walks forward in visible order until a node's
    ''' PanelControlName names a component of the page. While the tree is fully expanded, visible
    ''' order is preorder. Returns Nothing at the end of the visible nodes or at a node without a
    ''' Tag. Recursion depth grows with each skipped node.
    ''' </summary>
    Public Function GetTypeFromNextNodePanel(ByVal treeNode As TreeNode) As TreeNode
        If treeNode Is Nothing Then
        ElseIf treeNode.Tag Is Nothing Then

        Else
            Dim newTreeNode As TreeNode = treeNode
            Dim currentPageObject As LayoutChangeUtils.PageTreeObject = CType(treeNode.Tag, LayoutChangeUtils.PageTreeObject)
            If Not MainForm.Instance.CurrentStateManager.CDF.IsCompositorExisting(currentPageObject.DataLayout.PanelControlName) Then
                newTreeNode = GetTypeFromNextNodePanel(treeNode.NextVisibleNode)
            End If
            Return newTreeNode
        End If
    End Function
#End Region

#Region "Types"
    ''' <summary>
    ''' Holds the two keys for the XPath in SetLayoutTypeImagePath. panelStyle picks the PanelStyle
    ''' element, and a panelControlType other than Nothing adds a PanelControlType step beneath it.
    ''' </summary>
    Public Structure PanelDescription
        Public panelStyle As String
        Public panelControlType As String
    End Structure

    ''' <summary>
    ''' Its member names supply some of the panelStyle strings. Others, such as SearchShowTable and
    ''' QuickSelector, are set directly as text.
    ''' </summary>
    Private Enum PanelStyle
        Table
        Record
        ShowSearchTable
        WorkFlow
        Mobile
    End Enum

#End Region


End Class

End Namespace
