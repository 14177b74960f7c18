' Shows one menu entry as a row with a selection check box and two labels for the menu text and
' its redirect page, and reports user actions to the hosting control through events. The
' constructor stores the item and row index, then fills the labels from the item. The other
' InitializeUI overload can refill the labels from a MenuProperties instead. Checking the box
' raises RowGotSelected, and clicking either label raises RowGotClicked.
Imports GalvaVik.Designer

Namespace DesignerUI
Friend Class MenuItemRow
    Inherits System.Windows.Forms.UserControl

    Friend Event RowGotSelected(ByVal selectedRow As MenuItemRow)
    Friend Event RowGotClicked(ByVal selectedRow As MenuItemRow)
    Friend Event GotEnterKey(ByVal selectedRow As MenuItemRow)

    '========= Form Level Variables ==========
    Private _RowIndex As Integer
    ''' <summary>
    ''' Set only by the MenuProperties overload of InitializeUI, so a row built through the
    ''' constructor alone leaves it unset.
    ''' </summary>
    Private _MenuProps As MenuProperties
    Dim _menuItem As ConfigureMenuItem

#Region " Code Supplied Declarations"

    Friend Property RowIndex() As Integer
        Get
            Return _RowIndex
        End Get
        Set(ByVal Value As Integer)
            _RowIndex = Value
        End Set
    End Property

    Friend ReadOnly Property MenuProps() As MenuProperties
        Get
            Return _MenuProps
        End Get
    End Property

    ''' <summary>
    ''' Backed directly by the check box, so setting it to True also raises RowGotSelected when the
    ''' box was not already checked.
    ''' </summary>
    Friend Property Selected() As Boolean
        Get
            Return chkRowSelection.Checked
        End Get
        Set(ByVal Selection As Boolean)
            chkRowSelection.Checked = Selection
        End Set
    End Property

    Friend Property menuItem() As ConfigureMenuItem
        Get
            Return _menuItem
        End Get
        Set(ByVal newMenuItem As ConfigureMenuItem)
            _menuItem = newMenuItem
        End Set
    End Property


#End Region

    Friend Sub New(ByVal menuItem As ConfigureMenuItem, ByVal rowIndex As Integer)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        _menuItem = menuItem
        _RowIndex = rowIndex
        ' Me.menuItem is typed ConfigureMenuItem, so this call picks the overload that reads
        ' PageName and PageRedirectURL, not the MenuProperties one.
        Me.InitializeUI(Me.menuItem)
    End Sub

    Friend Sub InitializeUI(ByVal menuProps As MenuProperties)
        _MenuProps = menuProps

        lblMenuName.Text = MenuProps.MenuText
        lblPageName.Text = MenuProps.RedirectURL
        ToolTip1.SetToolTip(lblPageName, MenuProps.RedirectURL)
    End Sub

    'This function will be called when a new menuItemRow is created from DB data
    Friend Sub InitializeUI(ByVal menuItem As ConfigureMenuItem)
        _menuItem = menuItem

        lblMenuName.Text = Me.menuItem.PageName
        lblPageName.Text = Me.menuItem.PageRedirectURL
        ToolTip1.SetToolTip(lblPageName, Me.menuItem.PageRedirectURL)
    End Sub

    Private Sub chkRowSelection_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkRowSelection.CheckedChanged
        ' Unchecking raises nothing, so listeners hear only of rows becoming selected.
        If Me.chkRowSelection.Checked = True Then
            RaiseEvent RowGotSelected(Me)
        End If
    End Sub

    Private Sub lblMenuName_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblMenuName.Click
        RaiseEvent RowGotClicked(Me)
    End Sub

    Private Sub lblPageName_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblPageName.Click
        ' Selecting first means a row that was not yet checked raises RowGotSelected before
        ' RowGotClicked; clicking the menu-name label leaves the selection unchanged.
        Selected = True
        RaiseEvent RowGotClicked(Me)
    End Sub
End Class
End Namespace
