' Maintains the designer page's object tree, a TreeView whose node tags are
' LayoutChangeUtils.PageTreeObject values carrying a DataLayout, a parser Tag and a parent row
' section type. Lookups find a node by exact text with a depth-first search, and helpers either
' collect a node's descendants with their compositors, cloned layouts or parser tags, or walk
' upward to find the enclosing gen:table/gen:record, an inherited layout or a detail row section.
' RefreshTree rebuilds the tree from CompDef, restores the selection, then shows either the block
' editor or the live preview browser. The Shared members always read the selection of
' MainForm.Instance.CurrentDesignAndPreviewPage, not of the instance they are called on.
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports System.Drawing

Imports System.Drawing.Drawing2D
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.Cdf.Constants
Imports GalvaVik.Designer.Constants

Imports GalvaVik.Designer.CustomDataGrid
Imports GalvaVik.Designer.AppInfoSettings
Imports GalvaVik.Designer.SupportedDataType

Imports GalvaVik.Designer.SharedUtils
Imports Crownwood.DotNetMagic.Controls
Imports GalvaVik.DesignerUI.Main
Imports SHDocVw

Imports GalvaVik.Designer.Parser
Imports Tag = GalvaVik.Parser.Tag

Namespace DesignerUI

Partial Class DesignAndPreviewPage
  Inherits System.Windows.Forms.UserControl

#Region "Members"

#End Region      'Members

#Region "Tree Related methods"

    ''' <summary>
    ''' Depth-first pre-order search from the given node that returns the first node whose Text
    ''' equals name. If two nodes share a text, the one reached earlier (parent before children,
    ''' earlier siblings first) wins.
    ''' </summary>
    Private Function GetTreeNode(ByVal node As TreeNode, ByVal name As String) As TreeNode
        If node Is Nothing OrElse name Is Nothing OrElse name.Trim = "" Then
            ' In .NET 2.0, System.Web.UI.Page may return Nothing for tag.Name while Prescreens() in .NET 1.1
            ' Unable to resolve the difference, reported to MS. This is just to make it tolreated for the time being
            Return Nothing
        End If

        ' The comparison is ordinary, case-sensitive string equality on the display text, not on
        ' the parser tag's identifier.
        If node.Text = name Then Return node

        If node.Nodes Is Nothing OrElse node.Nodes.Count = 0 Then Return Nothing

        For Each tNode As TreeNode In node.Nodes
            Dim itemNode As TreeNode = GetTreeNode(tNode, name)
            If itemNode IsNot Nothing Then Return itemNode
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Builds a subtree from newParentDL and dLs and appends it under parentNode. When newParentDL
    ''' is given, the parent's stored layout is replaced even if no subtree results, so a False
    ''' return does not mean the tree was left untouched.
    ''' </summary>
    Friend Shared Function InsertNewNodeToTree(ByVal parentNode As TreeNode, _
                                                ByVal newParentDL As DataLayout, _
                                                ByVal dLs As DataLayout(), _
                                                ByVal panelName As String) As Boolean
        Dim newTreeNode As TreeNode = LayoutChangeUtils.GetTreeFromDLArray(newParentDL, dLs, panelName)
        If newParentDL IsNot Nothing Then
            ' Requires parentNode.Tag to hold a PageTreeObject; any other tag makes this cast
            ' throw.
            Dim pto As LayoutChangeUtils.PageTreeObject = CType(parentNode.Tag, LayoutChangeUtils.PageTreeObject)
            pto.DataLayout = newParentDL
            parentNode.Tag = pto
        End If

        If newTreeNode Is Nothing Then Return False

        parentNode.Nodes.Add(newTreeNode)
        Return True

    End Function

    ''' <summary>
    ''' Looks the node up by text, moves the selection off it if needed, removes it and then
    ''' rebuilds the breadcrumb from the new state.
    ''' </summary>
    Friend Sub DeleteNode(ByVal nodeName As String)
        Dim node As TreeNode = Me.GetTreeNode(nodeName)

        If node IsNot Nothing Then
            ' if the node to be deleted is the selected one, set selected node to be its parent
            If Me.pageObjectTree.SelectedNode IsNot Nothing _
                            AndAlso Me.pageObjectTree.SelectedNode.Text = node.Text Then
                ' The selected node is compared with the deleted one by text only; when it is the
                ' root there is no parent, and the selection is left alone.
                Dim parentNode As TreeNode = Me.pageObjectTree.SelectedNode.Parent
                If parentNode IsNot Nothing Then
                    Me.pageObjectTree.SelectedNode = parentNode
                End If
            End If
            Me.pageObjectTree.Nodes.Remove(node)
            Me.RefreshBreadCrumb()
        End If

    End Sub

    Friend Function GetSubNodes(ByVal nodeName As String) As ArrayList
        Dim node As TreeNode = Me.GetTreeNode(nodeName)
        Return GetSubNodes(node)
    End Function

    ''' <summary>
    ''' Returns every descendant, but not in pre-order: first all direct children, then each child's
    ''' descendants in turn. For root A with children B and C, where B has child D, the result is B,
    ''' C, D. A Nothing node gives an empty list, never Nothing.
    ''' </summary>
    Friend Function GetSubNodes(ByVal node As TreeNode) As ArrayList
        Dim list As ArrayList = New ArrayList
        If node IsNot Nothing Then
            list.AddRange(node.Nodes)

            For Each eachNode As TreeNode In node.Nodes
                Dim subList As ArrayList = GetSubNodes(eachNode)
                If subList IsNot Nothing Then list.AddRange(subList)
            Next

        End If

        Return list
    End Function

#Region "Get CBF in subLayout from tree, useful it deleting sublayouts"
    Friend Function GetSubNodesCBFInSubLayout(ByVal nodeName As String, ByVal includeSelf As Boolean) As ComponentAttributeGroup()
        Dim node As TreeNode = Me.GetTreeNode(nodeName)
        Return GetSubNodesCBFInSubLayout(node, includeSelf)
    End Function

    ''' <summary>
    ''' Collects compositors for the subtree. With includeSelf, the node itself is looked up by its
    ''' Text, while descendants are looked up by their parser tag Identifier. If the node has no
    ''' DataLayout, descendants are skipped and only the node itself can appear.
    ''' </summary>
    Friend Function GetSubNodesCBFInSubLayout(ByVal node As TreeNode, ByVal includeSelf As Boolean) As ComponentAttributeGroup()
        Dim list As ArrayList = New ArrayList
        If node IsNot Nothing Then
            Dim nodes As ArrayList = GetSubNodes(node)

            If includeSelf Then
                If node.Text <> "" AndAlso CompDef.IsCompositorExisting(node.Text) Then list.Add(CompDef.GetCompositor(node.Text, False))
            End If

            ' Don't want to count the unlinked subpanel case which doesn't have a DL
            If Me.GetDataLayoutFromNode(node) IsNot Nothing Then
                For Each eachNode As TreeNode In nodes
                    Dim tag As Parser.Tag = Me.GetParserTagFromNode(eachNode)
                    If tag IsNot Nothing AndAlso tag.HasIdentifier AndAlso CompDef.IsCompositorExisting(tag.Identifier) Then
                        list.Add(CompDef.GetCompositor(tag.Identifier, False))
                    End If
                Next
            End If

        End If

        Return CType(list.ToArray(GetType(ComponentAttributeGroup)), ComponentAttributeGroup())
    End Function

    Friend Function GetSubNodeDataLayoutInSubLayout(ByVal nodeName As String, ByVal includeSelf As Boolean) As DataLayout()
        Dim node As TreeNode = Me.GetTreeNode(nodeName)
        Return GetSubNodeDataLayoutInSubLayout(node, includeSelf)
    End Function

    ''' <summary>
    ''' Same rule as the compositor version: descendants count only when the node itself has a
    ''' DataLayout. The result holds clones, so the caller gets copies rather than the objects
    ''' stored in the tree.
    ''' </summary>
    Friend Function GetSubNodeDataLayoutInSubLayout(ByVal node As TreeNode, ByVal includeSelf As Boolean) As DataLayout()
        Dim list As ArrayList = New ArrayList

        If node IsNot Nothing Then

            Dim subNodes As ArrayList = GetSubNodes(node)
            Dim dl As DataLayout = GetDataLayoutFromNode(node)
            If includeSelf AndAlso dl IsNot Nothing Then list.Add(dl.Clone)

            If Me.GetDataLayoutFromNode(node) IsNot Nothing Then
                For Each eachNode As TreeNode In subNodes
                    dl = GetDataLayoutFromNode(eachNode)
                    If dl IsNot Nothing Then list.Add(dl.Clone)
                Next
            End If
        End If

        Return CType(list.ToArray(GetType(DataLayout)), DataLayout())
    End Function
#End Region

    ''' <summary>
    ''' Finds the node by text and passes withLocalName on as the tag-name filter.
    ''' </summary>
    Friend Function GetSubNodeParserTagByName(ByVal nodeName As String, _
                                          ByVal includeSelf As Boolean, _
                                          ByVal insideItemTemplateOnly As Boolean, _
                                          ByVal withLocalName As String) As Parser.Tag()
        Dim node As TreeNode = Me.GetTreeNode(nodeName)
        Return GetSubNodeParserTag(node, includeSelf, insideItemTemplateOnly, withLocalName)

    End Function

    ' Return all subnodes (children) of a tree node. If the tree node is nothing, choose the first node in tree
    Friend Function GetSubNodeParserTag(ByVal node As TreeNode, _
                                        ByVal includeSelf As Boolean, _
                                        ByVal insideItemTemplateOnly As Boolean, _
                                        ByVal withName As String) As Parser.Tag()
        ' Result order is the node's own tag first when includeSelf applies, then descendants in
        ' the order GetSubNodes gives.
        Dim list As ArrayList = New ArrayList

        ' With no node given, the search starts at the root, which must then exist.
        If node Is Nothing Then node = (Me.pageObjectTree.Nodes(0))

        If node IsNot Nothing Then
            Dim nodes As ArrayList = GetSubNodes(node)

            Dim tag As Parser.Tag = GetParserTagFromNode(node)

            If includeSelf AndAlso tag IsNot Nothing Then
                ' Tag names are compared after upper-casing both sides, so "gen:Record" matches
                ' "GEN:RECORD". An empty withName disables the filter and accepts every tag.
                If StringUtils.InvariantUCase(tag.Name) = StringUtils.InvariantUCase(withName) OrElse withName = "" Then
                    If Not insideItemTemplateOnly Then
                        list.Add(tag)
                    Else
                        ' Only add it if it's 'inside item tempalte'
                        If CompDef.IsCompositorExisting(tag.Identifier) Then
                            Dim compose As ComponentAttributeGroup = CompDef.GetCompositor(tag.Identifier, False)
                            If compose IsNot Nothing AndAlso compose.IsAttributePresent("InsideItemTemplate") _
                                  AndAlso Convert.ToBoolean(compose.GetAttribute("InsideItemTemplate", Nothing)) Then
                                list.Add(tag)
                            End If
                        End If
                    End If
                End If
            End If

            For Each eachNode As TreeNode In nodes
                tag = GetParserTagFromNode(eachNode)
                If tag IsNot Nothing Then
                    If StringUtils.InvariantUCase(tag.Name) = StringUtils.InvariantUCase(withName) OrElse withName = "" Then
                        If Not insideItemTemplateOnly Then
                            list.Add(tag)
                        Else
                            If CompDef.IsCompositorExisting(tag.Identifier) Then
                                Dim compose As ComponentAttributeGroup = CompDef.GetCompositor(tag.Identifier, False)
                                If compose IsNot Nothing AndAlso compose.IsAttributePresent("InsideItemTemplate") _
                                      AndAlso Convert.ToBoolean(compose.GetAttribute("InsideItemTemplate", Nothing)) Then
                                    list.Add(tag)
                                End If
                            End If
                        End If
                    End If
                End If
            Next

        End If

        Return CType(list.ToArray(GetType(Tag)), Tag())
    End Function

    ''' <summary>
    ''' Descendants are found under the node still named oldName, so this must run before that
    ''' node's text is changed. Only layouts whose PanelControlName exactly equals oldName are
    ''' rewritten.
    ''' </summary>
    Friend Sub RenameParentControlInNodes(ByVal oldName As String, ByVal newName As String)
        Dim list As ArrayList = Me.GetSubNodes(oldName)

        For Each node As TreeNode In list
            Dim dl As DataLayout = GetDataLayoutFromNode(node)
            If dl IsNot Nothing Then
                If dl.PanelControlName = oldName Then dl.PanelControlName = newName
            End If
        Next

    End Sub

    Friend Function GetDataLayoutForGenTag(ByVal tag As Parser.Tag) As DataLayout
        ' A tag needs a non-empty name attribute to qualify, but the tree lookup itself uses the
        ' tag's Identifier.
        If tag Is Nothing OrElse tag.GetAttribute("name") = "" Then Return Nothing

        ' Search for the panel DL from the treeview
        Dim node As TreeNode = Me.GetTreeNode(tag.Identifier)
        If node IsNot Nothing AndAlso node.Tag IsNot Nothing Then Return GetDataLayoutFromNode(node)

        Return Nothing
    End Function

    ''' <summary>
    ''' Returns Nothing when nothing is selected on the current page, and otherwise the name of the
    ''' enclosing generator for the selected node.
    ''' </summary>
    Friend Shared Function GetInsideControl() As String
        If Main.MainForm.Instance.CurrentDesignAndPreviewPage.pageObjectTree.SelectedNode Is Nothing Then
            Return Nothing
        Else
            Dim tNode As TreeNode = Main.MainForm.Instance.CurrentDesignAndPreviewPage.pageObjectTree.SelectedNode
            Return GetInsideControl(tNode)
        End If
    End Function

    Friend Shared Function GetDataLayoutInherited() As DataLayout
        If Main.MainForm.Instance.CurrentDesignAndPreviewPage.pageObjectTree.SelectedNode Is Nothing Then
            Return Nothing
        Else
            Dim tNode As TreeNode = Main.MainForm.Instance.CurrentDesignAndPreviewPage.pageObjectTree.SelectedNode
            Return GetDataLayoutInherited(tNode)
        End If
    End Function

    ''' <summary>
    ''' Climbs from the node toward the root, skipping nodes without a layout and blank panels. A
    ''' cross-tab layout ends the search with Nothing instead of being returned or skipped. Example:
    ''' blank panel under a Data panel gives the Data layout; blank panel under a cross-tab gives
    ''' Nothing.
    ''' </summary>
    Private Shared Function GetDataLayoutInherited(ByVal tNode As TreeNode) As DataLayout
        Dim dl As DataLayout = GetDataLayoutFromNode(tNode)

        If dl Is Nothing OrElse dl.Type = LayoutType.Blank Then
            ' if current panel is blank panel, go back and get the parent until a database object is found
            If tNode.Parent Is Nothing Then
                Return Nothing
            Else
                Return GetDataLayoutInherited(tNode.Parent)
            End If
        ElseIf dl.Type = LayoutType.CrossTab Then
            Return Nothing
        Else
            Return dl
        End If
    End Function

    Friend Function GetPanelParentLayout() As DataLayout
        If Main.MainForm.Instance.CurrentDesignAndPreviewPage.pageObjectTree.SelectedNode Is Nothing Then
            Return Nothing
        Else
            Dim tNode As TreeNode = Main.MainForm.Instance.CurrentDesignAndPreviewPage.pageObjectTree.SelectedNode
            Return GetBlankPanelParentLayout(tNode)
        End If

    End Function

    ''' <summary>
    ''' Same upward walk as GetDataLayoutInherited, except that a cross-tab layout is returned like
    ''' any other non-blank layout.
    ''' </summary>
    Private Shared Function GetBlankPanelParentLayout(ByVal tNode As TreeNode) As DataLayout
        Dim dl As DataLayout = GetDataLayoutFromNode(tNode)

        If dl Is Nothing OrElse dl.Type = LayoutType.Blank Then
            ' if current panel is blank panel, go back and get the parent until a database object is found
            If tNode.Parent Is Nothing Then
                Return Nothing
            Else
                Return GetBlankPanelParentLayout(tNode.Parent)
            End If
        Else
            Return dl
        End If
    End Function


    ''' <summary>
    ''' Walks upward and returns the name attribute of the nearest gen:table or gen:record, checking
    ''' the node itself before its ancestors. The root is never checked, because reaching a
    ''' parentless node returns "".
    ''' </summary>
    Private Shared Function GetInsideControl(ByVal tNode As TreeNode) As String
        If tNode Is Nothing Then Return ""
        If tNode.Parent Is Nothing Then Return ""
        Dim parentTNode As TreeNode
        Dim objTag As Tag = Nothing
        parentTNode = tNode.Parent
        objTag = GetParserTagFromNode(tNode)
        If objTag Is Nothing Then
            ' A node without a parser tag borrows its parent's tag, so the parent may be examined
            ' here and again on the recursive call; the result is the same either way.
            objTag = GetParserTagFromNode(parentTNode)
        End If
        If objTag Is Nothing Then Return ""
        If objTag.Name <> "" Then
            If objTag.Name.ToUpper = "GEN:TABLE" OrElse objTag.Name.ToUpper = "GEN:RECORD" Then
                Return objTag.GetAttribute("name")
            End If
        End If
        Return GetInsideControl(parentTNode)
    End Function

    Friend Function GetInsideControl(ByVal tagName As String) As String
        If tagName Is Nothing OrElse tagName = "" OrElse tagName.Trim = "" Then Return ""
        Dim tNode As TreeNode
        tNode = GetTreeNode(tagName)
        Return GetInsideControl(tNode)
    End Function

    ''' <summary>
    ''' Unlike GetInsideControl, this examines the named node itself even when it is the root, then
    ''' continues upward from it.
    ''' </summary>
    Friend Function GetInsideControlFromParent(ByVal parentTagName As String) As String
        Dim parentTNode As TreeNode = GetTreeNode(parentTagName)
        If parentTNode Is Nothing Then Return ""
        Dim objTag As Tag
        objTag = GetParserTagFromNode(parentTNode)
        If objTag IsNot Nothing AndAlso objTag.Name <> "" Then
            If objTag.Name.ToUpper = "GEN:TABLE" OrElse objTag.Name.ToUpper = "GEN:RECORD" Then
                Return objTag.GetAttribute("name")
            End If
        End If
        Return GetInsideControl(parentTNode)
    End Function

    ''' <summary>
    ''' True only when the current page's selected node is a blank panel whose parent row section is
    ''' the detail row section; any other selection gives False.
    ''' </summary>
    Friend Shared Function GetInsideItemTemplateForBlankPanel() As Boolean
        Dim section As GalvaVik.Designer.RowSectionType
        If Main.MainForm.Instance.CurrentDesignAndPreviewPage.pageObjectTree.SelectedNode Is Nothing Then
            Return False
        Else
            Dim tNode As TreeNode = Main.MainForm.Instance.CurrentDesignAndPreviewPage.pageObjectTree.SelectedNode
            Dim dl As DataLayout = GetDataLayoutFromNode(tNode)
            If dl Is Nothing Then Return False
            If dl.Type = LayoutType.Blank Then
                section = GetParentRowTypeFromNode(tNode)
                If section = GalvaVik.Designer.RowSectionType.DetailRowSection Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' Blank panels defer to the shared blank-panel check, and the root always gives False. A
    ''' detail section argument gives True at once. Otherwise the loop looks for a detail parent row
    ''' section among the selected node and its ancestors.
    ''' </summary>
    Friend Function GetInsideitemTemplateOfCurrentLayout(ByVal section As GalvaVik.Designer.RowSectionType) As Boolean

        Dim dl As DataLayout
        Dim selectedNode As TreeNode = GetSelectedTreeNode()
        If selectedNode Is Nothing Then Return False
        dl = GetDataLayoutFromNode(selectedNode)
        If dl IsNot Nothing AndAlso dl.Type = LayoutType.Blank Then
            Return GetInsideItemTemplateForBlankPanel()
        End If

        If selectedNode.Parent Is Nothing Then Return False

        If section = GalvaVik.Designer.RowSectionType.DetailRowSection Then
            Return True
        Else
            Dim parentNode As TreeNode = selectedNode.Parent
            If parentNode Is Nothing Then Return False
            ' The walk starts at the selected node itself, not at its parent.
            Dim parentTreeNode As TreeNode = selectedNode
            While parentTreeNode IsNot Nothing
                If parentTreeNode.Tag Is Nothing Then Exit While
                ' Every node visited must carry a PageTreeObject tag, or this cast throws.
                Dim tag As Tag = CType(parentTreeNode.Tag, LayoutChangeUtils.PageTreeObject).Tag
                If tag Is Nothing Then Exit While
                ' if the tree node is a generator outside the panel
                If tag.Name.ToUpper = "GEN:TABLE" Then Exit While
                If tag.Name.ToUpper = "GEN:RECORD" Then Exit While
                If CType(parentTreeNode.Tag, LayoutChangeUtils.PageTreeObject).ParentRowSectionType = GalvaVik.Designer.RowSectionType.DetailRowSection Then Return True
                parentTreeNode = parentTreeNode.Parent
            End While
        End If
        Return False

    End Function

    ''' <summary>
    ''' layout must not be Nothing. Blank layouts use the current page's selection with the
    ''' blank-panel rule, and other layouts use the current page's section walk.
    ''' </summary>
    Friend Shared Function GetInheritedInsideItemTemplate(ByVal layout As DataLayout, ByVal rowSectionType As GalvaVik.Designer.RowSectionType) As Boolean
        Dim currentForm As Main.MainForm = Main.MainForm.Instance
        Dim currentPage As DesignAndPreviewPage = currentForm.CurrentDesignAndPreviewPage

        If layout.Type = LayoutType.Blank Then
            Return GetInsideItemTemplateForBlankPanel()
        Else
            Return currentPage.GetInsideitemTemplateOfCurrentLayout(rowSectionType)
        End If

    End Function

    ' return true if and only if the object inside a record is inside its item template
    Friend Function GetInsideItemTemplate(ByVal tagname As String) As Boolean
        ' The answer depends only on the parent row section reported for the named node; unknown
        ' names and the root give False.
        Dim tNode As TreeNode = GetTreeNode(tagname)

        If tNode Is Nothing Then Return False
        If tNode.Parent Is Nothing Then Return False

        Dim sectionType As GalvaVik.Designer.RowSectionType
        sectionType = GetParentRowTypeFromNode(tNode)

        If sectionType = GalvaVik.Designer.RowSectionType.DetailRowSection Then Return True

        Return False

    End Function


    ''' <summary>
    ''' Has a side effect: when nothing is selected but the tree has nodes, the root becomes the
    ''' selection and is returned.
    ''' </summary>
    Friend Function GetSelectedTreeNode() As TreeNode
        If pageObjectTree IsNot Nothing AndAlso pageObjectTree.SelectedNode IsNot Nothing Then
            Return (pageObjectTree.SelectedNode)
        End If

        If pageObjectTree IsNot Nothing AndAlso pageObjectTree.Nodes.Count > 0 Then ' QC6162
            pageObjectTree.SelectedNode = pageObjectTree.Nodes(0)
            Return Me.pageObjectTree.SelectedNode
        End If

        Return Nothing
    End Function

    Friend Function SetSelectedTreeNode(ByVal nodeName As String, ByVal toRefreshBlockEditor As Boolean) As TreeNode
        If nodeName Is Nothing OrElse nodeName.Trim = "" Then Return Nothing
        ' While the block editor refreshes (its grid raising tag changes) the tree stays on the layout the editor shows.
        If _inRefreshBlockEditor Then Return Nothing

        ' If the value is the same as existing, also need to 'refresh' in order to re-sync with java script
        ' need to commit the changes here because 'RefreshBlockEditor' calls UpdateUndoBuffer
        ' which in turn creates a new createnodebaseline which should have the changes committed.
        Me.blockEditor.CommitChanges()
        ' The block editor's changes are committed before this check, so the commit happens even
        ' for "Master page", which is never selected.
        If nodeName = "Master page" Then Return Nothing

        If Me.pageObjectTree Is Nothing OrElse Me.pageObjectTree.Nodes.Count = 0 Then Return Nothing

        Dim returnNode As TreeNode = GetTreeNode(nodeName)
        If returnNode IsNot Nothing Then

            Me.pageObjectTree.SelectedNode = returnNode

            ' programmaticSelect is True only for the duration of the dropdown update.
            programmaticSelect = True
            Me.DropDownNavigationList.SetSelectedItem(returnNode.Text)
            programmaticSelect = False

            ' In live preview the block editor is not refreshed; the selection, dropdown, history
            ' and buttons are still updated.
            If Not ShowLivePreview Then
                If toRefreshBlockEditor Then RefreshBlockEditor(True, Nothing, Nothing, False)
            End If

            ' History entries pair the node text with the file name, so RefreshTree can later
            ' restore the last node for this page.
            _navigation.Push(returnNode.Text, DisplayFileName)

            Me.RefreshButtonsStatus()

        End If

        Return returnNode

    End Function
    ''' <summary>
    ''' Returns the tree's depth counted in edges from the start node: a leaf gives 0, and root→A→B
    ''' gives 2. An empty tree gives 0.
    ''' </summary>
    Private Function GetTreeSize(Optional ByVal root As TreeNode = Nothing) As Integer
        'routine to find the max size of the tree
        Dim size As Integer
        Dim node As TreeNode

        If root Is Nothing Then
            If Me.pageObjectTree Is Nothing OrElse Me.pageObjectTree.Nodes Is Nothing _
                    OrElse Me.pageObjectTree.Nodes.Count = 0 Then Return 0
            node = Me.pageObjectTree.Nodes(0)
        Else
            node = root
        End If

        size = 0
        If node.Nodes.Count = 0 Then Return size

        For Each [each] As TreeNode In node.Nodes
            Dim count As Integer = GetTreeSize([each])
            If count > size Then
                size = count
            End If
        Next

        Return size + 1
    End Function

    Friend Sub RefreshTree(Optional ByVal resetFlg As Boolean = False, Optional ByVal forceReinitialize As Boolean = False)
        Me.ResetCodeParser()

        ' The live-preview mode is taken from the View menu's check state each time the tree is
        ' refreshed.
        ShowLivePreview = CType(Main.MainForm.Instance.miView_LivePreview, MenuItem).Checked
        If ShowLivePreview Then
            Me.DropdownPanel.Visible = False
            Me.pnlTopLiveControl.Visible = True
            If Me.PreviewTitleBar.Text <> LivePreview Then
                Me.PreviewTitleBar.Text = LivePreview
                Me.PreviewTitleBar.PostText = ""
            End If
            qlToolTip.SetToolTip(Me.PreviewTitleBar, "")
            Me.txtURL.Enabled = True
            Me.btnPreview.Enabled = True
            Me.btnStop.Enabled = True
        Else
            Me.MobilePreviewImage.Visible = False
            Me.PreviewPanel.BackColor = _originalBackgroundColor
            Me.DockingPanel.BackColor = _originalBackgroundColor
            Me.pnlTopLiveControl.Visible = False
            Me.DropdownPanel.Visible = True
            Me.txtURL.Enabled = False
            Me.btnPreview.Enabled = False
            Me.btnStop.Enabled = False

            qlToolTip.SetToolTip(Me.PreviewTitleBar, GetTooltip())
        End If


        _previewIsPending = False

        ' The first refresh records the application directory and marks the page dirty.
        If _livePreviewPreviousAppPath Is Nothing OrElse _livePreviewPreviousAppPath.Trim = "" Then
            _livePreviewPreviousAppPath = GetApplicationDirectory()
            IsDirty = True
        End If

        If PreviousAppPath Is Nothing OrElse PreviousAppPath.Trim = "" Then
            PreviousAppPath = GetApplicationDirectory
        End If

        If ShowLivePreview Then AddWebBrowserControl()

        If Not IsNothing(frmWB) Then
            frmWB.Close()
        End If

        ' The grid position is captured before the tree is rebuilt, so the previously edited
        ' layout can be reselected afterwards and passed to RefreshBlockEditor.
        Dim oldPosition As New Position(blockEditor.DataGridEditor1.CurrentGrid.Position)
        oldPosition.Equal(MainForm.Instance.CurrentStateManager.Position)

        ' Switching to another application directory discards the navigation history, so node
        ' names from the old application are not used for restoring the selection.
        If PreviousAppPath <> GetApplicationDirectory() Then
            PreviousAppPath = GetApplicationDirectory()
            _navigation = New NavigationHistory
        End If

        If Not CompDef Is Nothing Then
            ' need to re-arrange from the compDef
            If Me.pageObjectTree IsNot Nothing Then Me.pageObjectTree.Nodes.Clear()
            ' The tree field is replaced with a newly built tree, after the old one's nodes are
            ' cleared.
            Me.pageObjectTree = LayoutChangeUtils.GetPageTreeRepresentation(CompDef)

            _treeSize = GetTreeSize()

            If Me.pageObjectTree IsNot Nothing AndAlso Me.pageObjectTree.Nodes IsNot Nothing AndAlso Me.pageObjectTree.Nodes.Count > 0 Then
                ' The root is renamed to the display file name, which GetTreeNode and the
                ' navigation history then use for it.
                Me.pageObjectTree.Nodes(0).Text = DisplayFileName

                ' Selection is restored in priority order: the layout from the old grid position,
                ' then the last history entry for this page, then a default chosen from the listed
                ' layout types in the order given.
                If oldPosition.LayoutName <> "" Then
                    Dim currentNode As TreeNode = Me.GetTreeNode(oldPosition.LayoutName)
                    If currentNode IsNot Nothing Then Me.pageObjectTree.SelectedNode = currentNode
                Else
                    ' if oldNode is last selected for this page
                    Dim lastPair As NavigationHistory.Pair = _navigation.GetLastPairForThisPage(DisplayFileName)
                    If lastPair IsNot Nothing Then
                        Dim selectNode As TreeNode = Me.GetTreeNode(lastPair.PanelName)
                        If selectNode IsNot Nothing Then Me.pageObjectTree.SelectedNode = selectNode
                    End If
                End If

                If Me.pageObjectTree.SelectedNode Is Nothing Then
                    Dim layoutTypes() As LayoutType = _
                        {LayoutType.Data, LayoutType.Unspecified, LayoutType.Cell, _
                        LayoutType.SearchForm, LayoutType.ChartLayout}
                    SelectDefaultLayoutNode(layoutTypes)
                End If
            End If
        Else
            Me.pageObjectTree.Nodes.Clear()
        End If

        If Not ShowLivePreview Then

            If Me.pageObjectTree Is Nothing Then
                ' With no tree at all, the blank page is applied instead.
                ApplyBlankPage()
            End If

            If Me.pageObjectTree IsNot Nothing AndAlso Me.pageObjectTree.SelectedNode Is Nothing _
                            AndAlso Me.pageObjectTree.Nodes.Count > 0 Then ' qc6162
                ' As a last fallback the root is selected, so the breadcrumb and history below see
                ' a selection whenever the tree has nodes.
                Me.pageObjectTree.SelectedNode = Me.pageObjectTree.Nodes(0)
            End If

            ' REFRESH breadcrumbs
            Me.RefreshBreadCrumb()

            If Me.GetSelectedTreeNode IsNot Nothing Then
                _navigation.Push(Me.GetSelectedTreeNode.Text, Me.DisplayFileName)
            End If

            Me.RefreshButtonsStatus()
        End If

        TbxTheme = CStr(AppInfoSettings.Current.GetOptionValue("Theme", Nothing, DeviceSizeEnum.Large))

        Dim needBrowser As Boolean = False
        If Not ShowLivePreview Then
            ' Block-editor mode swaps the browser for the edit panel only when the panel isn't
            ' already shown, refreshes with the saved position and ends here.
            If Not PreviewPanel.Controls.Contains(Me.BlockEditPanel) Then
                Me.RemoveWebBrowserControl()
                Me.AddBlockEditControl()
            End If
            RefreshBlockEditor(True, oldPosition, Nothing, forceReinitialize)
            Return
        End If

        ' add web browser control if needed in live preview
        Me.RemoveBlockEditControl()
        Me.AddWebBrowserControl()

        ' refresh live preview screen ... used to refresh the browser
        ' refresh preview screen ... used in 'preview' mode
        If Me.DisplayFileURL = "" Then
            _URL = GetApplicationPath("Shared", "PreviewPage.html", "")
            If VBrowser Is Nothing OrElse VBrowser.Url Is Nothing OrElse _
                        VBrowser.GetAbsolutePath() Is Nothing OrElse VBrowser.GetAbsolutePath().Replace("/"c, "\"c) <> _URL Then
                Me.NavigateinThread()
            End If
            'just display initial page
            Dim actionName As String = "Initial page"
            MainForm.Instance.CurrentStateManager.UpdateUndoBuffer(actionName, Nothing, False, False, False)
        ElseIf ShowLivePreview Then
            Me.RefreshPreview(forceReinitialize, False, "", False)
        End If

    End Sub

    ''' <summary>
    ''' Flattens the layouts of the whole tree, starting at the root, which must exist, into a new
    ''' LayoutDefinition.
    ''' </summary>
    Friend Function ReCreateLayoutDefinition() As LayoutDefinition
        Dim ld As LayoutDefinition = New LayoutDefinition()
        Dim DLArray As List(Of DataLayout) = GetDataLayoutsListFromNode(Me.pageObjectTree.Nodes(0))
        ld.Layout = DLArray.ToArray()
        Return ld
    End Function

    ''' <summary>
    ''' Collects layouts in pre-order, with the node before its children, unlike GetSubNodes.
    ''' </summary>
    Private Function GetDataLayoutsListFromNode(ByVal tn As TreeNode) As List(Of DataLayout)
        If tn Is Nothing Then
            Return Nothing
        End If
        Dim dlList As List(Of DataLayout) = New List(Of DataLayout)()
        If tn.Tag IsNot Nothing Then
            Dim dl As DataLayout = New DataLayout()
            dl = GetDataLayoutFromNode(tn)
            If dl IsNot Nothing Then
                ' The clone replaces the layout stored on the node, so the tree and the returned
                ' definition hold the same new instances. References taken from the tree earlier
                ' are no longer the tree's.
                dl = dl.Clone()
                TryCast(tn.Tag, LayoutChangeUtils.PageTreeObject).DataLayout = dl
                dlList.Add(dl)
            End If
        End If
        If tn.Nodes IsNot Nothing AndAlso tn.Nodes.Count > 0 Then
            For Each child As TreeNode In tn.Nodes
                Dim chidList As List(Of DataLayout) = GetDataLayoutsListFromNode(child)
                If chidList IsNot Nothing AndAlso chidList.Count > 0 Then
                    dlList.AddRange(chidList)
                End If
            Next
        End If
        Return dlList
    End Function
#End Region 'Tree Related methods

End Class

End Namespace
