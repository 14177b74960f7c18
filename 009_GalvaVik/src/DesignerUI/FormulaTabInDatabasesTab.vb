' Hosts the formula editing page for one database field. A checkbox tree on the left lists formula
' panels built by class name from the field's formula definition, and selecting a node shows that
' node's panel in the content area. Reset rebuilds the tree and two dictionaries keyed by node
' path: one says whether each node is enabled, the other whether its panel still needs its first
' refresh. The check, select and color handlers and SaveNode all read these dictionaries, so every
' node path must be present in them. Save walks the tree, lets each visited and enabled panel
' save, writes each checkbox back to the column's apply property by reflection, and persists the
' field properties when anything changed. The shared SetDatabaseContextMenu builds the right-click
' menu of fields, foreign-key columns, functions and operators for a formula editor, and its click
' handlers insert the chosen template at the editor's selection.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Collections.Generic
Imports System.Reflection
Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.Designer

Namespace DesignerUI

    ''' <summary>
    ''' Builds its whole layout in code. The tree view and the formula panel host sit inside this
    ''' control, and a split container stacks the shared table properties page above a tab control
    ''' that holds this formula page.
    ''' </summary>
    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
    Public Class FormulaTabInDatabasesTab
        Inherits FormulaTab

        ''' <summary>
        ''' Holds one node per formula panel, optionally grouped under category nodes. Each panel
        ''' node's Tag is its panel control, and its checkbox mirrors the column's apply flag for
        ''' that formula.
        ''' </summary>
        Friend WithEvents treeView As TreeView

        ''' <summary>
        ''' Placed in the content area by the constructor. The first selection in the tree clears
        ''' the content area, so this panel is shown only until a node is selected.
        ''' </summary>
        Friend databaseFormulaPanel As DatabaseFormulaPanel
        ''' <summary>
        ''' Stacks the table properties page on top and the formula tab control below. Its splitter
        ''' position is stored in the shared field when focus leaves it.
        ''' </summary>
        Friend WithEvents splitContainer As System.Windows.Forms.SplitContainer
        ''' <summary>
        ''' Column captured when the tab is constructed. GetFormulaNodes reads apply flags from this
        ''' column, while SaveNode writes to whichever column is current at save time.
        ''' </summary>
        Dim colDefinition As GalvaVik.Designer.SchemaManagement.ColumnDefinition
        ''' <summary>
        ''' True while AfterCheck pushes a parent's state to its children, so that BeforeCheck does
        ''' not move the selection to each child in turn.
        ''' </summary>
        Private _checkingChildren As Boolean = False
        ''' <summary>
        ''' Shared across instances, so a new tab opens with the splitter where the user last left
        ''' it. The value 0 means nothing has been stored yet and gives the 570 pixel default.
        ''' </summary>
        Private Shared splitterDistance As Integer = 0

        ''' <summary>
        ''' Creates the tree view and the default panel, wraps the inherited tab page in a tab
        ''' control, and hands a split container to the work area. The work area call must come
        ''' before the sizing steps, because those steps read the container's parent.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            Me.treeView = New System.Windows.Forms.TreeView
            Me.treeView.Anchor = CType((System.Windows.Forms.AnchorStyles.Top _
                                        Or (System.Windows.Forms.AnchorStyles.Bottom _
                                            Or System.Windows.Forms.AnchorStyles.Left)), System.Windows.Forms.AnchorStyles)
            Me.treeView.BorderStyle = System.Windows.Forms.BorderStyle.None
            ' Checkboxes let each formula be switched on or off. The BeforeCheck handler cancels
            ' the change on nodes that have no panel or are marked disabled.
            Me.treeView.CheckBoxes = True
            Me.treeView.Location = New System.Drawing.Point(8, 8)
            Me.treeView.Name = "treeView"
            Me.treeView.Size = New System.Drawing.Size(162, 176)
            Me.treeView.TabIndex = 1
            Me.treeView.BorderStyle = BorderStyle.None

            Me.Dock = System.Windows.Forms.DockStyle.Fill

            Me.Controls.Add(Me.treeView)

            'Create a new FormulaPanelDB
            If Me.databaseFormulaPanel IsNot Nothing Then
                Me.databaseFormulaPanel.Dispose()
            End If
            ' A default panel that is shown until the tree's first selection replaces the content
            ' area.
            Me.databaseFormulaPanel = New DatabaseFormulaPanel
            Me.databaseFormulaPanel.AutoSize = False

            Me.databaseFormulaPanel.Size = New System.Drawing.Size(586, 250)
            Me.databaseFormulaPanel.Dock = DockStyle.Fill

            '' Add the Database Formula Panel to the controls collection.
            Me.pnlContent.Controls.Add(Me.databaseFormulaPanel)

            Me.Visible = True
            Me.TabPage.Visible = True
            ' The shared table properties page is moved into the split container's top panel
            ' further down, so it is docked and enabled here first.
            WorkAreaManager.TablePropPage.Dock = DockStyle.Fill
            WorkAreaManager.TablePropPage.Enabled = True


            ' A tab control whose only page is the inherited TabPage forms the bottom half of the
            ' split.
            Dim tabcontrol1 = New Crownwood.DotNetMagic.Controls.TabControl
            tabcontrol1.AllowDragReorder = False
            tabcontrol1.BoldSelectedPage = True
            tabcontrol1.Dock = System.Windows.Forms.DockStyle.Fill
            tabcontrol1.IDEPixelArea = False
            tabcontrol1.Location = New System.Drawing.Point(0, 0)
            tabcontrol1.Name = "TabControl1"
            tabcontrol1.OfficeDockSides = False
            tabcontrol1.PositionTop = True
            tabcontrol1.SelectedIndex = 0
            tabcontrol1.ShowDropSelect = False
            tabcontrol1.Size = New System.Drawing.Size(606, 270)
            tabcontrol1.Style = CType(2, Crownwood.DotNetMagic.Common.VisualStyle)
            tabcontrol1.TabIndex = 0
            tabcontrol1.TabPages.AddRange(New Crownwood.DotNetMagic.Controls.TabPage() {Me.TabPage})

            tabcontrol1.TextTips = True

            splitContainer = New SplitContainer
            splitContainer.Anchor = CType((System.Windows.Forms.AnchorStyles.Top _
                                        Or (System.Windows.Forms.AnchorStyles.Bottom _
                                            Or System.Windows.Forms.AnchorStyles.Left)), System.Windows.Forms.AnchorStyles)
            splitContainer.Orientation = Orientation.Horizontal
            ' Adding the shared properties page here takes it out of whatever container held it
            ' before, because a control has only one parent.
            splitContainer.Panel1.Controls.Add(WorkAreaManager.TablePropPage)
            splitContainer.Panel2.Controls.Add(tabcontrol1)

            splitContainer.Name = "DatabasePropertiesDatabaseFormulaTabSplitter"

            ' Sizes the page's first child, and that child's first child, to fill the page. This
            ' requires the page to have at least those two levels of child controls.
            WorkAreaManager.TablePropPage.Controls(0).Size = WorkAreaManager.TablePropPage.Size
            WorkAreaManager.TablePropPage.Controls(0).Controls(0).Size = WorkAreaManager.TablePropPage.Controls(0).Size
            ' Parents the split container in the work area. The sizing that follows reads
            ' splitContainer.Parent, which is only set once this call has run.
            WorkAreaManager.AddWorkAreaContent(splitContainer)
            splitContainer.SuspendLayout()
            splitContainer.Size = splitContainer.Parent.Size
            ' Keeps the tree's width and stretches it to the full height of this tab.
            treeView.Size = New Point(treeView.Width, treeView.Parent.Height)
            ' The orientation is horizontal, so the distance is measured from the top. A stored
            ' 400 restores a split 400 pixels down, while the initial 0 falls through to 570.
            If (splitterDistance > 0) Then
                splitContainer.SplitterDistance = splitterDistance
            Else
                splitContainer.SplitterDistance = 570
            End If

            splitContainer.Refresh()
            splitContainer.Size = New Size(splitContainer.Parent.Width, splitContainer.Height)
            splitContainer.ResumeLayout(False)
            ' Captured once here. Apply checkboxes built later by GetFormulaNodes come from the
            ' column that was current when this tab was constructed.
            colDefinition = TableProperties.TablePropertiesPage.currentColumn


        End Sub

        ''' <summary>
        ''' Records the expanded state of every node before Reset clears the tree, so the rebuilt
        ''' tree can reopen the same branches.
        ''' </summary>
        Private Sub RememberNodeExpansion()
            'Store current node expansion state in dictionary
            For Each treeNode As TreeNode In Me.treeView.Nodes
                Me.RememberNodeExpansion(treeNode)
            Next
        End Sub

        ''' <summary>
        ''' Keys the state by FullPath, which joins the node texts from the root. A node rebuilt
        ''' with the same texts under the same parents therefore maps to the same entry. An existing
        ''' key is overwritten rather than added twice, so Add never throws here.
        ''' </summary>
        Private Sub RememberNodeExpansion(ByVal treeNode As TreeNode)
            Dim nodeID As String

            If (treeNode IsNot Nothing) Then
                nodeID = treeNode.FullPath
                If (Not _isNodeExpanded.ContainsKey(nodeID)) Then
                    _isNodeExpanded.Add(nodeID, treeNode.IsExpanded)
                Else
                    _isNodeExpanded(nodeID) = treeNode.IsExpanded
                End If

                If (treeNode.Nodes IsNot Nothing) Then
                    For Each subTreeNode As TreeNode In treeNode.Nodes
                        Me.RememberNodeExpansion(subTreeNode)
                    Next
                End If
            End If
        End Sub

        ''' <summary>
        ''' Runs after the tree is rebuilt. Nodes whose path was never recorded are expanded, so new
        ''' categories open by default.
        ''' </summary>
        Private Sub RestoreNodeExpansion()
            'Restore node expansion state from dictionary
            For Each treeNode As TreeNode In Me.treeView.Nodes
                Me.RestoreNodeExpansion(treeNode)
            Next
        End Sub

        Private Sub RestoreNodeExpansion(ByVal treeNode As TreeNode)
            Dim nodeID As String

            If (treeNode IsNot Nothing) Then
                nodeID = treeNode.FullPath
                If (_isNodeExpanded.ContainsKey(nodeID)) Then
                    Dim myIsExpanded As Boolean = _isNodeExpanded(nodeID)
                    ' Collapse(True) leaves the children's own expanded state alone. The recursion
                    ' below then sets each child from its own entry.
                    If (myIsExpanded) Then
                        treeNode.Expand()
                    Else
                        treeNode.Collapse(True)
                    End If
                Else
                    treeNode.Expand()
                End If

                If (treeNode.Nodes IsNot Nothing) Then
                    For Each subTreeNode As TreeNode In treeNode.Nodes
                        Me.RestoreNodeExpansion(subTreeNode)
                    Next
                End If
            End If
        End Sub


        ''' <summary>
        ''' Saves only when the designer's main tree has a database field selected. For any other
        ''' node type, or when there is no main form or no selection, nothing happens.
        ''' </summary>
        Public Sub SaveDatabaseFormulaTab()
            Dim mainform As Main.MainForm = Main.MainForm.Instance
            If (Not IsNothing(mainform)) AndAlso (Not IsNothing(mainform.objTreeView.CurrentSelectedNode)) Then
                Dim selNode As DesignerTreeNode = CType(mainform.objTreeView.CurrentSelectedNode, DesignerTreeNode)
                Select Case (selNode.NodeType)
                    Case (DesignerTreeNode.TreeNodeType.DatabaseField)
                        ' Save skips panels that were never selected, because their refresh flag
                        ' is still set.
                        Save()
                End Select
            End If
        End Sub

        ''' <summary>
        ''' Rebuilds the tree for the given column type. Old panels are disposed, the formula
        ''' definition for that type is turned into nodes, and each node's path gets entries in the
        ''' enabled and needs-refresh dictionaries. With disableAllNodes, every panel is left
        ''' disabled. Any exception clears the tree and is shown to the user, and the Finally block
        ''' still restores expansion and picks a selection.
        ''' </summary>
        Public Overloads Sub Reset(ByVal columnType As String, Optional ByVal disableAllNodes As Boolean = False)
            ' Set when a rebuilt node has the same path as the previously selected node, so the
            ' selection survives a rebuild.
            Dim selectedTreeNode As TreeNode = Nothing 'find corresponding colDef to select

            Try
                ' Fresh dictionaries on every rebuild. Add further down throws on a repeated path,
                ' so two siblings with the same text send the whole rebuild into the Catch block.
                _isNodeEnabled = New Dictionary(Of String, Boolean)()
                _shouldPanelRefresh = New Dictionary(Of String, Boolean)()
                Me.SuspendLayout()
                ' Must run before the nodes are cleared, while the old nodes still exist.
                Me.RememberNodeExpansion()

                Dim treenode As TreeNode, subTreeNode As TreeNode
                ' Disposes the panels tagged on top-level nodes and on their direct children.
                ' These are the two levels that the rebuild below creates.
                For Each treenode In Me.treeView.Nodes
                    For Each subTreeNode In treenode.Nodes
                        If (subTreeNode.Tag IsNot Nothing) Then
                            DirectCast(subTreeNode.Tag, Control).Dispose()
                        End If
                    Next
                    If (treenode.Tag IsNot Nothing) Then
                        DirectCast(treenode.Tag, Control).Dispose()
                    End If
                Next
                Me.treeView.Nodes.Clear()

                ' Looks up the formula definition for a field of this column type. A missing
                ' entry, or one with no formula tab, leaves the tree empty.
                Dim fieldNode As Designer.DatabaseNodeType = DatabaseFormulaTabMethods.GetField("FieldValue", columnType)

                If ((fieldNode IsNot Nothing) AndAlso (fieldNode.DatabaseFormulaTab IsNot Nothing)) Then
                    For Each catNode As Designer.DatabaseCategoryNodeType In fieldNode.DatabaseFormulaTab.DatabaseCategoryNode
                        Dim childPanels As New List(Of Windows.Forms.TreeNode)
                        ' A category with empty text puts its formula nodes directly at the root,
                        ' while a named category becomes a parent node that holds them.
                        If (catNode.DatabaseText = "") Then
                            If (catNode.DatabaseFormulaNode IsNot Nothing) Then
                                childPanels = Me.GetFormulaNodes(catNode.DatabaseFormulaNode, disableAllNodes)
                                Me.treeView.Nodes.AddRange(childPanels.ToArray())
                            End If
                        Else
                            If (catNode.DatabaseFormulaNode IsNot Nothing) Then
                                Dim grayColor As Boolean = False
                                Dim nodeTemp As New TreeNode(catNode.DatabaseText)
                                Me.treeView.Nodes.Add(nodeTemp)

                                ' A category node can also be the remembered selection, since its
                                ' path is stored when it is selected.
                                If nodeTemp.FullPath = _prevSelectedNodePath Then
                                    selectedTreeNode = nodeTemp
                                End If

                                ' Category nodes count as enabled but have no panel, so they never
                                ' need a refresh.
                                Me._isNodeEnabled.Add(nodeTemp.FullPath, True)
                                Me._shouldPanelRefresh.Add(nodeTemp.FullPath, False)

                                childPanels = Me.GetFormulaNodes(catNode.DatabaseFormulaNode, disableAllNodes)

                                nodeTemp.Nodes.AddRange(childPanels.ToArray())

                            End If
                        End If
                        ' Derives both flags for each formula node from the gray color that
                        ' GetFormulaNodes gave it. This must happen before the recolor below,
                        ' which rewrites ForeColor from the enabled dictionary.
                        For Each panel As TreeNode In childPanels
                            ' A node is enabled when no rule grayed it and disableAllNodes is
                            ' False. For example, a grayed node is disabled in both modes, and a
                            ' node that was not grayed is disabled when disableAllNodes is True.
                            If (panel.ForeColor = Color.Gray) Then
                                _isNodeEnabled.Add(panel.FullPath, False)
                            ElseIf (disableAllNodes = False) Then
                                _isNodeEnabled.Add(panel.FullPath, True)
                            Else
                                _isNodeEnabled.Add(panel.FullPath, False)
                            End If

                            ' The needs-refresh flag is False only for a grayed node while
                            ' disableAllNodes is False. Every other node is refreshed the first
                            ' time it is selected. SaveNode skips nodes whose flag is still set,
                            ' so a panel the user never opened is not saved.
                            If (_isNodeEnabled.Item(panel.FullPath) = True) Then
                                Me._shouldPanelRefresh.Add(panel.FullPath, True)
                            ElseIf (disableAllNodes = False) Then
                                Me._shouldPanelRefresh.Add(panel.FullPath, False)
                            Else
                                Me._shouldPanelRefresh.Add(panel.FullPath, True)
                            End If

                            If (panel.FullPath = _prevSelectedNodePath) Then
                                selectedTreeNode = panel
                            End If
                        Next
                    Next
                End If
                ' Gives every node its normal black or gray color from the enabled dictionary.
                ' This needs every node path to be present in that dictionary.
                For Each tn As TreeNode In treeView.Nodes
                    RestoreTreeNodeColorRecursively(tn)
                Next
            Catch ex As Exception
                Me.treeView.Nodes.Clear()
                MessageBox.Show(ex.Message)
                Exit Sub
            Finally
                Me.RestoreNodeExpansion()
                Me.ResumeLayout(True)
                ' The layout is resumed before selecting, so the selected panel is added to a
                ' laid-out content area.
                If (selectedTreeNode Is Nothing) Then
                    Me.treeView.SuspendLayout()
                    ' Falls back to the first enabled panel node, or failing that to any panel
                    ' node.
                    Me.PickAndSelectFirstAvailableNode()
                    Me.treeView.Refresh()
                    Me.treeView.ResumeLayout()
                Else
                    ' Setting SelectedNode raises AfterSelect, which shows the panel and refreshes
                    ' it if it still needs its first refresh.
                    treeView.SelectedNode = selectedTreeNode
                End If
            End Try
        End Sub

        ''
        '' This will create the formulaPanels and the treeNodes
        ''
        Private Function GetFormulaNodes(ByVal formulaNodes As Designer.DatabaseFormulaNodeType(), Optional ByVal disableAllPanels As Boolean = False) As List(Of Windows.Forms.TreeNode)
            Dim nodes As New List(Of TreeNode)

            For Each formulaNode As Designer.DatabaseFormulaNodeType In formulaNodes
                Dim panelControl As Object
                ' The panel type is created by class name from this assembly's GalvaVik.DesignerUI
                ' namespace. A name that yields Nothing drops the entry without a tree node. A
                ' created type must be a UserControl that implements IDatabaseFormulaPanel.
                panelControl = CommonUtils.CreateObject(System.Reflection.Assembly.GetExecutingAssembly(), "GalvaVik.DesignerUI", formulaNode.DatabasePanelControlClass, Nothing)

                If (panelControl IsNot Nothing) Then
                    Dim node As New TreeNode(formulaNode.DatabaseText)
                    Dim databaseFormulaPanel As IDatabaseFormulaPanel = CType(panelControl, IDatabaseFormulaPanel)
                    ' Initialize runs before the node is returned, so each panel in the tree has
                    ' been initialized before LoadTBF and before any refresh.
                    databaseFormulaPanel.Initialize()
                    ' The Tag ties node and panel together. AfterCheck, AfterSelect, SaveNode and
                    ' disposal all reach the panel through it.
                    node.Tag = panelControl

                    ' When the table allows neither creating nor editing records, the four
                    ' inserting and updating panels are grayed and disabled. Both operands are
                    ' evaluated because And does not short-circuit.
                    If (TableProperties.TablePropertiesPage.currentTableDefinition.CanCreateRecords = False) And
                       (TableProperties.TablePropertiesPage.currentTableDefinition.CanEditRecords = False) Then
                        Select Case formulaNode.DatabasePanelControlClass
                            Case "InitializeInsertingRecordFormulaPanel"
                                CType(panelControl, UserControl).Enabled = False
                                node.ForeColor = Color.Gray

                            Case "InitializeUpdatingRecordFormulaPanel"
                                CType(panelControl, UserControl).Enabled = False
                                node.ForeColor = Color.Gray

                            Case "ValidateInsertingRecordFormulaPanel"
                                CType(panelControl, UserControl).Enabled = False
                                node.ForeColor = Color.Gray

                            Case "ValidateUpdatingRecordFormulaPanel"
                                CType(panelControl, UserControl).Enabled = False
                                node.ForeColor = Color.Gray
                        End Select
                    End If


                    ' Column-based rules apply only when a current column is set. With no column,
                    ' only the table rule above can gray a node.
                    If Not (TableProperties.TablePropertiesPage.currentColumn Is Nothing) Then

                        ' A column with no explicit foreign key in use grays the DFKA panel. Count
                        ' <= 0 covers an empty list.
                        If (TableProperties.TablePropertiesPage.currentColumn.GetInUsedFKs(SchemaManagement.Common.SchemaMgr, False, GalvaVik.Designer.SchemaManagement.ForeignKey.ForeignKeyType.Explicit).Count <= 0) Then

                            Select Case formulaNode.DatabasePanelControlClass
                                Case "DFKAFormulaPanel"
                                    CType(panelControl, UserControl).Enabled = False
                                    node.ForeColor = Color.Gray
                            End Select
                        End If

                        If (TableProperties.TablePropertiesPage.fieldProperties IsNot Nothing) Then
                            Dim dataTypeVal As String = ""

                            ' ValidationType is either a plain string or an object exposing a
                            ' value member, which is read late bound. If it is neither, no
                            ' type-based rule applies.
                            If (TableProperties.TablePropertiesPage.fieldProperties.ValidationType.GetType().ToString().ToLower().Equals("system.string")) Then
                                dataTypeVal = CType(TableProperties.TablePropertiesPage.fieldProperties.ValidationType, String)
                            ElseIf (Not TableProperties.TablePropertiesPage.fieldProperties.ValidationType.value Is Nothing) Then
                                dataTypeVal = TableProperties.TablePropertiesPage.fieldProperties.ValidationType.value
                            End If

                            ' Image and Binary fields gray seven panels. These include the
                            ' reading, default value and DFKA panels, which the table rule above
                            ' leaves alone.
                            If (dataTypeVal = "Image" Or dataTypeVal = "Binary") Then
                                Select Case formulaNode.DatabasePanelControlClass
                                    Case "InitializeInsertingRecordFormulaPanel"
                                        CType(panelControl, UserControl).Enabled = False
                                        node.ForeColor = Color.Gray

                                    Case "InitializeUpdatingRecordFormulaPanel"
                                        CType(panelControl, UserControl).Enabled = False
                                        node.ForeColor = Color.Gray

                                    Case "ValidateInsertingRecordFormulaPanel"
                                        CType(panelControl, UserControl).Enabled = False
                                        node.ForeColor = Color.Gray

                                    Case "ValidateUpdatingRecordFormulaPanel"
                                        CType(panelControl, UserControl).Enabled = False
                                        node.ForeColor = Color.Gray

                                    Case "InitializeReadingRecordFormulaPanel"
                                        CType(panelControl, UserControl).Enabled = False
                                        node.ForeColor = Color.Gray

                                    Case "DefaultValueFormulaPanel"
                                        CType(panelControl, UserControl).Enabled = False
                                        node.ForeColor = Color.Gray
                                    Case "DFKAFormulaPanel"
                                        CType(panelControl, UserControl).Enabled = False
                                        node.ForeColor = Color.Gray
                                End Select
                            End If
                        End If
                    End If


                    ' Loads the current column into the panel before the checkbox state is
                    ' decided.
                    databaseFormulaPanel.LoadTBF(TableProperties.TablePropertiesPage.currentColumn)

                    ' Looks up a property, on the captured column, whose name the panel supplies.
                    ' If no such property exists, chk stays False and the node starts unchecked.
                    Dim propType As PropertyInfo = colDefinition.GetType().GetProperty(databaseFormulaPanel.ApplyAttributeName)
                    Dim chk As Boolean

                    If (propType IsNot Nothing) Then
                        chk = CType(propType.GetValue(colDefinition, Nothing), Boolean)
                    End If

                    ' chk is a Boolean, so CType gives True or False as text, and the compare
                    ' ignores case. Either branch ends with the node checked only when the
                    ' property is True and the node is not grayed. The panel is enabled only when
                    ' the node is checked and disableAllPanels is False. For example, a True
                    ' property on a DFKA node that was grayed for lack of foreign keys ends
                    ' unchecked and disabled.
                    If (databaseFormulaPanel.DefaultValueOfApply = True) Then
                        If (BaseClasses.Utils.StringUtils.InvariantEquals(CType(chk, String), "true", True) = True) AndAlso node.ForeColor <> Color.Gray Then
                            node.Checked = True
                            If (disableAllPanels = False) Then
                                CType(panelControl, UserControl).Enabled = True
                            Else
                                CType(panelControl, UserControl).Enabled = False
                            End If
                        Else
                            node.Checked = False
                            CType(panelControl, UserControl).Enabled = False
                        End If
                    Else
                        If (BaseClasses.Utils.StringUtils.InvariantEquals(CType(chk, String), "false", True) = True) OrElse node.ForeColor = Color.Gray Then
                            node.Checked = False
                            CType(panelControl, UserControl).Enabled = False
                        Else
                            node.Checked = True
                            If (disableAllPanels = False) Then
                                CType(panelControl, UserControl).Enabled = True
                            Else
                                CType(panelControl, UserControl).Enabled = False
                            End If
                        End If
                    End If

                    ' Only panels that were created successfully reach the list.
                    nodes.Add(node)
                End If
            Next

            Return nodes
        End Function

        ''' <summary>
        ''' Does nothing if a node is already selected. Otherwise it makes two passes: first it
        ''' looks for the first node that has a panel and is enabled, then, if there is none, for
        ''' the first node that merely has a panel.
        ''' </summary>
        Private Sub PickAndSelectFirstAvailableNode()
            If Me.treeView.SelectedNode Is Nothing Then
                For Each treeNode As TreeNode In Me.treeView.Nodes
                    ' Root nodes are tried in tree order, and each one is searched depth first
                    ' before moving on to the next.
                    Dim selectedTreeNode As TreeNode = Me.FindFirstEnabledFormulaNode(treeNode, True)
                    If (selectedTreeNode IsNot Nothing) Then
                        Me.treeView.SelectedNode = selectedTreeNode
                        Exit For
                    End If
                Next
            End If

            If Me.treeView.SelectedNode Is Nothing Then
                For Each treeNode As TreeNode In Me.treeView.Nodes
                    Dim selectedTreeNode As TreeNode = Me.FindFirstEnabledFormulaNode(treeNode, False)
                    If (selectedTreeNode IsNot Nothing) Then
                        Me.treeView.SelectedNode = selectedTreeNode
                        Exit For
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Searches depth first, parent before children. It returns the node itself when the node
        ''' has a panel and either enabled nodes are not required or the node is enabled. Otherwise
        ''' it returns the first match among the node's descendants, or Nothing.
        ''' </summary>
        Private Function FindFirstEnabledFormulaNode(ByVal parentNode As TreeNode, ByVal requiredTagObj As Boolean) As TreeNode
            If (parentNode Is Nothing) Then Return Nothing

            ' When requiredTagObj is True, this needs the panel node's path in the enabled
            ' dictionary. OrElse skips the lookup when it is False.
            If (parentNode.Tag IsNot Nothing) AndAlso ((requiredTagObj = False) OrElse _isNodeEnabled.Item(parentNode.FullPath)) Then
                Return parentNode
            End If

            If (parentNode.Nodes IsNot Nothing) Then
                For Each subTreeNode As TreeNode In parentNode.Nodes
                    Dim selectedTreeNode As TreeNode = Me.FindFirstEnabledFormulaNode(subTreeNode, requiredTagObj)
                    If (selectedTreeNode IsNot Nothing) Then
                        Return selectedTreeNode
                    End If
                Next
            End If

            Return Nothing
        End Function


        ''' <summary>
        ''' Keeps each panel's Enabled equal to its node's checkbox, and pushes a parent's new state
        ''' to each enabled child. Disabled children keep their state.
        ''' </summary>
        Private Sub treeView_AfterCheck(ByVal sender As Object, ByVal e As TreeViewEventArgs) Handles treeView.AfterCheck
            If (e.Node Is Nothing) Then Return

            If (e.Node.Tag IsNot Nothing) Then
                CType(e.Node.Tag, UserControl).Enabled = e.Node.Checked
            End If

            If (e.Node.Nodes IsNot Nothing) AndAlso (e.Node.Nodes.Count > 0) Then
                ' Setting a child's Checked raises BeforeCheck and AfterCheck for that child. This
                ' flag stops BeforeCheck from selecting each child.
                Me._checkingChildren = True

                For Each node As TreeNode In e.Node.Nodes
                    If Me._isNodeEnabled.Item(node.FullPath) Then
                        node.Checked = e.Node.Checked
                    End If
                Next
                Me._checkingChildren = False
            End If
        End Sub

        ''' <summary>
        ''' Swaps the panel shown in the content area for the selected node's panel. The panel is
        ''' refreshed only on its first selection, and its flag is then cleared, which also makes it
        ''' eligible for SaveNode.
        ''' </summary>
        Private Sub treeView_AfterSelect(ByVal sender As Object, ByVal e As TreeViewEventArgs) Handles treeView.AfterSelect
            ' Removes the current panel without disposing it. The panel stays attached to its
            ' node's Tag and is disposed later by Reset or by Disposed.
            Me.pnlContent.Controls.Clear()

            ' Resets all colors first, so the previous selection's highlight is cleared before the
            ' new one is drawn.
            For Each treenode As TreeNode In Me.treeView.Nodes
                Me.RestoreTreeNodeColorRecursively(treenode)
            Next

            If (e.Node.Tag IsNot Nothing) Then
                Dim panel As UserControl = CType(e.Node.Tag, UserControl)
                ' Needs the selected node's path in the refresh dictionary, which Reset fills for
                ' every node it creates.
                If Me._shouldPanelRefresh(e.Node.FullPath) Then
                    CType(panel, IDatabaseFormulaPanel).RefreshDatabaseFormula()
                    Me._shouldPanelRefresh(e.Node.FullPath) = False
                End If

                panel.Dock = DockStyle.Fill
                Me.pnlContent.Controls.Add(panel)
            End If

            ' Draws the selection highlight by hand. The next recolor pass replaces it.
            e.Node.ForeColor = Color.White
            e.Node.BackColor = SystemColors.Highlight

            ' Stored on the base class as a shared path, so the next Reset, even in another
            ' instance, can reselect the node with the same path.
            FormulaTab._prevSelectedNodePath = e.Node.FullPath
        End Sub

        ''' <summary>
        ''' Saves each root node's subtree. SaveProperties is called once, and only when at least
        ''' one node reported a change.
        ''' </summary>
        Private Sub Save()
            Dim saved As Boolean = False
            For Each node As TreeNode In Me.treeView.Nodes
                If Me.SaveNode(node) Then
                    saved = True
                End If
            Next

            If (saved = True) Then
                Dialogs.FieldPropertiesDialog.SaveProperties(TableProperties.TablePropertiesPage.fieldProperties)
            End If

        End Sub

        ''' <summary>
        ''' Saves when focus leaves the formula tab page, provided a schema with its aw member and
        ''' an application name are present. Errors are shown in a message box rather than raised.
        ''' </summary>
        Private Sub tpgCodeEditorTab_Leave(ByVal sender As Object, ByVal e As EventArgs) Handles _TabPage.Leave
            'called when we switch the property and formula tabs
            If TableProperties.TablePropertiesPage.currentSchema Is Nothing OrElse TableProperties.TablePropertiesPage.currentSchema.aw Is Nothing Then Exit Sub
            Try
                If Main.MainForm.Instance.objTreeView.ApplicationName Is Nothing Then Exit Sub
                Save()
            Catch ex As Exception
                MessageBox.Show(ex.Message)
                Exit Sub
            End Try
        End Sub

        ''' <summary>
        ''' Saves one node and its descendants. It returns True if any panel saved something or any
        ''' apply flag changed. A node itself is saved only when it has a panel, has already been
        ''' refreshed by being selected, and is enabled.
        ''' </summary>
        Public Function SaveNode(ByVal node As TreeNode) As Boolean

            ' Uses the column that is current at save time, which may differ from the
            ' colDefinition captured when the tab was built.
            Dim colDef As ColumnDefinition
            If TableProperties.TablePropertiesPage.currentColumn IsNot Nothing Then
                colDef = TableProperties.TablePropertiesPage.currentColumn
            End If

            If node Is Nothing Then Return False

            Dim retval As Boolean = False
            ' Each lookup needs the node's path in both dictionaries. Reset adds both entries for
            ' every node it creates.
            If (node.Tag IsNot Nothing) AndAlso (Not _shouldPanelRefresh.Item(node.FullPath)) AndAlso (_isNodeEnabled.Item(node.FullPath)) Then

                Dim panel As IDatabaseFormulaPanel = CType(node.Tag, IDatabaseFormulaPanel)
                ' The panel's Save result alone marks a change, even if the apply flag is left as
                ' it is.
                If (panel.Save = True) Then
                    retval = True
                End If

                ' A panel whose ApplyAttributeName matches no property on the column gets no flag
                ' update. Only its own Save result counts.
                Dim propType As PropertyInfo = colDef.GetType().GetProperty(panel.ApplyAttributeName)

                ' A grayed node keeps its apply property unchanged.
                If node.ForeColor <> Color.Gray Then
                    ' Both branches apply the same two-way sync between the checkbox and the
                    ' property.
                    If (panel.DefaultValueOfApply = True) Then
                        Dim properties As PropertyInfo() = colDef.GetType().GetProperties()
                        If (propType IsNot Nothing) Then
                            ' Reads the property as text, so a Boolean becomes True or False. For
                            ' example, an unchecked node whose property reads True is set to
                            ' False, and a checked node whose property reads False is set to True.
                            ' Matching states are left alone and report no change.
                            Dim val As String = CType(propType.GetValue(colDef, Nothing), String)
                            If Not node.Checked AndAlso Not BaseClasses.Utils.StringUtils.InvariantEquals(val, "false", True) Then
                                propType.SetValue(colDef, False, Nothing)
                                retval = True
                            End If
                            If node.Checked AndAlso BaseClasses.Utils.StringUtils.InvariantEquals(val, "false", True) Then
                                propType.SetValue(colDef, True, Nothing)
                                retval = True
                            End If
                        End If
                    Else
                        If (propType IsNot Nothing) Then
                            Dim val As String = CType(propType.GetValue(colDef, Nothing), String)
                            If Not node.Checked AndAlso Not BaseClasses.Utils.StringUtils.InvariantEquals(val, "false", True) Then
                                propType.SetValue(colDef, False, Nothing)
                                retval = True
                            End If
                            If node.Checked AndAlso BaseClasses.Utils.StringUtils.InvariantEquals(val, "false", True) Then
                                propType.SetValue(colDef, True, Nothing)
                                retval = True
                            End If
                        End If
                    End If
                End If

            End If

            ' The recursion also covers category nodes, which have no panel of their own but hold
            ' the panel nodes.
            If (node.Nodes IsNot Nothing) Then
                For Each subTreeNode As TreeNode In node.Nodes
                    If (Me.SaveNode(subTreeNode) = True) Then
                        retval = True
                    End If
                Next
            End If

            Return retval
        End Function

        ''' <summary>
        ''' Sets black for enabled nodes and gray for disabled ones, with a white background. It
        ''' throws if a node's path is missing from the enabled dictionary.
        ''' </summary>
        Public Sub RestoreTreeNodeColorRecursively(ByVal treeNode As TreeNode)
            If (treeNode Is Nothing) Then Return

            If _isNodeEnabled.Item(treeNode.FullPath) Then
                treeNode.ForeColor = Color.Black
            Else
                treeNode.ForeColor = Color.Gray
            End If
            treeNode.BackColor = Color.White

            If (treeNode.Nodes IsNot Nothing) Then
                For Each subTreeNode As TreeNode In treeNode.Nodes
                    RestoreTreeNodeColorRecursively(subTreeNode)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Builds a context menu and attaches it to the given editor control. The menu has up to
        ''' three top-level items: DB Record, with the table's fields or foreign-key columns;
        ''' Functions; and Operators. Each leaf's Tag holds the text to insert, and the strip's Tag
        ''' holds the target control so the click handlers can find it. Top-level items with no
        ''' entries are left out.
        ''' </summary>
        Friend Shared Sub SetDatabaseContextMenu(ByVal colDef As ColumnDefinition, ByVal textbox As Windows.Forms.Control, ByVal tableDef As XmlTableDefinition,
                                                        ByVal includeFields As Boolean, ByVal includeDefaultVals As Boolean, ByVal includeDBFuncs As Boolean, ByVal includeValidationFuncs As Boolean, Optional ByVal includeDBRecord As Boolean = True)

            Dim mnuStrip As New ContextMenuStrip

            ' Filled with this table's fields when includeFields is set. When it is not set and
            ' includeDBRecord is, it is filled with foreign-key table columns instead.
            Dim tableMenuItem As ToolStripMenuItem = New ToolStripMenuItem("DB Record")

            Dim fieldMenuItem As ToolStripMenuItem
            Dim tableTabMenu As ToolStripMenuItem

            Dim colDefArr As List(Of DictionaryEntry)
            Dim displayMI As ToolStripMenuItem
            Dim year1 As ToolStripMenuItem
            Dim year2 As ToolStripMenuItem
            Dim datetime1 As ToolStripMenuItem
            Dim dateanddate1 As ToolStripMenuItem
            Dim dateanddate2 As ToolStripMenuItem

            Dim FMenuItem As ToolStripMenuItem
            Dim mathMenuItem As ToolStripMenuItem
            Dim logicalMenuItem As ToolStripMenuItem
            Dim formattingMenuItem As ToolStripMenuItem
            Dim parsingMenuItem As ToolStripMenuItem
            Dim securityMenuItem As ToolStripMenuItem
            Dim environmentMenuItem As ToolStripMenuItem
            Dim databaseMenuItem As ToolStripMenuItem
            Dim validationMenuItem As ToolStripMenuItem

            Dim enumer As IDictionaryEnumerator

            ' With no table definition, the DB Record menu gets no fields from this table.
            If (tableDef IsNot Nothing) Then
                Dim colArr As ColumnDefinition() = tableDef.GetColumns

                Dim sortedDict As New SortedList(Of String, String)()
                Dim tDefLoader As TableDefinitionLoader = CacheUtils.GetTableDefinitionLoader("primary")
                Dim bdTableDef As BaseClasses.Data.TableDefinition = tDefLoader.GetTableDefinition(tableDef.TableName)

                ' Binary and Image columns are left out. The SortedList orders the entries by
                ' unique name, and a repeated unique name makes Add throw.
                For Each colDefinition As ColumnDefinition In colArr
                    If colDefinition.Type <> "Binary" AndAlso
                            colDefinition.Type <> "Image" Then
                        sortedDict.Add(colDefinition.UniqueName, NamingPolicy.GetColumnCodeName(bdTableDef, colDefinition.DisplayName))
                    End If
                Next

                If includeFields Then
                    enumer = sortedDict.GetEnumerator()
                    While enumer.MoveNext()
                        Dim itemName As String = enumer.Key.ToString()
                        ' The menu shows the unique name but inserts the column's code name from
                        ' the naming policy.
                        Dim itemSubMenu As New ToolStripMenuItem(itemName, Nothing, AddressOf MI_Click)
                        itemSubMenu.Tag = enumer.Value.ToString

                        tableMenuItem.DropDownItems.Add(itemSubMenu)
                    End While

                End If


            End If

            ' Finds the foreign-key table whose name appears earliest in the editor's current
            ' text. For example, with matches at positions 12 and 5, the table found at 5 wins.
            ' Only that one table is kept.
            Dim foreignKeyColArr As New ArrayList
            Dim isFK As Boolean = False
            Dim fkIndex As Integer = -1
            Dim smallestFkColUniqueName As String = ""
            For Each kft As String In TableProperties.FieldProperties.displayForegionKeyAsTableList
                Dim tableIndexInString As New ArrayList
                tableIndexInString.Add(kft)
                tableIndexInString.Add(NamingPolicy.GetTableName(kft))
                ' Passes both the table's unique name and its plain table name, and gets back a
                ' position in the text. A negative result means neither name was found.
                Dim currentFkX As Integer = GalvaVik.DesignerUI.Dialogs.FieldPropertiesDialog.GetTableIndexInString(tableIndexInString, textbox.Text)

                If currentFkX >= 0 Then
                    If fkIndex < 0 OrElse currentFkX < fkIndex Then
                        fkIndex = currentFkX
                        smallestFkColUniqueName = kft
                    End If
                End If
            Next

            If fkIndex >= 0 Then
                foreignKeyColArr.Add(smallestFkColUniqueName)
                isFK = True
            End If

            ' When a foreign-key table is named in the text, the DB Record menu lists that table's
            ' columns. Otherwise it lists the foreign-key columns recorded for the field.
            If isFK Then
                If foreignKeyColArr.Count < 1 Then
                    Dim itemsubmenu As New ToolStripMenuItem(colDef.UniqueName, Nothing, AddressOf MI_Click)
                    itemsubmenu.Tag = colDef.TableDef.TableCodeName & "." & NamingPolicy.GetColumnCodeName(colDef.TableDef.TableCodeName, colDef.DisplayName)
                    Dim item As New ToolStripMenuItem(colDef.TableDef.TableCodeName)
                    item.DropDownItems.Add(itemsubmenu)

                    tableMenuItem.DropDownItems.Add(item)

                End If
                Dim colDefArrList As New List(Of DictionaryEntry)
                If Not includeFields Then
                    If includeDBRecord Then
                        For Each fkName As String In foreignKeyColArr
                            colDefArrList.Clear()
                            colDefArrList.Add(New DictionaryEntry(fkName, fkName))
                            ' The submenu caption pairs the table's display text with this
                            ' column's display name in parentheses.
                            Dim fkDBmi As ToolStripMenuItem = New ToolStripMenuItem(TableNamingManager.GetSchemaAndTableDisplayText(fkName, False) & " (" & colDef.DisplayName & ")")
                            Dim fkDBmiSub As ToolStripMenuItem

                            For Each dict As DictionaryEntry In colDefArrList

                                ' The key resolves to the linked table definition, whose
                                ' non-binary, non-image columns become entries.
                                Dim myXmlTableDef As Designer.SchemaManagement.XmlTableDefinition = SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(CType(dict.Value, String))
                                Dim colArr As ColumnDefinition() = myXmlTableDef.GetColumns

                                Dim fkSortedList As New SortedList(Of String, String)
                                Dim ftDefLoader As TableDefinitionLoader = CacheUtils.GetTableDefinitionLoader("primary")
                                Dim fbdTableDef As BaseClasses.Data.TableDefinition = ftDefLoader.GetTableDefinition(myXmlTableDef.TableName)

                                For Each colDefinition As ColumnDefinition In colArr
                                    If colDefinition.Type <> "Binary" AndAlso
                                            colDefinition.Type <> "Image" Then
                                        Dim fkTableName As String = myXmlTableDef.TableCodeName
                                        Dim fkColName As String = NamingPolicy.GetColumnCodeName(myXmlTableDef.TableName, colDefinition.DisplayName)
                                        fkSortedList.Add(colDefinition.UniqueName, NamingPolicy.GetColumnCodeName(fbdTableDef, colDefinition.DisplayName))

                                        Dim itemSubMenu As New ToolStripMenuItem(colDefinition.UniqueName, Nothing, AddressOf MI_Click)
                                        ' Inserts the table code name, a dot and the column code
                                        ' name, for example Orders.CustomerID.
                                        itemSubMenu.Tag = fkTableName + "." + fkColName
                                        fkDBmi.DropDownItems.Add(itemSubMenu)
                                    End If
                                Next
                            Next
                            tableMenuItem.DropDownItems.Add(fkDBmi)

                        Next
                    End If

                End If
            Else

                Dim colDefArrList As New List(Of DictionaryEntry)
                If Not includeFields Then
                    If includeDBRecord Then
                        ' Each foreign-key table gets a submenu listing the recorded entries whose
                        ' Value equals the table's unique name, compared ignoring case. An entry's
                        ' Text is the column name that is shown.
                        For Each explicitFK As String In TableProperties.FieldProperties.displayForegionKeyAsTableList
                            colDefArrList.Clear()

                            For Each fkViewLine As System.Web.UI.WebControls.ListItem In TableProperties.FieldProperties.displayForegionKeyAsArrayList
                                If (BaseClasses.Utils.StringUtils.InvariantEquals(explicitFK, CType(fkViewLine.Value, String), True)) Then
                                    colDefArrList.Add(New DictionaryEntry(fkViewLine.Text, fkViewLine.Value))
                                End If
                            Next

                            Dim tableName As String = TableNamingManager.GetTableNameFromTableUniqueName(explicitFK)
                            Dim fkDBmiTable As ToolStripMenuItem = New ToolStripMenuItem(tableName & " (" & colDef.DisplayName & ")")
                            Dim fkDBmiCol As ToolStripMenuItem
                            For Each kvp As DictionaryEntry In colDefArrList
                                fkDBmiCol = New ToolStripMenuItem(kvp.Key.ToString(), Nothing, AddressOf MI_Click)
                                Dim colName As String = NamingPolicy.GetTableName(CType(kvp.Value, String))
                                Dim code As String = NamingPolicy.GetColumnCodeName(kvp.Value.ToString(), kvp.Key.ToString())
                                ' Inserts the table name taken from the entry's value, a dot, and
                                ' the column code name.
                                fkDBmiCol.Tag = colName & "." & code

                                fkDBmiTable.DropDownItems.Add(fkDBmiCol)
                            Next

                            tableMenuItem.DropDownItems.Add(fkDBmiTable)
                        Next
                    End If
                End If

            End If

            'date and time tab
            tableTabMenu = New ToolStripMenuItem("Date and Time")
            ' A List rather than a SortedList keeps this order, and a "--" key marks where a
            ' separator goes.
            colDefArr = New List(Of DictionaryEntry)
            colDefArr.Add(New DictionaryEntry("Now", "Now()"))
            colDefArr.Add(New DictionaryEntry("Today", "Today()"))
            colDefArr.Add(New DictionaryEntry("Yesterday", "Yesterday()"))
            colDefArr.Add(New DictionaryEntry("--", ""))
            colDefArr.Add(New DictionaryEntry("Time", "Time1(valHour,valMinute,valSecond)"))
            colDefArr.Add(New DictionaryEntry("Hour", "Hour(valDate)"))
            colDefArr.Add(New DictionaryEntry("Minute", "Minute(valDate)"))
            colDefArr.Add(New DictionaryEntry("Second", "Second(valDate)"))
            colDefArr.Add(New DictionaryEntry("--", ""))

            colDefArr.Add(New DictionaryEntry("Day", "Day(valDate)"))
            colDefArr.Add(New DictionaryEntry("Month", "Month(valDate)"))
            colDefArr.Add(New DictionaryEntry("Year", "Year(valDate)"))
            colDefArr.Add(New DictionaryEntry("--", ""))
            colDefArr.Add(New DictionaryEntry("StartOfCurrentWeek", "StartOfCurrentWeek()"))
            colDefArr.Add(New DictionaryEntry("EndOfCurrentWeek", "EndOfCurrentWeek()"))
            colDefArr.Add(New DictionaryEntry("StartOfCurrentMonth", "StartOfCurrentMonth()"))
            colDefArr.Add(New DictionaryEntry("EndOfCurrentMonth", "EndOfCurrentMonth()"))
            colDefArr.Add(New DictionaryEntry("StartOfCurrentQuarter", "StartOfCurrentQuarter()"))
            colDefArr.Add(New DictionaryEntry("EndOfCurrentQuarter", "EndOfCurrentQuarter()"))
            colDefArr.Add(New DictionaryEntry("StartOfCurrentYear", "StartOfCurrentYear()"))
            colDefArr.Add(New DictionaryEntry("EndOfCurrentYear", "EndOfCurrentYear()"))
            colDefArr.Add(New DictionaryEntry("--", ""))
            colDefArr.Add(New DictionaryEntry("StartOfLastWeek", "StartOfLastWeek()"))
            colDefArr.Add(New DictionaryEntry("EndOfLastWeek", "EndOfLastWeek()"))
            colDefArr.Add(New DictionaryEntry("StartOfLastMonth", "StartOfLastMonth()"))
            colDefArr.Add(New DictionaryEntry("EndOfLastMonth", "EndOfLastMonth()"))
            colDefArr.Add(New DictionaryEntry("StartOfLastQuarter", "StartOfLastQuarter()"))
            colDefArr.Add(New DictionaryEntry("EndOfLastQuarter", "EndOfLastQuarter()"))
            colDefArr.Add(New DictionaryEntry("StartOfLastYear", "StartOfLastYear()"))
            colDefArr.Add(New DictionaryEntry("EndOfLastYear", "EndOfLastYear()"))
            colDefArr.Add(New DictionaryEntry("--", ""))

            colDefArr.Add(New DictionaryEntry("StartOfWeek", "StartOfWeek(valDate)"))
            colDefArr.Add(New DictionaryEntry("EndOfWeek", "EndOfWeek(valDate)"))
            colDefArr.Add(New DictionaryEntry("StartOfMonth", "StartOfMonth(valDate)"))
            colDefArr.Add(New DictionaryEntry("EndOfMonth", "EndOfMonth(valDate)"))
            colDefArr.Add(New DictionaryEntry("StartOfQuarter", "StartOfQuarter(valDate)"))
            colDefArr.Add(New DictionaryEntry("EndOfQuarter", "EndOfQuarter(valDate)"))
            colDefArr.Add(New DictionaryEntry("StartOfYear", "StartOfYear(valDate)"))
            colDefArr.Add(New DictionaryEntry("EndOfYear", "EndOfYear(valDate)"))


            dateanddate2 = New ToolStripMenuItem("Date and Time")
            For Each kvp2 As DictionaryEntry In colDefArr
                ' Turns each entry into a clickable item whose Tag is the template, or into a
                ' separator when the key is "--".
                If kvp2.Key = "--" Then
                    dateanddate2.DropDownItems.Add(New Windows.Forms.ToolStripSeparator())
                Else
                    datetime1 = New ToolStripMenuItem(kvp2.Key.ToString(), Nothing, AddressOf MI_Click)
                    datetime1.Tag = kvp2.Value.ToString()

                    dateanddate2.DropDownItems.Add(datetime1)
                End If
            Next

            ''''String tab'''
            Dim stringField As New SortedList(Of String, String)
            ' SortedList orders these entries alphabetically by key, so the menu order does not
            ' follow the order of the Add calls. The keys must be unique.
            stringField.Add("Character", "Character(val)")
            stringField.Add("Exact", "Exact(val1, val2)")
            stringField.Add("Find", "Find(val1, val2, index)")
            stringField.Add("Left", "Left(str)")
            stringField.Add("Right", "Right(str)")
            stringField.Add("Len", "Len(str)")
            stringField.Add("Lower", "Lower(str)")
            stringField.Add("Upper", "Upper(str)")
            stringField.Add("Capitalize", "Capitalize(str)")
            stringField.Add("Mid", "Mid(str, startIndex, length)")
            ' The two Substring forms need distinct keys, so the full signature is used as the
            ' key.
            stringField.Add("Substring(str, startIndex, length)", "Substring(str, startIndex, length)")
            stringField.Add("Substring(str, startIndex)", "Substring(str, startIndex)")
            stringField.Add("Replace", "Replace(oldString, startIndex, length, newString)")
            stringField.Add("Rept", "Rept(text, numberOfTimes)")
            stringField.Add("Concatenate", "Concatenate(params args)")
            stringField.Add("Trim", "Trim(str)")

            ' Each entry becomes an item that shows the key and inserts the value template, such
            ' as Left(str).
            enumer = CType(stringField.GetEnumerator(), IDictionaryEnumerator)
            fieldMenuItem = New ToolStripMenuItem("String")
            While enumer.MoveNext()
                Dim itemName As String = enumer.Key.ToString()
                Dim stringsubmenu As New ToolStripMenuItem(itemName, Nothing, AddressOf MI_Click)
                stringsubmenu.Tag = enumer.Value.ToString()
                fieldMenuItem.DropDownItems.Add(stringsubmenu)
            End While
            ''''MATH field'''
            Dim mathField As New SortedList(Of String, String)
            mathField.Add("Abs", "Abs(val)")
            mathField.Add("Ceiling", "Ceiling(val)")
            mathField.Add("Exp", "Exp(val)")
            mathField.Add("Floor", "Floor(val)")
            mathField.Add("Modulus", "Modulus(dividend, divisor)")
            mathField.Add("Power", "Power(val1, val2)")
            ' Pi() has an empty parameter list, so MI_Click inserts it unchanged and places the
            ' caret after it.
            mathField.Add("Pi", "Pi()")
            mathField.Add("Quotient", "Quotient(dividend, divisor)")
            mathField.Add("Round", "Round(number, numberOfDigits)")
            mathField.Add("Sqrt", "Sqrt(val)")
            mathField.Add("Trunc", "Trunc(val)")
            mathField.Add("Log", "Log(val, base)")

            enumer = CType(mathField.GetEnumerator(), IDictionaryEnumerator)
            mathMenuItem = New ToolStripMenuItem("Math")
            While enumer.MoveNext()
                Dim itemName As String = enumer.Key.ToString()
                Dim mathsubmenu As New ToolStripMenuItem(itemName, Nothing, AddressOf MI_Click)
                mathsubmenu.Tag = enumer.Value.ToString()
                mathMenuItem.DropDownItems.Add(mathsubmenu)
            End While

            ''''LOGICAL field'''
            Dim logicalField As New SortedList(Of String, String)
            ' The key If sorts before the Is entries, so it appears first in the menu.
            logicalField.Add("If", "IF(condition, True, False)")
            logicalField.Add("IsEven", "IsEven(val)")
            logicalField.Add("IsOdd", "IsOdd(val)")
            logicalField.Add("IsNumber", "IsNumber(val)")
            logicalField.Add("IsLogical", "IsLogical(val)")
            logicalField.Add("IsNull", "IsNull(val)")
            logicalField.Add("IsBlank", "IsBlank(val)")
            logicalField.Add("IsText", "IsText(val)")

            enumer = CType(logicalField.GetEnumerator(), IDictionaryEnumerator)
            logicalMenuItem = New ToolStripMenuItem("Logical")
            While enumer.MoveNext()
                Dim itemName As String = enumer.Key.ToString()
                Dim logicalsubmenu As New ToolStripMenuItem(itemName, Nothing, AddressOf MI_Click)
                logicalsubmenu.Tag = enumer.Value.ToString()
                logicalMenuItem.DropDownItems.Add(logicalsubmenu)
            End While

            ''''FORMATTING field'''
            Dim formattingField As New SortedList(Of String, String)
            formattingField.Add("Format", "Format(val, formatString)")

            enumer = CType(formattingField.GetEnumerator(), IDictionaryEnumerator)
            formattingMenuItem = New ToolStripMenuItem("Formatting")
            While enumer.MoveNext()
                Dim itemName As String = enumer.Key.ToString()

                Dim formattingsubmenu As New ToolStripMenuItem(itemName, Nothing, AddressOf MI_Click)
                formattingsubmenu.Tag = enumer.Value.ToString()
                formattingMenuItem.DropDownItems.Add(formattingsubmenu)
            End While

            ''''PARSING field'''
            Dim parsingField As New SortedList(Of String, String)
            parsingField.Add("ParseDecimal", "ParseDecimal(val)")
            parsingField.Add("ParseInteger", "ParseInteger(val)")
            parsingField.Add("ParseDate", "ParseDate(val)")

            enumer = CType(parsingField.GetEnumerator(), IDictionaryEnumerator)
            parsingMenuItem = New ToolStripMenuItem("Parsing")
            While enumer.MoveNext()
                Dim itemName As String = enumer.Key.ToString()

                Dim parsingsubmenu As New ToolStripMenuItem(itemName, Nothing, AddressOf MI_Click)
                parsingsubmenu.Tag = enumer.Value.ToString()
                parsingMenuItem.DropDownItems.Add(parsingsubmenu)
            End While


            ''''SECURITY field'''
            Dim securityField As New SortedList(Of String, String)
            securityField.Add("EncryptData(str)", "EncryptData(str)")
            securityField.Add("DecryptData(str)", "DecryptData(str)")
            securityField.Add("UserId", "UserId()")
            securityField.Add("UserName", "UserName()")
            securityField.Add("Roles", "Roles()")

            enumer = CType(securityField.GetEnumerator(), IDictionaryEnumerator)
            securityMenuItem = New ToolStripMenuItem("Security")
            While enumer.MoveNext()
                Dim itemName As String = enumer.Key.ToString()

                Dim securitysubmenu As New ToolStripMenuItem(itemName, Nothing, AddressOf MI_Click)
                securitysubmenu.Tag = enumer.Value.ToString()
                securityMenuItem.DropDownItems.Add(securitysubmenu)
            End While

            ''''ENVIRONMENT field'''
            Dim environmentField As New SortedList(Of String, String)
            environmentField.Add("Session", "Session(var)")
            environmentField.Add("Cookie", "Cookie(var)")
            environmentField.Add("URL", "URL(var, column)")
            environmentField.Add("Resource", "Resource(var)")

            enumer = CType(environmentField.GetEnumerator(), IDictionaryEnumerator)
            environmentMenuItem = New ToolStripMenuItem("Environment")
            While enumer.MoveNext()
                Dim itemName As String = enumer.Key.ToString()

                Dim environmentsubmenu As New ToolStripMenuItem(itemName, Nothing, AddressOf MI_Click)
                environmentsubmenu.Tag = enumer.Value.ToString()
                environmentMenuItem.DropDownItems.Add(environmentsubmenu)
            End While

            ''''DATABASE field'''
            Dim databaseField As New SortedList(Of String, String)

            databaseField.Add("GetColumnValue", "GetColumnValue(tableName, key, fieldName)")
            databaseField.Add("GetColumnValue (collection)", "GetColumnValues(tableName, fieldName, whereStr)")


            enumer = CType(databaseField.GetEnumerator(), IDictionaryEnumerator)
            databaseMenuItem = New ToolStripMenuItem("Database")
            While enumer.MoveNext()
                Dim itemName As String = enumer.Key.ToString()

                Dim databasesubmenu As New ToolStripMenuItem(itemName, Nothing, AddressOf MI_Click)
                databasesubmenu.Tag = enumer.Value.ToString()
                databaseMenuItem.DropDownItems.Add(databasesubmenu)
            End While


            Dim validationField As New SortedList(Of String, String)

            ' The single Validation entry inserts a full IF template built for this column by
            ' GetDBValidationFormula.
            validationField.Add("If", GetDBValidationFormula(colDef))

            enumer = CType(validationField.GetEnumerator(), IDictionaryEnumerator)
            validationMenuItem = New ToolStripMenuItem("Validation")
            While enumer.MoveNext()
                Dim itemName As String = enumer.Key.ToString()
                ' Uses ValidationIfMI_Click, which replaces the selection with the whole template
                ' instead of wrapping the selected text.
                Dim validationsubmenu As New ToolStripMenuItem(itemName, Nothing, AddressOf ValidationIfMI_Click)
                validationsubmenu.Tag = enumer.Value.ToString()
                validationMenuItem.DropDownItems.Add(validationsubmenu)
            End While

            Dim functionsMenuArr As List(Of DictionaryEntry)

            FMenuItem = New ToolStripMenuItem("Functions")

            ' These eight groups are always present. The database and validation groups are added
            ' only on request and only when they have entries.
            FMenuItem.DropDownItems.AddRange(New ToolStripMenuItem() {dateanddate2, fieldMenuItem, mathMenuItem, logicalMenuItem,
                                       formattingMenuItem, parsingMenuItem, securityMenuItem, environmentMenuItem})

            If includeDBFuncs Then
                If databaseMenuItem.HasDropDownItems Then
                    FMenuItem.DropDownItems.Add(databaseMenuItem)
                End If

            End If
            If includeValidationFuncs Then
                If validationMenuItem.HasDropDownItems Then
                    FMenuItem.DropDownItems.Add(validationMenuItem)
                End If
            End If

            Dim valDefArr As List(Of DictionaryEntry)
            Dim validationMenu As ToolStripMenuItem

            ''''''operator
            valDefArr = New List(Of DictionaryEntry)
            ' Pairs display text with the operator that is inserted. The + sign appears twice
            ' under different keys, once for strings and once for numbers.
            valDefArr.Add(New DictionaryEntry("= (equal to)", "="))
            valDefArr.Add(New DictionaryEntry("<> (not equal to)", "<>"))
            valDefArr.Add(New DictionaryEntry("< (less than)", "<"))
            valDefArr.Add(New DictionaryEntry("<= (less than or equal to)", "<="))
            valDefArr.Add(New DictionaryEntry("> (greater than)", ">"))
            valDefArr.Add(New DictionaryEntry(">= (greater than or equal to)", ">="))
            valDefArr.Add(New DictionaryEntry("--", ""))
            valDefArr.Add(New DictionaryEntry("+ (string concatenation)", "+"))
            valDefArr.Add(New DictionaryEntry("--", ""))
            valDefArr.Add(New DictionaryEntry("+ (add)", "+"))
            valDefArr.Add(New DictionaryEntry("- (subtract)", "-"))
            valDefArr.Add(New DictionaryEntry("* (multiply)", "*"))
            valDefArr.Add(New DictionaryEntry("/ (divide)", "/"))
            valDefArr.Add(New DictionaryEntry("% (modulus)", "%"))
            valDefArr.Add(New DictionaryEntry("^ (power)", "^"))
            valDefArr.Add(New DictionaryEntry("--", ""))
            valDefArr.Add(New DictionaryEntry("AND", "AND"))
            valDefArr.Add(New DictionaryEntry("OR", "OR"))
            valDefArr.Add(New DictionaryEntry("NOT", "NOT"))
            valDefArr.Add(New DictionaryEntry("XOR", "XOR"))

            validationMenu = New ToolStripMenuItem("Operators")
            For Each kvp2 As DictionaryEntry In valDefArr
                If kvp2.Key = "--" Then
                    validationMenu.DropDownItems.Add(New Windows.Forms.ToolStripSeparator())
                Else
                    displayMI = New ToolStripMenuItem(kvp2.Key.ToString(), Nothing, AddressOf MI_Click)
                    displayMI.Tag = kvp2.Value.ToString()
                    validationMenu.DropDownItems.Add(displayMI)
                End If
            Next


            ' Empty top-level menus are left out of the strip. The Operators menu always has
            ' items.
            If tableMenuItem.HasDropDownItems Then
                mnuStrip.Items.Add(tableMenuItem)
            End If


            If FMenuItem.HasDropDownItems Then
                mnuStrip.Items.Add(FMenuItem)
            End If
            If validationMenu.HasDropDownItems Then
                mnuStrip.Items.Add(validationMenu)
            End If

            ' The click handlers climb from the clicked item to this strip and read the target
            ' control from its Tag.
            mnuStrip.Tag = textbox
            textbox.ContextMenuStrip = mnuStrip

        End Sub

        ''' <summary>
        ''' Replaces the editor's selection with the full template and leaves the caret just after
        ''' it. The menu's target must be the syntax editor, because the strip's Tag is cast to it
        ''' directly.
        ''' </summary>
        Private Shared Sub ValidationIfMI_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

            Dim tsmi As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
            Dim mnuStrip As ContextMenuStrip = GetMenuFromMenuItem(tsmi)

            Dim se As ActiproSoftware.SyntaxEditor.SyntaxEditor = CType(mnuStrip.Tag, ActiproSoftware.SyntaxEditor.SyntaxEditor)

            Dim str As String = tsmi.Tag.ToString()
            Dim newText As String = ""

            Dim startX As Integer = se.SelectedView.Selection.StartOffset

            ' The end of the inserted text is the selection start plus the template length. For
            ' example, inserting 40 characters at offset 10 puts the caret at 50.
            Dim length As Integer = startX + str.Length
            se.SelectedView.ReplaceSelectedText(CType(21, ActiproSoftware.SyntaxEditor.DocumentModificationType), str)
            se.SelectedView.Selection.SelectRange(length, 0)

            se.Refresh()

        End Sub

        ''' <summary>
        ''' Fills an IF template that returns an error message when the column's value fails a
        ''' sample test, choosing the comparison by column type. For a Date column named OrderDate
        ''' it gives IF(ParseDate(OrderDate) = TODAY(), "Error: Must not be TODAY()", ""). For a
        ''' Currency column named Price it gives IF(ParseDecimal(Price) &lt; 100, "Error: Must be
        ''' over 100", ""). For other types it gives IF(Name = "Some Value", "Error: Must not be
        ''' Some Value", "").
        ''' </summary>
        Friend Shared Function GetDBValidationFormula(ByVal colDef As ColumnDefinition) As String
            Dim retval As String = "IF({Property} {Operator} {Value}, ""{Error}"", """")"

            ' colDef must not be Nothing here, because its DisplayName is read before the check
            ' below.
            Dim displayName As String = colDef.DisplayName
            Dim oper As String = "="
            Dim val As String = ""

            'quick and dirty
            val = """Some Value"""

            If colDef IsNot Nothing Then
                ' Type names are compared ignoring case, so DATE and date both match.
                If (colDef.Type.Equals("Date", StringComparison.InvariantCultureIgnoreCase)) Then
                    displayName = "ParseDate(" + displayName + ")"
                    val = "TODAY()"
                ElseIf (colDef.Type.Equals("Currency", StringComparison.InvariantCultureIgnoreCase)) OrElse
                    (colDef.Type.Equals("Percentage", StringComparison.InvariantCultureIgnoreCase)) OrElse
                    (colDef.Type.Equals("Number", StringComparison.InvariantCultureIgnoreCase)) OrElse
                    (colDef.Type.Equals("Latitude", StringComparison.InvariantCultureIgnoreCase)) OrElse
                    (colDef.Type.Equals("Longitude", StringComparison.InvariantCultureIgnoreCase)) Then
                    displayName = "ParseDecimal(" + displayName + ")"
                    oper = "<"
                    val = "100"
                Else
                    If colDef.Type.Equals("Number", StringComparison.InvariantCultureIgnoreCase) Then
                        val = """37"""
                    Else
                        val = """Some Value"""
                    End If
                End If
            End If

            Dim err As String = ""
            ' The message drops the quote marks from the value, so "Some Value" reads as Some
            ' Value.
            If oper = "=" Then
                err = "Error: Must not be " + val.Replace("""", "")
            ElseIf oper = "<" Then
                err = "Error: Must be over " + val.Replace("""", "")
            Else
                err = "Error"
            End If

            ' Placeholders are replaced in sequence. A display name that itself contains
            ' {Operator} or {Value} would also be substituted by the later calls.
            retval = retval.Replace("{Property}", displayName).Replace("{Operator}", oper).Replace("{Value}", val).Replace("{Error}", err)

            Return retval

        End Function

        ''' <summary>
        ''' Inserts the clicked item's template at the target control's selection, wrapping any
        ''' selected text in as the first argument. It then selects the first argument so the user
        ''' can type over it. It works for a plain TextBox or the syntax editor, which are told
        ''' apart by the exact type stored in the strip's Tag.
        ''' </summary>
        Private Shared Sub MI_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

            Dim tsmi As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
            Dim mnuStrip As ContextMenuStrip
            Dim startX As Integer = 0
            Dim length As Integer = 0
            mnuStrip = GetMenuFromMenuItem(tsmi)


            Dim str As String = tsmi.Tag.ToString()
            Dim text As String
            Dim newText As String = ""
            ' This is an exact type check, so a TextBox subclass falls to the syntax editor branch
            ' and its cast.
            If mnuStrip.Tag.GetType() Is GetType(TextBox) Then

                Dim tb As TextBox = CType(mnuStrip.Tag, TextBox)
                startX = tb.SelectionStart
                text = tb.SelectedText
            Else

                Dim se As ActiproSoftware.SyntaxEditor.SyntaxEditor = CType(mnuStrip.Tag, ActiproSoftware.SyntaxEditor.SyntaxEditor)
                startX = se.SelectedView.Selection.StartOffset

                text = CType(se.SelectedView.SelectedText, String)
            End If


            ' Selected text replaces the first argument only when the template has a parameter
            ' list that is neither empty nor starts with a quote. For Left(str) with Name
            ' selected, the prefix Left( and suffix ) give Left(Name). For Find(val1, val2, index)
            ' with X selected, the suffix starts at the first comma, giving Find(X, val2, index).
            If text IsNot Nothing AndAlso text.Trim() <> "" AndAlso str.Contains("(") AndAlso str.Contains(")") AndAlso Not str.Contains("(""") AndAlso Not str.Contains("()") Then
                Dim prefix As String = str.Substring(0, (str.IndexOf("(") + 1))
                Dim suffix As String = ""
                If str.Contains(",") Then
                    suffix = str.Substring(str.IndexOf(","))
                Else
                    suffix = str.Substring(str.IndexOf(")"))
                End If
                str = prefix + text + suffix
            End If


            If mnuStrip.Tag.GetType() Is GetType(TextBox) Then
                Dim tb As TextBox = CType(mnuStrip.Tag, TextBox)

                If str.Contains("(") AndAlso str.Contains(")") AndAlso Not str.Contains("(""") AndAlso Not str.Contains("()") Then

                    ' Selects the first argument after insertion. For Left(Name) inserted at
                    ' position 20, startX is 4 + 20 + 1 = 25 and length is 9 - 4 - 1 = 4, which
                    ' covers Name. With a comma, the argument ends at the comma instead.
                    startX = str.IndexOf("("c) + tb.SelectionStart + 1

                    If str.IndexOf(","c) > 0 Then
                        length = str.IndexOf(","c) - str.IndexOf("("c) - 1
                    Else
                        length = str.IndexOf(")"c) - str.IndexOf("("c) - 1
                    End If
                Else
                    ' Templates with no argument to select, such as Now(), leave the caret at the
                    ' end with length 0.
                    startX = tb.SelectionStart + str.Length
                End If

                ' Assigning SelectedText replaces the current selection, which starts at the
                ' position used to compute startX above.
                tb.SelectedText = str
                tb.SelectionStart = startX
                tb.SelectionLength = length

                tb.Refresh()
            Else
                Dim se As ActiproSoftware.SyntaxEditor.SyntaxEditor = CType(mnuStrip.Tag, ActiproSoftware.SyntaxEditor.SyntaxEditor)

                ' Unlike the TextBox branch, this branch does not exclude templates whose argument
                ' starts with a quote.
                If str.Contains("(") AndAlso str.Contains(")") AndAlso Not str.Contains("()") Then
                    startX = str.IndexOf("("c) + se.SelectedView.Selection.StartOffset + 1

                    If str.IndexOf(","c) > 0 Then
                        length = str.IndexOf(","c) - str.IndexOf("("c) - 1
                    Else
                        length = str.IndexOf(")"c) - str.IndexOf("("c) - 1
                    End If
                Else
                    startX = se.SelectedView.Selection.StartOffset + str.Length
                End If


                ' Replaces the selection first and then selects the computed argument range, which
                ' was calculated from the offset before the replacement.
                se.SelectedView.ReplaceSelectedText(CType(21, ActiproSoftware.SyntaxEditor.DocumentModificationType), str)
                se.SelectedView.Selection.SelectRange(startX, length)

                se.Refresh()
            End If
        End Sub

        ''' <summary>
        ''' Climbs from a nested item through its OwnerItem chain until it reaches the item owned by
        ''' the context menu strip itself, then returns that strip.
        ''' </summary>
        Private Shared Function GetMenuFromMenuItem(ByVal mi As ToolStripMenuItem) As ContextMenuStrip

            If mi.Owner.GetType() Is GetType(ContextMenuStrip) Then

                Return CType(mi.Owner, ContextMenuStrip)
            Else
                Return GetMenuFromMenuItem(CType(mi.OwnerItem, ToolStripMenuItem))
            End If
        End Function


        ''' <summary>
        ''' Resolves the linked table definition by name and builds the same menu as the overload
        ''' that takes a definition.
        ''' </summary>
        Friend Shared Sub SetDatabaseContextMenu(ByVal colDef As ColumnDefinition, ByVal textbox As Windows.Forms.Control, ByVal tablename As String,
                                                        ByVal includeFields As Boolean, ByVal includeDefaultVals As Boolean, ByVal includeDBFuncs As Boolean, ByVal includeValidationFuncs As Boolean, Optional ByVal includeDBRecord As Boolean = True)

            Dim tableDef As XmlTableDefinition = SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tablename)
            SetDatabaseContextMenu(colDef, textbox, tableDef, includeFields, includeDefaultVals, includeDBFuncs, includeValidationFuncs, includeDBRecord)
        End Sub

        ''' <summary>
        ''' Stores the splitter position in the shared field when focus leaves, so later tabs start
        ''' with it.
        ''' </summary>
        Private Sub splitContainer_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles splitContainer.Leave
            If Me.splitContainer IsNot Nothing Then
                splitterDistance = Me.splitContainer.SplitterDistance
            End If
        End Sub


        ''' <summary>
        ''' Cancels a check change on any node that is disabled or has no panel, such as a category
        ''' node. It also selects the node being checked, unless the change comes from a parent's
        ''' cascade.
        ''' </summary>
        Private Sub treeView_BeforeCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles treeView.BeforeCheck
            If Not (e.Node IsNot Nothing AndAlso Me._isNodeEnabled.Item(e.Node.FullPath) AndAlso e.Node.Tag IsNot Nothing) Then
                e.Cancel = True
            End If

            If Not Me._checkingChildren Then
                Me.treeView.SelectedNode = e.Node
            End If
        End Sub

        ''' <summary>
        ''' Disposes the panels held in the Tag of top-level nodes and their children. Panels that
        ''' are not currently shown belong to no control collection, so this control's own disposal
        ''' does not reach them.
        ''' </summary>
        Private Sub FormulaTabInDatabasesTab_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed

            If Not treeView Is Nothing AndAlso Not treeView.Nodes Is Nothing Then
                For Each treeNode As TreeNode In treeView.Nodes
                    For Each subTreeNode As TreeNode In treeNode.Nodes
                        If (subTreeNode.Tag IsNot Nothing) Then
                            DirectCast(subTreeNode.Tag, Control).Dispose()
                        End If
                    Next
                    If (treeNode.Tag IsNot Nothing) Then
                        DirectCast(treeNode.Tag, Control).Dispose()
                    End If
                Next
            End If
        End Sub

    End Class

End Namespace
