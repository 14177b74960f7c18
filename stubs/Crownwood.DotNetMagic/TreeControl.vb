' Stand-in for Crownwood.DotNetMagic.Controls.TreeControl, Node, NodeCollection, NodeEventArgs and
' the tree enums: a tree of Nodes on the Windows Forms TreeView, with node tool tips, a border
' and line setting, and AfterSelect giving the tree and the selected Node.

Namespace Controls

    Public Enum TreeBorderStyle
        None
        Solid
        Theme
    End Enum

    Public Enum Indicators
        None
        AtGroup
    End Enum

    Public Enum LineBoxVisibility
        Nowhere
        Everywhere
        OnlyAtRoot
        OnlyBelowRoot
    End Enum

    Public Enum ScrollVisibility
        Never
        WhenNeeded
        Always
    End Enum

    Public Delegate Sub NodeEventHandler(ByVal tc As TreeControl, ByVal e As NodeEventArgs)

    Public Class NodeEventArgs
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

    Public Class Node
        Inherits TreeNode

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

        Public Property Tooltip() As String
            Get
                Return ToolTipText
            End Get
            Set(ByVal value As String)
                ToolTipText = value
            End Set
        End Property

    End Class

    Public Class NodeCollection
        Implements IEnumerable

        Private ReadOnly _inner As TreeNodeCollection

        Friend Sub New(ByVal inner As TreeNodeCollection)
            _inner = inner
        End Sub

        Public Function Add(ByVal node As Node) As Integer
            Return _inner.Add(node)
        End Function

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

    Public Class TreeControl
        Inherits TreeView

        Private _lineVisibility As LineBoxVisibility = LineBoxVisibility.Everywhere
        Private _verticalScrollbar As ScrollVisibility = ScrollVisibility.WhenNeeded
        Private _selectedBackColor As Color = SystemColors.Highlight
        Private _selectedNoFocusBackColor As Color = SystemColors.Control

        Public Shadows Event AfterSelect As NodeEventHandler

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

        ''' <summary>
        ''' In this stub, Theme becomes a plain single-line border and reads back as Solid, unlike
        ''' DotNetMagic, which draws a themed border for it.
        ''' </summary>
        Public Shadows Property BorderStyle() As TreeBorderStyle
            Get
                Return If(MyBase.BorderStyle = System.Windows.Forms.BorderStyle.None, TreeBorderStyle.None, TreeBorderStyle.Solid)
            End Get
            Set(ByVal value As TreeBorderStyle)
                MyBase.BorderStyle = If(value = TreeBorderStyle.None, System.Windows.Forms.BorderStyle.None, System.Windows.Forms.BorderStyle.FixedSingle)
            End Set
        End Property

        ''' <summary>Where the lines and boxes between nodes are drawn.</summary>
        Public Property LineVisibility() As LineBoxVisibility
            Get
                Return _lineVisibility
            End Get
            Set(ByVal value As LineBoxVisibility)
                _lineVisibility = value
                ShowLines = value <> LineBoxVisibility.Nowhere
                ShowRootLines = value = LineBoxVisibility.Everywhere OrElse value = LineBoxVisibility.OnlyAtRoot
            End Set
        End Property

        Public Property VerticalScrollbar() As ScrollVisibility
            Get
                Return _verticalScrollbar
            End Get
            Set(ByVal value As ScrollVisibility)
                _verticalScrollbar = value
                ' In this stub, Always only turns scrolling on, so the vertical scroll bar still
                ' appears only when needed, unlike DotNetMagic, which shows it at all times.
                Scrollable = value <> ScrollVisibility.Never
            End Set
        End Property

        ''' <summary>Whether node labels can be edited in place.</summary>
        Public Property AutoEdit() As Boolean
            Get
                Return LabelEdit
            End Get
            Set(ByVal value As Boolean)
                LabelEdit = value
            End Set
        End Property

        Public Property Tooltips() As Boolean
            Get
                Return ShowNodeToolTips
            End Get
            Set(ByVal value As Boolean)
                ShowNodeToolTips = value
            End Set
        End Property

        ' Drawing settings the Windows Forms tree has no place for; they are kept as given.
        Public Property Indicators As Indicators
        Public Property LineWidth As Integer = 1

        ''' <summary>
        ''' The selection colours are only stored in this stub, and the Windows Forms tree paints
        ''' the selected node in its own colours, unlike DotNetMagic, which draws selection with
        ''' these.
        ''' </summary>
        Public Property SelectedBackColor() As Color
            Get
                Return _selectedBackColor
            End Get
            Set(ByVal value As Color)
                _selectedBackColor = value
            End Set
        End Property

        Public Property SelectedNoFocusBackColor() As Color
            Get
                Return _selectedNoFocusBackColor
            End Get
            Set(ByVal value As Color)
                _selectedNoFocusBackColor = value
            End Set
        End Property

        Protected Overrides Sub OnAfterSelect(ByVal e As TreeViewEventArgs)
            MyBase.OnAfterSelect(e)
            RaiseEvent AfterSelect(Me, New NodeEventArgs(TryCast(e.Node, Node)))
        End Sub

    End Class

End Namespace
