' Builds a checkbox tree of formula panels for the selected component, shows the chosen panel
' beside it, and writes each panel's contents and its apply flag back into the page's component
' definition. ResetOnNextVisit records the component, the panel type and the definition name.
' Reset, run when the tab is visible, rebuilds the tree through GetFormulaNodes and fills
' _isNodeEnabled and _shouldPanelRefresh, which are keyed by node FullPath and read by the select,
' check, colour and save handlers. Save walks the tree with SaveNode only when the definition name
' still matches the one recorded earlier, then adds an undo entry. The shared SetContextMenu
' builds a menu of formula snippets for a text box or syntax editor, and MI_Click inserts the
' chosen snippet into that control.
Imports System.Windows.Forms
Imports System.Collections.Generic
Imports BaseClasses.Utils
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.Cdf.Generated
Imports ComponentDefinition = GalvaVik.Designer.Cdf.ComponentDefinition
Imports GalvaVik.DesignerUI.ContextManager
Imports BaseClasses
Imports GalvaVik.DesignerUI.Main
Imports ButtonTabNameConstants = GalvaVik.Designer.Resources.StringTable.ButtonTabNameConstants
Imports ScreenTypeConstants = GalvaVik.Designer.Cdf.Generated.ComponentTypeConstants
Imports GalvaVik.Designer.CustomDataGrid
Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.Design
Imports GalvaVik.Designer
Imports GalvaVik.DesignerUI
Imports ActiproSoftware.SyntaxEditor

Namespace DesignerUI
Partial Public Class FormulaTabInPagesTab
	Inherits FormulaTab
	
	''' <summary>
	''' Creates three views that fill the same area: the old-version notice, the no-selection notice
	''' and the checkbox tree. Reset later shows exactly one of them, together with pnlContent for
	''' the tree case, so none of them is hidden here.
	''' </summary>
	Public Sub New()
		MyBase.New()
        Me.SuspendLayout()
        proformaPnl = New System.Windows.Forms.Panel()
        proformaPnl.Dock = DockStyle.Fill
        proformaLbl = New System.Windows.Forms.LinkLabel()
        proformaLbl.Text = "This page was created by an earlier version of GalvaVik Designer.  Formulas are not available until the page is recreated in the current version of GalvaVik Designer.  " & vbCrLf & "Click here to recreate the page."
        ' The link starts 26 characters before the end of the text and spans 4 characters, which
        ' is the word "here" in "Click here to recreate the page.". Changing the wording of that
        ' last sentence needs these offsets changed too.
        proformaLbl.Links.Add(proformaLbl.Text.Length - 26, 4, Nothing)
        proformaLbl.Dock = DockStyle.Fill
        proformaPnl.Controls.Add(proformaLbl)
        Me.Controls.Add(proformaPnl)
        noSelectionPnl = New System.Windows.Forms.Panel()
        noSelectionPnl.Dock = DockStyle.Fill
        noSelectionLbl = New System.Windows.Forms.Label()
        noSelectionLbl.Text = "There is no control selected or the selected control has no formula events."
        noSelectionLbl.Dock = DockStyle.Fill
        noSelectionPnl.Controls.Add(noSelectionLbl)
        Me.Controls.Add(noSelectionPnl)
        treeView = New System.Windows.Forms.TreeView()
        ' The tree keeps its width of 162 and stretches only vertically. CheckBoxes gives every
        ' node an apply check, which BeforeCheck limits to enabled nodes that have a panel.
        treeView.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left
        treeView.BorderStyle = System.Windows.Forms.BorderStyle.None
        treeView.CheckBoxes = True
        treeView.Location = New System.Drawing.Point(8, 8)
        treeView.Name = "treeView"
        treeView.Size = New System.Drawing.Size(162, 176)
        treeView.TabIndex = 1
        Me.Controls.Add(treeView)
        Me.ResumeLayout(False)
    End Sub

    ''' <summary>
    ''' Starts True so the first time the tab becomes visible Reset builds the tree.
    ''' ResetOnNextVisit sets it True again for every new component.
    ''' </summary>
    Private _resetOnNextVisit As Boolean = True
    ''' <summary>
    ''' Set only while AfterCheck copies a parent's check to its children, so BeforeCheck can tell
    ''' those programmatic checks from a user click and leave the selection alone.
    ''' </summary>
    Private _checkingChildren As Boolean = False


    ''' <summary>
    ''' Records everything Reset and Save need about the current selection. The panel type decides
    ''' which formula nodes are greyed out in GetFormulaNodes, and the definition name is compared
    ''' in Save so panel contents are only written back into a definition of the same name. When the
    ''' tab is hidden, the rebuild waits for VisibleChanged instead.
    ''' </summary>
    Public Overloads Sub ResetOnNextVisit(ByVal comp As ComponentAttributeGroup)
        ' Get the latest panel object
        Dim blkeditor As PanelControl = MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.PanelProtoType
        Dim styleName As String = ""
        If blkeditor IsNot Nothing Then
            ' Without a block editor prototype, _PanelType keeps the value from the previous call.
            _PanelType = blkeditor.PanelType
        End If

        If (MainForm.Instance.CurrentStateManager.CDF Is Nothing) Then
            ' An empty name makes Save write nothing, because Save also requires a non-empty
            ' definition name.
            _compDefName = ""
        Else
            _compDefName = MainForm.Instance.CurrentStateManager.CDF.GetSelfAttribute("Name", "")
        End If
        'Remember the component
        _Comp = comp
        ' Marks the tree as stale. Reset exits at once while this flag is False.
        _resetOnNextVisit = True

        ' If the control was visible when we marked it as stale,
        ' we call its Reset method.
        If Me.Visible Then
            Reset()
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds the tree from the formula tab definition of the component's control type. It keeps
    ''' expansion states and the previously selected node by FullPath, and it picks which of the
    ''' three views to show. The Finally block runs even after the early exit for a missing
    ''' component, so the visibility switch and the selection always happen.
    ''' </summary>
    Private Sub Reset()
        If Not _resetOnNextVisit Then
            Exit Sub
        End If
        ' Set when a rebuilt node has the same FullPath as the one last selected in AfterSelect,
        ' so the user's place survives the rebuild.
        Dim prevSelectedNode As System.Windows.Forms.TreeNode = Nothing

        Try
            ' Both maps are rebuilt on every pass and filled with Add. Two nodes with the same
            ' FullPath, such as two formulas with the same text under one parent, throw here. The
            ' Catch then disposes the panels and clears the tree, so no partial tree is left.
            _isNodeEnabled = New Dictionary(Of String, Boolean)
            _shouldPanelRefresh = New Dictionary(Of String, Boolean)
            Me.SuspendLayout()
            Me.treeView.BeginUpdate()

            ' Has to run before the nodes are cleared, because it reads the expansion state of the
            ' old nodes.
            RememberNodeExpansion()
            ' The old nodes hold their panels in Tag. Once Nodes.Clear runs they can no longer be
            ' reached, so they are disposed first.
            DisposeFormulaPanels()
            ' Mono's tree selects the next node as the selected one is removed (AfterSelect, which
            ' the maps just rebuilt do not know): none is selected first.
            Me.treeView.SelectedNode = Nothing
            Me.treeView.Nodes.Clear()

            ' With no component the tree stays empty. The Finally block then shows the
            ' no-selection notice, unless the page comes from an old version.
            If _Comp Is Nothing Then
                Exit Sub
            End If

            ' The subclass comes from the first attribute present, in this order: FieldValueStyle,
            ' then FieldDisplayStyle, then ControlClass. With none of them it stays "".
            Dim ctrlSubClass As String = ""
            Dim ctrlType As String = _Comp.GetAttribute("Type", "")
            If Me._Comp.IsAttributePresent("FieldValueStyle") Then
                ctrlSubClass = Me._Comp.GetAttribute("FieldValueStyle")
            ElseIf Me._Comp.IsAttributePresent("FieldDisplayStyle") Then
                ctrlSubClass = Me._Comp.GetAttribute("FieldDisplayStyle")
            ElseIf Me._Comp.IsAttributePresent("ControlClass") Then
                ctrlSubClass = Me._Comp.GetAttribute("ControlClass")
            End If
            Dim treatas As String = _Comp.GetPropertyString("InternalUse:TreatAs", True, "")
            ' The attribute compares case-insensitively with "true". When it is missing, the
            ' default "false" makes this False.
            Dim insideAItemTemplate As Boolean = StringUtils.InvariantEquals(_Comp.GetAttribute("InsideItemTemplate", "false"), "true", True)
            ' tab name
            Dim ctrl As Designer.ControlType = Designer.CustomizationTabs.GetCtrl(ctrlType, ctrlSubClass, insideAItemTemplate, treatas)

            ' A control type without a formula tab or without categories leaves the tree empty,
            ' which later shows the no-selection notice.
            If ctrl IsNot Nothing AndAlso ctrl.FormulaTab IsNot Nothing AndAlso ctrl.FormulaTab.CategoryNode IsNot Nothing Then
                For Each categoryNode As CategoryNodeType In ctrl.FormulaTab.CategoryNode
                    Dim categoryMatch As Boolean = False
                    ' A category with a pass-through filter is shown only when the component's
                    ' property equals one of the slash-separated values. For example, a filter
                    ' value of "A/B" matches an actual value of "A" or "B". The comparison is
                    ' case-sensitive, and a missing property becomes "", which matches neither.
                    If categoryNode.WithPassThroughAttributeName <> "" AndAlso categoryNode.WithPassThroughAttributeValue <> "" Then
                        Dim expectedValues() As String = categoryNode.WithPassThroughAttributeValue.Split("/"c)
                        Dim actualValue As String = _Comp.GetPropertyString(categoryNode.WithPassThroughAttributeName, True, "")
                        For Each expectedvalue As String In expectedValues
                            If actualValue = expectedvalue Then
                                categoryMatch = True
                            End If
                        Next
                    Else
                        ' A category without a complete filter, meaning a missing name or a
                        ' missing value, is always shown.
                        categoryMatch = True
                    End If
                    If categoryMatch Then

                        Dim arlFormulaNodes As New List(Of System.Windows.Forms.TreeNode)
                        ' A category with no text adds its formula nodes directly at the top level
                        ' of the tree, with no category node above them.
                        If categoryNode.Text = "" Then
                            If categoryNode.FormulaNode IsNot Nothing Then
                                arlFormulaNodes = GetFormulaNodes(categoryNode.FormulaNode)
                                ' Add the nodes to the root node
                                Me.treeView.Nodes.AddRange(arlFormulaNodes.ToArray)
                            End If
                        Else
                            ' A category with text gets its own node. That node has no panel, so
                            ' it is registered as enabled but is never refreshed or saved. Only
                            ' its children carry panels.
                            If categoryNode.FormulaNode IsNot Nothing Then
                                Dim isSelectedNode As Boolean = False
                                ' Add the formula nodes to the category node
                                Dim catNode As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode(categoryNode.Text)
                                Me.treeView.Nodes.Add(catNode) ' adding the category node as a child to the root node
                                If catNode.FullPath = _prevSelectedNodePath Then
                                    prevSelectedNode = catNode
                                End If
                                ' These Add calls happen before the formula nodes are registered,
                                ' so a category whose text repeats an earlier path fails here and
                                ' goes to the Catch.
                                _isNodeEnabled.Add(catNode.FullPath, True)
                                _shouldPanelRefresh.Add(catNode.FullPath, False)
                                arlFormulaNodes = GetFormulaNodes(categoryNode.FormulaNode)
                                catNode.Nodes.AddRange(arlFormulaNodes.ToArray)
                            End If

                        End If
                        ' Registers only this category's formula nodes. Grey is the marker
                        ' GetFormulaNodes puts on nodes disabled for the current panel type, so
                        ' the colour decides the enabled state.
                        For Each formulaNode As System.Windows.Forms.TreeNode In arlFormulaNodes
                            If formulaNode.ForeColor = Color.Gray Then
                                _isNodeEnabled.Add(formulaNode.FullPath, False)
                            Else
                                _isNodeEnabled.Add(formulaNode.FullPath, True)
                            End If
                            ' Every enabled node starts with a pending refresh. AfterSelect clears
                            ' the flag on first view, and SaveNode skips a panel until then, so
                            ' panels the user never opened are not written back.
                            If _isNodeEnabled(formulaNode.FullPath) Then
                                _shouldPanelRefresh.Add(formulaNode.FullPath, True)
                            Else
                                _shouldPanelRefresh.Add(formulaNode.FullPath, False)
                            End If
                            If formulaNode.FullPath = _prevSelectedNodePath Then
                                prevSelectedNode = formulaNode
                            End If
                        Next
                    End If
                Next
            End If
        Catch ex As Exception
            ' The tree may be partly built at this point. Disposing its panels and clearing it
            ' leaves the same empty state as a component with no formulas.
            DisposeFormulaPanels()
            Me.treeView.Nodes.Clear()
            prevSelectedNode = Nothing
        Finally
            ' Nodes whose path was not seen before start expanded. Nodes seen before get their
            ' recorded state back.
            RestoreNodeExpansion()
            ' When the previous node no longer exists, the first enabled node is chosen. Setting
            ' SelectedNode raises AfterSelect, which puts the panel into pnlContent and runs its
            ' first refresh.
            If prevSelectedNode Is Nothing Then
                PickAndSelectFirstAvailableNode()
            Else
                treeView.SelectedNode = prevSelectedNode
            End If
            treeView.EndUpdate()
            ' A selected category node has no panel, and no selection at all means AfterSelect did
            ' not run. In both cases pnlContent is emptied so no panel from an earlier pass stays
            ' in view.
            If treeView.SelectedNode Is Nothing OrElse treeView.SelectedNode.Tag Is Nothing Then
                pnlContent.Controls.Clear()
            End If
            ' Order of precedence: a page from an old version always shows the notice, even if a
            ' tree was built. Next, an empty tree shows the no-selection text. Otherwise the tree
            ' and the panel area are shown.
            If MainForm.Instance.CurrentStateManager.IsProforma Then
                proformaPnl.Visible = True
                treeView.Visible = False
                pnlContent.Visible = False
                noSelectionPnl.Visible = False
            ElseIf treeView.Nodes.Count = 0 Then
                proformaPnl.Visible = False
                treeView.Visible = False
                pnlContent.Visible = False
                noSelectionPnl.Visible = True

            Else
                proformaPnl.Visible = False
                treeView.Visible = True
                pnlContent.Visible = True
                noSelectionPnl.Visible = False
            End If
            Me.ResumeLayout(True)
        End Try

    End Sub
    ''' <summary>
    ''' Showing the tab is what applies a pending rebuild. Hiding it does nothing, and the stale
    ''' flag stays until Reset checks it.
    ''' </summary>
    Private Sub FormulaTab_VisibleChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
        If Me.Visible Then
            Call Reset()
        End If
    End Sub

    ''' <summary>
    ''' Walks two levels, top-level nodes and their direct children, which matches the
    ''' category-to-formula depth Reset builds. Every Tag set in GetFormulaNodes holds a panel
    ''' control.
    ''' </summary>
    Private Sub DisposeFormulaPanels()
        For Each rootTreeNode As System.Windows.Forms.TreeNode In Me.treeView.Nodes
            For Each subNode As System.Windows.Forms.TreeNode In rootTreeNode.Nodes
                If subNode.Tag IsNot Nothing Then
                    DirectCast(subNode.Tag, System.Windows.Forms.Control).Dispose()
                End If
            Next
            If rootTreeNode.Tag IsNot Nothing Then
                DirectCast(rootTreeNode.Tag, System.Windows.Forms.Control).Dispose()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Records whether each node is expanded in _isNodeExpanded by FullPath, so states carry over
    ''' to any later tree with the same paths. Entries are overwritten but never removed, so a
    ''' category collapsed for one control stays collapsed for another control whose category has
    ''' the same text.
    ''' </summary>
    Private Sub RememberNodeExpansion()
        For Each rootTreeNode As System.Windows.Forms.TreeNode In Me.treeView.Nodes
            RememberNodeExpansion(rootTreeNode)
        Next
    End Sub
    ''' <summary>
    ''' Recursion covers every depth, so nested nodes keep their state too.
    ''' </summary>
    Private Sub RememberNodeExpansion(ByVal treeNode As System.Windows.Forms.TreeNode)
        If treeNode IsNot Nothing Then
            Dim path As String = treeNode.FullPath
            ' An existing key is overwritten, because Dictionary.Add would throw on a path that is
            ' already stored.
            If _isNodeExpanded.ContainsKey(path) Then
                _isNodeExpanded(path) = treeNode.IsExpanded
            Else
                _isNodeExpanded.Add(path, treeNode.IsExpanded)
            End If
            If treeNode.Nodes IsNot Nothing Then
                For Each subnode As System.Windows.Forms.TreeNode In treeNode.Nodes
                    RememberNodeExpansion(subnode)
                Next

            End If
        End If

    End Sub
    ''' <summary>
    ''' Must run after the new nodes are in the tree, because FullPath depends on the node's parent
    ''' chain.
    ''' </summary>
    Private Sub RestoreNodeExpansion()
        For Each rootTreeNode As System.Windows.Forms.TreeNode In Me.treeView.Nodes
            RestoreNodeExpansion(rootTreeNode)
        Next
    End Sub
    ''' <summary>
    ''' Collapse(True) also collapses the descendants. The recursion that follows then expands any
    ''' child whose stored state is expanded, so each node ends in its own recorded state.
    ''' </summary>
    Private Sub RestoreNodeExpansion(ByVal treeNode As System.Windows.Forms.TreeNode)
        If treeNode IsNot Nothing Then
            Dim path As String = treeNode.FullPath
            If (_isNodeExpanded.ContainsKey(path)) Then
                If _isNodeExpanded(path) Then
                    treeNode.Expand()
                Else
                    treeNode.Collapse(True)
                End If
            Else
                ' Paths never recorded default to expanded, so new categories show their formulas.
                treeNode.Expand()
            End If
            If treeNode.Nodes IsNot Nothing Then
                For Each subnode As System.Windows.Forms.TreeNode In treeNode.Nodes
                    RestoreNodeExpansion(subnode)
                Next
            End If
        End If
    End Sub
    ''' <summary>
    ''' Return a list of tree nodes, one for each formula node that has a panel.
    ''' </summary>
    Private Function GetFormulaNodes(ByVal formulaNodes As FormulaNodeType()) As List(Of System.Windows.Forms.TreeNode)

        ' Nodes are returned in definition order. A formula node whose panel class cannot be
        ' created gets no tree node at all.
        Dim arlTreeNodes As New List(Of System.Windows.Forms.TreeNode)
        For Each formulaNode As FormulaNodeType In formulaNodes
            ' The panel is created by reflection from the class name in the formula definition,
            ' looked up in the GalvaVik.DesignerUI namespace of this assembly.
            Dim panel As Object = CommonUtils.CreateObject(System.Reflection.Assembly.GetExecutingAssembly(), "GalvaVik.DesignerUI", formulaNode.PanelControlClass, Nothing)
            If Not panel Is Nothing Then
                Dim newTreeNode As New System.Windows.Forms.TreeNode(formulaNode.Text)
                Dim frmlPanel As IFormulaPanel = CType(panel, IFormulaPanel)
                ' Initialize runs before the enable rules below and before LoadComp, so the panel
                ' is set up before it receives the component.
                frmlPanel.Initialize()
                newTreeNode.Tag = panel
                ' Both sides are upper-cased, so the panel type matches case-insensitively. Each
                ' panel type reads its own enabled flag from the formula definition. "Show
                ' Gallery" shares the flag with "Show Multiple Records", and any other panel type
                ' greys out nothing.
                Select Case BaseClasses.Utils.StringUtils.InvariantUCase(_PanelType)
                    Case BaseClasses.Utils.StringUtils.InvariantUCase("Add One Record")
                        If formulaNode.AddRecord.Enabled = False Then
                            CType(panel, UserControl).Enabled = False
                            ' Grey is the marker Reset reads to fill _isNodeEnabled, so this
                            ' colour decides whether the node can be checked, saved or refreshed.
                            newTreeNode.ForeColor = Color.Gray
                        End If

                    Case BaseClasses.Utils.StringUtils.InvariantUCase("Edit One Record")
                        If formulaNode.EditRecord.Enabled = False Then
                            CType(panel, UserControl).Enabled = False
                            newTreeNode.ForeColor = Color.Gray
                        End If


                    Case BaseClasses.Utils.StringUtils.InvariantUCase("Show One Record")
                        If formulaNode.ShowRecord.Enabled = False Then
                            CType(panel, UserControl).Enabled = False
                            newTreeNode.ForeColor = Color.Gray
                        End If
                    Case BaseClasses.Utils.StringUtils.InvariantUCase("Edit Multiple Records")
                        If formulaNode.EditTable.Enabled = False Then
                            CType(panel, UserControl).Enabled = False
                            newTreeNode.ForeColor = Color.Gray
                        End If
                    Case BaseClasses.Utils.StringUtils.InvariantUCase("Show Multiple Records"), BaseClasses.Utils.StringUtils.InvariantUCase("Show Gallery")
                        If formulaNode.ShowTable.Enabled = False Then
                            CType(panel, UserControl).Enabled = False
                            newTreeNode.ForeColor = Color.Gray
                        End If
                End Select
                ' The panel is filled from the component after its enabled state for the panel
                ' type is known.
                frmlPanel.LoadComp(_Comp)
                ' The apply property uses one of two conventions. With DefaultValueOfApply, a
                ' missing property means apply: it reads as "true" and the node is checked. Any
                ' stored value other than "true" in any case, such as "false", unchecks it. These
                ' checks are set before the node is in a tree, so no check events run, and the
                ' panel's Enabled is therefore set here directly.
                If frmlPanel.DefaultValueOfApply Then
                    ' Defaultvalue of apply is to apply the rule when attribute doest not exist.
                    ' If ApplyAttribute is "true" (that means RuleAttribute doesnt exist) and the treeNode is enabled
                    If StringUtils.InvariantEquals(Me._Comp.GetPropertyString(frmlPanel.ApplyAttributeName, False, "true"), "true", True) AndAlso newTreeNode.ForeColor <> Color.Gray Then
                        newTreeNode.Checked = True
                        CType(panel, UserControl).Enabled = True
                    Else
                        newTreeNode.Checked = False
                        CType(panel, UserControl).Enabled = False
                    End If
                Else
                    ' If ApplyAttribute is "false" (that means RuleAttribute does not exist) or the treeNode is disabled
                    If StringUtils.InvariantEquals(Me._Comp.GetPropertyString(frmlPanel.ApplyAttributeName, False, "false"), "false", True) OrElse newTreeNode.ForeColor = Color.Gray Then
                        newTreeNode.Checked = False
                        CType(panel, UserControl).Enabled = False
                    Else
                        newTreeNode.Checked = True
                        CType(panel, UserControl).Enabled = True
                    End If
                End If
                ' Only panels created successfully reach the list, so its count can be smaller
                ' than the number of formula definitions.
                arlTreeNodes.Add(newTreeNode)
            End If
        Next
        Return arlTreeNodes

    End Function
    ' If force is true, then this function forcible saves the contents of the tab even if its not visible 
    Public Overloads Sub Save(Optional ByVal force As Boolean = False)
        ' A hidden tab is skipped unless forced, because the tree may still belong to a component
        ' that has not been rebuilt yet.
        If Not Me.Visible AndAlso Not force Then
            Exit Sub
        End If
        Dim comp As ComponentAttributeGroup = Nothing
        Dim cdfFileName As String = ""
        ' Any failure while reading the current definition leaves comp as Nothing, and then
        ' nothing is saved.
        Try
            Dim compDef As ComponentDefinition = MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CompDef
            If compDef IsNot Nothing Then
                cdfFileName = compDef.GetSelfAttribute("Name")
                ' The changes are written to the component fetched fresh from the current
                ' definition by name, not to the _Comp object the panels were loaded from.
                If Not _Comp Is Nothing AndAlso compDef.IsCompositorExisting(_Comp.Name) Then
                    comp = compDef.GetCompositor(_Comp.Name, False)
                End If
            End If
        Catch
        End Try
        'Additional check: check if the cdfFileName is same as before, if so, save data to current comp
        If Not comp Is Nothing AndAlso Not _Comp Is Nothing AndAlso _compDefName = cdfFileName AndAlso cdfFileName <> "" AndAlso _Comp.Name = comp.Name Then
            Dim hasChanged As Boolean = False
            ' Only top-level nodes are passed in, because SaveNode recurses into categories
            ' itself.
            For Each node As System.Windows.Forms.TreeNode In treeView.Nodes
                If SaveNode(node, comp) Then
                    hasChanged = True
                End If
            Next
            ' Side effects happen only after a real change. One undo entry covers all formula
            ' changes, using the grid's current position, the file is marked as edited, and the
            ' data source tab is told to rebuild.
            If hasChanged Then
                Dim operLabel As String = "Formula Changes"
                Dim pos As New Position(MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.DataGridEditor1.CurrentGrid.Position)
                MainForm.Instance.CurrentStateManager.UpdateUndoBuffer(operLabel, pos, False, False, False)
                SaveContext = SaveState.FileEditInProgress
                'update the datasource tab
                MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.DataSourceTab.ResetOnNextVisit(MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.DataSourceTab.Comp, True)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Writes one node and its subtree into comp and returns True if anything changed. A node is
    ''' saved only if it has a panel, is enabled, and has already been refreshed by being selected
    ''' at least once since the last rebuild. Category nodes and unopened panels are passed over,
    ''' but their children are still visited.
    ''' </summary>
    Public Overloads Function SaveNode(ByVal node As System.Windows.Forms.TreeNode, ByVal comp As ComponentAttributeGroup) As Boolean
        If node Is Nothing Then
            Return False

        End If

        Dim hasChanged As Boolean = False
        If Not node.Tag Is Nothing AndAlso _shouldPanelRefresh.ContainsKey(node.FullPath) AndAlso Not _shouldPanelRefresh(node.FullPath) AndAlso _isNodeEnabled.ContainsKey(node.FullPath) AndAlso _isNodeEnabled(node.FullPath) Then
            Dim frmlPanel As IFormulaPanel = DirectCast(node.Tag, IFormulaPanel)
            ' The panel writes its own formula contents first. The apply property is brought in
            ' line with the check box afterwards.
            If frmlPanel.Save(comp) Then
                hasChanged = True
            End If

            If node.ForeColor <> Color.Gray Then
                ' With apply-by-default, a missing property means apply. Unchecking writes
                ' "false", and checking removes the "false" again. For example, a stored value of
                ' "false" plus a checked node removes the property, and a missing property plus an
                ' unchecked node writes "false".
                If frmlPanel.DefaultValueOfApply Then
                    ' Defaultvalue of apply is to apply the rule when attribute doest not exist.
                    Dim applyvalue As String = comp.GetPropertyString(frmlPanel.ApplyAttributeName, True, "true")
                    ' Any value that is not "false", including a missing one read as "true",
                    ' counts as applied here.
                    If Not node.Checked AndAlso Not StringUtils.InvariantEquals(applyvalue, "false", True) Then
                        comp.CreateOrUpdatePassthroughAttribute(frmlPanel.ApplyAttributeName, ("false"))
                        hasChanged = True
                    End If
                    If node.Checked AndAlso StringUtils.InvariantEquals(applyvalue, "false", True) Then
                        comp.RemoveProperty(frmlPanel.ApplyAttributeName, True)
                        hasChanged = True
                    End If
                Else
                    ' Without apply-by-default, a missing property reads as "false". Unchecking
                    ' removes any stored value, and checking a node that reads "false" writes
                    ' "true". For example, a missing property plus a checked node writes "true".
                    Dim applyValue As String = comp.GetPropertyString(frmlPanel.ApplyAttributeName, False, "false")
                    If Not node.Checked AndAlso Not StringUtils.InvariantEquals(applyValue, "false", True) Then
                        comp.RemoveProperty(frmlPanel.ApplyAttributeName, True)
                        hasChanged = True
                    End If
                    If node.Checked AndAlso StringUtils.InvariantEquals(applyValue, "false", True) Then
                        comp.CreateOrUpdatePassthroughAttribute(frmlPanel.ApplyAttributeName, ("true"))
                        hasChanged = True

                    End If

                End If
            End If
        End If
        ' The result is True if this node or any descendant changed, so Save records one undo
        ' entry for the whole tree.
        If Not node.Nodes Is Nothing Then
            For Each treenode As System.Windows.Forms.TreeNode In node.Nodes
                If SaveNode(treenode, comp) Then
                    hasChanged = True
                End If
            Next
        End If
        Return hasChanged

    End Function


    ''' <summary>
    ''' Leaving the tab page makes the block editor commit its pending changes. Another handler on
    ''' the same event forces Save.
    ''' </summary>
    Private Sub tpgCodeEditorTab_Leave(ByVal sender As Object, ByVal e As EventArgs) Handles _TabPage.Leave
        ' This funciton is currently called wheneverone of the tabs of a page layout are clicked
        ' User changes are not saved unless we do the below code.
        MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CommitChanges()
    End Sub

    ''' <summary>
    ''' Shows the selected node's panel. It repaints every node first, because the highlight below
    ''' is drawn by setting colours by hand. A panel gets one Refresh on its first selection after a
    ''' rebuild, and clearing that flag is also what lets SaveNode save it.
    ''' </summary>
    Private Sub treeView_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles treeView.AfterSelect
        Me.SuspendLayout()
        ' Removes the previous panel from view before the new one is docked, so only one panel
        ' fills the content area.
        pnlContent.Controls.Clear()
        For Each rootTreeNode As System.Windows.Forms.TreeNode In treeView.Nodes

            Call RestoreTreeNodeColorRecursively(rootTreeNode)
        Next

        If Not e.Node.Tag Is Nothing Then
            Dim frmla As UserControl = CType(e.Node.Tag, UserControl)
            ' The indexer throws for a path Reset did not register, so this handler depends on the
            ' maps matching the current tree.
            If Me._shouldPanelRefresh(e.Node.FullPath) Then
                CType(frmla, IFormulaPanel).Refresh()
                _shouldPanelRefresh(e.Node.FullPath) = False
            End If
            frmla.Dock = DockStyle.Fill
            pnlContent.Controls.Add(frmla)
        End If
        ' Drawn as white text on the system highlight colour. RestoreTreeNodeColorRecursively
        ' resets this on the next selection.
        e.Node.ForeColor = Color.White
        e.Node.BackColor = System.Drawing.SystemColors.Highlight
        ' Reset uses this path to select the same node again after a rebuild.
        _prevSelectedNodePath = e.Node.FullPath
        Me.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Only enabled nodes that carry a panel may change their check. Category nodes and greyed
    ''' nodes are cancelled. For user clicks the node is also selected, so the panel being switched
    ''' on or off is the one shown.
    ''' </summary>
    Private Sub treeView_BeforeCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles treeView.BeforeCheck
        If e.Node IsNot Nothing AndAlso _isNodeEnabled(e.Node.FullPath) AndAlso e.Node.Tag IsNot Nothing Then
        Else
            e.Cancel = True
        End If

        ' Only change the selection node when the checking is being done by the user (not programatically)
        If Not _checkingChildren Then
            Me.treeView.SelectedNode = e.Node
        End If

    End Sub

    ''' <summary>
    ''' Enables the panel exactly when its node is checked. For a node with children, the check is
    ''' copied to every enabled child. _checkingChildren stays True during the loop so BeforeCheck
    ''' does not move the selection to each child.
    ''' </summary>
    Private Sub treeView_AfterCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles treeView.AfterCheck
        If e.Node Is Nothing Then
            Exit Sub
        End If
        If e.Node.Tag IsNot Nothing Then
            CType(e.Node.Tag, UserControl).Enabled = e.Node.Checked
        End If

        If Not e.Node.Nodes Is Nothing AndAlso e.Node.Nodes.Count > 0 Then
            _checkingChildren = True
            For Each subNode As System.Windows.Forms.TreeNode In e.Node.Nodes
                ' Children greyed out for the panel type keep their own check.
                If _isNodeEnabled(subNode.FullPath) Then
                    subNode.Checked = e.Node.Checked
                End If
            Next
            _checkingChildren = False
        End If
    End Sub

    ''' <summary>
    ''' Gives each node in the subtree the colours that show its state: black for enabled and grey
    ''' for disabled, on white. This also clears the highlight AfterSelect draws. Every node must be
    ''' in _isNodeEnabled, or the indexer throws.
    ''' </summary>
    Public Sub RestoreTreeNodeColorRecursively(ByVal treeNode As System.Windows.Forms.TreeNode)
        If treeNode Is Nothing Then
            Exit Sub
        End If
        ' Change to Proper Color
        If _isNodeEnabled(treeNode.FullPath) Then
            treeNode.ForeColor = Color.Black
        Else
            treeNode.ForeColor = Color.Gray
        End If
        treeNode.BackColor = Color.White
        If Not treeNode.Nodes Is Nothing Then
            For Each subNode As System.Windows.Forms.TreeNode In treeNode.Nodes
                RestoreTreeNodeColorRecursively(subNode)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Runs two passes over the top-level nodes in order. The first looks for an enabled node that
    ''' has a panel. If none is found, the second accepts any enabled node, such as a category whose
    ''' formulas are all greyed out. When every node is disabled, nothing is selected.
    ''' </summary>
    Private Sub PickAndSelectFirstAvailableNode()
        If Me.treeView.SelectedNode Is Nothing Then
            For Each node As System.Windows.Forms.TreeNode In Me.treeView.Nodes
                Dim childTreeNode As System.Windows.Forms.TreeNode = FindFirstEnabledFormulaNode(node, True)
                If childTreeNode IsNot Nothing Then
                    Me.treeView.SelectedNode = childTreeNode
                    Exit For
                End If
            Next
        End If
        'No available TreeNode with a formula panel is found.Now look for node without a formula panel.
        If Me.treeView.SelectedNode Is Nothing Then
            For Each node As System.Windows.Forms.TreeNode In Me.treeView.Nodes
                Dim childTreeNode As System.Windows.Forms.TreeNode = FindFirstEnabledFormulaNode(node, False)
                If childTreeNode IsNot Nothing Then
                    Me.treeView.SelectedNode = childTreeNode
                    Exit For
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Depth-first search in tree order. A parent that qualifies is returned before its children
    ''' are looked at. With requiredTagObj False the panel requirement is dropped, and only the
    ''' enabled state counts.
    ''' </summary>
    Private Function FindFirstEnabledFormulaNode(ByVal parentNode As System.Windows.Forms.TreeNode, ByVal requiredTagObj As Boolean) As System.Windows.Forms.TreeNode
        If parentNode Is Nothing Then
            Return Nothing
        End If
        If (Not requiredTagObj OrElse parentNode.Tag IsNot Nothing) AndAlso _isNodeEnabled(parentNode.FullPath) Then
            Return parentNode
        End If
        If Not parentNode.Nodes Is Nothing Then
            For Each treeNode As System.Windows.Forms.TreeNode In parentNode.Nodes
                Dim childTreeNode As System.Windows.Forms.TreeNode = FindFirstEnabledFormulaNode(treeNode, requiredTagObj)
                If childTreeNode IsNot Nothing Then
                    Return childTreeNode
                End If
            Next
        End If

        Return Nothing
    End Function
    ''' <summary>
    ''' Builds a new context menu for the formula text control and makes it that control's menu. The
    ''' top groups are DB Record, UI Controls, Functions and Operators, and each is added only if it
    ''' ended up with items. Every leaf item's Tag holds the text to insert. The menu's own Tag
    ''' holds the target control, which is how MI_Click finds where to write.
    ''' </summary>
    Friend Shared Sub SetContextMenu(ByVal textbox As Windows.Forms.Control, ByVal tableDef As XmlTableDefinition, ByVal compDef As ComponentDefinition, ByVal comp As ComponentAttributeGroup, ByVal includeFields As Boolean, ByVal includeSQLSelectFields As Boolean, ByVal includeDefaultVals As Boolean, ByVal includeCtrls As Boolean, ByVal includeOtherCtrls As Boolean, ByVal includeValidationFuncs As Boolean, ByVal includeTableRowFuncs As Boolean)
        Dim menu As New System.Windows.Forms.ContextMenuStrip
        Dim subMenuItem As System.Windows.Forms.ToolStripMenuItem


        ' build the context menu
        ' first build the field list submenu
        subMenuItem = New System.Windows.Forms.ToolStripMenuItem("DB Record")
        Dim subPanelMenuFields As System.Windows.Forms.ToolStripMenuItem = Nothing

        ' Field and default-value entries need both a table definition and a component. Without
        ' either, only the select fields can fill this group.
        If (Not tableDef Is Nothing) AndAlso (Not comp Is Nothing) Then
            ' first, check that only the bound table name is in the current comp.
            ' the table is list in the qualifed syntax
            ' bound tableName.fieldName.
            ' otherwise return empty.

            ' user may choose to edit the syntax
            ' menu item is not present if comp is multitable
            ' etc.
            Dim cols() As SchemaManagement.ColumnDefinition

            ' Columns are keyed by unique name and map to their code name. The SortedList keeps
            ' the menu alphabetical, and binary and image columns are left out. A repeated unique
            ' name would make Add throw.
            cols = tableDef.GetColumns
            Dim colNamesWithCodeNames As New SortedList(Of String, String)()
            Dim isFieldAddded As Boolean = False
            ' The code names come from the table definition of the "primary" loader, passed to
            ' NamingPolicy together with each column's display name.
            Dim primaryTableDefinitionLoader As TableDefinitionLoader = CacheUtils.GetTableDefinitionLoader("primary")
            Dim tdef As BaseClasses.Data.TableDefinition = primaryTableDefinitionLoader.GetTableDefinition(tableDef.TableName)
            For Each col As SchemaManagement.ColumnDefinition In cols
                If col.Type <> "Binary" AndAlso col.Type <> "Image" Then
                    colNamesWithCodeNames.Add(col.UniqueName, NamingPolicy.GetColumnCodeName(tdef, col.DisplayName))
                End If
            Next
            If includeFields Then
                Dim type As String = comp.GetAttribute("Type")
                ' List-style value and filter controls (DropDownList, ListBox, QuickSelector,
                ' RadioButtonList) get their fields nested under a submenu named after the table's
                ' code name. In that case the fields are inserted as qualified names.
                Select Case type
                    Case "FieldValue"
                        If (comp.GetAttribute("FieldDisplayStyle") = "DropDownList") Or (comp.GetAttribute("FieldDisplayStyle") = "ListBox") Or _
                                (comp.GetAttribute("FieldDisplayStyle") = "QuickSelector") Or (comp.GetAttribute("FieldDisplayStyle") = "RadioButtonList") Then
                            subPanelMenuFields = New System.Windows.Forms.ToolStripMenuItem(tableDef.TableCodeName)
                            subMenuItem.DropDownItems.Add(subPanelMenuFields)
                            isFieldAddded = True
                        End If
                    Case "FieldFilter"
                        If (comp.GetAttribute("FieldDisplayStyle") = "DropDownList") Or (comp.GetAttribute("FieldDisplayStyle") = "ListBox") Or _
                                (comp.GetAttribute("FieldDisplayStyle") = "QuickSelector") Or (comp.GetAttribute("FieldDisplayStyle") = "RadioButtonList") Then
                            subPanelMenuFields = New System.Windows.Forms.ToolStripMenuItem(tableDef.TableCodeName)
                            subMenuItem.DropDownItems.Add(subPanelMenuFields)
                            isFieldAddded = True
                        End If
                End Select
                ' For example, with table code name "Orders" and column code name "OrderDate", a
                ' list-style control inserts "Orders.OrderDate" and any other control inserts
                ' "OrderDate".
                If Not isFieldAddded Then
                    Dim en As Collections.IDictionaryEnumerator = DirectCast(colNamesWithCodeNames.GetEnumerator(), System.Collections.IDictionaryEnumerator)
                    While en.MoveNext()
                        Dim subMenuField As New System.Windows.Forms.ToolStripMenuItem(en.Key.ToString, Nothing, AddressOf MI_Click)
                        subMenuField.Tag = en.Value.ToString
                        subMenuItem.DropDownItems.Add(subMenuField)
                    End While
                Else
                    Dim en As Collections.IDictionaryEnumerator = DirectCast(colNamesWithCodeNames.GetEnumerator(), System.Collections.IDictionaryEnumerator)
                    While en.MoveNext()
                        Dim subMenuField As New System.Windows.Forms.ToolStripMenuItem(en.Key.ToString, Nothing, AddressOf MI_Click)
                        subMenuField.Tag = (tableDef.TableCodeName & "." & en.Value.ToString)
                        subPanelMenuFields.DropDownItems.Add(subMenuField)
                    End While

                End If
            End If
            '  default values
            If includeDefaultVals Then
                Dim subPanelMenuDefaultValues As New System.Windows.Forms.ToolStripMenuItem("Default Values")
                Dim en As Collections.IDictionaryEnumerator = DirectCast(colNamesWithCodeNames.GetEnumerator(), System.Collections.IDictionaryEnumerator)
                en.Reset()
                While en.MoveNext()
                    Dim subMenuDefaultVal As New System.Windows.Forms.ToolStripMenuItem(en.Key.ToString, Nothing, AddressOf MI_Click)
                    subMenuDefaultVal.Tag = (en.Value.ToString & "DefaultValue")
                    subPanelMenuDefaultValues.DropDownItems.Add(subMenuDefaultVal)
                End While
                If subMenuItem.DropDownItems.Count > 0 Then
                    subMenuItem.DropDownItems.Add(New System.Windows.Forms.ToolStripSeparator)
                End If
                subMenuItem.DropDownItems.Add(subPanelMenuDefaultValues)
            End If
            '  SQL Select
            '    A component may be selecting multiple fields in the SQL select statement.
            '    In special cases, SQL Selects can select additional tables as well.
            '    To manipulate these extra fields in formulas, we create the context menu
            '    entries for it in the same manner as we do for fields in the primary table.

        End If

        ' add SQL select fields to the menu
        If includeSQLSelectFields Then
            ' Select entries go straight into DB Record. The SelectAs alias is preferred over the
            ' field name, and an entry with neither is skipped.
            For Each selectorType As SelectType In comp.Selects
                If selectorType.SelectAs <> "" Then
                    Dim subMenuSelect As New System.Windows.Forms.ToolStripMenuItem(selectorType.SelectAs, Nothing, AddressOf MI_Click)
                    subMenuSelect.Tag = selectorType.SelectAs
                    subMenuItem.DropDownItems.Add(subMenuSelect)
                Else
                    If selectorType.Field <> "" Then
                        Dim subMenuSelect As New System.Windows.Forms.ToolStripMenuItem(selectorType.Field, Nothing, AddressOf MI_Click)
                        subMenuSelect.Tag = selectorType.Field
                        subMenuItem.DropDownItems.Add(subMenuSelect)
                    End If
                End If
            Next
        End If

        ' UI CONTROLS
        '
        ' Added a submenu that will list top level controls on the panel.
        '
        ' Select a control, and a list of properties that are specific to the
        ' control type will show up under the control name.
        Dim subMenuItemCtrls As New System.Windows.Forms.ToolStripMenuItem("UI Controls")
        If includeCtrls AndAlso Not compDef Is Nothing AndAlso Not comp Is Nothing Then
            ' List of UI CtrlTypes that goes in the user function context menu 

            Dim lstCtrlMenuItm As List(Of System.Windows.Forms.ToolStripMenuItem) = GetPanelUIControlMenuItem(compDef, comp.InsideControl, comp.InsideItemTemplate)
            subMenuItemCtrls.DropDownItems.AddRange(lstCtrlMenuItm.ToArray)

        End If
        ' add other user controls

        If includeOtherCtrls Then
            Dim lstOtherMenuItm As New List(Of System.Windows.Forms.ToolStripMenuItem)
            '  Formulas for Custom panel's controls
            If Not MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor Is Nothing AndAlso _
                Not MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.PanelProtoType Is Nothing AndAlso _
                MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.PanelProtoType.StyleName.ToString = "ShowGallerywithOverlaidText" AndAlso _
                comp.InsideItemTemplate Then
                ' Built only for a gallery page with overlaid text, and only for a component
                ' inside the item template. The inserted call is prefixed with the container name
                ' and "Row.".
                Dim gallerywithoverlaidtext As String = comp.InsideControl & "Row.GetImageWithOverlaidText(""imageFieldName"", fieldName, ""redirectURL"")"
                ' Only if the custom control is valid - either the name is set
                If Not gallerywithoverlaidtext.EndsWith(".") Then
                    Dim subMenuItem_get_image_with_overlaid_text As New System.Windows.Forms.ToolStripMenuItem("GetImageWithOverlaidText", Nothing, AddressOf MI_Click)
                    subMenuItem_get_image_with_overlaid_text.Tag = gallerywithoverlaidtext
                    lstOtherMenuItm.Add(subMenuItem_get_image_with_overlaid_text)
                    subMenuItemCtrls.DropDownItems.AddRange(lstOtherMenuItm.ToArray)

                End If


            End If
        End If

        Dim submenuItem_DateTime As New System.Windows.Forms.ToolStripMenuItem("Date and Time")
        ' A plain list keeps the given order, unlike the sorted lists used below. An entry whose
        ' key is "--" becomes a separator instead of an item.
        Dim list_DateTime As New List(Of DictionaryEntry)
        list_DateTime.Add(New DictionaryEntry("Now", "Now()"))
        list_DateTime.Add(New DictionaryEntry("Today", "Today()"))
        list_DateTime.Add(New DictionaryEntry("Yesterday", "Yesterday()"))
        list_DateTime.Add(New DictionaryEntry("--", ""))
        list_DateTime.Add(New DictionaryEntry("Time", "Time1(valHour,valMinute,valSecond)"))
        list_DateTime.Add(New DictionaryEntry("Hour", "Hour(valDate)"))
        list_DateTime.Add(New DictionaryEntry("Minute", "Minute(valDate)"))
        list_DateTime.Add(New DictionaryEntry("Second", "Second(valDate)"))
        list_DateTime.Add(New DictionaryEntry("--", ""))
        list_DateTime.Add(New DictionaryEntry("Day", "Day(valDate)"))
        list_DateTime.Add(New DictionaryEntry("Month", "Month(valDate)"))
        list_DateTime.Add(New DictionaryEntry("Year", "Year(valDate)"))
        list_DateTime.Add(New DictionaryEntry("--", ""))
        list_DateTime.Add(New DictionaryEntry("StartOfCurrentWeek", "StartOfCurrentWeek()"))
        list_DateTime.Add(New DictionaryEntry("EndOfCurrentWeek", "EndOfCurrentWeek()"))
        list_DateTime.Add(New DictionaryEntry("StartOfCurrentMonth", "StartOfCurrentMonth()"))
        list_DateTime.Add(New DictionaryEntry("EndOfCurrentMonth", "EndOfCurrentMonth()"))

        list_DateTime.Add(New DictionaryEntry("StartOfCurrentQuarter", "StartOfCurrentQuarter()"))
        list_DateTime.Add(New DictionaryEntry("EndOfCurrentQuarter", "EndOfCurrentQuarter()"))
        list_DateTime.Add(New DictionaryEntry("StartOfCurrentYear", "StartOfCurrentYear()"))
        list_DateTime.Add(New DictionaryEntry("EndOfCurrentYear", "EndOfCurrentYear()"))
        list_DateTime.Add(New DictionaryEntry("--", ""))
        list_DateTime.Add(New DictionaryEntry("StartOfLastWeek", "StartOfLastWeek()"))
        list_DateTime.Add(New DictionaryEntry("EndOfLastWeek", "EndOfLastWeek()"))
        list_DateTime.Add(New DictionaryEntry("StartOfLastMonth", "StartOfLastMonth()"))
        list_DateTime.Add(New DictionaryEntry("EndOfLastMonth", "EndOfLastMonth()"))
        list_DateTime.Add(New DictionaryEntry("StartOfLastQuarter", "StartOfLastQuarter()"))
        list_DateTime.Add(New DictionaryEntry("EndOfLastQuarter", "EndOfLastQuarter()"))
        list_DateTime.Add(New DictionaryEntry("StartOfLastYear", "StartOfLastYear()"))
        list_DateTime.Add(New DictionaryEntry("EndOfLastYear", "EndOfLastYear()"))
        list_DateTime.Add(New DictionaryEntry("--", ""))
        list_DateTime.Add(New DictionaryEntry("StartOfWeek", "StartOfWeek(valDate)"))
        list_DateTime.Add(New DictionaryEntry("EndOfWeek", "EndOfWeek(valDate)"))
        list_DateTime.Add(New DictionaryEntry("StartOfMonth", "StartOfMonth(valDate)"))
        list_DateTime.Add(New DictionaryEntry("EndOfMonth", "EndOfMonth(valDate)"))
        list_DateTime.Add(New DictionaryEntry("StartOfQuarter", "StartOfQuarter(valDate)"))
        list_DateTime.Add(New DictionaryEntry("EndOfQuarter", "EndOfQuarter(valDate)"))
        list_DateTime.Add(New DictionaryEntry("StartOfYear", "StartOfYear(valDate)"))
        list_DateTime.Add(New DictionaryEntry("EndOfYear", "EndOfYear(valDate)"))

        ' This is the menu actually placed under Functions. Each item inserts a call template
        ' whose argument names are placeholders for MI_Click to select.
        Dim subMenuItem_date As New System.Windows.Forms.ToolStripMenuItem("Date and Time")
        For Each entry As DictionaryEntry In list_DateTime
            If (entry.Key = "--") Then
                subMenuItem_date.DropDownItems.Add(New System.Windows.Forms.ToolStripSeparator)
            Else
                Dim subMenu As New System.Windows.Forms.ToolStripMenuItem(entry.Key.ToString, Nothing, AddressOf MI_Click)
                subMenu.Tag = entry.Value.ToString
                subMenuItem_date.DropDownItems.Add(subMenu)
            End If
        Next

        '   STRING MENU
        '
        Dim list_String As New SortedList(Of String, String)
        list_String.Add("Character", "Character(val)")
        list_String.Add("Exact", "Exact(val1, val2)")
        list_String.Add("Find", "Find(val1, val2, index)")
        list_String.Add("Left", "Left(str)")

        list_String.Add("Right", "Right(str)")
        list_String.Add("Len", "Len(str)")
        list_String.Add("Lower", "Lower(str)")
        list_String.Add("Upper", "Upper(str)")
        list_String.Add("Capitalize", "Capitalize(str)")
        list_String.Add("Mid", "Mid(str, startIndex, length)")
        list_String.Add("Substring(str, startIndex, length)", "Substring(str, startIndex, length)")
        list_String.Add("Substring(str, startIndex)", "Substring(str, startIndex)")
        list_String.Add("Replace", "Replace(oldString, startIndex, length, newString)")
        list_String.Add("Rept", "Rept(text, numberOfTimes)")
        list_String.Add("Concatenate", "Concatenate(params args)")
        list_String.Add("Trim", "Trim(str)")

        ' This one enumerator variable is reused for every sorted list that follows. Each time it
        ' is assigned a fresh enumerator before it is walked.
        Dim e As System.Collections.IDictionaryEnumerator = CType(list_String.GetEnumerator(), System.Collections.IDictionaryEnumerator)
        Dim subMenuItem_String As New System.Windows.Forms.ToolStripMenuItem("String")
        While e.MoveNext()
            Dim subMenu As New System.Windows.Forms.ToolStripMenuItem(e.Key.ToString, Nothing, AddressOf MI_Click)
            subMenu.Tag = e.Value.ToString
            subMenuItem_String.DropDownItems.Add(subMenu)
        End While

        '   MATH MENU
        '
        Dim list_Math As New SortedList(Of String, String)
        list_Math.Add("Abs", "Abs(val)")
        list_Math.Add("Ceiling", "Ceiling(val)")
        list_Math.Add("Exp", "Exp(val)")
        list_Math.Add("Floor", "Floor(val)")
        list_Math.Add("Modulus", "Modulus(dividend, divisor)")
        list_Math.Add("Power", "Power(val1, val2)")
        list_Math.Add("Pi", "Pi()")
        list_Math.Add("Quotient", "Quotient(dividend, divisor)")
        list_Math.Add("Round", "Round(number, numberOfDigits)")
        list_Math.Add("Sqrt", "Sqrt(val)")
        list_Math.Add("Trunc", "Trunc(val)")
        list_Math.Add("Log", "Log(val, base)")

        e = CType(list_Math.GetEnumerator(), System.Collections.IDictionaryEnumerator)
        Dim subMenuItem_Math As New System.Windows.Forms.ToolStripMenuItem("Math")
        While e.MoveNext()
            Dim subMenu As New System.Windows.Forms.ToolStripMenuItem(e.Key.ToString, Nothing, AddressOf MI_Click)
            subMenu.Tag = e.Value.ToString
            subMenuItem_Math.DropDownItems.Add(subMenu)
        End While

        '
        '  LOGICAL MENU
        '
        Dim list_Logical As New SortedList(Of String, String)
        list_Logical.Add("If", "IF(condition, True, False)")
        list_Logical.Add("IsEven", "IsEven(val)")
        list_Logical.Add("IsOdd", "IsOdd(val)")
        list_Logical.Add("IsNumber", "IsNumber(val)")
        list_Logical.Add("IsLogical", "IsLogical(val)")
        list_Logical.Add("IsNull", "IsNull(val)")
        list_Logical.Add("IsBlank", "IsBlank(val)")
        list_Logical.Add("IsText", "IsText(val)")
        e = CType(list_Logical.GetEnumerator(), System.Collections.IDictionaryEnumerator)
        Dim subMenuItem_Logical As New System.Windows.Forms.ToolStripMenuItem("Logical")
        While e.MoveNext()
            Dim subMenu As New System.Windows.Forms.ToolStripMenuItem(e.Key.ToString(), Nothing, AddressOf MI_Click)
            subMenu.Tag = e.Value.ToString()
            subMenuItem_Logical.DropDownItems.Add(subMenu)
        End While

        '
        '   FORMAT MENU
        '
        Dim list_Format As New SortedList(Of String, String)
        list_Format.Add("Format", "Format(val, formatString)")

        e = CType(list_Format.GetEnumerator(), System.Collections.IDictionaryEnumerator)
        Dim subMenuItem_Format As New System.Windows.Forms.ToolStripMenuItem("Formatting")
        While e.MoveNext()
            Dim subMenu As New System.Windows.Forms.ToolStripMenuItem(e.Key.ToString(), Nothing, AddressOf MI_Click)
            subMenu.Tag = e.Value.ToString()
            subMenuItem_Format.DropDownItems.Add(subMenu)
        End While

        '
        '   PARSE MENU
        '
        Dim list_Parse As New SortedList(Of String, String)
        list_Parse.Add("ParseDecimal", "ParseDecimal(val)")
        list_Parse.Add("ParseInteger", "ParseInteger(val)")
        list_Parse.Add("ParseDate", "ParseDate(val)")


        e = CType(list_Parse.GetEnumerator(), System.Collections.IDictionaryEnumerator)
        Dim subMenuItem_Parse As New System.Windows.Forms.ToolStripMenuItem("Parsing")
        While e.MoveNext()
            Dim subMenu As New System.Windows.Forms.ToolStripMenuItem(e.Key.ToString, Nothing, AddressOf MI_Click)
            subMenu.Tag = e.Value.ToString
            subMenuItem_Parse.DropDownItems.Add(subMenu)
        End While

        ' add Security menu
        Dim list_Security As New SortedList(Of String, String)
        list_Security.Add("EncryptData(str)", "EncryptData(str)")
        list_Security.Add("DecryptData(str)", "DecryptData(str)")
        list_Security.Add("UserId", "UserId()")
        list_Security.Add("UserName", "UserName()")

        list_Security.Add("Roles", "Roles")

        e = CType(list_Security.GetEnumerator(), System.Collections.IDictionaryEnumerator)
        Dim subMenuItem_Security As New System.Windows.Forms.ToolStripMenuItem("Security")
        While e.MoveNext()
            Dim subMenu As New System.Windows.Forms.ToolStripMenuItem(e.Key.ToString, Nothing, AddressOf MI_Click)
            subMenu.Tag = e.Value.ToString
            subMenuItem_Security.DropDownItems.Add(subMenu)
        End While

        '   ENVIRONMENT MENU
        '

        '   add environment menu
        Dim list_Env As New SortedList(Of String, String)
        list_Env.Add("Session", "Session(var)")
        list_Env.Add("Cookie", "Cookie(var)")
        list_Env.Add("URL", "URL(var, column)")
        list_Env.Add("Resource", "Resource(var)")

        e = CType(list_Env.GetEnumerator(), System.Collections.IDictionaryEnumerator)
        Dim subMenuItem_Env As New System.Windows.Forms.ToolStripMenuItem("Environment")
        While e.MoveNext()
            Dim subMenu As New System.Windows.Forms.ToolStripMenuItem(e.Key.ToString, Nothing, AddressOf MI_Click)
            subMenu.Tag = e.Value.ToString
            subMenuItem_Env.DropDownItems.Add(subMenu)
        End While


        ' A fixed order is kept, because items are added one by one rather than through a sorted
        ' list.
        Dim menu_Browser_Location As New System.Windows.Forms.ToolStripMenuItem("Browser Location")
        Dim m_GetBrowserLocation As New System.Windows.Forms.ToolStripMenuItem("GetBrowserLocation", Nothing, AddressOf MI_Click)
        m_GetBrowserLocation.Tag = ("GetBrowserLocation()")
        Dim m_ClearBrowserLocation As New System.Windows.Forms.ToolStripMenuItem("ClearBrowserLocation", Nothing, AddressOf MI_Click)
        m_ClearBrowserLocation.Tag = ("ClearBrowserLocation()")
        Dim m_GetDefaultLocation As New System.Windows.Forms.ToolStripMenuItem("GetDefaultLocation", Nothing, AddressOf MI_Click)
        m_GetDefaultLocation.Tag = ("GetDefaultLocation()")
        Dim m_SetDefaultLocation As New System.Windows.Forms.ToolStripMenuItem("SetDefaultLocation", Nothing, AddressOf MI_Click)
        m_SetDefaultLocation.Tag = ("SetDefaultLocation(location)")

        menu_Browser_Location.DropDownItems.Add(m_GetBrowserLocation)
        menu_Browser_Location.DropDownItems.Add(m_ClearBrowserLocation)
        menu_Browser_Location.DropDownItems.Add(m_GetDefaultLocation)
        menu_Browser_Location.DropDownItems.Add(m_SetDefaultLocation)

        ' The keys are full signatures, so overloads of the same map function show up as separate,
        ' alphabetically ordered items.
        Dim mnu_Map_Display As New System.Windows.Forms.ToolStripMenuItem("Map Display")
        Dim list_MapDisplay As New SortedList(Of String, String)
        list_MapDisplay.Add("GoogleDirections(startLocation, endLocation)", "GoogleDirections(startLocation, endLocation)")
        list_MapDisplay.Add("GoogleInteractiveMap(location)", "GoogleInteractiveMap(location)")
        list_MapDisplay.Add("GoogleMap(location)", "GoogleMap(location)")
        list_MapDisplay.Add("GoogleMap(latitude,longitude)", "GoogleMap(latitude,longitude)")
        list_MapDisplay.Add("GoogleMapWithDirections(startLocation, endLocation)", "GoogleMapWithDirections(startLocation, mapEndLocation)")
        e = CType(list_MapDisplay.GetEnumerator(), System.Collections.IDictionaryEnumerator)
        While e.MoveNext()
            Dim subMenu As New System.Windows.Forms.ToolStripMenuItem(e.Key.ToString, Nothing, AddressOf MI_Click)
            subMenu.Tag = e.Value.ToString
            mnu_Map_Display.DropDownItems.Add(subMenu)
        End While

        ' The labels shorten the argument list with "...", while the inserted text carries the
        ' full parameter list for the user to fill in.
        Dim mnu_Map_Advanced_Display As New System.Windows.Forms.ToolStripMenuItem("Advanced Map Display")
        Dim list_MapAdvancedDisplay As New SortedList(Of String, String)
        list_MapAdvancedDisplay.Add("GoogleDirections(startLocation, endLocation, ...)", "GoogleDirections(startLocation, endLocation, popupWidth, popupHeight, googleDirectionsParameters)")
        list_MapAdvancedDisplay.Add("GoogleInteractiveMap(location, ...)", "GoogleInteractiveMap(location, width, height, googleMapParameters)")
        list_MapAdvancedDisplay.Add("GoogleInteractiveMapURL(location, ...)", "GoogleInteractiveMapURL(location, width, height, googleMapParameters)")
        list_MapAdvancedDisplay.Add("GoogleMap(location, ...)", "GoogleMap(location, width, height, googleMapParameters, googlePopupMapParameters)")
        list_MapAdvancedDisplay.Add("GoogleMapURL(location, ...)", "GoogleMapURL(location, width, height, googleMapParameters)")
        list_MapAdvancedDisplay.Add("GoogleMapWithDirections(startLocation, endLocation, ...)", "GoogleMapWithDirections(startLocation, endLocation, width, height, popupWidth, popupHeight, googleMapParameters, googleDirectionsParameters)")
        list_MapAdvancedDisplay.Add("GooglePopupMapURL(location, ...)", "GooglePopupMapURL(location, width, height, popupWidth, popupHeight, googleMapParameters, googlePopupMapParameters)")
        e = CType(list_MapAdvancedDisplay.GetEnumerator(), System.Collections.IDictionaryEnumerator)
        While e.MoveNext()
            Dim subMenu As New System.Windows.Forms.ToolStripMenuItem(e.Key.ToString, Nothing, AddressOf MI_Click)
            subMenu.Tag = e.Value.ToString
            mnu_Map_Advanced_Display.DropDownItems.Add(subMenu)
        End While

        Dim mnu_Map_Distance As New System.Windows.Forms.ToolStripMenuItem("Distance")
        Dim m_DistanceBetween As New System.Windows.Forms.ToolStripMenuItem("DistanceBetween", Nothing, AddressOf MI_Click)
        m_DistanceBetween.Tag = ("DistanceBetween(startLocation, endLocation)")
        mnu_Map_Distance.DropDownItems.Add(m_DistanceBetween)
        Dim m_IsWithinRadius As New System.Windows.Forms.ToolStripMenuItem("IsWithinRadius", Nothing, AddressOf MI_Click)
        m_IsWithinRadius.Tag = ("IsWithinRadius(startLocation, endLocation, radius)")
        mnu_Map_Distance.DropDownItems.Add(m_IsWithinRadius)
        Dim m_BoundingBoxEdge As New System.Windows.Forms.ToolStripMenuItem("BoundingBoxEdge", Nothing, AddressOf MI_Click)
        m_BoundingBoxEdge.Tag = ("BoundingBoxEdge(location, radius, direction)")
        mnu_Map_Distance.DropDownItems.Add(m_BoundingBoxEdge)

        ' Conversion templates, sorted by key. GetDistanceUnit takes no argument, so its insertion
        ' just places the caret after it.
        Dim mnu_Map_Conversion As New System.Windows.Forms.ToolStripMenuItem("Conversion")
        Dim list_MapConversion As New SortedList(Of String, String)
        list_MapConversion.Add("DecimalToDegrees", "DecimalToDegrees(ordinate)")
        list_MapConversion.Add("DecimalToMinutes", "DecimalToMinutes(ordinate)")
        list_MapConversion.Add("DecimalToSeconds", "DecimalToSeconds(ordinate)")
        list_MapConversion.Add("DegreesMinSecToDecimal", "DegreesMinSecToDecimal(degrees, minutes, seconds)")
        list_MapConversion.Add("LocationToAddress", "LocationToAddress(location)")
        list_MapConversion.Add("LocationToLatitude", "LocationToLatitude(location)")
        list_MapConversion.Add("LocationToLongitude", "LocationToLongitude(location)")
        list_MapConversion.Add("LocationToOther", "LocationToOther(location, componentToExtract)")
        list_MapConversion.Add("SetDistanceUnit", "SetDistanceUnit(unit)")
        list_MapConversion.Add("GetDistanceUnit", "GetDistanceUnit()")
        e = CType(list_MapConversion.GetEnumerator(), System.Collections.IDictionaryEnumerator)
        While e.MoveNext()
            Dim subMenu As New System.Windows.Forms.ToolStripMenuItem(e.Key.ToString, Nothing, AddressOf MI_Click)
            subMenu.Tag = e.Value.ToString
            mnu_Map_Conversion.DropDownItems.Add(subMenu)
        End While

        ' Collects the five location submenus in a fixed order under one Geolocation entry.
        Dim menu_Geo_location As New System.Windows.Forms.ToolStripMenuItem("Geolocation")
        menu_Geo_location.DropDownItems.Add(menu_Browser_Location)
        menu_Geo_location.DropDownItems.Add(mnu_Map_Display)
        menu_Geo_location.DropDownItems.Add(mnu_Map_Advanced_Display)
        menu_Geo_location.DropDownItems.Add(mnu_Map_Distance)
        menu_Geo_location.DropDownItems.Add(mnu_Map_Conversion)

        '   DATABASE LOOKUP
        '
        Dim list_Database As New SortedList(Of String, String)
        list_Database.Add("GetColumnValue", "GetColumnValue(tableName, key, fieldName)")

        ' The label differs from the inserted name: "GetColumnValue (collection)" inserts a
        ' GetColumnValues call.
        list_Database.Add("GetColumnValue (collection)", "GetColumnValues(tableName, fieldName, whereStr)")

        e = CType(list_Database.GetEnumerator(), System.Collections.IDictionaryEnumerator)
        Dim subMenuItem_Database As New System.Windows.Forms.ToolStripMenuItem("Database")
        While e.MoveNext()
            Dim subMenu As New System.Windows.Forms.ToolStripMenuItem(e.Key.ToString, Nothing, AddressOf MI_Click)
            subMenu.Tag = e.Value.ToString
            subMenuItem_Database.DropDownItems.Add(subMenu)
        End While

        Dim list_Validation As New SortedList(Of String, String)
        ' The single validation entry inserts a template built for this component by
        ' ValidationFormulaPanel. It uses ValidationIfMI_Click, which inserts the text as it is,
        ' with no argument selection.
        list_Validation.Add("If", ValidationFormulaPanel.GetValidationFormula(comp))

        e = CType(list_Validation.GetEnumerator(), System.Collections.IDictionaryEnumerator)
        Dim subMenuItem_Validation As New System.Windows.Forms.ToolStripMenuItem("Validation")

        While e.MoveNext()
            Dim subMenu As New System.Windows.Forms.ToolStripMenuItem(e.Key.ToString, Nothing, AddressOf ValidationIfMI_Click)
            'this allows users to add a function template inside a user function
            subMenu.Tag = e.Value.ToString
            subMenuItem_Validation.DropDownItems.Add(subMenu)
        End While

        '  this menu section is for tables inside a page.
        '    if a table's multident is on, it adds 'Total' and 'RowNum'
        '    else add other statistical type fields like count, sum
        Dim lstTableMenuItem As New SortedList(Of String, Object)
        Dim ctrl As ComponentAttributeGroup = Nothing


        If Not compDef Is Nothing AndAlso comp IsNot Nothing Then
            ctrl = compDef.GetCompositor(comp.InsideControl, True)
            If Not ctrl Is Nothing AndAlso ctrl.Type = "Table" Then

                ' Inside the item template only row-level entries make sense. For container
                ' "Table1", RowNum inserts "Table1Row.RowNum()". Rank and RunningTotal list one
                ' item per text-like control in the container.
                If comp.InsideItemTemplate Then
                    lstTableMenuItem.Add("RowNum", (comp.InsideControl & "Row.RowNum()"))
                    ' for statistical functions, it is better to scope it to the
                    '   table so it is the best to provide a default
                    '   the formulaContext object is required since there is no direct link from
                    '    the text area to the table overflow case.
                    lstTableMenuItem.Add("Rank", GetSubPanelSpecificMethodMenuItem(compDef, comp.InsideControl, comp.InsideItemTemplate, "Rank(ctrlName)"))
                    lstTableMenuItem.Add("RunningTotal", GetSubPanelSpecificMethodMenuItem(compDef, comp.InsideControl, comp.InsideItemTemplate, "RunningTotal(ctrlName)"))
                Else
                    ' Outside the item template, aggregates are offered. Each gets a submenu with
                    ' one item per Literal, Label or TextBox control, with the control name quoted
                    ' in the call.
                    lstTableMenuItem.Add("Sum", GetSubPanelSpecificMethodMenuItem(compDef, comp.InsideControl, comp.InsideItemTemplate, "Sum(ctrlName)"))
                    lstTableMenuItem.Add("Total", GetSubPanelSpecificMethodMenuItem(compDef, comp.InsideControl, comp.InsideItemTemplate, "Total(ctrlName)"))
                    lstTableMenuItem.Add("Max", GetSubPanelSpecificMethodMenuItem(compDef, comp.InsideControl, comp.InsideItemTemplate, "Max(ctrlName)"))
                    lstTableMenuItem.Add("Min", GetSubPanelSpecificMethodMenuItem(compDef, comp.InsideControl, comp.InsideItemTemplate, "Min(ctrlName)"))
                    lstTableMenuItem.Add("Count", GetSubPanelSpecificMethodMenuItem(compDef, comp.InsideControl, comp.InsideItemTemplate, "Count(ctrlName)"))
                    lstTableMenuItem.Add("CountA", GetSubPanelSpecificMethodMenuItem(compDef, comp.InsideControl, comp.InsideItemTemplate, "CountA(ctrlName)"))
                    lstTableMenuItem.Add("Mean", GetSubPanelSpecificMethodMenuItem(compDef, comp.InsideControl, comp.InsideItemTemplate, "Mean(ctrlName)"))
                    lstTableMenuItem.Add("Average", GetSubPanelSpecificMethodMenuItem(compDef, comp.InsideControl, comp.InsideItemTemplate, "Average(ctrlName)"))
                    lstTableMenuItem.Add("Mode", GetSubPanelSpecificMethodMenuItem(compDef, comp.InsideControl, comp.InsideItemTemplate, "Mode(ctrlName)"))
                    lstTableMenuItem.Add("Median", GetSubPanelSpecificMethodMenuItem(compDef, comp.InsideControl, comp.InsideItemTemplate, "Median(ctrlName)"))
                    lstTableMenuItem.Add("Range", GetSubPanelSpecificMethodMenuItem(compDef, comp.InsideControl, comp.InsideItemTemplate, "Range(ctrlName)"))
                End If
            End If
        End If

        Dim tableMenu As New System.Windows.Forms.ToolStripMenuItem("Table and Row")
        e = CType(lstTableMenuItem.GetEnumerator(), System.Collections.IDictionaryEnumerator)
        While e.MoveNext()
            ' String values become single items. Lists become a submenu, and an empty list still
            ' adds a submenu without items.
            If e.Value.GetType Is GetType(String) Then
                Dim subMenu As New System.Windows.Forms.ToolStripMenuItem(e.Key.ToString, Nothing, AddressOf MI_Click)
                subMenu.Tag = e.Value.ToString
                tableMenu.DropDownItems.Add(subMenu)
            ElseIf e.Value.GetType Is GetType(List(Of System.Windows.Forms.ToolStripMenuItem)) Then
                Dim subMenu As New System.Windows.Forms.ToolStripMenuItem(e.Key.ToString)
                Dim array As System.Windows.Forms.ToolStripMenuItem() = CType(e.Value, List(Of System.Windows.Forms.ToolStripMenuItem)).ToArray()
                subMenu.DropDownItems.AddRange(array)
                tableMenu.DropDownItems.Add(subMenu)
            End If

        End While


        Dim subMenuItem_uf As New System.Windows.Forms.ToolStripMenuItem("Functions")
        ' Functions has a fixed order. Database is always present. Validation and Table and Row
        ' are added only when the caller asks for them and they have items.
        subMenuItem_uf.DropDownItems.AddRange(New System.Windows.Forms.ToolStripMenuItem() {subMenuItem_date, subMenuItem_String, subMenuItem_Math, subMenuItem_Logical, subMenuItem_Format, subMenuItem_Parse, subMenuItem_Security, menu_Geo_location, subMenuItem_Env})
        subMenuItem_uf.DropDownItems.Add(subMenuItem_Database)
        If includeValidationFuncs AndAlso subMenuItem_Validation.HasDropDownItems Then
            subMenuItem_uf.DropDownItems.Add(subMenuItem_Validation)
        End If

        If includeTableRowFuncs AndAlso tableMenu.HasDropDownItems Then
            subMenuItem_uf.DropDownItems.Add(tableMenu)
        End If

        ' Create the Operator Menu
        Dim list_Operators As New List(Of DictionaryEntry)

        list_Operators.Add(New DictionaryEntry("= (equal to)", "="))
        list_Operators.Add(New DictionaryEntry("<> (not equal to)", "<>"))
        list_Operators.Add(New DictionaryEntry("< (less than)", "<"))
        list_Operators.Add(New DictionaryEntry("<= (less than or equal to)", "<="))
        list_Operators.Add(New DictionaryEntry("> (greater than)", ">"))
        list_Operators.Add(New DictionaryEntry(">= (greater than or equal to)", ">="))
        list_Operators.Add(New DictionaryEntry("--", ""))
        list_Operators.Add(New DictionaryEntry("+ (string concatenation)", "+"))
        list_Operators.Add(New DictionaryEntry("--", ""))
        list_Operators.Add(New DictionaryEntry("+ (add)", "+"))
        list_Operators.Add(New DictionaryEntry("- (subtract)", "-"))
        list_Operators.Add(New DictionaryEntry("* (multiply)", "*"))
        list_Operators.Add(New DictionaryEntry("/ (divide)", "/"))
        list_Operators.Add(New DictionaryEntry("% (modulus)", "%"))
        list_Operators.Add(New DictionaryEntry("^ (power)", "^"))
        list_Operators.Add(New DictionaryEntry("--", ""))
        list_Operators.Add(New DictionaryEntry("AND", "AND"))
        list_Operators.Add(New DictionaryEntry("OR", "OR"))
        list_Operators.Add(New DictionaryEntry("NOT", "NOT"))
        list_Operators.Add(New DictionaryEntry("XOR", "XOR"))

        Dim subMenuItem_Operators As New System.Windows.Forms.ToolStripMenuItem("Operators")

        For Each entry As DictionaryEntry In list_Operators
            If (entry.Key = "--") Then
                subMenuItem_Operators.DropDownItems.Add(New System.Windows.Forms.ToolStripSeparator)
            Else
                Dim subMenu As New System.Windows.Forms.ToolStripMenuItem(entry.Key.ToString, Nothing, AddressOf MI_Click)
                subMenu.Tag = entry.Value.ToString
                subMenuItem_Operators.DropDownItems.Add(subMenu)
            End If
        Next

        ' Empty groups are left out, so a group only shows up when one of its sources produced
        ' items.
        If subMenuItem.HasDropDownItems() Then menu.Items.Add(subMenuItem)

        If subMenuItemCtrls.HasDropDownItems Then
            menu.Items.Add(subMenuItemCtrls)
        End If

        If subMenuItem_uf.HasDropDownItems Then
            menu.Items.Add(subMenuItem_uf)
        End If
        If subMenuItem_Operators.HasDropDownItems Then
            menu.Items.Add(subMenuItem_Operators)
        End If

        ' MI_Click reads this Tag to find the target. Assigning the menu replaces any menu the
        ' control had before.
        menu.Tag = textbox
        textbox.ContextMenuStrip = menu


    End Sub

    ''' <summary>
    ''' Looks up the table definition currently linked under the given name, then builds the menu
    ''' with it. All other arguments are passed on unchanged.
    ''' </summary>
    Friend Shared Sub SetContextMenu(ByVal textbox As Windows.Forms.Control, ByVal tablename As String, ByVal compDef As ComponentDefinition, ByVal comp As ComponentAttributeGroup, ByVal includeFields As Boolean, ByVal includeSQLSelectFields As Boolean, ByVal includeDefaultVals As Boolean, ByVal includeCtrls As Boolean, ByVal includeOtherCtrls As Boolean, ByVal includeValidationFuncs As Boolean, ByVal includeTableRowFuncs As Boolean)

        Dim tableDef As XmlTableDefinition = SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tablename)
        SetContextMenu(textbox, tableDef, compDef, comp, includeFields, includeSQLSelectFields, includeDefaultVals, includeCtrls, includeOtherCtrls, includeValidationFuncs, includeTableRowFuncs)
    End Sub
    Private Shared Function GetUIPanelControls(ByVal compDef As ComponentDefinition, ByVal panelname As String) As ArrayList
        Dim panel As ComponentAttributeGroup = compDef.GetCompositor(panelname, True)
        If Not panel Is Nothing Then
            Dim subPanel As ComponentAttributeGroup = compDef.GetCompositor(panel.InsideControl, True)
            If Not subPanel.Type = "Table" Then
                Dim insideItemTemplate As Boolean = panel.InsideItemTemplate

            End If
        End If
    End Function
    ''' <summary>
    ''' Builds one item per Literal, Label or TextBox control inside the named container, and
    ''' inserts the method template with ctrlName replaced by the quoted control name. For example,
    ''' control "Amount" in "Table1" with "Sum(ctrlName)" gives Table1.Sum("Amount"), and inside the
    ''' item template it gives Table1Row.Sum("Amount").
    ''' </summary>
    Private Shared Function GetSubPanelSpecificMethodMenuItem(ByVal compDef As ComponentDefinition, ByVal pnlname As String, ByVal insideitemtemplate As Boolean, ByVal method As String) As List(Of System.Windows.Forms.ToolStripMenuItem)
        Dim ctrls As ComponentAttributeGroup() = compDef.GetInsideControls(pnlname, True)
        Dim arll As New List(Of System.Windows.Forms.ToolStripMenuItem)
        For Each ctrl As ComponentAttributeGroup In ctrls
            Dim ctrlpath As String
            Dim ctrlvalue As String = ctrl.Type
            Select Case ctrlvalue
                ' Value and filter controls are classified by display style, and Aspx controls by
                ' class name without the web controls namespace, so
                ' "System.Web.UI.WebControls.TextBox" counts as "TextBox".
                Case "FieldValue", "FieldFilter"
                    ctrlvalue = ctrl.GetAttribute("FieldDisplayStyle", "")
                Case "Aspx"
                    ctrlvalue = ctrl.GetAttribute("ControlClass", "").Replace("System.Web.UI.WebControls.", "")
            End Select
            If insideitemtemplate Then
                ctrlpath = ctrl.InsideControl & "Row."
            Else
                ctrlpath = ctrl.InsideControl & "."
            End If
            Select Case ctrlvalue
                Case "Literal", "Label", "TextBox"
                    'This is for controls on a table inside a panel that you want to use a formula
                Case Else
                    Continue For
            End Select
            ' Replace changes every occurrence, so a template naming ctrlName twice gets the
            ' quoted name in both places.
            ctrlpath &= method.Replace("ctrlName", """" & ctrl.Name & """")
            Dim mnu As New System.Windows.Forms.ToolStripMenuItem(ctrl.Name, Nothing, AddressOf MI_Click)
            mnu.Tag = ctrlpath
            arll.Add(mnu)
        Next

        Return arll
    End Function

    ''' <summary>
    ''' Items are built only for controls whose type has a readable value. Other types get a path
    ''' ending in "." and are skipped.
    ''' </summary>
    Private Shared Function GetPanelUIControlMenuItem(ByVal compDef As ComponentDefinition, ByVal pnlname As String, ByVal insideItemTemplate As Boolean) As List(Of System.Windows.Forms.ToolStripMenuItem)
        Dim ctrls As ComponentAttributeGroup() = compDef.GetInsideControls(pnlname, insideItemTemplate)
        Dim arll As New List(Of System.Windows.Forms.ToolStripMenuItem)
        For Each ctrl As ComponentAttributeGroup In ctrls
            Dim ctrlpath As String = GetControlValuePath(ctrl, insideItemTemplate)
            If Not ctrlpath.EndsWith(".") Then
                Dim menu As New System.Windows.Forms.ToolStripMenuItem(ctrl.Name, Nothing, AddressOf MI_Click)
                menu.Tag = ctrlpath
                arll.Add(menu)
            End If
        Next
        Return arll
    End Function

    ''' <summary>
    ''' The controls of comp's panel (those beside it in the item template when insideItemTemplate)
    ''' that have a value a formula can read, keyed by name. With getFormula each holds the value
    ''' path of GetPanelUIControlMenuItem, such as "Table1Row.Name.Text"; without, "".
    ''' </summary>
    Friend Shared Function GetDependsOnText(ByVal compDef As ComponentDefinition, ByVal comp As ComponentAttributeGroup, ByVal insideItemTemplate As Boolean, ByVal getFormula As Boolean) As Dictionary(Of String, String)
        Dim ret As New Dictionary(Of String, String)
        For Each ctrl As ComponentAttributeGroup In compDef.GetInsideControls(comp.InsideControl, insideItemTemplate)
            Dim ctrlpath As String = GetControlValuePath(ctrl, insideItemTemplate)
            ' A control name seen twice keeps its first path, because the dictionary is keyed by
            ' name.
            If Not ctrlpath.EndsWith(".") AndAlso Not ret.ContainsKey(ctrl.Name) Then
                ret.Add(ctrl.Name, If(getFormula, ctrlpath, ""))
            End If
        Next
        Return ret
    End Function

    ''' <summary>
    ''' The path a formula reads a control's value by; a control type with no such value gives the
    ''' path ending in ".".
    ''' </summary>
    Private Shared Function GetControlValuePath(ByVal ctrl As ComponentAttributeGroup, ByVal insideItemTemplate As Boolean) As String
        ' For example, TextBox "Name" in "Table1" inside the item template gives
        ' "Table1Row.Name.Text", and outside it gives "Table1.Name.Text". A CheckBox ends in
        ' "Checked", and a list control ends in "SelectedValue".
        Dim ctrlpath As String
        Dim ctrlValue As String = ctrl.Type
        ' The same classification as GetSubPanelSpecificMethodMenuItem: display style for value
        ' and filter controls, and the bare class name for Aspx controls.
        Select Case ctrlValue
            Case "FieldValue", "FieldFilter"
                ctrlValue = ctrl.GetAttribute("FieldDisplayStyle", "")
            Case "Aspx"
                ctrlValue = ctrl.GetAttribute("ControlClass", "").Replace("System.Web.UI.WebControls.", "")
        End Select
        If insideItemTemplate Then
            ctrlpath = ctrl.InsideControl & "Row." & ctrl.Name & "."
        Else
            ctrlpath = ctrl.InsideControl & "." & ctrl.Name & "."
        End If
        Select Case ctrlValue
            Case "Literal", "Label", "TextBox"
                ctrlpath = ctrlpath & "Text"
            Case "CheckBox"
                ctrlpath = ctrlpath & "Checked"
            Case "DropDownList", "ListBox", "RadioButtonList"
                ctrlpath = ctrlpath & "SelectedValue"
            Case "QuickSelector"
                ctrlpath = ctrlpath & "SelectedValue"
        End Select
        Return ctrlpath
    End Function

    ''' <summary>
    ''' Inserts the clicked item's Tag text at the target's selection. If the user had selected text
    ''' and the template has a first argument, the selection becomes that argument. Otherwise, after
    ''' insertion, the first argument is selected so the user can type over it. Templates with no
    ''' parentheses, "()" or a quoted first argument leave the caret just after the inserted text.
    ''' </summary>
    Private Shared Sub MI_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim m As System.Windows.Forms.ToolStripMenuItem
        m = CType(sender, System.Windows.Forms.ToolStripMenuItem)
        Dim start As Integer = 0
        Dim length As Integer = 0
        Dim menu As System.Windows.Forms.ContextMenuStrip = GetMenuFromMenuItem(m)
        Dim text As String = m.Tag.ToString()
        Dim selectedText As String = ""
        ' Only an exact TextBox is treated as a text box. Any other target is handled as a
        ' SyntaxEditor.
        If menu.Tag.GetType Is GetType(System.Windows.Forms.TextBox) Then
            Dim txbx As System.Windows.Forms.TextBox = CType(menu.Tag, System.Windows.Forms.TextBox)
            selectedText = txbx.SelectedText
        Else
            Dim synedit As SyntaxEditor = CType(menu.Tag, SyntaxEditor)
            selectedText = synedit.SelectedView.SelectedText
        End If
        ' Selected text that is empty or whitespace is not substituted, but it is still replaced
        ' by the inserted text. Substitution needs a first argument that is neither empty nor
        ' quoted.
        If Not selectedText Is Nothing AndAlso Not selectedText.Trim = "" AndAlso text.Contains("(") AndAlso text.Contains(")") AndAlso Not text.Contains("(""") AndAlso Not text.Contains("()") Then
            Dim beforeParenthsis As String = text.Substring(0, text.IndexOf("(") + 1)
            Dim afterParenthsis As String = ""
            If text.Contains(",") Then
                ' For example, selection "X" with "Find(val1, val2, index)" gives "Find(X, val2,
                ' index)", and with "Left(str)" it gives "Left(X)".
                afterParenthsis = text.Substring(text.IndexOf(","))
            Else
                afterParenthsis = text.Substring(text.IndexOf(")"))
            End If
            text = beforeParenthsis & selectedText & afterParenthsis
        End If
        If menu.Tag.GetType Is GetType(System.Windows.Forms.TextBox) Then
            'TEXTBOX
            Dim tbx As System.Windows.Forms.TextBox = CType(menu.Tag, System.Windows.Forms.TextBox)
            ' The start is worked out from SelectionStart before SelectedText is assigned, because
            ' that assignment moves the caret. For example, with the caret at 10 and the text
            ' "Left(Name)", "(" is at 4, so the start is 15 and the length is 9 - 4 - 1 = 4, which
            ' selects "Name".
            If text.Contains("(") AndAlso text.Contains(")") AndAlso Not text.Contains("(""") AndAlso Not text.Contains("()") Then
                start = text.IndexOf("("c) + tbx.SelectionStart + 1
                If text.IndexOf(","c) > 0 Then
                    length = text.IndexOf(","c) - text.IndexOf("("c) - 1
                Else
                    length = text.IndexOf(")"c) - text.IndexOf("("c) - 1
                End If
            Else
                ' Without an argument to select, the caret goes right after the inserted text and
                ' the length stays 0.
                start = tbx.SelectionStart + text.Length
            End If
            tbx.SelectedText = text
            tbx.SelectionStart = start
            tbx.SelectionLength = length
            tbx.Refresh()
        Else
            Dim sEdit As SyntaxEditor = CType(menu.Tag, SyntaxEditor)
            ' In the editor branch only an empty "()" prevents the argument from being selected,
            ' so a quoted first argument is selected too.
            If text.Contains("(") AndAlso text.Contains(")") AndAlso Not text.Contains("()") Then
                start = text.IndexOf("("c) + sEdit.SelectedView.Selection.StartOffset + 1
                If text.IndexOf(","c) > 0 Then
                    length = text.IndexOf(","c) - text.IndexOf("("c) - 1
                Else
                    length = text.IndexOf(")"c) - text.IndexOf("("c) - 1
                End If
            Else
                start = sEdit.SelectedView.Selection.StartOffset + text.Length
            End If
            ' ReplaceSelectedText goes through the editor's document, so the insertion can be
            ' undone there, and the range is then selected in the inserted text.
            sEdit.SelectedView.ReplaceSelectedText(ActiproSoftware.SyntaxEditor.DocumentModificationType.Default, text)
            sEdit.SelectedView.Selection.SelectRange(start, length)
            sEdit.Refresh()
        End If
    End Sub


    Private Shared Sub ValidationIfMI_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim m As System.Windows.Forms.ToolStripMenuItem
        m = CType(sender, System.Windows.Forms.ToolStripMenuItem)
        Dim menu As System.Windows.Forms.ContextMenuStrip = GetMenuFromMenuItem(m)
        Dim sEdit As SyntaxEditor = CType(menu.Tag, SyntaxEditor)
        Dim text As String = m.Tag.ToString()
        Dim selectedText As String = ""
        ' The caret position is worked out from the selection start before replacing, so it ends
        ' just after the inserted template with nothing selected.
        Dim start As Integer = sEdit.SelectedView.Selection.StartOffset + text.Length
        ' Replace to allow undo
        sEdit.SelectedView.ReplaceSelectedText(ActiproSoftware.SyntaxEditor.DocumentModificationType.Default, text)
        sEdit.SelectedView.Selection.SelectRange(start, 0)
        sEdit.Refresh()
    End Sub

    ''' <summary>
    ''' Nested menu items are owned by their parent's drop-down, so the walk climbs through
    ''' OwnerItem until it reaches the item whose Owner is exactly a ContextMenuStrip.
    ''' </summary>
    Private Shared Function GetMenuFromMenuItem(ByVal mi As System.Windows.Forms.ToolStripMenuItem) As System.Windows.Forms.ContextMenuStrip
        ' recursively get out tot he containing Context menu
        If mi.Owner.GetType Is GetType(System.Windows.Forms.ContextMenuStrip) Then
            Return CType(mi.Owner, System.Windows.Forms.ContextMenuStrip)
        Else
            Return GetMenuFromMenuItem(CType(mi.OwnerItem, System.Windows.Forms.ToolStripMenuItem))
        End If
    End Function
    ''' <summary>
    ''' Every control added to the tab is hooked, including its nested children and controls added
    ''' to it later through its own ControlAdded. This keeps the main form's undo, redo and save
    ''' buttons in step with whichever editor has focus.
    ''' </summary>
    Protected Overloads Sub OnControlAdded(ByVal sender As Object, ByVal e As ControlEventArgs) Handles Me.ControlAdded
        If e IsNot Nothing AndAlso e.Control IsNot Nothing Then
            Me.OnControlAdded(e.Control)
        End If
    End Sub
    ''' <summary>
    ''' Attaches the focus, removal and nested-add handlers to one control and records it in
    ''' _childToDispose. Syntax editors also get a TextChanged handler. It then repeats this for the
    ''' controls that SharedUtils returns for this control.
    ''' </summary>
    Protected Overloads Sub OnControlAdded(ByVal ctrl As Windows.Forms.Control)
        AddHandler ctrl.ControlAdded, AddressOf OnControlAdded
        AddHandler ctrl.GotFocus, AddressOf OnGotFocus
        AddHandler ctrl.LostFocus, AddressOf OnLostFocus
        AddHandler ctrl.ControlRemoved, AddressOf OnControlRemoved
        _childToDispose.Add(ctrl)
        If ctrl.GetType Is GetType(SyntaxEditor) Then
            Dim sytaxeditor As SyntaxEditor = CType(ctrl, SyntaxEditor)
            AddHandler sytaxeditor.TextChanged, AddressOf Me.OnTextChanged
        End If
        Dim arlName As List(Of Windows.Forms.Control) = SharedUtils.GetChildAndGrandChildControls(ctrl)
        For Each subsubctrl As Windows.Forms.Control In arlName
            Me.OnControlAdded(subsubctrl)
        Next
    End Sub
    ''' <summary>
    ''' Reacts to a control leaving the tab by detaching from it whatever OnControlAdded attached.
    ''' </summary>
    Protected Overloads Sub OnControlRemoved(ByVal sender As Object, ByVal e As ControlEventArgs) Handles Me.ControlRemoved
        If e IsNot Nothing AndAlso e.Control IsNot Nothing Then
            Me.OnControlRemoved(e.Control)
        End If
    End Sub
    ''' <summary>
    ''' Detaches the same handlers OnControlAdded attached, recursing the same way. The removal
    ''' works because delegates made from the same method and instance compare equal.
    ''' </summary>
    Protected Overloads Sub OnControlRemoved(ByVal ctrl As Windows.Forms.Control)
        RemoveHandler ctrl.ControlAdded, AddressOf OnControlAdded
        RemoveHandler ctrl.GotFocus, AddressOf OnGotFocus
        RemoveHandler ctrl.LostFocus, AddressOf OnLostFocus
        RemoveHandler ctrl.ControlRemoved, AddressOf OnControlRemoved
        If ctrl.GetType Is GetType(SyntaxEditor) Then
            Dim sytaxeditor As SyntaxEditor = CType(ctrl, SyntaxEditor)
            RemoveHandler sytaxeditor.TextChanged, AddressOf Me.OnTextChanged
        End If
        Dim arlName As List(Of Windows.Forms.Control) = SharedUtils.GetChildAndGrandChildControls(ctrl)
        For Each subsubctrl As Windows.Forms.Control In arlName
            Me.OnControlRemoved(subsubctrl)
        Next

    End Sub
    ''' <summary>
    ''' A focused syntax editor shows its own document's undo and redo state on the main buttons.
    ''' Any other control turns both buttons off while it has focus.
    ''' </summary>
    Protected Overloads Sub OnGotFocus(ByVal sender As Object, ByVal e As EventArgs)
        If sender.GetType Is GetType(SyntaxEditor) Then
            Dim synedit As SyntaxEditor = CType(sender, SyntaxEditor)
            MainForm.Instance.EnableOrDisableRedoButton(synedit.Document.UndoRedo.CanRedo)
            MainForm.Instance.EnableOrDisableUndoButton(synedit.Document.UndoRedo.CanUndo)
        Else
            MainForm.Instance.EnableOrDisableRedoButton(False)
            MainForm.Instance.EnableOrDisableUndoButton(False)
        End If
    End Sub
    ''' <summary>
    ''' When focus leaves, the buttons go back to the page's state manager, but only while the
    ''' Design and Preview tab is selected and live preview is off. Otherwise they keep whatever
    ''' state they had.
    ''' </summary>
    Protected Overloads Sub OnLostFocus(ByVal sender As Object, ByVal e As EventArgs)
        If TabInterface.IsDesignAndPreviewTabSelected(False) Then
            If Not MainForm.Instance.CurrentDesignAndPreviewPage.ShowLivePreview Then
                MainForm.Instance.EnableOrDisableRedoButton(MainForm.Instance.CurrentStateManager.CanRedo())
                MainForm.Instance.EnableOrDisableUndoButton(MainForm.Instance.CurrentStateManager.CanUndo())
            End If
        End If
    End Sub
    ''' <summary>
    ''' Only an editor with focus updates the buttons and enables Save, so text loaded into an
    ''' unfocused editor by code does not mark anything as editable or saved.
    ''' </summary>
    Protected Overloads Sub OnTextChanged(ByVal sender As Object, ByVal e As EventArgs)
        If sender.GetType Is GetType(SyntaxEditor) Then
            Dim synedit As SyntaxEditor = CType(sender, SyntaxEditor)
            If synedit.Focused Then
                MainForm.Instance.EnableOrDisableRedoButton(synedit.Document.UndoRedo.CanRedo)
                MainForm.Instance.EnableOrDisableUndoButton(synedit.Document.UndoRedo.CanUndo)
                MainForm.Instance.EnableOrDisableSaveButton(True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Save is forced, because the Visible check in Save could otherwise skip it while the tab page
    ''' is being left.
    ''' </summary>
    Private Sub tpgLayoutTagEditor_Leave(ByVal sender As Object, ByVal e As EventArgs) Handles _TabPage.Leave
        ' This funciton is currently called wheneverone of the tabs of a page layout are clicked
        ' User changes are not saved unless we do the below code.
        Me.Save(True)
    End Sub

    ''' <summary>
    ''' Clicking "here" in the old-version notice asks the current page to be recreated. After that,
    ''' a later Reset can show the formula tree instead of the notice.
    ''' </summary>
    Private Sub messageLbl_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles proformaLbl.LinkClicked
        MainForm.Instance.CurrentDesignAndPreviewPage.VersionConflictPageRecreateContinue()
    End Sub


End Class
End Namespace
