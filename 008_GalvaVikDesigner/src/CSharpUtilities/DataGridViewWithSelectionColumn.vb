Imports System.Windows.Forms

Namespace Global.GalvaVik.CSharpUtilities.CustomControls

    ''' <summary>
    ''' A grid whose first column is a check box that picks the row: GetSelectedRow gives the rows
    ''' ticked there, ClearRows empties the grid.
    ''' </summary>
    Public Class DataGridViewWithSelectionColumn
        Inherits DataGridView

        Public Function GetSelectedRow() As List(Of DataGridViewRow)
            Dim picked As New List(Of DataGridViewRow)
            If Me.ColumnCount = 0 Then Return picked
            Me.EndEdit()
            For Each row As DataGridViewRow In Me.Rows
                If Not row.IsNewRow AndAlso row.Cells(0).Value IsNot Nothing AndAlso CBool(row.Cells(0).Value) Then picked.Add(row)
            Next
            Return picked
        End Function

        Public Sub ClearRows()
            Me.Rows.Clear()
        End Sub
    End Class

End Namespace
