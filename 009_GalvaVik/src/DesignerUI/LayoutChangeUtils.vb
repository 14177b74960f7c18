' Builds the page-object tree the designer shows from a page's layout definition, and migrates
' older component definitions so that tree can be built. The markup in each DataLayout cell is
' parsed with Parser.ASPXParser. GEN-prefixed tags, and ASP tags with an id or name, become named
' TreeNodes, and a name that matches another DataLayout is expanded recursively into that layout's
' own controls. Each built node carries a PageTreeObject holding its layout, its inherited row
' section type and the tag it came from. The tree and migration entry points read and rewrite
' MainForm.Instance.CurrentStateManager's CDF and LD, so that shared state must be current before
' they run.
Imports System.CodeDom
Imports System.Collections.Generic
Imports System.Diagnostics
Imports System.Drawing
Imports System.IO
Imports System.Windows.Forms

Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.DesignerUI
Imports GalvaVik.DesignerUI.Main
Imports GalvaVik.DesignerUI.PageBuilder
Imports System.Reflection
Imports System.Collections

Namespace DesignerUI


	''' <summary>
	''' Some static utility methods used by PageObjectDialog classes
	''' </summary>
	''' <remarks></remarks>
	Friend Class LayoutChangeUtils

#Region "page and layout tree related methods"
		''' <summary>
		''' Returns a one-root TreeView for the page, or Nothing when the definition is Nothing, no
		''' layout is loaded, no PageLayout exists, or any step throws. A version mismatch first
		''' triggers an in-memory migration.
		''' </summary>
		Friend Shared Function GetPageTreeRepresentation(ByVal cbf As ComponentDefinition) As TreeView
			If cbf Is Nothing Then
				Return Nothing
			End If

			' The TreeView is only returned when a root node was built; every failure path returns
			' Nothing instead of an empty view.
			Dim pageTree As New TreeView
			Dim topNodeName As String = ""
			Try
				'find root layout
				If cbf.GetVersionInString() <> SharedUtils.GetVersionMajorMinorBuild() Then
					' The following code is courtesy of the code in DesignerUI.Main.EvaluateVersionAndOpenStates(). Only migration part.
					DesignerUI.Main.MainForm.Instance.CurrentStateManager.LD = Nothing
					' The state is reloaded from files before migrating, so the migration always
					' starts from the stored definition, not from the object passed in.
					DesignerUI.Main.MainForm.Instance.CurrentStateManager.IsProforma = False
					DesignerUI.Main.MainForm.Instance.CurrentStateManager.RetrieveStateFromFiles(True, True)

					Dim oldCBFVersion As Version = cbf.GetVersion()
					' From here on, cbf refers to the state manager's reloaded CDF rather than the
					' argument.
					cbf = DesignerUI.Main.MainForm.Instance.CurrentStateManager.CDF
					Dim pageDef As PageDefinition = GetPageDefinitionForMigratedPage(cbf)
					' The layout is derived from the processed page definition, so this call must
					' follow GetPageDefinitionForMigratedPage.
					Dim layout As LayoutDefinition = GetLayoutForMigratedPage(pageDef)
					' cbf is passed ByRef and is replaced by a cloned definition inside this call,
					' so the version steps below operate on that clone.
					MassageCBFandLayout_Before7_0_0(pageDef, cbf, layout)
					' The version steps run in ascending order, each on the output of the previous
					' one; reordering them would apply later rules to unmigrated data.
					GalvaVik.Designer.MigrationUtils.InsertComponentForPanel_7_0_0(cbf, layout)
					GalvaVik.Designer.MigrationUtils.MigrateCBFOrProforma_8_0_0(cbf)
					GalvaVik.Designer.MigrationUtils.MigrateCBFOrProforma_9_0_0(cbf, layout)
					GalvaVik.Designer.MigrationUtils.MigrateCBFOrProforma_9_1_0(cbf)
					' The CDF keeps reporting its pre-migration version, so the mismatch test
					' above stays true for this definition on later calls.
					cbf.SetVersion(oldCBFVersion)
					DesignerUI.Main.MainForm.Instance.CurrentStateManager.CDF = cbf
					DesignerUI.Main.MainForm.Instance.CurrentStateManager.LD = layout
					' The migrated CDF and layout are stored back as the current state, and
					' IsProforma is set to True.
					DesignerUI.Main.MainForm.Instance.CurrentStateManager.IsProforma = True
				End If

				If DesignerUI.Main.MainForm.Instance.CurrentStateManager.LD Is Nothing Then
					Return Nothing
				End If

				Dim rootLayout As DataLayout
				' The first DataLayout of type PageLayout names the tree's root. Any further
				' PageLayout entries are ignored.
				For Each dl As DataLayout In DesignerUI.Main.MainForm.Instance.CurrentStateManager.LD.Layout
					If dl.Type = LayoutType.PageLayout Then
						topNodeName = dl.Name
						rootLayout = dl
						Exit For
					End If
				Next
				If topNodeName Is Nothing OrElse topNodeName.Trim() = "" Then
					Return Nothing
				End If
				'build the tree for page
				Dim rootNode As TreeNode = BuildTreeForLayout(topNodeName, DesignerUI.Main.MainForm.Instance.CurrentStateManager.LD, topNodeName, RowSectionType.None, Nothing)
				If rootNode IsNot Nothing Then
					pageTree.Nodes.Add(rootNode)
					Return pageTree
				Else
					Return Nothing
				End If
			Catch ex As Exception
				Return Nothing
			End Try
		End Function

		''' <summary>
		''' Collects, depth-first, the DataLayout of this node and of every descendant whose Tag is
		''' a PageTreeObject with a layout, with the parent before its children. Returns Nothing
		''' rather than an empty list when nothing is found.
		''' </summary>
		Private Shared Function GetListOfDLfromSubnodes(ByVal treeNode As TreeNode) As List(Of DataLayout)
			If treeNode Is Nothing Then
				Return Nothing
			End If

			' A leaf with no Tag cannot contribute a layout, so it returns Nothing straight away.
			If treeNode.Nodes.Count = 0 AndAlso treeNode.Tag Is Nothing Then
				Return Nothing
			End If
			Dim oldDLs As New List(Of DataLayout)
			If treeNode.Tag IsNot Nothing Then
				Dim t As PageTreeObject = TryCast(treeNode.Tag, PageTreeObject)
				If t IsNot Nothing AndAlso t.DataLayout IsNot Nothing Then
					oldDLs.Add(t.DataLayout)
				End If
			End If

			If treeNode.Nodes.Count > 0 Then
				For Each sn As TreeNode In treeNode.Nodes

					' Recursion returns Nothing for empty branches, so the result is checked
					' before AddRange.
					Dim nodeDL As List(Of DataLayout) = GetListOfDLfromSubnodes(sn)
					If nodeDL IsNot Nothing AndAlso nodeDL.Count > 0 Then
						oldDLs.AddRange(nodeDL)
					End If
				Next
			End If

			If oldDLs IsNot Nothing AndAlso oldDLs.Count > 0 Then
				Return oldDLs
			End If
			Return Nothing
		End Function

		''' <summary>
		''' Makes oldNode take newNode's children, text and tag while keeping oldNode's own position
		''' in its parent collection.
		''' </summary>
		Private Shared Sub ReplaceNode(ByRef oldNode As TreeNode, ByVal newNode As TreeNode)
			' The non-short-circuit Or evaluates both tests, which is harmless here because
			' neither test can throw.
			If newNode Is Nothing Or oldNode Is Nothing Then
				Return
			End If

			oldNode.Nodes.Clear()
			For Each tn As TreeNode In newNode.Nodes
				oldNode.Nodes.Add(tn)
			Next
			oldNode.Text = newNode.Text
			oldNode.Tag = newNode.Tag
		End Sub

		''' <summary>
		''' this updates the subtree under the tree node passed
		''' </summary>
		''' <param name="treeNode">node for which the subtree must be updated</param>
		''' <remarks>Here we build the sub tree for the node using nodes from the current layout</remarks>
		Friend Shared Sub UpdateSubTreeForNode(ByVal treeNode As TreeNode)
			' Rebuilds the children of a node after its layouts change, then tries to restore the
			' selection in the page object tree. The node must carry a PageTreeObject Tag and
			' already have children; otherwise it is left untouched.
			If treeNode Is Nothing Then
				Return
			End If
			If treeNode.Tag Is Nothing Then
				Return
			End If

			If treeNode.Nodes Is Nothing Then
				Return
			End If

			If treeNode.Nodes.Count = 0 Then
				Return
			End If

			' The selected node's text is remembered before the tree is changed, because the
			' rebuild can replace the selected node and the selection is restored by this name
			' afterwards.
			Dim pageName As String = MainForm.Instance.CurrentDesignAndPreviewPage.pageObjectTree.SelectedNode.Text
			Dim paraDL As DataLayout = DirectCast(treeNode.Tag, LayoutChangeUtils.PageTreeObject).DataLayout
			If paraDL Is Nothing Then
				Return
			End If
			Dim pto As PageTreeObject = TryCast(treeNode.Tag, PageTreeObject)
			If pto Is Nothing Then
				Return
			End If
			' The node's inherited row section type is carried into the rebuilt subtree so that
			' child rows keep their Header, Body or Footer context.
			Dim rst As RowSectionType = pto.ParentRowSectionType

			'1: Detach sub tree to be modified
			Dim doListOfDL As List(Of DataLayout) = GetListOfDLfromSubnodes(treeNode)
			If doListOfDL Is Nothing Then
				Return
			End If

			If doListOfDL.Count = 0 Then
				Return
			End If

			Dim pageLayoutName As String = ""
			' The page layout name is passed down as the root name that BuildSubTreeForNode
			' refuses to expand, which stops the page from nesting inside itself.
			For Each ddl As DataLayout In MainForm.Instance.CurrentStateManager.LD.Layout
				If ddl.Type = LayoutType.PageLayout Then
					pageLayoutName = ddl.Name
					Exit For
				End If
			Next
			' Create a new tree node to be added in place of the one being modified
			Dim modifiedTreeNode As New TreeNode(DirectCast(treeNode.Tag, PageTreeObject).DataLayout.Name)
			' BuildSubTreeForNode casts its input node's Tag to NameAndTagPair, so the
			' PageTreeObject's name and tag are rewrapped in that type here.
			Dim nat As New NameAndTagPair(DirectCast(treeNode.Tag, PageTreeObject).Name, DirectCast(treeNode.Tag, PageTreeObject).Tag)
			modifiedTreeNode.Tag = nat
			'2: Build the new sub tree
			Dim newSubTree As TreeNode = BuildSubTreeForNode(modifiedTreeNode, doListOfDL.ToArray(), pageLayoutName, rst)
			' The old node's text is kept, because the rebuilt node is named after DataLayout.Name
			' and the sibling match below compares texts.
			newSubTree.Text = treeNode.Text  'since there are troubles with renames

			'select treenode and propagate to parent
			If treeNode.Parent IsNot Nothing Then
				Dim parNode As TreeNode = treeNode.Parent
				Dim indx As Integer = -1
				' The node is located in its parent by matching text, so the first sibling with
				' the same text is the one replaced.
				For tndx As Integer = 0 To parNode.Nodes.Count - 1
					If parNode.Nodes(tndx).Text = treeNode.Text Then
						indx = tndx
						Exit For
					End If
				Next
				If indx >= 0 Then
					' The node is removed and then inserted at the same index, so the rebuilt
					' subtree keeps the original position among its siblings.
					parNode.Nodes.RemoveAt(indx)
					parNode.Nodes.Insert(indx, newSubTree)
				Else
					' If no sibling matched, or there is no parent, the existing node object is
					' updated in place through ReplaceNode.
					ReplaceNode(treeNode, newSubTree)
				End If
			Else
				ReplaceNode(treeNode, newSubTree)
			End If
			' If replacing the node cleared or moved the selection, the code tries, in order: the
			' node found by page name, then SetSelectedTreeNode with the edited layout's name,
			' then the first root node. Failures are ignored.
			If MainForm.Instance.CurrentDesignAndPreviewPage.pageObjectTree.SelectedNode Is Nothing OrElse MainForm.Instance.CurrentDesignAndPreviewPage.pageObjectTree.SelectedNode.Text <> pageName Then
				Try
					If MainForm.Instance.CurrentDesignAndPreviewPage.GetTreeNode(pageName) IsNot Nothing Then
						MainForm.Instance.CurrentDesignAndPreviewPage.pageObjectTree.SelectedNode = MainForm.Instance.CurrentDesignAndPreviewPage.GetTreeNode(pageName)
					End If
					If MainForm.Instance.CurrentDesignAndPreviewPage.pageObjectTree.SelectedNode Is Nothing _
						OrElse MainForm.Instance.CurrentDesignAndPreviewPage.pageObjectTree.SelectedNode.Text <> pageName Then
						MainForm.Instance.CurrentDesignAndPreviewPage.SetSelectedTreeNode(paraDL.Name, True)
					End If

					If MainForm.Instance.CurrentDesignAndPreviewPage.pageObjectTree.SelectedNode Is Nothing Then
						MainForm.Instance.CurrentDesignAndPreviewPage.pageObjectTree.SelectedNode = MainForm.Instance.CurrentDesignAndPreviewPage.pageObjectTree.Nodes(0)
					End If
				Catch ex As Exception
				End Try
			End If

		End Sub

		''' <summary>
		''' Build the view for the page tree
		''' </summary>
		''' <param name="NewCurrentDL">Current data layout being edited</param>
		''' <param name="DLs">list of data layout in the layout of the page</param>
		''' <param name="dlName">the name of the current node to be chosen</param>
		''' <returns>the root node of the new tree from reading the page</returns>
		''' <remarks>The tree is built from the current page layout</remarks>
		Friend Shared Function GetTreeFromDLArray(ByVal NewCurrentDL As DataLayout, ByVal DLs() As DataLayout, ByVal dlName As String) As TreeNode
			' Builds the tree rooted at layout dlName. The current layout's cells are scanned
			' first for a control of that name, case-insensitively, so the root inherits the row
			' section type and tag of the cell that holds it.
			Dim isPP As Boolean = False
			' If dlName is not found in any cell, the root falls back to the Header section with
			' no tag.
			Dim rst As RowSectionType = RowSectionType.Header
			Dim aTag As Parser.Tag = Nothing
			If NewCurrentDL IsNot Nothing AndAlso NewCurrentDL.Row IsNot Nothing AndAlso NewCurrentDL.Row.Length > 0 Then
				For Each r As RowControl In NewCurrentDL.Row
					For Each col As ColumnControl In r.Cell
						If col Is Nothing OrElse col.Value Is Nothing OrElse col.Value.Trim() = "" Then
							Continue For
						End If
						Dim colVal As String = col.Value
						Dim tns As List(Of TreeNode) = GetNamesFromCell(colVal)
						' Only the top-level names parsed from a cell are compared; names nested
						' under another GEN or ASP tag are not matched. Because the loops do not
						' stop, the last matching cell wins.
						For Each aTN As TreeNode In tns
							If aTN.Tag IsNot Nothing AndAlso CType(aTN.Tag, NameAndTagPair).Name.Equals(dlName, StringComparison.InvariantCultureIgnoreCase) Then
								rst = r.Type
								aTag = CType(aTN.Tag, NameAndTagPair).Tag
								isPP = True
							End If
						Next
					Next
				Next
			End If

			Dim pageRoot As TreeNode
			If isPP Then
				pageRoot = BuildTreeForLayout(dlName, DLs, dlName, rst, aTag)
			Else
				pageRoot = BuildTreeForLayout(dlName, DLs, dlName, RowSectionType.Header, Nothing)
			End If
			If pageRoot IsNot Nothing Then
				Return pageRoot
			End If
			Return Nothing
		End Function

		''' <summary>
		''' Copies the view's node structure into a new TreeView. Tags are shared references, not
		''' copied. The selection is restored on the first node, depth-first, that matches the
		''' original selected node.
		''' </summary>
		Friend Shared Function CloneTree(ByVal originalTree As TreeView) As TreeView
			If originalTree Is Nothing Then
				Return Nothing
			End If
			Dim newTree As New TreeView()
			' An empty source still yields a new, empty TreeView, not Nothing.
			If originalTree.Nodes.Count = 0 Then
				Return newTree
			End If
			For Each tn As TreeNode In originalTree.Nodes
				Dim newNode As TreeNode = CloneNode(tn)
				newTree.Nodes.Add(newNode)
			Next

			If originalTree.SelectedNode IsNot Nothing Then
				For Each tn As TreeNode In newTree.Nodes
					If SetSelectedNode(newTree, tn, originalTree.SelectedNode) Then
						Exit For
					End If
				Next
			End If
			Return newTree
		End Function

		''' <summary>
		''' Recursively duplicates text, name and the child structure. The Tag object is assigned,
		''' so the clone and the original point to the same tag instance.
		''' </summary>
		Private Shared Function CloneNode(ByVal originalNode As TreeNode) As TreeNode
			If originalNode Is Nothing Then
				Return Nothing
			End If
			Dim newNode As New TreeNode(originalNode.Text)
			newNode.Name = originalNode.Name
			newNode.Tag = originalNode.Tag

			If originalNode.Nodes.Count = 0 Then
				Return newNode
			End If

			For Each origChild As TreeNode In originalNode.Nodes
				Dim newChild As TreeNode = CloneNode(origChild)
				newNode.Nodes.Add(newChild)
			Next

			Return newNode
		End Function

		''' <summary>
		''' Set the selected node to the particular node
		''' </summary>
		''' <param name="node">grand root node to check for selected from tree</param>
		''' <returns>whether selected node was set or not </returns>
		''' <remarks>sets the selected node to the particular node</remarks>
		Private Shared Function SetSelectedNode(ByVal tree As TreeView, ByVal node As TreeNode, ByVal originalSelected As TreeNode) As Boolean
			' A node counts as the same as the original selection when its text, its name and its
			' number of direct children all match. Two structurally identical siblings therefore
			' resolve to the first one visited.
			If node.Text = originalSelected.Text AndAlso node.Name = originalSelected.Name AndAlso node.Nodes.Count = originalSelected.Nodes.Count Then
				tree.SelectedNode = node
				' Success is judged by reading SelectedNode back after the assignment, rather than
				' assuming the assignment took effect.
				If tree.SelectedNode IsNot Nothing Then
					Return True
				End If
				Return False
			End If
			If node.Nodes.Count = 0 Then
				Return False
			End If
			'iterate 
			For Each childNode As TreeNode In node.Nodes
				' The search is depth-first and stops at the first child subtree that reports
				' success.
				If SetSelectedNode(tree, childNode, originalSelected) Then
					Return True
				End If
			Next
			Return False
		End Function

		''' <summary>
		''' move the node to add to the tree after the current node and build the resulting tree
		''' </summary>
		''' <param name="rootNode">Node which is placed in the tree , if it is a prolog/epilog node</param>
		''' <param name="rootLayout">Layout for the prolog/epilog node</param>
		''' <returns>The resulting tree to be displayed</returns>
		''' <remarks>iterate through the children and build the correct sub tree for this PP</remarks>
		Friend Shared Function BuildTreeWithPrologEpilog(ByVal rootNode As TreeNode, ByVal rootLayout As DataLayout) As TreeNode
			'go through the PE nodes and make the tree

			Dim prolog As LayoutText = rootLayout.Prolog
			' Wraps rootNode's children in the parsed prolog and epilog markup. Prolog text, then
			' a placeholder tag, then epilog text are joined into one string; named tags in it
			' become nodes, and the placeholder node is swapped for rootNode's children.
			Dim epilog As LayoutText = rootLayout.Epilog

			Dim prologValue As String = ""
			' When the layout has no Prolog, prologValue stays empty and no placeholder is added.
			' ReplacePlaceHolder then finds nothing, and rootNode is returned unchanged.
			If prolog IsNot Nothing Then
				prologValue = prolog.Value
				If prologValue IsNot Nothing _
					AndAlso prologValue <> "" AndAlso prologValue.Trim() <> "" Then
					prologValue &= "<GEN:PLACEHOLDER NAME={__RootNodePlaceHolder__}/>"
				Else
					prologValue = "<GEN:PLACEHOLDER NAME={__RootNodePlaceHolder__}/>"""
				End If
			End If
			Dim epilogVal As String = ""
			If epilog IsNot Nothing Then
				epilogVal = epilog.Value
				If epilogVal IsNot Nothing _
					AndAlso epilogVal <> "" AndAlso epilogVal.Trim() <> "" Then
					' The epilog is appended to the same string after the placeholder, so epilog
					' controls are parsed as siblings that follow the root's children.
					prologValue &= epilogVal
				End If
			End If

			Dim newRoot As New TreeNode(rootLayout.Name)
			Dim nodes As List(Of TreeNode) = GetNamesFromCell(prologValue)
			For Each aNode As TreeNode In nodes
				Dim ntp As NameAndTagPair = CType(aNode.Tag, NameAndTagPair)
				If ntp IsNot Nothing Then
					If ntp.Name IsNot Nothing AndAlso ntp.Name.Trim() <> "" Then
						' No layout array is passed, so each prolog or epilog node gets a
						' PageTreeObject with a Nothing DataLayout, and only the tag nesting from
						' the parsed markup is kept.
						newRoot.Nodes.Add(BuildSubTreeForNode(aNode, Nothing, rootLayout.Name, RowSectionType.None))
					End If
				End If
			Next
			' The tree built from the markup is expected to contain a node named like the
			' placeholder; ReplacePlaceHolder looks for it by that text and by the tag's
			' PLACEHOLDER local name.
			Dim replaceStatus As Boolean = ReplacePlaceHolder(newRoot, "{__RootNodePlaceHolder__}", rootNode)
			If replaceStatus = False Then
				Return rootNode
			End If
			' The wrapper takes rootNode's text but gets no Tag of its own.
			newRoot.Text = rootNode.Text

			Return newRoot
		End Function

		''' <summary>
		''' Searches node's subtree for a node whose text is placeHolderName and whose tag is a
		''' PLACEHOLDER element, and splices nodeToReplace's children into the parent at that
		''' position. Returns True if any replacement happened.
		''' </summary>
		Private Shared Function ReplacePlaceHolder(ByVal node As TreeNode, ByVal placeHolderName As String, ByVal nodeToReplace As TreeNode) As Boolean
			Dim nodeReplaced As Boolean = False
			If node Is Nothing Then
				Return False
			End If
			If node.Text = placeHolderName Then
				' Nodes reaching here must carry a PageTreeObject Tag, which BuildSubTreeForNode
				' guarantees for the nodes built in BuildTreeWithPrologEpilog.
				Dim val As Parser.Tag = CType(node.Tag, LayoutChangeUtils.PageTreeObject).Tag
				' A node with the placeholder text but a different tag is not replaced; its
				' children are searched instead.
				If val IsNot Nothing AndAlso val.LocalName.ToUpperInvariant = "PLACEHOLDER" Then
					Dim parentNode As TreeNode = node.Parent
					Dim indexToBepicked As Integer = -1
					For nTd As Integer = 0 To parentNode.Nodes.Count - 1
						If parentNode.Nodes(nTd).Text = node.Text Then
							indexToBepicked = nTd
							Exit For
						End If
					Next
					' Children are inserted at the same index from last to first, which preserves
					' their order. Example: children A, B, C inserted at index 2 as C, then B,
					' then A give A, B, C starting at 2, after which the placeholder itself is
					' removed.
					Dim childIndex As Integer = nodeToReplace.Nodes.Count - 1
					For nCt As Integer = 0 To nodeToReplace.Nodes.Count - 1
						parentNode.Nodes.Insert(indexToBepicked, nodeToReplace.Nodes(childIndex))
						childIndex -= 1
					Next
					parentNode.Nodes.Remove(node)
					nodeReplaced = True
				Else
					For Each aNode As TreeNode In node.Nodes
						If ReplacePlaceHolder(aNode, placeHolderName, nodeToReplace) Then
							nodeReplaced = True
						End If
					Next
				End If

			Else
				For Each aNode As TreeNode In node.Nodes
					If ReplacePlaceHolder(aNode, placeHolderName, nodeToReplace) Then
						nodeReplaced = True
					End If
				Next
			End If
			Return nodeReplaced
		End Function

		''' <summary>
		''' Build the tree , given a layout and a layout definition with its name and database
		''' </summary>
		''' <param name="dlName">Name of the current layout that has the root name for the tree</param>
		''' <param name="lDef">Layout definition from the cbf and all its datalayouts</param>
		''' <param name="rootLayoutName">Layout definition top layout name</param>
		''' <returns>Tree which was built</returns>
		''' <remarks>An xml tree to denote the page layout and the user controls therein</remarks>
		Private Shared Function BuildTreeForLayout(ByVal dlName As String, ByVal lDef As LayoutDefinition,
			ByVal rootLayoutName As String, ByVal rST As RowSectionType, ByVal tag As Parser.Tag) As TreeNode
			' Builds the root node for the layout named dlName from a full LayoutDefinition. Each
			' non-empty cell is parsed, and each named control becomes a child that
			' BuildSubTreeForNode expands recursively.
			Dim rootNode As New TreeNode(dlName)
			Dim layoutFound As Boolean = False
			For Each dl As DataLayout In lDef.Layout
				If dl.Name = dlName Then
					' The layout itself, the inherited section and the caller's tag are stored on
					' the root so UpdateSubTreeForNode can later read them back.
					Dim treeObject As New PageTreeObject(dlName, dl, rST, tag)
					rootNode.Tag = treeObject
					If dl.Row IsNot Nothing AndAlso dl.Row.Length > 0 Then
						For Each row As RowControl In dl.Row
							For Each col As ColumnControl In row.Cell
								If col Is Nothing OrElse col.Value Is Nothing OrElse col.Value.Trim() = "" Then
									Continue For
								End If
								Dim cell As String = col.Value
								Dim aNames As List(Of TreeNode) = GetNamesFromCell(cell)
								For Each aName As TreeNode In aNames
									If aName.Tag IsNot Nothing Then
										Dim namePair As NameAndTagPair = CType(aName.Tag, NameAndTagPair)
										' A control named like the root layout, compared without
										' regard to case, is skipped, so the page layout is never
										' listed as its own descendant.
										If namePair IsNot Nothing AndAlso namePair.Name IsNot Nothing AndAlso namePair.Name.Trim() <> "" _
											AndAlso namePair.Name.Equals(rootLayoutName, StringComparison.InvariantCultureIgnoreCase) = False Then
											' Panel layouts pass their inherited section type down
											' unchanged; other layouts pass the type of the row
											' the control sits in. Example: a control in a Footer
											' row of a non-panel layout gets ParentRowSectionType
											' Footer.
											If dl.Type = LayoutType.PanelLayout Then
												rootNode.Nodes.Add(BuildSubTreeForNode(aName, lDef.Layout, rootLayoutName, rST))
											Else
												rootNode.Nodes.Add(BuildSubTreeForNode(aName, lDef.Layout, rootLayoutName, row.Type))
											End If
										End If
									End If
								Next
							Next
						Next
					End If
					layoutFound = True
					Exit For
				End If
			Next
			If layoutFound Then
				Return rootNode
			Else
				' When no layout has this name, the node is still returned, with a PageTreeObject
				' whose DataLayout is Nothing.
				Dim treeObject As New PageTreeObject(dlName, Nothing, rST, tag)
				rootNode.Tag = treeObject
				Return rootNode

			End If
		End Function

		''' <summary>
		''' Turns a parsed name node into a tree node. If the name matches a layout in DLs, that
		''' layout's cells are expanded recursively. Then the name node's own nested children, the
		''' tags nested inside it in the markup, are appended.
		''' </summary>
		Private Shared Function BuildSubTreeForNode(ByVal pNode As TreeNode, ByVal DLs() As DataLayout,
			ByVal rootLayoutName As String, ByVal rST As RowSectionType) As TreeNode
			Dim newTreeNode As New TreeNode(pNode.Text)
			Dim dlName As String = pNode.Text
			Dim layoutFound As Boolean = False
			If DLs IsNot Nothing AndAlso DLs.Length > 0 Then
				For Each dl As DataLayout In DLs
					If dl.Name = dlName Then
						'NOTE: rST is passed down by the parent above and maintained thru thick and thin
						Dim treeObject As New PageTreeObject(dlName, dl, rST, CType(pNode.Tag, NameAndTagPair).Tag)
						newTreeNode.Tag = treeObject
						If dl.Row IsNot Nothing AndAlso dl.Row.Length > 0 Then
							For Each row As RowControl In dl.Row
								For Each col As ColumnControl In row.Cell
									If col Is Nothing OrElse col.Value Is Nothing OrElse col.Value.Trim() = "" Then
										Continue For
									End If
									Dim cell As String = col.Value
									Dim aNames As List(Of TreeNode) = GetNamesFromCell(cell)
									For Each aName As TreeNode In aNames
										If aName.Tag IsNot Nothing Then
											Dim namePair As NameAndTagPair = CType(aName.Tag, NameAndTagPair)
											If namePair IsNot Nothing AndAlso namePair.Name IsNot Nothing AndAlso namePair.Name.Trim() <> "" _
												AndAlso namePair.Name.Equals(rootLayoutName, StringComparison.InvariantCultureIgnoreCase) = False Then
												If dl.Type = LayoutType.PanelLayout Then
													' The same section-type rule as BuildTreeForLayout
													' applies: panel layouts keep rST, other layouts use
													' the row's own type.
													newTreeNode.Nodes.Add(BuildSubTreeForNode(aName, DLs, rootLayoutName, rST))
												Else
													newTreeNode.Nodes.Add(BuildSubTreeForNode(aName, DLs, rootLayoutName, row.Type))
												End If
											End If
										End If
									Next
								Next
							Next
						End If
						layoutFound = True
						Exit For
					End If
				Next
			End If
			If layoutFound = False Then
				' Controls without a layout of their own, such as plain ASP controls, become nodes
				' with a Nothing DataLayout but keep their parsed tag.
				Dim treeObject As New PageTreeObject(dlName, Nothing, rST, CType(pNode.Tag, NameAndTagPair).Tag)
				newTreeNode.Tag = treeObject
			End If
			' Nested markup children inherit rST even when a layout was found, and are added after
			' any children produced from that layout.
			If pNode.Nodes.Count > 0 Then
				For Each nd As TreeNode In pNode.Nodes
					newTreeNode.Nodes.Add(BuildSubTreeForNode(nd, DLs, rootLayoutName, rST))
				Next
			End If
			Return newTreeNode
		End Function

		''' <summary>
		''' Per-node payload of the page object tree. It holds the control name, its DataLayout when
		''' one exists, the row section type inherited from the enclosing row, and the parsed tag
		''' that declared it; the root node's tag is Nothing.
		''' </summary>
		Friend Class PageTreeObject
			Friend Name As String
			Friend DataLayout As DataLayout
			Friend ParentRowSectionType As RowSectionType
			Friend Tag As Parser.Tag

			Friend Sub New(ByVal controlName As String, ByVal dLayout As DataLayout, ByVal rst As RowSectionType, ByVal t As Parser.Tag)
				Me.DataLayout = dLayout
				Me.Name = controlName
				ParentRowSectionType = rst
				Tag = t
			End Sub

		End Class

		''' <summary>
		''' Temporary payload on the nodes parsed out of a cell, pairing the control's name with its
		''' source tag until BuildSubTreeForNode wraps it in a PageTreeObject.
		''' </summary>
		Private Class NameAndTagPair
			Friend Name As String
			Friend Tag As Parser.Tag

			Friend Sub New(ByVal n As String, ByVal t As Parser.Tag)
				Name = n
				Tag = t
			End Sub

		End Class

		''' <summary>
		''' One part of a rename, since different dls have same name and you can have ridiculously long names which does not rename well
		''' </summary>
		''' <param name="oldName">name to be replaced</param>
		''' <param name="newName">name to replace with</param>
		''' <param name="dl">datalayout to be mulled with</param>
		''' <returns>new dl after magic or nothing if not supported</returns>
		''' <remarks></remarks>
		Friend Shared Function RenameControlInDL(ByVal oldName As String, ByVal newName As String, ByVal dl As DataLayout) As DataLayout
			' Renames the first occurrence of oldName found in dl's cells and returns the same dl,
			' changed in place. Returns Nothing when any argument is blank or no cell contained
			' the name.
			If oldName Is Nothing OrElse oldName.Trim() = "" OrElse newName Is Nothing OrElse newName.Trim() = "" OrElse dl Is Nothing Then
				Return Nothing
			End If
			Dim rename As Boolean = False
			If dl.Row IsNot Nothing AndAlso dl.Row.Length > 0 Then
				For Each rc As RowControl In dl.Row
					For Each cc As ColumnControl In rc.Cell
						If cc Is Nothing OrElse cc.Value Is Nothing OrElse cc.Value.Trim() = "" Then
							Continue For
						End If
						Dim colVal As String = cc.Value
						Dim renVal As String = ReplaceNameInCell(oldName, newName, colVal)
						If renVal IsNot Nothing Then
							rename = True
							cc.Value = renVal
							' Only the first cell where a replacement happens is rewritten; later
							' cells holding the same name are left as they are.
							Return dl
						End If
					Next
				Next
			End If
			If rename = False Then
				Return Nothing
			End If
		End Function

		''' <summary>
		''' Build the tree , given a layout and a layout definition with its name and database
		''' </summary>
		''' <param name="dlName">Name of the current layout that has the root name for the tree</param>
		''' <param name="DLs">List dls which contain the current the layout definition from the cbf and all its datalayouts</param>
		''' <param name="rootLayoutName">Layout definition top layout name</param>
		''' <returns>Tree which was built</returns>
		''' <remarks>An xml tree to denote the page layout and the user controls therein</remarks>
		Private Shared Function BuildTreeForLayout(ByVal dlName As String, ByVal DLs() As DataLayout,
			ByVal rootLayoutName As String, ByVal rST As RowSectionType, ByVal tag As Parser.Tag) As TreeNode
			' Array-based counterpart of the LayoutDefinition overload, used when the candidate
			' layouts come as a list. It also returns Nothing for a blank name instead of an
			' untagged node.
			If dlName Is Nothing OrElse dlName.Trim() = "" Then
				Return Nothing
			End If
			Dim rootNode As New TreeNode(dlName)
			Dim layoutFound As Boolean = False
			If DLs IsNot Nothing AndAlso DLs.Length > 0 Then
				For Each dl As DataLayout In DLs
					' The first layout whose name equals dlName is used, and the search stops
					' there.
					If dl.Name = dlName Then
						Dim treeObject As New PageTreeObject(dlName, dl, rST, tag)
						rootNode.Tag = treeObject
						If dl.Row IsNot Nothing AndAlso dl.Row.Length > 0 Then
							For Each row As RowControl In dl.Row
								For Each col As ColumnControl In row.Cell
									If col Is Nothing OrElse col.Value Is Nothing OrElse col.Value.Trim() = "" Then
										Continue For
									End If
									Dim cell As String = col.Value
									Dim aNames As List(Of TreeNode) = GetNamesFromCell(cell)
									For Each aName As TreeNode In aNames
										If aName.Tag IsNot Nothing Then
											Dim namePair As NameAndTagPair = CType(aName.Tag, NameAndTagPair)
											If namePair IsNot Nothing AndAlso namePair.Name IsNot Nothing AndAlso namePair.Name.Trim() <> "" _
												AndAlso namePair.Name.Equals(rootLayoutName, StringComparison.InvariantCultureIgnoreCase) = False Then
												If dl.Type = LayoutType.PanelLayout Then
													rootNode.Nodes.Add(BuildSubTreeForNode(aName, DLs, rootLayoutName, rST))
												Else
													rootNode.Nodes.Add(BuildSubTreeForNode(aName, DLs, rootLayoutName, row.Type))
												End If
											End If
										End If
									Next
								Next
							Next
						End If
						layoutFound = True
						Exit For
					End If
				Next
			End If
			If layoutFound Then
				Return rootNode
			Else
				Dim treeObject As New PageTreeObject(dlName, Nothing, rST, tag)
				rootNode.Tag = treeObject
				Return rootNode
			End If
		End Function

		''' <summary>
		''' Parses the cell markup, renames the first top-level tag subtree that contains oldName,
		''' and returns the markup serialized again. Returns Nothing if the cell is blank or nothing
		''' was renamed.
		''' </summary>
		Private Shared Function ReplaceNameInCell(ByVal oldName As String, ByVal newName As String, ByVal val As String) As String
			Dim replaced As Boolean = False
			If val Is Nothing OrElse val.Trim() = "" Then
				Return Nothing
			End If
			Dim ap As New Parser.ASPXParser()
			ap.Parse(val)
			Dim rootNode As Parser.Document = ap.GetRoot()
			If rootNode IsNot Nothing AndAlso rootNode.ChildTags IsNot Nothing AndAlso rootNode.ChildTags.Count > 0 Then
				For Each ct As Parser.Tag In rootNode.ChildTags
					Dim tagReturn As Parser.Tag = ChangeNameInTag(oldName, newName, ct)
					If tagReturn IsNot Nothing Then
						ct = tagReturn
						replaced = True
						Exit For
					End If
				Next
			End If
			If replaced Then
				Return ap.ToString()
			End If
			Return Nothing
		End Function


		''' <summary>
		''' Create a list of treeNodes which all have the tags in the cell (in the ap tree which was passed as well)
		''' </summary>
		''' <param name="val">Data of the cell</param>
		''' <returns>List of tags present in that cell</returns>
		''' <remarks></remarks>
		Private Shared Function GetNamesFromCell(ByVal val As String) As List(Of TreeNode)
			' Parses one cell's markup into a flat list of top-level name nodes, each possibly
			' holding nested name nodes. A blank cell yields an empty list, never Nothing, so
			' callers can iterate without checking.
			Dim ap As New Parser.ASPXParser()
			Dim names As New List(Of NameAndTagPair)
			Dim nodeNames As New List(Of TreeNode)
			If val Is Nothing OrElse val.Trim() = "" Then
				Return nodeNames
			End If
			ap.Parse(val)
			Dim rootNode As Parser.Document = ap.GetRoot()
			If rootNode IsNot Nothing AndAlso rootNode.ChildTags IsNot Nothing AndAlso rootNode.ChildTags.Count > 0 Then
				For Each ct As Parser.Tag In rootNode.ChildTags
					Dim thatList As List(Of TreeNode) = ProcessNestedTag(ct)
					If thatList IsNot Nothing AndAlso thatList.Count > 0 Then
						nodeNames.AddRange(thatList)
					End If
				Next
			End If
			Return nodeNames
		End Function

		''' <summary>
		''' Traverse the tags to change the name in the tags if applicable
		''' </summary>
		''' <param name="oldName">Old name in the page</param>
		''' <param name="newName">new name of the page</param>
		''' <param name="tag">List of Child tags</param>
		''' <returns>Returns changed tag</returns>
		''' <remarks></remarks>
		Private Shared Function ChangeNameInTag(ByVal oldName As String, ByVal newName As String, ByVal tag As Parser.Tag) As Parser.Tag
			' Renames, depth-first, the first matching control at or below tag and returns that
			' tag, or Nothing if no match was found. A GEN tag matches on its Identifier; an ASP
			' tag matches on its id or name attribute, and both are changed if both match.
			If tag Is Nothing Then
				Return Nothing
			End If

			Dim renamed As Boolean = False
			Dim outTag As Parser.Tag

			If tag.TagType = Parser.TagType.Element Then
				' Prefixes are compared in invariant lowercase, so GEN, Gen and gen are all
				' treated alike.
				If tag.Prefix IsNot Nothing AndAlso tag.Prefix.Trim() <> "" AndAlso tag.Prefix.ToLower(System.Globalization.CultureInfo.InvariantCulture) = "gen" Then
					'if identifier is ii.oldname then replace to ii.newname
					If tag.Identifier = oldName Then
						tag.Identifier = newName
						renamed = True
					End If
				ElseIf tag.Prefix IsNot Nothing AndAlso tag.Prefix.Trim() <> "" AndAlso tag.Prefix.ToLower(System.Globalization.CultureInfo.InvariantCulture) = "asp" Then
					If tag.Attributes("id") IsNot Nothing AndAlso tag.Attributes("id").Value = oldName Then
						tag.Attributes("id").Value = newName
						renamed = True
					End If
					If tag.Attributes("name") IsNot Nothing AndAlso tag.Attributes("name").Value = oldName Then
						tag.Attributes("name").Value = newName
						renamed = True
					End If
				End If
				' A tag that matched itself returns at once without searching its children, so at
				' most one tag path is renamed per call.
				If renamed Then
					Return tag
				End If
				If tag.ChildTags.Count > 0 Then
					For Each tagc As Parser.Tag In tag.ChildTags
						Dim ot As Parser.Tag = ChangeNameInTag(oldName, newName, tagc)
						If ot IsNot Nothing Then
							tagc = ot
							renamed = True
							Exit For
						End If
					Next
				End If
				If renamed Then
					Return tag
				Else
					Return Nothing
				End If
			End If
		End Function

		''' <summary>
		''' Actually process the nested tags and get the list of gen:name tags only and asp:id names as well
		''' </summary>
		''' <param name="tag">List of child tags to be processed</param>
		''' <returns>List of child tags with names</returns>
		''' <remarks></remarks>
		Private Shared Function ProcessNestedTag(ByVal tag As Parser.Tag) As List(Of TreeNode)
			' Produces name nodes for tag and its descendants. A GEN tag is named by its
			' Identifier; an ASP tag by its id, or by name when there is no id. Other elements
			' yield no node of their own.
			If tag Is Nothing Then
				Return Nothing
			End If
			Dim nodeNames As New List(Of TreeNode)()
			Dim foundInTag As Boolean
			If tag.TagType = Parser.TagType.Element Then
				Dim names As New List(Of NameAndTagPair)()
				Dim newChildNode As TreeNode
				If tag.Prefix IsNot Nothing AndAlso tag.Prefix.Trim() <> "" AndAlso tag.Prefix.ToLower(System.Globalization.CultureInfo.InvariantCulture) = "gen" Then
					Dim newNameAndTag As New NameAndTagPair(tag.Identifier, tag)
					names.Add(newNameAndTag)
					newChildNode = New TreeNode()
					newChildNode.Tag = newNameAndTag
					newChildNode.Text = newNameAndTag.Name
					nodeNames.Add(newChildNode)
				ElseIf tag.Prefix IsNot Nothing AndAlso tag.Prefix.Trim() <> "" AndAlso tag.Prefix.ToLower(System.Globalization.CultureInfo.InvariantCulture) = "asp" Then
					'look in the id in asp tags
					If tag.Attributes("id") IsNot Nothing Then
						Dim newAspIDNameAndTag As New NameAndTagPair(tag.Attributes("id").Value, tag)
						names.Add(newAspIDNameAndTag)
						newChildNode = New TreeNode()
						newChildNode.Tag = newAspIDNameAndTag
						newChildNode.Text = newAspIDNameAndTag.Name
						nodeNames.Add(newChildNode)
					ElseIf tag.Attributes("name") IsNot Nothing Then
						Dim newAspIDNameAndTag As New NameAndTagPair(tag.Attributes("name").Value, tag)
						names.Add(newAspIDNameAndTag)
						newChildNode = New TreeNode()
						newChildNode.Tag = newAspIDNameAndTag
						newChildNode.Text = newAspIDNameAndTag.Name
						nodeNames.Add(newChildNode)
					End If
				End If

				' Whether this tag produced a node decides where descendant names go: under that
				' node, or up to the caller as siblings.
				foundInTag = (nodeNames.Count > 0)

				If tag.ChildTags.Count > 0 Then
					For Each ct As Parser.Tag In tag.ChildTags
						Dim ncnl As List(Of TreeNode) = ProcessNestedTag(ct)
						If ncnl IsNot Nothing AndAlso ncnl.Count > 0 Then
							' Example: markup GEN:TABLE named T containing asp:Button id B yields
							' one node T with child B, while a plain div containing B yields B at
							' the caller's level.
							If foundInTag Then
								For Each nd As TreeNode In ncnl
									nodeNames(0).Nodes.Add(nd)
								Next
							Else
								nodeNames.AddRange(ncnl)
							End If
						End If
					Next
				End If
			Else
				' Non-element tags, such as text, produce Nothing, and callers check for that.
				Return Nothing
			End If
			If nodeNames IsNot Nothing AndAlso nodeNames.Count > 0 Then
				Return nodeNames
			End If
			Return Nothing
		End Function
#End Region
#Region "Page migration utilities"
		''' <summary>
		''' GetPageDefinitionForMigratedPage calls GetCurrentpageDefinition and then ProcessPageDefinition. This parallels code in CoreBase.vb
		''' </summary>
		''' <param name="cdf"></param>
		''' <returns></returns>
		''' <remarks></remarks>
		Friend Shared Function GetPageDefinitionForMigratedPage(ByVal cdf As ComponentDefinition) As PageDefinition
			' Returns the page definition for the migrated component with the two legacy
			' processing passes applied, the pre-6.2.0 pass before the 6.2.0 pass. Returns Nothing
			' for a Nothing definition.
			If cdf Is Nothing Then
				Return Nothing
			End If

			Dim pageDef As PageDefinition = Nothing
			Dim layoutDef As LayoutDefinition = Nothing
			pageDef = PageBuilder.PageUtils.GetCurrentpageDefinition(cdf)

			PageBuilder.PageUtils.ProcessPageDefinition_Before_6_2_0(pageDef, cdf)
			PageBuilder.PageUtils.ProcessPageDefinition_6_2_0(pageDef, cdf)

			Return pageDef
		End Function

		''' <summary>
		''' GetLayoutForMigratedPage calls PageCreator.GetLayoutDefinition and then parallels code in PageCreator.CreatePage
		''' </summary>
		''' <param name="pageDef"></param>
		''' <returns></returns>
		''' <remarks>This will also clear out DataLayout dl.Row, except for SearchandFilter, Button,
		'''  AboveNonRepeater, Repeater, BelowNonRepeater and PageButtons, in which case it'll plug in DataLayout.Rows for the Masterpanel on page.</remarks>
		Friend Shared Function GetLayoutForMigratedPage(pageDef As PageDefinition) As LayoutDefinition
			' Builds a layout definition from the page definition, then repopulates the button,
			' search-filter, master-panel and page-button layouts from each panel's own layout
			' rows. Returns Nothing when pageDef is Nothing.
			Dim layoutDef As LayoutDefinition = Nothing

			If (Not (IsNothing(pageDef))) Then
				layoutDef = PageCreator.GetLayoutDefinition(pageDef, SchemaManagement.Common.SchemaMgr, False)

				For Each dl As DataLayout In layoutDef.Layout
					'Clear Rows for button, SearchandFilter and master panels if not already done
					If dl.Type = LayoutType.ButtonSection OrElse dl.Type = LayoutType.SearchAndFilterSection OrElse
						dl.Type = LayoutType.AboveGridMasterPanel OrElse dl.Type = LayoutType.AboveRecordMasterPanel OrElse
						dl.Type = LayoutType.AboveTreeMasterPanel Then
						' These layouts are reset to an empty RowControl array so that the AddRows
						' calls below append to nothing rather than to rows already present.
						dl.Row = CType(New System.Collections.ArrayList().ToArray(GetType(RowControl)), RowControl())
					End If
				Next

				If pageDef.Panels IsNot Nothing Then
					For Each panel As PanelControl In pageDef.Panels
						If panel.LayoutDef IsNot Nothing AndAlso panel.LayoutDef.Layout IsNot Nothing Then
							For Each dlTemp As DataLayout In panel.LayoutDef.Layout
								If dlTemp.Row IsNot Nothing AndAlso dlTemp.Row.Length > 0 Then
									' The panel's layouts are matched by fixed names. Rows are
									' cloned, so the page layout never shares row objects with the
									' panel definition.
									Select Case dlTemp.Name

										Case "SearchandFilter"
											Dim searchFilterDL As DataLayout = layoutDef.GetDataLayout(panel.Name, LayoutType.SearchAndFilterSection)
											If searchFilterDL IsNot Nothing Then
												' SearchandFilter, Button and PageButtons rows
												' replace the target layout's rows entirely, while
												' the three master-panel cases append.
												searchFilterDL.Row = RowControl.Clone(dlTemp.Row)
											End If

										Case "Button"
											Dim buttonDL As DataLayout = layoutDef.GetDataLayout(panel.Name, LayoutType.ButtonSection)
											If buttonDL IsNot Nothing Then
												buttonDL.Row = RowControl.Clone(dlTemp.Row)
											End If

										Case "AboveNonRepeater"
											' The master panel is looked up as grid, then record,
											' then tree. Only the tree variant keeps the original
											' row types; the others mark the rows as Header.
											Dim padLayout As DataLayout = layoutDef.GetDataLayout(panel.Name, LayoutType.AboveGridMasterPanel)
											If padLayout Is Nothing Then
												padLayout = layoutDef.GetDataLayout(panel.Name, LayoutType.AboveRecordMasterPanel)
											End If
											If padLayout Is Nothing Then
												padLayout = layoutDef.GetDataLayout(panel.Name, LayoutType.AboveTreeMasterPanel)
											End If
											If padLayout IsNot Nothing Then
												Dim rowsToAdd As RowControl() = RowControl.Clone(dlTemp.Row)
												For Each r As RowControl In rowsToAdd
													If padLayout.Type <> LayoutType.AboveTreeMasterPanel Then
														r.Type = RowSectionType.Header
													End If
												Next
												padLayout.AddRows(rowsToAdd)
											End If

										Case "Repeater"
											' Repeater and BelowNonRepeater rows only go to a grid
											' or record master panel and are typed Body or Footer.
											' Example: one row of each from a grid panel, in that
											' order, gives Header, Body, Footer appended in turn.
											Dim rptLayout As DataLayout = layoutDef.GetDataLayout(panel.Name, LayoutType.AboveGridMasterPanel)
											If rptLayout Is Nothing Then
												rptLayout = layoutDef.GetDataLayout(panel.Name, LayoutType.AboveRecordMasterPanel)
											End If
											If rptLayout IsNot Nothing Then
												Dim rowsToAdd As RowControl() = RowControl.Clone(dlTemp.Row)
												For Each r As RowControl In rowsToAdd
													r.Type = RowSectionType.Body
												Next
												rptLayout.AddRows(rowsToAdd)
											End If

										Case "BelowNonRepeater"
											Dim badLayout As DataLayout = layoutDef.GetDataLayout(panel.Name, LayoutType.AboveGridMasterPanel)
											If badLayout Is Nothing Then
												badLayout = layoutDef.GetDataLayout(panel.Name, LayoutType.AboveRecordMasterPanel)
											End If
											If badLayout IsNot Nothing Then
												Dim rowsToAdd As RowControl() = RowControl.Clone(dlTemp.Row)
												For Each r As RowControl In rowsToAdd
													r.Type = RowSectionType.Footer
												Next
												badLayout.AddRows(rowsToAdd)
											End If

										Case "PageButtons"
											Dim pageButtonsDL As DataLayout = layoutDef.GetDataLayout(panel.Name, LayoutType.PageButtonsLayout)
											If pageButtonsDL IsNot Nothing Then
												pageButtonsDL.Row = RowControl.Clone(dlTemp.Row)
											End If

									End Select
								End If
							Next
						End If
					Next
				End If
			End If

			Return layoutDef
		End Function

		''' <summary>
		''' Adds missing panel attributes 
		''' </summary>
		''' <param name="pageDef">ProcessPageDefinition already executed and processed by this point.  This is used to add missing panels.</param>
		''' <param name="oldCBF"></param>
		''' <returns></returns>
		''' <remarks></remarks>
		Friend Shared Function GetCBFForMigratedPage_Before7_0_0(pageDef As PageDefinition, oldCBF As ComponentDefinition) As ComponentDefinition
			' Returns a clone of oldCBF with pre-7.0.0 attributes filled in: RootLayout,
			' MasterLayout, menu highlighting and PanelStyle. The root compositor named with an
			' empty string is removed. oldCBF itself is only read.
			Dim newCBF As ComponentDefinition = oldCBF.Clone()
			newCBF.SetPageDefinition("", False)

			' An empty RootLayout falls back to the component's Type attribute.
			If pageDef.Self.RootLayout = "" Then newCBF.CreateOrUpdateSelfAttribute("RootLayout", newCBF.GetSelfAttribute("Type", Nothing))

			'determine MasterLayout value for self attributes... start with checking whether this is email or print page
			Dim EmailPageCheck As Boolean
			Dim PrintPageCheck As Boolean
			' A page counts as email or print only when every panel has one of the matching
			' styles. With no panels, both flags keep their default of False.
			If Not (pageDef.Panels Is Nothing) AndAlso pageDef.Panels.Length > 0 Then
				EmailPageCheck = True
				For Each pc As PanelControl In pageDef.Panels
					If Not (pc.StyleName = StyleNameEnum.EmailRec_Child OrElse pc.StyleName = StyleNameEnum.EmailRec_Parent) Then
						EmailPageCheck = False
					End If
				Next
				PrintPageCheck = True
				For Each pc As PanelControl In pageDef.Panels
					If Not (pc.StyleName = StyleNameEnum.PrintRec_Child OrElse pc.StyleName = StyleNameEnum.PrintRec_Parent) Then
						PrintPageCheck = False
					End If
				Next
			End If

			Dim colDefault As String = AppInfoSettings.Current.GetOptionString("DefaultMasterPage", Nothing, "", GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large)
			' The email or print master page is chosen only if its file exists under the
			' application directory; otherwise the configured default for large devices is kept.
			If EmailPageCheck AndAlso File.Exists(Path.Combine(SharedUtils.GetApplicationDirectory, "Master Pages\Email.master")) Then
				colDefault = "../Master Pages/Email.master"
			ElseIf PrintPageCheck AndAlso File.Exists(Path.Combine(SharedUtils.GetApplicationDirectory, "Master Pages\Print.master")) Then
				colDefault = "../Master Pages/Print.master"
			End If
			newCBF.CreateOrUpdateSelfAttribute("MasterLayout", colDefault)
			'end of MasterLayout

			Dim cgs() As ComponentAttributeGroup
			cgs = oldCBF.GetCompositors("")
			Dim cgToCheck As ComponentAttributeGroup = Nothing
			For Each cg In cgs
				If cg.IsAttributePresent("Type") Then
					If cg.GetAttribute("Type", Nothing) = "Menu" Then
						cgToCheck = cg
						Exit For
					End If
				End If
			Next

			If Not (cgToCheck Is Nothing) Then
				' The master page's .xml definition sits next to it. Example: "../Master
				' Pages/Email.master" loses "../", is resolved against the application directory
				' and ends in "Email.xml".
				Dim fullPath As String = BaseClasses.Utils.FileUtils.GetFullPathFromRelativePath(SharedUtils.GetApplicationDirectory(), colDefault.Replace("../", "")).Replace(".master", ".xml")
				If File.Exists(fullPath) Then
					Dim masterCDF As New ComponentDefinition(fullPath)
					Dim masterCG() As ComponentAttributeGroup = masterCDF.GetCompositors("")
					Dim masterMenuCG As ComponentAttributeGroup = Nothing
					For Each cga In masterCG
						If cga.IsAttributePresent("Type") Then
							If cga.GetAttribute("Type", Nothing) = "Menu" Then
								If cga.IsAttributePresent("Layout") Then
									masterMenuCG = cga
								End If
							End If
						End If
						If Not (masterMenuCG Is Nothing) Then
							Dim fullPath2 As String = BaseClasses.Utils.FileUtils.GetFullPathFromRelativePath(SharedUtils.GetApplicationDirectory() & "\Master Pages", masterMenuCG.GetAttribute("Layout", Nothing))
							' The menu layout's extension is swapped for .xml by cutting at the
							' last dot, so a name without a dot would make Substring throw.
							fullPath2 = fullPath2.Substring(0, fullPath2.LastIndexOf("."c)) & ".xml"
							If File.Exists(fullPath2) Then
								Dim menuCDF As New ComponentDefinition(fullPath2)
								Dim menuCG() As ComponentAttributeGroup = menuCDF.GetCompositors("")
								Dim buttonsWithRedirectToSamePage As New System.Collections.SortedList
								For Each cg2 In menuCG
									If cg2.IsPropertyExists("Button-CommandName", False) AndAlso cg2.IsPropertyExists("Button-RedirectURL", False) Then
										If cg2.IsAttributePresent("Type") Then
											If cg2.GetPropertyString("Button-CommandName", False, Nothing) = "Redirect" AndAlso cg2.GetAttribute("Type", Nothing) = "Button" Then
												Dim redirectPath As String = BaseClasses.Utils.FileUtils.GetFullPathFromRelativePath(SharedUtils.GetApplicationDirectory() & "\Menu Panels", cg2.GetPropertyString("Button-RedirectURL", False, Nothing))
												Dim layoutPath As String = BaseClasses.Utils.FileUtils.GetFullPathFromRelativePath(SharedUtils.GetApplicationDirectory(), oldCBF.GetSelfAttribute("Layout", Nothing))
												' A menu button counts as pointing to this page when
												' its redirect path and the page's Layout path match
												' once their extensions are removed.
												If redirectPath.Substring(0, redirectPath.LastIndexOf("."c)) = layoutPath.Substring(0, layoutPath.LastIndexOf("."c)) Then
													buttonsWithRedirectToSamePage.Add(cg2.Name, cg2)
												End If
											End If
										End If
									End If
								Next
								' Highlighting needs at least two such buttons. The alphabetically
								' first key is the base item, and a sibling named with "Hilited"
								' appended must exist. Example: keys "Home" and "HomeHilited" set
								' MenuHiliteItem to "Home".
								If buttonsWithRedirectToSamePage.Count > 1 Then
									Dim baseName As String = buttonsWithRedirectToSamePage.GetKeyList()(0).ToString
									If buttonsWithRedirectToSamePage.ContainsKey(baseName & "Hilited") Then
										newCBF.CreateOrUpdateSelfAttribute("MenuFileToHilite", masterMenuCG.Name)
										newCBF.CreateOrUpdateSelfAttribute("MenuHiliteItem", baseName)
										Exit For
									End If
								End If
							End If
						End If
					Next
				End If
			End If

			If Not (pageDef.Panels Is Nothing) Then
				For Each pc As PanelControl In pageDef.Panels
					If Not (pc.PanelPath = "") Then
						If newCBF.IsCompositorExisting(pc.Name) Then
							Dim cg As ComponentAttributeGroup = newCBF.GetCompositor(pc.Name, False)
							' Each panel that has a PanelPath and an existing compositor gets a
							' PanelStyle attribute derived from that path and the panel's ID.
							Dim panelPathStr As String = PanelPrototypePath.GetPanelPathTypeEnumFromPanelPathStr(pc.PanelPath, pc.ID)
							cg.CreateOrUpdateAttribute("PanelStyle", panelPathStr)
						End If
					End If
				Next
			End If

			'this should remove the root search filter one
			If newCBF.IsCompositorExisting("") Then
				newCBF.RemoveCompositor("", False)
			End If

			Return newCBF
		End Function


		''' <summary>
		''' Brings a pre-7.0.0 definition and its layout into line: panels missing from the layout
		''' are added to it, page title, enter-key and layout-file settings are updated, and cbf is
		''' replaced by the migrated clone from GetCBFForMigratedPage_Before7_0_0.
		''' </summary>
		Public Shared Sub MassageCBFandLayout_Before7_0_0(pageDef As PageDefinition, ByRef cbf As ComponentDefinition, layoutDef As LayoutDefinition)
			'setup things
			Dim MasterDictionary As Hashtable = PageBuilder.PageUtils.GetMasterDictionary(layoutDef)
			Dim rootPageLayout As DataLayout = layoutDef.GetLayoutByType(LayoutType.PageLayout)
			' The block count per column becomes the colspan of each added cell, so every injected
			' panel row spans that many blocks.
			Dim numBlocksInCol As Integer = rootPageLayout.GetNumOfBlockInCol(Nothing)
			Dim comps() As ComponentAttributeGroup = cbf.GetPanels()

			For Each cg As ComponentAttributeGroup In comps
				'checks if the panel is in the site.layout as a panel, one case not included is if the panel is in a tablepanel/recordpanel
				If Not (MasterDictionary.ContainsKey(BaseClasses.Utils.StringUtils.InvariantUCase(cg.Name))) Then
					Dim rowadd As New RowControl()
					Dim colAdd As New ColumnControl()
					colAdd.AddAttribute("colspan", numBlocksInCol.ToString())
					If cg.GetAttribute("Type", Nothing) = "Table" Then
						' Only Table and Record panels get GEN markup; a panel of another type is
						' still added, as a row with an empty cell value.
						colAdd.Value = "<GEN:TABLE NAME=""" & cg.Name & """/></GEN:TABLE>"
					ElseIf cg.GetAttribute("Type", Nothing) = "Record" Then
						colAdd.Value = "<GEN:RECORD NAME=""" & cg.Name & """/></GEN:RECORD>"
					End If
					rowadd.Cell = {colAdd}
					rootPageLayout.AddRows({rowadd})
					cg.RemoveQuerys()
					If cg.IsAttributePresent("InsideControl") Then
						cg.RemoveAttribute("InsideControl", False)
					End If
					If cg.IsAttributePresent("InsideItemTemplate") Then
						cg.RemoveAttribute("InsideItemTemplate", False)
					End If
					' Injected panels are recorded in the dictionary so that the cleanup loop at
					' the end keeps them.
					MasterDictionary.Add(BaseClasses.Utils.StringUtils.InvariantUCase(cg.Name), "")
				End If
			Next

			comps = cbf.GetCompositors("")
			'Used to set page title to value in addition to page label.
			If cbf.IsCompositorExisting("PageTitle") Then
				Dim pageTitleComp As ComponentAttributeGroup = cbf.GetCompositor("PageTitle", False)
				' The page title compositor is created as a Literal when it is missing, and in
				' both cases its Text is set from the page definition's title.
				pageTitleComp.AddOrModifyProperty("Text", pageDef.Self.Title, False)
			Else
				Dim pageTitleComp As New ComponentAttributeGroup("PageTitle", "Literal")
				pageTitleComp.AddOrModifyProperty("Text", pageDef.Self.Title, False)
				cbf.AddCompositor(pageTitleComp.Name, pageTitleComp)
			End If
			Dim searchButtonComps(), searchFilterComps() As ComponentAttributeGroup
			Dim panels() As ComponentAttributeGroup = cbf.GetPanels()
			For Each pan As ComponentAttributeGroup In panels
				searchButtonComps = cbf.GetSearchButtons(pan.Name)
				searchFilterComps = cbf.GetFilters(pan.Name)
				Dim searchFilterSearchFilterComps() As ComponentAttributeGroup = cbf.GetSearchFilters(pan.Name)
				Dim searchButtonsStr As String = ""
				For Each buttonSearchButton As ComponentAttributeGroup In searchButtonComps
					searchButtonsStr &= buttonSearchButton.Name & ","
				Next
				' Search button names are joined with commas and the trailing comma is trimmed.
				' Example: SearchButton and GoButton give "SearchButton,GoButton". With no
				' buttons, no filter is changed.
				searchButtonsStr = searchButtonsStr.Trim(","c)
				If Not (searchButtonsStr = "") Then
					For Each filterSearchFilter As ComponentAttributeGroup In searchFilterComps
						' Drop-down filters are excluded from enter-key capture; search-filter
						' compositors all receive it.
						If Not (filterSearchFilter.GetAttribute("FieldDisplayStyle", Nothing) = "DropDownList") Then
							filterSearchFilter.AddOrModifyProperty("EnterKeyCaptureToButton", searchButtonsStr, False)
						End If
					Next
					For Each searchFilterSearchFilter As ComponentAttributeGroup In searchFilterSearchFilterComps
						searchFilterSearchFilter.AddOrModifyProperty("EnterKeyCaptureToButton", searchButtonsStr, False)
					Next
				End If

				If pan.GetAttribute("Type", Nothing) = "Record" Then
					pan.AddOrModifyProperty("EnterKeyCaptureToButton", "SaveButton,SaveAndNewButton,OKButton,EditButton,CancelButton", False)
				End If

				If pan.IsPropertyExists("SmoothPanelUpdate", True) Then pan.RemoveProperty("SmoothPanelUpdate", True)

			Next

			'Changing the old html components into aspx. comps()
			comps = cbf.GetCompositors("")
			For Each comp As ComponentAttributeGroup In comps
				If comp.IsAttributePresent("Layout") Then
					Dim CurVal As String = comp.GetAttribute("Layout", Nothing)
					' Every compositor Layout attribute has ".html" replaced with ".ascx".
					comp.UpdateAttribute("Layout", CurVal.Replace(".html", ".ascx"))
				End If
			Next

			For Each pan As ComponentAttributeGroup In panels
				Dim tbd As XmlTableDefinition = SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(pan.GetAttribute("Table", Nothing))
				Dim childCGS() As ComponentAttributeGroup = cbf.GetInsideControls(pan.Name)
				PageUtils.UpdateChildCompositorForCustomQuery(childCGS, tbd)
			Next

			' From here on, cbf is the migrated clone. The caller's reference changes because cbf
			' is ByRef.
			cbf = GetCBFForMigratedPage_Before7_0_0(pageDef, cbf)

			' comps still holds the compositors read before cloning, and each one whose name is
			' absent from the layout dictionary is removed from the clone by name; the empty-named
			' root is skipped.
			For Each cg As ComponentAttributeGroup In comps
				If Not (cg.Name = "") Then
					If Not (MasterDictionary.ContainsKey(BaseClasses.Utils.StringUtils.InvariantUCase(cg.Name))) Then
						cbf.RemoveCompositor(cg.Name, False)
					End If
				End If
			Next

		End Sub
#End Region

	End Class

End Namespace
