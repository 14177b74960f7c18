' Draws a text column cell in blue when the row's flag column is true; otherwise the base text
' column draws it. The flag column is given by index when the style is built.
Namespace DesignerUI.DataGrid
Friend Class DataGridFormattableTextBoxColumn : Inherits DataGridTextBoxColumn
    Private _PermissionChangedColumnNumber As Integer
    Friend Sub New(ByVal PermissionChangedColumnNumber As Integer)
        _PermissionChangedColumnNumber = PermissionChangedColumnNumber
    End Sub
    Protected Overloads Overrides Sub Paint(ByVal g As Graphics, ByVal bounds As Rectangle, ByVal source As CurrencyManager, ByVal rowNum As Integer, ByVal backBrush As Brush, ByVal foreBrush As Brush, ByVal alignToRight As Boolean)
        Try
            Dim rowView As DataRowView = CType(source.List(rowNum), DataRowView)
            ' When the flag is set, the background is filled and the value is drawn from the
            ' cell's top-left corner, so the column's alignment and the passed foreground brush
            ' are not used.
            If rowView(_PermissionChangedColumnNumber) = True Then
                g.FillRectangle(backBrush, bounds)
                g.DrawString(Me.GetColumnValueAtRow(source, rowNum).ToString, Me.DataGridTableStyle.DataGrid.Font, Brushes.Blue, bounds.X, bounds.Y)
            Else
                MyBase.Paint(g, bounds, source, rowNum, backBrush, foreBrush, alignToRight)
            End If
        Catch ex As Exception
        End Try
    End Sub
End Class
End Namespace
