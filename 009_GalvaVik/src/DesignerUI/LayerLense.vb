' Builds the Stored Procedures view of a designer tree: a top node, one folder per table-like name
' taken from the .sql file names in the application's StoredProcedures directory, and procedure
' leaves under each folder. StoredProcedureLayerLense overrides the LayerLense hooks, while
' LayerLense keeps the shared lens collection and hands the settings on to Lense. PopulateTree
' reads Settings.MagnificationDepth to choose between clearing the tree at depth 0 and building it
' at depth 1. When the application cannot have stored procedures or must be built first, it warns,
' sets the depth to 0 and calls itself. After building, it restores the leaf remembered for the
' current depth if that leaf is still in the tree, otherwise selects the first leaf, then prefixes
' the top node and expands everything.
Imports GalvaVik.Designer
Imports GalvaVik.Tools

Namespace DesignerUI

    ''' <summary>
    ''' Lens for the stored-procedure layer; its working state comes from the TelescopeSettings and
    ''' the shared lens collection passed to the LayerLense constructor.
    ''' </summary>
    Friend Class StoredProcedureLayerLense
        Inherits LayerLense

#Region "Constructors"
        ''' <summary>
        ''' Adds nothing of its own: both arguments go to LayerLense, which keeps the collection and
        ''' passes the settings to Lense.
        ''' </summary>
        Friend Sub New(ByVal settings As TelescopeSettings, ByVal sharedLenses As SharedLenseCollection)
            MyBase.New(settings, sharedLenses)
        End Sub
#End Region

#Region "Interface Methods"

        ''' <summary>
        ''' Returns True only when the depth-1 top node was built. It returns False at depth 0, for
        ''' an empty StoredProcedures directory, for any other depth, and after falling back to
        ''' depth 0. nodeTextToSelect and nodeTypeToSelect are not read here; the selection comes
        ''' from the settings instead.
        ''' </summary>
        Friend Overrides Function PopulateTree(ByVal tree As System.Windows.Forms.TreeView, _
                                    Optional ByVal nodeTextToSelect As String = Nothing, _
                                    Optional ByVal nodeTypeToSelect As TelescopeShared.NodeTypes = TelescopeShared.NodeTypes.Invalid) _
                                    As Boolean
            ' Stays False unless a branch sets it. A MagnificationDepth other than 0 or 1 matches
            ' no Case, so nothing is built, but the selection, prefix and expand steps still run
            ' on whatever the tree already holds.
            Dim populated As Boolean = False
            Try
                Select Case Settings.MagnificationDepth
                    Case 0
                        ' Depth 0 empties the view and marks the tree as selected. The Return
                        ' leaves at once, so the selection, AddPrefixToTopNode and ExpandAll steps
                        ' at the end are skipped.
                        tree.Nodes.Clear()
                        Settings.IsTreeSelected = True
                        Return False
                    Case 1

                        ' Applications that cannot have stored procedures get the warning in the
                        ' outer Else and are dropped back to depth 0.
                        If ApplicationFunctions.CanApplicationHaveStoredProcedures() Then

                            ' Its existence is checked only further down, so a missing directory
                            ' still leaves a bare top node when no build is pending.
                            Dim storedProcedures As String = _
                                SharedUtils.GetApplicationDirectory() & "\StoredProcedures"

                            ' When a build is pending, the Else branch shows a warning instead of
                            ' listing files.
                            If Not Settings.NeedToBuildApplication() Then

                                ' The tree is rebuilt from scratch on every call, so the folder
                                ' lookup below only ever finds folders created in this pass.
                                tree.Nodes.Clear()
                                Dim top As New TelescopeShared.TelescopeTreeNode("Stored Procedures", _
                                    TelescopeShared.NodeTypes.StoredProceduresLayer, Nothing, _
                                    Nothing)
                                ' Image 28 marks the layer root. Folders use 20 and procedure
                                ' leaves 25; all are indices into the tree's image list.
                                top.ImageIndex = 28
                                top.SelectedImageIndex = 28

                                tree.Nodes.Add(top)

                                ' Without the StoredProcedure license feature, or without the
                                ' directory, the tree keeps only the top node and the method still
                                ' returns True.
                                If LicenseFeatures.IsFeatureEnabled _
                                    (LicenseFeatures.Features.StoredProcedure) Then
                                    If System.IO.Directory.Exists(storedProcedures) Then

                                        ' GetFiles returns every file in the directory; files that
                                        ' do not end in ".sql" are passed over inside the loop.
                                        Dim files As String() = System.IO.Directory. _
                                                                GetFiles(storedProcedures)
                                        Dim filepath As String
                                        Dim filename As String

                                        'Check if any files exist
                                        If files.Length <= 0 Then
                                            ' An empty directory returns False at once. The top
                                            ' node stays in place, but the selection,
                                            ' AddPrefixToTopNode and ExpandAll steps at the end do
                                            ' not run.
                                            Return False
                                        End If

                                        For Each filepath In files
                                            ' Keeps the text after the last backslash, e.g.
                                            ' "...\StoredProcedures\pShopCustomerAdd.sql" gives
                                            ' "pShopCustomerAdd.sql".
                                            filename = filepath.Substring _
                                                    (filepath.LastIndexOf("\") + 1)

                                            ' Marks files whose own name ends in an operation
                                            ' suffix. Such a file becomes a single leaf, while
                                            ' every other .sql file is scanned for procedure
                                            ' names.
                                            Dim isSP0 As Boolean = False

                                            'SP0_TABLENAME
                                            If filename.EndsWith(".sql") Then
                                                ' The name without ".sql" is the leaf text for
                                                ' suffix-named files.
                                                Dim nodeText = filename.Replace(".sql", "")
                                                ' Skips the application name's length plus one
                                                ' character. With a name of length 4,
                                                ' "pShopCustomerAdd" gives Substring(5) =
                                                ' "CustomerAdd". A file name shorter than that makes
                                                ' Substring throw, and the exception leaves the
                                                ' method because the Try has no Catch.
                                                Dim folderName = _
                                                    nodeText.Substring(ApplicationFunctions. _
                                                    GetApplicationName().Length + 1)

                                                'skip over SP1_TABLENAME files
                                                If filename.StartsWith("p") Then
                                                    ' Suffixes are tested only for names that begin with
                                                    ' a lowercase "p". The first matching suffix is
                                                    ' stripped once, so "CustomerAdd" becomes "Customer"
                                                    ' and "CustomerGetStats" becomes "Customer".
                                                    If folderName.EndsWith("Add") Then
                                                        folderName = folderName.Substring(0, _
                                                            folderName.Length - "Add".Length)
                                                        ' A "p" name with none of the listed suffixes keeps
                                                        ' isSP0 False and goes to the content scan below.
                                                        isSP0 = True
                                                    ElseIf folderName.EndsWith("DeleteRecords") Then
                                                        folderName = folderName.Substring(0, _
                                                            folderName.Length - _
                                                              "DeleteRecords".Length)
                                                        isSP0 = True
                                                    ElseIf folderName.EndsWith("Delete") Then
                                                        folderName = folderName.Substring(0, _
                                                            folderName.Length - "Delete".Length)
                                                        isSP0 = True
                                                    ElseIf folderName.EndsWith("DrillDown") Then
                                                        folderName = folderName.Substring(0, _
                                                            folderName.Length - "DrillDown".Length)
                                                        isSP0 = True
                                                    ElseIf folderName.EndsWith("Export") Then
                                                        folderName = folderName.Substring(0, _
                                                            folderName.Length - "Export".Length)
                                                        isSP0 = True
                                                    ElseIf folderName.EndsWith("GetList") Then
                                                        folderName = folderName.Substring(0, _
                                                            folderName.Length - "GetList".Length)
                                                        isSP0 = True
                                                    ElseIf folderName.EndsWith("GetStats") Then
                                                        folderName = folderName.Substring(0, _
                                                            folderName.Length - "GetStats".Length)
                                                        isSP0 = True
                                                    ElseIf folderName.EndsWith("Get") Then
                                                        folderName = folderName.Substring(0, _
                                                            folderName.Length - "Get".Length)
                                                        isSP0 = True
                                                    ElseIf folderName.EndsWith("Update") Then
                                                        folderName = folderName.Substring(0, _
                                                            folderName.Length - "Update".Length)
                                                        isSP0 = True
                                                    End If
                                                End If

                                                ' For non-suffix files the folder name skips just
                                                ' the application name's length, one character fewer
                                                ' than above. With a length-4 name, "ShopCustomer"
                                                ' gives "Customer".
                                                If Not isSP0 Then
                                                    folderName = _
                                                        nodeText.Substring(ApplicationFunctions. _
                                                        GetApplicationName().Length)
                                                End If

                                                'Check if folder exists already
                                                Dim tn0 As TelescopeShared.TelescopeTreeNode = Nothing
                                                ' A linear scan over the top node's children matches
                                                ' folders on Value, which holds the folder name.
                                                ' Each distinct name therefore gets one folder,
                                                ' however many files map to it.
                                                Dim found As Boolean = False
                                                For Each tn0 In top.Nodes
                                                    If tn0.Value = folderName Then
                                                        found = True
                                                        Exit For
                                                    End If
                                                Next
                                                ' The first file for a name creates the folder. Its
                                                ' Value is the folder name so that the scan above
                                                ' finds it for later files.
                                                If Not found Then
                                                    tn0 = New TelescopeShared.TelescopeTreeNode(folderName, TelescopeShared.NodeTypes.Folder, _
                                                        folderName, Nothing)
                                                    tn0.ImageIndex = 20
                                                    tn0.SelectedImageIndex = 20
                                                    top.Nodes.Add(tn0)
                                                End If

                                                ' tn0 is now the matched or the new folder. A
                                                ' suffix-named file adds one leaf showing its full
                                                ' name without extension, e.g. "pShopCustomerAdd",
                                                ' with the file path as its value.
                                                If isSP0 Then
                                                    'Add tablename node
                                                    Dim tn1 As TelescopeShared.TelescopeTreeNode = New _
                                                        TelescopeShared.TelescopeTreeNode(nodeText, TelescopeShared.NodeTypes. _
                                                        StoredProcedures, filepath, Nothing)
                                                    tn1.ImageIndex = 25
                                                    tn1.SelectedImageIndex = 25
                                                    tn0.Nodes.Add(tn1)
                                                Else
                                                    'Add tablename, leaf nodes
                                                    Dim content As String
                                                    ' Reads the whole file. Each procedure name found
                                                    ' adds a leaf named after it, all carrying the same
                                                    ' file path. Leaves are added in this fixed order,
                                                    ' whatever their order in the file.
                                                    content = CommonUtils.ReadTextFile(filepath)

                                                    ' A plain, case-sensitive substring search; a match
                                                    ' anywhere in the text counts.
                                                    If content.IndexOf("PROCEDURE AddRecord") >= 0 Then
                                                        Dim tn2_0 As TelescopeShared.TelescopeTreeNode = New _
                                                            TelescopeShared.TelescopeTreeNode("AddRecord", _
                                                            TelescopeShared.NodeTypes.StoredProcedures, _
                                                            filepath, Nothing)
                                                        tn2_0.ImageIndex = 25
                                                        tn2_0.SelectedImageIndex = 25
                                                        tn0.Nodes.Add(tn2_0)
                                                    End If
                                                    ' "PROCEDURE DeleteRecords" contains "PROCEDURE
                                                    ' DeleteRecord", so it is removed before searching.
                                                    ' A file with only DeleteRecords therefore gets just
                                                    ' the DeleteRecords leaf, while a file with both
                                                    ' gets both.
                                                    If content.Replace("PROCEDURE DeleteRecords", "").IndexOf("PROCEDURE DeleteRecord") >= 0 Then
                                                        Dim tn2_1 As TelescopeShared.TelescopeTreeNode = New _
                                                            TelescopeShared.TelescopeTreeNode("DeleteRecord", _
                                                            TelescopeShared.NodeTypes.StoredProcedures, _
                                                            filepath, Nothing)
                                                        tn2_1.ImageIndex = 25
                                                        tn2_1.SelectedImageIndex = 25
                                                        tn0.Nodes.Add(tn2_1)
                                                    End If
                                                    ' Searches the unaltered content, independent of the
                                                    ' DeleteRecord test above.
                                                    If content.IndexOf("PROCEDURE DeleteRecords") >= 0 Then
                                                        Dim tn2_2 As TelescopeShared.TelescopeTreeNode = New _
                                                            TelescopeShared.TelescopeTreeNode("DeleteRecords", _
                                                            TelescopeShared.NodeTypes.StoredProcedures, _
                                                            filepath, Nothing)
                                                        tn2_2.ImageIndex = 25
                                                        tn2_2.SelectedImageIndex = 25
                                                        tn0.Nodes.Add(tn2_2)
                                                    End If
                                                    If content.IndexOf("PROCEDURE DrillDown") >= 0 Then
                                                        Dim tn2_3 As TelescopeShared.TelescopeTreeNode = New _
                                                            TelescopeShared.TelescopeTreeNode("DrillDown", _
                                                            TelescopeShared.NodeTypes.StoredProcedures, _
                                                            filepath, Nothing)
                                                        tn2_3.ImageIndex = 25
                                                        tn2_3.SelectedImageIndex = 25
                                                        tn0.Nodes.Add(tn2_3)
                                                    End If
                                                    If content.IndexOf("PROCEDURE Export") >= 0 Then
                                                        Dim tn2_4 As TelescopeShared.TelescopeTreeNode = New _
                                                            TelescopeShared.TelescopeTreeNode("Export", _
                                                            TelescopeShared.NodeTypes.StoredProcedures, _
                                                            filepath, Nothing)
                                                        tn2_4.ImageIndex = 25
                                                        tn2_4.SelectedImageIndex = 25
                                                        tn0.Nodes.Add(tn2_4)
                                                    End If
                                                    If content.IndexOf("PROCEDURE GetList") >= 0 Then
                                                        Dim tn2_5 As TelescopeShared.TelescopeTreeNode = New _
                                                            TelescopeShared.TelescopeTreeNode("GetList", _
                                                            TelescopeShared. _
                                                            NodeTypes.StoredProcedures, filepath, _
                                                            Nothing)
                                                        tn2_5.ImageIndex = 25
                                                        tn2_5.SelectedImageIndex = 25
                                                        tn0.Nodes.Add(tn2_5)
                                                    End If
                                                    ' GetRecord is searched under its full name, unlike
                                                    ' the "Get" suffix stripped from file names earlier.
                                                    If content.IndexOf("PROCEDURE GetRecord") >= 0 Then
                                                        Dim tn2_6 As TelescopeShared.TelescopeTreeNode = New _
                                                            TelescopeShared.TelescopeTreeNode("GetRecord", _
                                                            TelescopeShared.NodeTypes.StoredProcedures, _
                                                            filepath, Nothing)
                                                        tn2_6.ImageIndex = 25
                                                        tn2_6.SelectedImageIndex = 25
                                                        tn0.Nodes.Add(tn2_6)
                                                    End If
                                                    If content.IndexOf("PROCEDURE GetStats") >= 0 Then
                                                        Dim tn2_7 As TelescopeShared.TelescopeTreeNode = New _
                                                            TelescopeShared.TelescopeTreeNode("GetStats", _
                                                            TelescopeShared.NodeTypes.StoredProcedures, _
                                                            filepath, Nothing)
                                                        tn2_7.ImageIndex = 25
                                                        tn2_7.SelectedImageIndex = 25
                                                        tn0.Nodes.Add(tn2_7)
                                                    End If
                                                    ' A file matching none of these names still leaves
                                                    ' its folder in the tree, with no leaves under it.
                                                    If content.IndexOf("PROCEDURE UpdateRecord") >= 0 Then
                                                        Dim tn2_8 As TelescopeShared.TelescopeTreeNode = New _
                                                            TelescopeShared.TelescopeTreeNode("UpdateRecord", _
                                                            TelescopeShared.NodeTypes.StoredProcedures, _
                                                            filepath, Nothing)
                                                        tn2_8.ImageIndex = 25
                                                        tn2_8.SelectedImageIndex = 25
                                                        tn0.Nodes.Add(tn2_8)
                                                    End If

                                                End If
                                            End If

                                        Next
                                    End If
                                    ' Reached whether or not the feature is enabled or the
                                    ' directory exists, so True means only that the top node was
                                    ' added, not that any procedures were found.
                                    populated = True
                                End If
                            Else
                                'The build is invalid
                                'Check if is latest build is available
                                If Not System.IO.Directory.Exists(storedProcedures) Then
                                    ' The tree is made visible while the modal warning is open and
                                    ' hidden once it is dismissed. The same happens whether or not
                                    ' the directory exists.
                                    tree.Visible = True
                                    MessageBox.Show( _
                                        "This information is not available until the application is built.", _
                                        "Application Not Built", MessageBoxButtons.OK, _
                                        MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2)
                                    tree.Visible = False
                                Else
                                    tree.Visible = True
                                    MessageBox.Show( _
                                        "This information is not available until the application is built.", _
                                        "Application Not Built", MessageBoxButtons.OK, _
                                        MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2)
                                    tree.Visible = False
                                End If
                                ' Dropping to depth 0 and recursing clears the tree and sets
                                ' IsTreeSelected. As a result, populated ends False and the
                                ' selection block below is skipped.
                                Settings.MagnificationDepth = 0
                                populated = PopulateTree(tree)
                            End If
                        Else
                            ' Same fallback as for an unbuilt application: warn, set the depth to
                            ' 0, and let the recursive call clear the tree.
                            MessageBox.Show( _
                                "There is no stored procedures generated for this application.", _
                                "Stored Procedures Not Generated", MessageBoxButtons.OK, _
                                MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2)
                            Settings.MagnificationDepth = 0
                            populated = PopulateTree(tree)
                        End If

                End Select
            Finally
            End Try
            'Select Leaf Node
            If Not Settings.IsTreeSelected Then

                ' The remembered node for the current depth is reused only if it is a leaf.
                ' GetNodeCount(False) counts its direct children, and the node must have none.
                Dim previouslySelectedNode As TelescopeShared.TelescopeTreeNode = _
                                   Settings.GetPreviouslySelectedNodeAtThisLevel _
                                       (Settings.MagnificationDepth)

                If Not IsNothing(previouslySelectedNode) AndAlso _
                   previouslySelectedNode.GetNodeCount(False) <= 0 Then

                    ' Presence is judged by text alone, so another node with the same text also
                    ' counts as present.
                    If IsNodePresentInTree(tree, previouslySelectedNode) Then
                        ' The search starts at tree.TopNode with only the remembered text and
                        ' NodeTypes.Invalid as its type. The settings are then told that the
                        ' remembered node is the selection.
                        SelectThisNode(tree.TopNode, _
                                    previouslySelectedNode.Text, "", TelescopeShared.NodeTypes.Invalid)
                        Settings.SetTreeSelection(previouslySelectedNode)
                    Else
                        ' The remembered leaf is gone from the rebuilt tree, so the first leaf is
                        ' selected instead.
                        SelectFirstLeafNodeByVal(tree)
                    End If
                Else
                    SelectFirstLeafNodeByVal(tree)
                End If
            End If

            ' Also runs in the outer call after a fallback recursion, on the tree that the depth-0
            ' call has just cleared.
            Settings.AddPrefixToTopNode(tree)

            ' Expands every folder so that all procedure leaves are visible at once.
            tree.ExpandAll()

            Return populated

        End Function

        ''' <summary>
        ''' True when FindNodeByText, starting from tree.TopNode, finds a node with the same Text.
        ''' Node types and values are not compared.
        ''' </summary>
        Private Function IsNodePresentInTree(ByVal tree As TreeView, _
                                             ByVal node As TelescopeShared.TelescopeTreeNode) As Boolean
            Dim tn As TelescopeShared.TelescopeTreeNode = FindNodeByText(tree.TopNode, node.Text)
            If IsNothing(tn) Then
                Return False
            End If
            Return True
        End Function


        ''' <summary>
        ''' Calls LicenseManager.ShowFeatureMessage only when the StoredProcedure feature is
        ''' enabled; otherwise the call does nothing.
        ''' </summary>
        Friend Overrides Sub ShowDescription(ByVal browser As AxSHDocVw.AxWebBrowser)
            If LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.StoredProcedure) Then
                LicenseManager.ShowFeatureMessage(LicenseFeatures.Features.StoredProcedure)
            End If
        End Sub

#End Region

    End Class

    Partial Friend MustInherit Class LayerLense
        Inherits Lense

        ''' <summary>
        ''' Set once by the constructor. Derived lenses read it through SharedLenses, and nothing in
        ''' this class replaces it.
        ''' </summary>
        Private _sharedLenses As SharedLenseCollection

#Region "Constructors"
        ''' <summary>
        ''' Settings go to Lense, while the collection is kept here and not passed on.
        ''' </summary>
        Friend Sub New(ByVal settings As TelescopeSettings, ByVal sharedLenses As SharedLenseCollection)
            MyBase.New(settings)
            _sharedLenses = sharedLenses
        End Sub
#End Region

#Region "Interface Methods"
        ''' <summary>
        ''' Default for derived lenses that do not override it. It delegates to StubPopulateTree
        ''' with the tree only, so the preselect text and node type are dropped.
        ''' </summary>
        Friend Overrides Function PopulateTree(ByVal tree As System.Windows.Forms.TreeView, _
            Optional ByVal nodeTextToPreselect As String = Nothing, _
            Optional ByVal nodeTypeToSelect As TelescopeShared.NodeTypes = TelescopeShared.NodeTypes.Invalid) As Boolean
            Return StubPopulateTree(tree)
        End Function

        ''' <summary>
        ''' Default for derived lenses: passes the browser straight to StubShowDescription.
        ''' </summary>
        Friend Overrides Sub ShowDescription(ByVal browser As AxSHDocVw.AxWebBrowser)
            StubShowDescription(browser)
        End Sub

#End Region

#Region "Accessors"
        ''' <summary>
        ''' Read-only to derived classes; it returns the reference stored by the constructor.
        ''' </summary>
        Protected ReadOnly Property SharedLenses() As SharedLenseCollection
            Get
                Return _sharedLenses
            End Get
        End Property

#End Region

    End Class


End Namespace
