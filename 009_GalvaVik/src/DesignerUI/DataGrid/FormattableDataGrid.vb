' Sorts a permissions grid when its column headers are clicked, by rebuilding the bound table in
' the chosen order. OnMouseDown maps headers 1, 2, 3 and 5 to table column names and calls
' CustomSort, which keeps the current column and direction between clicks. SortColumn orders rows
' in a SortedList keyed on sort value and folder name, then copies each row into a fresh table.
' The grid's DataSource must be a DataView whose table has FolderName as its primary key.
Namespace DesignerUI.DataGrid
Friend Class FormattableDataGrid : Inherits System.Windows.Forms.DataGrid
    Private CurrentSortColumn As String = ""
    Private CurrentSortDir As String = ""
    Private Const ASC_STRING = "asc"
    Private Const DESC_STRING = "desc"

    ''' <summary>
    ''' MyBase.OnMouseDown is never called, so the grid's own mouse handling does not run for any
    ''' click. Column-0 header and resize clicks, row resizes and cells right of the first column
    ''' return at once.
    ''' </summary>
    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim MouseDownPoint As Point = New Point(e.X, e.Y)
        Dim hti As System.Windows.Forms.DataGrid.HitTestInfo
        hti = Me.HitTest(MouseDownPoint)
        If (hti.Type = System.Windows.Forms.DataGrid.HitTestType.ColumnHeader) AndAlso (hti.Column = 0) Then
            'When the header of the first column is clicked 
            Return
        ElseIf (hti.Type = System.Windows.Forms.DataGrid.HitTestType.ColumnResize) AndAlso (hti.Column = 0) Then
            'When the boundaries between the header text boxes is clicked
            Return
        ElseIf (hti.Type = System.Windows.Forms.DataGrid.HitTestType.RowResize) Then
            'When the boundaries between the rows is clicked
            Return
        ElseIf (hti.Type = System.Windows.Forms.DataGrid.HitTestType.Cell) AndAlso (hti.Column > 0) Then
            Return
        End If
        If (hti.Type = System.Windows.Forms.DataGrid.HitTestType.ColumnHeader) AndAlso (hti.Column = 1) Then
            CustomSort("PageName")
        End If
        If (hti.Type = System.Windows.Forms.DataGrid.HitTestType.ColumnHeader) AndAlso (hti.Column = 2) Then
            CustomSort("FolderName")
        End If
        If (hti.Type = System.Windows.Forms.DataGrid.HitTestType.ColumnHeader) AndAlso (hti.Column = 3) Then
            CustomSort("Permissions")
        End If
        ' Column 4's header has no sort mapping, so clicking it does nothing.
        If (hti.Type = System.Windows.Forms.DataGrid.HitTestType.ColumnHeader) AndAlso (hti.Column = 5) Then
            CustomSort("PermissionsCode")
        End If
    End Sub
    Friend Sub CustomSort(ByVal colName As String)
        Dim dv As DataView
        dv = CType(Me.DataSource, DataView)
        ' A repeat click on the same column flips the direction, and a new column always starts
        ' ascending: PageName, PageName, FolderName gives asc, desc, asc.
        If colName = CurrentSortColumn Then
            If CurrentSortDir = ASC_STRING Then
                CurrentSortDir = DESC_STRING
            Else
                CurrentSortDir = ASC_STRING
            End If
        Else
            CurrentSortColumn = colName
            CurrentSortDir = ASC_STRING
        End If
        Dim dt As DataTable
        dt = SortColumn(dv.Table, CurrentSortColumn, CurrentSortDir)
        Me.DataSource = Nothing
        dv = dt.DefaultView
        dv.AllowNew = False
        Me.DataSource = dv
    End Sub

    Private Function SortColumn(ByVal dt As DataTable, ByVal colName As String, _
    ByVal direction As String) As DataTable
        Dim dataRow As DataRow
        ' Keys pair the sort value with the folder name, so rows order by the sort value and
        ' equal sort values are ordered by folder. Both parts use culture-aware comparison.
        Dim SortedPermissions As SortedList = New SortedList(New SortKeyComparer())
        Dim SortedPageNav As DataTable = PageSecurityUtils.GetInitializedPageSecurityDataTable()
        For Each dataRow In dt.Rows
            Dim FolderName As String
            Dim PageName As String
            Dim FolderNamePageName As String()
            FolderName = CType(dataRow("FolderName"), String)
            PageName = CType(dataRow(colName), String)
            FolderNamePageName = New String() {PageName, FolderName}
            ' SortedList.Add throws on a key that compares equal to an existing one. That only
            ' happens when the sort values compare equal and the folder names are identical.
            SortedPermissions.Add(FolderNamePageName, FolderName)
        Next
        If direction = ASC_STRING Then
            'sort in ascending order
            Dim key As String()
            For Each key In SortedPermissions.Keys
                Dim FolderNameKey As String
                FolderNameKey = CType(SortedPermissions.Item(key), String)
                ' The stored folder name finds the original row through dt's primary key, and all
                ' its fields are copied into the new table.
                Dim datarowold As DataRow = dt.Rows.Find(FolderNameKey)
                Dim DestinationRow As DataRow = SortedPageNav.NewRow()
                PageSecurityUtils.CopyPageSecurityDataTableRow(datarowold, DestinationRow)
                SortedPageNav.Rows.Add(DestinationRow)
            Next
        Else
            'sort in descending order
            Dim idx As Integer
            Dim ridx As Integer
            ' Descending order walks the same ascending list from its last index down. With three
            ' keys endIdx is 2, so idx 0, 1, 2 reads keys 2, 1, 0.
            Dim endIdx As Integer = SortedPermissions.Keys.Count - 1

            For idx = 0 To endIdx
                ridx = endIdx - idx
                Dim FolderNameKey As String
                FolderNameKey = CType(SortedPermissions.Item(SortedPermissions.GetKey(ridx)), String)
                Dim datarowold As DataRow = dt.Rows.Find(FolderNameKey)
                Dim DestinationRow As DataRow = SortedPageNav.NewRow()
                PageSecurityUtils.CopyPageSecurityDataTableRow(datarowold, DestinationRow)
                SortedPageNav.Rows.Add(DestinationRow)
            Next
        End If
        Return SortedPageNav
    End Function

    Private Class SortKeyComparer : Implements IComparer
        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            Dim a As String() = CType(x, String())
            Dim b As String() = CType(y, String())
            ' Folder names that compare equal under culture rules fall through to the ordinal
            ' comparison, which separates strings the culture treats as equal. This keeps keys
            ' with distinct folder names distinct.
            Dim result As Integer = String.Compare(a(0), b(0))
            If result = 0 Then result = String.Compare(a(1), b(1))
            If result = 0 Then result = String.CompareOrdinal(a(1), b(1))
            Return result
        End Function
    End Class
End Class ' FormattableDataGrid

End Namespace
