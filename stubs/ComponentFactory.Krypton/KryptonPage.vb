' Stand-in for ComponentFactory.Krypton.Navigator.KryptonPage and KryptonPageCollection: a page of
' a KryptonNavigator, a Panel whose Text is its tab text. Visible, Show and Hide show or hide the
' page's tab (the navigator itself puts the selected page on screen).

Public Class KryptonPage
    Inherits Panel

    Private _tabVisible As Boolean = True
    Friend Navigator As KryptonNavigator

    ''' <summary>Whether the page has a tab in its navigator.</summary>
    Public Shadows Property Visible() As Boolean
        Get
            Return _tabVisible
        End Get
        Set(ByVal value As Boolean)
            If value = _tabVisible Then Return
            _tabVisible = value
            If Navigator IsNot Nothing Then Navigator.PagesChanged()
        End Set
    End Property

    Public Shadows Sub Show()
        Visible = True
    End Sub

    Public Shadows Sub Hide()
        Visible = False
    End Sub

    Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
        MyBase.OnTextChanged(e)
        If Navigator IsNot Nothing Then Navigator.PagesChanged()
    End Sub

    Protected Overrides Sub OnEnabledChanged(ByVal e As EventArgs)
        MyBase.OnEnabledChanged(e)
        If Navigator IsNot Nothing Then Navigator.PagesChanged()
    End Sub

End Class

Public Class KryptonPageCollection
    Inherits ObjectModel.Collection(Of KryptonPage)

    Private ReadOnly _owner As KryptonNavigator

    Friend Sub New(ByVal owner As KryptonNavigator)
        _owner = owner
    End Sub

    Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As KryptonPage)
        MyBase.InsertItem(index, item)
        item.Navigator = _owner
        _owner.PagesChanged()
    End Sub

    Protected Overrides Sub SetItem(ByVal index As Integer, ByVal item As KryptonPage)
        Me(index).Navigator = Nothing
        MyBase.SetItem(index, item)
        item.Navigator = _owner
        _owner.PagesChanged()
    End Sub

    Protected Overrides Sub RemoveItem(ByVal index As Integer)
        Me(index).Navigator = Nothing
        MyBase.RemoveItem(index)
        _owner.PagesChanged()
    End Sub

    Protected Overrides Sub ClearItems()
        For Each page As KryptonPage In Me
            page.Navigator = Nothing
        Next
        MyBase.ClearItems()
        _owner.PagesChanged()
    End Sub

End Class
