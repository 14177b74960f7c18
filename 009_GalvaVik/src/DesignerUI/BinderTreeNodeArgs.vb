' Event arguments carrying one BinderTreeNode, fixed at construction and exposed read-only through
' Node.
Namespace DesignerUI
Class BinderTreeNodeArgs 
    Inherits EventArgs

    Friend ReadOnly Property Node() As BinderTreeNode
        Get
            Return _node
        End Get
    End Property

    Friend Sub New(ByVal btNode As BinderTreeNode)
        _node = btNode
    End Sub

    Private _node As BinderTreeNode

End Class
End Namespace
