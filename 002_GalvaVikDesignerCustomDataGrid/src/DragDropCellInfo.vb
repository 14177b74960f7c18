''' <summary>
''' Records a rectangular block of cells being dragged in a Grid, with its top-left cell and size at
''' drag start, plus a drop rectangle set later through properties. Once the drop bounds are set,
''' the clicked cell and its hit-test info are recomputed by shifting the original click by the same
''' offset as the block. Selection can then restart at the moved click.
''' </summary>
Public Class DragDropCellInfo
    Private _draggedLayout As DataLayout
    Private _topRowIndexToDrop As Integer
    Private _bottomRowIndexToDrop As Integer
    Private _leftColumnIndexToDrop As Integer
    Private _rightColumnIndexToDrop As Integer
    Private _topRowIndexDragging As Integer
    Private _leftColumnIndexDragging As Integer
    Private _rowCount As Integer
    Private _colCount As Integer
    Private _selectStartInfo As System.Windows.Forms.DataGridView.HitTestInfo
    Private _grid As Grid
    Public Sub New(ByVal grid As Grid, ByVal draggedLayout As DataLayout, ByVal topRowIndexDragging As Integer, ByVal leftColumnIndexDragging As Integer, ByVal rowCount As Integer, ByVal colCount As Integer, ByVal selectStartInfo As System.Windows.Forms.DataGridView.HitTestInfo)
        _grid = grid
        _draggedLayout = draggedLayout
        ' The four drop bounds start at -1, meaning no target yet; GetLeftClickCellAfterDrop reads
        ' TopRowIndexToDrop and LeftColumnIndexToDrop, so set both before calling it.
        _topRowIndexToDrop = -1
        _bottomRowIndexToDrop = -1
        _leftColumnIndexToDrop = -1
        _rightColumnIndexToDrop = -1
        _topRowIndexDragging = topRowIndexDragging
        _leftColumnIndexDragging = leftColumnIndexDragging
        _rowCount = rowCount
        _colCount = colCount
        ' Its row and column give the clicked cell that the after-drop methods move along with the
        ' block.
        _selectStartInfo = selectStartInfo
    End Sub
    Public Property TopRowIndexToDrop() As Integer
        Get
            Return _topRowIndexToDrop
        End Get
        Set(ByVal Value As Integer)
            _topRowIndexToDrop = Value
        End Set
    End Property
    Public Property BottomRowIndexToDrop() As Integer
        Get
            Return _bottomRowIndexToDrop
        End Get
        Set(ByVal Value As Integer)
            _bottomRowIndexToDrop = Value
        End Set
    End Property
    Public Property LeftColumnIndexToDrop() As Integer
        Get
            Return _leftColumnIndexToDrop
        End Get
        Set(ByVal Value As Integer)
            _leftColumnIndexToDrop = Value
        End Set
    End Property
    Public Property RightColumnIndexToDrop() As Integer
        Get
            Return _rightColumnIndexToDrop
        End Get
        Set(ByVal Value As Integer)
            _rightColumnIndexToDrop = Value
        End Set
    End Property
    Public ReadOnly Property DraggedLayout() As DataLayout
        Get
            Return _draggedLayout
        End Get
    End Property
    Public ReadOnly Property TopRowIndexDragging() As Integer
        Get
            Return _topRowIndexDragging
        End Get
    End Property
    Public ReadOnly Property BottomRowIndexDragging() As Integer
        Get
            ' This is the inclusive last row: a block starting at row 3 with 2 rows ends at 3 + 2
            ' - 1 = 4.
            Return _topRowIndexDragging + _rowCount - 1
        End Get
    End Property
    Public ReadOnly Property LeftColumnIndexDragging() As Integer
        Get
            Return _leftColumnIndexDragging
        End Get
    End Property
    Public ReadOnly Property RightColumnIndexDragging() As Integer
        Get
            Return _leftColumnIndexDragging + _colCount - 1
        End Get
    End Property
    Public ReadOnly Property DraggingRowSize() As Integer
        Get
            Return _rowCount
        End Get
    End Property
    Public ReadOnly Property DraggingColumnSize() As Integer
        Get
            Return _colCount
        End Get
    End Property
    Public Function GetLeftClickCellAfterDrop() As GridCell
        ' This keeps the click's offset inside the block. Dragging from top 3, left 1 with the
        ' click at row 4, column 2, and dropping at top 7, left 5 gives row 7 + 4 - 3 = 8 and
        ' column 5 + 2 - 1 = 6.
        Return _grid.GetCell(_topRowIndexToDrop + _selectStartInfo.RowIndex - TopRowIndexDragging, _leftColumnIndexToDrop + _selectStartInfo.ColumnIndex - LeftColumnIndexDragging)
    End Function
    Public Function GetSelectStartInfoAfterDrop() As System.Windows.Forms.DataGridView.HitTestInfo
        Dim cell As GridCell
        Dim rect As Drawing.Rectangle
        cell = GetLeftClickCellAfterDrop()
        rect = _grid.GetCellDisplayRectangle(cell.ColumnIndex, cell.RowIndex, True)
        ' Hit-tests the top-left corner of the moved cell's display rectangle, so the result
        ' describes that cell where the grid now shows it.
        Return _grid.HitTest(rect.X, rect.Y)
    End Function
End Class
