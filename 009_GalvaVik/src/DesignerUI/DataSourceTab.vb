' Hosts the designer's data source page: a tab page holding two tree views over the same
' compositors, one flat (btnAlp) and one grouped by component (btnCat), plus a content panel that
' shows the DataSourcePanel tagged on the selected node. ResetOnNextVisit records the component to
' focus and sets flags, and Reset does the deferred rebuild when the control is or becomes
' visible. The rebuild disposes the old panels, regenerates both trees from the page's
' compositors, picks a node to select, and restores expansion saved by full path. AfterSelect
' handlers swap the panel into pnlContent, refreshing each panel once per rebuild through the
' per-tree refresh maps. The view buttons carry the selected component across from one tree to the
' other.
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Logging
Imports GalvaVik.DesignerUI.Main

Namespace DesignerUI
  Public Class DataSourceTab
    Inherits UserControl

    ''' <summary>
    ''' Full path of the node last selected in either tree; shared by every instance of this class
    ''' and written by both AfterSelect handlers.
    ''' </summary>
    Protected Shared _prevSelectedNodePath As String = ""

    Private Declare Function DestroyIcon Lib "user32.dll" (ByVal hIcon As IntPtr) As Boolean

    Protected WithEvents _TabPage As Crownwood.DotNetMagic.Controls.TabPage

    Public ReadOnly Property TabPage() As Crownwood.DotNetMagic.Controls.TabPage
      Get
        Return _TabPage
      End Get
    End Property

    Public ReadOnly Property Comp() As ComponentAttributeGroup
      Get
        Return _comp
      End Get
    End Property

    Public Sub New()

      ' This call is required by the Windows Form Designer.
      InitializeComponent()

      ' Add any initialization after the InitializeComponent() call.

      ' create a tab page.
      _TabPage = New Crownwood.DotNetMagic.Controls.TabPage()
      _TabPage.InactiveBackColor = System.Drawing.Color.Khaki
      _TabPage.SelectBackColor = System.Drawing.Color.White

      Dim StdImage As Image = MainForm.LoadImageResource("Standard16.gif")
      ' Both button glyphs are 16x16 cells cut from the same image strip, picked by index.
      btnCat.Image = MainForm.Instance.GetSubImage(StdImage, 65, New Size(16, 16))
      btnAlp.Image = MainForm.Instance.GetSubImage(StdImage, 66, New Size(16, 16))

      _TabPage.Title = "Data Sources "
      Me.Dock = System.Windows.Forms.DockStyle.Fill
      treeViewForAlp.ShowLines = False
      Dim img As System.Drawing.Image = MainForm.LoadImageResource("DataSource.png")
      Using bmp As New Bitmap(img)
        ' GetHicon creates an unmanaged icon handle and Icon.FromHandle does not take ownership of
        ' it, so the tab keeps a clone and the handle is released once the clone exists.
        Dim hIcon As IntPtr = bmp.GetHicon()
        Using tmpIcon As Icon = Icon.FromHandle(hIcon)
          _TabPage.Icon = CType(tmpIcon.Clone(), Icon)
        End Using
        ' DestroyIcon is Windows' own; elsewhere the icon's handle is no system handle.
        If Environment.OSVersion.Platform = PlatformID.Win32NT Then DestroyIcon(hIcon)
      End Using

      ' The second line is "Click here to recreate the page.", 32 characters long.
      proformaLbl.Text = "This page was created by an earlier version of GalvaVik Designer.  Data source configuration are not available until the page is recreated in the current version of GalvaVik Designer.  " + vbCrLf + _
                         "Click here to recreate the page."

      ' This code adds link text to the Label.
      proformaLbl.Links.Add(proformaLbl.Text.Length - 26, 4, Nothing)

      ' The control docks to fill its own tab page, so callers place TabPage rather than this
      ' control.
      _TabPage.Controls.Add(Me)
      treeViewForAlp.CheckBoxes = False
    End Sub

    ''' <summary>
    ''' Stores the component to focus and marks the page stale; if hidden, the work waits for
    ''' DataSourceTab_VisibleChanged. A false refreshTree does not cancel a rebuild already pending
    ''' from an earlier call, because the flag is only ever set here.
    ''' </summary>
    Public Sub ResetOnNextVisit(ByVal comp As ComponentAttributeGroup, ByVal refreshTree As Boolean)
      _comp = comp
      If refreshTree Then
        _refreshTreeOnNextVisit = True
      End If
      _resetOnNextVisit = True
      If Visible Then
        Reset()
      End If
    End Sub

    ''' <summary>
    ''' Returns the component of the panel on the active view's selected node; category header nodes
    ''' carry no Tag, so selecting one gives Nothing.
    ''' </summary>
    Public ReadOnly Property SelectedDataSourceComp() As ComponentAttributeGroup
      Get
        If btnAlp.Checked Then
          If treeViewForAlp.SelectedNode IsNot Nothing AndAlso treeViewForAlp.SelectedNode.Tag IsNot Nothing Then
            Return DirectCast(treeViewForAlp.SelectedNode.Tag, DataSourcePanel).Comp
          End If
        Else
          If treeViewForCat.SelectedNode IsNot Nothing AndAlso treeViewForCat.SelectedNode.Tag IsNot Nothing Then
            Return DirectCast(treeViewForCat.SelectedNode.Tag, DataSourcePanel).Comp
          End If
        End If
        Return Nothing
      End Get
    End Property

    Protected _childToDispose As New List(Of Control)

    '' control specific state info to remember when visiting other mainTabControl pages
    Protected _isNodeExpanded As New Dictionary(Of String, Boolean)

    ''' <summary>
    ''' Keyed by node FullPath and filled with True whenever a tree is built; an AfterSelect handler
    ''' reads the entry, refreshes that panel once and stores False. Every tagged node therefore
    ''' needs an entry, since the handlers index the map directly.
    ''' </summary>
    Protected _shouldCatPanelRefresh As New Dictionary(Of String, Boolean)
    Protected _shouldAlpPanelRefresh As New Dictionary(Of String, Boolean)

    Private _resetOnNextVisit As Boolean = True
    Private _comp As ComponentAttributeGroup
    Private _refreshTreeOnNextVisit As Boolean = True


    ''' <summary>
    ''' Runs at most once per ResetOnNextVisit. Without a tree refresh it only reselects the node
    ''' for _comp; otherwise it rebuilds both trees and panels. The Finally block always clears both
    ''' flags and picks one of three views: the proforma notice, the no-data-source notice when the
    ''' flat tree is empty, or the split container.
    ''' </summary>
    Private Sub Reset()
      Try
        If Not _resetOnNextVisit Then
          Exit Sub
        End If

        If Not _refreshTreeOnNextVisit Then
          ''still need to pick selected node
          If btnAlp.Checked Then
            ' The existing selection stays if nothing matches, because PickTreeNodeToSelect falls
            ' back only when no node is selected.
            PickTreeNodeToSelect(treeViewForAlp, _comp)
          Else
            PickTreeNodeToSelect(treeViewForCat, _comp)
          End If
          Exit Sub
        End If

        _shouldCatPanelRefresh.Clear()
        _shouldAlpPanelRefresh.Clear()
        Me.SuspendLayout()

        ' Expansion is captured before the nodes go, so RestoreNodeExpansion can reapply it to the
        ' new nodes that have the same full paths.
        RememberNodeExpansion()

        ' Panels live only in node tags, and clearing the nodes does not dispose them, so they are
        ' disposed here first.
        For Each treeNode As TreeNode In treeViewForAlp.Nodes
          If treeNode.Tag IsNot Nothing Then
            DirectCast(treeNode.Tag, Control).Dispose()
          End If
        Next
        DisposeCatTreePanels()
        ' Mono's tree selects the next node as the selected one is removed (AfterSelect, which the
        ' maps just cleared do not know): none is selected first.
        treeViewForAlp.SelectedNode = Nothing
        treeViewForCat.SelectedNode = Nothing
        treeViewForAlp.Nodes.Clear()
        treeViewForCat.Nodes.Clear()
        pnlContent.Controls.Clear()

        ' The flat tree has no children, so only top-level paths need refresh entries.
        For Each treeNode As TreeNode In GetDataSourceNodesInAlp()
          treeViewForAlp.Nodes.Add(treeNode)
          _shouldAlpPanelRefresh.Add(treeNode.FullPath, True)
        Next
        ' Category headers get entries as well, though they carry no panel.
        For Each treeNode As TreeNode In GetDataSourceNodesInCat()
          treeViewForCat.Nodes.Add(treeNode)
          _shouldCatPanelRefresh.Add(treeNode.FullPath, True)
          For Each subTreeNode As TreeNode In treeNode.Nodes
            _shouldCatPanelRefresh.Add(subTreeNode.FullPath, True)
          Next
        Next

        If btnAlp.Checked Then
          PickTreeNodeToSelect(treeViewForAlp, _comp)
        Else
          PickTreeNodeToSelect(treeViewForCat, _comp)
        End If

        RestoreNodeExpansion()
      Catch ex As Exception
      Finally
        _resetOnNextVisit = False
        _refreshTreeOnNextVisit = False
        If MainForm.Instance.CurrentStateManager.IsProforma Then
          proformaPnl.Visible = True
          SplitContainer1.Visible = False
          noDataSourcePnl.Visible = False
        Else
          If treeViewForAlp.Nodes.Count = 0 Then
            proformaPnl.Visible = False
            SplitContainer1.Visible = False
            noDataSourcePnl.Visible = True
          Else
            proformaPnl.Visible = False
            SplitContainer1.Visible = True
            noDataSourcePnl.Visible = False
          End If
        End If
        Me.ResumeLayout(True)
      End Try
    End Sub

    ''' <summary>
    ''' Disposes the panels held by the categorized tree's node tags, which clearing the tree does
    ''' not dispose.
    ''' </summary>
    Private Sub DisposeCatTreePanels()
      ' Headers built by GetDataSourceNodesInCat carry no Tag, so in practice only the child
      ' panels are disposed; the header check covers any tagged top-level node.
      For Each catTreeNode As TreeNode In treeViewForCat.Nodes
        For Each treeNode As TreeNode In catTreeNode.Nodes
          If treeNode.Tag IsNot Nothing Then
            DirectCast(treeNode.Tag, Control).Dispose()
          End If
        Next
        If catTreeNode.Tag IsNot Nothing Then
          DirectCast(catTreeNode.Tag, Control).Dispose()
        End If
      Next
    End Sub

    ''' <summary>
    ''' Removes the flat tree's selected node and disposes its panel whichever view is active, then
    ''' rebuilds the whole categorized tree from the current compositors. Indexer assignment in the
    ''' refresh map tolerates repeated paths where Reset's Add would not, and the flat tree's
    ''' refresh map is left unchanged.
    ''' </summary>
    Public Sub DeleteSelectedNode()
      Try
        Me.SuspendLayout()
        RememberNodeExpansion()

        DisposeCatTreePanels()
        treeViewForCat.Nodes.Clear()
        pnlContent.Controls.Clear()
        If treeViewForAlp.SelectedNode IsNot Nothing Then
          Dim removedNode As TreeNode = treeViewForAlp.SelectedNode
          treeViewForAlp.Nodes.Remove(removedNode)
          If removedNode.Tag IsNot Nothing Then
            DirectCast(removedNode.Tag, Control).Dispose()
          End If
        End If
        _shouldCatPanelRefresh.Clear()
        For Each treeNode As TreeNode In GetDataSourceNodesInCat()
          treeViewForCat.Nodes.Add(treeNode)
          _shouldCatPanelRefresh(treeNode.FullPath) = True
          For Each subTreeNode As TreeNode In treeNode.Nodes
            _shouldCatPanelRefresh(subTreeNode.FullPath) = True
          Next
        Next
      Catch ex As Exception
        System.Diagnostics.Trace.TraceError(ex.ToString())
      Finally
        RestoreNodeExpansion()
        Me.ResumeLayout(True)
      End Try
    End Sub

    ''' <summary>
    ''' Records expansion for the categorized tree only; the flat tree has no children, so there is
    ''' nothing of it to keep.
    ''' </summary>
    Private Sub RememberNodeExpansion()
      _isNodeExpanded.Clear()
      For Each treeNode As TreeNode In treeViewForCat.Nodes
        RememberNodeExpansion(treeNode)
      Next
    End Sub
    Private Sub RememberNodeExpansion(ByVal treeNode As TreeNode)
      If treeNode Is Nothing Then
        Return
      End If
      ' FullPath joins node texts with the tree's PathSeparator, so a header "Country" with child
      ' "CountryQuery" gives "Country\CountryQuery" under the default separator; renamed nodes
      ' lose their saved state.
      Dim nodeFullPath As String = treeNode.FullPath
      If _isNodeExpanded.ContainsKey(nodeFullPath) Then
        _isNodeExpanded(nodeFullPath) = treeNode.IsExpanded
      Else
        _isNodeExpanded.Add(nodeFullPath, treeNode.IsExpanded)
      End If
      If treeNode.Nodes IsNot Nothing Then
        For Each subTreeNode As TreeNode In treeNode.Nodes
          RememberNodeExpansion(subTreeNode)
        Next
      End If
    End Sub

    ''' <summary>
    ''' Flat nodes are visited only when that view is active; their paths are never remembered, so
    ''' each simply gets Expand.
    ''' </summary>
    Private Sub RestoreNodeExpansion()
      If btnAlp.Checked Then
        For Each treeNode As TreeNode In treeViewForAlp.Nodes
          RestoreNodeExpansion(treeNode)
        Next
      End If
      For Each treeNode As TreeNode In treeViewForCat.Nodes
        RestoreNodeExpansion(treeNode)
      Next
    End Sub
    Private Sub RestoreNodeExpansion(ByVal treeNode As TreeNode)
      If treeNode Is Nothing Then
        Return
      End If
      Dim nodeFullPath As String = treeNode.FullPath
      ' Paths seen before get their saved state back, while unseen paths, such as nodes new since
      ' the last rebuild, are expanded by default.
      If _isNodeExpanded.ContainsKey(nodeFullPath) Then
        If _isNodeExpanded(nodeFullPath) Then
          treeNode.Expand()
        Else
          ' Collapse(True) also collapses every descendant, but the recursion below re-expands any
          ' child saved as expanded.
          treeNode.Collapse(True)
        End If
      Else
        treeNode.Expand()
      End If
      If treeNode.Nodes IsNot Nothing Then
        For Each subTreeNode As TreeNode In treeNode.Nodes
          RestoreNodeExpansion(subTreeNode)
        Next
      End If
    End Sub

    ''' <summary>
    ''' Builds one flat node per matching compositor, in the order GetCompositors returns them.
    ''' Tables and records, fields displayed as lists, and web list controls treated as a field
    ''' value or filter are labelled with the name plus "Query"; DataSource compositors keep their
    ''' own name.
    ''' </summary>
    Private Function GetDataSourceNodesInAlp() As List(Of TreeNode)
      Dim treeNodeList As New List(Of TreeNode)
      Dim sortingList As New SortedList()
      Dim compList As ComponentAttributeGroup() = MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CompDef.GetCompositors("")
      For Each comp As ComponentAttributeGroup In compList
        If (comp.Type = "Table") OrElse _
          (comp.Type = "Record") Then
          Dim dataSourcePanel As New DataSourcePanel()
          dataSourcePanel.LoadComp(comp)
          Dim treeNode As New TreeNode(comp.Name + "Query")
          treeNode.Tag = dataSourcePanel
          treeNodeList.Add(treeNode)
        ElseIf comp.GetAttribute("FieldDisplayStyle", "") = "DropDownList" _
          OrElse comp.GetAttribute("FieldDisplayStyle", "") = "ListBox" _
          OrElse comp.GetAttribute("FieldDisplayStyle", "") = "RadioButtonList" Then
          Dim dataSourcePanel As New DataSourcePanel()
          dataSourcePanel.LoadComp(comp)
          Dim treeNode As New TreeNode(comp.Name + "Query")
          treeNode.Tag = dataSourcePanel
          treeNodeList.Add(treeNode)
        ElseIf (comp.GetAttribute("ControlClass", "") = "System.Web.UI.WebControls.DropDownList" _
          OrElse comp.GetAttribute("ControlClass", "") = "System.Web.UI.WebControls.RadioButtonList" _
          OrElse comp.GetAttribute("ControlClass", "") = "System.Web.UI.WebControls.ListBox") _
          AndAlso (comp.GetPropertyString("InternalUse:TreatAs", True, "") = "FieldValue" OrElse comp.GetPropertyString("InternalUse:TreatAs", True, "") = "FieldFilter") Then
          Dim dataSourcePanel As New DataSourcePanel()
          dataSourcePanel.LoadComp(comp)
          Dim treeNode As New TreeNode(comp.Name + "Query")
          treeNode.Tag = dataSourcePanel
          treeNodeList.Add(treeNode)
        ElseIf comp.Type = "DataSource" Then
          Dim dataSourcePanel As New DataSourcePanel()
          dataSourcePanel.LoadComp(comp)
          ' Counts the compositors that reference this data source; with none, a data source
          ' "Orders" is shown as "Orders (Not used)", while its panel still loads the same
          ' component.
          Dim numCompositorsUsed As Integer = GetCompositorUseDataSource(comp.Name, MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CompDef.GetCompositors("")).Length
          Dim CompName As String = comp.Name
          If numCompositorsUsed = 0 Then
            CompName = comp.Name + " (Not used)"
          End If
          Dim treeNode As New TreeNode(CompName)
          treeNode.Tag = dataSourcePanel
          treeNodeList.Add(treeNode)
        End If
      Next
      Return treeNodeList
    End Function

    ''' <summary>
    ''' Tables and records get a header with their single query node. Every other compositor gets a
    ''' header only if it has children: its own query node when it is a list-style field, plus one
    ''' node per DataSource it references. Headers carry no Tag.
    ''' </summary>
    Private Function GetDataSourceNodesInCat() As List(Of TreeNode)
      Dim treeNodeList As New List(Of TreeNode)
      Dim compList As ComponentAttributeGroup() = MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CompDef.GetCompositors("")
      For Each comp As ComponentAttributeGroup In compList
        If (comp.Type = "Table") OrElse _
          (comp.Type = "Record") Then
          Dim dataSourcePanel As New DataSourcePanel()
          dataSourcePanel.LoadComp(comp)
          Dim subTreeNode As New TreeNode(comp.Name + "Query")
          subTreeNode.Tag = dataSourcePanel

          Dim treeNode As New TreeNode(comp.Name)
          treeNode.Nodes.Add(subTreeNode)
          treeNodeList.Add(treeNode)
        Else
          Dim treeNode As New TreeNode(comp.Name)
          ' Children are ordered by text, so for a list field "Country" that uses data source
          ' "CountryDs", the children come out as "CountryDs" then "CountryQuery". SortedList
          ' rejects a duplicate key.
          Dim sortingList As New SortedList(Of String, TreeNode)
          If comp.GetAttribute("FieldDisplayStyle", "") = "DropDownList" _
            OrElse comp.GetAttribute("FieldDisplayStyle", "") = "ListBox" _
            OrElse comp.GetAttribute("FieldDisplayStyle", "") = "RadioButtonList" Then
            Dim dataSourcePanel As New DataSourcePanel()
            dataSourcePanel.LoadComp(comp)
            Dim subTreeNode As New TreeNode(comp.Name + "Query")
            subTreeNode.Tag = dataSourcePanel
            sortingList.Add(subTreeNode.Text, subTreeNode)
          Else
            If comp.GetAttribute("ControlClass", "") = "System.Web.UI.WebControls.DropDownList" _
              OrElse comp.GetAttribute("ControlClass", "") = "System.Web.UI.WebControls.RadioButtonList" _
              OrElse comp.GetAttribute("ControlClass", "") = "System.Web.UI.WebControls.ListBox" Then
              If comp.GetPropertyString("InternalUse:TreatAs", True, "") = "FieldValue" OrElse comp.GetPropertyString("InternalUse:TreatAs", True, "") = "FieldFilter" Then
                Dim dataSourcePanel As New DataSourcePanel()
                dataSourcePanel.LoadComp(comp)
                Dim subTreeNode As New TreeNode(comp.Name + "Query")
                subTreeNode.Tag = dataSourcePanel
                sortingList.Add(subTreeNode.Text, subTreeNode)
              End If
            End If
          End If

          ' The same DataSource compositor may therefore appear under several headers, each time
          ' with its own panel.
          Dim comps As ComponentAttributeGroup() = GetDataSourceUsedByComp(comp)
          For Each comp_ As ComponentAttributeGroup In comps
            Dim dataSourcePanel As New DataSourcePanel
            dataSourcePanel.LoadComp(comp_)
            Dim subTreeNode As New TreeNode(comp_.Name)
            subTreeNode.Tag = dataSourcePanel
            sortingList.Add(subTreeNode.Text, subTreeNode)
          Next

          If sortingList.Count > 0 Then
            treeNode.Nodes.AddRange(sortingList.Values.ToArray())
            treeNodeList.Add(treeNode)
          End If
        End If
      Next
      Return treeNodeList
    End Function

    ''' <summary>
    ''' A compositor counts as a user when any passthrough entry whose key contains "Formula" (any
    ''' case, such as "ValueFormula") has a formula mentioning the name as a variable, or an entry
    ''' keyed exactly "DataSourceName" holds that name. Exit While adds each compositor at most
    ''' once.
    ''' </summary>
    Friend Shared Function GetCompositorUseDataSource(ByVal dataSourceName As String, ByVal comps As ComponentAttributeGroup()) As ComponentAttributeGroup()
      Dim comps2 As New List(Of ComponentAttributeGroup)
      For Each comp As ComponentAttributeGroup In comps
        Dim dictEnumerator As IDictionaryEnumerator = comp.PassthroughList.GetEnumerator()
        While dictEnumerator.MoveNext
          If dictEnumerator.Key.ToString.IndexOf("Formula", StringComparison.OrdinalIgnoreCase) >= 0 Then
            Dim pv As PassthroughValue = DirectCast(dictEnumerator.Value, PassthroughValue)
            Dim formula As String = pv.Value
            If Not FormulaUtils.ContainsVariable(formula, dataSourceName) Then
              Continue While
            End If
            comps2.Add(comp)
            Exit While
          Else
            If dictEnumerator.Key.ToString = "DataSourceName" AndAlso dictEnumerator.Value.ToString = dataSourceName Then
              comps2.Add(comp)
              Exit While
            End If
          End If
        End While
      Next
      Return comps2.ToArray
    End Function

    ''' <summary>
    ''' The reverse of GetCompositorUseDataSource: it lists the DataSource compositors that comp
    ''' refers to through its formulas or its DataSourceName entry. It returns Nothing, not an empty
    ''' array, when no compositor definition is loaded.
    ''' </summary>
    Private Function GetDataSourceUsedByComp(ByVal comp As ComponentAttributeGroup) As ComponentAttributeGroup()
      Dim comps2 As New List(Of ComponentAttributeGroup)
      If MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CompDef Is Nothing Then
        Return Nothing
      End If
      Dim comps As ComponentAttributeGroup() = MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CompDef.GetCompositors("")
      Dim passthroughEnumerator As IDictionaryEnumerator = comp.PassthroughList.GetEnumerator()
      For Each ds As ComponentAttributeGroup In comps
        ' One enumerator over comp's passthrough list is reused for every candidate, so it must be
        ' rewound; otherwise MoveNext would return False after the first full scan and later data
        ' sources would never match.
        passthroughEnumerator.Reset()
        If ds.Type = "DataSource" Then
          While passthroughEnumerator.MoveNext
            If passthroughEnumerator.Key.ToString.IndexOf("Formula", StringComparison.OrdinalIgnoreCase) >= 0 Then
              Dim pv As PassthroughValue = DirectCast(passthroughEnumerator.Value, PassthroughValue)
              Dim formula As String = pv.Value
              If Not FormulaUtils.ContainsVariable(formula, ds.Name) Then
                Continue While
              End If
              comps2.Add(ds)
              Exit While
            Else
              If passthroughEnumerator.Key.ToString = "DataSourceName" AndAlso passthroughEnumerator.Value.ToString = ds.Name Then
                comps2.Add(ds)
                Exit While
              End If
            End If
          End While
        End If
      Next
      Return comps2.ToArray
    End Function

    ''' <summary>
    ''' Clears colors on every node and shows the node's panel, refreshing it only on the first
    ''' visit since the last rebuild. The highlight is painted by hand in white on the system
    ''' highlight color. A header node leaves the content empty but is still highlighted.
    ''' </summary>
    Private Sub treeViewForCat_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles treeViewForCat.AfterSelect
      pnlContent.Controls.Clear()

      Dim treeView As TreeView = CType(sender, TreeView)
      For Each treeNode As TreeNode In treeView.Nodes
        RestoreTreeNodeColorRecursively(treeNode)
      Next
      If e.Node.Tag IsNot Nothing Then
        Dim treeNodePanel As UserControl = CType(e.Node.Tag, UserControl)
        If _shouldCatPanelRefresh(e.Node.FullPath) Then
          If TypeOf treeNodePanel Is DataSourcePanel Then
            DirectCast(treeNodePanel, DataSourcePanel).Refresh()
          End If
          _shouldCatPanelRefresh(e.Node.FullPath) = False
        End If
        treeNodePanel.Dock = DockStyle.Fill
        pnlContent.Controls.Add(treeNodePanel)
      End If
      e.Node.ForeColor = Color.White
      e.Node.BackColor = SystemColors.Highlight

      _prevSelectedNodePath = e.Node.FullPath
    End Sub
    ''' <summary>
    ''' Mirrors treeViewForCat_AfterSelect, using the flat tree's refresh map.
    ''' </summary>
    Private Sub treeViewForAlp_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles treeViewForAlp.AfterSelect
      pnlContent.Controls.Clear()

      Dim treeView As TreeView = CType(sender, TreeView)
      For Each treeNode As TreeNode In treeView.Nodes
        RestoreTreeNodeColorRecursively(treeNode)
      Next
      If e.Node.Tag IsNot Nothing Then
        Dim treeNodePanel As UserControl = CType(e.Node.Tag, UserControl)
        If _shouldAlpPanelRefresh(e.Node.FullPath) Then
          If TypeOf treeNodePanel Is DataSourcePanel Then
            DirectCast(treeNodePanel, DataSourcePanel).Refresh()
          End If
          _shouldAlpPanelRefresh(e.Node.FullPath) = False
        End If
        treeNodePanel.Dock = DockStyle.Fill
        pnlContent.Controls.Add(treeNodePanel)
      End If
      e.Node.ForeColor = Color.White
      e.Node.BackColor = SystemColors.Highlight

      _prevSelectedNodePath = e.Node.FullPath
    End Sub

    ''' <summary>
    ''' Resets the hand-painted highlight on a node and all its descendants to black on white.
    ''' </summary>
    Public Sub RestoreTreeNodeColorRecursively(ByVal treeNode As TreeNode)
      If treeNode Is Nothing Then
        Return
      End If
      treeNode.ForeColor = Color.Black
      treeNode.BackColor = Color.White
      If treeNode.Nodes IsNot Nothing Then
        For Each subTreeNode As TreeNode In treeNode.Nodes
          RestoreTreeNodeColorRecursively(subTreeNode)
        Next
      End If
    End Sub

    ''' <summary>
    ''' Prefers the first data source the component uses, falling back to the component itself, and
    ''' matches by Name over top-level nodes and their direct children only. If nothing ends up
    ''' selected, the first tagged node in depth-first order is chosen.
    ''' </summary>
    Private Sub PickTreeNodeToSelect(ByVal treeView As TreeView, ByVal comp As ComponentAttributeGroup)
      Dim theComp As ComponentAttributeGroup = Nothing
      If comp IsNot Nothing Then
        Dim ds As ComponentAttributeGroup() = GetDataSourceUsedByComp(comp)
        If ds IsNot Nothing AndAlso ds.Length > 0 Then
          theComp = ds(0)
        Else
          theComp = comp
        End If
      End If

      If theComp IsNot Nothing Then
        For Each treeNode As TreeNode In treeView.Nodes
          ' Every Tag set in this class is a DataSourcePanel, which the direct cast relies on.
          If treeNode.Tag IsNot Nothing AndAlso DirectCast(treeNode.Tag, DataSourcePanel).Comp.Name = theComp.Name Then
            treeView.SelectedNode = treeNode
            Return
          End If
          For Each subtreeNode As TreeNode In treeNode.Nodes
            If subtreeNode.Tag IsNot Nothing AndAlso DirectCast(subtreeNode.Tag, DataSourcePanel).Comp.Name = theComp.Name Then
              treeView.SelectedNode = subtreeNode
              Return
            End If
          Next
        Next
      End If

      If treeView.SelectedNode Is Nothing Then
        For Each treeNode As TreeNode In treeView.Nodes
          Dim treeForeachNodeFormula As TreeNode = FindFirstEnabledFormulaNode(treeNode, True)
          If treeForeachNodeFormula IsNot Nothing Then
            treeView.SelectedNode = treeForeachNodeFormula
            Return
          End If
        Next

        For Each treeNode As TreeNode In treeView.Nodes
          Dim treeForeachNodeFormula As TreeNode = FindFirstEnabledFormulaNode(treeNode, False)
          If treeForeachNodeFormula IsNot Nothing Then
            treeView.SelectedNode = treeForeachNodeFormula
            Return
          End If
        Next
      End If
    End Sub
    ''' <summary>
    ''' With requiredTagObj True, returns the first node in pre-order that carries a Tag, or Nothing
    ''' when the subtree has none.
    ''' </summary>
    Private Function FindFirstEnabledFormulaNode(ByVal parentNode As TreeNode, ByVal requiredTagObj As Boolean) As TreeNode
      If parentNode Is Nothing Then
        Return Nothing
      End If
      If requiredTagObj AndAlso parentNode.Tag IsNot Nothing Then
        Return parentNode
      End If
      If parentNode.Nodes IsNot Nothing Then
        For Each childTreeNode As TreeNode In parentNode.Nodes
          Dim selectedTreeNode As TreeNode = FindFirstEnabledFormulaNode(childTreeNode, requiredTagObj)
          If selectedTreeNode IsNot Nothing Then
            Return selectedTreeNode
          End If
        Next
      End If
      Return Nothing
    End Function

    ''' <summary>
    ''' Deferred resets run here, so ResetOnNextVisit calls made while the page is hidden cost
    ''' nothing until it is shown.
    ''' </summary>
    Private Sub DataSourceTab_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
      If Me.Visible Then
        Reset()
      End If
    End Sub
    ''' <summary>
    ''' The two tree views are stacked, and BringToFront shows the chosen one. The component of the
    ''' panel selected in the other tree is carried across; a header or no selection carries
    ''' Nothing, which clears the target's tagged selection and empties the content panel.
    ''' </summary>
    Private Sub TreeViewButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCat.Click, btnAlp.Click
      Dim button As ToolStripButton = CType(sender, ToolStripButton)
      If btnAlp Is button Then
        btnAlp.Checked = True
        btnCat.Checked = False
        treeViewForAlp.BringToFront()
        Dim comp As ComponentAttributeGroup = Nothing
        Dim treeNode As TreeNode = treeViewForCat.SelectedNode
        If treeNode IsNot Nothing AndAlso treeNode.Tag IsNot Nothing Then
          comp = DirectCast(treeNode.Tag, DataSourcePanel).Comp
        End If
        SetSelectedTreeNode(treeViewForAlp, comp)
        If treeViewForAlp.SelectedNode Is Nothing Then
          pnlContent.Controls.Clear()
        End If
      ElseIf btnCat Is button Then
        btnAlp.Checked = False
        btnCat.Checked = True
        treeViewForCat.BringToFront()
        Dim comp As ComponentAttributeGroup = Nothing
        Dim treeNode As TreeNode = treeViewForAlp.SelectedNode
        If treeNode IsNot Nothing AndAlso treeNode.Tag IsNot Nothing Then
          comp = DirectCast(treeNode.Tag, DataSourcePanel).Comp
        End If
        SetSelectedTreeNode(treeViewForCat, comp)
        If treeViewForCat.SelectedNode Is Nothing Then
          pnlContent.Controls.Clear()
        End If
      End If
    End Sub

    ''' <summary>
    ''' Matches by reference, not by Name, over top-level nodes and their direct children. If the
    ''' target already shows comp, nothing changes. If no node matches, the current selection is
    ''' kept.
    ''' </summary>
    Private Sub SetSelectedTreeNode(ByVal treeView As TreeView, ByVal comp As ComponentAttributeGroup)
      If comp Is Nothing Then

        If treeView.SelectedNode IsNot Nothing AndAlso treeView.SelectedNode.Tag IsNot Nothing Then
          RestoreTreeNodeColorRecursively(treeView.SelectedNode)
          treeView.SelectedNode = Nothing
        End If
      Else
        If treeView.SelectedNode IsNot Nothing AndAlso treeView.SelectedNode.Tag IsNot Nothing AndAlso DirectCast(treeView.SelectedNode.Tag, DataSourcePanel).Comp Is comp Then
          Exit Sub
        End If
        For Each treeNode As TreeNode In treeView.Nodes
          If treeNode.Tag IsNot Nothing AndAlso DirectCast(treeNode.Tag, DataSourcePanel).Comp Is comp Then
            treeView.SelectedNode = treeNode
            Exit For
          End If
          For Each treeNode_ As TreeNode In treeNode.Nodes
            If treeNode_.Tag IsNot Nothing AndAlso DirectCast(treeNode_.Tag, DataSourcePanel).Comp Is comp Then
              treeView.SelectedNode = treeNode_
              Exit Sub
            End If
          Next
        Next
      End If
    End Sub

    Private Sub messageLbl_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles proformaLbl.LinkClicked
      ' Recreating the page is left to the current design page; this tab reflects the change only
      ' after its next Reset.
      MainForm.Instance.CurrentDesignAndPreviewPage.VersionConflictPageRecreateContinue()
    End Sub

  End Class
End Namespace
