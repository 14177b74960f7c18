' Stand-in for the event arguments of DevComponents.AdvTree: AdvTreeNodeEventArgs (a node was
' selected or collapsed), TreeNodeMouseEventArgs (a node was clicked) and TreeDragFeedbackEventArgs
' (a node is dragged over a new parent; the handler may refuse the drop).

Namespace AdvTree

    Public Delegate Sub AdvTreeNodeEventHandler(ByVal sender As Object, ByVal e As AdvTreeNodeEventArgs)
    Public Delegate Sub TreeNodeMouseEventHandler(ByVal sender As Object, ByVal e As TreeNodeMouseEventArgs)
    Public Delegate Sub TreeDragFeedbackEventHandler(ByVal sender As Object, ByVal e As TreeDragFeedbackEventArgs)

    Public Class AdvTreeNodeEventArgs
        Inherits EventArgs

        Private ReadOnly _node As Node

        Public Sub New(ByVal node As Node)
            _node = node
        End Sub

        Public ReadOnly Property Node() As Node
            Get
                Return _node
            End Get
        End Property

    End Class

    Public Class TreeNodeMouseEventArgs
        Inherits MouseEventArgs

        Private ReadOnly _node As Node

        Public Sub New(ByVal node As Node, ByVal button As MouseButtons, ByVal clicks As Integer, ByVal x As Integer, ByVal y As Integer)
            MyBase.New(button, clicks, x, y, 0)
            _node = node
        End Sub

        Public ReadOnly Property Node() As Node
            Get
                Return _node
            End Get
        End Property

    End Class

    Public Class TreeDragFeedbackEventArgs
        Inherits EventArgs

        Private ReadOnly _dragNode As Node
        Private ReadOnly _parentNode As Node
        Private _effect As DragDropEffects = DragDropEffects.Move
        Private _allowDrop As Boolean = True

        Public Sub New(ByVal dragNode As Node, ByVal parentNode As Node)
            _dragNode = dragNode
            _parentNode = parentNode
        End Sub

        Public ReadOnly Property DragNode() As Node
            Get
                Return _dragNode
            End Get
        End Property

        ''' <summary>The node the dragged node would become a child of (Nothing: top level).</summary>
        Public ReadOnly Property ParentNode() As Node
            Get
                Return _parentNode
            End Get
        End Property

        Public Property Effect() As DragDropEffects
            Get
                Return _effect
            End Get
            Set(ByVal value As DragDropEffects)
                _effect = value
            End Set
        End Property

        Public Property AllowDrop() As Boolean
            Get
                Return _allowDrop
            End Get
            Set(ByVal value As Boolean)
                _allowDrop = value
            End Set
        End Property

    End Class

End Namespace
