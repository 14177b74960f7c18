' Stand-in for Genghis.Windows.Forms.CustomStateTreeView: a TreeView whose node state images
' (check states) come from an image list of the caller's, handed on to TreeView.StateImageList;
' a node's check state is the index of its state image.

Namespace Windows.Forms

    Public Class CustomStateTreeView
        Inherits TreeView

        Public Property CheckStateImageList() As ImageList
            Get
                Return StateImageList
            End Get
            Set(ByVal value As ImageList)
                StateImageList = value
            End Set
        End Property

        Public Sub SetCheckState(ByVal node As TreeNode, ByVal state As Integer)
            node.StateImageIndex = state
        End Sub

    End Class

End Namespace
