' Stand-in for ComponentFactory.Krypton.Toolkit.KryptonBreadCrumb and KryptonBreadCrumbItem: a
' bread crumb bar over a tree of items, on a Windows Forms ToolStrip. It shows the path from the
' root item to the selected item, one split button per item; clicking a button selects its item
' and its drop-down (DropDownNavigation) lists the item's children to select from.

Public Class KryptonBreadCrumbItem

    Private _shortText As String
    Private ReadOnly _items As KryptonBreadCrumbItemCollection
    Friend Parent As KryptonBreadCrumbItem

    Public Sub New()
        Me.New("")
    End Sub

    Public Sub New(ByVal shortText As String)
        _shortText = shortText
        _items = New KryptonBreadCrumbItemCollection(Me)
    End Sub

    Public Property ShortText() As String
        Get
            Return _shortText
        End Get
        Set(ByVal value As String)
            _shortText = value
        End Set
    End Property

    Public Function GetShortText() As String
        Return _shortText
    End Function

    Public ReadOnly Property Items() As KryptonBreadCrumbItemCollection
        Get
            Return _items
        End Get
    End Property

End Class

Public Class KryptonBreadCrumbItemCollection
    Inherits Collection(Of KryptonBreadCrumbItem)

    Private ReadOnly _owner As KryptonBreadCrumbItem

    Friend Sub New(ByVal owner As KryptonBreadCrumbItem)
        _owner = owner
    End Sub

    Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As KryptonBreadCrumbItem)
        MyBase.InsertItem(index, item)
        item.Parent = _owner
    End Sub

    Protected Overrides Sub SetItem(ByVal index As Integer, ByVal item As KryptonBreadCrumbItem)
        Me(index).Parent = Nothing
        MyBase.SetItem(index, item)
        item.Parent = _owner
    End Sub

    Protected Overrides Sub RemoveItem(ByVal index As Integer)
        Me(index).Parent = Nothing
        MyBase.RemoveItem(index)
    End Sub

    Protected Overrides Sub ClearItems()
        For Each item As KryptonBreadCrumbItem In Me
            item.Parent = Nothing
        Next
        MyBase.ClearItems()
    End Sub

End Class

Public Class KryptonBreadCrumb
    Inherits ToolStrip

    Private ReadOnly _rootItem As New KryptonBreadCrumbItem()
    Private _selectedItem As KryptonBreadCrumbItem
    Private _dropDownNavigation As Boolean = True

    Public Event SelectedItemChanged As EventHandler

    Public Sub New()
        MyBase.New()
        Dock = DockStyle.None
        GripStyle = ToolStripGripStyle.Hidden
        _selectedItem = _rootItem
        ShowPath()
    End Sub

    Public ReadOnly Property RootItem() As KryptonBreadCrumbItem
        Get
            Return _rootItem
        End Get
    End Property

    Public Property SelectedItem() As KryptonBreadCrumbItem
        Get
            Return _selectedItem
        End Get
        Set(ByVal value As KryptonBreadCrumbItem)
            Dim item As KryptonBreadCrumbItem = If(value, _rootItem)
            Dim changed As Boolean = item IsNot _selectedItem
            _selectedItem = item
            ShowPath()
            If changed Then RaiseEvent SelectedItemChanged(Me, EventArgs.Empty)
        End Set
    End Property

    ''' <summary>Whether each crumb offers its children in a drop-down.</summary>
    Public Property DropDownNavigation() As Boolean
        Get
            Return _dropDownNavigation
        End Get
        Set(ByVal value As Boolean)
            _dropDownNavigation = value
            ShowPath()
        End Set
    End Property

    ' Look settings kept as given.
    Public Property CrumbButtonStyle As ButtonStyle
    ''' <summary>
    ''' These three change nothing in this stub. The ToolStrip paints with its own renderer, while
    ''' Krypton draws the crumbs and background in these styles from the chosen palette.
    ''' </summary>
    Public Property ControlBackStyle As PaletteBackStyle
    Public Property PaletteMode As PaletteMode

    ''' <summary>One button per item from the root to the selected item.</summary>
    Private Sub ShowPath()
        Dim path As New List(Of KryptonBreadCrumbItem)
        Dim item As KryptonBreadCrumbItem = _selectedItem
        While item IsNot Nothing
            path.Insert(0, item)
            item = item.Parent
        End While
        SuspendLayout()
        Items.Clear()
        For Each crumb As KryptonBreadCrumbItem In path
            Dim target As KryptonBreadCrumbItem = crumb
            Dim button As New ToolStripSplitButton(crumb.ShortText)
            button.DropDownButtonWidth = If(_dropDownNavigation, 11, 0)
            AddHandler button.ButtonClick, Sub(sender, e) SelectedItem = target
            AddHandler button.DropDownOpening, Sub(sender, e) FillDropDown(button, target)
            button.DropDownItems.Add(New ToolStripMenuItem())
            Items.Add(button)
        Next
        ResumeLayout()
    End Sub

    Private Sub FillDropDown(ByVal button As ToolStripSplitButton, ByVal parent As KryptonBreadCrumbItem)
        button.DropDownItems.Clear()
        For Each child As KryptonBreadCrumbItem In parent.Items
            Dim target As KryptonBreadCrumbItem = child
            button.DropDownItems.Add(child.ShortText, Nothing, Sub(sender, e) SelectedItem = target)
        Next
    End Sub

End Class
