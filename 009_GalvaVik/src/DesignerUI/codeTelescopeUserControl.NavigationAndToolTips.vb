' Drives the code telescope tree view. It moves the tree to a chosen layer and level (pages,
' classes and controls, methods, business layer, data access layer, stored procedures), keeps the
' main form's tree tab in step with the first two tabs here, handles the toolbar and context-menu
' buttons, and builds tree tooltips from XML files. The navigation methods share one sequence:
' select a node in TreeView1, record it with Settings.SetTreeSelection, call Settings.Zoom, and
' repopulate the tree only when Zoom returns True, with _treeUpdateInProgress raised around
' PopulateTree. Most of them then finish with UpdateAll. Telescope.Settings.UpdateWebBrowser and
' TreeView1.Visible are switched off while intermediate nodes are being selected.
Imports BaseClasses.Utils.StringUtils
Imports GalvaVik.DesignerUI.TelescopeShared
Imports GalvaVik.Designer
Imports ComponentFactory.Krypton.Navigator

Namespace DesignerUI
Partial Friend Class codeTelescopeUserControl
    Inherits System.Windows.Forms.UserControl

    Private u As TreeNode

    ''' <summary>
    ''' Builds a display name for the class behind a control, using the component definition of the
    ''' current file and the class node above the selected tree node. Returns "" when the selected
    ''' node has no parent class node. Any other outcome that matches neither the compositor branch
    ''' nor the self-name check also returns "".
    ''' </summary>
    Private Function GetCorrespondingClassName(ByVal controlName As String) As String
        Dim componentDef As Cdf.ComponentDefinition = PagePropertiesPageUtils.GetComponentDefinition(Me.Telescope.Settings.Filepath)
        Dim found As Boolean
        Dim className As String = ""
        found = False
        Dim selectedNode As TelescopeTreeNode = CType(TreeView1.SelectedNode, TelescopeTreeNode)
        Dim parentClassNode As TelescopeTreeNode = TelescopeSettings.GetParentClassNode(selectedNode)
        If (Information.IsNothing(parentClassNode)) Then
            Return ""
        End If
        ' A compositor with an InsideControl attribute names the containing control directly. When
        ' it is also inside an item template, that name is mapped through NamingPolicy first.
        ' Without InsideControl, the control belongs to the page class.
        If (Not Information.IsNothing(componentDef) AndAlso componentDef.IsCompositorExisting(controlName)) Then
            Dim compositor As Cdf.ComponentAttributeGroup = componentDef.GetCompositor(controlName, False)
            If (compositor.IsAttributePresent("InsideControl")) Then
                If (compositor.IsAttributePresent("InsideItemTemplate")) Then
                    className = NamingPolicy.GetItemTemplateRecordControlId(compositor.GetAttribute("InsideControl", Nothing))
                    found = True
                Else
                    className = compositor.GetAttribute("InsideControl", Nothing)
                    found = True
                End If
            Else
                ' The last dot is searched for in the upper-cased text, and that index is then
                ' applied to the original text. For example, "Orders.aspx.vb" has its last dot at
                ' 11, and Remove(11, 3) gives "Orders.aspx". With no dot, className stays "" and
                ' the result is just " (Page Class)".
                Dim dotIndex As Integer = InvariantUCase(parentClassNode.Text).LastIndexOf(InvariantUCase("."))
                If (dotIndex >= 0) Then
                    className = parentClassNode.Text.Remove(dotIndex, parentClassNode.Text.Length - dotIndex)
                End If
                className = className + " (Page Class)"
                found = True
            End If
        End If
        ' Fallback: if the control name equals the component's own Name attribute, ignoring case,
        ' the control is the page itself.
        If (Not found AndAlso Not Information.IsNothing(componentDef) AndAlso InvariantUCase(componentDef.GetSelfAttribute("Name", Nothing)).Equals(InvariantUCase(controlName))) Then
            className = controlName + " (Page Class)"
        End If
        Return className
    End Function

#Region "Controls with events"

    ''' <summary>
    ''' Only tabs 0 and 1 are mirrored onto the main form's tree. Instead of switching right away,
    ''' the handler restarts a single 300 ms timer, so quick successive tab changes lead to one
    ''' update. Exceptions are caught and discarded inside the handler.
    ''' </summary>
    Private Sub tabsNavigator_SelectedPageChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tabsNavigator.SelectedPageChanged
        Try
            Dim mainForm As Main.MainForm = Main.MainForm.Instance
            If (Not Information.IsNothing(mainForm) AndAlso Not Information.IsNothing(mainForm.objTreeView)) Then
                If (Me.tabsNavigator.SelectedIndex < 2) Then
                    If (Not _timer Is Nothing) Then
                        _timer.Stop()
                    End If
                    If (_timer Is Nothing) Then
                        ' _timer is bound with Handles, so assigning a new Timer also connects
                        ' _timer_Tick to it.
                        _timer = New Timer
                    End If
                    _timer.Interval = 300
                    _timer.Start()
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The timer is stopped first so each start fires once. The tab index is read again at tick
    ''' time, because the user may have moved to a tab of 2 or higher during the 300 ms.
    ''' </summary>
    Private Sub _timer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles _timer.Tick
        Dim mainForm As Main.MainForm = Main.MainForm.Instance
        If (Not _timer Is Nothing) Then
            _timer.Stop()
        End If
        If (Not Information.IsNothing(mainForm) AndAlso Not Information.IsNothing(mainForm.objTreeView)) Then
            If (Me.tabsNavigator.SelectedIndex < 2) Then
                mainForm.objTreeView.SelectedIndex = Me.tabsNavigator.SelectedIndex
            End If
        End If
    End Sub

    ''' <summary>
    ''' Selects the class or control node whose text matches, searching from TreeView1.TopNode, and
    ''' zooms into its overrides, events and properties level. It can then also select a method
    ''' node. Returns False when the class node is not found, when zooming in is not allowed for it,
    ''' or when an exception occurs. Otherwise it returns True.
    ''' </summary>
    Private Function NavigateToMethodsAndFunctions(ByVal textToSelectAtClassesControlsLevel As String, Optional ByVal methodToPreselect As String = "") As Boolean
        Dim desiredClass As TelescopeTreeNode = Nothing
        desiredClass = FindNodeByText(CType(Me.TreeView1.TopNode, TelescopeShared.TelescopeTreeNode), textToSelectAtClassesControlsLevel)

        If (Not Information.IsNothing(desiredClass)) Then
            Try
                TreeView1.SelectedNode = desiredClass
                Me.Telescope.Settings.SetTreeSelection(desiredClass)
                ' When zooming in is refused, the tree is refreshed and made visible again before
                ' returning False, so the user keeps seeing the class level.
                If (Not IsZoomInAllowed()) Then
                    ActionForCannotZoomIn()
                    UpdateAll()
                    TreeView1.Visible = True
                    Return False
                End If

                If (Me.Telescope.Settings.Zoom(TelescopeLevels.PresLayer_OverridesEventsAndProperties, CType(Me.TreeView1.SelectedNode, TelescopeShared.TelescopeTreeNode))) Then
                    ' The flag is raised only for the duration of PopulateTree. Each catch block
                    ' resets it to False, so an exception thrown during population does not leave
                    ' it set.
                    _treeUpdateInProgress = True
                    Me.Telescope.PopulateTree(Me.TreeView1, Nothing, NodeTypes.Invalid)
                    _treeUpdateInProgress = False
                End If
                ' The method is searched from the first root node of the repopulated tree. If the
                ' tree has no nodes, Item(0) throws, and the catch returns False.
                If (methodToPreselect <> "" AndAlso Not Information.IsNothing(TreeView1.Nodes)) Then
                    Dim desiredMethod As TelescopeTreeNode = Nothing
                    desiredMethod = FindNodeByText(CType(TreeView1.Nodes.Item(0), TelescopeShared.TelescopeTreeNode), methodToPreselect)
                    If (Not Information.IsNothing(desiredMethod)) Then
                        TreeView1.SelectedNode = desiredMethod
                        Me.Telescope.Settings.SetTreeSelection(desiredMethod)
                    End If
                End If
                UpdateAll()
            Catch ex As Exception
                _treeUpdateInProgress = False
                Return False
            End Try
        Else
            Return False
        End If
        Return True
    End Function

#End Region

    ''' <summary>
    ''' Zooms back out to the N-tier level, with no node argument. The tree is rebuilt only when
    ''' Zoom reports True. Exceptions raised here reach the caller.
    ''' </summary>
    Private Sub NavigateToNTierLevel()
        If (Me.Telescope.Settings.Zoom(TelescopeLevels.NTier, Nothing)) Then
            _treeUpdateInProgress = True
            Me.Telescope.PopulateTree(Me.TreeView1, Nothing, NodeTypes.Invalid)
            _treeUpdateInProgress = False
        End If
    End Sub

    ''' <summary>
    ''' Returns to the N-tier level, finds the "Presentation Layer..." node under the roots, and
    ''' zooms to the pages level. If that node is not found, the zoom is still attempted with
    ''' whatever node is currently selected. Errors only reset the update flag.
    ''' </summary>
    Private Sub NavigateToPagesLevel()
        Try
            NavigateToNTierLevel()
            Dim topLevelNode As TelescopeTreeNode
            Dim tNode As TelescopeTreeNode = Nothing
            ' The loop stops at the first root whose subtree contains the text, so a match under
            ' an earlier root wins.
            For Each topLevelNode In TreeView1.Nodes
                tNode = Lense.FindNodeByText(topLevelNode, "Presentation Layer...")
                If (Not tNode Is Nothing) Then
                    Exit For
                End If
            Next
            If (Not Information.IsNothing(tNode)) Then
                TreeView1.SelectedNode = tNode
                TreeView1.Visible = False
                Telescope.Settings.SetTreeSelection(tNode)
            End If
            If (Me.Telescope.Settings.Zoom(TelescopeLevels.PresLayer_Pages, CType(Me.TreeView1.SelectedNode, TelescopeShared.TelescopeTreeNode))) Then
                _treeUpdateInProgress = True
                Me.Telescope.PopulateTree(Me.TreeView1, Nothing, NodeTypes.Invalid)
                _treeUpdateInProgress = False
            End If
        Catch ex As Exception
            _treeUpdateInProgress = False
        End Try
    End Sub

    ''' <summary>
    ''' Selects the "Business Layer..." node among the roots and zooms to the business-layer classes
    ''' level. Repopulation passes nodeTextToSelect and nodeTypeToSelect so PopulateTree can
    ''' preselect a node. Returns False when the layer node is missing or an exception occurs.
    ''' </summary>
    Private Function NavigateToMethodsInBusinessLayer(ByVal codePath As String, Optional ByVal nodeTextToSelect As String = Nothing, Optional ByVal nodeTypeToSelect As TelescopeShared.NodeTypes = TelescopeShared.NodeTypes.Invalid) As Boolean
        Try
            ' Browser updates stay off while the intermediate layer node is selected. They are
            ' switched back on just before Zoom, so only the final level can update the browser.
            Telescope.Settings.UpdateWebBrowser = False
            Dim topLevelNode As TelescopeTreeNode
            Dim tNode As TelescopeTreeNode = Nothing
            For Each topLevelNode In TreeView1.Nodes
                tNode = Lense.FindNodeByText(topLevelNode, "Business Layer...")
                If (Not tNode Is Nothing) Then
                    Exit For
                End If
            Next
            If (Not Information.IsNothing(tNode)) Then
                TreeView1.SelectedNode = tNode
                TreeView1.Visible = False
                Telescope.Settings.SetTreeSelection(tNode)
            Else
                Return False
            End If
            Telescope.Settings.UpdateWebBrowser = True
            If (Telescope.Settings.Zoom(TelescopeLevels.BusinessLayer_Classes, CType(TreeView1.SelectedNode, TelescopeShared.TelescopeTreeNode))) Then
                _treeUpdateInProgress = True
                Telescope.PopulateTree(TreeView1, nodeTextToSelect, nodeTypeToSelect)
                _treeUpdateInProgress = False
            End If
            UpdateAll()
        Catch ex As Exception
            _treeUpdateInProgress = False
            Return False
        Finally
            ' Finally restores UpdateWebBrowser to True on every exit, including the early Return
            ' False when the layer node is missing.
            Telescope.Settings.UpdateWebBrowser = True
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Same sequence as the business-layer navigation, but the target is the "Data Access Layer..."
    ''' node and the tables-and-views level. The result value and the UpdateWebBrowser handling
    ''' follow the same rules.
    ''' </summary>
    Private Function NavigateToMethodsInDataAccessLayer(ByVal codePath As String, Optional ByVal nodeTextToSelect As String = Nothing, Optional ByVal nodeTypeToSelect As TelescopeShared.NodeTypes = TelescopeShared.NodeTypes.Invalid) As Boolean
        Try

            Telescope.Settings.UpdateWebBrowser = False
            Dim topLevelNode As TelescopeTreeNode
            Dim tNode As TelescopeTreeNode = Nothing
            For Each topLevelNode In TreeView1.Nodes
                tNode = Lense.FindNodeByText(topLevelNode, "Data Access Layer...")
                If (Not tNode Is Nothing) Then
                    Exit For
                End If
            Next


            If (Not Information.IsNothing(tNode)) Then
                TreeView1.SelectedNode = tNode
                TreeView1.Visible = False
                Telescope.Settings.SetTreeSelection(tNode)
            Else
                Return False
            End If
            Telescope.Settings.UpdateWebBrowser = True

            If (Telescope.Settings.Zoom(TelescopeLevels.DBLayer_TablesAndViews, CType(TreeView1.SelectedNode, TelescopeShared.TelescopeTreeNode))) Then
                _treeUpdateInProgress = True
                Telescope.PopulateTree(TreeView1, nodeTextToSelect, nodeTypeToSelect)
                _treeUpdateInProgress = False
            End If
            UpdateAll()
        Catch ex As Exception
            _treeUpdateInProgress = False
            Return False
        Finally
            Telescope.Settings.UpdateWebBrowser = True
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Zooms to the stored-procedures level and then selects the procedure whose node text is the
    ''' file name without its extension. For example, "C:\sp\GetOrders.sql" is looked up as
    ''' "GetOrders". Returns False if either the "Stored Procedures..." node or the procedure node
    ''' is missing. This method does not change UpdateWebBrowser.
    ''' </summary>
    Private Function NavigateToStoredProceduresLevel(ByVal storedProcedureFile As String) As Boolean
        Try
            Dim codeTNode As TelescopeTreeNode
            Dim topLevelNode As TelescopeTreeNode
            Dim tNode As TelescopeTreeNode = Nothing
            For Each topLevelNode In TreeView1.Nodes
                tNode = Lense.FindNodeByText(topLevelNode, "Stored Procedures...")
                If (Not tNode Is Nothing) Then
                    Exit For
                End If
            Next
            If (Not Information.IsNothing(tNode)) Then
                TreeView1.SelectedNode = tNode
                TreeView1.Visible = False
                Telescope.Settings.SetTreeSelection(tNode)
            Else
                Return False
            End If

            If (Telescope.Settings.Zoom(TelescopeLevels.SprocLayer_StoredProcedures, CType(Me.TreeView1.SelectedNode, TelescopeTreeNode))) Then
                _treeUpdateInProgress = True
                Telescope.PopulateTree(TreeView1, Nothing, NodeTypes.Invalid)
                _treeUpdateInProgress = False
            End If
            ' The procedure is searched from TopNode, the first visible node of the newly
            ' populated tree, not from every root.
            codeTNode = Lense.FindNodeByText(CType(TreeView1.TopNode, TelescopeTreeNode), System.IO.Path.GetFileNameWithoutExtension(storedProcedureFile))
            If (Not Information.IsNothing(codeTNode)) Then
                TreeView1.SelectedNode = codeTNode
                TreeView1.Visible = False
                Telescope.Settings.SetTreeSelection(codeTNode)
            Else
                Return False
            End If

            UpdateAll()
        Catch ex As Exception
            _treeUpdateInProgress = False
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Walks from the presentation layer down to one page's classes and controls. The page node's
    ''' text is the file name of the path returned by GetAscxAspxPath, plus "...". For example, if
    ''' that path ends in "Orders.aspx", the node searched for is "Orders.aspx...". Returns False
    ''' when a node is missing, when zooming in is refused, or when an exception occurs.
    ''' </summary>
    Private Function NavigateToClassesAndControlsLevel(ByVal fullPathToPage As String) As Boolean
        Dim codeTNode As TelescopeTreeNode
        Try
            Dim prefix As String = IO.Path.GetFileName(DesignerMainTabControl.GetAscxAspxPath(fullPathToPage))
            Telescope.Settings.UpdateWebBrowser = False
            codeTNode = Lense.FindNodeByText(CType(TreeView1.TopNode, TelescopeTreeNode), "Presentation Layer...")
            If (Not Information.IsNothing(codeTNode)) Then
                TreeView1.SelectedNode = codeTNode
                TreeView1.Visible = False
                Telescope.Settings.SetTreeSelection(codeTNode)
            Else
                Return False
            End If

            If (Telescope.Settings.Zoom(TelescopeLevels.PresLayer_Pages, CType(Me.TreeView1.SelectedNode, TelescopeTreeNode))) Then
                _treeUpdateInProgress = True
                Telescope.PopulateTree(TreeView1, Nothing, NodeTypes.Invalid)
                _treeUpdateInProgress = False
            End If

            codeTNode = Lense.FindNodeByText(CType(TreeView1.TopNode, TelescopeTreeNode), prefix + "...")
            If (Not Information.IsNothing(codeTNode)) Then
                TreeView1.SelectedNode = codeTNode
                TreeView1.Visible = False
                Telescope.Settings.SetTreeSelection(codeTNode)
            Else
                Return False
            End If
            ' When zoom-in is refused, this exits with UpdateWebBrowser still False. The Finally
            ' block restores it.
            If (Not IsZoomInAllowed()) Then
                ActionForCannotZoomIn()
                UpdateAll()
                TreeView1.Visible = True
                Return False
            End If
            Telescope.Settings.UpdateWebBrowser = True

            If (Telescope.Settings.Zoom(TelescopeLevels.PresLayer_PageAndControls, CType(Me.TreeView1.SelectedNode, TelescopeTreeNode))) Then
                _treeUpdateInProgress = True
                ' The ending is compared case-insensitively. A path such as "OrdersControls.vb"
                ' preselects a record-control node, while "Orders.aspx.vb" preselects the
                ' page-class node.
                If (InvariantUCase(fullPathToPage).EndsWith(InvariantUCase("controls.vb")) OrElse InvariantUCase(fullPathToPage).EndsWith(InvariantUCase("controls.cs"))) Then
                    Telescope.PopulateTree(TreeView1, Nothing, NodeTypes.RecordControl)
                Else
                    Telescope.PopulateTree(TreeView1, Nothing, NodeTypes.PageClass)
                End If
                _treeUpdateInProgress = False
            End If


            UpdateAll()
        Catch ex As Exception
            _treeUpdateInProgress = False
            Return False
        Finally
            Telescope.Settings.UpdateWebBrowser = True
        End Try
        Return True
    End Function

#Region "Buttons"
    Private Sub btnCollapse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.TreeView1.CollapseAll()
    End Sub

    ''' <summary>
    ''' Toggles the TelescopeSettings expanded flag, then expands or collapses the whole tree. The
    ''' button caption and icon are changed to offer the opposite action.
    ''' </summary>
    Private Sub btnExpand_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnExpand.Click
        Dim oldImage As Image = btnExpand.Image
        If (Not TelescopeSettings.IsTreeExpanded) Then
            TelescopeSettings.IsTreeExpanded = Not TelescopeSettings.IsTreeExpanded
            TreeView1.ExpandAll()
            btnExpand.Text = "Collapse Tree"
            btnExpand.Image = Image.FromFile(Me.Telescope.ImageFilepathFromFilename("CodeTelescopeButtonIconCollapseTree.gif"))
        Else
            TelescopeSettings.IsTreeExpanded = Not TelescopeSettings.IsTreeExpanded
            TreeView1.CollapseAll()
            btnExpand.Text = "Expand Tree "
            btnExpand.Image = Image.FromFile(Me.Telescope.ImageFilepathFromFilename("CodeTelescopeButtonIconExpandTree.gif"))
        End If
        ' Each click loads a new Image from file, so the image it replaces is disposed to release
        ' its resources.
        If (Not oldImage Is Nothing) Then oldImage.Dispose()
        TreeView1.Focus()
    End Sub

    ''' <summary>
    ''' ToggleShowAll and UpdateAll run before the caption changes, so the caption describes the
    ''' state after the toggle. For example, when ShowAll was False, the tree is refreshed with
    ''' everything shown and the button then offers "Hide Advanced".
    ''' </summary>
    Private Sub btnAdvanced_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAdvanced.Click
        Dim oldImage As Image = btnAdvanced.Image
        If (Not TelescopeSettings.ShowAll) Then
            Me.Telescope.Settings.ToggleShowAll()
            UpdateAll()
            btnAdvanced.Text = "Hide Advanced"
            btnAdvanced.Image = Image.FromFile(Me.Telescope.ImageFilepathFromFilename("CodeTelescopeButtonIconHideAdvanced.gif"))
        Else
            Me.Telescope.Settings.ToggleShowAll()
            UpdateAll()
            btnAdvanced.Text = "Show Advanced"
            btnAdvanced.Image = Image.FromFile(Me.Telescope.ImageFilepathFromFilename("CodeTelescopeButtonIconShowAdvanced.gif"))
        End If
        If (Not oldImage Is Nothing) Then oldImage.Dispose()
        TreeView1.Focus()
    End Sub

    ''' <summary>
    ''' Shows every item of the control's ContextMenu and lets UpdateMenus adjust them only when
    ''' IsTreeNodeSelected is set. Otherwise all items are hidden. The flag is cleared after every
    ''' popup, so it must be set again before the next one.
    ''' </summary>
    Private Sub ContextMenuCode_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles ContextMenuCode.Popup
        Dim menuItem As MenuItem
        If IsTreeNodeSelected Then
            Dim menuItemCollection As Menu.MenuItemCollection = Me.ContextMenu.MenuItems
            For Each menuItem In menuItemCollection
                menuItem.Visible = True
            Next
            UpdateMenus()
        Else
            Dim menuItemCollection As Menu.MenuItemCollection = Me.ContextMenu.MenuItems
            For Each menuItem In menuItemCollection
                menuItem.Visible = False
            Next
        End If
        IsTreeNodeSelected = False
    End Sub

    Private Sub btnInsertCode_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnInsertCode.Click
        ' Forwards to the context-menu item so the button and the menu share one insert-code path.
        miInsertCode.PerformClick()
    End Sub

    ''' <summary>
    ''' Reads the tooltip stored inside a node's own XML file. The XmlResolver is set to Nothing so
    ''' external references in the file are not resolved. For example, the text "Shows orders; Right
    ''' click to see other options" loses " Right click to see other options", giving "Shows
    ''' orders;", and then every semicolon is removed, giving "Shows orders". Returns "" when there
    ''' is no /CodeTelescope/tooltip element.
    ''' </summary>
    Private Function GetToolTipInFile(ByVal file As String) As String
        Dim objXmlDocument As New Xml.XmlDocument()
        objXmlDocument.XmlResolver = Nothing
        objXmlDocument.Load(file)
        Dim tooltip As String = ""
        If Not Information.IsNothing(objXmlDocument) Then
            'get tooltip
            Dim path As String = "/CodeTelescope/tooltip"
            Dim toolTipNode As Xml.XmlNode
            toolTipNode = objXmlDocument.SelectSingleNode(path)
            If Not Information.IsNothing(toolTipNode) Then
                Dim strippedData As String = toolTipNode.InnerText.ToString()
                'Should not display the words "Right click to see other options".
                If (toolTipNode.InnerText.Contains("Right click to see other options")) Then
                    strippedData = toolTipNode.InnerText.Replace(" Right click to see other options", String.Empty)
                End If
                Return strippedData.Replace(";", "")
            Else
                Return ""
            End If
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Picks the tooltip for the current layer and magnification depth from HeadingContents.xml.
    ''' The XPath is built from both values. For example, the presentation layer at depth 2 gives
    ''' "/codeTelescope/presentation/levelTwo". Depths of 3 or more map to levelThree. Any layer
    ''' other than presentation or database uses "sp/", with levelZero for depth 0 and levelOne for
    ''' every other depth.
    ''' </summary>
    Private Function GetToolTipBasedOnCurrentDepthAndLayerSelected(ByVal usePrimaryToolTip As Boolean, Optional ByVal getClassToolTip As Boolean = False) As String
        Dim layer As TelescopeLevels = Telescope.Settings.Layer
        Dim depth As Integer = Telescope.Settings.MagnificationDepth
        Dim toolTip As String = ""
        Dim objXmlDocument As New Xml.XmlDocument()
        objXmlDocument.XmlResolver = Nothing
        ' The file path is relative to codeTelescopeApplicationFolder, so that folder must contain
        ' DesignerUI\CodeTelescope\XML\HeadingContents.xml.
        objXmlDocument.Load(Me.codeTelescopeApplicationFolder + "\DesignerUI\CodeTelescope\XML\HeadingContents.xml")
        If Not Information.IsNothing(objXmlDocument) Then
            'get tooltip
            Dim path As String = "/codeTelescope/"
            If (layer = TelescopeLevels.Layers_PresentationLayer) Then
                path = path + "presentation/"
                If (depth = 0) Then
                    path = path + "levelZero"
                ElseIf (depth = 1) Then
                    path = path + "levelOne"
                ElseIf (depth = 2) Then
                    path = path + "levelTwo"
                Else
                    path = path + "levelThree"
                End If
            ElseIf (layer = TelescopeLevels.Layers_DatabaseLayer) Then
                path = path + "dataAccess/"
                If (depth = 0) Then
                    path = path + "levelZero"
                ElseIf (depth = 1) Then
                    path = path + "levelOne"
                ElseIf (depth = 2) Then
                    path = path + "levelTwo"
                Else
                    path = path + "levelThree"
                End If
            Else
                path = path + "sp/"
                If (depth = 0) Then
                    path = path + "levelZero"
                Else
                    path = path + "levelOne"
                End If
            End If
            Dim toolTipNode As Xml.XmlNode
            toolTipNode = objXmlDocument.SelectSingleNode(path)
            If Not Information.IsNothing(toolTipNode) Then
                Dim toolTipNodes As Xml.XmlNodeList = toolTipNode.ChildNodes
                Dim tempNode As Xml.XmlNode
                ' Child elements are compared with the chosen name case-insensitively, and the
                ' last matching child wins. usePrimaryToolTip takes precedence over
                ' getClassToolTip. With neither flag set, alternateTooltip is used.
                For Each tempNode In toolTipNodes
                    Dim nodeName As String = ""
                    If (usePrimaryToolTip) Then
                        nodeName = InvariantUCase("tooltip")
                    ElseIf (getClassToolTip) Then
                        nodeName = InvariantUCase("classTooltip")
                    Else
                        nodeName = InvariantUCase("alternateTooltip")
                    End If
                    If tempNode.Name.ToUpper(System.Globalization.CultureInfo.InvariantCulture).Equals(nodeName) Then
                        Dim strippedData2 As String = tempNode.InnerText.ToString()
                        'Should not display the words "Right click to see other options".
                        If (tempNode.InnerText.Contains("Right click to see other options")) Then
                            ' Here the phrase is removed together with its leading "; ", and other
                            ' semicolons are kept. This differs from GetToolTipInFile.
                            strippedData2 = tempNode.InnerText.Replace("; Right click to see other options", String.Empty)
                        End If
                        toolTip = strippedData2
                    End If
                Next
            End If
        End If
        Return toolTip
    End Function

    ''' <summary>
    ''' Only non-null leaf nodes get a tooltip. GetNodeCount(False) counts direct children only, so
    ''' any node with at least one child returns False.
    ''' </summary>
    Private Function ShouldToolTipBeVisible(ByVal underLyingNode As TelescopeTreeNode) As Boolean
        If (Information.IsNothing(underLyingNode)) Then
            Return False
        End If
        If (underLyingNode.GetNodeCount(False) > 0) Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Presentation-only node types (HTML, image, radio button, pagination, text, header, footer,
    ''' menu) return False, which selects the alternate tooltip. A null node or any other type
    ''' returns True, which selects the primary tooltip.
    ''' </summary>
    Private Function GetPrimaryToolTip(ByVal underLyingNode As TelescopeTreeNode) As Boolean
        If Information.IsNothing(underLyingNode) Then
            Return True
        End If

        If underLyingNode.Type = NodeTypes.Html OrElse _
            underLyingNode.Type = NodeTypes.Image OrElse _
            underLyingNode.Type = NodeTypes.RadioButton OrElse _
            underLyingNode.Type = NodeTypes.Pagination OrElse _
            underLyingNode.Type = NodeTypes.Text OrElse _
            underLyingNode.Type = NodeTypes.Header OrElse _
            underLyingNode.Type = NodeTypes.Footer OrElse _
            underLyingNode.Type = NodeTypes.Menu Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Holds the pointer position in TreeView1 client coordinates. It is updated on every mouse
    ''' move over the tree.
    ''' </summary>
    Friend Property CurrentMousePosition() As Point
        Get
            Return _currentMousePosition
        End Get
        Set(ByVal value As Point)
            _currentMousePosition = value
        End Set
    End Property

    ''' <summary>
    ''' Keeps a 24-pixel strip at the top of tabsPanel and fills the rest with the navigator. For
    ''' example, a 300x200 panel gives a 300x176 navigator at (0, 24).
    ''' </summary>
    Private Sub tabsPanel_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles tabsPanel.Resize
        tabsNavigator.Size = New Size(tabsPanel.Size.Width, tabsPanel.Size.Height - 24)
        tabsNavigator.Location = New Point(0, 24)
    End Sub

    ''' <summary>
    ''' Records the mouse position on every move, but recomputes the tooltip only when the node
    ''' under the pointer changes, so the XML files are not reloaded on each mouse move.
    ''' </summary>
    Private Sub TreeView1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TreeView1.MouseMove
        Dim underLyingNode As TreeNode = TreeView1.GetNodeAt(e.X, e.Y)
        Me.CurrentMousePosition = New Point(e.X, e.Y)

        ' u keeps the node from the previous move and is compared by reference. Moving within the
        ' same node, or staying over empty space (Nothing), returns early.
        If underLyingNode Is u Then Return
        u = underLyingNode

        If u Is Nothing Then
            treeViewToolTip.SetToolTip(Me.TreeView1, "")
            Return
        Else
            ' The cast requires every node in TreeView1 to be a TelescopeTreeNode. A plain
            ' TreeNode would throw InvalidCastException here.
            Dim telescopeNode As TelescopeTreeNode = CType(u, TelescopeTreeNode)

            Dim underLyingNodePath As String = telescopeNode.Value
            Dim toolTip As String = ""
            ' Nodes that fail the leaf check keep toolTip as "", which clears the tooltip at the
            ' end.
            If Not ShouldToolTipBeVisible(telescopeNode) Then
            Else
                Dim primaryToolTip As Boolean = True
                primaryToolTip = GetPrimaryToolTip(telescopeNode)

                'If node is file
                If (System.IO.File.Exists(underLyingNodePath)) Then
                    ' A node backed by an existing file uses that file's own tooltip only at the
                    ' deepest magnification of the presentation or database layer, meaning depth
                    ' equals AvailableMagnifications.Count - 1 (depth 3 when there are 4
                    ' magnifications). Everywhere else it uses the heading tooltip for its level.
                    If (Me.Telescope.Settings.Layer = TelescopeLevels.Layers_PresentationLayer And Me.Telescope.Settings.MagnificationDepth = Me.Telescope.Settings.AvailableMagnifications.Count - 1) OrElse (Me.Telescope.Settings.Layer = TelescopeLevels.Layers_DatabaseLayer And Me.Telescope.Settings.MagnificationDepth = Me.Telescope.Settings.AvailableMagnifications.Count - 1) Then
                        toolTip = GetToolTipInFile(underLyingNodePath)
                    Else
                        toolTip = GetToolTipBasedOnCurrentDepthAndLayerSelected(primaryToolTip)
                    End If
                ElseIf (telescopeNode.Type = TelescopeShared.NodeTypes.TableControl OrElse telescopeNode.Type = TelescopeShared.NodeTypes.RecordControl OrElse telescopeNode.Type = TelescopeShared.NodeTypes.PageClass) Then
                    ' Table-control, record-control and page-class nodes that are not files always
                    ' use the classTooltip entry for the current level.
                    toolTip = GetToolTipBasedOnCurrentDepthAndLayerSelected(False, True)
                Else
                    toolTip = GetToolTipBasedOnCurrentDepthAndLayerSelected(primaryToolTip)
                End If
            End If
            ' The tooltip is set on the whole tree control, not on each node, so the text must be
            ' replaced each time the hovered node changes.
            treeViewToolTip.SetToolTip(Me.TreeView1, toolTip)
        End If
    End Sub

#End Region

End Class
End Namespace
