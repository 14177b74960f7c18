''' <summary>
''' Turns internal action names into the labels shown in the designer's Actions grid, using two
''' separate shared lookups: one for button actions and one for redirect actions. Some button labels
''' also depend on the consumer string passed with the name. Names that no case lists fall back to a
''' generic label for buttons and are passed through unchanged for redirects.
''' </summary>
Public Class RenameCBFName

    Public Shared Function RenameButtonActions(ByVal cbfName As String, ByVal cbfConsumers As String) As String
        Select Case cbfName
            Case "AddRecord"
                Return "Add row to"
            Case "Search"
                Return "Apply search and filter to"
            Case "Custom", "PreviousInterval", "NextPageInterval", "CustomPostback", "PreviousPageInterval"
                Return "Custom"
            Case "DeleteRecord"
                ' The substring test is case-sensitive, so "RecordForm" or "GridRow" gives "Delete
                ' current record", while "grid" falls through to the selected-rows label.
                If cbfConsumers.Contains("Record") OrElse cbfConsumers.Contains("Row") Then
                    Return "Delete current record"
                Else
                    Return "Delete selected row(s) from"
                End If
            Case "ExpandCollapseRow"
                Return "Expand/ collapse table row"
            Case "ReportData"
                Return "Export data to PDF from"
            Case "ExportDataExcel"
                Return "Export data to Excel from"
            Case "ExportData"
                Return "Export data to CSV from"
            Case "ExportToWord"
                Return "Export data to Word from"
            Case "ImportCSV"
                Return "Import data"
            Case "PreviousPage"
                Return "Pagination"
            Case "ResetData"
                Return "Refresh page"
            Case "ResetFilters"
                Return "Reset filters"
            Case "UpdateData"
                ' Only the exact lowercase "page" counts here; "Page" or "pages" goes to the table
                ' or record label.
                If cbfConsumers = "page" Then
                    Return "Save data on page"
                Else
                    Return "Save data on table or record"
                End If

            Case "LogOut"
                Return "Sign out"
            Case "UpdatePanels"
                Return "Update related panel(s)"
            Case "None"
                Return "None"
            Case "Nothing"
                Return "None"
            ' In VB a Nothing name compares equal to "", so it also returns "None" here.
            Case "Redirect", ""
                Return "None"
            ' This case always matches, so it catches every name not listed above; for example
            ' "GoToPage" gives "Pagination" and "Print" gives "Custom".
            Case cbfName
                If cbfName.Contains("Page") Then
                    Return "Pagination"
                Else
                    Return "Custom"
                End If
        End Select
    End Function

    ' Rename the Actions
    Public Shared Function RenameRedirectActions(ByVal cbfName As String, ByVal cbfArgument As String) As String

        Select Case cbfName
            Case "Back"
                If cbfArgument <> "" Then
                    Return "Go back to the previous page"
                Else
                    Return "Go back to the previous page"
                End If
            Case "Close"
                Return "Close the browser window"
            ' Handle None action in Actions grid
            Case "None"
                Return "None"
            ' Unknown redirect names come back unchanged, so "Home" is shown as "Home".
            Case Else
                Return cbfName
        End Select
    End Function
End Class
