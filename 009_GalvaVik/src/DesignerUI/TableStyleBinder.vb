' Edits a table tag's page size, its "hide data until searched" flag and its primary and secondary
' sort settings in a designer form, and stores them as passthrough values. The constructors load
' the PageSize, HideDataUntilSearched, DataReaderSortBy and DataReaderAlwaysSortBy passthroughs
' into a text box, a check box, two combo boxes and two radio-button pairs. SaveBindings converts
' the controls back into passthroughs and then calls the base save. The sort controls are filled
' only when a Table attribute exists or a table is picked in the query-panel combo. Sort values
' are stored as the field name, a space, then "Asc" or "Desc".
Imports GalvaVik.Designer
Imports GalvaVik.Designer.BinderUtils
Imports GalvaVik.Designer.Cdf.Constants
Imports System.Web.HttpUtility
Imports System.Web.UI.WebControls
Imports BaseClasses.Utils

Namespace DesignerUI
Friend Class TableStyleBinder
    Inherits TagBinderBase

    ''' <summary>
    ''' Shown when no PageSize passthrough exists. A stored value below 1, or one that cannot be
    ''' parsed, becomes -1 instead.
    ''' </summary>
    Friend Const DEFAULT_PAGE_SIZE As Integer = 10
    ''' <summary>
    ''' Passthrough names for the primary and secondary sort. Each value has the form "FieldName
    ''' Asc" or "FieldName Desc".
    ''' </summary>
    Friend Const PASSTHROUGH_SORTBY As String = "DataReaderSortBy"
    Friend Const PASSTHROUGH_ALWAYS_SORTBY As String = "DataReaderAlwaysSortBy"
    Friend Const ORDER_ASCENDING As String = "Asc"
    Friend Const ORDER_DESCENDING As String = "Desc"
    Private Const STARTING_TABLE_INFO_PANEL_Y_POS As Integer = 280

    '' Separator between the sort field and the sort type indicator
    Friend Const DELIMITER As String = " "

    ''' <summary>
    ''' Sets only the hide-until-searched check box. The page size and sort controls are left as
    ''' InitializeComponent created them.
    ''' </summary>
    Friend Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        Me.cbxHideUntilSearched.Checked = False
        ' The box ends up checked only when the passthrough parses as Boolean True,
        ' case-insensitively. "false", unparsable text or a missing value leave it unchecked.
        If Not (Me.GetPassthrough("HideDataUntilSearched") = "") Then
            Dim hideUntilSearchedPassthrough As String = Me.GetPassthrough("HideDataUntilSearched")
            Dim hideUntilSearched As Boolean
            If Boolean.TryParse(hideUntilSearchedPassthrough, hideUntilSearched) Then
                If hideUntilSearched Then Me.cbxHideUntilSearched.Checked = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Loads the page size, the sort controls and the hide flag from the tag's existing
    ''' passthroughs and attributes.
    ''' </summary>
    Friend Sub New(ByVal node As BinderTreeNode, ByVal cbf As GalvaVik.Designer.Cdf.ComponentDefinition)
        MyBase.New(node, cbf, node.TagType)
        InitializeComponent()

        Dim specifiedPageSize As String = Me.GetPassthrough("PageSize")
        If specifiedPageSize <> "" Then
            Try
                ' Integer.Parse throws on non-numeric or overflowing text, and the Catch turns
                ' that into -1. For example, "0" becomes "-1", "25" is kept as "25" and "abc"
                ' becomes "-1".
                If Integer.Parse(specifiedPageSize) < 1 Then
                    Me.txtPageSize.Text = "-1"
                Else
                    Me.txtPageSize.Text = specifiedPageSize
                End If

            Catch ex As Exception
                Me.txtPageSize.Text = "-1"
            End Try
        Else
            Me.txtPageSize.Text = CStr(DEFAULT_PAGE_SIZE)
        End If

        ' The sort controls make sense only when the tag has a Table attribute to draw column
        ' names from.
        If GetAttribute("Table") IsNot Nothing Then
            EnableSortByFields()
            InitializeSortByFields()
        Else
            DisableSortByFields()
        End If
        Me.cbxHideUntilSearched.Checked = False
        If Not (Me.GetPassthrough("HideDataUntilSearched") = "") Then
            Dim hideUntilSearchedPassthrough As String = Me.GetPassthrough("HideDataUntilSearched")
            Dim hideUntilSearched As Boolean
            If Boolean.TryParse(hideUntilSearchedPassthrough, hideUntilSearched) Then
                If hideUntilSearched Then Me.cbxHideUntilSearched.Checked = True
            End If
        End If
    End Sub

    Private Sub InitializeSortByFields()
        '' Initialize contents of the two page sort by combo boxes
        cmbSortOrder.Items().Clear()
        ' Rebuilds the primary list from the table's sortable fields before a stored selection is
        ' matched against it.
        Call PopulateSortableFieldList("", Me.GetAttribute("Table"), Me.cmbSortOrder, "", True, True)

        Dim sortBy As String = Me.GetPassthrough(TableStyleBinder.PASSTHROUGH_SORTBY)
        If sortBy <> "" Then
            ' LastIndexOf splits on the last space, so field names that contain spaces stay whole.
            ' For example, "Order Date Desc" gives the field "Order Date" and the type "Desc".
            Dim pos As Integer = sortBy.LastIndexOf(DELIMITER)
            If pos > -1 Then
                Dim sortField As String = sortBy.Substring(0, pos)
                Dim sortType As String = sortBy.Substring(pos + 1)

                '' Reset the selected item to clear previous selection
                cmbSortOrder.SelectedIndex = -1
                ' FindStringExact matches the item's display text and returns -1 when nothing
                ' matches, which leaves the combo with no selection.
                cmbSortOrder.SelectedIndex = cmbSortOrder.FindStringExact(sortField)

                '' Select the proper radio button according to the sort direction
                If StringUtils.InvariantLCase(sortType) = StringUtils.InvariantLCase(ORDER_ASCENDING) Then
                    rbtnSortByAscending.Checked = True
                Else
                    ' Any suffix other than "asc" (in any case) selects descending.
                    rbtnSortByDescending.Checked = True
                End If

            Else
                ' With no space in the value, the whole string is treated as the field name and
                ' the direction defaults to ascending.
                cmbSortOrder.SelectedIndex = cmbSortOrder.FindStringExact(sortBy)
                rbtnSortByAscending.Checked = True
            End If

        ElseIf cmbSortOrder.Items.Count > 0 Then
            '' default to the first column and set sort as ascending
            cmbSortOrder.SelectedIndex = 0
            rbtnSortByAscending.Checked = True
        End If
        ' This must run after the primary selection is set, because the secondary list removes
        ' whatever field is currently primary.
        PopulateAlwaysSortByList()

    End Sub

    Private Sub PopulateAlwaysSortByList()
        ' The list is rebuilt from scratch on each call, so a field dropped earlier because it was
        ' primary comes back once the primary choice changes.
        cmbSecondarySortOrder.Items.Clear()
        Dim sortField As String
        ' The secondary selection below is restored from the stored passthrough, not from the
        ' user's current secondary choice.
        Call PopulateSortableFieldList("", Me.GetAttribute("Table"), Me.cmbSecondarySortOrder, "", True, True)

        '' remove the primary sort field from the secondary sort choices
        RemovePrimarySortFieldFromSecondaryList()

        Dim alwaysSortBy As String = Me.GetPassthrough(TableStyleBinder.PASSTHROUGH_ALWAYS_SORTBY)
        If alwaysSortBy <> "" Then
            Dim pos As Integer = alwaysSortBy.LastIndexOf(DELIMITER)
            If pos > -1 Then
                sortField = alwaysSortBy.Substring(0, pos)
                Dim sortType As String = alwaysSortBy.Substring(pos + 1)

                '' Reset the selected item to clear previous selection
                cmbSecondarySortOrder.SelectedIndex = -1
                cmbSecondarySortOrder.SelectedIndex = cmbSecondarySortOrder.FindStringExact(sortField)

                '' Select the proper radio button according to the sort direction
                If StringUtils.InvariantLCase(sortType) = StringUtils.InvariantLCase(ORDER_ASCENDING) Then
                    rbtnAlwaysSortByAscending.Checked = True
                Else
                    rbtnAlwaysSortByDescending.Checked = True
                End If

            Else
                ' Unlike the primary branch, a value with no direction is selected through
                ' SetSelectedItemValue rather than FindStringExact.
                SetSelectedItemValue(cmbSecondarySortOrder, alwaysSortBy, False)
                rbtnAlwaysSortByAscending.Checked = True
            End If

        ElseIf cmbSecondarySortOrder.Items.Count > 0 Then
            '' set the selected index to the first item in the list
            cmbSecondarySortOrder.SelectedIndex = 0
        End If

    End Sub

    ''' <summary>
    ''' Greys out both sort combos, their labels and their direction buttons when no table is
    ''' available.
    ''' </summary>
    Private Sub DisableSortByFields()
        '' Disable the Sort By fields and radio buttons
        Me.lblDefaultSortOrder.Enabled = False
        Me.cmbSortOrder.Enabled = False
        Me.rbtnSortByAscending.Enabled = False
        Me.rbtnSortByDescending.Enabled = False

        '' Disable the Secondary Sort By fields and radio buttons
        Me.lblSecondarySortOrder.Enabled = False
        Me.cmbSecondarySortOrder.Enabled = False
        Me.rbtnAlwaysSortByAscending.Enabled = False
        Me.rbtnAlwaysSortByDescending.Enabled = False
    End Sub

    ''' <summary>
    ''' Reverses DisableSortByFields. It runs before InitializeSortByFields so that the refilled
    ''' controls are usable.
    ''' </summary>
    Private Sub EnableSortByFields()
        '' Enable the Sort By fields and radio buttons
        Me.lblDefaultSortOrder.Enabled = True
        Me.cmbSortOrder.Enabled = True
        Me.rbtnSortByAscending.Enabled = True
        Me.rbtnSortByDescending.Enabled = True

        '' Enable the Secondary Sort By fields and radio buttons
        Me.lblSecondarySortOrder.Enabled = True
        Me.cmbSecondarySortOrder.Enabled = True
        Me.rbtnAlwaysSortByAscending.Enabled = True
        Me.rbtnAlwaysSortByDescending.Enabled = True
    End Sub

    ''' <summary>
    ''' Writes the control values back as passthroughs and saves through the base class last.
    ''' </summary>
    Friend Overrides Sub SaveBindings(ByVal deviceSize As DeviceSizeEnum)
        Dim pgSize As Integer = -1

        Try
            ' An empty or non-numeric entry fails the parse and becomes -1. A valid entry of 1 or
            ' more is stored as the text typed, not as the parsed number.
            pgSize = Integer.Parse(Me.txtPageSize.Text)
        Catch ex As Exception
            pgSize = -1
        End Try
        If pgSize < 1 Then
            SetPassthrough("PageSize", "-1", True)
        Else
            SetPassthrough("PageSize", Me.txtPageSize.Text, True)
        End If
        ' "False" is written only when the passthrough already exists, so tags that never had the
        ' flag do not gain one.
        If Me.cbxHideUntilSearched.Checked = True Then
            SetPassthrough("HideDataUntilSearched", Boolean.TrueString, True)
        Else
            If Not (Me.GetPassthrough("HideDataUntilSearched") = "") Then
                SetPassthrough("HideDataUntilSearched", Boolean.FalseString, True)
            End If
        End If

        ' For example, "CustomerName" with the ascending button checked is stored as "CustomerName
        ' Asc". An empty selection removes the passthrough entirely.
        If GetSelectedItemValue(cmbSortOrder) <> "" Then
            SetPassthrough(TableStyleBinder.PASSTHROUGH_SORTBY, _
               CStr(GetSelectedItemValue(cmbSortOrder) & _
               TableStyleBinder.DELIMITER & _
               IIf(Me.rbtnSortByAscending.Checked, TableStyleBinder.ORDER_ASCENDING, TableStyleBinder.ORDER_DESCENDING)), True)
        Else
            RemovePassthrough(TableStyleBinder.PASSTHROUGH_SORTBY)
        End If

        If GetSelectedItemValue(cmbSecondarySortOrder) <> "" Then
            ' The direction test here is the reverse of the primary one. If neither secondary
            ' button is checked, "Asc" is saved, while for the primary sort the same case saves
            ' "Desc".
            SetPassthrough(TableStyleBinder.PASSTHROUGH_ALWAYS_SORTBY, _
               CStr(GetSelectedItemValue(cmbSecondarySortOrder) & _
               TableStyleBinder.DELIMITER & _
               IIf(Me.rbtnAlwaysSortByDescending.Checked, TableStyleBinder.ORDER_DESCENDING, TableStyleBinder.ORDER_ASCENDING)), True)
        Else
            RemovePassthrough(TableStyleBinder.PASSTHROUGH_ALWAYS_SORTBY)
        End If

        MyBase.SaveBindings(deviceSize)
    End Sub

    ''' <summary>
    ''' Choosing a table refills and enables the sort controls, and clearing the choice disables
    ''' them. The value test relies on SelectedItem exposing a value member.
    ''' </summary>
    Private Sub cmbQueryPanelTable_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbQueryPanelTable.SelectedValueChanged

        '' Only populate sort by combo boxes if table is selected
        If Not cmbQueryPanelTable.SelectedItem Is Nothing AndAlso Not cmbQueryPanelTable.SelectedItem.value = "" Then
            EnableSortByFields()
            InitializeSortByFields()
        Else
            DisableSortByFields()
        End If

    End Sub

    ' Remove the primary sort field from the list of secondary sort fields
    Private Sub RemovePrimarySortFieldFromSecondaryList()
        ' The primary field is compared by item value, not by display text.
        Dim sortByField As String = GetSelectedItemValue(cmbSortOrder)

        If sortByField <> "" Then
            '' loop thru the items in the list and remove the one that matches the sort field
            For Each selectItem As ListItem In cmbSecondarySortOrder.Items
                If selectItem.Value = sortByField Then
                    cmbSecondarySortOrder.Items.Remove(selectItem)
                    ' The loop stops at the first match, so only one entry is removed and
                    ' enumeration does not continue over the changed collection.
                    Exit Sub
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Any change to the primary field rebuilds the secondary list, which also re-applies the
    ''' stored secondary passthrough. The direction buttons are enabled only when a real column is
    ''' chosen, not the "&lt;Please Select&gt;" entry or empty text.
    ''' </summary>
    Private Sub cmbSortOrder_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbSortOrder.SelectedValueChanged
        ' refresh the other drop down options
        Call PopulateAlwaysSortByList()

        '' If a valid sort column is not selected disable the sort direction buttons
        If cmbSortOrder.Text = "<Please Select>" OrElse cmbSortOrder.Text = "" Then
            rbtnSortByAscending.Enabled = False
            rbtnSortByDescending.Enabled = False
        Else
            rbtnSortByAscending.Enabled = True
            rbtnSortByDescending.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Applies the same rule to the secondary direction buttons. They stay disabled while
    ''' "&lt;Please Select&gt;" or empty text is shown.
    ''' </summary>
    Private Sub cmbSecondarySortOrder_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbSecondarySortOrder.SelectedValueChanged
        '' If a valid sort column is not selected disable the sort direction buttons
        If cmbSecondarySortOrder.Text = "<Please Select>" OrElse cmbSecondarySortOrder.Text = "" Then
            rbtnAlwaysSortByAscending.Enabled = False
            rbtnAlwaysSortByDescending.Enabled = False
        Else
            rbtnAlwaysSortByAscending.Enabled = True
            rbtnAlwaysSortByDescending.Enabled = True
        End If
    End Sub

End Class
End Namespace
