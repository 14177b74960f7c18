' Custom header cell for the Grid control. It shades the header when its column is selected or
' holds selected cells, and draws a 2-pixel black line where a dragged column would drop. The
' Grid, neighbour-header and Column accessors cast through the owning DataGridView, so they assume
' the cell sits in a Grid whose columns all use this header type.
Imports System.Windows.Forms

Public Class ColumnHeaderCell
    Inherits DataGridViewColumnHeaderCell

    Public Sub New()
    End Sub

    Public ReadOnly Property Grid() As Grid
        Get
            Return CType(Me.DataGridView, Grid)
        End Get
    End Property

    Public ReadOnly Property LeftHeaderCell() As ColumnHeaderCell
        Get
            ' The first column has no left neighbour, so Nothing is returned.
            If Me.ColumnIndex > 0 Then
                Return (CType(Me.Grid.Columns(Me.ColumnIndex - 1).HeaderCell, ColumnHeaderCell))
            End If
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property RightHeaderCell() As ColumnHeaderCell
        Get
            ' For the last column, ColumnIndex + 1 equals ColumnCount, so Nothing is returned.
            If Me.ColumnIndex + 1 < Me.DataGridView.ColumnCount Then
                Return (CType(Me.Grid.Columns(Me.ColumnIndex + 1).HeaderCell, ColumnHeaderCell))
            End If
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property Column() As GridColumn
        Get
            Return Grid.GetColumn(Me.ColumnIndex)
        End Get
    End Property

    Protected Overrides Sub Paint(ByVal graphics As System.Drawing.Graphics, ByVal clipBounds As System.Drawing.Rectangle, ByVal cellBounds As System.Drawing.Rectangle, ByVal colIndex As Integer, ByVal cellState As System.Windows.Forms.DataGridViewElementStates, ByVal value As Object, ByVal formattedValue As Object, ByVal errorText As String, ByVal cellStyle As System.Windows.Forms.DataGridViewCellStyle, ByVal advancedBorderStyle As System.Windows.Forms.DataGridViewAdvancedBorderStyle, ByVal paintParts As System.Windows.Forms.DataGridViewPaintParts)
        ' The state is reduced to Visible only, so the base paint never draws its own selected
        ' look; the highlight comes only from the BackColor set below.
        cellState = DataGridViewElementStates.Visible
        Dim column As GridColumn = DirectCast(Me.DataGridView, Grid).GetColumn(Me.ColumnIndex)
        If column.Selected Then
            cellStyle.BackColor = Color.FromArgb(248, 214, 152)
        End If
        ' Either test gives the same colour, so a single selected cell is enough to highlight the
        ' header.
        If column.GetSelectedCell.Count > 0 Then
            cellStyle.BackColor = Color.FromArgb(248, 214, 152)
        End If
        MyBase.Paint(graphics, clipBounds, cellBounds, colIndex, cellState, value, formattedValue, errorText, cellStyle, advancedBorderStyle, paintParts)

        Dim leftBorder As Boolean = False
        Dim rightBorder As Boolean = False
        ' ColumnIndexToDrop marks a gap before that index; a value of 3 draws the left edge of
        ' column 3 and the right edge of column 2, so the marker shows on both sides of the gap.
        If Me.Grid.DragDropColumnInfo IsNot Nothing AndAlso Me.Grid.DragDropColumnInfo.ColumnIndexToDrop = Me.ColumnIndex Then
            leftBorder = True
        End If
        If Me.Grid.DragDropColumnInfo IsNot Nothing AndAlso Me.Grid.DragDropColumnInfo.ColumnIndexToDrop = (Me.ColumnIndex + 1) Then
            rightBorder = True
        End If

        Dim pen As New Pen(Color.Black, 2S)
        If leftBorder Then
            ' The line sits 1 pixel inside the cell so the 2-pixel pen stays within its bounds.
            graphics.DrawLine(pen, Convert.ToSingle(cellBounds.X + 1), Convert.ToSingle(cellBounds.Y), Convert.ToSingle(cellBounds.X + 1), Convert.ToSingle(cellBounds.Y + cellBounds.Height))
        End If
        If rightBorder Then
            graphics.DrawLine(pen, Convert.ToSingle(cellBounds.X + cellBounds.Width - 1), Convert.ToSingle(cellBounds.Y), Convert.ToSingle(cellBounds.X + cellBounds.Width - 1), Convert.ToSingle(cellBounds.Y + cellBounds.Height))
        End If
        pen.Dispose()
    End Sub

End Class
