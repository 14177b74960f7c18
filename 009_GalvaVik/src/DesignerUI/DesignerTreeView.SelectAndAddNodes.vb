' Keeps the designer navigator's page nodes and database nodes in step with project settings and
' with what the user needs selected. Default master page and menu nodes are tracked in fields.
' Each update finds the current nodes, gives the previous defaults back their normal image and
' only then stores the new ones, so these methods need the tree to be populated first. Selection
' helpers search the presentation layer in tree order, expand every ancestor and set SelectedNode.
' Database helpers build connection node names, match them with or without the UnreachableMessage
' suffix, map table-type strings to group names and style table nodes by link and use state.
#Region " Imports "

Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Drawing2D

Imports BaseClasses
Imports BaseClasses.Utils
Imports BaseClasses.Utils.NetUtils
Imports PluginsClient = BaseClasses.Client
Imports BaseClasses.Client
Imports BaseClasses.Resources

Imports GalvaVik.DesignerUI
Imports GalvaVik.DesignerUI.Main
Imports GalvaVik.Designer.TableNamingManager
Imports ComponentFactory.Krypton.Toolkit
Imports ComponentFactory.Krypton.Navigator

#End Region ' Imports

Namespace DesignerUI

    Partial Friend Class DesignerTreeView
        Inherits ComponentFactory.Krypton.Navigator.KryptonNavigator

#Region " Constants "

        ' Constant used when a database connection is determined to be unreachable

#End Region ' Constants

#Region " Properties "

#End Region

#Region " Methods "

        ''' <summary>
        ''' Marks the current desktop (Large) and mobile (Small) master page nodes with images 40
        ''' and 41, and the top master page nodes with 14 and 39. A previously stored default that
        ''' is no longer one of the new nodes is given image 34 or 11 from the device size of the
        ''' path in its string Tag. For example, if X was the Large default and FindMasterPageNode
        ''' now returns Y, and X's Tag maps to Large, then X gets 11 and Y gets 40. A device size
        ''' other than Small or Large leaves the old image alone.
        ''' </summary>
        Friend Sub UpdateDefaultMasterPageNode()

            Dim defaultNode As DesignerTreeNode = FindMasterPageNode(Designer.Cdf.Constants.DeviceSizeEnum.Large)
            Dim mobileNode As DesignerTreeNode = FindMasterPageNode(Designer.Cdf.Constants.DeviceSizeEnum.Small)

            If Not IsNothing(defaultNode) Then
                defaultNode.ImageIndex = 40
                defaultNode.SelectedImageIndex = 40
            End If

            If Not IsNothing(mobileNode) Then
                mobileNode.ImageIndex = 41
                mobileNode.SelectedImageIndex = 41
            End If

            ' Restoring the old node's image must happen before the fields are overwritten at the
            ' end, or the old node could no longer be reached. Nodes that are still one of the new
            ' defaults are skipped so their fresh 40/41 image is not replaced.
            If Not IsNothing(DefaultMasterPageNode) Then

                If DefaultMasterPageNode IsNot defaultNode _
                AndAlso DefaultMasterPageNode IsNot mobileNode _
                AndAlso TypeOf DefaultMasterPageNode.Tag Is String Then

                    Select Case PageBuilder.PageUtils.GetMasterPageDeviceSize(CType(DefaultMasterPageNode.Tag, String), False)
                        Case Designer.Cdf.Constants.DeviceSizeEnum.Small
                            DefaultMasterPageNode.ImageIndex = 34
                            DefaultMasterPageNode.SelectedImageIndex = 34
                        Case Designer.Cdf.Constants.DeviceSizeEnum.Large
                            DefaultMasterPageNode.ImageIndex = 11
                            DefaultMasterPageNode.SelectedImageIndex = 11
                    End Select
                End If

            End If

            If Not IsNothing(DefaultMobileMasterPageNode) Then

                If DefaultMobileMasterPageNode IsNot defaultNode _
                AndAlso DefaultMobileMasterPageNode IsNot mobileNode _
                AndAlso TypeOf DefaultMobileMasterPageNode.Tag Is String Then

                    Select Case PageBuilder.PageUtils.GetMasterPageDeviceSize(CType(DefaultMobileMasterPageNode.Tag, String), False)
                        Case Designer.Cdf.Constants.DeviceSizeEnum.Small
                            DefaultMobileMasterPageNode.ImageIndex = 34
                            DefaultMobileMasterPageNode.SelectedImageIndex = 34
                        Case Designer.Cdf.Constants.DeviceSizeEnum.Large
                            DefaultMobileMasterPageNode.ImageIndex = 11
                            DefaultMobileMasterPageNode.SelectedImageIndex = 11
                    End Select
                End If

            End If

            ' Stored even when Nothing, so a later call will not try to restore a node that is no
            ' longer default.
            DefaultMasterPageNode = defaultNode
            DefaultMobileMasterPageNode = mobileNode

            ' The same reset-then-store sequence as above, applied to the top master page pair
            ' with images 14 and 39 for the new nodes.
            Dim defaultTopNode As DesignerTreeNode = FindTopMasterPageNode(Designer.Cdf.Constants.DeviceSizeEnum.Large)
            Dim mobileTopNode As DesignerTreeNode = FindTopMasterPageNode(Designer.Cdf.Constants.DeviceSizeEnum.Small)

            If Not IsNothing(defaultTopNode) Then
                defaultTopNode.ImageIndex = 14
                defaultTopNode.SelectedImageIndex = 14
            End If

            If Not IsNothing(mobileTopNode) Then
                mobileTopNode.ImageIndex = 39
                mobileTopNode.SelectedImageIndex = 39
            End If

            If Not IsNothing(DefaultTopMasterPageNode) Then

                If DefaultTopMasterPageNode IsNot defaultTopNode _
                AndAlso DefaultTopMasterPageNode IsNot mobileTopNode _
                AndAlso TypeOf DefaultTopMasterPageNode.Tag Is String Then

                    Select Case PageBuilder.PageUtils.GetMasterPageDeviceSize(CType(DefaultTopMasterPageNode.Tag, String), False)
                        Case Designer.Cdf.Constants.DeviceSizeEnum.Small
                            DefaultTopMasterPageNode.ImageIndex = 34
                            DefaultTopMasterPageNode.SelectedImageIndex = 34
                        Case Designer.Cdf.Constants.DeviceSizeEnum.Large
                            DefaultTopMasterPageNode.ImageIndex = 11
                            DefaultTopMasterPageNode.SelectedImageIndex = 11
                    End Select
                End If

            End If

            If Not IsNothing(DefaultTopMasterPageMobileNode) Then

                If DefaultTopMasterPageMobileNode IsNot defaultTopNode _
                AndAlso DefaultTopMasterPageMobileNode IsNot mobileTopNode _
                AndAlso TypeOf DefaultTopMasterPageMobileNode.Tag Is String Then

                    Select Case PageBuilder.PageUtils.GetMasterPageDeviceSize(CType(DefaultTopMasterPageMobileNode.Tag, String), False)
                        Case Designer.Cdf.Constants.DeviceSizeEnum.Small
                            DefaultTopMasterPageMobileNode.ImageIndex = 34
                            DefaultTopMasterPageMobileNode.SelectedImageIndex = 34
                        Case Designer.Cdf.Constants.DeviceSizeEnum.Large
                            DefaultTopMasterPageMobileNode.ImageIndex = 11
                            DefaultTopMasterPageMobileNode.SelectedImageIndex = 11
                    End Select
                End If

            End If

            DefaultTopMasterPageNode = defaultTopNode
            DefaultTopMasterPageMobileNode = mobileTopNode
        End Sub


        ''' <summary>
        ''' Stores the default menu file location for a device size, announces the change and
        ''' refreshes the menu node images. Nothing, empty or whitespace input does nothing.
        ''' </summary>
        Friend Sub UpdateDefaultMenu(ByVal newDefaultMenuFile As String, ByVal isPathRelative As Boolean, ByVal deviceSize As Designer.Cdf.Constants.DeviceSizeEnum)

            If (newDefaultMenuFile Is Nothing OrElse newDefaultMenuFile.Trim = "") Then Exit Sub

            ' The extension test ignores case. A file with another extension has it swapped for
            ' .xml, so "C:\App\Menus\Main.sitemap" becomes "C:\App\Menus\Main.xml". A name with no
            ' dot is rejected.
            If Not newDefaultMenuFile.ToLowerInvariant.EndsWith(".xml") Then
                Dim index As Integer = newDefaultMenuFile.LastIndexOf(".")
                If index < 0 Then Exit Sub

                newDefaultMenuFile = newDefaultMenuFile.Substring(0, index) & ".xml"

                ' Check for existence of the file
                If (Not isPathRelative AndAlso Not System.IO.File.Exists(newDefaultMenuFile)) Then Exit Sub
            End If

            ' Absolute paths are stored relative to the application directory. Relative input is
            ' kept as given, and it is not checked for existence.
            If Not isPathRelative Then
                newDefaultMenuFile = Utils.FileUtils.GetRelativePathFromFullPath(Designer.SharedUtils.GetApplicationDirectory(), newDefaultMenuFile)
            End If

            ' Only Small goes to the mobile option. Every other size, Medium included, updates the
            ' desktop option. Both calls pass Large as the fourth argument.
            If deviceSize = Designer.Cdf.Constants.DeviceSizeEnum.Small Then
                Designer.AppInfoSettings.Current.SetOptionValue("DefaultMobileMenuLocation", newDefaultMenuFile, Nothing, Designer.Cdf.Constants.DeviceSizeEnum.Large)
            Else
                Designer.AppInfoSettings.Current.SetOptionValue("DefaultMenuLocation", newDefaultMenuFile, Nothing, Designer.Cdf.Constants.DeviceSizeEnum.Large)
            End If

            ' Raised after the setting is saved, so handlers that read it see the new location.
            ' The images are updated last.
            Dim eventArgs As New EntityChangeEventArgs(EntityChangeEventArgs.EntityType.Menu,
                                                       EntityChangeEventArgs.EntityAction.Changed, "", False)
            GalvaVik.DesignerUI.Main.MainForm.Instance.MainEntityChangeHandler.RaiseEntityChangeEvent(
                Main.MainForm.Instance, eventArgs)

            ' Apply Image Index to 
            SetDefaultMenuImage(deviceSize)

        End Sub

        ''' <summary>
        ''' Swaps the highlight images on the default menu nodes. The deviceSize argument is not
        ''' read, and both sizes are refreshed. When neither node is found, the stored fields and
        ''' images stay as they are.
        ''' </summary>
        Friend Sub SetDefaultMenuImage(ByVal deviceSize As Designer.Cdf.Constants.DeviceSizeEnum)
            Dim defaultNode As DesignerTreeNode = FindDefaultMenuNode(Designer.Cdf.Constants.DeviceSizeEnum.Large)
            Dim mobileNode As DesignerTreeNode = FindDefaultMenuNode(Designer.Cdf.Constants.DeviceSizeEnum.Small)

            If defaultNode Is Nothing AndAlso mobileNode Is Nothing Then Exit Sub

            ' The mobile pair is handled first: the old mobile node goes back to 36 unless it is
            ' also the desktop default, and the new one gets 37. Because this block updates
            ' DefaultMobileMenuNode first, the desktop block below compares against the new mobile
            ' node.
            If mobileNode IsNot Me.DefaultMobileMenuNode Then
                ' Mobile is not default set correct image
                If Not IsNothing(Me.DefaultMobileMenuNode) Then
                    If Me.DefaultMobileMenuNode IsNot mobileNode AndAlso Me.DefaultMobileMenuNode IsNot Me.DefaultMenuNode Then
                        Me.DefaultMobileMenuNode.ImageIndex = 36
                        Me.DefaultMobileMenuNode.SelectedImageIndex = 36
                    End If
                End If
                If Not IsNothing(mobileNode) Then
                    mobileNode.ImageIndex = 37
                    mobileNode.SelectedImageIndex = 37
                End If
                Me.DefaultMobileMenuNode = mobileNode
            End If

            ' The old desktop node goes back to 15 unless it is now a mobile default, and the new
            ' one gets 38. A node that becomes default for both ends with 38, because this block
            ' runs second.
            If defaultNode IsNot Me.DefaultMenuNode Then
                ' Desktop is not default set correct image
                If Not IsNothing(Me.DefaultMenuNode) Then
                    If Me.DefaultMenuNode IsNot mobileNode AndAlso Me.DefaultMenuNode IsNot Me.DefaultMobileMenuNode Then
                        Me.DefaultMenuNode.ImageIndex = 15
                        Me.DefaultMenuNode.SelectedImageIndex = 15
                    End If
                End If
                If Not IsNothing(defaultNode) Then
                    defaultNode.ImageIndex = 38
                    defaultNode.SelectedImageIndex = 38
                End If
                Me.DefaultMenuNode = defaultNode
            End If
        End Sub

        ''' <summary>
        ''' The code and database tabs are shown one at a time. Each method hides the other tab
        ''' before selecting its own.
        ''' </summary>
        Friend Sub ShowPageTab()
            codeTab.Show()
            dbTab.Hide()
            SelectedPage = codeTab
        End Sub

        ''' <summary>
        ''' Reads MainForm.Instance without a Nothing check, so the main form must already exist.
        ''' </summary>
        Friend Sub ShowDatabaseTab()
            dbTab.Show()
            codeTab.Hide()

            Dim mainFormInstance As MainForm = MainForm.Instance
            If Not mainFormInstance.CurrentDesignAndPreviewPage Is Nothing AndAlso _
                Not mainFormInstance.CurrentDesignAndPreviewPage.VBrowser Is Nothing Then

                ' Stop the periodic timer on the vbrowser
                mainFormInstance.CurrentDesignAndPreviewPage.VBrowser._Stop()
            End If

            SelectedPage = dbTab
        End Sub

        ' Select the start page node
        Friend Function SelectStartPageNode() As DesignerTreeNode
            ShowPageTab()
            Dim defaultStartPageNode As DesignerTreeNode = Nothing

            Dim mobileStartPageNode As DesignerTreeNode = FindStartPageNode(Designer.Cdf.Constants.DeviceSizeEnum.Small)

            Dim stationaryStartPageNode As DesignerTreeNode = FindStartPageNode(Designer.Cdf.Constants.DeviceSizeEnum.Large)

            If Not IsNothing(stationaryStartPageNode) Then
                defaultStartPageNode = stationaryStartPageNode
            ElseIf Not IsNothing(mobileStartPageNode) Then
                defaultStartPageNode = mobileStartPageNode
            End If

            If Not IsNothing(stationaryStartPageNode) Then
                stationaryStartPageNode.Parent.Expand()
            End If

            If Not IsNothing(mobileStartPageNode) Then
                mobileStartPageNode.Parent.Expand()
            End If

            If Not IsNothing(defaultStartPageNode) Then Me.SelectedNode = defaultStartPageNode : Return defaultStartPageNode

            ' With no start page at all, the first presentation node that has a LayoutFile is
            ' selected instead. This can still return Nothing.
            Return SelectFirstApplicationLayoutNode()

        End Function

        ' Select the default master page node
        Friend Function SelectDefaultMasterPageNode() As DesignerTreeNode

            Dim defaultNode As DesignerTreeNode = FindMasterPageNode(Designer.Cdf.Constants.DeviceSizeEnum.Large)
            If defaultNode IsNot Nothing Then
                Me.DefaultMasterPageNode = defaultNode
            End If

            Return defaultNode
        End Function

        ' Selects the node with a given relative path in this tree.
        Friend Function SelectNodeByPath(ByVal path As String) As DesignerTreeNode
            'find the root node to use
            Dim root As DesignerTreeNode = PresentationLayerNode
            If path.IndexOf("\DataAccess", StringComparison.InvariantCulture) >= 0 _
            OrElse path.IndexOf("\Data Access Layer", StringComparison.InvariantCulture) >= 0 Then
                root = DataAccessLayerNode
            ElseIf path.IndexOf("\Business Layer", StringComparison.InvariantCulture) >= 0 Then
                root = BusinessLayerNode
            ElseIf path.IndexOf("\Controllers", StringComparison.InvariantCulture) >= 0 Then
                root = ControllersNode
            End If
            If Not IsNothing(path) Then
                ' Only the text after the last \ or / is looked up. For example, "Site\Data Access
                ' Layer\Orders.vb" searches DataAccessLayerNode for "Orders.vb".
                If path.LastIndexOfAny("\/".ToCharArray()) >= 0 Then
                    path = path.Substring(path.LastIndexOfAny("\/".ToCharArray()) + 1)
                End If
                Dim node As DesignerTreeNode = CType(root.FindNode(path, True), DesignerTreeNode)
                If Not IsNothing(node) Then
                    ' Clearing first makes the selection pass through an empty state, even when
                    ' the node was already selected.
                    SelectedNode = Nothing
                    SelectedNode = node
                    Return node
                End If
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Sets the IgnoreNodeSelection flag. ListenToSelection clears it again.
        ''' </summary>
        Private Sub IgnoreSelection()
            Me.IgnoreNodeSelection = True
        End Sub

        Private Sub ListenToSelection()
            Me.IgnoreNodeSelection = False
        End Sub

        ' Select the first application layout node
        Friend Function SelectFirstApplicationLayoutNode() As DesignerTreeNode
            ' Searches only two levels: the folders under the presentation layer, then their
            ' direct children. The first child with a LayoutFile is taken. Every ancestor up to
            ' the root is expanded so the selected node is visible.
            If Me.PresentationLayerNode Is Nothing Then Return Nothing

            For Each folderNode As DesignerTreeNode In Me.PresentationLayerNode.Nodes
                For Each childNode As DesignerTreeNode In folderNode.Nodes
                    If Not IsNothing(childNode.LayoutFile) Then
                        Dim presentationParentNode As DesignerTreeNode = childNode.Parent
                        While Not IsNothing(presentationParentNode)
                            presentationParentNode.Expand()
                            presentationParentNode = presentationParentNode.Parent
                        End While
                        SelectedNode = childNode
                        Return childNode
                    End If
                Next

            Next
            Return Nothing
        End Function

        ' Get The First Aspx/Ascx Node in under Presentation layer
        Friend Function GetFirstApplicationAspxAscxNode(ByVal root As DesignerTreeNode, _
                Optional ByVal includeMasterPages As Boolean = False) As DesignerTreeNode
            ' A pre-order depth-first search: the node itself is tested before its children, and
            ' children are tried in order. A node with no children that does not match gives
            ' Nothing.
            If IsNothing(root) Then Return Nothing
            If root.NodeType = DesignerTreeNode.TreeNodeType.Aspx OrElse root.NodeType = DesignerTreeNode.TreeNodeType.Ascx Then Return root
            If includeMasterPages AndAlso root.NodeType = DesignerTreeNode.TreeNodeType.Master Then Return root

            Dim startNode As DesignerTreeNode = Nothing
            For Each child As DesignerTreeNode In root.Nodes
                ' The recursive call passes includeMasterPages on, so master pages are found at
                ' any depth when it is True.
                startNode = GetFirstApplicationAspxAscxNode(child, includeMasterPages)
                If Not IsNothing(startNode) Then Return startNode
            Next

            ' Every non-Nothing result returns inside the loop, so this returns Nothing.
            Return startNode
        End Function

        ' Get the next Aspx/Ascx Node in under Presentation layer given a starting DesignerTreeNode.  If the starting node is an Aspx/Ascx, the node is skipped and the following node starts the search.
        Friend Function GetNextApplicationAspxAscxNode(ByVal startFrom As DesignerTreeNode) As DesignerTreeNode
            ' The start node itself is never returned. For example, with folder A holding
            ' Page1.aspx and Page2.aspx, and folder B holding Page3.aspx, starting at Page2 finds
            ' no children and no next sibling, then moves to A's next sibling B and returns Page3.
            If IsNothing(startFrom) Then Return Nothing

            Dim returnValue As DesignerTreeNode = Nothing
            Dim candidate As DesignerTreeNode = Nothing

            ' Look in node's children
            For Each child As DesignerTreeNode In startFrom.Nodes
                ' Search order is the children, then the following siblings with master pages
                ' included, then the following siblings of each ancestor in turn. Nothing is
                ' returned when no node is found.
                candidate = GetFirstApplicationAspxAscxNode(child, True)
                If Not IsNothing(candidate) Then
                    returnValue = candidate
                    Return returnValue
                End If
            Next

            ' Look in node's siblings
            Dim sibling As DesignerTreeNode = startFrom.NextNode
            While Not IsNothing(sibling)
                candidate = GetFirstApplicationAspxAscxNode(sibling, True)
                If Not IsNothing(candidate) Then
                    Return candidate
                End If
                sibling = sibling.NextNode
            End While

            ' Look in parent's siblings
            Dim ancestor As DesignerTreeNode = startFrom.Parent
            While Not IsNothing(ancestor)
                sibling = ancestor.NextNode
                While Not IsNothing(sibling)
                    candidate = GetFirstApplicationAspxAscxNode(sibling, True)
                    If Not IsNothing(candidate) Then Return candidate
                    sibling = sibling.NextNode
                End While
                ancestor = ancestor.Parent
            End While

            ' Every found node returns earlier, so reaching here means Nothing.
            Return candidate
        End Function

        ' Get The First Code Behind Node in under Presentation layer
        Friend Function GetFirstApplicationCodeBehindNode() As DesignerTreeNode

            ' Looks exactly three levels below the presentation layer: folder, page, then the
            ' page's children. The first Visual Basic or C# code-behind node in tree order wins.
            For Each folderNode As DesignerTreeNode In Me.PresentationLayerNode.Nodes
                For Each childNode As DesignerTreeNode In folderNode.Nodes
                    For Each codeBehindNode As DesignerTreeNode In childNode.Nodes
                        If codeBehindNode.NodeType = DesignerTreeNode.TreeNodeType.VisualBasicCodeBehind Or codeBehindNode.NodeType = DesignerTreeNode.TreeNodeType.CSharpCodeBehind Then
                            Return codeBehindNode
                        End If
                    Next
                Next

            Next
            Return Nothing
        End Function

        ' Selects the first Aspx/Ascx node
        Private Function SelectFirstApplicationAspxAscxNode() As DesignerTreeNode

            ' Master pages are excluded here because includeMasterPages keeps its False default.
            Dim node As DesignerTreeNode = GetFirstApplicationAspxAscxNode(PresentationLayerNode)
            If Not IsNothing(node) Then
                Dim presentationParentNode As DesignerTreeNode = node.Parent
                While Not IsNothing(presentationParentNode)
                    presentationParentNode.Expand()
                    presentationParentNode = presentationParentNode.Parent
                End While
                SelectedNode = node
            End If
            Return node

        End Function

        ' Selects the first code behind node
        Friend Function SelectFirstApplicationCodeBehindNode() As DesignerTreeNode

            ' Ancestors are expanded from the nearest parent up to the root before selecting, so
            ' the node is visible.
            Dim node As DesignerTreeNode = GetFirstApplicationCodeBehindNode()
            If Not IsNothing(node) Then
                Dim presentationParentNode As DesignerTreeNode = node.Parent
                While Not IsNothing(presentationParentNode)
                    presentationParentNode.Expand()
                    presentationParentNode = presentationParentNode.Parent
                End While
                SelectedNode = node
            End If
            Return node

        End Function

        ''' <summary>
        ''' Builds the connection node text: "Sales on DB1" for Access, SQL Server and MySQL when
        ''' DatabaseName is "Sales" and the server display name is "DB1". Oracle uses only the
        ''' server display name. Any other server type gives Nothing.
        ''' </summary>
        Private Function GetDatabaseConnectionNodeName(ByVal connection As Configuration.DatabaseConnection) As String
            If connection.TypeOfServer = Configuration.DatabaseConnection.ServerType.MS_ACCESS Then
                Return connection.DatabaseName + " on " + connection.DatabaseServerDisplayName
            ElseIf connection.TypeOfServer = Configuration.DatabaseConnection.ServerType.Oracle Then
                Return connection.DatabaseServerDisplayName
            ElseIf connection.TypeOfServer = Configuration.DatabaseConnection.ServerType.MS_SQL_SERVER Then
                Return connection.DatabaseName + " on " + connection.DatabaseServerDisplayName
            ElseIf connection.TypeOfServer = Configuration.DatabaseConnection.ServerType.Mysql Then
                Return connection.DatabaseName + " on " + connection.DatabaseServerDisplayName
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' A connection node may carry the UnreachableMessage suffix, so the plain name is tried
        ''' first and the suffixed name second.
        ''' </summary>
        Friend Function FindDatabaseConnectionNode(ByVal parentNode As DesignerTreeNode, _
                ByVal connection As Configuration.DatabaseConnection) As DesignerTreeNode

            Dim connectionNodeName As String = GetDatabaseConnectionNodeName(connection)

            ' Look for a database connection node with that name
            Dim existingNode As DesignerTreeNode = CType(parentNode.FindNode(connectionNodeName, False), DesignerTreeNode)

            If IsNothing(existingNode) Then
                existingNode = CType(parentNode.FindNode(connectionNodeName + UnreachableMessage, False), DesignerTreeNode)
            End If

            Return existingNode
        End Function

        ' For the table tree search by database schema and table name
        Friend Function FindDatabaseConnectionNode(ByVal parentNode As DesignerTreeNode, _
                ByVal databaseName As String) As DesignerTreeNode

            ' Look for a database connection node with that name
            Dim existingNode As DesignerTreeNode = CType(parentNode.FindNode(databaseName, False), DesignerTreeNode)

            Return existingNode
        End Function

        ''' <summary>
        ''' Searches every root node of dbTree for the connection under either name and stops at the
        ''' first match. The connection counts as offline only when the matched node's text ends
        ''' with UnreachableMessage. No match, an empty tree or any exception gives False.
        ''' </summary>
        Friend Function IsDatabaseOffline(ByVal connection As Configuration.DatabaseConnection) As Boolean
            Try

                Dim connectionNodeName As String = GetDatabaseConnectionNodeName(connection)

                Dim existingNode As DesignerTreeNode = Nothing

                If Not Me.dbTree Is Nothing AndAlso Not Me.dbTree.Nodes Is Nothing AndAlso _
                        Me.dbTree.Nodes.Count > 0 Then
                    For Each rootNode As DesignerTreeNode In dbTree.Nodes
                        existingNode = CType(rootNode.FindNode(connectionNodeName, False), DesignerTreeNode)

                        If IsNothing(existingNode) Then
                            existingNode = CType(rootNode.FindNode(connectionNodeName + UnreachableMessage, False), DesignerTreeNode)
                        End If

                        If Not existingNode Is Nothing Then Exit For
                    Next
                    If existingNode Is Nothing Then Return False
                    If existingNode.Text.EndsWith(UnreachableMessage) Then Return True
                End If

            Catch ex As Exception

            End Try
            Return False
        End Function

        ''' <summary>
        ''' Maps the type strings that different databases report onto the three group names used
        ''' for lookups. Select Case takes the first Case that matches. Unknown strings give
        ''' Nothing, so callers must handle a missing group.
        ''' </summary>
        Friend Function StandardizeTableType(ByVal tableType As String) As String
            ' Since for source database tables, when display type to user and save them in database(in files sub folder), different database return different string.  
            ' Here standardize the type string to use to find and add nodes.
            Select Case tableType
                Case "GENERIC", "TABLE", "USER"
                    Return "Tables"
                Case "VIEW", "USERVIEW"
                    Return "Views"
                Case "VIRTUAL"
                    Return "Custom Queries"
                Case Designer.Definition.TABLETYPES.GENERIC.ToString
                    Return "Tables"
                Case Designer.Definition.TABLETYPES.USER.ToString
                    Return "Tables"
                Case Designer.Definition.TABLETYPES.WORKFLOW.ToString
                    Return "Tables"
                Case Designer.Definition.TABLETYPES.WORKFLOWJOURNAL.ToString
                    Return "Tables"
                Case Designer.Definition.TABLETYPES.NAVMENU.ToString
                    Return "Tables"
                Case Designer.Definition.TABLETYPES.VIEW.ToString
                    Return "Views"
                Case Designer.Definition.TABLETYPES.USERVIEW.ToString
                    Return "Views"
                Case Designer.Definition.TABLETYPES.VIRTUAL.ToString
                    Return "Custom Queries"
            End Select

            Return Nothing
        End Function

        ''' <summary>
        ''' Adds or refreshes a table, view or query node under parentNode and styles it. Any
        ''' TableType other than the three group names falls back to image 24 and the DatabaseTable
        ''' node type.
        ''' </summary>
        Friend Function AddDatabaseTableNode(ByVal parentNode As DesignerTreeNode, ByVal connectionName As String, _
            ByVal tableName As String, ByVal TableType As String, ByVal needsRelink As Boolean, ByVal needsUnlink As Boolean, _
            ByRef selectChangedNode As Boolean, ByVal isLinked As Boolean, ByVal inUse As Boolean) As DesignerTreeNode

            Dim mainFormInstance As MainForm = MainForm.Instance

            Dim imageIndex As Integer = 24
            Dim nodeType As DesignerTreeNode.TreeNodeType = DesignerTreeNode.TreeNodeType.DatabaseTable

            Select Case TableType
                Case "Tables"
                    imageIndex = 24
                    nodeType = DesignerTreeNode.TreeNodeType.DatabaseTable
                Case "Views"
                    imageIndex = 26
                    nodeType = DesignerTreeNode.TreeNodeType.DatabaseView
                Case "Custom Queries"
                    imageIndex = 28
                    nodeType = DesignerTreeNode.TreeNodeType.DatabaseQuery
            End Select

            Dim existingNode As DesignerTreeNode = Nothing
            Dim tableNode As DesignerTreeNode = Nothing

            Dim isExistingNode As Boolean = False

            ' Look for a database table node with that name
            For Each node As DesignerTreeNode In parentNode.Nodes
                tableNode = node

                If tableNode.Text = tableName Then
                    isExistingNode = True
                    existingNode = tableNode
                    Exit For
                End If
            Next

            ' The node is always fetched through AddNodeToDBTree, using the schema-and-table
            ' display text rather than the raw name.
            Dim tableNameDisplayText As String = GetSchemaAndTableDisplayText(tableName, False)

            existingNode = AddNodeToDBTree(parentNode, tableNameDisplayText, imageIndex, imageIndex, nodeType, DesignerTreeNode.TreeNodeStatusType.Active, True)
            ' Color and font are reset first, so styling left over from an earlier call on the
            ' same node does not carry over.
            existingNode.Tag = connectionName
            existingNode.ForeColor = DefaultForeColor
            existingNode.NodeFont = New Font(Font, FontStyle.Regular)

            ' needsUnlink outranks needsRelink: red strikeout versus orange italic.
            If needsUnlink Then
                existingNode.ForeColor = Color.Red
                existingNode.NodeFont = New Font(Font, FontStyle.Strikeout)
            ElseIf needsRelink Then
                existingNode.ForeColor = Color.Orange
                existingNode.NodeFont = New Font(Font, FontStyle.Italic)
            End If

            ' selectChangedNode is passed by reference. Only the first changed node in a run of
            ' calls gets selected, and later calls then see False.
            If needsRelink OrElse needsUnlink OrElse Not isLinked Then
                existingNode.Expand()
                If selectChangedNode Then
                    Me.SelectedNode = existingNode
                    selectChangedNode = False
                End If
            End If

            ' Removing the suffix before it may be added again keeps the text to at most one "
            ' (added)".
            If existingNode.Text.Contains(" (added)") Then
                existingNode.Text = existingNode.Text.Replace(" (added)", "")
            End If

            ' These later steps override the earlier color. For example, needsRelink True, inUse
            ' False and isLinked True give an italic dark gray node. An unlinked node always ends
            ' orange italic with the suffix.
            If Not inUse Then
                existingNode.ForeColor = System.Drawing.Color.DarkGray
            End If

            If Not isLinked Then
                existingNode.Text = existingNode.Text + " (added)"
                existingNode.NodeFont = New Font(Font, FontStyle.Italic)
                existingNode.ForeColor = System.Drawing.Color.Orange
            End If

            Return existingNode
        End Function

        ''' <summary>
        ''' Does not look for an existing node first. The text is the name plus " (missing
        ''' Web.config setting)", shown in red with image 2. Tag keeps the bare connection name.
        ''' </summary>
        Friend Function AddDatabaseConnectionNodeWithMissingConfig(ByVal ParentNode As DesignerTreeNode, ByVal ConnectionName As String) As DesignerTreeNode
            Dim connectionNode As DesignerTreeNode
            Dim displayText As String

            ' Create the display text for the database connection
            displayText = ConnectionName + " (missing Web.config setting)"

            ' Add node
            connectionNode = AddNodeToDBTree(ParentNode, displayText, 2, 2, _
                            DesignerTreeNode.TreeNodeType.DatabaseConnection, DesignerTreeNode.TreeNodeStatusType.Active, False)
            connectionNode.Tag = ConnectionName
            connectionNode.ForeColor = Color.Red

            Return connectionNode
        End Function

        ''' <summary>
        ''' Finds the connection node under either its plain or its suffixed name, so a node whose
        ''' reachability changed is reused and renamed. For example, an existing "Sales on DB1" with
        ''' Reachable False becomes "Sales on DB1" plus UnreachableMessage.
        ''' </summary>
        Friend Function AddDatabaseConnectionNode(ByVal ParentNode As DesignerTreeNode, ByVal Connection As Configuration.DatabaseConnection, ByVal Reachable As Boolean) As PrunableTreeNode

            Dim connectionNodeDisplayName As String = GetDatabaseConnectionNodeName(Connection)

            Dim connectionNodeName As String = connectionNodeDisplayName

            Dim alternateConnectionNodeName As String = connectionNodeName + UnreachableMessage

            Dim displayText As String = connectionNodeDisplayName

            ' Look for a database connection node with that name
            Dim existingNode As PrunableTreeNode = ParentNode.FindNode(displayText, False)
            If IsNothing(existingNode) Then
                existingNode = ParentNode.FindNode(alternateConnectionNodeName, False)
            End If

            ' Create a new node if necessary
            If Not Reachable Then
                displayText = alternateConnectionNodeName
            End If
            If IsNothing(existingNode) Then
                existingNode = AddNodeToDBTree(ParentNode, displayText, 2, 2, _
                                            DesignerTreeNode.TreeNodeType.DatabaseConnection, DesignerTreeNode.TreeNodeStatusType.Active, False)
                ' Tag is set only on newly created nodes. A reused node keeps its existing Tag.
                existingNode.Tag = Connection.ConnectionName
            Else
                existingNode.Text = displayText
            End If

            existingNode.ForeColor = DefaultForeColor

            ' The status bar message uses the name without the suffix. It is skipped when there is
            ' no main form.
            If Not Reachable Then
                Dim mainFormInstance As MainForm = MainForm.Instance

                If Not IsNothing(mainFormInstance) Then
                    mainFormInstance.objMainStatusBar.Text = "Unable to reach " & connectionNodeDisplayName & " database."
                End If
            End If

            Return existingNode
        End Function

#End Region  'Methods

    End Class

End Namespace
