''' <summary>
''' Extends the text-box column with a custom header cell and a GridCell template, and keeps its own
''' selection and cut/copy flags. It reports whether merged cells cross its left or right edge, and
''' widens itself to fit the widest cell. The merge checks, cell lists, neighbour lookups and width
''' update all reach other rows and columns through the owning Grid, so they need the column to be
''' added to a Grid first.
''' </summary>
Public Class GridColumn
    Inherits DataGridViewTextBoxColumn

    ''' <summary>
    ''' Every column starts read-only, unsortable and 114 pixels wide, which is also the floor that
    ''' UpdateColumnWidth never goes below.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        Me.ReadOnly = True
        MyBase.HeaderCell = New ColumnHeaderCell()
        Me.SortMode = DataGridViewColumnSortMode.NotSortable
        AutoSizeMode = DataGridViewAutoSizeColumnMode.None
        MyBase.Width = 114
    End Sub

    Public Overrides Property CellTemplate() As DataGridViewCell
        Get
            Return _cellTemplate
        End Get
        Set(ByVal Value As DataGridViewCell)
            MyBase.CellTemplate = Value
        End Set
    End Property

    Private _selected As Boolean
    ''' <summary>
    ''' Shadows the base Selected, so this flag is separate from the DataGridView's own column
    ''' selection and is seen only through a GridColumn reference.
    ''' </summary>
    Public Shadows Property Selected() As Boolean
        Get
            Return _selected
        End Get
        Set(ByVal value As Boolean)
            If value = _selected Then Exit Property
            _selected = value
        End Set
    End Property

    ''' <summary>
    ''' True when, in any row, a non-section-header cell of this column is covered by a SpannedBy
    ''' cell that starts in an earlier column. Section-header cells are skipped here and in
    ''' HasCellMergeToRight.
    ''' </summary>
    Function HasCellMergeToLeft() As Boolean
        For Each row As GridRow In Me.DataGridView.Rows
            Dim cell As GridCell
            cell = row.Cells(Index)
            If Not cell.IsSectionHeader AndAlso _
               cell.SpannedBy.ColumnIndex < Index Then
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Checks whether a span crosses the right edge. With SpannedBy at column 2 and CellSpan 3
    ''' (columns 2 to 4), column 3 gives 3+2 &gt; 4, so True, while column 4 gives 5 &gt; 5, so
    ''' False.
    ''' </summary>
    Function HasCellMergeToRight() As Boolean
        For Each row As GridRow In Me.DataGridView.Rows
            Dim cell As GridCell
            cell = row.Cells(Index)
            If Not cell.IsSectionHeader AndAlso _
               cell.SpannedBy.CellSpan + cell.SpannedBy.ColumnIndex > Index + 1 Then
                Return True
            End If
        Next
        Return False
    End Function

    Private _toBeCutOrPasted As Boolean
    Public Property ToBeCopyOrCut() As Boolean
        Get
            Return _toBeCutOrPasted
        End Get
        Set(ByVal value As Boolean)
            If value = _toBeCutOrPasted Then Exit Property
            _toBeCutOrPasted = value
        End Set
    End Property

    Public ReadOnly Property Grid() As Grid
        Get
            Return CType(Me.DataGridView, Grid)
        End Get
    End Property

    Public Function GetCells() As ArrayList
        Dim cells As New ArrayList
        For Each row As GridRow In Me.Grid.Rows
            cells.Add(Me.Grid.GetCell(row.Index, Me.Index))
        Next

        Return cells
    End Function

    Public Function GetSelectedCell() As ArrayList
        Dim cells As New ArrayList
        For Each row As GridRow In Me.Grid.Rows
            If Me.Grid.GetCell(row.Index, Me.Index).Selected Then
                cells.Add(Me.Grid.GetCell(row.Index, Me.Index))
            End If
        Next

        Return cells
    End Function

    Public ReadOnly Property LeftColumn() As GridColumn
        Get
            If Me.Index > 0 Then
                Return Me.Grid.GetColumn(Me.Index - 1)
            End If
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property RightColumn() As GridColumn
        Get
            If Me.Index + 1 < Me.DataGridView.ColumnCount Then
                Return CType(Me.Grid.Columns.Item(Me.Index + 1), GridColumn)
            End If
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Takes the largest RequiredWidth among the column's cells, never less than 114. CInt rounds a
    ''' fractional result, so 150.6 becomes 151.
    ''' </summary>
    Public Sub UpdateColumnWidth()
        Dim cells As ArrayList = GetCells()
        Dim h As Single = 114
        Dim cell As GridCell
        For Each cell In cells
            If cell.RequiredWidth > h Then
                h = cell.RequiredWidth
            End If
        Next
        If MyBase.Width <> h Then
            MyBase.Width = CInt(h)
        End If
    End Sub

    Private _cellTemplate As DataGridViewCell = New GridCell
    Private _autoResize As Boolean = False
End Class
