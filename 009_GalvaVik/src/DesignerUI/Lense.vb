' Serves as the shared base for panes that fill a TreeView of TelescopeTreeNode items and show a
' description for the chosen item in an embedded browser control; subclasses supply both through
' PopulateTree and ShowDescription. The shared helpers search a tree depth-first for the first
' node matching a value, a text fragment, a whole text, or text with value and type, and
' SelectThisNode picks the search from the arguments it is given. SelectFirstLeafNodeByVal and
' SelectLeafNode choose a starting node, preferring the one remembered in the settings, step
' around nodes marked as triggering a build, and write the final choice back to the settings. A
' single ImageList and a path-to-index Hashtable are shared by every instance; the first
' constructor builds them, and the order of adding fixes each image's position.
Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports BaseClasses.Utils.StringUtils
Imports GalvaVik.Designer
Imports GalvaVik.DesignerUI.TelescopeShared


Namespace DesignerUI
    Friend MustInherit Class Lense

#Region "Instance Variables"
        ''' <summary>
        ''' Set once by the constructor; it supplies the remembered selection value, the
        ''' magnification depth and the place where the new selection is stored.
        ''' </summary>
        Private _settings As TelescopeSettings
        ''' <summary>
        ''' Folder constants begin with a backslash so they can be appended directly to
        ''' CodeTelescopeApplicationFolder.
        ''' </summary>
        Protected Const codeTelescopeHTMLfolder As String = "\DesignerUI\CodeTelescope\Html\"
        Protected Const codeTelescopeImagesfolder As String = "\DesignerUI\CodeTelescope\Images\"

        ''' <summary>
        ''' XML folder and file names for subclasses; a full path is this folder appended to the
        ''' application folder, followed by one of the file names below.
        ''' </summary>
        Protected Const codeTelescopeXMLfolder As String = "\DesignerUI\CodeTelescope\XML\"
        Protected Const codeTelescopeXMLfile As String = "OverridesEventsProperties.xml"
        Protected Const codeTelescopeXMLStyleSheetFile As String = "OverridesEventsProperties.xml"
        Protected Const codeTelescopePresentationHierarchyFile As String = "PresentationLayerHierarchy.xml"
        Protected Const codeTelescopeDataAccessHierarchyFile As String = "DataAccessLayerHierarchy.xml"

        ''' <summary>
        ''' Marker text, matched with exact case: a node whose text contains it starts a build when
        ''' selected, so the selection helpers either move to its parent or leave it out of the
        ''' settings.
        ''' </summary>
        Private Const _clickingNodeWillTriggerBuild As String = "(click"
#End Region

#Region "Public methods"

        ''' <summary>
        ''' Subclasses fill the tree and may preselect a node by its text and, optionally, its type;
        ''' NodeTypes.Invalid means no type filter.
        ''' </summary>
        Friend MustOverride Function PopulateTree(ByVal tree As TreeView, _
                                           Optional ByVal nodeTextToPreselect As String = Nothing, _
                                           Optional ByVal nodeTypeToSelect As NodeTypes = NodeTypes.Invalid) As Boolean
        ''' <summary>
        ''' Subclasses render the description of the current selection into the browser;
        ''' StubShowDescription is the placeholder form.
        ''' </summary>
        Friend MustOverride Sub ShowDescription(ByVal browser As AxSHDocVw.AxWebBrowser)
#End Region

        ''' <summary>
        ''' Shared by all instances and Nothing until the first constructor runs; ImgIndices maps
        ''' each icon's path or resource name to its IconIndices value.
        ''' </summary>
        Private Shared _imgList As ImageList = Nothing
        Private Shared _imgIndices As Hashtable = Nothing

#Region "Friend Methods"

        ''' <summary>
        ''' The settings are stored before the image list is built; on every construction after the
        ''' first, CreateImageList returns at once and the shared list is reused.
        ''' </summary>
        Friend Sub New(ByVal settings As TelescopeSettings)
            _settings = settings
            CreateImageList()
        End Sub

        Friend ReadOnly Property Settings() As TelescopeSettings
            Get
                Return _settings
            End Get
        End Property

        ''' <summary>
        ''' Any URL starting with HTTP in any case, so https too, is passed through unchecked;
        ''' anything else must name an existing file, otherwise the blank nopage.html under Main\bin
        ''' is shown instead. Connection details such as internet availability, proxy and timeout
        ''' are read from the running main form instance.
        ''' </summary>
        Friend Shared Sub Navigate(ByVal browser As AxSHDocVw.AxWebBrowser, ByVal URL As String)
            ' if there is an invalid call for URL, display a blank page instead
            If Not (InvariantUCase(URL).StartsWith(InvariantUCase("HTTP"))) AndAlso Not File.Exists(URL) Then
                URL = SharedUtils.GetCombinedPath("Main", "bin", "nopage.html")
            End If

            Main.MainForm.DoNavigate(browser, URL, _
                                     Main.MainForm.Instance.IsInternetAvailable, _
                                     Main.MainForm.Instance.UseProxy, _
                                     Main.MainForm.Instance.ProxyObj, _
                                     Main.MainForm.Instance.RequestTimeOutValue)
        End Sub

        ''' <summary>
        ''' Pre-order depth-first search: the node itself is tested before its children, and the
        ''' first match found in child order is returned, so a matching parent wins over a matching
        ''' descendant. Value is compared with VB string equality, exact and case-sensitive. Returns
        ''' Nothing for a Nothing node or when nothing in the subtree matches.
        ''' </summary>
        Friend Shared Function FindNode(ByVal node As TelescopeTreeNode, _
                                        ByVal nodeValue As String) As TelescopeTreeNode
            'Recursively go through and return the next node if the node exists.
            If IsNothing(node) Then
                Return Nothing
            Else
                'Check if this node matches, if so return it, based on the incoming node value
                If node.Value = nodeValue Then Return node

                'Look for the node all the way down through each subnode until "Nothing" is returned
                For Each subNode As TelescopeTreeNode In node.Nodes
                    Dim returnedNode As TelescopeTreeNode
                    returnedNode = FindNode(subNode, nodeValue)
                    If Not IsNothing(returnedNode) Then Return returnedNode
                Next
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Finds the first node whose text contains the given text
        ''' </summary>
        ''' <param name="node"></param>
        ''' <param name="text">can be empty string, supports partial text match</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Shared Function FindNodeContainingText(ByVal node As TelescopeTreeNode, _
                                                      ByVal text As String) As TelescopeTreeNode
            'Recursively go through and return the next node if the node exists.
            If IsNothing(node) Then
                Return Nothing
            Else
                'Check if this node matches, if so return it, based on the incoming text

                If node.Text.ToUpper(CultureInfo.InvariantCulture).IndexOf(text.ToUpper(CultureInfo.InvariantCulture)) >= 0 Then _
                    Return node

                'Look for the node all the way down through each subnode until "Nothing" is returned
                For Each subNode As TelescopeTreeNode In node.Nodes
                    Dim returnedNode As TelescopeTreeNode
                    returnedNode = FindNodeContainingText(subNode, text)
                    If Not IsNothing(returnedNode) Then Return returnedNode
                Next
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Chooses the search from what is supplied: a Nothing text returns without doing anything;
        ''' an empty or Nothing value searches by text alone; a value with no type searches by text
        ''' and value; a value with a type also filters by type. The found node is selected only
        ''' when it belongs to a TreeView.
        ''' </summary>
        Friend Shared Sub SelectThisNode(ByVal node As TelescopeTreeNode, ByVal nodeText As String, Optional ByVal nodeValue As String = "", _
                                         Optional ByVal nodeType As NodeTypes = NodeTypes.Invalid)
            If Not IsNothing(node) Then
                Dim foundNode As TelescopeTreeNode
                If IsNothing(nodeText) Then Exit Sub
                ' In VB, Nothing compares equal to "", so an omitted or Nothing value also takes
                ' the text-only branch.
                If nodeValue = "" Then
                    'For some reason, the node value hasn't been passed in, so we will create a call to find node by text value
                    foundNode = FindNodeByText(node, nodeText)
                Else
                    If nodeType = NodeTypes.Invalid Then
                        foundNode = FindNodeByTextAndValue(node, nodeText, nodeValue)
                    Else
                        foundNode = FindNodeByTextValueAndType(node, nodeText, nodeValue, nodeType)
                    End If
                End If
                ' When no node is found, the tree's current selection is left unchanged.
                If Not IsNothing(foundNode) Then
                    If Not IsNothing(foundNode.TreeView) Then _
                    foundNode.TreeView.SelectedNode = foundNode
                End If
            End If
        End Sub

        ''' <summary>
        ''' Text and value must both equal the search strings after invariant upper-casing, so
        ''' "orders" matches "ORDERS". And evaluates both comparisons, so neither Text nor Value may
        ''' be Nothing on a visited node.
        ''' </summary>
        Friend Shared Function FindNodeByTextAndValue(ByVal node As TelescopeTreeNode, _
                                                        ByVal nodeText As String, _
                                                        ByVal nodeValue As String) As TelescopeTreeNode
            'Recursively go through and return the next node if the node exists.
            If IsNothing(node) Then
                Return Nothing
            Else
                'Check if this node matches, if so return it, based on the incoming node value
                If (InvariantUCase(node.Text).Equals(InvariantUCase(nodeText)) And InvariantUCase(node.Value).Equals(InvariantUCase(nodeValue))) Then Return node

                'Look for the node all the way down through each subnode until "Nothing" is returned
                For Each subNode As TelescopeTreeNode In node.Nodes
                    Dim returnedNode As TelescopeTreeNode
                    returnedNode = FindNodeByTextAndValue(subNode, nodeText, nodeValue)
                    If Not IsNothing(returnedNode) Then Return returnedNode
                Next
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Adds an exact NodeTypes equality to the case-insensitive text and value test, so nodes
        ''' that share a caption and value but differ in type can be told apart.
        ''' </summary>
        Friend Shared Function FindNodeByTextValueAndType(ByVal node As TelescopeTreeNode, _
                                                          ByVal nodeText As String, _
                                                          ByVal nodeValue As String, _
                                                          ByVal nodeType As NodeTypes) As TelescopeTreeNode
            'Recursively go through and return the next node if the node exists.
            If IsNothing(node) Then
                Return Nothing
            Else
                'Check if this node matches, if so return it, based on the incoming node value
                If (InvariantUCase(node.Text).Equals(InvariantUCase(nodeText)) _
                    And InvariantUCase(node.Value).Equals(InvariantUCase(nodeValue)) _
                    And node.Type = nodeType) Then Return node

                'Look for the node all the way down through each subnode until "Nothing" is returned
                For Each subNode As TelescopeTreeNode In node.Nodes
                    Dim returnedNode As TelescopeTreeNode = FindNodeByTextValueAndType(subNode, nodeText, nodeValue, nodeType)
                    If Not IsNothing(returnedNode) Then Return returnedNode
                Next
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Whole-text match, case-insensitive, unlike FindNodeContainingText: "Grid" does not match
        ''' "OrdersGrid" here.
        ''' </summary>
        Friend Shared Function FindNodeByText(ByVal node As TelescopeTreeNode, _
                                                  ByVal nodeText As String) As TelescopeTreeNode
            'Recursively go through and return the next node if the node exists.
            If IsNothing(node) Then
                Return Nothing
            Else
                'Check if this node matches, if so return it, based on the incoming node text
                If (InvariantUCase(node.Text).Equals(InvariantUCase(nodeText))) Then Return node

                'Look for the node all the way down through each subnode until "Nothing" is returned
                For Each subNode As TelescopeTreeNode In node.Nodes
                    Dim returnedNode As TelescopeTreeNode
                    returnedNode = FindNodeByText(subNode, nodeText)
                    If Not IsNothing(returnedNode) Then Return returnedNode
                Next
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Compares the names of the two enum values after upper-casing them, and returns the first
        ''' node of that type in pre-order.
        ''' </summary>
        Friend Shared Function FindNodeByType(ByVal node As TelescopeTreeNode, _
                                              ByVal nodeType As NodeTypes) As TelescopeTreeNode
            'Recursively go through and return the next node if the node exists.
            If IsNothing(node) Then
                Return Nothing
            Else
                'Check if this node matches, if so return it, based on the incoming node type
                If (InvariantUCase(nodeType.ToString()).Equals(InvariantUCase(node.Type.ToString()))) Then Return node

                'Look for the node all the way down through each subnode until "Nothing" is returned
                For Each subNode As TelescopeTreeNode In node.Nodes
                    Dim returnedNode As TelescopeTreeNode = FindNodeByType(subNode, nodeType)
                    If Not IsNothing(returnedNode) Then Return returnedNode
                Next
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Takes the first root; if the settings remember a value, looks for it only within that
        ''' root's subtree and keeps the found node unless its text has the build marker, otherwise
        ''' walks down first children. Both paths then descend to the first leaf, so a remembered
        ''' branch yields its first leaf. A leaf with the marker is swapped for its parent before
        ''' SelectLeafNode.
        ''' </summary>
        Friend Sub SelectFirstLeafNodeByVal(ByVal tree As TreeView)
            If tree.GetNodeCount(False) > 0 Then
                ' Nodes are passed where TelescopeTreeNode is required, so every node in the tree
                ' is expected to be of that type.
                Dim selectedNode As TreeNode = tree.Nodes(0)
                If Not IsNothing(selectedNode) Then
                    Dim nodeFound As TelescopeTreeNode = Nothing
                    If Settings.TreeSelectionValue <> "" Then
                        nodeFound = FindNode(selectedNode, Settings.TreeSelectionValue)
                    End If
                    If Not IsNothing(nodeFound) AndAlso nodeFound.Text.IndexOf(_clickingNodeWillTriggerBuild) < 0 Then
                        selectedNode = nodeFound
                    Else
                        While selectedNode.GetNodeCount(False) > 0
                            selectedNode = selectedNode.FirstNode
                        End While
                    End If
                End If

                ' Ensures the chosen node is a leaf even when the remembered node was a branch: a
                ' remembered node with two children becomes its first child, or that child's first
                ' descendant leaf.
                If Not IsNothing(selectedNode) Then
                    While selectedNode.GetNodeCount(False) > 0
                        selectedNode = selectedNode.FirstNode
                    End While
                End If

                'If the selected node contains text that will trigger the build just by selecting it, then we need to select the parent that's generating this node
                If selectedNode.Text.IndexOf(_clickingNodeWillTriggerBuild) >= 0 Then
                    selectedNode = selectedNode.Parent
                End If

                SelectLeafNode(tree, selectedNode)
            End If

            ' Runs even when the tree has no roots, so an empty tree is still expanded for shallow
            ' depths.
            If Settings.MagnificationDepth <= 1 Then _
                tree.ExpandAll()
        End Sub

        ''' <summary>
        ''' Expands all nodes when the depth is 1 or less, then selects the node; passing Nothing
        ''' clears the selection. A node with the build marker stays selected but returns early, so
        ''' its ancestors are not forced visible and the settings are not updated.
        ''' </summary>
        Friend Sub SelectLeafNode(ByVal tree As TreeView, ByVal node As TelescopeTreeNode)

            If Settings.MagnificationDepth <= 1 Then _
                tree.ExpandAll()

            tree.SelectedNode = node
            If Not IsNothing(node) Then
                If node.Text.IndexOf(_clickingNodeWillTriggerBuild) >= 0 Then Exit Sub
                If tree.GetNodeCount(False) > 0 Then
                    ' Walks from the parent up to the root, calling EnsureVisible on each ancestor
                    ' so the whole path is expanded and scrolled into view.
                    Dim parentnode As TreeNode = node.Parent
                    While Not IsNothing(parentnode)
                        parentnode.EnsureVisible()
                        parentnode = parentnode.Parent
                    End While
                    ' Recorded only after the path is visible, and only for nodes without the
                    ' build marker.
                    Settings.SetTreeSelection(node)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Placeholder population: after the clear there are no roots, so SelectFirstLeafNodeByVal
        ''' selects nothing and only the expand step can run; it always returns True.
        ''' </summary>
        Protected Function StubPopulateTree(ByVal tree As TreeView) As Boolean
            tree.Nodes.Clear()
            SelectFirstLeafNodeByVal(tree)
            Return True
        End Function

        Protected Sub StubShowDescription(ByVal browser As AxSHDocVw.AxWebBrowser)
            Main.MainForm.WriteToIEDoc(browser, "<h1>Todo</h1>")
        End Sub

#End Region ' Friend Methods

#Region "Friend instance variables, properties and their methods"

        ''' <summary>
        ''' Root folder from GetDesignerPath with empty arguments; the folder constants above are
        ''' appended to it.
        ''' </summary>
        Friend Shared ReadOnly Property CodeTelescopeApplicationFolder() As String
            Get
                Return SharedUtils.GetDesignerPath("", "")
            End Get
        End Property

        ''' <summary>
        ''' Shared; Nothing until the first Lense is constructed.
        ''' </summary>
        Friend Shared ReadOnly Property ImgList() As ImageList
            Get
                Return _imgList
            End Get
        End Property

        Friend Shared ReadOnly Property ImgIndices() As Hashtable
            Get
                Return _imgIndices
            End Get
        End Property

#End Region ' Friend

#Region "Private methods"

        ''' <summary>
        ''' Builds the shared image list only once, guarded by _imgList. Each image's position is
        ''' its order of adding, which follows the IconIndices numbers: the blank icon comes first
        ''' at 0 and the business-layer icon last at 29, so inserting or reordering an Add shifts
        ''' every later position. Hashtable.Add rejects a duplicate key, so each path or resource
        ''' name must differ.
        ''' </summary>
        Private Sub CreateImageList()
            If Not IsNothing(_imgList) Then Exit Sub

            ' Assigned before any image is loaded; a missing icon file makes Image.FromFile throw
            ' out of the constructor.
            _imgList = New ImageList
            _imgIndices = New Hashtable
            Dim imagePath As String = ""

            ' Keys in this first group are full file paths under the application folder; the blank
            ' icon lands at position 0.
            imagePath = CodeTelescopeApplicationFolder & "\DesignerUI\CodeTelescope\Images\CodeTelescopeTreeIconBlank.gif"
            _imgList.Images.Add(LoadTreeIcon(imagePath))
            _imgIndices.Add(imagePath, IconIndices.blankIcon)

            imagePath = CodeTelescopeApplicationFolder & "\DesignerUI\CodeTelescope\Images\CodeTelescopeTreeIconClasses.gif"
            _imgList.Images.Add(LoadTreeIcon(imagePath))
            _imgIndices.Add(imagePath, IconIndices.classesIcon)

            imagePath = CodeTelescopeApplicationFolder & "\DesignerUI\CodeTelescope\Images\CodeTelescopeTreeIconCommonlyCalledFunctions.gif"
            _imgList.Images.Add(LoadTreeIcon(imagePath))
            _imgIndices.Add(imagePath, IconIndices.ccfIcon)

            imagePath = CodeTelescopeApplicationFolder & "\DesignerUI\CodeTelescope\Images\CodeTelescopeTreeIconEvents.gif"
            _imgList.Images.Add(LoadTreeIcon(imagePath))
            _imgIndices.Add(imagePath, IconIndices.eventsIcon)

            imagePath = CodeTelescopeApplicationFolder & "\DesignerUI\CodeTelescope\Images\CodeTelescopeTreeIconEventsDefined.gif"
            _imgList.Images.Add(LoadTreeIcon(imagePath))
            _imgIndices.Add(imagePath, IconIndices.eventsDefinedIcon)

            imagePath = CodeTelescopeApplicationFolder & "\DesignerUI\CodeTelescope\Images\CodeTelescopeTreeIconOverrides.gif"
            _imgList.Images.Add(LoadTreeIcon(imagePath))
            _imgIndices.Add(imagePath, IconIndices.overridesIcon)

            imagePath = CodeTelescopeApplicationFolder & "\DesignerUI\CodeTelescope\Images\CodeTelescopeTreeIconOverridesDefined.gif"
            _imgList.Images.Add(LoadTreeIcon(imagePath))
            _imgIndices.Add(imagePath, IconIndices.overridesDefinedIcon)

            imagePath = CodeTelescopeApplicationFolder & "\DesignerUI\CodeTelescope\Images\CodeTelescopeTreeIconCommonlyCustomizedFunctions.gif"
            _imgList.Images.Add(LoadTreeIcon(imagePath))
            _imgIndices.Add(imagePath, IconIndices.commonlyCustomizedFunctionsIcon)

            imagePath = CodeTelescopeApplicationFolder & "\DesignerUI\CodeTelescope\Images\CodeTelescopeTreeIconProperties.gif"
            _imgList.Images.Add(LoadTreeIcon(imagePath))
            _imgIndices.Add(imagePath, IconIndices.propertiesIcon)

            imagePath = CodeTelescopeApplicationFolder & "\DesignerUI\CodeTelescope\Images\CodeTelescopeTreeIconButton.gif"
            _imgList.Images.Add(LoadTreeIcon(imagePath))
            _imgIndices.Add(imagePath, IconIndices.buttonIcon)

            imagePath = CodeTelescopeApplicationFolder & "\DesignerUI\CodeTelescope\Images\CodeTelescopeTreeIconControls.gif"
            _imgList.Images.Add(LoadTreeIcon(imagePath))
            _imgIndices.Add(imagePath, IconIndices.controlIcon)

            imagePath = CodeTelescopeApplicationFolder & "\DesignerUI\CodeTelescope\Images\CodeTelescopeTreeIconFields.gif"
            _imgList.Images.Add(LoadTreeIcon(imagePath))
            _imgIndices.Add(imagePath, IconIndices.fieldIcon)

            imagePath = CodeTelescopeApplicationFolder & "\DesignerUI\CodeTelescope\Images\CodeTelescopeTreeIconFilters.gif"
            _imgList.Images.Add(LoadTreeIcon(imagePath))
            _imgIndices.Add(imagePath, IconIndices.filterIcon)

            imagePath = CodeTelescopeApplicationFolder & "\DesignerUI\CodeTelescope\Images\CodeTelescopeTreeIconImages.gif"
            _imgList.Images.Add(LoadTreeIcon(imagePath))
            _imgIndices.Add(imagePath, IconIndices.propertiesIcon)

            imagePath = CodeTelescopeApplicationFolder & "\DesignerUI\CodeTelescope\Images\CodeTelescopeTreeIconLabelsAndLiterals.gif"
            _imgList.Images.Add(LoadTreeIcon(imagePath))
            _imgIndices.Add(imagePath, IconIndices.labelsAndLiteralsIcon)

            imagePath = CodeTelescopeApplicationFolder & "\DesignerUI\CodeTelescope\Images\CodeTelescopeTreeIconOthers.gif"
            _imgList.Images.Add(LoadTreeIcon(imagePath))
            _imgIndices.Add(imagePath, IconIndices.otherIcon)

            imagePath = CodeTelescopeApplicationFolder & "\DesignerUI\CodeTelescope\Images\CodeTelescopeTreeIconRecords.gif"
            _imgList.Images.Add(LoadTreeIcon(imagePath))
            _imgIndices.Add(imagePath, IconIndices.recordIcon)

            imagePath = CodeTelescopeApplicationFolder & "\DesignerUI\CodeTelescope\Images\CodeTelescopeTreeIconTables.gif"
            _imgList.Images.Add(LoadTreeIcon(imagePath))
            _imgIndices.Add(imagePath, IconIndices.tableIcon)

            imagePath = CodeTelescopeApplicationFolder & "\DesignerUI\CodeTelescope\Images\CodeTelescopeTreeIconHyperlink.gif"
            _imgList.Images.Add(LoadTreeIcon(imagePath))
            _imgIndices.Add(imagePath, IconIndices.fieldValueHyperlink)

            ' From here on, images come from the main form's embedded resources and are keyed by
            ' bare file name; the first of them, the logo, lands at position 19.
            With Main.MainForm.Instance
                imagePath = "GalvaVikLogo.gif"
                _imgList.Images.Add(.LoadImageResource(imagePath))
                _imgIndices.Add(imagePath, IconIndices.applicationIcon)

                imagePath = "folder.gif"
                _imgList.Images.Add(.LoadImageResource(imagePath))
                _imgIndices.Add(imagePath, IconIndices.folderIcon)

                imagePath = "aspx.gif"
                _imgList.Images.Add(.LoadImageResource(imagePath))
                _imgIndices.Add(imagePath, IconIndices.pageIcon)

                imagePath = "table_normal.gif"
                _imgList.Images.Add(.LoadImageResource(imagePath))
                _imgIndices.Add(imagePath, IconIndices.tablesIcon)

                imagePath = "view_normal.gif"
                _imgList.Images.Add(.LoadImageResource(imagePath))
                _imgIndices.Add(imagePath, IconIndices.viewsIcon)

                imagePath = "query.gif"
                _imgList.Images.Add(.LoadImageResource(imagePath))
                _imgIndices.Add(imagePath, IconIndices.customQueriesIcon)

                imagePath = "sql.gif"
                _imgList.Images.Add(.LoadImageResource(imagePath))
                _imgIndices.Add(imagePath, IconIndices.storedProcedureIcon)

                imagePath = "folder_aspx.gif"
                _imgList.Images.Add(.LoadImageResource(imagePath))
                _imgIndices.Add(imagePath, IconIndices.storedProcedureIcon)

                imagePath = "database.gif"
                _imgList.Images.Add(.LoadImageResource(imagePath))
                _imgIndices.Add(imagePath, IconIndices.storedProcedureIcon)

                imagePath = "folder_sql.gif"
                _imgList.Images.Add(.LoadImageResource(imagePath))
                _imgIndices.Add(imagePath, IconIndices.storedProcedureIcon)
            End With

            ' Added last, after the ten resource images, so it takes position 29, matching
            ' businessLayerIcon.
            imagePath = CodeTelescopeApplicationFolder & "\DesignerUI\CodeTelescope\Images\CodeTelescopeTreeIconBusinessLayer.gif"
            _imgList.Images.Add(LoadTreeIcon(imagePath))
            _imgIndices.Add(imagePath, IconIndices.businessLayerIcon)
        End Sub

        ''' <summary>
        ''' The icon files are named with backslashes (they are also the keys of _imgIndices); the
        ''' file is opened with the platform's separator.
        ''' </summary>
        Private Shared Function LoadTreeIcon(ByVal imagePath As String) As System.Drawing.Image
            ' On Windows the separator is already a backslash, so the Replace leaves the path
            ' unchanged.
            Return System.Drawing.Image.FromFile(imagePath.Replace("\"c, Path.DirectorySeparatorChar))
        End Function

#End Region ' Private

        Friend Sub AsyncCallback(ByVal ar As IAsyncResult)
        End Sub

        <Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
        Friend Enum IconIndices As Integer
            blankIcon = 0
            classesIcon = 1
            ccfIcon = 2
            eventsIcon = 3
            eventsDefinedIcon = 4
            overridesIcon = 5
            overridesDefinedIcon = 6
            commonlyCustomizedFunctionsIcon = 7
            propertiesIcon = 8
            buttonIcon = 9
            controlIcon = 10
            fieldIcon = 11
            filterIcon = 12
            imageIcon = 13
            labelsAndLiteralsIcon = 14
            otherIcon = 15
            recordIcon = 16
            tableIcon = 17
            fieldValueHyperlink = 18
            applicationIcon = 19
            folderIcon = 20
            pageIcon = 21
            tablesIcon = 22
            viewsIcon = 23
            customQueriesIcon = 24
            storedProcedureIcon = 25
            presentationLayerIcon = 26
            dataAccessLayerIcon = 27
            storedProceduresLayerIcon = 28
            businessLayerIcon = 29
        End Enum

    End Class

End Namespace
