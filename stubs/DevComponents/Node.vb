' Stand-in for DevComponents.AdvTree.Node and NodeCollection: a tree node, a Windows Forms
' TreeNode whose children, parent and copies are Nodes. Adding a node that sits elsewhere moves it.

Imports DevComponents.DotNetBar

Namespace AdvTree

    Public Class Node
        Inherits TreeNode

        Private _style As ElementStyle
        Private _image As Image
        Private _visible As Boolean = True

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal text As String)
            MyBase.New(text)
        End Sub

        Public Shadows ReadOnly Property Nodes() As NodeCollection
            Get
                Return New NodeCollection(MyBase.Nodes)
            End Get
        End Property

        Public Shadows ReadOnly Property Parent() As Node
            Get
                Return TryCast(MyBase.Parent, Node)
            End Get
        End Property

        Public ReadOnly Property HasChildNodes() As Boolean
            Get
                Return MyBase.Nodes.Count > 0
            End Get
        End Property

        Public Property Tooltip() As String
            Get
                Return ToolTipText
            End Get
            Set(ByVal value As String)
                ToolTipText = value
            End Set
        End Property

        ''' <summary>The node's style: its font and text colour go to NodeFont and ForeColor.</summary>
        Public Property Style() As ElementStyle
            Get
                Return _style
            End Get
            Set(ByVal value As ElementStyle)
                _style = value
                If value Is Nothing Then Return
                If value.Font IsNot Nothing Then NodeFont = value.Font
                If Not value.TextColor.IsEmpty Then ForeColor = value.TextColor
            End Set
        End Property

        ''' <summary>The image drawn before the text (through the tree's image list).</summary>
        Public Property Image() As Image
            Get
                Return _image
            End Get
            Set(ByVal value As Image)
                _image = value
                Dim tree As AdvTree = TryCast(TreeView, AdvTree)
                If tree IsNot Nothing Then tree.ShowNodeImage(Me)
            End Set
        End Property

        ''' <summary>
        ''' Visible is only stored here and the node stays shown in the tree, unlike DotNetBar's
        ''' AdvTree, which hides a node whose Visible is False.
        ''' </summary>
        Public Property Visible() As Boolean
            Get
                Return _visible
            End Get
            Set(ByVal value As Boolean)
                _visible = value
            End Set
        End Property

        ''' <summary>A copy of the node and all its children, in no tree.</summary>
        Public Function DeepCopy() As Node
            Dim copy As Node = CType(Activator.CreateInstance(Me.GetType()), Node)
            copy.Text = Text
            copy.Name = Name
            copy.Tag = Tag
            copy.ToolTipText = ToolTipText
            copy.ForeColor = ForeColor
            copy.NodeFont = NodeFont
            copy._style = _style
            copy._image = _image
            copy._visible = _visible
            For Each child As TreeNode In MyBase.Nodes
                Dim childNode As Node = TryCast(child, Node)
                If childNode IsNot Nothing Then copy.Nodes.Add(childNode.DeepCopy())
            Next
            Return copy
        End Function

        Public Overrides Function ToString() As String
            Return Text
        End Function

    End Class

    Public Class NodeCollection
        Implements IEnumerable

        Private ReadOnly _inner As TreeNodeCollection

        Friend Sub New(ByVal inner As TreeNodeCollection)
            _inner = inner
        End Sub

        Private Shared Sub Detach(ByVal node As Node)
            If node.Parent IsNot Nothing OrElse node.TreeView IsNot Nothing Then node.Remove()
        End Sub

        Public Function Add(ByVal node As Node) As Integer
            Detach(node)
            Dim index As Integer = _inner.Add(node)
            Dim tree As AdvTree = TryCast(node.TreeView, AdvTree)
            If tree IsNot Nothing Then tree.ShowNodeImages(node)
            Return index
        End Function

        Public Sub Insert(ByVal index As Integer, ByVal node As Node)
            Detach(node)
            _inner.Insert(Math.Min(index, _inner.Count), node)
            Dim tree As AdvTree = TryCast(node.TreeView, AdvTree)
            If tree IsNot Nothing Then tree.ShowNodeImages(node)
        End Sub

        Public Sub RemoveAt(ByVal index As Integer)
            _inner.RemoveAt(index)
        End Sub

        Public Sub Clear()
            _inner.Clear()
        End Sub

        Public ReadOnly Property Count() As Integer
            Get
                Return _inner.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As Node
            Get
                Return CType(_inner(index), Node)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _inner.GetEnumerator()
        End Function

    End Class

End Namespace
