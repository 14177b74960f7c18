Imports BaseClasses.Utils

Namespace DesignerUI

	Friend Class PrunableTreeNode
		Inherits System.Windows.Forms.TreeNode


		Friend Sub New(ByVal text As String, ByVal imageIndex As Integer, ByVal selectedImageIndex As Integer)

			Me.Text = text
			Me.ImageIndex = imageIndex
			Me.SelectedImageIndex = selectedImageIndex
			' Index of direct children keyed by lower-cased text, kept alongside Nodes.
			_children = New Hashtable

		End Sub


		Friend Property IsDirty As Boolean


		Friend Function FindNode(nodeName As String, _
										Optional ByVal searchSubtree As Boolean = False) As PrunableTreeNode

			' Direct children only, case-insensitive; the subtree search is depth-first and
			' returns the first match.
			If _children.ContainsKey(StringUtils.InvariantLCase(nodeName)) Then
				Return CType(_children.Item(StringUtils.InvariantLCase(nodeName)), PrunableTreeNode)
			End If

			If searchSubtree Then
				For Each n As PrunableTreeNode In Me.Nodes
					Dim result As PrunableTreeNode = n.FindNode(nodeName, True)
					If Not IsNothing(result) Then Return result
				Next
			End If

			Return Nothing

		End Function


		Friend Function FindNodesRecursively(nodeName As String) As PrunableTreeNode()

			Dim results As New List(Of PrunableTreeNode)
			' Exact, case-sensitive match; results come back in pre-order.
			If nodeName = Me.Text Then
				'the root node has the same name as the nodeName, we include the root node
				results.Add(Me)
			End If

			'search all the roots's children and add the found nodes to the end of the result
			'list
			For Each n As PrunableTreeNode In Me.Nodes
				Dim childResults() As PrunableTreeNode = n.FindNodesRecursively(nodeName)
				If Not IsNothing(childResults) Then
					results.AddRange(childResults)
				End If
			Next

			Return results.ToArray()

		End Function


		Friend Function FindNodeCaseInsensitive(nodeName As String) As PrunableTreeNode

			For Each n As PrunableTreeNode In Me.Nodes
				If StringUtils.InvariantUCase(n.Text).CompareTo(StringUtils.InvariantUCase(nodeName)) = 0 Then
					Return n
				End If
			Next

			Return Nothing

		End Function


		Friend Function AddNode(node As PrunableTreeNode, Optional sorted As Boolean = True) As PrunableTreeNode

			If Me.Nodes.IndexOf(node) < 0 Then

				If sorted Then
					' Find the insertion point
					Dim index As Integer = 0
					For Each n As TreeNode In Me.Nodes
						' Inserts before the first node whose upper-cased text sorts higher: with
						' "Alpha" and "Gamma", "beta" goes to index 1.
						If StringUtils.InvariantUCase(n.Text).CompareTo(StringUtils.InvariantUCase(node.Text)) = 1 Then
							Exit For
						End If
						index += 1
					Next
					Me.Nodes.Insert(index, node)
				Else
					Me.Nodes.Add(node)
				End If

			End If
			' Indexed also when the caller has already put the node in Nodes (DesignerTreeNode
			' inserts it at its place first); a node indexed before keeps its entry.
			If Not _children.ContainsKey(StringUtils.InvariantLCase(node.Text)) Then
				_children.Add(StringUtils.InvariantLCase(node.Text), node)
			End If
			' A node added again during a refresh survives the next Prune.
			node.IsDirty = False
			Return node

		End Function


		Friend Sub RemoveNode(node As PrunableTreeNode)
			' Only the index entry is removed; Prune removes the tree node itself.
			If IsNothing(node) OrElse IsNothing(FindNode(node.Text)) Then
				Return
			End If
			_children.Remove(StringUtils.InvariantLCase(node.Text))
		End Sub


		Friend Sub Prune()
			Dim parent As PrunableTreeNode = CType(Me.Parent, PrunableTreeNode)
			If Not IsNothing(parent) Then
				' Unindexed before Remove, which clears Parent.
				parent.RemoveNode(Me)
			End If
			Me.Remove()
		End Sub


		Private _children As Hashtable

	End Class

End Namespace
