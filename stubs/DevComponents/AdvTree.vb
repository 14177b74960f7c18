' Stand-in for DevComponents.AdvTree.AdvTree and NodeConnector: a tree of Nodes, the Windows Forms
' TreeView, with node styles, a connector line colour, node images and dragging of nodes onto a
' new parent (NodeDragFeedback lets the handler refuse a drop).

Imports DevComponents.DotNetBar

Namespace AdvTree

    Public Class NodeConnector
        Inherits Component

        Private _lineColor As Color = SystemColors.ControlText

        Public Event LineColorChanged As EventHandler

        Public Property LineColor() As Color
            Get
                Return _lineColor
            End Get
            Set(ByVal value As Color)
                _lineColor = value
                RaiseEvent LineColorChanged(Me, EventArgs.Empty)
            End Set
        End Property

    End Class

    Public Class AdvTree
        Inherits TreeView

        Private ReadOnly _backgroundStyle As New ElementStyle()
        Private ReadOnly _styles As New Collection(Of ElementStyle)
        Private WithEvents _nodeStyle As ElementStyle
        Private WithEvents _nodesConnector As NodeConnector
        Private _gridLinesColor As Color = Color.Empty
        Private _licenseKey As String = ""
        Private _dragDropEnabled As Boolean = True
        Private _selectionBox As Boolean = True
        Private ReadOnly _images As New ImageList()

        Public Shadows Event AfterCollapse As AdvTreeNodeEventHandler
        Public Event AfterNodeSelect As AdvTreeNodeEventHandler
        Public Event NodeClick As TreeNodeMouseEventHandler
        Public Event NodeDragFeedback As TreeDragFeedbackEventHandler

        Public Sub New()
            _images.ColorDepth = ColorDepth.Depth32Bit
            ' The image list scales every node image to 16 by 16 pixels, whereas DotNetBar's
            ' AdvTree draws a node's Image at its own size.
            _images.ImageSize = New Size(16, 16)
        End Sub

        Public Shadows ReadOnly Property Nodes() As NodeCollection
            Get
                Return New NodeCollection(MyBase.Nodes)
            End Get
        End Property

        Public Shadows Property SelectedNode() As Node
            Get
                Return TryCast(MyBase.SelectedNode, Node)
            End Get
            Set(ByVal value As Node)
                MyBase.SelectedNode = value
            End Set
        End Property

        Public Shadows Function GetNodeAt(ByVal x As Integer, ByVal y As Integer) As Node
            Return TryCast(MyBase.GetNodeAt(x, y), Node)
        End Function

        ''' <summary>The look of the tree's background; a solid border gives the tree a border.</summary>
        Public ReadOnly Property BackgroundStyle() As ElementStyle
            Get
                Return _backgroundStyle
            End Get
        End Property

        Public ReadOnly Property Styles() As Collection(Of ElementStyle)
            Get
                Return _styles
            End Get
        End Property

        ''' <summary>The default style of the nodes: its font and text colour go to the tree.</summary>
        Public Property NodeStyle() As ElementStyle
            Get
                Return _nodeStyle
            End Get
            Set(ByVal value As ElementStyle)
                _nodeStyle = value
                ApplyNodeStyle()
            End Set
        End Property

        Public Property NodesConnector() As NodeConnector
            Get
                Return _nodesConnector
            End Get
            Set(ByVal value As NodeConnector)
                _nodesConnector = value
                If value IsNot Nothing Then LineColor = value.LineColor
            End Set
        End Property

        ''' <summary>The tree draws no grid lines; the colour is kept.</summary>
        Public Property GridLinesColor() As Color
            Get
                Return _gridLinesColor
            End Get
            Set(ByVal value As Color)
                _gridLinesColor = value
            End Set
        End Property

        ''' <summary>Kept as given; the stand-in needs no key.</summary>
        Public Property LicenseKey() As String
            Get
                Return _licenseKey
            End Get
            Set(ByVal value As String)
                _licenseKey = value
            End Set
        End Property

        ''' <summary>Whether nodes can be dragged onto another parent.</summary>
        Public Property DragDropEnabled() As Boolean
            Get
                Return _dragDropEnabled
            End Get
            Set(ByVal value As Boolean)
                _dragDropEnabled = value
            End Set
        End Property

        ''' <summary>Whether the selection stays marked when the tree loses the focus.</summary>
        Public Property SelectionBox() As Boolean
            Get
                Return _selectionBox
            End Get
            Set(ByVal value As Boolean)
                _selectionBox = value
                ' Here False only stops marking the selection while the tree lacks the focus. In
                ' DotNetBar's AdvTree, SelectionBox False means no selection box is drawn around
                ' the selected node at all.
                HideSelection = Not value
            End Set
        End Property

        Private Sub ApplyNodeStyle() Handles _nodeStyle.StyleChanged
            If _nodeStyle Is Nothing Then Return
            If _nodeStyle.Font IsNot Nothing Then Font = _nodeStyle.Font
            If Not _nodeStyle.TextColor.IsEmpty Then ForeColor = _nodeStyle.TextColor
        End Sub

        Private Sub ConnectorChanged() Handles _nodesConnector.LineColorChanged
            LineColor = _nodesConnector.LineColor
        End Sub

        Protected Overrides Sub OnHandleCreated(ByVal e As EventArgs)
            MyBase.OnHandleCreated(e)
            ' The border is picked only once, when the handle is created, and only as a plain
            ' single line. Later style changes and the border colours and widths are ignored here,
            ' while DotNetBar's AdvTree draws the background style's borders with their own
            ' colours and widths.
            If _backgroundStyle.HasBorder Then BorderStyle = BorderStyle.FixedSingle
        End Sub

#Region "Node images"

        ''' <summary>Shows the images of a node and its children through the tree's image list.</summary>
        Friend Sub ShowNodeImages(ByVal node As Node)
            If node.Image IsNot Nothing Then ShowNodeImage(node)
            For Each child As TreeNode In node.Nodes
                ShowNodeImages(CType(child, Node))
            Next
        End Sub

        Friend Sub ShowNodeImage(ByVal node As Node)
            If ImageList Is Nothing Then
                ' Index 0 stays blank: nodes without an image show nothing.
                _images.Images.Add(New Bitmap(16, 16))
                ImageList = _images
            End If
            If node.Image Is Nothing Then
                node.ImageIndex = 0
                node.SelectedImageIndex = 0
                Return
            End If
            Dim key As String = node.Image.GetHashCode().ToString()
            If Not _images.Images.ContainsKey(key) Then _images.Images.Add(key, node.Image)
            node.ImageKey = key
            node.SelectedImageKey = key
        End Sub

#End Region

#Region "Events"

        Protected Overrides Sub OnAfterCollapse(ByVal e As TreeViewEventArgs)
            MyBase.OnAfterCollapse(e)
            RaiseEvent AfterCollapse(Me, New AdvTreeNodeEventArgs(TryCast(e.Node, Node)))
        End Sub

        Protected Overrides Sub OnAfterSelect(ByVal e As TreeViewEventArgs)
            MyBase.OnAfterSelect(e)
            RaiseEvent AfterNodeSelect(Me, New AdvTreeNodeEventArgs(TryCast(e.Node, Node)))
        End Sub

        Protected Overrides Sub OnNodeMouseClick(ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs)
            MyBase.OnNodeMouseClick(e)
            RaiseEvent NodeClick(Me, New TreeNodeMouseEventArgs(TryCast(e.Node, Node), e.Button, e.Clicks, e.X, e.Y))
        End Sub

#End Region

#Region "Dragging nodes"

        Protected Overrides Sub OnItemDrag(ByVal e As ItemDragEventArgs)
            MyBase.OnItemDrag(e)
            If _dragDropEnabled AndAlso TypeOf e.Item Is Node Then DoDragDrop(e.Item, DragDropEffects.Move)
        End Sub

        ''' <summary>The drop asked for by a drag over the tree: the new parent and the handler's verdict.</summary>
        Private Function Feedback(ByVal drgevent As DragEventArgs) As TreeDragFeedbackEventArgs
            Dim dragged As Node = TryCast(drgevent.Data.GetData(GetType(Node)), Node)
            If dragged Is Nothing OrElse dragged.TreeView IsNot Me Then Return Nothing
            Dim target As Node = GetNodeAt(PointToClient(New Point(drgevent.X, drgevent.Y)).X, PointToClient(New Point(drgevent.X, drgevent.Y)).Y)
            Dim args As New TreeDragFeedbackEventArgs(dragged, target)
            ' A node cannot go under itself or its own children.
            Dim n As TreeNode = target
            While n IsNot Nothing
                If n Is dragged Then
                    args.AllowDrop = False
                    args.Effect = DragDropEffects.None
                    Return args
                End If
                n = n.Parent
            End While
            RaiseEvent NodeDragFeedback(Me, args)
            Return args
        End Function

        Protected Overrides Sub OnDragOver(ByVal drgevent As DragEventArgs)
            MyBase.OnDragOver(drgevent)
            Dim args As TreeDragFeedbackEventArgs = Feedback(drgevent)
            If args Is Nothing Then Return
            drgevent.Effect = If(args.AllowDrop, args.Effect, DragDropEffects.None)
        End Sub

        Protected Overrides Sub OnDragDrop(ByVal drgevent As DragEventArgs)
            MyBase.OnDragDrop(drgevent)
            Dim args As TreeDragFeedbackEventArgs = Feedback(drgevent)
            If args Is Nothing OrElse Not args.AllowDrop OrElse args.Effect = DragDropEffects.None Then Return
            If args.ParentNode Is Nothing Then
                Nodes.Add(args.DragNode)
            Else
                args.ParentNode.Nodes.Add(args.DragNode)
                args.ParentNode.Expand()
            End If
            SelectedNode = args.DragNode
        End Sub

#End Region

    End Class

End Namespace
