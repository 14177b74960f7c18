' Stand-in for ComponentFactory.Krypton.Navigator.KryptonNavigator and its settings objects
' (Bar, Button, StateNormal/StateSelected/StateTracking) and KryptonPageCancelEventArgs: pages
' with a bar of tabs, on Windows Forms controls. The bar (hidden in Group mode) sits at the side
' Bar.BarOrientation names; clicking a tab selects its page after the Selecting event (which may
' cancel) and raises SelectedPageChanged. The tabs take their fonts from the state objects and, in
' Custom palette mode, their colour from the palette.

Public Class KryptonPageCancelEventArgs
    Inherits CancelEventArgs
End Class

''' <summary>Settings of the navigator's tab bar.</summary>
Public Class NavigatorBar

    Private ReadOnly _changed As Action
    Private _barOrientation As VisualOrientation = VisualOrientation.Top

    Friend Sub New(ByVal changed As Action)
        _changed = changed
    End Sub

    Public Property BarOrientation() As VisualOrientation
        Get
            Return _barOrientation
        End Get
        Set(ByVal value As VisualOrientation)
            _barOrientation = value
            _changed()
        End Set
    End Property

    ' Drawing settings of the tabs; kept as given.
    Public Property ItemOrientation As ButtonOrientation
    ''' <summary>
    ''' ItemSizing is only stored. Here, tabs size themselves when the bar is horizontal and all
    ''' take the widest tab's width when it is vertical, whatever the value. Krypton applies
    ''' SameHeight, SameWidth or Individual to its tabs.
    ''' </summary>
    Public Property ItemSizing As BarItemSizing
    Public Property TabBorderStyle As TabBorderStyle
    Public Property TabStyle As TabStyle

End Class

''' <summary>Settings of the navigator's close, context and direction buttons; the stand-in shows none of them, the settings are kept.</summary>
Public Class NavigatorButton
    Public Property ButtonDisplayLogic As ButtonDisplayLogic
    Public Property CloseButtonAction As CloseButtonAction
    Public Property CloseButtonDisplay As ButtonDisplay
    Public Property ContextButtonAction As ContextButtonAction
    Public Property ContextButtonDisplay As ButtonDisplay
    Public Property NextButtonAction As DirectionButtonAction
    Public Property PreviousButtonAction As DirectionButtonAction
End Class

''' <summary>The look of the navigator's tabs in one state.</summary>
Public Class PaletteNavigatorState

    Private ReadOnly _tab As PaletteTabState

    Friend Sub New(ByVal changed As Action)
        _tab = New PaletteTabState(changed)
    End Sub

    Public ReadOnly Property Tab() As PaletteTabState
        Get
            Return _tab
        End Get
    End Property

End Class

Public Class KryptonNavigator
    Inherits ContainerControl

    Private ReadOnly _pages As KryptonPageCollection
    Private ReadOnly _bar As New FlowLayoutPanel()
    Private ReadOnly _content As New Panel()
    Private ReadOnly _barSettings As NavigatorBar
    Private ReadOnly _buttonSettings As New NavigatorButton()
    Private ReadOnly _stateNormal As PaletteNavigatorState
    Private ReadOnly _stateSelected As PaletteNavigatorState
    Private ReadOnly _stateTracking As PaletteNavigatorState
    Private ReadOnly _tabs As New Dictionary(Of KryptonPage, CheckBox)
    Private _selectedPage As KryptonPage
    Private _navigatorMode As NavigatorMode = NavigatorMode.BarTabGroup
    Private WithEvents _palette As KryptonPalette
    Private _paletteMode As PaletteMode = PaletteMode.Global
    Private _allowPageDrag As Boolean
    Private _allowTabFocus As Boolean = True

    Public Event Selecting As EventHandler(Of KryptonPageCancelEventArgs)
    Public Event SelectedPageChanged As EventHandler

    Public Sub New()
        _pages = New KryptonPageCollection(Me)
        _barSettings = New NavigatorBar(AddressOf LayoutBar)
        _stateNormal = New PaletteNavigatorState(AddressOf UpdateTabs)
        _stateSelected = New PaletteNavigatorState(AddressOf UpdateTabs)
        _stateTracking = New PaletteNavigatorState(AddressOf UpdateTabs)
        _bar.AutoSize = True
        _bar.AutoSizeMode = AutoSizeMode.GrowAndShrink
        _bar.WrapContents = False
        _content.Dock = DockStyle.Fill
        Controls.Add(_content)
        Controls.Add(_bar)
        LayoutBar()
    End Sub

#Region "Properties"

    Public ReadOnly Property Pages() As KryptonPageCollection
        Get
            Return _pages
        End Get
    End Property

    Public Property SelectedPage() As KryptonPage
        Get
            Return _selectedPage
        End Get
        Set(ByVal value As KryptonPage)
            SelectPage(value)
        End Set
    End Property

    ''' <summary>Index of the selected page in Pages, -1 when none is selected.</summary>
    Public Property SelectedIndex() As Integer
        Get
            Return If(_selectedPage Is Nothing, -1, _pages.IndexOf(_selectedPage))
        End Get
        Set(ByVal value As Integer)
            If value < -1 OrElse value >= _pages.Count Then Throw New ArgumentOutOfRangeException("value")
            SelectPage(If(value = -1, Nothing, _pages(value)))
        End Set
    End Property

    Public ReadOnly Property Bar() As NavigatorBar
        Get
            Return _barSettings
        End Get
    End Property

    Public ReadOnly Property Button() As NavigatorButton
        Get
            Return _buttonSettings
        End Get
    End Property

    Public ReadOnly Property StateNormal() As PaletteNavigatorState
        Get
            Return _stateNormal
        End Get
    End Property

    Public ReadOnly Property StateSelected() As PaletteNavigatorState
        Get
            Return _stateSelected
        End Get
    End Property

    Public ReadOnly Property StateTracking() As PaletteNavigatorState
        Get
            Return _stateTracking
        End Get
    End Property

    ''' <summary>Group shows the selected page without a tab bar; the other modes show the bar.</summary>
    Public Property NavigatorMode() As NavigatorMode
        Get
            Return _navigatorMode
        End Get
        Set(ByVal value As NavigatorMode)
            _navigatorMode = value
            LayoutBar()
        End Set
    End Property

    Public Property Palette() As KryptonPalette
        Get
            Return _palette
        End Get
        Set(ByVal value As KryptonPalette)
            _palette = value
            UpdateTabs()
        End Set
    End Property

    Public Property PaletteMode() As PaletteMode
        Get
            Return _paletteMode
        End Get
        Set(ByVal value As PaletteMode)
            _paletteMode = value
            UpdateTabs()
        End Set
    End Property

    ''' <summary>Whether tabs may be dragged to another place; the stand-in's tabs stay in page order.</summary>
    Public Property AllowPageDrag() As Boolean
        Get
            Return _allowPageDrag
        End Get
        Set(ByVal value As Boolean)
            _allowPageDrag = value
        End Set
    End Property

    ''' <summary>Whether a tab takes the focus when clicked.</summary>
    Public Property AllowTabFocus() As Boolean
        Get
            Return _allowTabFocus
        End Get
        Set(ByVal value As Boolean)
            _allowTabFocus = value
            UpdateTabs()
        End Set
    End Property

#End Region

    ''' <summary>Repaints the selected page (and its controls when asked).</summary>
    Public Sub PerformNeedPagePaint(ByVal invalidateChildren As Boolean)
        If _selectedPage IsNot Nothing Then _selectedPage.Invalidate(invalidateChildren)
    End Sub

    ''' <summary>Shows a page after the Selecting handlers agree; Nothing shows none.</summary>
    Private Sub SelectPage(ByVal page As KryptonPage)
        If page Is _selectedPage Then Return
        If page IsNot Nothing AndAlso Not _pages.Contains(page) Then Throw New ArgumentException("The page is not in this navigator.", "page")
        ' The real KryptonPageCancelEventArgs also names the page being selected and its index.
        ' These args carry only Cancel, so a Selecting handler here cannot tell which page is
        ' coming.
        Dim e As New KryptonPageCancelEventArgs()
        RaiseEvent Selecting(Me, e)
        If e.Cancel Then
            UpdateTabs()
            Return
        End If
        _content.SuspendLayout()
        If _selectedPage IsNot Nothing Then _content.Controls.Remove(_selectedPage)
        _selectedPage = page
        If page IsNot Nothing Then
            page.Dock = DockStyle.Fill
            _content.Controls.Add(page)
        End If
        _content.ResumeLayout()
        UpdateTabs()
        RaiseEvent SelectedPageChanged(Me, EventArgs.Empty)
    End Sub

    ''' <summary>Called when pages come, go, or change text, tab visibility or enabled state.</summary>
    Friend Sub PagesChanged()
        If _selectedPage IsNot Nothing AndAlso (Not _pages.Contains(_selectedPage) OrElse Not _selectedPage.Visible) Then
            _content.Controls.Remove(_selectedPage)
            _selectedPage = Nothing
            SelectPage(FirstVisiblePage())
        ElseIf _selectedPage Is Nothing AndAlso _pages.Count > 0 Then
            SelectPage(FirstVisiblePage())
        End If
        UpdateTabs()
    End Sub

    Private Function FirstVisiblePage() As KryptonPage
        For Each page As KryptonPage In _pages
            If page.Visible Then Return page
        Next
        Return Nothing
    End Function

    Private Sub LayoutBar()
        Select Case _barSettings.BarOrientation
            Case VisualOrientation.Bottom
                _bar.Dock = DockStyle.Bottom
                _bar.FlowDirection = FlowDirection.LeftToRight
            Case VisualOrientation.Left
                _bar.Dock = DockStyle.Left
                _bar.FlowDirection = FlowDirection.TopDown
            Case VisualOrientation.Right
                _bar.Dock = DockStyle.Right
                _bar.FlowDirection = FlowDirection.TopDown
            Case Else
                _bar.Dock = DockStyle.Top
                _bar.FlowDirection = FlowDirection.LeftToRight
        End Select
        _bar.Visible = _navigatorMode <> NavigatorMode.Group
    End Sub

    ''' <summary>One tab per page with a visible tab, in page order; the selected one checked.</summary>
    Private Sub UpdateTabs()
        If _bar Is Nothing OrElse _pages Is Nothing Then Return
        _bar.SuspendLayout()
        For Each stale As KryptonPage In New List(Of KryptonPage)(_tabs.Keys)
            If Not _pages.Contains(stale) Then
                _tabs(stale).Dispose()
                _tabs.Remove(stale)
            End If
        Next
        Dim index As Integer = 0
        For Each page As KryptonPage In _pages
            Dim tab As CheckBox = Nothing
            If Not _tabs.TryGetValue(page, tab) Then
                tab = NewTab(page)
                _tabs(page) = tab
                _bar.Controls.Add(tab)
            End If
            _bar.Controls.SetChildIndex(tab, index)
            index += 1
            tab.Text = page.Text
            tab.Visible = page.Visible
            tab.Enabled = page.Enabled
            tab.TabStop = _allowTabFocus
            tab.Checked = page Is _selectedPage
            Dim state As PaletteNavigatorState = If(tab.Checked, _stateSelected, _stateNormal)
            tab.Font = If(state.Tab.Content.ShortText.Font, Font)
            Dim back As Color = Color.Empty
            ' Only Custom mode with a palette colours the tabs here, and only from the palette's
            ' normal-state tab back colour, whatever the tab's state. Global and
            ' ProfessionalSystem give SystemColors.Control. Krypton instead draws tabs from the
            ' global or system palette in those modes, and uses the selected and tracking states'
            ' own colours too.
            If _paletteMode = PaletteMode.Custom AndAlso _palette IsNot Nothing Then back = _palette.TabStyles.TabCommon.StateNormal.Back.Color1
            tab.BackColor = If(back.IsEmpty, SystemColors.Control, back)
        Next
        ' A bar at the left or right gives its tabs one width, the widest tab's.
        Dim vertical As Boolean = _bar.FlowDirection = FlowDirection.TopDown
        Dim widest As Integer = 0
        For Each tab As CheckBox In _tabs.Values
            tab.AutoSize = Not vertical
            widest = Math.Max(widest, tab.PreferredSize.Width)
        Next
        If vertical Then
            For Each tab As CheckBox In _tabs.Values
                tab.Width = widest
            Next
        End If
        _bar.ResumeLayout()
    End Sub

    Private Function NewTab(ByVal page As KryptonPage) As CheckBox
        Dim tab As New CheckBox()
        tab.Appearance = Appearance.Button
        tab.AutoCheck = False
        tab.AutoSize = True
        tab.Margin = New Padding(1, 1, 1, 0)
        AddHandler tab.Click, Sub(sender, e) SelectPage(page)
        AddHandler tab.MouseEnter, Sub(sender, e) If _stateTracking.Tab.Content.ShortText.Font IsNot Nothing Then tab.Font = _stateTracking.Tab.Content.ShortText.Font
        AddHandler tab.MouseLeave, Sub(sender, e) UpdateTabs()
        Return tab
    End Function

    Private Sub Palette_Changed(ByVal sender As Object, ByVal e As EventArgs) Handles _palette.Changed
        UpdateTabs()
    End Sub

    Protected Overrides Sub OnFontChanged(ByVal e As EventArgs)
        MyBase.OnFontChanged(e)
        UpdateTabs()
    End Sub

End Class
