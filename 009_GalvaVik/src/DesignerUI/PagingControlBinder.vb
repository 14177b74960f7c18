' Lets the designer choose what a paging control shows: one of ten pagination types and, for some
' types, a button control. The constructor that takes a node fills the type combo, restores the
' stored "PaginationType" and "ControlName" attributes, and builds the button list. Whether the
' button combo is enabled follows the same rule when the binder loads and when the selected type
' changes. SaveBindings writes both combo selections back as attributes before calling the base
' save.
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf

Namespace DesignerUI

    Partial Class PagingControlBinder

        ''' <summary>
        ''' Each item's value, not its text, is what gets stored in the "PaginationType" attribute
        ''' and compared in PaginationTypeRequireButton.
        ''' </summary>
        Private _listItemCurrentPage As New System.Web.UI.WebControls.ListItem("Current Page", "CurrentPage")
        Private _listItemFirstItem As New System.Web.UI.WebControls.ListItem("First Item", "FirstItem")
        Private _listItemFirstPage As New System.Web.UI.WebControls.ListItem("First Page", "FirstPage")
        Private _listItemLastItem As New System.Web.UI.WebControls.ListItem("Last Item", "LastItem")
        Private _listItemLastPage As New System.Web.UI.WebControls.ListItem("Last Page", "LastPage")
        Private _listItemNextPage As New System.Web.UI.WebControls.ListItem("Next Page", "NextPage")
        Private _listItemPageSize As New System.Web.UI.WebControls.ListItem("Page Size", "PageSize")
        Private _listItemPreviousPage As New System.Web.UI.WebControls.ListItem("Previous Page", "PreviousPage")
        Private _listItemTotalItems As New System.Web.UI.WebControls.ListItem("Total Items", "TotalItems")
        Private _listItemTotalPages As New System.Web.UI.WebControls.ListItem("Total Pages", "TotalPages")

        ''' <summary>
        ''' Only builds the designer controls, so the type combo stays empty and no attributes are
        ''' read.
        ''' </summary>
        Friend Sub New()
            Call Me.InitializeComponent()
        End Sub

        ''' <summary>
        ''' InitializeComponent must run before InitializeBindableControls, because the latter fills
        ''' cmbPaginationType and lblPageSizeInstuctions, which the former creates.
        ''' </summary>
        Friend Sub New(ByVal node As BinderTreeNode, ByVal cbf As ComponentDefinition)
            MyBase.New(node, cbf, "PagingControl")
            Call Me.InitializeComponent()
            Call Me.InitializeBindableControls()
        End Sub

        Private Sub InitializeBindableControls()
            ' Insertion order sets each item's index, so "Current Page" ends up at index 0, an
            ' index that PaginationTypeRequireButton treats as never needing a button.
            cmbPaginationType.Items.Add(_listItemCurrentPage)
            cmbPaginationType.Items.Add(_listItemFirstItem)
            cmbPaginationType.Items.Add(_listItemFirstPage)
            cmbPaginationType.Items.Add(_listItemLastItem)
            cmbPaginationType.Items.Add(_listItemLastPage)
            cmbPaginationType.Items.Add(_listItemNextPage)
            cmbPaginationType.Items.Add(_listItemPageSize)
            cmbPaginationType.Items.Add(_listItemPreviousPage)
            cmbPaginationType.Items.Add(_listItemTotalItems)
            cmbPaginationType.Items.Add(_listItemTotalPages)

            lblPageSizeInstuctions.Text =
                "This setting will insert a Page Size text box in the pagination control." & _
                ControlChars.NewLine & _
                "To set the actual page size value: " & ControlChars.NewLine & _
                "- Select the page that contains the table control to be paginated." & ControlChars.NewLine & _
                "- Click on the Properties button in the toolbar. " & ControlChars.NewLine & _
                "- Select the table control to be paginated. " & ControlChars.NewLine & _
                "- Click on the Display tab and set the Default table size."

            Dim initialTypeValue As String
            initialTypeValue = GetAttribute("PaginationType")
            ' An empty stored type leaves the selection and the label's visibility as
            ' InitializeComponent set them, and "" is still passed on to the button list.
            If initialTypeValue <> "" Then
                BinderUtils.SetSelectedItemValue(cmbPaginationType, initialTypeValue, False)
                If initialTypeValue = "PageSize" Then
                    lblPageSizeInstuctions.Visible = True
                Else
                    lblPageSizeInstuctions.Visible = False
                End If
            End If
            Dim initialButtonValue As String
            initialButtonValue = GetAttribute("ControlName")
            ' ControlName is read even for types that need no button, so an earlier choice is
            ' still preselected in the list.
            CreatePaginationButtonList(initialButtonValue, initialTypeValue)

        End Sub


        Friend Overrides Sub SaveBindings(ByVal deviceSize As Constants.DeviceSizeEnum)
            ' The base save runs only after both attributes are set.
            SetAttribute("PaginationType", BinderUtils.GetSelectedItemValue(cmbPaginationType))
            SetAttribute("ControlName", BinderUtils.GetSelectedItemValue(cmbPaginationButton))
            MyBase.SaveBindings(deviceSize)
        End Sub


        Private Sub CreatePaginationButtonList(ByVal initialButtonValue As String, ByVal initialTypeValue As String)
            ' Fills the combo from Binder.FullLayoutPath and preselects initialButtonValue.
            Me.PopulateButtonList(initialButtonValue, Binder.FullLayoutPath, cmbPaginationButton)

            ' This is decided at load from the stored type, and again by the type combo's change
            ' handler whenever the selected type changes.
            If cmbPaginationButton.Items.Count = 0 OrElse Not PaginationTypeRequireButton(initialTypeValue) Then
                cmbPaginationButton.Enabled = False
            Else
                cmbPaginationButton.Enabled = True
            End If

        End Sub

        ''' <summary>
        ''' Returns False for six types and whenever the type combo's selected index is 0, whatever
        ''' the string; for example "NextPage" at index 5 gives True, and "" at index 5 also gives
        ''' True.
        ''' </summary>
        Private Function PaginationTypeRequireButton(ByVal PaginationType As String) As Boolean
            If PaginationType = "CurrentPage" _
               OrElse PaginationType = "TotalItems" _
               OrElse PaginationType = "PageSize" _
               OrElse PaginationType = "FirstItem" _
              OrElse PaginationType = "LastItem" _
              OrElse PaginationType = "TotalPages" _
              OrElse cmbPaginationType.SelectedIndex = 0 Then
                Return False
            Else
                Return True
            End If

        End Function

        Private Sub cmbPaginationType_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbPaginationType.SelectedValueChanged
            ' The null check covers a cleared selection, which hides the label and passes "" to
            ' the button rule.
            If Not cmbPaginationType.SelectedItem Is Nothing AndAlso cmbPaginationType.SelectedItem.value = "PageSize" Then
                lblPageSizeInstuctions.Visible = True
            Else
                lblPageSizeInstuctions.Visible = False
            End If
            Dim selectedTypeValue As String = ""
            If Not cmbPaginationType.SelectedItem Is Nothing Then
                selectedTypeValue = cmbPaginationType.SelectedItem.value
            End If
            ' Uses the same rule as CreatePaginationButtonList: the button combo needs at least
            ' one item and a type that needs a button.
            cmbPaginationButton.Enabled = cmbPaginationButton.Items.Count > 0 AndAlso PaginationTypeRequireButton(selectedTypeValue)
        End Sub
    End Class

End Namespace
