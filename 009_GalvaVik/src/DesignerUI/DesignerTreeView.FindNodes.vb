Imports System.IO
Imports GalvaVik.Designer

Namespace DesignerUI
Partial Friend Class DesignerTreeView
    Inherits ComponentFactory.Krypton.Navigator.KryptonNavigator

    ' This boolean keeps track of whether the entire database layer node has been refreshed even once.


    Private Sub InitializeDatabaseLayerNode(ByVal parentNode As DesignerTreeNode)
        Try

            ' Existing children are marked dirty before anything is re-added. The Prune at the end
            ' runs only when no placeholder was added.
            SetSubtreeDirty(parentNode)

            Dim parentFolder As String = CType(parentNode.Tag, String)
            If Directory.Exists(parentFolder) Then
                Dim folders As String() = Directory.GetDirectories(parentFolder)
                For Each folder As String In folders
                    Dim name As String = folder.Substring(folder.LastIndexOf("\") + 1)
                    ' The Database Layer root lists only .sql files, and its subfolders are not
                    ' shown. For any other node, the first subfolder adds a single placeholder
                    ' tagged with that folder and the method returns, so real contents are read
                    ' only by a later refresh.
                    If (parentNode IsNot Me.DatabaseLayerNode) Then
                        ' Add a folder node.
                        Dim node As DesignerTreeNode = Me.AddNodeToDBTree(parentNode, "Refreshing Stored Procedures", _
                            DesignerTreeNode.TreeNodeImageIndex.StoredProcedureFolder, DesignerTreeNode.TreeNodeImageIndex.StoredProcedureFolder, _
                            DesignerTreeNode.TreeNodeType.Generic, DesignerTreeNode.TreeNodeStatusType.Inactive, False)
                        node.Tag = folder
                        'Add the stored procedures to the tree lazily.
                        Return
                    End If
                Next

                Dim files As String() = Directory.GetFiles(parentFolder)
                For Each xmlFile As String In files
                    Dim name As String = xmlFile.Substring(xmlFile.LastIndexOf("\") + 1)
                    Dim node As DesignerTreeNode = Nothing
                    ' Only names ending in lowercase ".sql" count. The first one adds a
                    ' placeholder tagged with that file and returns, so reaching the Prune below
                    ' means no placeholder was added in this call.
                    If name.EndsWith(".sql") Then
                        node = Me.AddNodeToDBTree(parentNode, "Refreshing Stored Procedures", _
                       DesignerTreeNode.TreeNodeImageIndex.StoredProcedureFolder, DesignerTreeNode.TreeNodeImageIndex.StoredProcedureFolder, _
                           DesignerTreeNode.TreeNodeType.Generic, DesignerTreeNode.TreeNodeStatusType.Inactive, False)
                    End If
                    If Not IsNothing(node) Then
                        node.Tag = xmlFile
                        _databaseLayerNodeNotRefreshYet = True
                        'Add the stored procedures to the tree lazily.
                        Return
                    End If
                Next
            End If
            If Not IsNothing(parentNode) Then
                Prune(parentNode, False)
            End If
            _databaseLayerNodeNotRefreshYet = True
        Catch ex As Exception
            MessageBox.Show("Unable to refresh tree. " & ex.Message, "Unable To Refresh Tree", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub


    ''' <summary>
    ''' Refresh the contents of the Database Layer node.
    ''' </summary>
    ''' <param name="parentNode">Node to refresh the children of.</param>
    ''' <param name="refreshOnlyIfExpanded">If True, only refresh node if exended.</param>
    Private Sub RefreshDatabaseLayerNode(ByVal parentNode As DesignerTreeNode, Optional ByVal refreshOnlyIfExpanded As Boolean = True)
        Try
            dbTree.SuspendLayout()
            ' With refreshOnlyIfExpanded False the placeholder pass runs first, and the full scan
            ' below always follows, whether the node is expanded or not.
            If Not refreshOnlyIfExpanded Then
                InitializeDatabaseLayerNode(parentNode)
            Else
                ' A node with no children only gets its placeholder here. The Finally still calls
                ' ResumeLayout on this Return and on every other one.
                If parentNode.Nodes.Count = 0 Then
                    InitializeDatabaseLayerNode(parentNode)
                    Return 'perf hack
                End If
            End If

            ' A collapsed node keeps what it has, and the flag records that its real contents are
            ' still unread.
            If Not parentNode.IsExpanded Then
                If refreshOnlyIfExpanded Then
                    _databaseLayerNodeNotRefreshYet = True
                    Return
                End If
            End If

            SetSubtreeDirty(parentNode)

            Dim parentFolder As String = CType(parentNode.Tag, String)
            If Directory.Exists(parentFolder) Then
                Dim folders As String() = Directory.GetDirectories(parentFolder)
                For Each folder As String In folders
                    Dim name As String = folder.Substring(folder.LastIndexOf("\") + 1)
                    If (parentNode IsNot Me.DatabaseLayerNode) Then
                        ' Add a folder node.
                        Dim node As DesignerTreeNode = Me.AddNodeToDBTree(parentNode, name, _
                            DesignerTreeNode.TreeNodeImageIndex.ClosedFolder, DesignerTreeNode.TreeNodeImageIndex.ClosedFolder, _
                            DesignerTreeNode.TreeNodeType.Folder, DesignerTreeNode.TreeNodeStatusType.Active, False)
                        node.Tag = folder
                        ' The recursion uses the default refreshOnlyIfExpanded = True, so a
                        ' subfolder with no children only gets placeholders, and a collapsed one
                        ' is left as it is.
                        RefreshDatabaseLayerNode(node)
                    End If
                Next

                Dim files As String() = Directory.GetFiles(parentFolder)
                For Each Sql As String In files
                    Dim name As String = Sql.Substring(Sql.LastIndexOf("\") + 1)
                    Dim node As DesignerTreeNode = Nothing
                    If name.EndsWith(".sql") Then
                        node = Me.AddNodeToDBTree(parentNode, name, DesignerTreeNode.TreeNodeImageIndex.StoredProcedure, DesignerTreeNode.TreeNodeImageIndex.StoredProcedure, _
                               DesignerTreeNode.TreeNodeType.Sql, DesignerTreeNode.TreeNodeStatusType.Active, False)
                    End If
                    If Not IsNothing(node) Then
                        node.Tag = Sql
                    End If
                Next

            End If
            If Not IsNothing(parentNode) Then
                Prune(parentNode, False)
            End If
            ' Cleared only after a full scan. Every early exit either sets the flag or leaves it
            ' as it was.
            _databaseLayerNodeNotRefreshYet = False
        Catch ex As Exception
            MessageBox.Show("Unable to refresh tree. " & ex.Message, "Unable To Refresh Tree", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Finally
            dbTree.ResumeLayout()
        End Try
    End Sub


    Private Sub RefreshBaseClassFilesNode(ByVal parentNode As DesignerTreeNode)
        Try
            Dim parentFolder As String = CType(parentNode.Tag, String)
            If Directory.Exists(parentFolder) Then
                Dim folders As String() = Directory.GetDirectories(parentFolder)
                For Each folder As String In folders
                    Dim name As String = folder.Substring(folder.LastIndexOf("\") + 1)
                    ' Only a folder named exactly "obj" is skipped. Unlike the database layer,
                    ' subfolders here are filled eagerly by recursion at any depth.
                    If name <> "obj" Then
                        ' Add a folder node.
                        Dim node As DesignerTreeNode = Me.AddNodeToCodeTree(parentNode, name, _
                                DesignerTreeNode.TreeNodeImageIndex.ClosedFolder, DesignerTreeNode.TreeNodeImageIndex.ClosedFolder, _
                                DesignerTreeNode.TreeNodeType.Folder, DesignerTreeNode.TreeNodeStatusType.Active, False)
                        node.Tag = folder
                        RefreshBaseClassFilesNode(node)
                    End If
                Next

                Dim files As String() = Directory.GetFiles(parentFolder)
                For Each xmlFile As String In files
                    Dim name As String = xmlFile.Substring(xmlFile.LastIndexOf("\") + 1)
                    Dim node As DesignerTreeNode = Nothing
                    ' Only .vb and .cs files get nodes, and the suffix test is case-sensitive, so
                    ' "Class.VB" is left out.
                    If name.EndsWith(".vb") Then
                        node = Me.AddNodeToCodeTree(parentNode, name, _
                         DesignerTreeNode.TreeNodeImageIndex.VBClase, DesignerTreeNode.TreeNodeImageIndex.VBClase, _
                            DesignerTreeNode.TreeNodeType.VisualBasicClass, DesignerTreeNode.TreeNodeStatusType.Active, False)
                    ElseIf name.EndsWith(".cs") Then
                        node = Me.AddNodeToCodeTree(parentNode, name, _
                         DesignerTreeNode.TreeNodeImageIndex.CSClass, DesignerTreeNode.TreeNodeImageIndex.CSClass, _
                         DesignerTreeNode.TreeNodeType.CSharpClass, DesignerTreeNode.TreeNodeStatusType.Active, False)
                    End If
                    If Not IsNothing(node) Then
                        node.Tag = xmlFile
                    End If
                Next

            End If

            ' The cached node is cleared only when this call was for that exact node and the node
            ' is still dirty. Calls for its subfolders never clear it.
            If (parentNode Is Me._baseClassFilesNode) AndAlso parentNode.IsDirty Then
                Me._baseClassFilesNode = Nothing
            End If
        Catch ex As Exception
            MessageBox.Show("Unable to refresh tree. " & ex.Message, "Unable To Refresh Tree", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    ''' <summary>
    ''' Given a url does a BFS on your code and data tree for the
    ''' node with the smallest depth that has the last part of this url
    ''' as path.
    ''' </summary>
    ''' <param name="url">Relative Path of node to search.</param>
    ''' <returns>Returns DesignerTreeNode if found or nothing</returns>
    Friend Function FindNodeByRelativeUrl(ByVal url As String) As DesignerTreeNode
        Dim foundNode As DesignerTreeNode = Nothing
        If (url Is Nothing) OrElse (url.Trim() = "") Then
            Return Nothing 'An empty string always matches so better to return a null object
        End If

        ' Forward slashes become backslashes to match the folder and file paths stored in the
        ' Tags. The code tree is searched before the database tree, so a code tree match wins.
        Dim tempUrl As String = url.Replace("/"c, "\"c)

        ' Now we search the code tree.
        For Each childNode As DesignerTreeNode In codeTree.Nodes
            foundNode = FindNodeByUrlInSubtree(tempUrl, childNode)
            If foundNode IsNot Nothing Then
                Return foundNode
            End If
        Next

        ' Then we search the database tree.
        For Each childNode As DesignerTreeNode In dbTree.Nodes
            foundNode = FindNodeByUrlInSubtree(tempUrl, childNode)
            If foundNode IsNot Nothing Then
                Return foundNode
            End If
        Next

        Return foundNode
    End Function

    ''' <summary>
    ''' Given a subtree and a node does a BFS within that subtree for the
    ''' node with the smallest depth that has the last part of this url
    ''' as path.
    ''' </summary>
    ''' <param name="url">Relative Path of node to search.</param>
    ''' <param name="node">The "top" node.</param>
    ''' <returns></returns>
    Private Function FindNodeByUrlInSubtree(ByVal url As String, ByVal node As DesignerTreeNode) As DesignerTreeNode
        Dim foundNode As DesignerTreeNode = Nothing
        ' The leading backslash anchors the match at a path segment. "Home.aspx" becomes
        ' "\Home.aspx", which matches a Tag ending in "\Pages\Home.aspx" but not one ending in
        ' "MyHome.aspx".
        If Not url.StartsWith("\") Then
            url = "\" & url
        End If

        If Not IsNothing(node.Tag) Then
            ' Both sides are upper-cased invariantly, so matching ignores case. The Tag is
            ' compared through ToString, "/" as "\" (paths on Mono). A node without a Tag is not matched, but its children are
            ' still searched.
            If BaseClasses.Utils.StringUtils.InvariantUCase(node.Tag.ToString.Replace("/"c, "\"c)).EndsWith(BaseClasses.Utils.StringUtils.InvariantUCase(url), StringComparison.InvariantCulture) Then
                Return node
            End If
        End If

        ' The search is depth-first and pre-order: a node, then each child's whole subtree in
        ' order. The first match returned need not be the shallowest one.
        For Each childNode As DesignerTreeNode In node.Nodes
            foundNode = FindNodeByUrlInSubtree(url, childNode)
            If foundNode IsNot Nothing Then
                Return foundNode
            End If
        Next

        Return foundNode
    End Function

    ''' <summary>
    ''' Given a subtree and a node does a BFS within that subtree for the
    ''' node with the smallest depth that has the last part of this url
    ''' as path.
    ''' </summary>
    ''' <param name="nodeText">Text of node to search.</param>
    ''' <param name="searchSubTree">If true do a BFS for the node.</param>
    ''' <returns></returns>
    Friend Function FindPresentationLayerNode(ByVal nodeText As String, ByVal searchSubTree As Boolean) As DesignerTreeNode
        Dim foundNode As DesignerTreeNode = Nothing

        foundNode = FindNodeByName(PresentationLayerNode, nodeText, searchSubTree)

        Return foundNode
    End Function

    ''' <summary>
    ''' Given a subtree and a node does a BFS within that subtree for the
    ''' node with the smallest depth that has the last part of this url
    ''' as path.
    ''' </summary>
    ''' <param name="nodeText">Text of node to search.</param>
    ''' <param name="searchSubTree">If true do a BFS for the node.</param>
    ''' <returns></returns>
    Friend Function FindDataAccessLayerNode(ByVal nodeText As String, ByVal searchSubTree As Boolean) As DesignerTreeNode
        Dim foundNode As DesignerTreeNode = Nothing

        foundNode = FindNodeByName(DataAccessLayerNode, nodeText, searchSubTree)

        Return foundNode
    End Function

    ''' <summary>
    ''' Given a subtree and a node does a BFS within that subtree for the
    ''' node with the smallest depth that has the last part of this url
    ''' as path.
    ''' </summary>
    ''' <param name="nodeText">Text of node to search.</param>
    ''' <param name="searchSubTree">If true do a BFS for the node.</param>
    ''' <returns></returns>
    Friend Function FindBusinessLayerNode(ByVal nodeText As String, ByVal searchSubTree As Boolean) As DesignerTreeNode
        Dim foundNode As DesignerTreeNode = Nothing

        ' On framework 2.0 or 3.5 the business layer node is searched; otherwise the data access
        ' layer node is searched instead.
        If ApplicationFunctions.IsFrameWork20 OrElse ApplicationFunctions.IsFrameWork35 Then
            foundNode = FindNodeByName(BusinessLayerNode, nodeText, searchSubTree)
        Else
            foundNode = FindNodeByName(DataAccessLayerNode, nodeText, searchSubTree)
        End If

        Return foundNode
    End Function

    ''' <summary>
    ''' Given a subtree and a node does a BFS within that subtree for the
    ''' node with the smallest depth that has the last part of this url
    ''' as path.
    ''' </summary>
    ''' <param name="nodeText">Text of node to search.</param>
    ''' <param name="searchSubTree">If true do a BFS for the node.</param>
    ''' <returns></returns>
    Friend Function FindControllersNode(ByVal nodeText As String, ByVal searchSubTree As Boolean) As DesignerTreeNode
        Dim foundNode As DesignerTreeNode = Nothing

        foundNode = FindNodeByName(ControllersNode, nodeText, searchSubTree)

        Return foundNode
    End Function

    ''' <summary>
    '''  Given a name  and a root, do a BFS in the subtree and find the 
    '''  node with the smalles depth.
    ''' </summary>
    ''' <param name="rootNode"> root node of subtree to search.</param>
    ''' <param name="nodeText">text to search for.</param>
    ''' <returns></returns>
    Friend Function FindNodeByName(ByVal rootNode As DesignerTreeNode, ByVal nodeText As String, Optional ByVal searchSubTree As Boolean = False) As DesignerTreeNode
        If Not IsNothing(rootNode) Then
            ' A Nothing root, Nothing text or "" returns Nothing. Blank text such as " " is still
            ' passed to FindNode.
            If IsNothing(nodeText) OrElse nodeText.Equals("") Then
                Return Nothing
            End If

            ' Find a child node that has this as the text.
            Dim foundNode As PrunableTreeNode = rootNode.FindNode(nodeText, searchSubTree)
            If Not IsNothing(foundNode) Then
                ' CType throws InvalidCastException if FindNode returns a PrunableTreeNode that is
                ' not a DesignerTreeNode.
                Return CType(foundNode, DesignerTreeNode)
            End If
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Given the path of a class file, this function finds the node
    ''' in the business layer node of the tree.
    ''' </summary>
    ''' <param name="filePath">path of the class file.</param>
    ''' <returns></returns>
    Friend Function FindBusinessLayerNode(ByVal filePath As String) As DesignerTreeNode
        ' A business layer holding only its placeholder is filled first, but only when filePath
        ' starts with the node's Text.
        If filePath.StartsWith(BusinessLayerNode.Text) AndAlso (BusinessLayerNode.Nodes.Count = 1 AndAlso BusinessLayerNode.Nodes(0).Text = "Refreshing Business Layer Sub Folder") Then
            RefreshBusinessLayerNode(BusinessLayerNode, True)
        End If

        ' Only two levels are scanned: the layer's folders and their direct children. The node's
        ' whole Tag must equal filePath, ignoring case.
        For Each folderNode As DesignerTreeNode In BusinessLayerNode.Nodes
            For Each bizLogicNode As DesignerTreeNode In folderNode.Nodes

                If BaseClasses.Utils.StringUtils.InvariantUCase(CType(bizLogicNode.Tag, String)).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(filePath)) Then
                    Return bizLogicNode
                End If
            Next bizLogicNode
        Next folderNode

        Return Nothing
    End Function

    Friend Function FindNodeByNodePath(ByVal nodePath As String) As DesignerTreeNode
        ' These texts must match the placeholder names exactly, such as the "Refreshing Stored
        ' Procedures" node added in InitializeDatabaseLayerNode. A layer still showing only its
        ' placeholder is filled before the walk. Only the first layer whose Text starts nodePath
        ' is considered.
        If nodePath.StartsWith(BusinessLayerNode.Text) AndAlso (BusinessLayerNode.Nodes.Count = 1 AndAlso BusinessLayerNode.Nodes(0).Text = "Refreshing Business Layer Sub Folder") Then
            RefreshBusinessLayerNode(BusinessLayerNode, True)
        ElseIf nodePath.StartsWith(Me.DatabaseLayerNode.Text) AndAlso Me.DatabaseLayerNode.Nodes.Count = 1 AndAlso Me.DatabaseLayerNode.Nodes(0).Text = "Refreshing Stored Procedures" Then
            'Refresh database layer node.
            RefreshDatabaseLayerNode(Me.DatabaseLayerNode, False)
        ElseIf (Not IsNothing(ControllersNode)) AndAlso (nodePath.StartsWith(ControllersNode.Text) AndAlso ControllersNode.Nodes.Count = 1 AndAlso ControllersNode.Nodes(0).Text = "Refreshing Controllers") Then
            ' Refresh controllers node.
            RefreshControllersNode(ControllersNode, True)
        End If

        Dim foundNode As DesignerTreeNode = Nothing

        Dim pathComponents As String() = nodePath.Split(New Char() {"\"c})
        For i As Integer = 0 To pathComponents.Length - 1
            If i = 0 Then
                Dim curNode As DesignerTreeNode
                For Each curNode In codeTree.Nodes
                    ' The first component is matched as a case-insensitive substring of each
                    ' root's FullPath. The loops have no early exit, so the last match wins and a
                    ' matching database tree root overrides a code tree root.
                    If BaseClasses.Utils.StringUtils.InvariantUCase(curNode.FullPath).IndexOf(BaseClasses.Utils.StringUtils.InvariantUCase(pathComponents(i)), StringComparison.InvariantCulture) >= 0 Then
                        foundNode = curNode
                    End If
                Next
                For Each curNode In dbTree.Nodes
                    If BaseClasses.Utils.StringUtils.InvariantUCase(curNode.FullPath).IndexOf(BaseClasses.Utils.StringUtils.InvariantUCase(pathComponents(i)), StringComparison.InvariantCulture) >= 0 Then
                        foundNode = curNode
                    End If
                Next
            Else
                ' Each later component descends exactly one level. Once a component is missing,
                ' foundNode stays Nothing. Example: "A\B\C" finds a root containing "A", then its
                ' child "B", then that child's "C".
                If Not IsNothing(foundNode) Then
                    foundNode = CType(foundNode.FindNode(pathComponents(i), False), DesignerTreeNode)
                End If
            End If
        Next

        Return foundNode
    End Function

    Friend Sub SelectPresentationLayerNode(ByVal fileName As String)
        ' Only nodes one level below the presentation layer's folders are checked, by LayoutFile
        ' and ignoring case. All ancestors are expanded first so the selected node is visible.
        For Each folderNode As DesignerTreeNode In PresentationLayerNode.Nodes
            For Each node As DesignerTreeNode In folderNode.Nodes
                If BaseClasses.Utils.StringUtils.InvariantUCase(node.LayoutFile).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(fileName)) Then
                    Dim parentNode As DesignerTreeNode = CType(node.Parent, DesignerTreeNode)
                    Do Until IsNothing(parentNode)
                        parentNode.Expand()
                        parentNode = CType(parentNode.Parent, DesignerTreeNode)
                    Loop
                    ' When the match is already selected nothing changes, and the loops keep
                    ' scanning.
                    If IsNothing(CurrentSelectedNode) OrElse CurrentSelectedNode IsNot node Then
                        ' Set me as the selected node.
                        SelectedNode = node

                        ' Toggle the page settings tab to be displayed.
                        Dim pagePropPage As PagePropertiesPage = WorkAreaManager.PagePropPage
                        If Not IsNothing(pagePropPage) Then
                            pagePropPage.SelectTab(0)
                        End If
                        Return
                    End If
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Returns the node under the start page node.
    ''' </summary>
    ''' <returns>Returns DesignerTreeNode or null if not set or there's no start page.</returns>
    Friend Function FindStartPageNode(ByVal deviceSize As Designer.Cdf.Constants.DeviceSizeEnum) As DesignerTreeNode
        Dim startPage As String = ApplicationFunctions.GetStartPage(deviceSize)

        If IsNothing(startPage) Then
            Return Nothing
        End If

        ' The query string is cut only when "?" lies past index 0. "Pages/Home.aspx?id=3" becomes
        ' "Pages/Home.aspx", but "?id=3" is kept whole.
        If startPage.IndexOf("?", StringComparison.InvariantCulture) > 0 Then
            startPage = startPage.Substring(0, startPage.IndexOf("?", StringComparison.InvariantCulture))
        End If

        Dim foundNode As DesignerTreeNode = Me.PresentationLayerNode

        If Not IsNothing(startPage) Then
            ' Each non-empty segment descends one level from the presentation layer, so a leading
            ' or doubled "/" does no harm, and a missing segment yields Nothing. An empty start
            ' page skips every segment and returns the presentation layer node itself.
            For Each pathComponent As String In startPage.Split("/"c)
                If pathComponent.Length > 0 AndAlso Not IsNothing(foundNode) Then
                    foundNode = CType(foundNode.FindNode(pathComponent, False), DesignerTreeNode)
                End If
            Next
        End If

        Return foundNode
    End Function

    ''' <summary>
    ''' Returns the node under the menu default.
    ''' </summary>
    ''' <returns>Returns DesignerTreeNode or null if not set or there's no default menu.</returns>
    Friend Function FindDefaultMenuNode(ByVal deviceSize As Designer.Cdf.Constants.DeviceSizeEnum) As DesignerTreeNode
        Dim menuLocation As String
        ' The mobile key is read only for Mobile; every other size uses the standard key. The
        ' option itself is always read for Standard.
        If deviceSize = Cdf.Constants.DeviceSizeEnum.Small Then
            menuLocation = AppInfoSettings.Current.GetOptionString("DefaultMobileMenuLocation", Nothing, "", Cdf.Constants.DeviceSizeEnum.Large)
        Else
            menuLocation = AppInfoSettings.Current.GetOptionString("DefaultMenuLocation", Nothing, "", Cdf.Constants.DeviceSizeEnum.Large)
        End If

        If menuLocation Is Nothing OrElse menuLocation.Trim() = "" Then
            Return Nothing 'An empty string always matches so better to return a null object
        End If

        If menuLocation.IndexOf("?", StringComparison.InvariantCulture) > 0 Then
            menuLocation = menuLocation.Substring(0, menuLocation.IndexOf("?", StringComparison.InvariantCulture))
        End If

        If menuLocation.StartsWith("~", StringComparison.InvariantCulture) Then
            menuLocation = menuLocation.Substring(1)
        End If

        ' The menu is resolved as its .ascx control. "Menu.xml" drops 4 characters and "Menu.aspx"
        ' drops 5, and both give "Menu.ascx". A value shorter than 5 characters that ends in
        ' neither "xml" nor "ascx" makes Substring throw.
        If menuLocation.ToLowerInvariant.EndsWith("xml") Then
            menuLocation = menuLocation.Substring(0, menuLocation.Length - 4) & ".ascx"
        ElseIf Not menuLocation.ToLowerInvariant.EndsWith("ascx") Then
            menuLocation = menuLocation.Substring(0, menuLocation.Length - 5) & ".ascx"
        End If

        ' Backslashes become forward slashes so the split below sees every separator.
        menuLocation = menuLocation.Replace("\", "/")

        Dim foundNode As DesignerTreeNode = Me.PresentationLayerNode

        If Not IsNothing(menuLocation) Then
            Dim firstTime As Boolean = False
            For Each pathComponent As String In menuLocation.Split("/"c)
                If pathComponent.Length > 0 Then
                    ' The first segment equal to the application name, ignoring case and wherever
                    ' it occurs, is skipped once. So "/App/Menus/Main.ascx" and "/Menus/Main.ascx"
                    ' resolve alike, and a later segment with the same name is walked into.
                    If BaseClasses.Utils.StringUtils.InvariantUCase(pathComponent) = BaseClasses.Utils.StringUtils.InvariantUCase(ApplicationFunctions.GetApplicationName()) AndAlso Not firstTime Then
                        firstTime = True
                    ElseIf Not IsNothing(foundNode) Then
                        foundNode = CType(foundNode.FindNode(pathComponent, False), DesignerTreeNode)
                    End If
                End If
            Next
        Else
            Return Nothing
        End If

        Return foundNode
    End Function

    ''' <summary>
    ''' Returns the node under the master page default.
    ''' </summary>
    ''' <returns>Returns DesignerTreeNode or null if not set or there's no default masterpage.</returns>
    Friend Function FindMasterPageNode(ByVal deviceSize As Designer.Cdf.Constants.DeviceSizeEnum) As DesignerTreeNode
        Dim masterPageLocation As String
        If deviceSize = Cdf.Constants.DeviceSizeEnum.Small Then
            masterPageLocation = AppInfoSettings.Current.GetOptionString("DefaultMobileMasterPage", Nothing, "", Cdf.Constants.DeviceSizeEnum.Large)
        Else
            masterPageLocation = AppInfoSettings.Current.GetOptionString("DefaultMasterPage", Nothing, "", Cdf.Constants.DeviceSizeEnum.Large)
        End If

        If masterPageLocation Is Nothing OrElse masterPageLocation.Trim() = "" Then
            Return Nothing 'An empty string always matches so better to return a null object
        End If

        If masterPageLocation.IndexOf("?", StringComparison.InvariantCulture) > 0 Then
            masterPageLocation = masterPageLocation.Substring(0, masterPageLocation.IndexOf("?", StringComparison.InvariantCulture))
        End If

        If masterPageLocation.StartsWith("~", StringComparison.InvariantCulture) Then
            masterPageLocation = masterPageLocation.Substring(1)
        End If

        ' A leading ".." is removed after the "~", so "../Masters/Site.master" becomes
        ' "/Masters/Site.master", resolved from the presentation layer. Unlike the menu lookup, no
        ' extension is rewritten.
        If masterPageLocation.StartsWith("..", StringComparison.InvariantCulture) Then
            masterPageLocation = masterPageLocation.Substring(2)
        End If

        Dim foundNode As DesignerTreeNode = Me.PresentationLayerNode

        If Not IsNothing(masterPageLocation) Then
            Dim firstTime As Boolean = False
            For Each pathComponent As String In masterPageLocation.Split("/"c)
                If pathComponent.Length > 0 Then
                    If BaseClasses.Utils.StringUtils.InvariantUCase(pathComponent) = BaseClasses.Utils.StringUtils.InvariantUCase(ApplicationFunctions.GetApplicationName()) AndAlso Not firstTime Then
                        firstTime = True
                    ElseIf Not IsNothing(foundNode) Then
                        foundNode = CType(foundNode.FindNode(pathComponent, False), DesignerTreeNode)
                    End If
                End If
            Next
        Else
            Return Nothing
        End If

        Return foundNode
    End Function

    ''' <summary>
    ''' Returns the node under the top level master page default.
    ''' </summary>
    ''' <returns>Returns DesignerTreeNode or null if not set or there's no default masterpage.</returns>
    Friend Function FindTopMasterPageNode(ByVal deviceSize As Designer.Cdf.Constants.DeviceSizeEnum) As DesignerTreeNode
        ' Only Blank projects resolve a top-level master page here; other project types always get
        ' Nothing.
        If AppInfoSettings.Current.GetAppType <> Designer.SharedUtils.ApplicationProjectType.Blank Then
            Return Nothing
        End If

        Dim masterPageLocation As String
        Select Case (deviceSize)
            Case Cdf.Constants.DeviceSizeEnum.Small
                ' Read from the "NewPageOptions/MasterPages" section, unlike the default master
                ' page keys, which use none.
                masterPageLocation = AppInfoSettings.Current.GetOptionString("DefaultTopLevelMasterPageMobile", "NewPageOptions/MasterPages", "", Cdf.Constants.DeviceSizeEnum.Large)
            Case Else
                masterPageLocation = AppInfoSettings.Current.GetOptionString("DefaultTopLevelMasterPage", "NewPageOptions/MasterPages", "", Cdf.Constants.DeviceSizeEnum.Large)
        End Select

        If masterPageLocation Is Nothing OrElse masterPageLocation.Trim() = "" Then
            Return Nothing 'An empty string always matches so better to return a null object
        End If

        If masterPageLocation.IndexOf("?", StringComparison.InvariantCulture) > 0 Then
            masterPageLocation = masterPageLocation.Substring(0, masterPageLocation.IndexOf("?", StringComparison.InvariantCulture))
        End If

        If masterPageLocation.StartsWith("~", StringComparison.InvariantCulture) Then
            masterPageLocation = masterPageLocation.Substring(1)
        End If

        If masterPageLocation.StartsWith("..", StringComparison.InvariantCulture) Then
            masterPageLocation = masterPageLocation.Substring(2)
        End If

        Dim foundNode As DesignerTreeNode = Me.PresentationLayerNode

        If Not IsNothing(masterPageLocation) Then
            Dim firstTime As Boolean = False
            For Each pathComponent As String In masterPageLocation.Split("/"c)
                If pathComponent.Length > 0 Then
                    If BaseClasses.Utils.StringUtils.InvariantUCase(pathComponent) = BaseClasses.Utils.StringUtils.InvariantUCase(ApplicationFunctions.GetApplicationName()) AndAlso Not firstTime Then
                        firstTime = True
                    ElseIf Not IsNothing(foundNode) Then
                        foundNode = CType(foundNode.FindNode(pathComponent, False), DesignerTreeNode)
                    End If
                End If
            Next
        Else
            Return Nothing
        End If

        Return foundNode
    End Function

    ''' <summary>
    ''' Moves the start page star marks from the previously recorded standard and mobile start pages
    ''' to the ones the current settings name.
    ''' </summary>
    Friend Sub UpdateStartPageNode()
        Dim oldStartPageNode As DesignerTreeNode = FindStartPageNode(Designer.Cdf.Constants.DeviceSizeEnum.Large)
        Dim oldMobileStartPageNode As DesignerTreeNode = FindStartPageNode(Designer.Cdf.Constants.DeviceSizeEnum.Small)
        Dim oldStartPageMasterPage As String = ""
        Dim oldMobileStartPageMasterPage As String = ""
        If Not IsNothing(oldStartPageNode) Then
            oldStartPageMasterPage = CType(oldStartPageNode.Tag, String)
        End If
        If Not IsNothing(oldMobileStartPageNode) Then
            oldMobileStartPageMasterPage = CType(oldMobileStartPageNode.Tag, String)
        End If

        Dim oldDeviceSize As Designer.Cdf.Constants.DeviceSizeEnum = PageBuilder.PageUtils.GetMasterPageDeviceSize(oldStartPageMasterPage, False)
        Dim mobileOldDeviceSize As Designer.Cdf.Constants.DeviceSizeEnum = PageBuilder.PageUtils.GetMasterPageDeviceSize(oldMobileStartPageMasterPage, False)

        ' The star icon follows the device size derived from the node's Tag, not the size the node
        ' was looked up for. A mobile start page whose Tag yields Standard gets the plain star.
        If (Not IsNothing(oldStartPageNode)) Then
            If (oldDeviceSize = Designer.Cdf.Constants.DeviceSizeEnum.Small) Then
                oldStartPageNode.ImageIndex = DesignerTreeNode.TreeNodeImageIndex.StarredMobilePage
                oldStartPageNode.SelectedImageIndex = DesignerTreeNode.TreeNodeImageIndex.StarredMobilePage
            Else
                oldStartPageNode.ImageIndex = DesignerTreeNode.TreeNodeImageIndex.StarredPage
                oldStartPageNode.SelectedImageIndex = DesignerTreeNode.TreeNodeImageIndex.StarredPage
            End If
        End If
        If (Not IsNothing(oldMobileStartPageNode)) Then
            If (mobileOldDeviceSize = Designer.Cdf.Constants.DeviceSizeEnum.Small) Then
                oldMobileStartPageNode.ImageIndex = DesignerTreeNode.TreeNodeImageIndex.StarredMobilePage
                oldMobileStartPageNode.SelectedImageIndex = DesignerTreeNode.TreeNodeImageIndex.StarredMobilePage
            Else
                oldMobileStartPageNode.ImageIndex = DesignerTreeNode.TreeNodeImageIndex.StarredPage
                oldMobileStartPageNode.SelectedImageIndex = DesignerTreeNode.TreeNodeImageIndex.StarredPage
            End If
        End If
        ' Restores the plain icon on the previous start page. It is skipped when that node is
        ' still the standard or the mobile start page, so a page that keeps either role keeps its
        ' star. A non-string Tag, or a device size other than Mobile or Standard, leaves the icon
        ' unchanged.
        If (Not IsNothing(StartPageNode) AndAlso StartPageNode IsNot oldStartPageNode AndAlso StartPageNode IsNot oldMobileStartPageNode AndAlso TypeOf (StartPageNode.Tag) Is String) Then
            Dim deviceSize As Designer.Cdf.Constants.DeviceSizeEnum = PageBuilder.PageUtils.GetMasterPageDeviceSize(CType(StartPageNode.Tag, String), False)
            Select Case (deviceSize)
                Case Designer.Cdf.Constants.DeviceSizeEnum.Small
                    StartPageNode.ImageIndex = DesignerTreeNode.TreeNodeImageIndex.MobilePage
                    StartPageNode.SelectedImageIndex = DesignerTreeNode.TreeNodeImageIndex.MobilePage
                Case Designer.Cdf.Constants.DeviceSizeEnum.Large
                    StartPageNode.ImageIndex = DesignerTreeNode.TreeNodeImageIndex.Page
                    StartPageNode.SelectedImageIndex = DesignerTreeNode.TreeNodeImageIndex.Page
            End Select
        End If
        If (Not IsNothing(MobileStartPageNode) AndAlso MobileStartPageNode IsNot oldStartPageNode AndAlso MobileStartPageNode IsNot oldMobileStartPageNode AndAlso TypeOf (MobileStartPageNode.Tag) Is String) Then
            Dim deviceSize As Designer.Cdf.Constants.DeviceSizeEnum = PageBuilder.PageUtils.GetMasterPageDeviceSize(CType(MobileStartPageNode.Tag, String), False)
            Select Case (deviceSize)
                Case Designer.Cdf.Constants.DeviceSizeEnum.Small
                    MobileStartPageNode.ImageIndex = DesignerTreeNode.TreeNodeImageIndex.MobilePage
                    MobileStartPageNode.SelectedImageIndex = DesignerTreeNode.TreeNodeImageIndex.MobilePage
                Case Designer.Cdf.Constants.DeviceSizeEnum.Large
                    MobileStartPageNode.ImageIndex = DesignerTreeNode.TreeNodeImageIndex.Page
                    MobileStartPageNode.SelectedImageIndex = DesignerTreeNode.TreeNodeImageIndex.Page
            End Select
        End If

        ' These assignments must stay last. The blocks above need the previous start pages in
        ' StartPageNode and MobileStartPageNode to restore their plain icons, while the nodes
        ' looked up at the top are the start pages the current settings name.
        StartPageNode = oldStartPageNode
        MobileStartPageNode = oldMobileStartPageNode
    End Sub

End Class
End Namespace
