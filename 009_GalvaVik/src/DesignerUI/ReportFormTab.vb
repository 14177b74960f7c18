' Builds the toolbox tree of panels that can be dragged onto the page designer, and turns a drop
' into page content. InitializeTreeView first records which nodes are expanded, clears the tree
' and adds root groups in a fixed order: "Data Entry Form for..." and "Report for..." ("Workflow
' for..." too in QA mode), filled with parent and child tables found through the foreign keys of
' BEditor.DBTables; then two blank panels, third-party template folders, and many-to-many entries;
' finally it re-expands the recorded paths. Each group ends with an "Unrelated Tables" placeholder
' whose tables load only on first expand. ItemDrag hands a cloned, uniquely named node to drag and
' drop, and Drop branches on the type of its tag: blank panel, table panel through a builder
' wizard, or third-party control through a custom config wizard. The panelType field is set while
' groups are built and read when tree objects are made later, including on lazy expand.
Imports System.IO

Imports BaseClasses.Web.UI.WebControls
Imports BaseClasses.Utils
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Definition
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.DesignerUI.PageBuilder
Imports BaseClasses.Configuration
Imports GalvaVik.DesignerUI.Main
Imports GalvaVik.Designer.Utils
Imports GalvaVik.Designer.DesignerCommands
Imports GalvaVik.Designer.DesignerCommands.Commands

Namespace DesignerUI
Partial Friend Class ReportFormTab
	Inherits BaseToolBoxTab

	''' <summary>
	''' Backing field for LinkErrors; the getter creates an empty list on first read, and again
	''' after Nothing is assigned, so callers can add to it without a null check.
	''' </summary>
	Private _linkErrors As ArrayList
	''' <summary>
	''' ArrayList that stores information about the tables that could not be linked
	''' </summary>
	Friend Property LinkErrors() As ArrayList
		Get
			If _linkErrors Is Nothing Then
				_linkErrors = New ArrayList
			End If
			Return _linkErrors
		End Get
		Set(ByVal value As ArrayList)
			_linkErrors = value
		End Set
	End Property


	''' <summary>
	''' The BaseToolBoxTab constructor runs implicitly before InitializeComponent sets up the
	''' designer-created controls.
	''' </summary>
	Friend Sub New()
		'Calls BaseToolBoxTab New()

		InitializeComponent()
	End Sub

	<System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
	Friend Enum ParentType
		RecordPanel
		TablePanel
	End Enum

	''' <summary>
	''' Stored in each PanelsTreeObject so a node remembers which group it was built for;
	''' BeforeExpand casts it back from the placeholder's tag. Workflow is only used in QA mode and
	''' ManyToMany only for the many-to-many group.
	''' </summary>
	Friend Enum PanelGroupingType
		DataEntryForms
		Reports
		Workflow
		ManyToMany
	End Enum

	Private unrelatedIsBuilt As Boolean = False
	''' <summary>
	''' Set by PopulatePanelNodes from the selected data layout and read by both GetTreeObject
	''' overloads and AddUnrelatedNodes; if PopulatePanelNodes returns before setting it, objects
	''' get the value from an earlier build or the enum default.
	''' </summary>
	Private panelType As Designer.LayoutType
	''' <summary>
	''' The same text creates the placeholder node, is checked in BeforeExpand to start lazy
	''' loading, and is skipped when recording expanded roots, so all three uses must stay in step.
	''' </summary>
	Private Const UnrelatedTables As String = "Unrelated Tables"
	Private currentChildPanelsOnPage As Hashtable

	''' <summary>
	''' Lazy loading: the placeholder is still unloaded only while it has exactly one untagged child
	''' named "bogus". AddUnrelatedNodes clears that child and adds the real ones, so later expands
	''' skip the load until the tree is rebuilt.
	''' </summary>
	Private Sub trFields_BeforeExpand(ByVal sender As Object, ByVal e As TreeViewCancelEventArgs) Handles trFields.BeforeExpand
		If e.Node.Text = UnrelatedTables AndAlso e.Node.Nodes.Count = 1 AndAlso (e.Node.Nodes(0).Text = "bogus") _
			AndAlso e.Node.Nodes(0).Tag Is Nothing Then
            ' Table lists are read from each database connection, which can be slow, so the wait
            ' cursor is shown and the previous cursor is put back afterwards.
            Dim wait_Cursor As Cursor = Cursor
            Cursor = Cursors.WaitCursor
            ' The placeholder's tag is the PanelsTreeObject created in PopulatePanelNodes, whose
            ' only meaningful content is the grouping type of the owning group.
            Dim groupingType As PanelGroupingType = CType(CType(e.Node.Tag, PanelsTreeObject).PanelGroupingType, PanelGroupingType)

            AddUnrelatedNodes(e.Node, groupingType)
            ' Runs after the children exist, the same order InitializeTreeView uses for the group
            ' nodes.
            GrayOutChildNodes(e.Node)
            Cursor = wait_Cursor
        End If
    End Sub

	''' <summary>
	''' Starts a copy drag for tagged nodes only. Group headings and folder nodes without a tag are
	''' not draggable. The node is cloned so the entry in the toolbox itself is never renamed or
	''' changed.
	''' </summary>
	Private Sub TreeView1_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles trFields.ItemDrag
		'Copied from ComponentTab.vb, ComponentTab.SelectDeselect()  Modified slightly.
		Dim tn As TreeNode = TryCast(e.Item, TreeNode)
        If tn Is Nothing Then Return

        ' The dragged node becomes the selected node even if the drag is later cancelled.
        tn.TreeView.SelectedNode = tn

        ' Untagged nodes include table entries for which no allowed toolbox style was found.
        If tn.Tag Is Nothing Then
            Exit Sub
        End If

        ' Exact type comparison, so a tag that is a subclass of PanelsTreeObject or
        ' ThirdPartyTreeObject matches neither branch and nothing is dragged.
        If tn.Tag.GetType() Is GetType(PanelsTreeObject) Then
            Dim sTempName As String
            Dim pTN As PanelsTreeObject = CType(tn.Tag, PanelsTreeObject)
            ' The unique name is based on the original panel name and is applied to the copy only
            ' when GetUniqueName returns a value; otherwise the copy keeps the original name.
            sTempName = BEditor.GetUniqueName(pTN.Name, False, True)

            Dim tNode As TreeNode = CType(CType(e.Item, TreeNode).Clone, TreeNode)
            ' The tag is replaced by a clone of the source PanelsTreeObject so that renaming below
            ' changes only the dragged copy.
            tNode.Tag = CType(CType(e.Item, TreeNode).Tag, PanelsTreeObject).Clone

            If Not (sTempName Is Nothing) Then
                CType(tNode.Tag, PanelsTreeObject).Name = sTempName
            End If
            trFields.DoDragDrop(tNode, DragDropEffects.Copy)
        ElseIf tn.Tag.GetType() Is GetType(ThirdPartyTreeObject) Then
			' For a third-party file, the panel code is generated at drag time, so Drop can read
			' the finished CodeBlock from the tag.
			Dim tNode As TreeNode = CType(tn.Clone(), TreeNode)
			Dim thirdPartyManager As ThirdPartyTreeObject
            Dim pTN As ThirdPartyTreeObject = TryCast(tn.Tag, ThirdPartyTreeObject)

            Dim cb As CodeBlock = Nothing ' replacing String as per CodeBlock change
            Dim htmlCode As String = ""
            Dim myFileInfo As System.IO.FileInfo = pTN.FileInfo
            Dim myFileName As String = myFileInfo.FullName

            ' The template is loaded from the file kept in the tree object, using the Theme option
            ' looked up for the large device size.
            Dim myTemplate As PanelTemplate = PanelTemplateManager.InstantiatePanel(myFileName, CStr(AppInfoSettings.Current.GetOptionValue("Theme", Nothing, Cdf.Constants.DeviceSizeEnum.Large)))
            Dim panelProps As New PanelProperties(BEditor.MasterDict)
            panelProps.PanelTemplateObj = myTemplate
            ' A clone of MasterDict is passed, so entries the code generator adds to the table it
            ' receives do not reach the editor's own dictionary.
            cb = PageUtils.PanelCodeForthirdPartyControl(myTemplate, CType(BEditor.MasterDict.Clone(), Hashtable), BEditor.CompDef)
            htmlCode = cb.ToString()

            ' The tag object is cloned before HTML and CodeBlock are stored, leaving the toolbox
            ' entry's object without generated code.
            thirdPartyManager = pTN.Clone()
            thirdPartyManager.HTML = htmlCode.Trim()
            thirdPartyManager.CodeBlock = cb
            tNode.Tag = thirdPartyManager

            Dim tempName As String = BEditor.GetUniqueName(thirdPartyManager.Name, False, True)
            If Not (tempName Is Nothing) Then
                CType(tNode.Tag, ThirdPartyTreeObject).Name = tempName
            End If
            trFields.DoDragDrop(tNode, DragDropEffects.Copy)
        End If
    End Sub

	''' <summary>
	''' Each inner list is the path of node texts from a root down to one expanded node, for example
	''' {"Report for...", "Orders"}. The field outlives each rebuild so expansion can be restored
	''' after Nodes.Clear.
	''' </summary>
	Private ReadOnly _ExpandedNodes As New List(Of List(Of String))

	''' <summary>
	''' Rebuilds the whole tree. The expanded paths must be recorded before Nodes.Clear, and
	''' SetExpandedNodes must run after every root is added. BeginUpdate and EndUpdate stop the tree
	''' from repainting while it is rebuilt.
	''' </summary>
	Protected Overrides Sub InitializeTreeView()
		trFields.BeginUpdate()
		PopulateExtendedNodes()

		trFields.Nodes.Clear()

		Dim deviceSize As Cdf.Constants.DeviceSizeEnum = Me.GetDeviceSize

        ' Group nodes are created up front but reach the tree only if PopulatePanelNodes gets past
        ' its early returns; otherwise they stay detached and are discarded.
        Dim dataEntryFormsNode As New TreeNode("Data Entry Form for...")
        MarkForDeviceCompatibility(Nothing, dataEntryFormsNode, deviceSize)
        Dim reportsNode As New TreeNode("Report for...")
        MarkForDeviceCompatibility(Nothing, reportsNode, deviceSize)
        Dim workflowNode As New TreeNode("Workflow for...")
        MarkForDeviceCompatibility(Nothing, workflowNode, deviceSize)

        ' Outside QA mode the workflow node is built and grayed out but never added to the tree.
        If DesignerSettings.Current.QAMode Then
            PopulatePanelNodes(New TreeNode() {dataEntryFormsNode, reportsNode, workflowNode}, New PanelGroupingType() {PanelGroupingType.DataEntryForms, PanelGroupingType.Reports, PanelGroupingType.Workflow})
        Else
            PopulatePanelNodes(New TreeNode() {dataEntryFormsNode, reportsNode}, New PanelGroupingType() {PanelGroupingType.DataEntryForms, PanelGroupingType.Reports})
        End If

		GrayOutChildNodes(dataEntryFormsNode)
		GrayOutChildNodes(reportsNode)
		GrayOutChildNodes(workflowNode)
		' Blank panels, third-party folders and many-to-many entries are added after the sort in
		' PopulatePanelNodes, so they stay after the panel groups in this order.
		PopulateBlankPanelNodes()
		PopulateThirdParty()
		PopulateManyToManyNodes(deviceSize)
		SetExpandedNodes()
		trFields.EndUpdate()
	End Sub

#Region "Grid State Persistence"

	''' <summary>
	''' Records the path of every expanded node. The text check only applies to root nodes, so an
	''' expanded "Unrelated Tables" child inside a group is still recorded. Any error is swallowed,
	''' and then nothing is re-expanded after the rebuild.
	''' </summary>
	Private Sub PopulateExtendedNodes()
        Try
            _ExpandedNodes.Clear()
            If trFields IsNot Nothing AndAlso trFields.Nodes.Count > 0 Then
                Dim rNode As TreeNode
                For Each rNode In trFields.Nodes
                    If rNode.Text <> UnrelatedTables Then
                        PopulatExtendedNodesForSubTree(rNode)
                    End If
                Next
            End If
		Catch ex As Exception
			'Do Nothing
		End Try
    End Sub

	''' <summary>
	''' Recurses only into expanded nodes, so an expanded node under a collapsed parent is not
	''' recorded. The path is built by walking Parent upward and inserting each text at the front:
	''' node "Orders" under "Report for..." yields {"Report for...", "Orders"}.
	''' </summary>
	Private Sub PopulatExtendedNodesForSubTree(ByVal tNode As TreeNode)
		If tNode Is Nothing Then
            Exit Sub
        End If
		If tNode.IsExpanded Then
			Dim pNode As New List(Of String)
			pNode.Add(tNode.Text)
            Dim ppNode As TreeNode = tNode.Parent
            While ppNode IsNot Nothing
                pNode.Insert(0, ppNode.Text)
                ppNode = ppNode.Parent
            End While
            _ExpandedNodes.Add(pNode)
			If tNode.Nodes.Count > 0 Then
                Dim cNode As TreeNode
                For Each cNode In tNode.Nodes
                    PopulatExtendedNodesForSubTree(cNode)
                Next
            End If
        End If
    End Sub

	''' <summary>
	''' Every recorded path is tried against every root node; errors are swallowed so a failed
	''' restore never blocks the tree from showing.
	''' </summary>
	Private Sub SetExpandedNodes()
        Try
            If _ExpandedNodes IsNot Nothing Then
                If _ExpandedNodes.Count = 0 Then Return
                If trFields Is Nothing Then Return
                If trFields.Nodes.Count = 0 Then Return
                For Each eNodes As List(Of String) In _ExpandedNodes
                    For Each rNode As TreeNode In trFields.Nodes
                        SetExpandedSubNodes(rNode, eNodes)
                    Next
                Next
            End If

		Catch ex As Exception
			'Do Nothing
		End Try
	End Sub

	''' <summary>
	''' Nodes are matched by text alone. cList is the stored path list itself, and RemoveAt consumes
	''' it in place: for {"Report for...", "Orders"} the root "Report for..." expands and leaves
	''' {"Orders"}, then its child "Orders" expands and leaves an empty list. Because of this, later
	''' roots in the loop in SetExpandedNodes are compared with what remains of the path, and
	''' _ExpandedNodes is left emptied until PopulateExtendedNodes fills it again.
	''' </summary>
	Private Sub SetExpandedSubNodes(ByRef cNode As TreeNode, ByRef cList As List(Of String))
		If cNode Is Nothing Then
            Exit Sub
        End If
		If cList Is Nothing Then
            Exit Sub
        End If
		If cList.Count = 0 Then
            Exit Sub
        End If
		If cNode.Text = cList(0) Then
			cNode.Expand()
            cList.RemoveAt(0)
            If cNode.Nodes.Count > 0 Then
                For Each tpNode As TreeNode In cNode.Nodes
                    SetExpandedSubNodes(tpNode, cList)
                Next
            End If
        End If
	End Sub

#End Region

    ''' <summary>
    ''' Fills each given group node with the same related-table entries, each tagged with that
    ''' group's grouping type. It adds nothing when the current component's Type attribute is
    ''' "Master" or no data layout is selected. Any exception clears the whole tree, including the
    ''' groups already added.
    ''' </summary>
    Private Sub PopulatePanelNodes(ByVal parentNode As TreeNode(), ByVal groupingTypes As PanelGroupingType())

        If ((Not MainForm.Instance.CurrentDesignAndPreviewPage Is Nothing) AndAlso (Not MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor Is Nothing) AndAlso Not MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CompDef Is Nothing) Then
            If (MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CompDef.GetSelfAttribute("Type", Nothing) = "Master") Then
                Return
            End If
        End If

		Dim tnCount As Integer
		Try
            'This is so we can remember the child panel that is already on the page. We should be able to retrieve the panel info for this child panel.
            currentChildPanelsOnPage = New Hashtable

            ' The data layout of the node selected in the page tree decides panelType for every
            ' tree object built afterwards.
            Dim currentDataLayout As DataLayout = DesignAndPreviewPage.GetDataLayoutFromNode(MainForm.Instance.CurrentDesignAndPreviewPage.GetSelectedTreeNode())

			If Not currentDataLayout Is Nothing Then
				panelType = currentDataLayout.Type
			Else
				Return
			End If

			' Groups are attached before they are filled, so the catch block below can remove them
			' along with everything else.
			For tnCount = 0 To parentNode.Length - 1
				trFields.Nodes.Add(parentNode(tnCount))
			Next

            If (Not MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor Is Nothing AndAlso Not MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CompDef Is Nothing) Then
                If (MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CompDef.GetSelfAttribute("Type", Nothing) <> "Master") Then
                    ' First pass: explicit foreign keys from each table's definition.
                    ' UpdateRelatedTableList keeps only keys where this table is the child,
                    ' producing "Parent (Column, parent)" entries.
                    For Each entry As DictionaryEntry In BEditor.DBTables
                        Dim table As DatabaseTable = CType(entry.Value, DatabaseTable)
                        Dim tbName As String = table.TableName
                        Dim listOfFksPointingToThisTbl As ArrayList = BEditor.SchemaManager.GetCurrentlyLinkedTableDefinition(tbName).GetForeignKeys(False, ForeignKey.ForeignKeyType.Explicit)
                        For Each fk As ForeignKey In listOfFksPointingToThisTbl
                            For nodeCount As Integer = 0 To parentNode.Length - 1
                                Me.UpdateRelatedTableList(parentNode(nodeCount), fk, tbName, groupingTypes(nodeCount))
                            Next
                        Next
                    Next

                    ' Second pass: linked foreign key references. UpdateMasterDetailTableList
                    ' keeps only keys where this table is the parent, producing "Child (Column,
                    ' child)" entries.
                    For Each entry As DictionaryEntry In BEditor.DBTables
                        Dim table As DatabaseTable = CType(entry.Value, DatabaseTable)
                        Dim tbName As String = table.TableName
                        Dim dbServer As String = table.DatabaseServer
                        Dim dBName As String = table.DatabaseName

                        Dim listOfLinkedFksPointingToOtherTbl As ForeignKey()

                        listOfLinkedFksPointingToOtherTbl = BEditor.SchemaManager.GetTableLinkedForeignKeyReferences(dbServer, dBName, tbName)
                        ' populate the master-detail tables
                        For Each fk As ForeignKey In listOfLinkedFksPointingToOtherTbl
                            ' Keys with no ChildTable object get no entry in any group.
                            If Not fk.ChildTable Is Nothing Then ' will skip & not show the fk for panels
                                For nodeCount As Integer = 0 To parentNode.Length - 1
                                    UpdateMasterDetailTableList(parentNode(nodeCount), fk, tbName, groupingTypes(nodeCount))
                                Next nodeCount
                            End If
                        Next
                    Next

                    ' Sorting happens while every child text still carries its "(Column, parent)"
                    ' or "(Column, child)" suffix, and before the placeholders exist.
                    CommonUtils.TreeSort(trFields, 0, 1)

                    For i As Integer = 0 To parentNode.Length - 1
                        ' Must run before the placeholder is added, because
                        ' RenameNodeTextRecursively cuts every child's text at " (" and "Unrelated
                        ' Tables" contains no such text.
                        RenameNodeTextRecursively(parentNode(i))

                        Dim unrelatedNode = New TreeNode(UnrelatedTables)
                        ' The dummy child gives the node an expand button and marks it as not yet
                        ' loaded for trFields_BeforeExpand.
                        unrelatedNode.Nodes.Add("bogus")
                        ' LayoutType 0 and empty names: this tag only carries the grouping type to
                        ' BeforeExpand.
                        unrelatedNode.Tag = New PanelsTreeObject(groupingTypes(i), CType(0, Designer.LayoutType), "", "", "", Nothing, False, Nothing)
                        unrelatedNode.Collapse(False)
                        parentNode(i).Nodes.Add(unrelatedNode)
                    Next
                End If
            End If
		Catch ex As Exception
			'Clear the contents, if the panels have not been set up correctly.
			trFields.Nodes.Clear()
		End Try
	End Sub

	' could pass a blank panel 
    Private Function GetTreeObject(ByVal node As TreeNode, ByVal fk As ForeignKey, ByVal isrelated As Boolean, ByVal groupingType As PanelGroupingType) As Object
		' Builds the drag object for one side of a foreign key: when isrelated is True, the parent
		' table; otherwise the child table. The display name starts as the raw table name and
		' becomes the table code name when a linked definition is found. It returns the first
		' "ShowTableRelated" style allowed for that definition, or Nothing, which leaves the node
		' untagged and not draggable.
		Dim toolboxStyles() As ToolBoxStyle = AppwizardOptions.GetFromXML.toolboxstyles
		Dim pName As String = ""
		Dim dName As String = ""
		Dim cDef As XmlTableDefinition = Nothing
		If isrelated Then
			dName = fk.ParentTable ' we will want to display the related table on
			If Not BEditor.SchemaManager Is Nothing Then
				cDef = BEditor.SchemaManager.GetCurrentlyLinkedTableDefinition(fk.ParentTable)
				If Not cDef Is Nothing Then
					dName = cDef.TableCodeName
				End If
			End If

			pName = fk.ParentTable
		Else
			dName = fk.ChildTableName
			If Not BEditor.SchemaManager Is Nothing Then
				cDef = BEditor.SchemaManager.GetCurrentlyLinkedTableDefinition(fk.ChildTableName)
				If Not cDef Is Nothing Then
					dName = cDef.TableCodeName
				End If
			End If

			pName = fk.ChildTableName
		End If
		If Not toolboxStyles Is Nothing Then
			For Each tbs As ToolBoxStyle In toolboxStyles
				Select Case tbs.name
					Case "ShowTableRelated"
						If (BlockEditor.ToolBoxPanelStyles.IsStyleAllowedForTableDefinition(cDef, tbs.name)) Then
							Dim treeObject As New PanelsTreeObject(groupingType, panelType, "ShowTableRelated", pName, dName, fk, True, Nothing)
							treeObject.IsRelated = isrelated
							treeObject.ToolBoxStyle = tbs
							' The connection always comes from the key's child table, whichever
							' side the panel shows.
							treeObject.DatabaseConnection = fk.ChildTable.Connection
							Return treeObject
						End If
				End Select
			Next
		End If
		Return Nothing
    End Function

	''' <summary>
	''' Adds two root entries. BlankPanelObjectType is the string that Drop switches on, so these
	''' values must match its Case labels exactly.
	''' </summary>
	Private Sub PopulateBlankPanelNodes()
        Dim childNode As New TreeNode("Blank Panel without Header")
		Dim blankPanelTree As New PanelsTreeObject("BlankPanelNoHeader")
		blankPanelTree.BlankPanelObjectType = "BlankPanelWithoutHeader"

		blankPanelTree.BlankPanelObjectType = "BlankPanelWithoutHeader"
		childNode.Tag = blankPanelTree
		trFields.Nodes.Add(childNode)
        childNode = New TreeNode("Blank Panel with Header")
		blankPanelTree = New PanelsTreeObject("BlankPanelWithHeader")

		blankPanelTree.BlankPanelObjectType = "BlankPanelWithHeader"
		childNode.Tag = blankPanelTree
		trFields.Nodes.Add(childNode)
	End Sub

	''' <summary>
	''' Adds one root node per subdirectory of the toolbox path, skipped for "Master" components.
	''' Errors are swallowed, so folders added before a failure stay in the tree.
	''' </summary>
	Private Sub PopulateThirdParty()
        Try
            If (Not MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CompDef Is Nothing AndAlso MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CompDef.GetSelfAttribute("Type", Nothing) = "Master") Then
                Return
            End If

			Dim dirPath As New DirectoryInfo(CommonUtils.GetToolboxPath("", ""))
            Dim dirs() As DirectoryInfo = dirPath.GetDirectories
            Dim folder As DirectoryInfo
            For Each folder In dirs
                Dim fileList As TreeNode = PageUtils.GetFolderTreenode(folder)
                Dim fileNode As TreeNode
                For Each fileNode In fileList.Nodes
                    Dim treeObj As ThirdPartyTreeObject
                    ' SelectedNodeFileInfo reads the FileInfo that GetFolderTreenode left in the
                    ' node's Tag; this must happen before the next line replaces that Tag with the
                    ' tree object.
                    treeObj = New ThirdPartyTreeObject(fileNode.Text, SelectedNodeFileInfo(fileNode), "", True, Nothing, Nothing)

					fileNode.Tag = treeObj
					MarkForDeviceCompatibility("thirdparty", fileNode, Me.GetDeviceSize)
                Next
                trFields.Nodes.Add(fileList)
            Next
        Catch ex As Exception

        End Try
	End Sub

	''' <summary>
	''' Builds the "Many-to-Many for..." group from the many-to-many key references of each table in
	''' BEditor.DBTables. For each table it collects the linked definitions of the other parent
	''' tables, then adds one entry per parent with the keys of its junction. Skipped for "Master"
	''' components.
	''' </summary>
	Private Sub PopulateManyToManyNodes(ByVal deviceSize As Cdf.Constants.DeviceSizeEnum)
        If ((Not MainForm.Instance.CurrentDesignAndPreviewPage Is Nothing) AndAlso (Not MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor Is Nothing) AndAlso Not MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CompDef Is Nothing) Then
            If (MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CompDef.GetSelfAttribute("Type", Nothing) = "Master") Then
                Return
            End If
        End If
        Dim manyToManyNode As New TreeNode("Many-to-Many for...")
        MarkForDeviceCompatibility(Nothing, manyToManyNode, deviceSize)

        ' populate the related tables
        If Not MainForm.Instance.CurrentDesignAndPreviewPage Is Nothing AndAlso Not MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor Is Nothing AndAlso Not MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CompDef Is Nothing Then
            If MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CompDef.GetSelfAttribute("Type", Nothing) <> "Master" Then
                For Each entry As DictionaryEntry In BEditor.DBTables
                    Dim table As DatabaseTable = CType(entry.Value, DatabaseTable)
                    Dim tbName As String = table.TableName
                    Dim tbServerName As String = table.DatabaseServer
                    Dim tbDBName As String = table.DatabaseName
                    Dim listOfLinkedFKsPointingTOTbl As ArrayList = BEditor.SchemaManager.GetInUseTableLinkedManyToManyKeyReferences(tbServerName, tbDBName, tbName, True)
                    Dim lstOfParentsOfManyToManyTable As New ArrayList
                    For Each fk As ForeignKey In listOfLinkedFKsPointingTOTbl
                        ' Keys whose parent is the table itself are not collected as parents, but
                        ' they stay in the key list passed on.
                        If Not fk.ParentTable = tbName Then
                            ' The parent's definition is looked up on the server and database of
                            ' the key's child table; parents without a linked definition get no
                            ' entry.
                            Dim txDef As XmlTableDefinition = BEditor.SchemaManager.GetCurrentlyLinkedTableDefinition(fk.ChildTable.Connection.DatabaseServer, fk.ChildTable.Connection.DatabaseName, fk.ParentTable)
                            If Not txDef Is Nothing Then
                                lstOfParentsOfManyToManyTable.Add(txDef)
                            End If
                        End If
                    Next


                    Dim tableProcessed As New ArrayList
                    ' With more than two keys, each parent key goes to its own parent's node, which
                    ' gets only the keys of that key's junction. For
                    ' example, keys (parent→child) A→J1, T→J1, B→J2, T→J2 for table T give A the
                    ' keys {A→J1, T→J1} and B the keys {B→J2, T→J2}. With two keys or fewer, each
                    ' parent gets the whole list.
                    For Each xtbDef As XmlTableDefinition In lstOfParentsOfManyToManyTable
                        'if there are more than 2 parents, then this will handled by code given below.
                        If listOfLinkedFKsPointingTOTbl.Count > 2 Then
                            ' this code will handle the MTM if N combo option
                            Dim tbProcessed As String = ""
                            ' tableProcessed is shared by all parents of this table, so a parent
                            ' reached through two junctions gets a different one on each visit.
                            ' With keys A→J1, A→J2, T→J1 and T→J2, A appears twice in the parent
                            ' list: the first visit picks A→J1 and gets {A→J1, T→J1}, the second
                            ' skips it, picks A→J2 and gets {A→J2, T→J2}.
                            Dim traversedArrList As New ArrayList
                            For Each fk As ForeignKey In listOfLinkedFKsPointingTOTbl
                                If fk.ParentTable = xtbDef.TableName Then
                                    If tableProcessed.Contains(fk) Then
                                        Continue For
                                    Else
                                        tableProcessed.Add(fk)
                                        tbProcessed = fk.ChildTableName
                                        Exit For
                                    End If
                                End If
                            Next
                            ' Every key whose child is the chosen junction goes into the list,
                            ' including the key from the current table itself.
                            For Each fk As ForeignKey In listOfLinkedFKsPointingTOTbl
                                If tbProcessed = fk.ChildTableName Then
                                    traversedArrList.Add(fk)
                                End If
                            Next
                            Me.AddManyToManyNodes(manyToManyNode, xtbDef, traversedArrList)
                        Else
                            ' now we create the node for many-to-many tables
                            Me.AddManyToManyNodes(manyToManyNode, xtbDef, listOfLinkedFKsPointingTOTbl)
                        End If
                    Next
                Next
            End If
        End If
        ' The group is added only if it has at least one entry.
        If manyToManyNode.Nodes.Count > 0 Then
            trFields.Nodes.Add(manyToManyNode)
        End If
    End Sub

    ''' <summary>
    ''' Labels the entry "Parent (Junction)", using the child table of the first key as the
    ''' junction: parent Products with first key child OrderItems gives "Products (OrderItems)". The
    ''' key list must have at least one element.
    ''' </summary>
    Public Sub AddManyToManyNodes(ByVal node As TreeNode, ByVal tableDef As XmlTableDefinition, ByVal listOfParentsOfManyToManyTable As ArrayList)
		Dim txt As String = Nothing
		txt = TableNamingManager.GetSchemaAndTableDisplayText(tableDef.TableName, True)
		Dim childName As String = TableNamingManager.GetSchemaAndTableDisplayText((CType(listOfParentsOfManyToManyTable(0), ForeignKey)).ChildTableName, True)

		txt = txt & " (" & childName & ")"

		If IsNothing(txt) = False Then
			Dim childNode As New TreeNode()
			childNode.Text = txt
			childNode.Tag = GetTreeObject(childNode, tableDef, listOfParentsOfManyToManyTable, PanelGroupingType.ManyToMany)
			node.Nodes.Add(childNode)
		End If
    End Sub

	''' <summary>
	''' Builds the drag object for a many-to-many entry from the first "ShowManyToManyRelated" style
	''' allowed for the parent definition, or returns Nothing so the node stays untagged. The key
	''' list travels with the object so Drop can link and check the other tables.
	''' </summary>
	Private Function GetTreeObject(ByVal node As TreeNode, ByVal tableDef As XmlTableDefinition, ByVal listOfParentsOfManyToManyTable As ArrayList, ByVal groupingType As PanelGroupingType) As Object
		Dim toolboxStyles() As ToolBoxStyle = AppwizardOptions.GetFromXML.toolboxstyles
		' Passed to the tree object as the multi-child flag; it becomes False when the current
		' panel prototype fails ValidatePanelForMTM, is for the large device size, or has panel
		' type "Add One Record".
		Dim AllowMT2MMultiChildPanel As Boolean = True

        ' panels like 1xN/1x1/1x4 are not compatible with MTM
        If CommonUtils.ValidatePanelForMTM(BEditor.PanelProtoType.StyleName.ToString) = False OrElse BEditor.PanelProtoType.DeviceSizeEnum = Cdf.Constants.DeviceSizeEnum.Large OrElse BEditor.PanelProtoType.PanelType = "Add One Record" Then
            AllowMT2MMultiChildPanel = False
        End If

        If Not toolboxStyles Is Nothing Then
            For Each tbs As ToolBoxStyle In toolboxStyles
                Select Case tbs.name
                    Case "ShowManyToManyRelated"
                        If (BlockEditor.ToolBoxPanelStyles.IsStyleAllowedForTableDefinition(tableDef, tbs.name)) Then
                            Dim treeObject As New PanelsTreeObject(groupingType, Me.panelType, "ShowManyToManyRelated", tableDef.TableName, tableDef.TableCodeName, Nothing, AllowMT2MMultiChildPanel, listOfParentsOfManyToManyTable)
                            treeObject.IsRelated = True
                            treeObject.ToolBoxStyle = tbs
                            treeObject.DatabaseConnection = tableDef.Connection
                            Return treeObject
                        End If
                End Select
            Next
        End If
        Return Nothing
    End Function

	''' <summary>
	''' TryCast yields Nothing when the Tag holds anything other than a FileInfo, as well as when
	''' the node or Tag is Nothing.
	''' </summary>
	Friend Function SelectedNodeFileInfo(ByVal selectedNode As TreeNode) As FileInfo
		If Not (selectedNode Is Nothing) AndAlso Not (selectedNode.Tag Is Nothing) Then
			Return TryCast(selectedNode.Tag, FileInfo)
		End If
		Return Nothing
    End Function

	''' <summary>
	''' Fills an "Unrelated Tables" placeholder with every table and view that has a linked
	''' definition. With more than one connection, each gets its own child node labelled by server
	''' and database; with one or none, items go directly under the placeholder. When any item is a
	''' view, items are split into "Tables" and "Views" subnodes. Items that throw are collected and
	''' reported in one status message in the Finally block, which also runs after an outer failure.
	''' </summary>
	Private Sub AddUnrelatedNodes(ByRef unrelatedNode As TreeNode, ByVal groupingType As PanelGroupingType)
		' Removes the "bogus" dummy, so the placeholder no longer counts as unloaded, even if
		' loading fails below.
		If Not (unrelatedNode.Nodes.Count = 0) Then
			unrelatedNode.Nodes.Clear()
		End If

		'Create an ArrayList that will contain all the tables that have failed to add.
		Dim errorList As New List(Of String())

		Dim toolboxStyles() As ToolBoxStyle = AppwizardOptions.GetFromXML.toolboxstyles

        Try
			' One connection, or none, uses the flat layout in the Else branch.
			If BEditor.SchemaManager.ConnectionMap.Count > 1 Then
				For Each dbConn As DatabaseConnection In BEditor.SchemaManager.ConnectionMap.Values
					If dbConn Is Nothing Then
						Continue For
					End If
					Dim childNode As New TreeNode(TableNamingManager.GetDatabaseAndServerDisplayText(dbConn.DatabaseServer, dbConn.DatabaseName))

					'This is the current database we're using.
					Dim connTreeObject As New PanelsTreeObject(groupingType, CType(0, Designer.LayoutType), "", "", "", Nothing, False, Nothing)
					childNode.Tag = connTreeObject
					'Do we need to determine if we need the tables and views classifications?
					Dim tables() As TableItem = Nothing
					' A connection whose table list cannot be read is left out silently: tables
					' stays Nothing and no node is added for it.
					Try
						tables = AppWizardUtils.GetTables(dbConn, True)
					Catch
					End Try

                    If tables IsNot Nothing Then

                        'Check if there are any views...
                        Dim hasView As Boolean = False

                        For Each table As TableItem In tables
                            If table.TableType = TableItem.TableTypeEnum.View Then
                                hasView = True
                            End If
                        Next

						' Without views, tables and views share the connection node, so both
						' targets point at the same node.
						Dim addToNode As TreeNode = childNode
						Dim addViewsToNode As TreeNode = childNode

						If hasView Then
							addToNode = New TreeNode("Tables")
							Dim panelsTreeObjectForTablesInView As New PanelsTreeObject(groupingType, CType(0, Designer.LayoutType), "", "", "", Nothing, False, Nothing)
							addToNode.Tag = panelsTreeObjectForTablesInView

							childNode.Nodes.Add(addToNode)

							If hasView Then
								addViewsToNode = New TreeNode("Views")
								Dim panelsTreeObjectForView As New PanelsTreeObject(groupingType, CType(0, Designer.LayoutType), "", "", "", Nothing, False, Nothing)
								addViewsToNode.Tag = panelsTreeObjectForView

								childNode.Nodes.Add(addViewsToNode)
							End If
						End If

                        For Each tblItem As TableItem In tables
                            Try
                                ' Lookup is by table name only, not by connection; items without a
                                ' linked definition are skipped and not reported as errors.
                                Dim tbdef As XmlTableDefinition = BEditor.SchemaManager.GetCurrentlyLinkedTableDefinition(tblItem.Name)
                                Dim codeName As String = ""

                                If Not tbdef Is Nothing Then
                                    codeName = tbdef.TableCodeName
                                Else
                                    Continue For
                                End If

                                Dim displayText As String = TableNamingManager.GetSchemaAndTableDisplayText(tblItem.Name, True)
                                Dim tableNode As New TreeNode(displayText)
                                'Forms of Unrelated Tables...only for single table toolbox styles  
                                If Not toolboxStyles Is Nothing Then
                                    For Each tbs As ToolBoxStyle In toolboxStyles
                                        ' Only the style named exactly "ShowTableUnRelated" can
                                        ' tag the node; without it the table is listed but cannot
                                        ' be dragged.
                                        If (BlockEditor.ToolBoxPanelStyles.IsStyleAllowedForTableDefinition(tbdef, tbs.name) AndAlso _
                                            tbs.name.Trim.ToUpperInvariant.Contains("UNRELATED") AndAlso _
                                            tbs.name = "ShowTableUnRelated" _
                                           ) Then
                                            Dim panelsTreeObjectForTable As New PanelsTreeObject(groupingType, panelType, tbs.name, tblItem.Name, codeName, Nothing, True, Nothing)
                                            panelsTreeObjectForTable.IsRelated = False
                                            panelsTreeObjectForTable.ToolBoxStyle = tbs
                                            panelsTreeObjectForTable.DatabaseConnection = dbConn
                                            tableNode.Tag = panelsTreeObjectForTable
                                            Exit For
                                        End If
                                    Next
                                End If
                                tableNode.Collapse(False)
                                Select Case tblItem.TableType
                                    Case TableItem.TableTypeEnum.Table
                                        addToNode.Nodes.Add(tableNode)

                                    Case TableItem.TableTypeEnum.View
                                        addViewsToNode.Nodes.Add(tableNode)
                                End Select
                            Catch ex As Exception
                                ' Error entry layout: element 0 is the table name, element 1 the
                                ' exception message, as read in the Finally block.
                                Dim tempItem(1) As String
                                tempItem(0) = tblItem.Name
                                tempItem(1) = ex.Message
                                'We ran into problems with these tables...add it into the errors
                                errorList.Add(tempItem)
                            End Try
                        Next
						childNode.Collapse(False)
						unrelatedNode.Nodes.Add(childNode)
					End If
				Next
				unrelatedNode.Collapse(False)
			Else
				Dim dbConn As DatabaseConnection = Nothing
				' The loop keeps the last value, so with one connection that connection is used,
				' and with none dbConn stays Nothing and the default connection is tried.
				For Each dBConn1 As DatabaseConnection In BEditor.SchemaManager.ConnectionMap.Values
					dbConn = dBConn1
				Next

				If dbConn Is Nothing Then
					Dim dbConnList As New DatabaseConnectionList
					dbConn = dbConnList.GetDefault
				End If

				If (dbConn Is Nothing) Then
					Return
				End If

				' Unlike the multi-connection branch, a failure here goes to the outer Catch,
				' leaving the placeholder with no children and, with its dummy already gone, no
				' reload until the tree is rebuilt.
				Dim tables() As TableItem = AppWizardUtils.GetTables(dbConn, True)

                'Check if there are any views...
                Dim hasView As Boolean = False

                For Each table As TableItem In tables
                    If table.TableType = TableItem.TableTypeEnum.View Then
                        hasView = True
                    End If
                Next

				Dim addToNode As TreeNode = unrelatedNode
				Dim addViewsToNode As TreeNode = unrelatedNode

				If hasView Then
					addToNode = New TreeNode("Tables")
					Dim panelsTreeObjectForTablesInView As New PanelsTreeObject(groupingType, CType(0, Designer.LayoutType), "", "", "", Nothing, False, Nothing)
					addToNode.Tag = panelsTreeObjectForTablesInView

					unrelatedNode.Nodes.Add(addToNode)

					If hasView Then
						addViewsToNode = New TreeNode("Views")
						Dim panelsTreeObjectForView As New PanelsTreeObject(groupingType, CType(0, Designer.LayoutType), "", "", "", Nothing, False, Nothing)
						addViewsToNode.Tag = panelsTreeObjectForView

						unrelatedNode.Nodes.Add(addViewsToNode)
					End If
				End If

				For Each tblItem As TableItem In tables
                    Try
                        Dim tbdef As XmlTableDefinition = BEditor.SchemaManager.GetCurrentlyLinkedTableDefinition(tblItem.Name)
                        Dim codeName As String = ""

                        If Not tbdef Is Nothing Then
                            codeName = tbdef.TableCodeName
                        Else
                            Continue For
                        End If

                        Dim displayText As String = TableNamingManager.GetSchemaAndTableDisplayText(tblItem.Name, True)
                        Dim tableNode As New TreeNode(displayText)
                        'Forms of Unrelated Tables...only for single table toolbox styles  
                        If Not toolboxStyles Is Nothing Then
                            For Each tbs As ToolBoxStyle In toolboxStyles
                                If (BlockEditor.ToolBoxPanelStyles.IsStyleAllowedForTableDefinition(tbdef, tbs.name) AndAlso _
                                    tbs.name.Trim.ToUpperInvariant.Contains("UNRELATED") AndAlso _
                                    tbs.name = "ShowTableUnRelated" _
                                   ) Then
                                    Dim panelsTreeObjectForTable As New PanelsTreeObject(groupingType, panelType, tbs.name, tblItem.Name, codeName, Nothing, True, Nothing)
                                    panelsTreeObjectForTable.IsRelated = False
                                    panelsTreeObjectForTable.ToolBoxStyle = tbs
                                    panelsTreeObjectForTable.DatabaseConnection = dbConn
                                    tableNode.Tag = panelsTreeObjectForTable
                                    Exit For
                                End If
                            Next
                        End If
                        tableNode.Collapse(False)
                        Select Case tblItem.TableType
                            Case TableItem.TableTypeEnum.Table
                                addToNode.Nodes.Add(tableNode)

                            Case TableItem.TableTypeEnum.View
                                addViewsToNode.Nodes.Add(tableNode)
                        End Select
                    Catch ex As Exception
                        Dim tempItem(1) As String
                        tempItem(0) = tblItem.Name
                        tempItem(1) = ex.Message
                        'We ran into problems with these tables...add it into the errors
                        errorList.Add(tempItem)
                    End Try
                Next
                unrelatedNode.Collapse(False)
			End If

		Catch ex As Exception
			'Do Nothing
		Finally
			' Each failed item adds its name on a new line; when it has a non-blank message, the
			' message follows on the next line plus a blank line.
			If errorList.Count > 0 Then
				Dim errorMessage As String = "GalvaVik Designer could not use these tables due to the following errors:" & vbCrLf
				For Each node() As String In errorList
					If node.Length > 0 Then
						' may have to modify this code to see if the connection exists.
						If node.Length = 1 OrElse node(1).Trim = "" Then
                            errorMessage += vbCrLf + node(0)
                        Else
                            errorMessage += vbCrLf + node(0) + vbCrLf + node(1) + vbCrLf
                        End If
                    End If
                Next
                Designer.StatusMessage.Show(Designer.StatusMessage.MessageLevel.Information, _
                    errorMessage, Designer.StatusMessage.MessagePriority.Normal, True)
            End If
        End Try
    End Sub

	''' <summary>
	''' Shortens the texts of parentNode's direct children only; it does not recurse. Phase one
	''' drops ", parent)" or ", child)" unless another child matches after stripping. "Orders
	''' (CustomerID, child)" and "Orders (CustomerID, parent)" stay as they are, while "Customers
	''' (CustomerID, parent)" becomes "Customers (CustomerID)". Phase two drops the column part
	''' unless another child has the same table name, so a lone "Customers (CustomerID)" becomes
	''' "Customers". Every child text must contain " (".
	''' </summary>
	Private Sub RenameNodeTextRecursively(ByVal parentNode As TreeNode)
		Dim duplicateNodes As New ArrayList
		Dim childNode As TreeNode
		Dim duplicateNode As TreeNode

		'Start with checking for the nodes that mention the parent or child, because those are the most instances.
		'If nodes have the same description, and also mention child and parent, then the, only the description is kept, and the child/parent identifier has to go.
		For itmCount1 As Integer = 0 To parentNode.Nodes.Count - 1
			For itmCount2 As Integer = 0 To parentNode.Nodes.Count - 1
				Dim tName As String = parentNode.Nodes(itmCount1).Text
				Dim cName As String = parentNode.Nodes(itmCount2).Text
				' Suffixes are stripped only when the pair has opposite roles, so the comparison
				' is on table and column alone.
				If tName.Contains(", child)") AndAlso cName.Contains(", parent)") Then
					tName = tName.Substring(0, tName.IndexOf(", child)"))
					cName = cName.Substring(0, cName.IndexOf(", parent)"))
				End If
				If tName.Contains(", parent)") AndAlso cName.Contains(", child)") Then
					tName = tName.Substring(0, tName.IndexOf(", parent)"))
					cName = cName.Substring(0, cName.IndexOf(", child)"))
				End If
				' Only the first member of a pair is added here, but both members are found when
				' the outer loop reaches the other one.
				If itmCount1 <> itmCount2 AndAlso tName = cName Then
					duplicateNodes.Add(parentNode.Nodes(itmCount1))
					Exit For
				End If
			Next
		Next

		For Each childNode In parentNode.Nodes
			Dim markForDeletion As Boolean = False
			For Each duplicateNode In duplicateNodes
				' Children are matched to duplicates by text, so any child whose text equals a
				' duplicate's text keeps its full text.
				If childNode.Text = duplicateNode.Text Then
                    markForDeletion = True
                End If
            Next
            If Not markForDeletion Then
				childNode.Text = childNode.Text.Replace(", parent)", ")").Replace(", child)", ")")
			End If
		Next
		duplicateNodes.Clear()

		'Now handle the ones that do not mention parent/child
		For itmCount1 As Integer = 0 To parentNode.Nodes.Count - 1
			For itmCount2 As Integer = 0 To parentNode.Nodes.Count - 1
				Dim tName As String = parentNode.Nodes(itmCount1).Text
				Dim cName As String = parentNode.Nodes(itmCount2).Text

				' Compares bare table names taken before the first " (".
				tName = tName.Substring(0, tName.IndexOf(" ("))
				cName = cName.Substring(0, cName.IndexOf(" ("))

				If itmCount1 <> itmCount2 AndAlso tName = cName Then
					duplicateNodes.Add(parentNode.Nodes(itmCount1))
					Exit For
				End If
			Next
		Next

		For Each childNode In parentNode.Nodes
			Dim markForDeletion As Boolean = False
			For Each duplicateNode In duplicateNodes
				If childNode.Text = duplicateNode.Text Then
                    markForDeletion = True
                End If
            Next
            If Not markForDeletion Then
				childNode.Text = childNode.Text.Substring(0, childNode.Text.IndexOf(" ("))
			End If
		Next
	End Sub

	''' <summary>
	''' Adds a child-side entry when tablename is the key's parent and the child table is not
	''' VIRTUAL, labelled with the first key column, for example "OrderItems (OrderID, child)".
	''' </summary>
	Private Sub UpdateMasterDetailTableList(ByVal parentNode As TreeNode, ByVal fk As ForeignKey, ByVal tablename As String, ByVal groupingType As PanelGroupingType)
		Dim nodeText As String = Nothing
		If tablename = fk.ParentTable AndAlso fk.ChildTable.Type <> TABLETYPES.VIRTUAL Then
			Dim tableDisplayText As String = TableNamingManager.GetSchemaAndTableDisplayText(fk.ChildTableName, True)
			nodeText = tableDisplayText & " (" & ((CType(fk.Columns(0), ForeignKeyColumn)).Name) & ", child)"
		End If

		If IsNothing(nodeText) = False Then
			Dim childNode As New TreeNode()
			childNode.Text = nodeText
			childNode.Tag = GetTreeObject(childNode, fk, False, groupingType)
			parentNode.Nodes.Add(childNode)
		End If
	End Sub

	''' <summary>
	''' Adds a parent-side entry when tablename is the key's child, labelled with the first key
	''' column, for example "Customers (CustomerID, parent)". The entry is dropped when
	''' PageUtils.IsFKInTableDef reports that the key is not in BEditor.TableDefinition.
	''' </summary>
	Private Sub UpdateRelatedTableList(ByVal parentNode As TreeNode, ByVal fk As ForeignKey, ByVal tablename As String, ByVal groupingType As PanelGroupingType)
        Dim nodeText As String = Nothing
        If tablename = fk.ChildTableName Then
            Dim tableDisplayText As String = TableNamingManager.GetSchemaAndTableDisplayText(fk.ParentTable, True)
            nodeText = tableDisplayText & " (" & ((CType(fk.Columns(0), ForeignKeyColumn)).Name) & ", parent)"
            ' only insert the parent table if it is in the TableDefinition also
            If Not PageUtils.IsFKInTableDef(fk, BEditor.TableDefinition) Then
                Return
            End If
        End If

        If IsNothing(nodeText) = False Then
			Dim childNode As New TreeNode()
			childNode.Text = nodeText
			childNode.Tag = GetTreeObject(childNode, fk, True, groupingType)
			parentNode.Nodes.Add(childNode)
        End If
    End Sub

	Public Overrides Function GetHTMLToInsert(ByVal e As CustomDataGrid.DropEventArgs) As String

    End Function

	''' <summary>
	''' Applies a dropped toolbox node to the page. The Html of the returned UpdateForDrop carries
	''' the panel's prototype tag. An UpdateForDrop with no Html set is returned when the drop is
	''' refused or cancelled, and Nothing when the tag is neither panel type. The node's Tag must
	''' not be Nothing.
	''' </summary>
	Public Overrides Function Drop(ByVal e As CustomDataGrid.DropEventArgs) As UpdateForDrop
		If e.TreeNode.Tag.GetType() Is GetType(PanelsTreeObject) Then
            Dim panelTree As PanelsTreeObject = CType(e.TreeNode.Tag, PanelsTreeObject)

			Dim toolbarStyle As ToolBoxStyle = panelTree.ToolBoxStyle
            If Not (toolbarStyle Is Nothing) Then

                ' Panels whose style's display name is not enabled by LicenseFeatures show a
                ' feature message and insert nothing.
                If (Not LicenseFeatures.PanelDragDropEnabled(toolbarStyle.displayname)) Then
                    GalvaVik.Tools.LicenseManager.ShowFeatureMessage(toolbarStyle.displayname)
                    Return New UpdateForDrop
                End If
            End If

            Select Case panelTree.BlankPanelObjectType
                Case "BlankPanelWithoutHeader"
                    ' A blank panel without header only adds a layout to the current data layout;
                    ' no wizard is shown.
                    BlockEditorUpdate.AddBlankPanelLayout(panelTree, BEditor.CurrentDataLayout, BEditor.CurrentPanelName)
                    Dim updateForPageBuilder As New UpdateForDrop
                    updateForPageBuilder.Html = panelTree.GetGenTagPrototype
                    Return updateForPageBuilder

                Case "BlankPanelWithHeader"
                    ' here we are adding the BlankPanelHeader
                    Dim addCmd As New BlockEditorUpdate(panelTree, BEditor.MasterDict, BEditor.PanelProtoType, BEditor.CurrentPanelName)
                    ' A blank panel with header adds a BlankPanelHeader row to the item template
                    ' of the section dropped on.
                    addCmd.AddCtrlToCBF(MainForm.Instance.CurrentDesignAndPreviewPage.GetInsideitemTemplateOfCurrentLayout(e.SectionName), RowSectionType.BlankPanelHeader)

                    ' now paceholder for panel table selection tag i.e. html to be returned will be made
                    Dim updateForPageBuilder As New UpdateForDrop
                    updateForPageBuilder.Html = panelTree.GetGenTagPrototype
                    Return updateForPageBuilder

                Case Else
                    ' else proceed with rest of the code to get the table Definition for the table
                    ' This function will link the table if it isn't linked.
                    BEditor.SchemaManager.EnsureTableIsLinked(panelTree.DatabaseConnection, panelTree.TableName, True, MainForm.Instance)

                    Dim dropTbDef As XmlTableDefinition = BEditor.SchemaManager.GetCurrentlyLinkedTableDefinition(panelTree.TableName)

                    ' For many-to-many panels every other table named by the keys is linked too;
                    ' keys whose parent is the dropped table are skipped.
                    If (Not panelTree.ListOfFks Is Nothing) Then
                        ' code to ensure that atleast we have the other table(s) linked
                        For Each fk As ForeignKey In panelTree.ListOfFks
                            ' if it is the current ptable then skip it
                            If fk.ParentTable = panelTree.TableName Then
                            Else
                                ' other parenttable(s) are only linked not added to page
                                BEditor.SchemaManager.EnsureTableIsLinked(panelTree.DatabaseConnection, fk.ChildTableName, True, MainForm.Instance)
                                BEditor.SchemaManager.EnsureTableIsLinked(panelTree.DatabaseConnection, fk.ParentTable, True, MainForm.Instance)
                            End If
                        Next
                    End If
                    ' Nothing is inserted unless the dropped table ended up linked and in use.
                    If dropTbDef Is Nothing OrElse Not dropTbDef.InUse Then
                        Return New UpdateForDrop()
                    End If
                    If (Not panelTree.ListOfFks Is Nothing) Then
                        ' code to validate the related/linked and related to related tables in table definition on Page Definition
                        For Each fk As ForeignKey In panelTree.ListOfFks
                            ' if it is the current ptable then skip it
                            If fk.ParentTable = panelTree.TableName Then
                            Else
                                ' The drop goes on only when, for every other key, both the child
                                ' and the parent definitions exist and are in use. A missing child
                                ' definition, a child not in use, or a missing or unused parent
                                ' all reach the label and return an empty result.
                                Dim childTbDef As XmlTableDefinition = BEditor.SchemaManager.GetCurrentlyLinkedTableDefinition(fk.ChildTableName)
                                Dim parentTbDef As XmlTableDefinition = BEditor.SchemaManager.GetCurrentlyLinkedTableDefinition(fk.ParentTable)
                                If (Not childTbDef Is Nothing) Then
                                    If (Not childTbDef.InUse) Then
                                        GoTo EndOfCheckForRTRDragNDrop
                                    ElseIf (Not parentTbDef Is Nothing) Then
                                        If (parentTbDef.InUse) Then
                                            Continue For
                                        End If
                                    End If
                                End If
EndOfCheckForRTRDragNDrop:
                                Return New UpdateForDrop()
                            End If
                        Next
                    End If
                    ' after this point code will be executed only when all the links exist and they are part of table definition.
                    ' we need to get the posy of the child control to defining the panel to determine the ewidth being considered.
                    ' not using the pObj.Editcontrol as it is still not set it will be set after genCode gets called.
					Dim posy As String = MainForm.Instance.CurrentDesignAndPreviewPage.GetInsideControlFromParent(MainForm.Instance.CurrentDesignAndPreviewPage.pageObjectTree.SelectedNode.Text)

                    ' The page Name is used to pass the panel name into the wizard and is set
                    ' again from the wizard's final panel info when it closes with OK.
                    MainForm.Instance.CurrentDesignAndPreviewPage.Name = panelTree.Name
                    Dim panelInfo As NewPanelInfo
                    panelInfo.name = MainForm.Instance.CurrentDesignAndPreviewPage.Name
					panelInfo.panelType = panelTree.PanelType
                    ' The wizard is limited to the single toolbox style that was dragged; the
                    ' standard record and table templates are offered.
                    Dim panelBuilderwizard As New PageBuilderWizardDialog(BEditor.MasterDict, panelInfo, BEditor.CurrentPanelName, panelTree.FK, panelTree.DatabaseConnection, panelTree.TableName, panelTree.TableCodeName, panelTree.IsRelated, posy, MainForm.Instance.CurrentDesignAndPreviewPage.GetInsideitemTemplateOfCurrentLayout(e.SectionName), panelTree.PanelGroupingType, CType(panelTree.ListOfFks, ArrayList))
                    panelBuilderwizard.PanelList = New ToolBoxStyle() {toolbarStyle}
                    panelBuilderwizard.TemplateList = PanelTemplateManager.GetStandardRecordAndTableTemplates()
                    ' Cancelling the wizard falls through to the empty result at the end of this
                    ' Case.
                    If panelBuilderwizard.ShowDialog = DialogResult.OK Then
                        panelInfo = panelBuilderwizard.FinalPanelInfo
                        MainForm.Instance.CurrentDesignAndPreviewPage.Name = panelInfo.name
                        panelTree.PanelType = panelInfo.panelType
                        panelTree.Name = MainForm.Instance.CurrentDesignAndPreviewPage.Name
                        Dim pageDef As PageDefinition = CType(panelBuilderwizard.CurrentWizard, ConfigureWizard).PageDef
                        Dim currentPageLayoutDef As LayoutDefinition = PageCreator.GetLayoutDefinition(pageDef, BEditor.SchemaManager, True)
                        Dim currentCBFComponents As ComponentDefinition = PageCreator.GetCBFComponets(pageDef, BEditor.SchemaManager)
                        ' Component names from the new layout, the page name (upper-cased) and the
                        ' page definition's unique names are added to MasterDict with empty
                        ' values; keys already present are left alone, so repeats across these
                        ' collections are harmless.
                        Dim uniqueCompNames As Collections.ICollection = PageUtils.GetMasterDictionary(currentPageLayoutDef).Keys
                        For Each compName As String In uniqueCompNames
                            If Not BEditor.MasterDict.ContainsKey(compName) Then
                                BEditor.MasterDict.Add(compName, "")
                            End If
                        Next
                        If Not BEditor.MasterDict.ContainsKey(StringUtils.InvariantUCase(MainForm.Instance.CurrentDesignAndPreviewPage.Name)) Then
                            BEditor.MasterDict.Add(StringUtils.InvariantUCase(MainForm.Instance.CurrentDesignAndPreviewPage.Name), "")
                        End If

                        Dim uniqueNames As Collections.ICollection = pageDef.GetUniqueNameList.Keys
                        For Each columnName As String In uniqueNames
                            If Not BEditor.MasterDict.ContainsKey(columnName) Then
                                BEditor.MasterDict.Add(columnName, "")
                            End If
                        Next

                        ' Here we need to update the current datalayout using panelinfo object. which is componding added to cbf and onPage.
                        ' currentdataLayout should be the datalayout as such the name can be LayoutName
                        If BEditor.CurrentDataLayout.Row Is Nothing OrElse BEditor.CurrentDataLayout.Row.Length = 0 Then
                            BEditor.CurrentDataLayout.Row = New RowControl() {New RowControl}
                            BEditor.CurrentDataLayout.Row(0).Cell = New ColumnControl() {New ColumnControl}
                        End If
                        ' The prototype text is appended after any existing content of that first
                        ' cell.
                        Dim iColCtrl As ColumnControl = BEditor.CurrentDataLayout.Row(0).Cell(0)
                        If iColCtrl.Value Is Nothing Then
                            iColCtrl.Value = "junk" & String.Concat(panelTree.GetGenTagPrototype)
                        Else
                            iColCtrl.Value += "junk" & String.Concat(panelTree.GetGenTagPrototype)
                        End If

                        Dim selectedNode As TreeNode = MainForm.Instance.CurrentDesignAndPreviewPage.pageObjectTree.SelectedNode
                        DesignAndPreviewPage.InsertNewNodeToTree(selectedNode, BEditor.CurrentDataLayout, currentPageLayoutDef.Layout, MainForm.Instance.CurrentDesignAndPreviewPage.Name)
                        ' Compositors from the generated components are copied into the editor's
                        ' component definition only when no compositor of that name exists.
                        Dim compositors() As ComponentAttributeGroup = currentCBFComponents.GetCompositors("")
                        For Each compositor As ComponentAttributeGroup In compositors
                            If Not BEditor.CompDef.IsCompositorExisting(compositor.Name) Then
                                BEditor.CompDef.AddCompositor(compositor.Name, compositor)
                            End If
                        Next
                        DesignAndPreviewPage.RefreshBreadCrumb()
                        Dim updateForPageBuilder As New UpdateForDrop
                        updateForPageBuilder.Html = panelTree.GetGenTagPrototype
                        Return updateForPageBuilder
                    End If

                    Return New UpdateForDrop
            End Select

        ElseIf e.TreeNode.Tag.GetType() Is GetType(ThirdPartyTreeObject) Then
			' Stays empty unless the custom config wizard ends with OK, so a failed or cancelled
			' wizard inserts an empty string.
			Dim pageBuilderHTML As String = ""
			Dim currentBlockEditor As BlockEditor = MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor

			' this is for dropped 3rd party custom control file
			Dim thirdPartyManager As ThirdPartyTreeObject = CType(e.TreeNode.Tag, ThirdPartyTreeObject)
			If Not thirdPartyManager Is Nothing AndAlso Not thirdPartyManager.CodeBlock Is Nothing Then
                Dim cbPanel As CodeBlock = thirdPartyManager.CodeBlock
                Try
					Dim currentParent As String = DesignAndPreviewPage.GetInsideControl()

					' 1st shows all the components which are already added on to the page.
					Dim inSideItemTemplateName As String = MainForm.Instance.CurrentDesignAndPreviewPage.GetInsideitemTemplateOfCurrentLayout(e.SectionName)
					' Any exception from the wizard is swallowed; the dialog result below is still
					' read from the wizard's shared Instance.
					CustomConfig.CustomConfigWizardDialog.InvokeCustomCongfigWizard(currentBlockEditor.CompDef, "", "", cbPanel.Template, cbPanel.Group, cbPanel.IDmap, Nothing, currentParent, inSideItemTemplateName)

                Catch ex As Exception
                    pageBuilderHTML = ""
                End Try
                If CustomConfig.CustomConfigWizardDialog.Instance.DialogResult = DialogResult.OK Then
                    Dim currentWizard As CustomConfig.CustomConfigWizard = CustomConfig.CustomConfigWizardDialog.Instance.CurrentWizard
					pageBuilderHTML = currentWizard.InsertHTMLCodeBlock

                    ' A non-blank declaration block is put in front of a prolog. Inside a
                    ' Customized layout it is returned to the caller through e.PrologVal together
                    ' with that layout's current prolog; otherwise it is written to the root data
                    ' layout's prolog and the tree is updated.
                    If Not currentWizard.DecHTMLCodeBlock Is Nothing AndAlso Not currentWizard.DecHTMLCodeBlock.Trim = "" Then
                        ' Here we need to update the current datalayout using the declaration codeblock.
                        ' currentdataLayout should be the datalayout as such the name can be LayoutName

                        If Not currentBlockEditor.CurrentDataLayout Is Nothing AndAlso currentBlockEditor.CurrentDataLayout.Type = LayoutType.Customized Then
                            ' we need to remove everything after the \r\n from dropped value
                            e.PrologVal = currentWizard.DecHTMLCodeBlock.Replace("vbCrLF", "") & vbCrLf & currentBlockEditor.CurrentDataLayout.Prolog.Value
                        Else
                            ' this part handles the case when the control is dropped directly on to the page not into any rpw/coll cell
                            Dim RootdataLayout As DataLayout = DesignAndPreviewPage.GetRootDataLayoutFromTree()
                            If Not RootdataLayout Is Nothing Then
                                RootdataLayout.Prolog.Value = currentWizard.DecHTMLCodeBlock.Replace("vbCrLF", "") & vbCrLf & RootdataLayout.Prolog.Value
                                DesignAndPreviewPage.UpdateDataLayoutInTree(RootdataLayout)
                            End If

                        End If
                    End If
                Else
                    pageBuilderHTML = ""
                End If
			End If

			' IDs from the code block's ID map are registered upper-cased in MasterDict, whether
			' or not the wizard was confirmed; errors here are swallowed.
			If (Not thirdPartyManager Is Nothing AndAlso thirdPartyManager.ObjectType = "ThirdParty") Then
                Try
                    Dim idCodeBlock As CodeBlock = thirdPartyManager.CodeBlock
                    If (Not idCodeBlock Is Nothing AndAlso Not idCodeBlock.IDmap Is Nothing AndAlso idCodeBlock.IDmap.Count > 0) Then
                        For Each idKey As String In idCodeBlock.IDmap.Keys
                            If Not currentBlockEditor.MasterDict.Contains(StringUtils.InvariantUCase(idCodeBlock.IDmap.Item(idKey).ToString)) Then
                                currentBlockEditor.MasterDict.Add(StringUtils.InvariantUCase(idCodeBlock.IDmap.Item(idKey).ToString), "")
                            End If
                        Next
                    End If
                Catch ex As Exception
                End Try
            End If

            ' panel component variable is not updated since it is not used in field ufp file so there no need to add it
            ' else we wont get a validation error
            Dim updatePB As New UpdateForDrop
            ' The HTML is returned as a one-element array, which may hold an empty string.
            updatePB.Html = New String() {pageBuilderHTML}
            Return updatePB
        End If

        'end of 3rd party custom control code.
        Return Nothing
    End Function

    ''' <summary>
    ''' Value type, so the Dim in Drop gets a usable instance without New; both fields are strings.
    ''' </summary>
    Friend Structure NewPanelInfo
        Friend name, panelType As String
    End Structure

	''' <summary>
	''' Comparer for tree nodes: the four panel category headings sort after all other texts and,
	''' among themselves, as Table panels, Record panels, Editable table panels, Editable record
	''' panels. Every other pair is compared with String.Compare on node text.
	''' </summary>
	Friend Class NodeSorter
		Implements System.Collections.IComparer

		''' <summary>
		''' Exact heading texts compared case-sensitively; a node whose text differs in any way is
		''' sorted as an ordinary node.
		''' </summary>
		Private etp As String = "Editable table panels"
		Private erp As String = "Editable record panels"
		Private tp As String = "Table panels"
		Private rp As String = "Record panels"
        ''' <summary>
        ''' Both arguments are cast to TreeNode, so passing anything else throws.
        ''' </summary>
        Friend Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
            Dim textX As String = CType(x, TreeNode).Text
            Dim textY As String = CType(y, TreeNode).Text
            Select Case textX
                Case etp, erp, tp, rp
                    Select Case textY
                        Case etp, erp, tp, rp
                            ' Each heading is replaced by its rank digit (3, 4, 1, 2) so string
                            ' comparison gives the fixed order; the longer "Editable ..." texts
                            ' are replaced first, before the shorter ones.
                            textX = x.ToString().Replace(etp, "3").Replace(erp, "4").Replace(tp, "1").Replace(rp, "2")
                            textY = y.ToString().Replace(etp, "3").Replace(erp, "4").Replace(tp, "1").Replace(rp, "2")
                            Return String.Compare(textX, textY)
                    End Select
            End Select

            ' Only x is a heading here, so it sorts after y.
            Select Case textX
                Case etp, erp, tp, rp
                    Return 1
            End Select

            ' Only y is a heading here, so x sorts first.
            Select Case textY
                Case etp, erp, tp, rp
                    Return -1
            End Select

            Return String.Compare(textX, textY)
        End Function

	End Class

End Class
End Namespace
