' Orders TreeNode objects by their Text using Visual Basic's string comparison operators. Both
' arguments are cast to TreeNode, so any other object fails the cast.
Namespace DesignerUI
Class NodeComparer
    Implements IComparer

    Friend Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
        Dim TreeNode1 As TreeNode
        Dim TreeNode2 As TreeNode
        TreeNode1 = CType(x, TreeNode)
        TreeNode2 = CType(y, TreeNode)

        If TreeNode1.Text < TreeNode2.Text Then
            Return -1
        ElseIf TreeNode1.Text > TreeNode2.Text Then
            Return 1
        Else
            Return 0
        End If
    End Function 'Compare
End Class 'NodeComparer
End Namespace
