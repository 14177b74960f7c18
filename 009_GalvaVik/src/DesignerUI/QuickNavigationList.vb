' Provides a compact drop-down navigator over a page's object tree. Initialize copies the source
' TreeView into the hidden trvCurrentTree, keeping only nodes that carry a data layout. Each
' copied node keeps the full source text in Name and a shortened label in Text. The text box shows
' the selected node's Name. Clicking the button, the text box or the link opens a
' QuickNavigationTree popup below the control. A selection coming back from the popup is looked up
' by name, selected, shown, and re-raised as SelectionChanged.
Imports System.Windows.Forms

Namespace DesignerUI
Friend Class QuickNavigationList

#Region " Private Member Variables "

    ''' <summary>
    ''' Starting height of the popup, to which every node's height is added; it is also the whole
    ''' height when the tree is empty.
    ''' </summary>
    Private Const MINIMAL_HEIGHT As Integer = 25
    ''' <summary>
    ''' Pixels of horizontal indent added per tree level when estimating how wide the popup must be.
    ''' </summary>
    Private Const IDENT As Integer = 25

    Private programmaticSelect As Boolean = False
    Private _indicatorLength As Integer
    Private _position As Integer

    ''' <summary>
    ''' Declared WithEvents so TreeForm_Selected receives its SelectedNode event; each open replaces
    ''' this reference with a new form.
    ''' </summary>
    Friend WithEvents treeForm As QuickNavigationTree

#End Region

#Region " Constructors and initializers "

    ''' <summary>
    ''' The control starts collapsed, with only the text box visible and the height set to 23
    ''' pixels.
    ''' </summary>
    Friend Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ShowBox()
    End Sub

    ''' <summary>
    ''' Only the first root node of pageObjectTree is read; any other roots are ignored.
    ''' </summary>
    Friend Sub Initialize(ByVal pageObjectTree As TreeView)

        ' The Finally block resumes layout and expands the tree on every exit path, including the
        ' early Exit Sub when there is no component definition.
        Me.SuspendLayout()
        Me.programmaticSelect = True
        Try
            Me.Enabled = True
            Me.Visible = True

            ' Clear old items
            Me.trvCurrentTree.Nodes.Clear()

            ' If no component definition, there is no data here, so disable
            If CompDef Is Nothing Then
                Me.Enabled = False
                Me.Visible = False
                Exit Sub
            End If

            ' When the source tree is empty, the list gets only a synthetic "Master page" node,
            ' and only if the component has a MasterLayout attribute. Otherwise it stays empty,
            ' and SetBox then hides the control.
            If pageObjectTree Is Nothing OrElse pageObjectTree.Nodes Is Nothing OrElse pageObjectTree.Nodes.Count = 0 Then
                If Not Me.CompDef Is Nothing Then
                    If Me.CompDef.IsSelfAttributeExisting("MasterLayout") Then

                        Dim masterTreeNode As New TreeNode
                        masterTreeNode.Text = "Master page"
                        masterTreeNode.Name = "Master page"
                        trvCurrentTree.Nodes.Add(masterTreeNode)
                        trvCurrentTree.SelectedNode = trvCurrentTree.Nodes(0)
                    End If
                End If

                SetBox()
                ShowBox()
            Else
                If Me.CompDef Is Nothing Then
                    SetBox()
                    ShowBox()
                Else
                    ' Three shapes are built. A composite copies the root's text as the root and
                    ' filters its children. A MasterLayout component puts the whole source root,
                    ' the root itself included, under a synthetic "Master page" node. Any other
                    ' component adds the root by text, leaving Name empty so lookups fall back to
                    ' Text.
                    If Me.CompDef.GetSelfAttribute("Type", Nothing) = GalvaVik.Designer.Cdf.Generated.ComponentType.Composite.ToString() Then
                        Dim rootNode As New TreeNode
                        rootNode.Text = pageObjectTree.Nodes(0).Text
                        rootNode.Name = pageObjectTree.Nodes(0).Text
                        Me.trvCurrentTree.Nodes.Add(rootNode)
                        If pageObjectTree.Nodes(0).Nodes.Count > 0 Then
                            For Each child As TreeNode In pageObjectTree.Nodes(0).Nodes
                                AddNodes(Me.trvCurrentTree.Nodes(0), child)
                            Next
                        End If
                    ElseIf Me.CompDef.IsSelfAttributeExisting("MasterLayout") Then
                        Dim masterNode As New TreeNode
                        masterNode.Text = "Master page"
                        masterNode.Name = "Master page"
                        Me.trvCurrentTree.Nodes.Add(masterNode)
                        AddNodes(Me.trvCurrentTree.Nodes(0), pageObjectTree.Nodes(0))
                    Else
                        Me.trvCurrentTree.Nodes.Add(pageObjectTree.Nodes(0).Text)
                        If pageObjectTree.Nodes(0).Nodes.Count > 0 Then
                            For Each child As TreeNode In pageObjectTree.Nodes(0).Nodes
                                AddNodes(Me.trvCurrentTree.Nodes(0), child)
                            Next
                        End If
                    End If
                    If pageObjectTree.SelectedNode Is Nothing Then
                        Me.trvCurrentTree.SelectedNode = Me.trvCurrentTree.Nodes(0)
                    Else
                        ' The source selection is matched by its Text against the copies' Name.
                        ' This works because GetTreeNode stores the unshortened source text in
                        ' Name, so shortened labels still resolve.
                        Dim selectedNode As TreeNode = GetNodeByName(pageObjectTree.SelectedNode.Text)
                        ' This node should be found in the collection, but just in case
                        If selectedNode Is Nothing Then
                            Me.trvCurrentTree.SelectedNode = Me.trvCurrentTree.Nodes(0)
                        Else
                            Me.trvCurrentTree.SelectedNode = selectedNode
                        End If

                    End If
                    SetBox()
                    ShowBox()
                End If
            End If
            Exit Sub

        Catch ee As Exception

        Finally
            Me.programmaticSelect = True
            Me.ResumeLayout()
            Me.trvCurrentTree.ExpandAll()
        End Try
    End Sub
    ''' <summary>
    ''' Removes the nodes only; visibility and the text box keep their current state.
    ''' </summary>
    Friend Sub ResetNavigationList()
        trvCurrentTree.Nodes.Clear()
    End Sub
#End Region

#Region " Properties "

    ''' <summary>
    ''' Read on every access from the main form's current state manager, so it always reflects the
    ''' component currently loaded there.
    ''' </summary>
    Private ReadOnly Property CompDef() As GalvaVik.Designer.Cdf.ComponentDefinition
        Get
            Return GalvaVik.DesignerUI.Main.MainForm.Instance.CurrentStateManager.CDF
        End Get
    End Property

    ''' <summary>
    ''' The height is MINIMAL_HEIGHT plus the height of every node at every depth, capped at 500.
    ''' The width is the widest node bound plus its indent, clamped between the control width and
    ''' twice that. For example, with a 200 px control, a depth-2 node 180 wide gives 180+50=230;
    ''' one 450 wide is clamped to 400.
    ''' </summary>
    Private Function GetTreeSize() As Drawing.Size
        Dim count As Integer = Me.trvCurrentTree.Nodes.Count
        If count <= 0 Then
            Return New Drawing.Size(Me.Size.Width, MINIMAL_HEIGHT)
        End If

        Dim mincnt As Integer = MINIMAL_HEIGHT
        Dim w As Integer = Me.Size.Width
        For Each node As TreeNode In Me.trvCurrentTree.Nodes
            Dim sw As Integer = GetSubTreeWidth(node, 0, mincnt)
            If sw > w Then
                w = sw
            End If
        Next

        ' Make limit for size of the tree
        If mincnt > 500 Then
            mincnt = 500
        End If

        If w > Me.Size.Width * 2 Then
            w = Me.Size.Width * 2
        End If

        If w < Me.Size.Width Then
            w = Me.Size.Width
        End If

        Return New Drawing.Size(w, mincnt)
    End Function

    ''' <summary>
    ''' Returns the screen point under the control's display rectangle. It is shifted left by
    ''' however much the popup is wider than the control, so both right edges line up. For example,
    ''' a 260 px popup under a 200 px control moves 60 px left.
    ''' </summary>
    Private Function GetTreePosition() As Drawing.Point
        Dim p As Drawing.Point
        Dim rect As Drawing.Rectangle = Me.DisplayRectangle
        p = New Drawing.Point(rect.Left, rect.Bottom)
        p = Me.PointToScreen(p)
        ' Adjust the position to shift the tree form, so the right bounds are matched
        Dim sz As Drawing.Size = Me.GetTreeSize()
        p.X = p.X + Me.Size.Width - sz.Width
        Return p
    End Function

    ''' <summary>
    ''' Walks depth-first and returns the widest bound-plus-indent in the subtree. The ByRef h
    ''' accumulates node heights across the whole walk, so callers pass one shared counter.
    ''' </summary>
    Private Function GetSubTreeWidth(ByVal node As TreeNode, ByVal nodeIdent As Integer, ByRef h As Integer) As Integer
        Dim w As Integer = node.Bounds.Width + nodeIdent
        h += node.Bounds.Height
        Dim cw As Integer
        If node.Nodes.Count > 0 Then
            nodeIdent += IDENT
            For Each snode As TreeNode In node.Nodes
                cw = Me.GetSubTreeWidth(snode, nodeIdent, h)
                If cw > w Then
                    w = cw
                End If
            Next
        End If

        Return w
    End Function

    ''' <summary>
    ''' The search is depth-first pre-order and returns the first match, so duplicate names resolve
    ''' to the earliest node.
    ''' </summary>
    Private Function GetNodeByName(ByVal nodeName As String) As TreeNode
        If Me.trvCurrentTree.Nodes.Count = 0 Then
            Return Nothing
        End If

        For Each node As TreeNode In Me.trvCurrentTree.Nodes
            Dim n As TreeNode = Me.GetSubNodeByName(nodeName, node)
            If Not n Is Nothing Then
                Return n
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Compares the node's Name, or its Text when Name is unset, matching how SetBox chooses what
    ''' to display.
    ''' </summary>
    Private Function GetSubNodeByName(ByVal nodeName As String, ByVal parentNode As TreeNode) As TreeNode
        If parentNode.Name IsNot Nothing AndAlso parentNode.Name IsNot "" Then
            If nodeName = parentNode.Name Then
                Return parentNode
            End If
        Else
            If nodeName = parentNode.Text Then
                Return parentNode
            End If
        End If

        If parentNode.Nodes.Count = 0 Then
            Return Nothing
        End If

        For Each n As TreeNode In parentNode.Nodes
            Dim nn As TreeNode = Me.GetSubNodeByName(nodeName, n)
            If Not nn Is Nothing Then
                Return nn
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Source nodes with a data layout are copied and their children are added under the copy.
    ''' Nodes without one are dropped, but their children are lifted to thisTreeNode. For example,
    ''' A(layout) → B(none) → C(layout) becomes A → C.
    ''' </summary>
    Private Sub AddNodes(ByVal thisTreeNode As TreeNode, ByVal sourceTreeNode As TreeNode)
        ' If the tree node is null, this cannot be the de-facto root node
        If thisTreeNode Is Nothing Then
            Exit Sub
        End If

        If DesignAndPreviewPage.GetDataLayoutFromNode(sourceTreeNode) IsNot Nothing Then
            thisTreeNode.Nodes.Add(GetTreeNode(sourceTreeNode))
            If sourceTreeNode.Nodes.Count <> 0 Then
                For Each node As TreeNode In sourceTreeNode.Nodes
                    ' The last node in thisTreeNode.Nodes is the copy added just above, so the
                    ' children attach under it.
                    AddNodes(thisTreeNode.Nodes(thisTreeNode.Nodes.Count - 1), node)
                Next
            End If
        ElseIf sourceTreeNode.Nodes.Count = 0 Then
            Exit Sub
        Else
            For Each node As TreeNode In sourceTreeNode.Nodes
                AddNodes(thisTreeNode, node)
            Next
        End If
    End Sub
    ''' <summary>
    ''' The source Tag must be a PageTreeObject, and the copy shares that same Tag. Only content
    ''' layouts get shortened labels. For example, "BlankPanelHeader" becomes "Header",
    ''' "BlankPanelX" becomes "PanelX", "PageButtonsPanel" becomes "Panel", and "CountrySelector"
    ''' becomes "Country". "BlankPanelWithHeader" and "BlankPanelNoHeader" stay unchanged.
    ''' </summary>
    Private Function GetTreeNode(ByVal sourceTreeNode As TreeNode) As TreeNode
        Dim dataLayout As LayoutChangeUtils.PageTreeObject = CType(sourceTreeNode.Tag, LayoutChangeUtils.PageTreeObject)
        Dim newNode As New TreeNode
        Dim nodeText As String = sourceTreeNode.Text
        Dim selectedItemText As String = sourceTreeNode.Text
        If dataLayout.DataLayout.Type = GalvaVik.Designer.LayoutType.ContentLayout Then
            If sourceTreeNode.Text.Contains("BlankPanel") Then
                If sourceTreeNode.Text.Contains("BlankPanelTitleRegion") OrElse _
                    sourceTreeNode.Text.Contains("BlankPanelFields") OrElse _
                    sourceTreeNode.Text.Contains("BlankPanelHeader") Then
                    nodeText = sourceTreeNode.Text.Replace("BlankPanel", "")
                    selectedItemText = sourceTreeNode.Text
                ElseIf Not sourceTreeNode.Text.Contains("BlankPanelWithHeader") AndAlso Not sourceTreeNode.Text.Contains("BlankPanelNoHeader") Then
                    nodeText = sourceTreeNode.Text.Replace("Blank", "")
                    selectedItemText = sourceTreeNode.Text
                End If
            ElseIf sourceTreeNode.Text = "PageButtonsPanel" Then
                nodeText = sourceTreeNode.Text.Replace("PageButtons", "")
                selectedItemText = sourceTreeNode.Text
            ElseIf sourceTreeNode.Text.Contains("Selector") Then
                nodeText = nodeText.Replace("Selector", "")
                selectedItemText = sourceTreeNode.Text
            End If
        End If
        newNode.Text = nodeText
        newNode.Name = selectedItemText
        newNode.Tag = sourceTreeNode.Tag
        Return newNode
    End Function
#End Region

#Region " UI Controls "

    ''' <summary>
    ''' With no nodes the whole control is hidden and disabled. Otherwise the box shows the selected
    ''' node, or the first node when none is selected. It prefers the node's Name, which holds the
    ''' full text, over its shortened Text.
    ''' </summary>
    Private Sub SetBox()
        If Me.trvCurrentTree Is Nothing _
            OrElse Me.trvCurrentTree.Nodes.Count = 0 Then
            Me.Enabled = False
            Me.Visible = False
            Exit Sub
        End If

        If Me.trvCurrentTree.SelectedNode Is Nothing Then
            If Not Me.trvCurrentTree.Nodes(0).Name Is Nothing AndAlso Not Me.trvCurrentTree.Nodes(0).Name = "" Then
                Me.tbxSelectedItem.Text = CType(Me.trvCurrentTree.Nodes(0).Name, String)
            Else
                Me.tbxSelectedItem.Text = CType(Me.trvCurrentTree.Nodes(0).Text, String)
            End If

        Else
            If Not Me.trvCurrentTree.SelectedNode.Name Is Nothing AndAlso Not Me.trvCurrentTree.SelectedNode.Name = "" Then
                Me.tbxSelectedItem.Text = Me.trvCurrentTree.SelectedNode.Name
            Else
                Me.tbxSelectedItem.Text = Me.trvCurrentTree.SelectedNode.Text
            End If

        End If
    End Sub

    ''' <summary>
    ''' Collapsed state: the inline tree stays hidden and disabled, and it is shown only through the
    ''' popup form.
    ''' </summary>
    Private Sub ShowBox()
        Me.trvCurrentTree.Visible = False
        Me.trvCurrentTree.Enabled = False
        Me.tbxSelectedItem.Visible = True
        Me.Size = New Drawing.Size(Me.Width, 23)
    End Sub

    Private Sub btnDropDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDropDown.Click
        If Me.trvCurrentTree.Nodes.Count = 0 Then
            Exit Sub
        End If

        ' The popup receives the inline TreeView itself, plus the position and size computed at
        ' the moment of the click.
        Me.treeForm = New QuickNavigationTree(Me.trvCurrentTree, Me.GetTreePosition(), Me.GetTreeSize())
        Me.treeForm.Show()
    End Sub

    Private Sub tbxSelectedItem_MouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tbxSelectedItem.MouseClick
        If Me.trvCurrentTree.Nodes.Count = 0 Then
            Exit Sub
        End If


        Me.treeForm = New QuickNavigationTree(Me.trvCurrentTree, Me.GetTreePosition(), Me.GetTreeSize())
        Me.treeForm.Show()
    End Sub

    ''' <summary>
    ''' Blank names, or names not found in the list, are ignored, and then no SelectionChanged is
    ''' raised.
    ''' </summary>
    Private Sub TreeForm_Selected(ByVal selectedNode As String) Handles treeForm.SelectedNode
        If Not selectedNode Is Nothing _
            AndAlso Not selectedNode.Trim() = "" Then
            Dim foundNode As TreeNode = Me.GetNodeByName(selectedNode)
            If Not foundNode Is Nothing Then
                Me.trvCurrentTree.SelectedNode = foundNode
                ' Called directly rather than through a TreeView event. It refreshes the box and
                ' raises SelectionChanged with the box text, which is the node's Name.
                Me.trvCurrentTree_AfterSelect()
            End If
        End If
    End Sub

    Private Sub trvCurrentTree_AfterSelect()
        Me.SetBox()
        Me.ShowBox()
        RaiseEvent SelectionChanged(Me.tbxSelectedItem.Text)
    End Sub

    ''' <summary>
    ''' Selects without raising SelectionChanged. Unlike SetBox, it writes the node's shortened Text
    ''' into the box, and unknown names leave everything unchanged.
    ''' </summary>
    Friend Sub SetSelectedItem(ByVal selectedItem As String)
        Dim selectedNode As TreeNode = GetNodeByName(selectedItem)
        If selectedNode IsNot Nothing Then
            Me.trvCurrentTree.SelectedNode = selectedNode
            Dim nodetext As String = selectedNode.Text
            Me.tbxSelectedItem.Text = nodetext
        End If
    End Sub
    ''' <summary>
    ''' Keeps the text box filling the width minus 22 px, and the drop-down button 20 px from the
    ''' right edge.
    ''' </summary>
    Private Sub QuickNavigationList_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize
        Me.tbxSelectedItem.Size = New System.Drawing.Size(Me.Width - 22, Me.Height)
        Me.btnDropDown.Location = New System.Drawing.Point(Me.Width - 20, 2)
    End Sub

    Private Sub lnkWhatsThis_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkWhatsThis.LinkClicked
        If Me.trvCurrentTree.Nodes.Count = 0 Then
            Exit Sub
        End If


        Me.treeForm = New QuickNavigationTree(Me.trvCurrentTree, Me.GetTreePosition(), Me.GetTreeSize())
        Me.treeForm.Show()
    End Sub

#End Region

#Region " Events "

    ''' <summary>
    ''' The argument is the text box content, normally the selected node's full Name.
    ''' </summary>
    Friend Event SelectionChanged(ByVal selectedNode As String)

    Friend Event Selecting()

#End Region

End Class
End Namespace
