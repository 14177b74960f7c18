''' <summary>
''' Holds the columns being dragged, the insertion index (-1 until set) and the hit-test where the
''' selection began. After the drop, the clicked header is found again by applying its distance from
''' the first dragged column to the first inserted column.
''' </summary>
Public Class DragDropColumnInfo
    Private _draggedColumns As ArrayList
    Private _columnIndexToDrop As Integer
    Private _selectStartInfo As System.Windows.Forms.DataGridView.HitTestInfo
    Private _grid As Grid
    Private _firstColIndex As Integer
    Public Sub New(ByVal grid As Grid, ByVal draggedColumns As ArrayList, ByVal selectStartInfo As System.Windows.Forms.DataGridView.HitTestInfo)
        _grid = grid
        _draggedColumns = draggedColumns
        _columnIndexToDrop = -1
        _selectStartInfo = selectStartInfo
        ' Item 0 is read here, so the list must hold at least one column.
        _firstColIndex = CType(draggedColumns.Item(0), GridColumn).Index
    End Sub
    Public ReadOnly Property DraggedColumns() As ArrayList
        Get
            Return _draggedColumns
        End Get
    End Property
    Public Property ColumnIndexToDrop() As Integer
        Get
            Return _columnIndexToDrop
        End Get
        Set(ByVal Value As Integer)
            _columnIndexToDrop = Value
        End Set
    End Property
    Public Function GetSelectStartInfoAfterDrop(ByVal firstInsertedCol As GridColumn) As System.Windows.Forms.DataGridView.HitTestInfo
        Dim rect As Drawing.Rectangle
        ' Row -1 targets the header cell: first dragged column 2, clicked column 3 and first
        ' inserted column 6 give 6 + 3 - 2 = 7.
        rect = _grid.GetCellDisplayRectangle(firstInsertedCol.Index + _selectStartInfo.ColumnIndex - _firstColIndex, -1, True)
        Return _grid.HitTest(rect.X, rect.Y)
    End Function
End Class
