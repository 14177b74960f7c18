' Builds and refreshes the business-layer and data-access-layer branches of the designer tree from
' the folders on disk. Each folder gets a folder node, each .vb or .cs file is grouped under a
' node for the table name derived from its file name, and the file itself gets a node under that
' group. Every pass first marks the existing children dirty, then re-adds what it finds through
' AddNodeToCodeTree, then calls Prune, so that mark, add, prune order must be kept. Folder and
' file nodes store their full paths in Tag, and each method reads the folder to scan back from
' parentNode.Tag. Business-layer folders are walked by RefreshBusinessLayerNode and
' InitializeBusinessLayerNode calling each other, while data-access folders are rescanned to full
' depth on every call.
Imports Genghis
Imports GalvaVik.Designer
Imports System.Management

Namespace DesignerUI
Partial Class DesignerTreeView
    Inherits ComponentFactory.Krypton.Navigator.KryptonNavigator


#Region " Business Layer Node "

    ''' <summary>
    ''' Fills a business-layer folder node with child folder nodes and, for files, Inactive Generic
    ''' nodes carrying refreshing text instead of real file nodes. Subfolders are passed to
    ''' RefreshBusinessLayerNode with refreshOnlyIfExpanded True. A newly added subfolder node has
    ''' no children, so that call comes straight back here, and the whole folder tree gets walked
    ''' this way. The method ends by setting _businessLayerNotRefreshYet True, which overwrites
    ''' whatever nested calls left in that shared field.
    ''' </summary>
    Private Sub InitializeBusinessLayerNode(ByVal parentNode As DesignerTreeNode)

        Try
            Dim mainForm As Main.MainForm = Main.MainForm.Instance
            ' Read once per call from the main form's View menu. Here it decides whether a
            ' Base-prefixed file alone can produce a placeholder node.
            Dim viewAllFilesMode As Boolean = mainForm.miView_AllCodeFiles.Checked

            Dim repoTypePlaceHolder As String
            Dim isBaseFileAndIsRepository As Boolean

            'Set all children nodes to dirty
            SetSubtreeDirty(parentNode)

            ' Tag must hold a directory path. If that directory does not exist, both loops are
            ' skipped, but Prune still runs over the children that were just marked dirty.
            Dim parentPath As String = CStr(parentNode.Tag)
            If IO.Directory.Exists(parentPath) Then
                'Add nodes for all the directories under our 'parent node.
                For Each dirString As String In IO.Directory.GetDirectories(parentPath)
                    ' Takes the text after the last backslash, which assumes Windows separators. A
                    ' path with no backslash yields the whole string, because LastIndexOf returns
                    ' -1 and Substring starts at 0.
                    Dim dirName As String = dirString.Substring(dirString.LastIndexOf("\") + 1)

                    'We don't want our Business Layer directory appearing here...
                    If parentNode Is BusinessLayerNode AndAlso ApplicationFunctions.IsReservedApplicationFolder(dirName, False) Then
                        ' Reserved folders are skipped only directly under BusinessLayerNode.
                        ' Deeper folders with the same names are still listed.
                        Continue For
                    End If

                    'Create the child's node
                    Dim dirNode As DesignerTreeNode = Me.AddNodeToCodeTree(parentNode, dirName, 5, 5, DesignerTreeNode.TreeNodeType.Folder, DesignerTreeNode.TreeNodeStatusType.Active, False)
                    ' The recursive call below reads this path back from parentNode.Tag to find
                    ' the folder it scans.
                    dirNode.Tag = dirString

                    ' A new folder node has zero children, so this call initializes it and
                    ' returns. A folder node that already had children from an earlier pass gets a
                    ' full rescan instead.
                    RefreshBusinessLayerNode(dirNode, True)
                Next

                'Add nodes for all the files under our 'parent node.
                For Each fileString As String In IO.Directory.GetFiles(parentPath)
                    ' The flag is declared outside the loop and only ever set to True inside it,
                    ' so it has to be reset for each file.
                    isBaseFileAndIsRepository = False
                    Dim fileDirectoryPath As String = IO.Path.GetDirectoryName(fileString)
                    Dim fileName As String = IO.Path.GetFileName(fileString)
                    ' GetExtension keeps the leading dot, and the EndsWith checks below are
                    ' case-sensitive. A file ending in .VB therefore matches neither branch and
                    ' gets no node.
                    Dim extension As String = IO.Path.GetExtension(fileString)

                    Dim classNode As DesignerTreeNode = Nothing

                    Dim fileNode As DesignerTreeNode = Nothing

                    If extension.EndsWith(".vb") Then
                        Dim tableName As String = fileName
                        ' Any name starting with Base, case-sensitive, counts as a base file, and
                        ' its first four characters are cut off. For example,
                        ' BaseCustomerRecord.vb becomes CustomerRecord.vb, and
                        ' GetTableNameFromFileName then turns that into Customer.
                        If tableName.StartsWith("Base") Then
                            isBaseFileAndIsRepository = True
                        End If
                        If isBaseFileAndIsRepository Then
                            tableName = tableName.Substring(4)
                        End If

                        'Clean up table name
                        tableName = GetTableNameFromFileName(tableName)

                        Dim parentTableNode As DesignerTreeNode
                        ' GetTableNameFromFileName returns an empty string for a file with no
                        ' recognised suffix. Such a file is then grouped directly under parentNode
                        ' instead of under a table node.
                        If tableName = "" Then
                            parentTableNode = parentNode
                        Else
                            ' Looks among parentNode's children for an existing grouping node. The
                            ' cast assumes FindNode's result is a DesignerTreeNode.
                            parentTableNode = CType(parentNode.FindNode(tableName, False), DesignerTreeNode)
                        End If
                        If IsNothing(parentTableNode) Then
                            ' In this method a new grouping node gets the refreshing text as its
                            ' label, not tableName.
                            parentTableNode = Me.AddNodeToCodeTree(parentNode, "Refreshing Business Layer Sub Folder", 5, 5, DesignerTreeNode.TreeNodeType.Generic, DesignerTreeNode.TreeNodeStatusType.Active, False)
                            If isBaseFileAndIsRepository Then
                                ' A grouping node created for a Base file is flagged dirty right
                                ' after being added, which is the same state SetSubtreeDirty gives
                                ' to old children. A grouping node created for a derived file is
                                ' not flagged.
                                parentTableNode.IsDirty = True
                            End If
                        End If
                        ' A Base file outside all-files mode adds nothing, and the loop moves on
                        ' to the next file. Every other path adds one Inactive placeholder and
                        ' then leaves the file loop.
                        If isBaseFileAndIsRepository Then
                            If viewAllFilesMode Then
                                classNode = Me.AddNodeToCodeTree(parentTableNode, "Refreshing Business Layer Sub Folder", 23, 23, DesignerTreeNode.TreeNodeType.Generic, DesignerTreeNode.TreeNodeStatusType.Inactive, False)
                                ' Exit For ends the file loop, so the remaining files in this
                                ' folder are not visited in this call.
                                Exit For
                            End If
                        Else
                            classNode = Me.AddNodeToCodeTree(parentTableNode, "Refreshing Business Layer Sub Folder", 23, 23, DesignerTreeNode.TreeNodeType.Generic, DesignerTreeNode.TreeNodeStatusType.Inactive, False)
                            Exit For
                        End If

                    ElseIf extension.EndsWith(".cs") Then
                        Dim tableName As String = fileName
                        If tableName.StartsWith("Base") Then
                            isBaseFileAndIsRepository = True
                        End If
                        If isBaseFileAndIsRepository Then
                            tableName = tableName.Substring(4)
                        End If

                        'Clean up table name
                        tableName = GetTableNameFromFileName(tableName)

                        Dim parentTableNode As DesignerTreeNode
                        If tableName = "" Then
                            parentTableNode = parentNode
                        Else
                            parentTableNode = CType(parentNode.FindNode(tableName, False), DesignerTreeNode)
                        End If
                        If IsNothing(parentTableNode) Then
                            ' Same steps as the VB branch. Only the placeholder text for the file
                            ' node differs.
                            parentTableNode = Me.AddNodeToCodeTree(parentNode, "Refreshing Business Layer Sub Folder", 5, 5, DesignerTreeNode.TreeNodeType.Generic, DesignerTreeNode.TreeNodeStatusType.Active, False)
                            If isBaseFileAndIsRepository Then
                                parentTableNode.IsDirty = True
                            End If
                        End If

                        If isBaseFileAndIsRepository Then
                            If viewAllFilesMode Then
                                classNode = Me.AddNodeToCodeTree(parentTableNode, "Refreshing Business Layer File", 23, 23, DesignerTreeNode.TreeNodeType.Generic, DesignerTreeNode.TreeNodeStatusType.Inactive, False)
                                Exit For
                            End If
                        Else
                            classNode = Me.AddNodeToCodeTree(parentTableNode, "Refreshing Business Layer File", 23, 23, DesignerTreeNode.TreeNodeType.Generic, DesignerTreeNode.TreeNodeStatusType.Inactive, False)
                            Exit For
                        End If
                    End If

                    ' Whichever node was added stores the full file path in Tag.
                    If Not IsNothing(classNode) Then
                        classNode.Tag = fileString
                    End If

                    If Not IsNothing(fileNode) Then
                        fileNode.Tag = repoTypePlaceHolder
                    End If
                Next
            End If

            If Not IsNothing(parentNode) Then
                'Remove all nodes whose status did not change to Active
                Prune(parentNode, False)
            End If

            ' Set True whenever this method completes. Only a full scan in
            ' RefreshBusinessLayerNode sets it back to False.
            _businessLayerNotRefreshYet = True

        Catch ex As Exception
            ' Errors are shown in an information box and then swallowed. Each recursion level has
            ' its own Try, so a failure inside one subfolder ends only that level, and the caller
            ' carries on with its next folder.
            MessageBox.Show("Unable to refresh tree. " & ex.Message, "Unable To Refresh Tree", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    ''' <summary>
    ''' Refreshes one business-layer folder much like InitializeBusinessLayerNode, with two
    ''' differences: new grouping nodes are named after the table, and every file in the folder is
    ''' visited without leaving the loop early. A placeholder file node is added only while its
    ''' grouping node has no children. Once FindNode returns the grouping node created for the first
    ''' file of a table, later files with the same table name add no further placeholder in this
    ''' pass.
    ''' </summary>
    Private Sub RefreshBusinessLayerSubFolderNode(ByVal parentNode As DesignerTreeNode)
        Try
            Dim mainForm As Main.MainForm = Main.MainForm.Instance
            Dim viewAllFilesMode As Boolean = mainForm.miView_AllCodeFiles.Checked

            Dim repoTypePlaceHolder As String
            Dim isBaseFileAndIsRepository As Boolean

            'Set all children nodes to dirty
            SetSubtreeDirty(parentNode)

            ' As in the other methods, a Tag that is not an existing directory skips both scans
            ' and goes straight to Prune.
            Dim parentPath As String = CStr(parentNode.Tag)
            If IO.Directory.Exists(parentPath) Then
                'Add nodes for all the directories under our 'parent node.
                For Each dirString As String In IO.Directory.GetDirectories(parentPath)
                    Dim dirName As String = dirString.Substring(dirString.LastIndexOf("\") + 1)

                    'We don't want our Business Layer directory appearing here...
                    If parentNode Is BusinessLayerNode AndAlso ApplicationFunctions.IsReservedApplicationFolder(dirName, False) Then
                        Continue For
                    End If

                    'Create the child's node
                    Dim dirNode As DesignerTreeNode = Me.AddNodeToCodeTree(parentNode, dirName, 5, 5, DesignerTreeNode.TreeNodeType.Folder, DesignerTreeNode.TreeNodeStatusType.Active, False)
                    dirNode.Tag = dirString

                    ' Subfolders are handed to RefreshBusinessLayerNode, not back into this
                    ' method, so they follow its expansion and initialization rules.
                    RefreshBusinessLayerNode(dirNode, True)
                Next

                'Add nodes for all the files under our 'parent node.
                For Each fileString As String In IO.Directory.GetFiles(parentPath)
                    isBaseFileAndIsRepository = False
                    Dim fileDirectoryPath As String = IO.Path.GetDirectoryName(fileString)
                    Dim fileName As String = IO.Path.GetFileName(fileString)
                    Dim extension As String = IO.Path.GetExtension(fileString)

                    Dim classNode As DesignerTreeNode = Nothing

                    Dim fileNode As DesignerTreeNode = Nothing

                    If extension.EndsWith(".vb") Then
                        Dim tableName As String = fileName
                        If tableName.StartsWith("Base") Then
                            isBaseFileAndIsRepository = True
                        End If
                        If isBaseFileAndIsRepository Then
                            tableName = tableName.Substring(4)
                        End If

                        'Clean up table name
                        tableName = GetTableNameFromFileName(tableName)

                        Dim parentTableNode As DesignerTreeNode
                        If tableName = "" Then
                            parentTableNode = parentNode
                        Else
                            parentTableNode = CType(parentNode.FindNode(tableName, False), DesignerTreeNode)
                        End If
                        If IsNothing(parentTableNode) Then
                            ' Unlike InitializeBusinessLayerNode, the new grouping node carries
                            ' the table name. This lets FindNode locate it for the next file of
                            ' the same table.
                            parentTableNode = Me.AddNodeToCodeTree(parentNode, tableName, 5, 5, DesignerTreeNode.TreeNodeType.Generic, DesignerTreeNode.TreeNodeStatusType.Active, False)
                            If isBaseFileAndIsRepository Then
                                parentTableNode.IsDirty = True
                            End If
                        End If

                        ' Count includes any children still present from earlier passes. A
                        ' grouping node that already has any child, even a dirty one, therefore
                        ' gets no new placeholder here.
                        If parentTableNode.Nodes.Count = 0 Then
                            If isBaseFileAndIsRepository Then
                                If viewAllFilesMode Then
                                    classNode = Me.AddNodeToCodeTree(parentTableNode, "Refreshing Business Layer File", 23, 23, DesignerTreeNode.TreeNodeType.Generic, DesignerTreeNode.TreeNodeStatusType.Inactive, False)
                                End If
                            Else
                                classNode = Me.AddNodeToCodeTree(parentTableNode, "Refreshing Business Layer File", 23, 23, DesignerTreeNode.TreeNodeType.Generic, DesignerTreeNode.TreeNodeStatusType.Inactive, False)
                            End If
                        End If

                    ElseIf extension.EndsWith(".cs") Then
                        Dim tableName As String = fileName
                        If tableName.StartsWith("Base") Then
                            isBaseFileAndIsRepository = True
                        End If
                        If isBaseFileAndIsRepository Then
                            tableName = tableName.Substring(4)
                        End If

                        'Clean up table name
                        tableName = GetTableNameFromFileName(tableName)

                        Dim parentTableNode As DesignerTreeNode
                        If tableName = "" Then
                            parentTableNode = parentNode
                        Else
                            parentTableNode = CType(parentNode.FindNode(tableName, False), DesignerTreeNode)
                        End If
                        If IsNothing(parentTableNode) Then
                            parentTableNode = Me.AddNodeToCodeTree(parentNode, tableName, 5, 5, DesignerTreeNode.TreeNodeType.Generic, DesignerTreeNode.TreeNodeStatusType.Active, False)
                            If isBaseFileAndIsRepository Then
                                parentTableNode.IsDirty = True
                            End If
                        End If

                        ' Same child-count rule as the VB branch.
                        If parentTableNode.Nodes.Count = 0 Then
                            If isBaseFileAndIsRepository Then
                                If viewAllFilesMode Then
                                    classNode = Me.AddNodeToCodeTree(parentTableNode, "Refreshing Business Layer File", 23, 23, DesignerTreeNode.TreeNodeType.Generic, DesignerTreeNode.TreeNodeStatusType.Inactive, False)
                                End If
                            Else
                                classNode = Me.AddNodeToCodeTree(parentTableNode, "Refreshing Business Layer File", 23, 23, DesignerTreeNode.TreeNodeType.Generic, DesignerTreeNode.TreeNodeStatusType.Inactive, False)
                            End If
                        End If
                    End If

                    If Not IsNothing(classNode) Then
                        classNode.Tag = fileString
                    End If

                    If Not IsNothing(fileNode) Then
                        fileNode.Tag = repoTypePlaceHolder
                    End If
                Next
            End If

            If Not IsNothing(parentNode) Then
                'Remove all nodes whose status did not change to Active
                Prune(parentNode, False)
            End If

        Catch ex As Exception
            ' Swallowed in the same way as the other refresh methods, so one failing folder does
            ' not stop its caller.
            MessageBox.Show("Unable to refresh tree. " & ex.Message, "Unable To Refresh Tree", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    ''' <summary>
    ''' Refreshes a business-layer folder node and produces real file nodes. With
    ''' refreshOnlyIfExpanded False, it first runs InitializeBusinessLayerNode; if the node is
    ''' collapsed it then stops with _businessLayerNotRefreshYet True, otherwise it continues to a
    ''' full scan. With True, an empty node is only initialized and the method returns. A node that
    ''' already has children is fully rescanned whether or not it is expanded.
    ''' </summary>
    Private Sub RefreshBusinessLayerNode(ByVal parentNode As DesignerTreeNode, Optional ByVal refreshOnlyIfExpanded As Boolean = True)
        Try

            If Not refreshOnlyIfExpanded Then
                InitializeBusinessLayerNode(parentNode)
            ElseIf parentNode.Nodes.Count = 0 Then
                ' The empty-node case returns right after initializing, so a first visit with the
                ' default argument yields placeholders only. It never produces real file nodes.
                InitializeBusinessLayerNode(parentNode)
                Exit Sub
            End If

            'Do not refresh files that are more than 1 level deep unless expanded
            If Not parentNode.IsExpanded AndAlso Not refreshOnlyIfExpanded Then
                ' Example: with False on a collapsed node, placeholders are built, the flag is set
                ' True, and no class nodes are added. With False on an expanded node, the
                ' placeholders just built are marked dirty below and left for Prune.
                _businessLayerNotRefreshYet = True
                Exit Sub
            End If

            ' Marks every existing child, including placeholders left by
            ' InitializeBusinessLayerNode. Any child that the scan below does not re-add is left
            ' for Prune.
            SetSubtreeDirty(parentNode)

            Dim mainForm As Main.MainForm = Main.MainForm.Instance
            Dim viewAllFilesMode As Boolean = mainForm.miView_AllCodeFiles.Checked

            'Set all children nodes to dirty
            SetSubtreeDirty(parentNode)

            Dim repoTypePlaceHolder As String
            Dim isBaseFileAndIsRepository As Boolean

            ' The folder to scan comes from Tag, which the parent pass filled in when it created
            ' this folder node.
            Dim parentPath As String = CStr(parentNode.Tag)
            If IO.Directory.Exists(parentPath) Then
                'Add nodes for all the directories under our 'parent node.
                For Each dirString As String In IO.Directory.GetDirectories(parentPath)
                    Dim dirName As String = dirString.Substring(dirString.LastIndexOf("\") + 1)

                    'We don't want our Business Layer directory appearing here...
                    If parentNode Is BusinessLayerNode AndAlso ApplicationFunctions.IsReservedApplicationFolder(dirName, False) Then
                        Continue For
                    End If

                    'Create the child's node
                    Dim dirNode As DesignerTreeNode = Me.AddNodeToCodeTree(parentNode, dirName, 5, 5, DesignerTreeNode.TreeNodeType.Folder, DesignerTreeNode.TreeNodeStatusType.Active, False)
                    dirNode.Tag = dirString

                    ' Recursion goes through this same method, so subfolders follow the same
                    ' rules: empty ones are only initialized, and ones that already have children
                    ' are fully rescanned.
                    RefreshBusinessLayerNode(dirNode, True)
                Next

                'Add nodes for all the files under our 'parent node.
                For Each fileString As String In IO.Directory.GetFiles(parentPath)
                    isBaseFileAndIsRepository = False
                    Dim fileDirectoryPath As String = IO.Path.GetDirectoryName(fileString)
                    Dim fileName As String = IO.Path.GetFileName(fileString)
                    Dim extension As String = IO.Path.GetExtension(fileString)

                    Dim classNode As DesignerTreeNode = Nothing

                    Dim fileNode As DesignerTreeNode = Nothing

                    If extension.EndsWith(".vb") Then
                        Dim tableName As String = fileName
                        If tableName.StartsWith("Base") Then
                            isBaseFileAndIsRepository = True
                        End If
                        If isBaseFileAndIsRepository Then
                            tableName = tableName.Substring(4)
                        End If

                        'Clean up table name
                        tableName = GetTableNameFromFileName(tableName)

                        Dim parentTableNode As DesignerTreeNode
                        If tableName = "" Then
                            parentTableNode = parentNode
                        Else
                            parentTableNode = CType(parentNode.FindNode(tableName, False), DesignerTreeNode)
                        End If
                        If IsNothing(parentTableNode) Then
                            ' Grouping nodes here are named after the table and receive True as
                            ' the last argument. Folder and file nodes receive False.
                            parentTableNode = Me.AddNodeToCodeTree(parentNode, tableName, 5, 5, DesignerTreeNode.TreeNodeType.Generic, DesignerTreeNode.TreeNodeStatusType.Active, True)
                            If isBaseFileAndIsRepository Then
                                parentTableNode.IsDirty = True
                            End If
                        End If
                        ' Base class files appear only in all-files mode. Derived class
                        ' files always appear.
                        If isBaseFileAndIsRepository Then
                            If viewAllFilesMode Then
                                ' VB files become VisualBasicClass nodes with image index 17, and
                                ' C# files below become CSharpClass nodes with 18. All are created
                                ' Active, unlike the Inactive placeholders.
                                classNode = Me.AddNodeToCodeTree(parentTableNode, fileName, 17, 17, DesignerTreeNode.TreeNodeType.VisualBasicClass, DesignerTreeNode.TreeNodeStatusType.Active, False)
                            End If
                        Else
                            classNode = Me.AddNodeToCodeTree(parentTableNode, fileName, 17, 17, DesignerTreeNode.TreeNodeType.VisualBasicClass, DesignerTreeNode.TreeNodeStatusType.Active, False)
                        End If

                    ElseIf extension.EndsWith(".cs") Then
                        Dim tableName As String = fileName
                        If tableName.StartsWith("Base") Then
                            isBaseFileAndIsRepository = True
                        End If
                        If isBaseFileAndIsRepository Then
                            tableName = tableName.Substring(4)
                        End If

                        'Clean up table name
                        tableName = GetTableNameFromFileName(tableName)

                        Dim parentTableNode As DesignerTreeNode
                        If tableName = "" Then
                            parentTableNode = parentNode
                        Else
                            parentTableNode = CType(parentNode.FindNode(tableName, False), DesignerTreeNode)
                        End If
                        If IsNothing(parentTableNode) Then
                            ' The C# branch creates its grouping node the same way, so VB and C#
                            ' files that map to the same table can share one grouping node.
                            parentTableNode = Me.AddNodeToCodeTree(parentNode, tableName, 5, 5, DesignerTreeNode.TreeNodeType.Generic, DesignerTreeNode.TreeNodeStatusType.Active, True)
                            If isBaseFileAndIsRepository Then
                                parentTableNode.IsDirty = True
                            End If
                        End If

                        If isBaseFileAndIsRepository Then
                            If viewAllFilesMode Then
                                classNode = Me.AddNodeToCodeTree(parentTableNode, fileName, 18, 18, DesignerTreeNode.TreeNodeType.CSharpClass, DesignerTreeNode.TreeNodeStatusType.Active, False)
                            End If
                        Else
                            classNode = Me.AddNodeToCodeTree(parentTableNode, fileName, 18, 18, DesignerTreeNode.TreeNodeType.CSharpClass, DesignerTreeNode.TreeNodeStatusType.Active, False)
                        End If
                    End If

                    If Not IsNothing(classNode) Then
                        ' The full file path stored here is what ties each class node to its file
                        ' on disk.
                        classNode.Tag = fileString
                    End If

                    If Not IsNothing(fileNode) Then
                        fileNode.Tag = repoTypePlaceHolder
                    End If
                Next
            End If

            If Not IsNothing(parentNode) Then
                'Remove all nodes whose status did not change to Active
                Prune(parentNode, False)
            End If

            ' Cleared only after a completed full scan. The early exit for collapsed nodes and
            ' every InitializeBusinessLayerNode call set it True instead.
            _businessLayerNotRefreshYet = False

        Catch ex As Exception
            MessageBox.Show("Unable to refresh tree. " & ex.Message, "Unable To Refresh Tree", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

#End Region

#Region " Data Access Layer Node "

    ''' <summary>
    ''' Delegates to RefreshDataAccessLayerNodeRecurse. That method catches its own exceptions, so
    ''' this handler only sees errors that escape the call itself.
    ''' </summary>
    Private Sub RefreshDataAccessLayerNode(ByVal parentNode As DesignerTreeNode)
        Try
            RefreshDataAccessLayerNodeRecurse(parentNode)

        Catch ex As Exception
            MessageBox.Show("Unable to refresh tree. " & ex.Message, "Unable To Refresh Tree", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub


    ''' <summary>
    ''' Builds a data-access folder node much like RefreshDataAccessLayerNodeRecurse. The difference
    ''' is that derived files at this level get the code-behind node types. Subfolders are handed to
    ''' RefreshDataAccessLayerNodeRecurse, so the code-behind types apply only to files directly in
    ''' the starting folder, and files in deeper folders get the class types.
    ''' </summary>
    Private Sub InitializeDataAccessLayerNodeRecurse(ByVal parentNode As DesignerTreeNode)
        Try

            Dim mainForm As Main.MainForm = Main.MainForm.Instance
            Dim viewAllFilesMode As Boolean = mainForm.miView_AllCodeFiles.Checked

            'Set all children nodes to dirty
            SetSubtreeDirty(parentNode)

            Dim repoTypePlaceHolder As String
            Dim isBaseFileAndIsRepository As Boolean

            ' A Tag that is not an existing directory skips both scans, and only the dirty-marking
            ' and Prune take effect.
            Dim parentPath As String = CStr(parentNode.Tag)
            If IO.Directory.Exists(parentPath) Then
                'Add nodes for all the directories under our 'parent node.
                For Each dirString As String In IO.Directory.GetDirectories(parentPath)
                    Dim dirName As String = dirString.Substring(dirString.LastIndexOf("\") + 1)

                    'We don't want our Data Access Layer directory appearing here...
                    If parentNode Is DataAccessLayerNode AndAlso ApplicationFunctions.IsReservedApplicationFolder(dirName, False) Then
                        Continue For
                    End If

                    'Create the child's node
                    Dim dirNode As DesignerTreeNode = Me.AddNodeToCodeTree(parentNode, dirName, 5, 5, DesignerTreeNode.TreeNodeType.Folder, DesignerTreeNode.TreeNodeStatusType.Active, False)
                    dirNode.Tag = dirString

                    ' Recursion switches here to RefreshDataAccessLayerNodeRecurse instead of this
                    ' method.
                    RefreshDataAccessLayerNodeRecurse(dirNode)
                Next

                'Add nodes for all the files under our 'parent node.
                For Each fileString As String In IO.Directory.GetFiles(parentPath)
                    isBaseFileAndIsRepository = False
                    Dim fileDirectoryPath As String = IO.Path.GetDirectoryName(fileString)
                    Dim fileName As String = IO.Path.GetFileName(fileString)
                    Dim extension As String = IO.Path.GetExtension(fileString)

                    Dim classNode As DesignerTreeNode = Nothing

                    Dim fileNode As DesignerTreeNode = Nothing

                    If extension.EndsWith(".vb") Then
                        Dim tableName As String = fileName
                        If tableName.StartsWith("Base") Then
                            isBaseFileAndIsRepository = True
                        End If
                        If isBaseFileAndIsRepository Then
                            ' Same Base-prefix rule as the business layer. For example,
                            ' BaseOrderTable.vb becomes OrderTable.vb, which then maps to Order.
                            tableName = tableName.Substring(4)
                        End If

                        'Clean up table name
                        tableName = GetTableNameFromFileName(tableName)

                        Dim parentTableNode As DesignerTreeNode
                        If tableName = "" Then
                            parentTableNode = parentNode
                        Else
                            parentTableNode = CType(parentNode.FindNode(tableName, False), DesignerTreeNode)
                        End If
                        If IsNothing(parentTableNode) Then
                            parentTableNode = Me.AddNodeToCodeTree(parentNode, tableName, 5, 5, DesignerTreeNode.TreeNodeType.Generic, DesignerTreeNode.TreeNodeStatusType.Active, True)
                            If isBaseFileAndIsRepository Then
                                parentTableNode.IsDirty = True
                            End If
                        End If
                        ' The grouping node is created before this check, so a Base file hidden
                        ' outside all-files mode still causes its table node to be added.
                        If isBaseFileAndIsRepository Then
                            If viewAllFilesMode Then
                                classNode = Me.AddNodeToCodeTree(parentTableNode, fileName, 17, 17, DesignerTreeNode.TreeNodeType.VisualBasicClass, DesignerTreeNode.TreeNodeStatusType.Active, False)
                            End If
                        Else
                            ' Derived VB files here become VisualBasicCodeBehind, while Base VB
                            ' files above stay VisualBasicClass. The C# branch mirrors this with
                            ' index 18 and the C# types.
                            classNode = Me.AddNodeToCodeTree(parentTableNode, fileName, 17, 17, DesignerTreeNode.TreeNodeType.VisualBasicCodeBehind, DesignerTreeNode.TreeNodeStatusType.Active, False)
                        End If

                    ElseIf extension.EndsWith(".cs") Then
                        Dim tableName As String = fileName
                        If tableName.StartsWith("Base") Then
                            isBaseFileAndIsRepository = True
                        End If
                        If isBaseFileAndIsRepository Then
                            tableName = tableName.Substring(4)
                        End If

                        'Clean up table name
                        tableName = GetTableNameFromFileName(tableName)

                        Dim parentTableNode As DesignerTreeNode
                        If tableName = "" Then
                            parentTableNode = parentNode
                        Else
                            parentTableNode = CType(parentNode.FindNode(tableName, False), DesignerTreeNode)
                        End If
                        If IsNothing(parentTableNode) Then
                            parentTableNode = Me.AddNodeToCodeTree(parentNode, tableName, 5, 5, DesignerTreeNode.TreeNodeType.Generic, DesignerTreeNode.TreeNodeStatusType.Active, True)
                            If isBaseFileAndIsRepository Then
                                parentTableNode.IsDirty = True

                            End If
                        End If

                        If isBaseFileAndIsRepository Then
                            If viewAllFilesMode Then
                                classNode = Me.AddNodeToCodeTree(parentTableNode, fileName, 18, 18, DesignerTreeNode.TreeNodeType.CSharpClass, DesignerTreeNode.TreeNodeStatusType.Active, False)
                            End If
                        Else
                            classNode = Me.AddNodeToCodeTree(parentTableNode, fileName, 18, 18, DesignerTreeNode.TreeNodeType.CSharpCodeBehind, DesignerTreeNode.TreeNodeStatusType.Active, False)
                        End If
                    End If

                    If Not IsNothing(classNode) Then
                        classNode.Tag = fileString
                    End If

                    If Not IsNothing(fileNode) Then
                        fileNode.Tag = repoTypePlaceHolder
                    End If
                Next
            End If

            If Not IsNothing(parentNode) Then
                'Remove all nodes whose status did not change to Active
                Prune(parentNode, False)
            End If

        Catch ex As Exception
            ' As elsewhere, the error is shown and swallowed, so a caller continues after a
            ' failing folder.
            MessageBox.Show("Unable to refresh tree. " & ex.Message, "Unable To Refresh Tree", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    ''' <summary>
    ''' Rescans a data-access folder and every subfolder below it on each call, with no expansion
    ''' check. It adds folder, table grouping and file nodes as Active and then prunes the rest.
    ''' Base and derived files both become class nodes, and only all-files mode decides whether Base
    ''' files appear.
    ''' </summary>
    Private Sub RefreshDataAccessLayerNodeRecurse(ByVal parentNode As DesignerTreeNode)
        Try
            Dim mainForm As Main.MainForm = Main.MainForm.Instance
            Dim viewAllFilesMode As Boolean = mainForm.miView_AllCodeFiles.Checked

            'Set all children nodes to dirty
            SetSubtreeDirty(parentNode)

            Dim repoTypePlaceHolder As String
            Dim isBaseFileAndIsRepository As Boolean

            Dim parentPath As String = CStr(parentNode.Tag)
            ' A missing directory skips both scans, and Prune then runs over the children that
            ' were just marked dirty.
            If IO.Directory.Exists(parentPath) Then
                'Add nodes for all the directories under our 'parent node.
                For Each dirString As String In IO.Directory.GetDirectories(parentPath)
                    Dim dirName As String = dirString.Substring(dirString.LastIndexOf("\") + 1)

                    'We don't want our Data Access Layer directory appearing here...
                    If parentNode Is DataAccessLayerNode AndAlso ApplicationFunctions.IsReservedApplicationFolder(dirName, False) Then
                        Continue For
                    End If

                    'Create the child's node
                    Dim dirNode As DesignerTreeNode = Me.AddNodeToCodeTree(parentNode, dirName, 5, 5, DesignerTreeNode.TreeNodeType.Folder, DesignerTreeNode.TreeNodeStatusType.Active, False)
                    dirNode.Tag = dirString

                    ' Each subfolder gets its own call with its own Try. An error deep in the tree
                    ' shows a message, and the parent continues with its remaining folders and
                    ' then its files.
                    RefreshDataAccessLayerNodeRecurse(dirNode)
                Next

                'Add nodes for all the files under our 'parent node.
                For Each fileString As String In IO.Directory.GetFiles(parentPath)
                    isBaseFileAndIsRepository = False
                    Dim fileDirectoryPath As String = IO.Path.GetDirectoryName(fileString)
                    Dim fileName As String = IO.Path.GetFileName(fileString)
                    Dim extension As String = IO.Path.GetExtension(fileString)

                    Dim classNode As DesignerTreeNode = Nothing

                    Dim fileNode As DesignerTreeNode = Nothing

                    If extension.EndsWith(".vb") Then
                        Dim tableName As String = fileName
                        If tableName.StartsWith("Base") Then
                            isBaseFileAndIsRepository = True
                        End If
                        If isBaseFileAndIsRepository Then
                            tableName = tableName.Substring(4)
                        End If

                        'Clean up table name
                        tableName = GetTableNameFromFileName(tableName)

                        Dim parentTableNode As DesignerTreeNode
                        If tableName = "" Then
                            parentTableNode = parentNode
                        Else
                            parentTableNode = CType(parentNode.FindNode(tableName, False), DesignerTreeNode)
                        End If
                        If IsNothing(parentTableNode) Then
                            parentTableNode = Me.AddNodeToCodeTree(parentNode, tableName, 5, 5, DesignerTreeNode.TreeNodeType.Generic, DesignerTreeNode.TreeNodeStatusType.Active, True)
                            If isBaseFileAndIsRepository Then
                                parentTableNode.IsDirty = True
                            End If
                        End If
                        ' The grouping node above already exists at this point, so a Base file
                        ' hidden outside all-files mode still leaves its table node in the tree
                        ' for this pass.
                        If isBaseFileAndIsRepository Then
                            If viewAllFilesMode Then
                                classNode = Me.AddNodeToCodeTree(parentTableNode, fileName, 17, 17, DesignerTreeNode.TreeNodeType.VisualBasicClass, DesignerTreeNode.TreeNodeStatusType.Active, False)
                            End If
                        Else
                            classNode = Me.AddNodeToCodeTree(parentTableNode, fileName, 17, 17, DesignerTreeNode.TreeNodeType.VisualBasicClass, DesignerTreeNode.TreeNodeStatusType.Active, False)
                        End If

                    ElseIf extension.EndsWith(".cs") Then
                        Dim tableName As String = fileName
                        If tableName.StartsWith("Base") Then
                            isBaseFileAndIsRepository = True
                        End If
                        If isBaseFileAndIsRepository Then
                            tableName = tableName.Substring(4)
                        End If

                        'Clean up table name
                        tableName = GetTableNameFromFileName(tableName)

                        Dim parentTableNode As DesignerTreeNode
                        If tableName = "" Then
                            parentTableNode = parentNode
                        Else
                            parentTableNode = CType(parentNode.FindNode(tableName, False), DesignerTreeNode)
                        End If
                        If IsNothing(parentTableNode) Then
                            parentTableNode = Me.AddNodeToCodeTree(parentNode, tableName, 5, 5, DesignerTreeNode.TreeNodeType.Generic, DesignerTreeNode.TreeNodeStatusType.Active, True)
                            If isBaseFileAndIsRepository Then
                                parentTableNode.IsDirty = True

                            End If
                        End If

                        If isBaseFileAndIsRepository Then
                            If viewAllFilesMode Then
                                classNode = Me.AddNodeToCodeTree(parentTableNode, fileName, 18, 18, DesignerTreeNode.TreeNodeType.CSharpClass, DesignerTreeNode.TreeNodeStatusType.Active, False)
                            End If
                        Else
                            ' Derived C# files use CSharpClass here, matching the VB branch,
                            ' rather than the code-behind types used by
                            ' InitializeDataAccessLayerNodeRecurse.
                            classNode = Me.AddNodeToCodeTree(parentTableNode, fileName, 18, 18, DesignerTreeNode.TreeNodeType.CSharpClass, DesignerTreeNode.TreeNodeStatusType.Active, False)
                        End If
                    End If

                    If Not IsNothing(classNode) Then
                        classNode.Tag = fileString
                    End If

                    If Not IsNothing(fileNode) Then
                        fileNode.Tag = repoTypePlaceHolder
                    End If
                Next
            End If

            If Not IsNothing(parentNode) Then
                'Remove all nodes whose status did not change to Active
                Prune(parentNode, False)
            End If

        Catch ex As Exception
            MessageBox.Show("Unable to refresh tree. " & ex.Message, "Unable To Refresh Tree", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Removes one known suffix, together with the project's extension, from a file name and
    ''' returns what is left as the table name. It returns an empty string when no suffix matches.
    ''' Callers strip any Base prefix before calling, so only the suffix is handled here.
    ''' </summary>
    Private Function GetTableNameFromFileName(ByVal fileName As String) As String
        Dim extension As String = "vb"
        ' The extension comes from the project's code-language setting, not from the file. In a VB
        ' project, OrderView.cs matches no suffix and yields an empty string, so that file is
        ' placed directly under the scanned folder.
        If AppInfoSettings.Current.GetCodeLanguageFromString() = CodeLanguage.CSharp Then
            extension = "cs"
        End If

        ' Longer suffixes are tested before the shorter ones they end with. For
        ' CustomerSqlTable.vb the SqlTable test matches and gives Customer, whereas testing Table
        ' first would leave CustomerSql.
        If fileName.EndsWith("SqlTable." & extension) Then
            ' Replace removes every occurrence of the suffix text, not only the trailing one. The
            ' EndsWith guard only ensures that at least one occurrence is at the end.
            fileName = Replace(fileName, "SqlTable." & extension, "")
        ElseIf fileName.EndsWith("Table." & extension) Then
            fileName = Replace(fileName, "Table." & extension, "")
        ElseIf fileName.EndsWith("SqlView." & extension) Then
            fileName = Replace(fileName, "SqlView." & extension, "")
        ElseIf fileName.EndsWith("View." & extension) Then
            fileName = Replace(fileName, "View." & extension, "")
        ElseIf fileName.EndsWith("SqlQuery." & extension) Then
            fileName = Replace(fileName, "SqlQuery." & extension, "")
        ElseIf fileName.EndsWith("Query." & extension) Then
            fileName = Replace(fileName, "Query." & extension, "")
        ElseIf fileName.EndsWith("Record." & extension) Then
            fileName = Replace(fileName, "Record." & extension, "")
        ElseIf fileName.EndsWith("Definition." & extension) Then
            fileName = Replace(fileName, "Definition." & extension, "")
        ElseIf fileName.EndsWith("Controller." & extension) Then
            fileName = Replace(fileName, "Controller." & extension, "")
        Else
            ' A name with none of these suffixes, such as Helpers.vb, returns an empty string.
            ' Callers treat that as no table and use the folder node itself as the parent.
            fileName = ""
        End If
        Return fileName
    End Function

End Class
End Namespace
