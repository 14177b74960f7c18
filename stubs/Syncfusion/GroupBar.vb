' Stand-in for Syncfusion.Windows.Forms.Tools.GroupBar, GroupBarItem and TextAlignment: a bar of
' stacked group headers. The headers up to the selected one sit at the top, the rest at the
' bottom, and the selected item's client control fills the space between; clicking a header
' selects its item. Headers are drawn by the bar, so clearing its Controls leaves them alone.

Namespace Windows.Forms.Tools

    Public Enum TextAlignment
        Left
        Center
        Right
    End Enum

    Public Class GroupBarItem
        Inherits Component

        Private _text As String = ""
        Private _client As Control
        Private _foreColor As Color = SystemColors.ControlText
        Private _backColor As Color = Color.Empty
        Private _tag As Object
        Friend Bar As GroupBar

        Public Property Text() As String
            Get
                Return _text
            End Get
            Set(ByVal value As String)
                _text = value
                Changed()
            End Set
        End Property

        ''' <summary>The control shown when the item is selected.</summary>
        Public Property Client() As Control
            Get
                Return _client
            End Get
            Set(ByVal value As Control)
                _client = value
                Changed()
            End Set
        End Property

        Public Property ForeColor() As Color
            Get
                Return _foreColor
            End Get
            Set(ByVal value As Color)
                _foreColor = value
                Changed()
            End Set
        End Property

        Public Property BackColor() As Color
            Get
                Return _backColor
            End Get
            Set(ByVal value As Color)
                _backColor = value
                Changed()
            End Set
        End Property

        Public Property Tag() As Object
            Get
                Return _tag
            End Get
            Set(ByVal value As Object)
                _tag = value
            End Set
        End Property

        Private Sub Changed()
            If Bar IsNot Nothing Then Bar.PerformLayout()
        End Sub

    End Class

    Public Class GroupBarItemCollection
        Inherits Collection(Of GroupBarItem)

        Private ReadOnly _bar As GroupBar

        Friend Sub New(ByVal bar As GroupBar)
            _bar = bar
        End Sub

        Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As GroupBarItem)
            MyBase.InsertItem(index, item)
            item.Bar = _bar
            _bar.ItemsChanged()
        End Sub

        Protected Overrides Sub SetItem(ByVal index As Integer, ByVal item As GroupBarItem)
            Me(index).Bar = Nothing
            MyBase.SetItem(index, item)
            item.Bar = _bar
            _bar.ItemsChanged()
        End Sub

        Protected Overrides Sub RemoveItem(ByVal index As Integer)
            Me(index).Bar = Nothing
            MyBase.RemoveItem(index)
            _bar.ItemsChanged()
        End Sub

        Protected Overrides Sub ClearItems()
            For Each item As GroupBarItem In Me
                item.Bar = Nothing
            Next
            MyBase.ClearItems()
            _bar.ItemsChanged()
        End Sub

    End Class

    Public Class GroupBar
        Inherits Panel

        Private ReadOnly _items As GroupBarItemCollection
        Private _selectedItem As Integer = -1
        Private _headerBackColor As Color = SystemColors.Control
        Private _borderColor As Color = SystemColors.ControlDark
        Private _textAlign As TextAlignment = TextAlignment.Center
        Private _beforeTouchSize As Size
        Private _popupClientSize As Size
        Private _indexOnVisibleItems As Boolean
        Private _animatedSelection As Boolean

        Public Sub New()
            _items = New GroupBarItemCollection(Me)
            SetStyle(ControlStyles.ResizeRedraw Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.AllPaintingInWmPaint, True)
        End Sub

        Public ReadOnly Property GroupBarItems() As GroupBarItemCollection
            Get
                Return _items
            End Get
        End Property

        ''' <summary>Index of the selected item, -1 when there is none.</summary>
        Public Property SelectedItem() As Integer
            Get
                Return _selectedItem
            End Get
            Set(ByVal value As Integer)
                If value < -1 OrElse value >= _items.Count Then Throw New ArgumentOutOfRangeException("value")
                _selectedItem = value
                PerformLayout()
                Invalidate()
            End Set
        End Property

        Public Property HeaderBackColor() As Color
            Get
                Return _headerBackColor
            End Get
            Set(ByVal value As Color)
                _headerBackColor = value
                Invalidate()
            End Set
        End Property

        Public Property BorderColor() As Color
            Get
                Return _borderColor
            End Get
            Set(ByVal value As Color)
                _borderColor = value
                Invalidate()
            End Set
        End Property

        Public Property TextAlign() As TextAlignment
            Get
                Return _textAlign
            End Get
            Set(ByVal value As TextAlignment)
                _textAlign = value
                Invalidate()
            End Set
        End Property

        Public Property BeforeTouchSize() As Size
            Get
                Return _beforeTouchSize
            End Get
            Set(ByVal value As Size)
                _beforeTouchSize = value
            End Set
        End Property

        Public Property PopupClientSize() As Size
            Get
                Return _popupClientSize
            End Get
            Set(ByVal value As Size)
                _popupClientSize = value
            End Set
        End Property

        ''' <summary>
        ''' Only stored here: SelectedItem always counts every item, whereas in Syncfusion's
        ''' GroupBar this flag makes the index count only visible items.
        ''' </summary>
        Public Property IndexOnVisibleItems() As Boolean
            Get
                Return _indexOnVisibleItems
            End Get
            Set(ByVal value As Boolean)
                _indexOnVisibleItems = value
            End Set
        End Property

        ''' <summary>
        ''' Only stored here: selection switches at once, without the sliding animation Syncfusion's
        ''' GroupBar plays when this is True.
        ''' </summary>
        Public Property AnimatedSelection() As Boolean
            Get
                Return _animatedSelection
            End Get
            Set(ByVal value As Boolean)
                _animatedSelection = value
            End Set
        End Property

        Friend Sub ItemsChanged()
            If _selectedItem >= _items.Count Then _selectedItem = _items.Count - 1
            If _selectedItem < 0 AndAlso _items.Count > 0 Then _selectedItem = 0
            PerformLayout()
            Invalidate()
        End Sub

        Private ReadOnly Property HeaderHeight() As Integer
            Get
                Return Font.Height + 10
            End Get
        End Property

        ''' <summary>Bounds of item i's header: items up to the selected one at the top, the rest at the bottom.</summary>
        Private Function HeaderBounds(ByVal i As Integer) As Rectangle
            Dim area As Rectangle = ClientRectangle
            If i <= _selectedItem Then Return New Rectangle(area.X, area.Y + i * HeaderHeight, area.Width, HeaderHeight)
            Return New Rectangle(area.X, area.Bottom - (_items.Count - i) * HeaderHeight, area.Width, HeaderHeight)
        End Function

        Protected Overrides Sub OnLayout(ByVal levent As LayoutEventArgs)
            MyBase.OnLayout(levent)
            For i As Integer = 0 To _items.Count - 1
                Dim client As Control = _items(i).Client
                If client Is Nothing Then Continue For
                If i = _selectedItem Then
                    If client.Parent IsNot Me Then Controls.Add(client)
                    client.Dock = DockStyle.None
                    Dim top As Integer = HeaderBounds(i).Bottom
                    Dim bottom As Integer = ClientRectangle.Bottom - (_items.Count - 1 - i) * HeaderHeight
                    client.SetBounds(0, top, ClientRectangle.Width, Math.Max(0, bottom - top))
                    client.Visible = True
                Else
                    client.Visible = False
                End If
            Next
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim format As TextFormatFlags = TextFormatFlags.VerticalCenter Or TextFormatFlags.SingleLine Or TextFormatFlags.EndEllipsis
            Select Case _textAlign
                Case TextAlignment.Left : format = format Or TextFormatFlags.Left
                Case TextAlignment.Right : format = format Or TextFormatFlags.Right
                Case Else : format = format Or TextFormatFlags.HorizontalCenter
            End Select
            For i As Integer = 0 To _items.Count - 1
                Dim item As GroupBarItem = _items(i)
                Dim r As Rectangle = HeaderBounds(i)
                Using b As New SolidBrush(If(item.BackColor.IsEmpty, _headerBackColor, item.BackColor))
                    e.Graphics.FillRectangle(b, r)
                End Using
                Using p As New Pen(_borderColor)
                    e.Graphics.DrawRectangle(p, r.X, r.Y, r.Width - 1, r.Height - 1)
                End Using
                Dim textFont As Font = If(i = _selectedItem, New Font(Font, FontStyle.Bold), Font)
                TextRenderer.DrawText(e.Graphics, item.Text, textFont, Rectangle.Inflate(r, -4, 0), item.ForeColor, format)
            Next
        End Sub

        Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            If e.Button <> MouseButtons.Left Then Return
            For i As Integer = 0 To _items.Count - 1
                If HeaderBounds(i).Contains(e.Location) Then
                    If i <> _selectedItem Then SelectedItem = i
                    Return
                End If
            Next
        End Sub

    End Class

End Namespace
