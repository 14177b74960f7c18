''' <summary>
''' Extends DataGridViewRow with a row-level attribute set, an optional section-header mode, and
''' checks for cells merged across its top or bottom edge. Attributes move in and out through
''' RowControl objects, with the section type taken from the owning Grid and the defaults from its
''' LayoutManager. Normal rows are at least 34 pixels high and section headers exactly 25, which
''' UpdateRowHeight reapplies. Neighbour lookups and section queries go through the Grid, so the row
''' must belong to one.
''' </summary>
Public Class GridRow
    Inherits DataGridViewRow

    Public Sub New()
        MyBase.New()
        MyBase.HeaderCell = New RowHeaderCell()
        Me.Height = 34
    End Sub

    Private _aboveLayoutName As String = ""
    Private _belowLayoutName As String = ""

    Private _attributes() As AttributeType
    Private _selected As Boolean = False

    Private _toBeCutOrPasted As Boolean
    Private _isSectionHeaer As Boolean
    Private _sectionHeaderText As String = ""
    Private _rowSectionType As RowSectionType

    Public ReadOnly Property IsSectionHeader() As Boolean
        Get
            Return _isSectionHeaer
        End Get
    End Property
    Public ReadOnly Property SectionHeaderText() As String
        Get
            Return _sectionHeaderText
        End Get
    End Property

    ''' <summary>
    ''' Marks the row as a section header. No member of this class clears the flag again, and 25
    ''' pixels is the height UpdateRowHeight keeps for such rows.
    ''' </summary>
    Public Sub SetAsSectionHeader(ByVal sectionHeaderText As String, ByVal sectionType As RowSectionType)
        _isSectionHeaer = True
        _sectionHeaderText = sectionHeaderText
        Me.Height = 25
        _rowSectionType = sectionType
    End Sub

    ''' <summary>
    ''' Passes the attributes through SetAttributes with ignoreId False, so an id in the RowControl
    ''' replaces the row's own id.
    ''' </summary>
    Sub SetRowControl(ByVal rowCtrl As RowControl)
        SetAttributes(rowCtrl.RowAttributes, False)
        _rowSectionType = rowCtrl.Type
    End Sub
    ''' <summary>
    ''' Takes the section type from Grid.GetRowSection rather than from the stored section type, so
    ''' the row must be in a Grid.
    ''' </summary>
    Function GetRowControl() As RowControl
        Dim _rowCtrl As RowControl
        _rowCtrl = New RowControl()
        _rowCtrl.RowAttributes = _attributes
        _rowCtrl.Type = Me.Grid.GetRowSection(Me)
        Return _rowCtrl
    End Function
    ''' <summary>
    ''' Builds a RowControl whose attributes are the LayoutManager's defaults for this row's
    ''' section, ignoring the row's own attributes.
    ''' </summary>
    Function GetDefaultRowControl() As RowControl
        Dim _rowCtrl As RowControl
        _rowCtrl = New RowControl()
        Dim sectionType As RowSectionType = Me.Grid.GetRowSection(Me)
        Dim attributes() As AttributeType = Me.Grid.LayoutManager.GetRowAttribute(sectionType)
        _rowCtrl.RowAttributes = attributes
        _rowCtrl.Type = sectionType
        Return _rowCtrl
    End Function

    ''' <summary>
    ''' Nothing resets the row to an empty attribute array. Otherwise the input first goes through a
    ''' temporary RowControl's ClonnedAttributes. With ignoreId the row keeps its current id: if the
    ''' row has id r1 and the input has id x, the result holds r1, and if the row has no id, any
    ''' incoming id is removed.
    ''' </summary>
    Public Sub SetAttributes(ByVal attributes() As AttributeType, ByVal ignoreId As Boolean)
        If attributes Is Nothing Then
            _attributes = CType((New ArrayList()).ToArray(GetType(AttributeType)), AttributeType())
            Exit Sub
        End If
        Dim tempRowCtrl As New RowControl
        tempRowCtrl.RowAttributes = attributes
        attributes = tempRowCtrl.ClonnedAttributes()

        If ignoreId Then
            If AttributeType.HasAttribute(Me._attributes, "id") Then
                AttributeType.AddOrUpdateAttribute(attributes, "id", AttributeType.GetAttributeValue(Me._attributes, "id"))
            Else
                AttributeType.RemoveAttribute(attributes, "id")
            End If
        End If
        _attributes = attributes
    End Sub

    ReadOnly Property Attributes() As AttributeType()
        Get
            Return _attributes
        End Get
    End Property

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
    ''' True when a non-section-header cell of this row is covered by a SpannedBy cell that starts
    ''' in an earlier row.
    ''' </summary>
    Function HasCellMergeToTop() As Boolean
        For Each cell As GridCell In Me.Cells
            If Not cell.IsSectionHeader AndAlso _
               cell.SpannedBy.RowIndex < Index Then
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' With SpannedBy at row 5 and RowSpan 2 (rows 5 and 6), row 5 gives 2+5 &gt; 6, so True, and
    ''' row 6 gives 7 &gt; 7, so False, although row 6 reports a merge to the top.
    ''' </summary>
    Function HasCellMergeToBottom() As Boolean
        For Each cell As GridCell In Me.Cells
            If Not cell.IsSectionHeader AndAlso _
               cell.SpannedBy.RowSpan + cell.SpannedBy.RowIndex > Index + 1 Then
                Return True
            End If
        Next
        Return False
    End Function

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

    Public ReadOnly Property AboveRow() As GridRow
        Get
            If Me.Index > 0 Then
                Return Me.Grid.GetRow(Me.Index - 1)
            End If
            Return Nothing
        End Get
    End Property
    Public ReadOnly Property BelowRow() As GridRow
        Get
            If Me.Index + 1 < Me.DataGridView.RowCount Then
                Return Me.Grid.GetRow(Me.Index + 1)
            End If
            Return Nothing
        End Get
    End Property

    Public Function GetCells() As ArrayList
        Dim cells As New ArrayList
        Dim cell As GridCell
        For Each cell In Me.Cells
            cells.Add(cell)
        Next

        Return cells
    End Function

    Public Function GetSelectedCell() As ArrayList
        Dim cells As New ArrayList
        Dim cell As GridCell
        For Each cell In Me.Cells
            If cell.Selected Then
                cells.Add(cell)
            End If
        Next

        Return cells
    End Function

    ''' <summary>
    ''' Section headers are pinned to 25 whatever their cells need. Other rows take the largest
    ''' RequiredHeight, never under 34, with CInt rounding the result.
    ''' </summary>
    Public Sub UpdateRowHeight()
        If IsSectionHeader Then
            If Me.Height <> 25 Then
                Me.Height = 25
            End If
            Exit Sub
        End If

        Dim cells As ArrayList = GetCells()
        Dim h As Single = 34
        Dim cell As GridCell
        For Each cell In cells
            If cell.RequiredHeight > h Then
                h = cell.RequiredHeight
            End If
        Next
        If Me.Height <> h Then
            Me.Height = CInt(h)
        End If
    End Sub
End Class
