' Removes dirty nodes left without children, working bottom-up. SetSubtreeDirty marks a whole
' subtree, then Prune recurses into each child before judging the parent. Marked leaves are
' removed, and surviving nodes have their mark cleared. A counter tracks how deeply pruning calls
' are nested.
Namespace DesignerUI

	Friend Class PrunableTreeView
		Inherits Genghis.Windows.Forms.CustomStateTreeView

		Friend Sub SetSubtreeDirty(parentNode As PrunableTreeNode)

			For Each node As PrunableTreeNode In parentNode.Nodes
				SetSubtreeDirty(node)
			Next

			parentNode.IsDirty = True

		End Sub


		Friend Sub Prune(parentNode As PrunableTreeNode, pruneParentNode As Boolean)

			Try
				_pruningInProgress += 1

				Dim nodeCount As Integer = parentNode.Nodes.Count

				If nodeCount > 0 Then

					' Copy the children before recursing, because pruning removes nodes from the
					' collection being walked.
					Dim nodes(nodeCount - 1) As Object
					parentNode.Nodes.CopyTo(nodes, 0)

					For i As Integer = 0 To nodes.Length - 1
						Dim nodeIndex As Integer = parentNode.Nodes.IndexOf(CType(nodes(i), PrunableTreeNode))
						Dim node As PrunableTreeNode = CType(parentNode.Nodes(nodeIndex), PrunableTreeNode)
						Prune(node, True)
					Next

				End If

				parentNode.Nodes.GetEnumerator().Reset()

				If pruneParentNode AndAlso parentNode.Nodes.Count = 0 AndAlso parentNode.IsDirty Then
					parentNode.Prune()
				Else
					parentNode.IsDirty = False
				End If
			Finally
				_pruningInProgress -= 1
			End Try

		End Sub


		Protected _pruningInProgress As Integer = 0


	End Class

End Namespace
