''' <summary>
''' Holds the rows being dragged, the insertion index (-1 until set) and the hit-test where the
''' selection began. After the drop, the clicked row header is found again by applying its distance
''' from the first dragged row to the first inserted row.
''' </summary>
Public Class DragDropRowInfo
    Private _draggedRows As ArrayList
    Private _rowIndexToDrop As Integer
    Private _leftClickedIndexOnSelection As Integer

    Private _firstRowIndex As Integer
    Private _grid As Grid
    Private _selectStartInfo As System.Windows.Forms.DataGridView.HitTestInfo
    Public Sub New(ByVal grid As Grid, ByVal draggedRows As ArrayList, ByVal selectStartInfo As System.Windows.Forms.DataGridView.HitTestInfo)
        _grid = grid
        _draggedRows = draggedRows
        _rowIndexToDrop = -1
        _selectStartInfo = selectStartInfo
        ' Item 0 is read here, so the list must hold at least one row.
        _firstRowIndex = CType(draggedRows.Item(0), GridRow).Index
    End Sub
    Public ReadOnly Property DraggedRows() As ArrayList
        Get
            Return _draggedRows
        End Get
    End Property
    Public ReadOnly Property LeftClickedIndexOnSelection() As Integer
        Get
            Return _leftClickedIndexOnSelection
        End Get
    End Property
    Public Property RowIndexToDrop() As Integer
        Get
            Return _rowIndexToDrop
        End Get
        Set(ByVal RowIndexToDrp As Integer)
            _rowIndexToDrop = RowIndexToDrp
        End Set
    End Property
    Public Function GetSelectStartInfoAfterDrop(ByVal firstInsertedRow As GridRow) As System.Windows.Forms.DataGridView.HitTestInfo
        Dim rect As Drawing.Rectangle
        ' Column -1 targets the row header: first dragged row 5, clicked row 6 and first inserted
        ' row 1 give 1 + 6 - 5 = 2.
        rect = _grid.GetCellDisplayRectangle(-1, firstInsertedRow.Index + _selectStartInfo.RowIndex - _firstRowIndex, True)
        Return _grid.HitTest(rect.X, rect.Y)
    End Function
End Class
