' Stand-in for Crownwood.DotNetMagic.Controls.TabControl, TabPage, TabPageCollection and the tab
' enums: tabs on the Windows Forms TabControl. The control draws its own tab headers in the pages'
' colours (bold for the selected page if asked), can hide the headers (HideTabsMode), puts the
' headers at the top or bottom (PositionTop), raises SelectionChanging and SelectionChanged with
' the old and new page, and gives the new page's StartFocus control the focus.

Imports Crownwood.DotNetMagic.Common

Namespace Controls

    Public Enum HideTabsModes
        ShowAlways
        HideAlways
        HideUsingLogic
        HideWithoutMouse
    End Enum

    Public Enum VisualAppearance
        MultiDocument
        MultiForm
        MultiBox
    End Enum

    Public Delegate Sub SelectionChangeHandler(ByVal sender As TabControl, ByVal oldPage As TabPage, ByVal newPage As TabPage)

    Public Class TabPage
        Inherits System.Windows.Forms.TabPage

        Private _selectBackColor As Color = Color.Empty
        Private _inactiveBackColor As Color = Color.Empty
        Private _selectTextColor As Color = Color.Empty
        Private _inactiveTextColor As Color = Color.Empty
        Private _selectTextBackColor As Color = Color.Empty
        Private _inactiveTextBackColor As Color = Color.Empty
        Private _startFocus As Control
        Private _icon As Icon
        Private _image As Image
        Private _imageList As ImageList

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal title As String)
            MyBase.New(title)
        End Sub

        Private ReadOnly Property Owner() As TabControl
            Get
                Return TryCast(Parent, TabControl)
            End Get
        End Property

        Private Sub Redraw()
            If Owner IsNot Nothing Then Owner.Invalidate()
        End Sub

        ''' <summary>The text of the tab.</summary>
        Public Property Title() As String
            Get
                Return Text
            End Get
            Set(ByVal value As String)
                Text = value
            End Set
        End Property

        Public Property ToolTip() As String
            Get
                Return ToolTipText
            End Get
            Set(ByVal value As String)
                ToolTipText = value
            End Set
        End Property

        ''' <summary>Whether this is the selected page of its tab control; True selects it.</summary>
        Public Property Selected() As Boolean
            Get
                Return Owner IsNot Nothing AndAlso Owner.SelectedTab Is Me
            End Get
            Set(ByVal value As Boolean)
                If value AndAlso Owner IsNot Nothing Then Owner.SelectedTab = Me
            End Set
        End Property

        ''' <summary>The control that gets the focus when the page is selected.</summary>
        Public Property StartFocus() As Control
            Get
                Return _startFocus
            End Get
            Set(ByVal value As Control)
                _startFocus = value
            End Set
        End Property

        Public Property Icon() As Icon
            Get
                Return _icon
            End Get
            Set(ByVal value As Icon)
                _icon = value
                Redraw()
            End Set
        End Property

        Public Property Image() As Image
            Get
                Return _image
            End Get
            Set(ByVal value As Image)
                _image = value
                Redraw()
            End Set
        End Property

        ''' <summary>Images for the tab's ImageIndex (else the tab control's ImageList).</summary>
        Public Property ImageList() As ImageList
            Get
                Return _imageList
            End Get
            Set(ByVal value As ImageList)
                _imageList = value
                Redraw()
            End Set
        End Property

        ''' <summary>Background of the tab while the page is selected.</summary>
        Public Property SelectBackColor() As Color
            Get
                Return _selectBackColor
            End Get
            Set(ByVal value As Color)
                _selectBackColor = value
                Redraw()
            End Set
        End Property

        Public Property InactiveBackColor() As Color
            Get
                Return _inactiveBackColor
            End Get
            Set(ByVal value As Color)
                _inactiveBackColor = value
                Redraw()
            End Set
        End Property

        ''' <summary>Text colour of the tab while the page is selected.</summary>
        Public Property SelectTextColor() As Color
            Get
                Return _selectTextColor
            End Get
            Set(ByVal value As Color)
                _selectTextColor = value
                Redraw()
            End Set
        End Property

        Public Property InactiveTextColor() As Color
            Get
                Return _inactiveTextColor
            End Get
            Set(ByVal value As Color)
                _inactiveTextColor = value
                Redraw()
            End Set
        End Property

        ''' <summary>Background of the tab text while the page is selected.</summary>
        Public Property SelectTextBackColor() As Color
            Get
                Return _selectTextBackColor
            End Get
            Set(ByVal value As Color)
                _selectTextBackColor = value
                Redraw()
            End Set
        End Property

        Public Property InactiveTextBackColor() As Color
            Get
                Return _inactiveTextBackColor
            End Get
            Set(ByVal value As Color)
                _inactiveTextBackColor = value
                Redraw()
            End Set
        End Property

    End Class

    ''' <summary>The pages of a TabControl, as DotNetMagic TabPages.</summary>
    Public Class TabPageCollection
        Implements IEnumerable

        Private ReadOnly _owner As TabControl

        Friend Sub New(ByVal owner As TabControl)
            _owner = owner
        End Sub

        Private ReadOnly Property Inner() As System.Windows.Forms.TabControl.TabPageCollection
            Get
                Return _owner.BasePages
            End Get
        End Property

        Public Function Add(ByVal page As TabPage) As TabPage
            Inner.Add(page)
            _owner.UpdateHeaders()
            Return page
        End Function

        Public Sub AddRange(ByVal pages As TabPage())
            For Each page As TabPage In pages
                Inner.Add(page)
            Next
            _owner.UpdateHeaders()
        End Sub

        Public Sub Insert(ByVal index As Integer, ByVal page As TabPage)
            Inner.Insert(index, page)
            _owner.UpdateHeaders()
        End Sub

        Public Sub Remove(ByVal page As TabPage)
            Inner.Remove(page)
            _owner.UpdateHeaders()
        End Sub

        Public Sub Clear()
            Inner.Clear()
            _owner.UpdateHeaders()
        End Sub

        Public Function Contains(ByVal page As TabPage) As Boolean
            Return Inner.Contains(page)
        End Function

        Public Function IndexOf(ByVal page As TabPage) As Integer
            Return Inner.IndexOf(page)
        End Function

        Public ReadOnly Property Count() As Integer
            Get
                Return Inner.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As TabPage
            Get
                Return CType(Inner(index), TabPage)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Inner.GetEnumerator()
        End Function

    End Class

    Public Class TabControl
        Inherits System.Windows.Forms.TabControl

        Private ReadOnly _pages As TabPageCollection
        Private _lastSelected As TabPage
        Private _style As VisualStyle = VisualStyle.IDE
        Private _appearance As VisualAppearance = VisualAppearance.MultiForm
        Private _hideTabsMode As HideTabsModes = HideTabsModes.ShowAlways
        Private _boldSelectedPage As Boolean
        Private _positionTop As Boolean = True
        Private _normalItemSize As Size
        Private _autoScroll As Boolean
        Private _headersHidden As Boolean

        Public Event SelectionChanging As SelectionChangeHandler
        Public Event SelectionChanged As SelectionChangeHandler

        Public Sub New()
            _pages = New TabPageCollection(Me)
            DrawMode = TabDrawMode.OwnerDrawFixed
            _normalItemSize = ItemSize
        End Sub

        Friend ReadOnly Property BasePages() As System.Windows.Forms.TabControl.TabPageCollection
            Get
                Return MyBase.TabPages
            End Get
        End Property

        Public Shadows ReadOnly Property TabPages() As TabPageCollection
            Get
                Return _pages
            End Get
        End Property

        Public Shadows Property SelectedTab() As TabPage
            Get
                Return TryCast(MyBase.SelectedTab, TabPage)
            End Get
            Set(ByVal value As TabPage)
                MyBase.SelectedTab = value
            End Set
        End Property

        ''' <summary>
        ''' Style is only stored here, and OnDrawItem paints the same headers whatever it holds,
        ''' unlike DotNetMagic, where each VisualStyle gives the tabs its own look.
        ''' </summary>
        Public Property Style() As VisualStyle
            Get
                Return _style
            End Get
            Set(ByVal value As VisualStyle)
                _style = value
            End Set
        End Property

        ''' <summary>
        ''' Appearance is only stored in this stub and never changes how the headers are drawn,
        ''' unlike DotNetMagic, where MultiDocument, MultiForm and MultiBox each draw the tabs
        ''' differently.
        ''' </summary>
        Public Shadows Property Appearance() As VisualAppearance
            Get
                Return _appearance
            End Get
            Set(ByVal value As VisualAppearance)
                _appearance = value
            End Set
        End Property

        Public Property HideTabsMode() As HideTabsModes
            Get
                Return _hideTabsMode
            End Get
            Set(ByVal value As HideTabsModes)
                _hideTabsMode = value
                UpdateHeaders()
            End Set
        End Property

        Public Property BoldSelectedPage() As Boolean
            Get
                Return _boldSelectedPage
            End Get
            Set(ByVal value As Boolean)
                _boldSelectedPage = value
                Invalidate()
            End Set
        End Property

        ''' <summary>Tab headers at the top (True) or at the bottom.</summary>
        Public Property PositionTop() As Boolean
            Get
                Return _positionTop
            End Get
            Set(ByVal value As Boolean)
                _positionTop = value
                Alignment = If(value, TabAlignment.Top, TabAlignment.Bottom)
            End Set
        End Property

        ''' <summary>Tool tips of the tabs (TabPage.ToolTip).</summary>
        Public Property ToolTips() As Boolean
            Get
                Return ShowToolTips
            End Get
            Set(ByVal value As Boolean)
                ShowToolTips = value
            End Set
        End Property

        ''' <summary>Tool tips for tab texts; the same tool tips as ToolTips.</summary>
        Public Property TextTips() As Boolean
            Get
                Return ShowToolTips
            End Get
            Set(ByVal value As Boolean)
                ShowToolTips = value
            End Set
        End Property

        ' Look-and-feel settings of the drawn tabs that the Windows Forms control has no place for;
        ' they are kept as given.
        Public Property OfficeDockSides As Boolean
        Public Property AllowDragReorder As Boolean
        Public Property ShowDropSelect As Boolean = True
        Public Property ShowClose As Boolean = True
        Public Property InsetPlain As Boolean
        Public Property InsetBorderPagesOnly As Boolean
        Public Property IDEPixelArea As Boolean

        ''' <summary>Whether the pages scroll to show controls beyond their edges.</summary>
        Public Property AutoScroll() As Boolean
            Get
                Return _autoScroll
            End Get
            Set(ByVal value As Boolean)
                _autoScroll = value
                For Each page As System.Windows.Forms.TabPage In MyBase.TabPages
                    page.AutoScroll = value
                Next
            End Set
        End Property

        ''' <summary>Shows or hides the tab headers as HideTabsMode asks.</summary>
        Friend Sub UpdateHeaders()
            ' HideWithoutMouse never hides the headers in this stub, unlike DotNetMagic, which
            ' hides them while the mouse is away from the control.
            Dim hide As Boolean = _hideTabsMode = HideTabsModes.HideAlways OrElse _
                (_hideTabsMode = HideTabsModes.HideUsingLogic AndAlso MyBase.TabPages.Count <= 1)
            If hide = _headersHidden Then Return
            _headersHidden = hide
            If hide Then
                _normalItemSize = ItemSize
                SizeMode = TabSizeMode.Fixed
                ItemSize = New Size(0, 1)
            Else
                SizeMode = TabSizeMode.Normal
                ItemSize = _normalItemSize
            End If
        End Sub

        Protected Overrides Sub OnControlAdded(ByVal e As ControlEventArgs)
            MyBase.OnControlAdded(e)
            If _autoScroll AndAlso TypeOf e.Control Is ScrollableControl Then CType(e.Control, ScrollableControl).AutoScroll = True
        End Sub

        Protected Overrides Sub OnHandleCreated(ByVal e As EventArgs)
            MyBase.OnHandleCreated(e)
            UpdateHeaders()
        End Sub

        Protected Overrides Sub OnSelecting(ByVal e As TabControlCancelEventArgs)
            MyBase.OnSelecting(e)
            If Not e.Cancel Then RaiseEvent SelectionChanging(Me, _lastSelected, TryCast(e.TabPage, TabPage))
        End Sub

        Protected Overrides Sub OnSelectedIndexChanged(ByVal e As EventArgs)
            MyBase.OnSelectedIndexChanged(e)
            Dim oldPage As TabPage = _lastSelected
            Dim newPage As TabPage = SelectedTab
            _lastSelected = newPage
            Invalidate()
            RaiseEvent SelectionChanged(Me, oldPage, newPage)
            If newPage IsNot Nothing AndAlso newPage.StartFocus IsNot Nothing AndAlso Not newPage.StartFocus.IsDisposed Then newPage.StartFocus.Focus()
        End Sub

        ''' <summary>Draws a tab header in its page's colours, with the page's icon or image.</summary>
        Protected Overrides Sub OnDrawItem(ByVal e As DrawItemEventArgs)
            MyBase.OnDrawItem(e)
            If e.Index < 0 OrElse e.Index >= MyBase.TabPages.Count OrElse ItemSize.Height <= 1 Then Return
            Dim page As TabPage = TryCast(MyBase.TabPages(e.Index), TabPage)
            Dim selected As Boolean = e.Index = SelectedIndex
            Dim back As Color = SystemColors.Control
            Dim fore As Color = SystemColors.ControlText
            If page IsNot Nothing Then
                Dim pageBack As Color = If(selected, page.SelectTextBackColor, page.InactiveTextBackColor)
                If pageBack.IsEmpty Then pageBack = If(selected, page.SelectBackColor, page.InactiveBackColor)
                Dim pageFore As Color = If(selected, page.SelectTextColor, page.InactiveTextColor)
                If Not pageBack.IsEmpty Then back = pageBack
                If Not pageFore.IsEmpty Then fore = pageFore
            End If
            Using b As New SolidBrush(back)
                e.Graphics.FillRectangle(b, e.Bounds)
            End Using
            Dim textBounds As Rectangle = e.Bounds
            Dim picture As Image = Nothing
            If page IsNot Nothing Then
                If page.Image IsNot Nothing Then
                    picture = page.Image
                ElseIf page.Icon IsNot Nothing Then
                    picture = page.Icon.ToBitmap()
                Else
                    Dim images As ImageList = If(page.ImageList, ImageList)
                    If images IsNot Nothing AndAlso page.ImageIndex >= 0 AndAlso page.ImageIndex < images.Images.Count Then picture = images.Images(page.ImageIndex)
                End If
            End If
            If picture IsNot Nothing Then
                Dim side As Integer = Math.Min(16, e.Bounds.Height - 2)
                e.Graphics.DrawImage(picture, New Rectangle(e.Bounds.X + 3, e.Bounds.Y + (e.Bounds.Height - side) \ 2, side, side))
                textBounds = New Rectangle(e.Bounds.X + side + 5, e.Bounds.Y, e.Bounds.Width - side - 5, e.Bounds.Height)
            End If
            Dim textFont As Font = If(selected AndAlso _boldSelectedPage, New Font(Font, FontStyle.Bold), Font)
            TextRenderer.DrawText(e.Graphics, MyBase.TabPages(e.Index).Text, textFont, textBounds, fore, _
                TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter Or TextFormatFlags.SingleLine)
        End Sub

    End Class

End Namespace
