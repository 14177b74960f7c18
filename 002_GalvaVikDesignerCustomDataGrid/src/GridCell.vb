' Renders a DataGridView text cell whose text is markup parsed into tags, showing each top-level
' tag that has an identifier as a stacked label that can be hit-tested, selected and edited.
' SetValue is the hub: each assignment to Value that changes the text reparses it with a fresh
' parser, rebuilds the identifier and tag arrays, and restores the tag selection by identifier. It
' also recomputes the cached formatted string and size hints that GetFormattedValue, Paint and the
' mouse lookups read. Editing methods such as RemoveTag, InsertTagBefore and AddTag change the
' text and write it back through Value, so that refresh runs after every edit. Merged cells are
' expressed by pointing SpannedBy at the covering cell, whose rowspan and colspan attributes drive
' Border and the outline drawing in Paint.
Imports System.Drawing
Imports System.Windows.Forms

Public Class GridCell
    Inherits DataGridViewTextBoxCell

    ''' <summary>
    ''' Identifier text of each displayed tag, index-aligned with _displayedTags because SetValue
    ''' fills both from the same loop; it starts as an empty array so the length checks in
    ''' hit-testing need no null check.
    ''' </summary>
    Private _formattedStringArray() As String = New ArrayList().ToArray(GetType(String))
    Private _formattedValueString As String = ""

    ''' <summary>
    ''' Top-level tags that carry an identifier, in parse order; Paint draws one label per entry,
    ''' and TagsWithIndentifiers and GetTagIndex index into this same array.
    ''' </summary>
    Private _displayedTags() As Parser.Tag = New ArrayList().ToArray(GetType(Parser.Tag))
    ''' <summary>
    ''' Size hints recomputed by SetValue; 34 is also the floor SetValue enforces on the height.
    ''' </summary>
    Private _requiredWidth As Integer = 114
    Private _requiredHeight As Integer = 34

    Private _selected As Boolean
    ''' <summary>
    ''' The cell that covers this one in a merge; a cell that is not merged points to itself, which
    ''' the constructor sets up.
    ''' </summary>
    Private _spannedBy As GridCell

    ''' <summary>
    ''' Current tag selection: element 0 is the tag chosen through SetSelectedTag and the rest are
    ''' the tags the parser returns as related to it; an empty list means no tag is selected.
    ''' </summary>
    Private _selectedTags As ArrayList
    ''' <summary>
    ''' Shared by every GridCell and built by the first cell constructed, so later changes to one
    ''' cell's Style do not reach these.
    ''' </summary>
    Private Shared _selectedStyle As DataGridViewCellStyle
    Private Shared _headerStyle As DataGridViewCellStyle

    ''' <summary>
    ''' Markup attributes of the cell, including rowspan and colspan, which RowSpan and CellSpan
    ''' read and write.
    ''' </summary>
    Private _attributes() As AttributeType

    ''' <summary>
    ''' Parser holding the tree of the current cell text; SetValue replaces it whenever the text
    ''' changes, and lookups by id go through it.
    ''' </summary>
    Private _parser As New Parser.ASPXParser

    ''' <summary>
    ''' Each label row is _fontHeight + _cellTextSpace = 25 pixels tall; Paint,
    ''' GetTagIndexUnderMouse and SetValue all use this same pitch, so changing either field moves
    ''' drawing, hit-testing and sizing together.
    ''' </summary>
    Private _cellTextSpace As Integer = 10
    Private _fontHeight As Integer = 15

    ''' <summary>
    ''' Gives this cell a padding of 7 on each side, top-left alignment, wrapping and a 13-pixel
    ''' Arial font; the left padding of 7 is also the horizontal offset GetTagIndexUnderMouse
    ''' subtracts.
    ''' </summary>
    Public Sub New()
        Me.Style.Padding = New Padding(7, 7, 7, 7)
        Me.Style.Alignment = DataGridViewContentAlignment.TopLeft
        ' Self-reference marks the cell as unmerged; because the value is Me, the setter leaves
        ' the spans untouched.
        Me.SpannedBy = Me
        Me.Style.WrapMode = DataGridViewTriState.True
        Me.Style.Font = New System.Drawing.Font("Arial", 13, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))

        ' Only the first constructed cell creates the shared styles; the selected style copies
        ' that cell's padding, alignment, wrap and font and changes only the back color.
        If _selectedStyle Is Nothing Then
            _selectedStyle = New DataGridViewCellStyle(Me.Style)
            _selectedStyle.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(245, Byte), Integer))
        End If

        If _headerStyle Is Nothing Then
            _headerStyle = New DataGridViewCellStyle()
            _headerStyle.Padding = New Padding(0, 0, 0, 0)
            _headerStyle.BackColor = ControlPaint.Light(Color.Gray, 1.95F)
            _headerStyle.ForeColor = Color.Black
            _headerStyle.Alignment = DataGridViewContentAlignment.TopLeft
            _headerStyle.WrapMode = DataGridViewTriState.False
            _headerStyle.ForeColor = System.Drawing.Color.SlateGray
            _headerStyle.Font = New System.Drawing.Font("Arial", 13, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        End If

        _selectedTags = New ArrayList
    End Sub

    Public Shared ReadOnly Property SelectedStyle() As DataGridViewCellStyle
        Get
            Return _selectedStyle
        End Get
    End Property

    Public Property StringValue() As String
        Get
            ' Maps an unset value to an empty string, so callers can compare and trim without null
            ' checks.
            If (Me.Value Is Nothing) Then
                Return ""
            End If
            Return Me.Value.ToString()
        End Get
        Set(ByVal Value As String)
            Me.Value = Value
        End Set
    End Property

#Region " Border Properties "
    Public ReadOnly Property AboveCell() As GridCell
        Get
            ' Returns Nothing on the first row; the CType expects every cell in the grid to be a
            ' GridCell, as do the other neighbor properties.
            If Me.RowIndex > 0 Then
                Return CType(Me.DataGridView.Rows(Me.RowIndex - 1).Cells(Me.ColumnIndex), GridCell)
            End If
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property BelowCell() As GridCell
        Get
            ' Returns Nothing on the last row, which Paint and IsMergedToBottom treat as an outer
            ' edge.
            If Me.RowIndex + 1 < Me.DataGridView.RowCount Then
                Return CType(Me.DataGridView.Rows(Me.RowIndex + 1).Cells(Me.ColumnIndex), GridCell)
            End If
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property LeftCell() As GridCell
        Get
            If (Me.ColumnIndex > 0) Then
                Return CType(Me.DataGridView.Rows(Me.RowIndex).Cells(Me.ColumnIndex - 1), GridCell)
            End If
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property RightCell() As GridCell
        Get
            If (Me.ColumnIndex + 1 < Me.DataGridView.ColumnCount) Then
                Return CType(Me.DataGridView.Rows(Me.RowIndex).Cells(Me.ColumnIndex + 1), GridCell)
            End If
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property IsMergedToTop() As Boolean
        Get
            Dim aboveCell As GridCell = Me.AboveCell
            If (aboveCell Is Nothing) Then
                Return False
            End If

            ' Two cells count as merged when they share the same covering cell by reference, so
            ' two separate merges that touch are still distinct.
            If aboveCell.SpannedBy IsNot Me.SpannedBy Then
                Return False
            End If
            Return True
        End Get
    End Property

    Public ReadOnly Property IsMergedToBottom() As Boolean
        Get
            Dim belowCell As GridCell = Me.BelowCell
            If (belowCell Is Nothing) Then
                Return False
            End If

            If belowCell.SpannedBy IsNot Me.SpannedBy Then
                Return False
            End If
            Return True
        End Get
    End Property

    Public ReadOnly Property IsMergedToLeft() As Boolean
        Get
            Dim leftCell As GridCell = Me.LeftCell
            If (leftCell Is Nothing) Then
                Return False
            End If

            If leftCell.SpannedBy IsNot Me.SpannedBy Then
                Return False
            End If
            Return True
        End Get
    End Property

    Public ReadOnly Property IsMergedToRight() As Boolean
        Get
            Dim rightCell As GridCell = Me.RightCell
            If (rightCell Is Nothing) Then
                Return False
            End If

            If rightCell.SpannedBy IsNot Me.SpannedBy Then
                Return False
            End If
            Return True
        End Get
    End Property
#End Region

    ''' <summary>
    ''' DirectCast requires the owning DataGridView to be a Grid; Row, Column, IsSectionHeader and
    ''' Paint all depend on it.
    ''' </summary>
    Public ReadOnly Property Grid() As Grid
        Get
            Return DirectCast(Me.DataGridView(), Grid)
        End Get
    End Property

    Public ReadOnly Property Row() As GridRow
        Get
            Return Me.Grid.GetRow(RowIndex)
        End Get
    End Property
    Public ReadOnly Property Column() As GridColumn
        Get
            Return Me.Grid.GetColumn(ColumnIndex)
        End Get
    End Property

    Public ReadOnly Property IsSectionHeader() As Boolean
        Get
            ' A missing row counts as not a header.
            Return (Row IsNot Nothing AndAlso Row.IsSectionHeader)
        End Get
    End Property

    Public ReadOnly Property RequiredWidth() As Integer
        Get
            Return _requiredWidth
        End Get
    End Property
    Public ReadOnly Property RequiredHeight() As Integer
        Get
            Return _requiredHeight
        End Get
    End Property

    Public ReadOnly Property Border() As Border
        Get
            ' Each side is set only where this cell lies on the matching edge of its merged block.
            ' For example, a covering cell at row 2 with RowSpan 3 spans rows 2 to 4: Top is set
            ' only on row 2, and Bottom only where 3 + 2 = RowIndex + 1, that is on row 4.
            Dim cellBorder As New Border(False)
            If Me.SpannedBy.RowIndex = Me.RowIndex Then
                cellBorder.Top = True
            End If
            If Me.SpannedBy.ColumnIndex = Me.ColumnIndex Then
                cellBorder.Left = True
            End If
            If Me.SpannedBy.RowSpan + Me.SpannedBy.RowIndex = Me.RowIndex + 1 Then
                cellBorder.Bottom = True
            End If
            If Me.SpannedBy.CellSpan + Me.SpannedBy.ColumnIndex = Me.ColumnIndex + 1 Then
                cellBorder.Right = True
            End If
            Return cellBorder
        End Get
    End Property


    Public Property SpannedBy() As GridCell
        Get
            Return _spannedBy
        End Get
        Set(ByVal Value As GridCell)
            _spannedBy = Value

            ' A covered cell never keeps its own span: resetting to 1 removes its rowspan and
            ' colspan attributes, so only the covering cell describes the block.
            If (Me.SpannedBy IsNot Me) Then
                Me.RowSpan = 1
                Me.CellSpan = 1
            End If
        End Set
    End Property

    Public Overrides Property Selected() As Boolean
        Get
            Return _selected
        End Get
        Set(ByVal Value As Boolean)
            ' Selection is held in a private flag rather than the base state; unselecting also
            ' drops any tag selection, so a deselected cell never shows highlighted tags.
            If (Value <> _selected) Then
                _selected = Value

                If Not Value Then
                    SetSelectedTag(-1)
                End If
            End If
        End Set
    End Property

    Public Sub SetSelectedTag(ByVal index As Integer)
        ' A negative index means clear the selection.
        If index < 0 Then
            _selectedTags.Clear()
            Return
        End If

        ' Reselecting the tag that is already first leaves the selection, including its related
        ' tags, unchanged.
        If (Not GetSelectedTag() Is Nothing) AndAlso (GetTagIndex(GetSelectedTag()) = index) Then
            Return
        End If

        If _selectedTags.Count > 0 Then
            _selectedTags.Clear()
        End If

        Try
            ' An out-of-range index leaves the selection empty, since it was cleared just above.
            If index < 0 OrElse index >= TagsWithIndentifiers.Length Then
                Return
            End If

            Dim newLinesToRemove As ArrayList, newTags As New ArrayList
            ' The chosen tag goes first so GetSelectedTag and the rounded top corners in Paint
            ' find it at position 0, followed by the related tags returned by the parser.
            newLinesToRemove = _parser.GetAllGenOrASPXTags(TagsWithIndentifiers(index))

            newTags.Add(TagsWithIndentifiers(index))
            newTags.AddRange(newLinesToRemove)
            _selectedTags.AddRange(newTags)
        Catch ex As Exception
            Throw ex
        Finally

        End Try
    End Sub

    Public ReadOnly Property HasSelectedTags() As Boolean
        Get
            Return _selectedTags.Count > 0
        End Get
    End Property

    Public Function GetTagIndex(ByVal tag As Parser.Tag) As Integer
        ' Matches by reference, so a tag from an earlier parse of the same text returns -1;
        ' SetValue reselects by identifier for that reason.
        Dim length As Integer = TagsWithIndentifiers.Length - 1
        Dim i As Integer
        For i = 0 To length
            If (tag Is TagsWithIndentifiers(i)) Then
                Return i
            End If
        Next
        Return -1
    End Function

    Public Function GetSelectedTagName() As String
        ' Identifier of the chosen tag, or an empty string when nothing is selected.
        If _selectedTags.Count > 0 Then
            Return (CType(_selectedTags(0), Parser.Tag)).Identifier()
        End If
        Return ""
    End Function
    Public Function GetSelectedTag() As Parser.Tag
        If _selectedTags.Count > 0 Then
            Return CType(_selectedTags(0), Parser.Tag)
        End If
        Return Nothing
    End Function
    Public Sub ClearSelectedTag()
        If _selectedTags.Count > 0 Then
            SetSelectedTag(-1)
        End If
    End Sub

#Region " Cell Span "
    Public Property RowSpan() As Integer
        Get
            ' An absent attribute means a span of 1; setting 1 removes the attribute instead of
            ' storing it, so the two states are the same.
            Return AttributeType.GetAttributeIntValue(_attributes, "rowspan", 1)
        End Get
        Set(ByVal value As Integer)
            If value = 1 Then
                AttributeType.RemoveAttribute(_attributes, "rowspan")
            Else
                AttributeType.AddOrUpdateAttribute(_attributes, "rowspan", value.ToString())
            End If
        End Set
    End Property

    Public Property CellSpan() As Integer
        Get
            Return AttributeType.GetAttributeIntValue(_attributes, "colspan", 1)
        End Get
        Set(ByVal value As Integer)
            If value = 1 Then
                AttributeType.RemoveAttribute(_attributes, "colspan")
            Else
                AttributeType.AddOrUpdateAttribute(_attributes, "colspan", value.ToString())
            End If
        End Set
    End Property
#End Region


    Public ReadOnly Property Attributes() As AttributeType()
        Get
            ' Returns the cell's own array rather than a clone, unlike SetAttributes, which clones
            ' on the way in.
            Return _attributes
        End Get
    End Property

    Public Function HasTabContainer() As Boolean
        ' Checks only tags at the current DOM level, comparing names case-insensitively through
        ' ToUpperInvariant.
        Dim topLevelTags As ArrayList = _parser.GenAndAspInCurrentDomLevel
        For Each tag As Parser.Tag In topLevelTags
            If tag.Name.ToUpperInvariant() = "GEN:TABCONTAINER" Then
                Return True
            End If
        Next
        Return False
    End Function

    Public Function HasAccordion() As Boolean
        Dim topLevelTags As ArrayList = _parser.GenAndAspInCurrentDomLevel
        For Each tag As Parser.Tag In topLevelTags
            If tag.Name.ToUpperInvariant() = "ASP:ACCORDION" Then
                Return True
            End If
        Next
        Return False
    End Function

    Public Function GetTagUnderMouse(ByVal mousePos As Point) As Parser.Tag
        ' Looks up the tag whose id equals the identifier text under the mouse; an empty cell
        ' returns Nothing at once.
        If (Me.StringValue <> "") Then
            Dim tempId As String
            tempId = GetTextUnderMouse(mousePos)
            Return _parser.GetTagById(tempId)
        End If
        Return Nothing
    End Function

    Public Function GetTextUnderMouse(ByVal mousePos As Point) As String
        Dim textUnderMouse As String = ""
        Dim displayRect As Rectangle = Me.Grid.GetCellDisplayRectangle(Me.ColumnIndex, Me.RowIndex, False)
        Dim formattedTextArray() As String = Me.FormattedValueArray()
        Dim tagIndex As Integer = GetTagIndexUnderMouse(mousePos)
        ' A tag index of -1 means the point is below the last label or to the right of it.
        If tagIndex < 0 Then
            Return ""
        End If
        Return formattedTextArray(tagIndex)
    End Function

    Public Function GetTagIndexUnderMouse(ByVal mousePos As Point) As Integer
        Dim textUnderMouse As String = ""
        Dim displayRect As Rectangle = Me.Grid.GetCellDisplayRectangle(Me.ColumnIndex, Me.RowIndex, False)
        Dim formattedTextArray() As String = Me.FormattedValueArray()
        ' An empty cell has no rows to hit.
        If formattedTextArray.Length = 0 Then
            Return -1
        End If

        Dim ctrlHeight As Integer
        ctrlHeight = _fontHeight + _cellTextSpace

        Dim tagIndex As Integer
        Dim tagNameLength As Single

        ' Converts the mouse position to offsets inside the cell and divides by the 25-pixel label
        ' pitch. For example, with the cell top at 40 and mouse Y at 110, (110 - 50) \ 25 = 2, the
        ' third label.
        Dim YPosition As Integer = mousePos.Y - (displayRect.Top + 10)
        Dim XPosition As Integer = mousePos.X - (displayRect.Left + 7)
        tagIndex = YPosition \ ctrlHeight
        If tagIndex >= formattedTextArray.Length Then
            Return -1
        End If
        ' The added 14 mirrors the padding Paint adds to the text width of a label, so a click in
        ' blank space to the right of a label selects nothing.
        tagNameLength = SharedUtils.MeasureDisplayStringWidth(Me.Grid.Graphic, formattedTextArray(tagIndex), Me.Style.Font) + 14
        If XPosition > tagNameLength Then
            Return -1
        End If

        Return tagIndex
    End Function

    Protected Overrides Function GetFormattedValue(ByVal value As Object, ByVal rowIndex As Integer, ByRef cellStyle As System.Windows.Forms.DataGridViewCellStyle, ByVal valueTypeConverter As System.ComponentModel.TypeConverter, ByVal formattedValueTypeConverter As System.ComponentModel.TypeConverter, ByVal context As System.Windows.Forms.DataGridViewDataErrorContexts) As Object
        ' Ignores the passed value and returns the string SetValue cached, so callers see only the
        ' joined identifiers; section headers format as empty.
        If (Me.IsSectionHeader) Then
            Return ""
        End If
        Return GetFormattedValueString()
    End Function

    Public Function FormattedValueArray() As String()
        Return _formattedStringArray
    End Function

    Public Function GetDisplayedTag() As Parser.Tag()
        Return _displayedTags
    End Function

    Public Function GetFormattedValueString() As String
        Return _formattedValueString
    End Function

    ''' <summary>
    ''' Same array as GetDisplayedTag; indexes here line up with FormattedValueArray.
    ''' </summary>
    Public Function TagsWithIndentifiers() As Parser.Tag()
        Return _displayedTags
    End Function

    Public Function GetTagByName(ByVal tagName As String) As Parser.Tag
        Return _parser.GetTagById(tagName)
    End Function

    Public Sub RemoveTag(ByVal name As String)
        ' A following sibling whose full text is only whitespace is removed together with the
        ' target, so blank separator text does not stay behind. Writing the serialized tree back
        ' to Value runs SetValue, which rebuilds the displayed tags from the new text.
        Dim targetTag As Parser.Tag = _parser.GetTagById(name)
        Dim nextSiblingTag As Parser.Tag = targetTag.GetNextSibling()
        Dim parentTagValue As String

        If nextSiblingTag IsNot Nothing Then
            parentTagValue = nextSiblingTag.GetFullTagValueWithChild()
            If parentTagValue.Trim() = "" Then
                _parser.Remove(nextSiblingTag, True)
            End If
        End If
        _parser.Remove(targetTag, True)
        Me.Value = _parser.ToString()
    End Sub

    Public Sub RemoveTag(ByVal tagToBeRemove As Parser.Tag)
        Dim nextSiblingTag As Parser.Tag = tagToBeRemove.GetNextSibling()
        Dim parentTagValue As String

        If nextSiblingTag IsNot Nothing Then
            parentTagValue = nextSiblingTag.GetFullTagValueWithChild()
            If parentTagValue.Trim() = "" Then
                _parser.Remove(nextSiblingTag, True)
            End If
        End If
        _parser.Remove(tagToBeRemove, True)
        Me.Value = _parser.ToString()
    End Sub

    Public Sub InsertTagBefore(ByVal siblingTagName As String, ByVal contentToInsert As String)
        ' Parses the new content on its own first to collect its top-level tags, then reparses the
        ' current cell text and fetches the sibling again from that tree before inserting. Each
        ' new tag goes directly before the sibling, which keeps their order: A and then B inserted
        ' before S give A B S.
        Dim allSiblingTagBefore As Parser.Tag = _parser.GetTagById(siblingTagName)
        Dim prevSiblingTag As Parser.Tag = allSiblingTagBefore.GetPrevSibling()
        contentToInsert = contentToInsert.Trim()

        ' Adds a line break before the content when the previous sibling's text, ignoring spaces,
        ' does not already end with one, and always adds one after it, so the inserted tags sit on
        ' their own lines.
        If prevSiblingTag IsNot Nothing AndAlso Not prevSiblingTag.Value.Trim(" "c).EndsWith(vbCrLf) Then
            contentToInsert = " " + vbCrLf + contentToInsert
        End If
        contentToInsert += " " + vbCrLf

        _parser.Parse(contentToInsert)
        Dim newTagsToBeAdded As ArrayList = CType(_parser.GetRoot(), Parser.Tag).ChildTags.ToArrayList()

        _parser.Parse(Me.StringValue())
        allSiblingTagBefore = _parser.GetTagById(siblingTagName)
        For Each tag As Parser.Tag In newTagsToBeAdded
            allSiblingTagBefore.Parent.ChildTags.InsertBefore(allSiblingTagBefore, tag)
        Next
        Me.Value = _parser.ToString()
    End Sub

    Public Sub AddTag(ByVal contentToInsert As String)
        contentToInsert = contentToInsert.Trim()
        ' Trim with a space argument strips only spaces, so a trailing line break still counts;
        ' appending "def" to "abc" gives "abc " + CRLF + "def", while text already ending in a
        ' break gets no extra one.
        If Me.StringValue <> "" AndAlso Not Me.StringValue.Trim(" "c).EndsWith(vbCrLf) Then
            contentToInsert = " " + vbCrLf + contentToInsert
        End If
        Me.Value = (Me.StringValue + contentToInsert)
    End Sub

#Region " Cell Operation "
    Public Sub SetColumnControl(ByVal colCtrl As ColumnControl)
        ' Nothing clears the cell to empty attributes and empty text; otherwise the control's
        ' attributes are copied in with their spans, since ignoreSpan is False.
        If colCtrl Is Nothing Then
            Me.SetAttributes(Nothing, False)
            Me.Value = ""
        Else
            Me.SetAttributes(colCtrl.CellAttributes(), False)
            Me.Value = colCtrl.Value
        End If
    End Sub

    Public Function GetColumnControl() As ColumnControl
        ' Only the top-left cell of a merged block, or an unmerged cell, yields a control; a
        ' covered cell returns Nothing.
        If Not Me.Border.Left OrElse Not Me.Border.Top Then
            Return Nothing
        End If

        ' We copy the value or else we would be passing reference around
        ' and that would not be desirable if this clse cancels this color
        ' control and we have changed its attributes after returning.
        Dim colCtrl As New ColumnControl
        colCtrl.CellAttributes = _attributes
        If Not Me.Value Is Nothing Then
            colCtrl.Value = Me.StringValue
        End If
        Return colCtrl
    End Function

    Public Function GetGenAndASPXTagsInAllDomLevel() As ArrayList
        ' These pass-throughs expose the parser built from the current text, so their results
        ' change after each value change.
        Return _parser.GenAndAspInAllDomLevel
    End Function

    Public Function GetGenAndAspInCurrentDomLevel() As ArrayList
        Return _parser.GenAndAspInCurrentDomLevel
    End Function

    Public Function GetAllTagsInCurrentDomLevel() As ArrayList
        Return _parser.AllTagsInCurrentDomLevel
    End Function

    '------------------------------------------------------------------
    ' Set Attribute()
    '------------------------------------------------------------------
    ' Clones reference array and saves copy of it since we don't want
    ' to encounter reference bugs. Or we would have to copy entire
    ' array when Set Attributes are called anyway, so might as
    ' well clone it.
    '------------------------------------------------------------------
    Public Sub SetAttributes(ByVal attributes() As AttributeType, ByVal ignoreSpan As Boolean)
        ' Nothing becomes an empty array, so Attributes and the span getters receive an empty
        ' array instead of Nothing.
        If attributes Is Nothing Then
            _attributes = New ArrayList().ToArray(GetType(AttributeType))
        Else
            attributes = AttributeType.Clone(attributes)
            ' With ignoreSpan the incoming spans are discarded and the cell keeps its own: an
            ' incoming colspan of 3 is dropped if the cell has none, and a cell rowspan of 2
            ' replaces whatever the incoming array held.
            If (ignoreSpan) Then
                If AttributeType.HasAttribute(_attributes, "colspan") Then
                    AttributeType.AddOrUpdateAttribute(attributes, "colspan", AttributeType.GetAttributeValue(_attributes, "colspan"))
                Else
                    AttributeType.RemoveAttribute(attributes, "colspan")
                End If

                If AttributeType.HasAttribute(_attributes, "rowspan") Then
                    AttributeType.AddOrUpdateAttribute(attributes, "rowspan", AttributeType.GetAttributeValue(_attributes, "rowspan"))
                Else
                    AttributeType.RemoveAttribute(attributes, "rowspan")
                End If
            End If
            _attributes = attributes
        End If
    End Sub
#End Region

    Public Function IsSelectedCtrl(ByVal index As Integer) As Boolean
        ' The index is a position in the displayed tag array, the same one GetTagIndexUnderMouse
        ' returns.
        Return _selectedTags.Contains(_displayedTags(index))
    End Function

    Protected Overrides Sub PaintBorder(ByVal graphics As System.Drawing.Graphics, ByVal clipBounds As System.Drawing.Rectangle, ByVal bounds As System.Drawing.Rectangle, ByVal cellStyle As System.Windows.Forms.DataGridViewCellStyle, ByVal advancedBorderStyle As System.Windows.Forms.DataGridViewAdvancedBorderStyle)
        MyBase.PaintBorder(graphics, clipBounds, bounds, cellStyle, advancedBorderStyle)
    End Sub

    Private _ButtonLabelAreas As New List(Of Rectangle)

    ''' <summary>
    ''' Tests against the label rectangles recorded by the last Paint, edges inclusive, in the same
    ''' coordinates as the cellBounds Paint received; before the first paint the list is empty and
    ''' the result is False.
    ''' </summary>
    Friend Function IsInButtonLabelArea(ByVal point As Point) As Boolean
        For Each labelRect As Rectangle In _ButtonLabelAreas
            If point.X >= labelRect.X AndAlso point.X <= labelRect.X + labelRect.Width Then
                If point.Y >= labelRect.Y AndAlso point.Y <= labelRect.Y + labelRect.Height Then
                    Return True
                End If
            End If
        Next
        Return False
    End Function

    Protected Overrides Sub Paint(ByVal graphics As System.Drawing.Graphics, ByVal clipBounds As System.Drawing.Rectangle, ByVal cellBounds As System.Drawing.Rectangle, ByVal rowIndex As Integer, ByVal cellState As System.Windows.Forms.DataGridViewElementStates, ByVal value As Object, ByVal formattedValue As Object, ByVal errorText As String, ByVal cellStyle As System.Windows.Forms.DataGridViewCellStyle, ByVal advancedBorderStyle As System.Windows.Forms.DataGridViewAdvancedBorderStyle, ByVal paintParts As System.Windows.Forms.DataGridViewPaintParts)
        ' Cleared first so hit-testing reflects only the labels from this paint.
        _ButtonLabelAreas.Clear()

        Const extraHorSpacing As Integer = 7
        Const extraVertSpacing As Integer = 6

        ' The Selected Property in DataGridViewCell doesn't really tell us whether
        ' the cell is really selected or not. That property will be set to true
        ' if the row or column is selected. We need to find out if the cell is selected.
        cellState = DataGridViewElementStates.Visible
        Dim thisColumn As GridColumn = Me.Column, thisRow As GridRow = Me.Row
        '------------------------------------------------------------------
        ' Draw Background
        '------------------------------------------------------------------
        ' If cell is selected (manually or through row/column selection),
        ' paint background a selectedColor.
        '------------------------------------------------------------------
        Dim formattedTextArray() As String = Me.FormattedValueArray()
        Dim ctrlHeight As Single = _fontHeight + _cellTextSpace

        ' The selection color applies when this cell is selected and its covering cell has no tag
        ' selection, or when its whole row or column is selected; a cell whose covering cell is
        ' the grid's current cell, and any section header, keeps its style.
        If (_selected AndAlso (Me.SpannedBy._selectedTags.Count = 0)) OrElse (thisColumn.Selected) OrElse (thisRow.Selected) Then
            If Me.SpannedBy IsNot Me.Grid.CurrentCell AndAlso Me.IsSectionHeader = False Then
                cellStyle = Me.SelectedStyle
            End If
        End If

        ' Headers always use the shared header style, which overrides the selection color.
        If (Me.IsSectionHeader) Then
            cellStyle = _headerStyle
        End If

        If (Me.IsSectionHeader) Then
            advancedBorderStyle.Top = DataGridViewAdvancedCellBorderStyle.Single
            advancedBorderStyle.Bottom = DataGridViewAdvancedCellBorderStyle.Single
        Else

            ' Hides each side that lies inside a merged block, so a span paints as one box.
            Dim border As Border = Me.Border()
            If (Not border.Left) Then
                advancedBorderStyle.Left = DataGridViewAdvancedCellBorderStyle.None
            End If
            If (Not border.Right) Then
                advancedBorderStyle.Right = DataGridViewAdvancedCellBorderStyle.None
            End If
            If (Not border.Top) Then
                advancedBorderStyle.Top = DataGridViewAdvancedCellBorderStyle.None
            End If
            If (Not border.Bottom) Then
                advancedBorderStyle.Bottom = DataGridViewAdvancedCellBorderStyle.None
            End If

        End If

        ' Base painting is limited to background and border; the cell text is drawn by hand below
        ' as labels.
        MyBase.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, value, formattedValue, errorText, cellStyle, advancedBorderStyle, (DataGridViewPaintParts.Background Or DataGridViewPaintParts.Border))

        ' Header text is painted only in columns whose index is a multiple of 6, such as 0, 6 and
        ' 12.
        If (Me.IsSectionHeader AndAlso Me.ColumnIndex Mod 6 = 0) Then
            MyBase.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, Me.Row.SectionHeaderText, Me.Row.SectionHeaderText, errorText, cellStyle, advancedBorderStyle, (DataGridViewPaintParts.ContentForeground))
        End If

        '------------------------------------------------------------------
        ' Get Current Y Position
        '------------------------------------------------------------------
        Dim currYPosition As Single = Me.Style.Padding().Top + cellBounds.Y + _cellTextSpace

        '------------------------------------------------------------------
        ' Get longest tag name in selected tags
        '------------------------------------------------------------------
        Dim highlightWidth As Single = Me.GetLongestTagWidth(_selectedTags, graphics)

        '------------------------------------------------------------------
        ' Draw Tag Name and Value
        '------------------------------------------------------------------
        For Each currTag As Parser.Tag In _displayedTags
            ' Label text is measured and drawn with the selected style's font, which is shared by
            ' all cells, not with the passed cellStyle.
            Dim tagWidth As Single = SharedUtils.MeasureDisplayStringWidth(graphics, currTag.Identifier, SelectedStyle.Font)

            ' Worked example with cellBounds.Y = 100 and top padding 7: the row starts at 117, the
            ' label rectangle at 117 - 5 + 3 = 115 with height 25 + 2 - 6 = 21, the text at 118,
            ' and the next tag starts 25 lower at 142. Label width is the text width plus 16.
            Dim labelStartPointX As Single = cellBounds.X + cellStyle.Padding().Left
            Dim labelStartPointY As Single = currYPosition - Convert.ToSingle(_cellTextSpace) / 2 + extraVertSpacing / 2
            Dim labelWidth As Single = tagWidth + 2 + 14
            Dim labelHeight As Single = ctrlHeight + 2 - extraVertSpacing

            ' The highlight extends 4 pixels past the label on each side, and its width comes from
            ' the longest selected identifier, so all highlighted rows of one selection line up to
            ' the same width.
            Dim highlightRoundRectX As Single = labelStartPointX - 4
            Dim highlightRoundRectY As Single = labelStartPointY - 4
            Dim highlightRoundRectWidth As Single = highlightWidth + 2 + 14 + 8
            Dim highlightRoundRectHeight As Single = labelHeight + 8
            Dim cornerWidth As Single = 1

            '------------------------------------------------------------------
            ' Paint green color behind all the selected tags.
            '------------------------------------------------------------------
            If _selectedTags.Contains(currTag) Then
                ' 1-pixel white squares clear the outer corners of the first and last selected
                ' rows, giving the highlight block rounded ends; a single selected tag gets all
                ' four.
                graphics.FillRectangle(Brushes.LightGreen, highlightRoundRectX, highlightRoundRectY, highlightRoundRectWidth, highlightRoundRectHeight)
                If _selectedTags.IndexOf(currTag) = 0 Then
                    graphics.FillRectangle(Brushes.White, highlightRoundRectX, highlightRoundRectY, cornerWidth, cornerWidth)
                    graphics.FillRectangle(Brushes.White, highlightRoundRectX + highlightRoundRectWidth - cornerWidth, highlightRoundRectY, cornerWidth, cornerWidth)
                End If
                If _selectedTags.IndexOf(currTag) = _selectedTags.Count - 1 Then
                    graphics.FillRectangle(Brushes.White, highlightRoundRectX, highlightRoundRectY + highlightRoundRectHeight - cornerWidth, cornerWidth, cornerWidth)
                    graphics.FillRectangle(Brushes.White, highlightRoundRectX + highlightRoundRectWidth - cornerWidth, highlightRoundRectY + highlightRoundRectHeight - cornerWidth, cornerWidth, cornerWidth)
                End If
            End If

            '------------------------------------------------------------------
            ' Paint label rectangle of color control. We paint it a gray color
            ' if the color control is a label control and dark blue if it is
            ' editable.
            '------------------------------------------------------------------
            If currTag.Name.ToLower() = "gen:fieldlabel" Then
                ' Tags named gen:fieldlabel use the non-editable brush and every other tag the
                ' editable brush; ToLower makes the comparison case-insensitive.
                graphics.FillRectangle(_nonEditableCtrlColor, labelStartPointX, labelStartPointY, labelWidth, labelHeight)
            Else
                graphics.FillRectangle(_editableCtrlBrush, labelStartPointX, labelStartPointY, labelWidth, labelHeight)
            End If
            ' Records the label rectangle, rounded to integers, for IsInButtonLabelArea.
            _ButtonLabelAreas.Add(New Rectangle(Convert.ToInt32(labelStartPointX), Convert.ToInt32(labelStartPointY), Convert.ToInt32(labelWidth), Convert.ToInt32(labelHeight)))

            '------------------------------------------------------------------
            ' Paint white border so that the label look like it's elevated.
            '------------------------------------------------------------------
            Dim ctrlBorderColor As Brush = Brushes.White
            If _selectedTags.Contains(currTag) Then
                '------------------------------------------------------------------
                ' The selected tag should also contain the white border. However,
                ' there is only a subtle difference so we just paint it green.
                '------------------------------------------------------------------
                ctrlBorderColor = Brushes.LightGreen
            End If
            ' Corner pixels in the border color soften the label's corners.
            graphics.FillRectangle(ctrlBorderColor, labelStartPointX, labelStartPointY, cornerWidth, cornerWidth)
            graphics.FillRectangle(ctrlBorderColor, labelStartPointX + labelWidth - cornerWidth, labelStartPointY, cornerWidth, cornerWidth)
            graphics.FillRectangle(ctrlBorderColor, labelStartPointX, labelStartPointY + labelHeight - cornerWidth, cornerWidth, cornerWidth)
            graphics.FillRectangle(ctrlBorderColor, labelStartPointX + labelWidth - cornerWidth, labelStartPointY + labelHeight - cornerWidth, cornerWidth, cornerWidth)

            '------------------------------------------------------------------
            ' Paint the tag identifier in white.
            '------------------------------------------------------------------
            graphics.DrawString(currTag.Identifier, SelectedStyle.Font, Brushes.White, CType(cellBounds.X + cellStyle.Padding().Left + 1 + 7, Single), currYPosition + 1)

            '------------------------------------------------------------------
            ' Paint current y padding so that next control will be painted
            ' below this.
            '------------------------------------------------------------------
            currYPosition += ctrlHeight
        Next

        ' Restarts without the extra _cellTextSpace the label loop used, so currYPosition +
        ' ctrlHeight falls inside the label: with cellBounds.Y = 100 the first underline is at 100
        ' + 7 + 25 = 132, between the text at 118 and the label bottom at 136.
        currYPosition = Me.Style.Padding().Top + cellBounds.Y

        '------------------------------------------------------------------
        ' Draw underline
        '------------------------------------------------------------------
        For Each currTag As Parser.Tag In _displayedTags
            ' Whether to underline is asked of the grid through a ShouldUnderline command; the
            ' answer is read back from ReturnObj, and a Nothing result converts to False.
            Dim command As New DataGridCommand(CommandType.ShouldUnderline, currTag)
            Me.Grid.RaiseSendCommand(command)
            If Convert.ToBoolean(command.ReturnObj()) Then
                Dim tagWidth As Single = SharedUtils.MeasureDisplayStringWidth(graphics, currTag.Identifier, SelectedStyle.Font)
                graphics.DrawLine(Pens.White, CType(cellBounds.X + cellStyle.Padding().Left + 2 + 7, Single), currYPosition + ctrlHeight, tagWidth + cellBounds.X + cellStyle.Padding().Left + 7, currYPosition + ctrlHeight)
            End If

            currYPosition += ctrlHeight
        Next

        '------------------------------------------------------------------
        ' We need to draw a line to denote that this is a label, not a
        ' fields and more importantly this CANNOT be edited by the client.
        '------------------------------------------------------------------
        If Not Me.IsSectionHeader Then
            ' Marks a non-header cell whose text is non-blank but produced no displayed
            ' identifiers with a 6-pixel triangle in its top-left corner; covered cells skip it,
            ' so a merged block shows one mark.
            If formattedValue Is Nothing OrElse formattedValue.ToString() = "" Then
                If Me.StringValue.Trim() <> "" Then
                    If Me.SpannedBy Is Me Then
                        Dim labelPath As New System.Drawing.Drawing2D.GraphicsPath
                        labelPath.AddLine(New Point(cellBounds.X, cellBounds.Y), New Point(cellBounds.X, cellBounds.Y + 6))
                        labelPath.AddLine(New Point(cellBounds.X, cellBounds.Y + 6), New Point(cellBounds.X + 6, cellBounds.Y))
                        labelPath.AddLine(New Point(cellBounds.X + 6, cellBounds.Y), New Point(cellBounds.X, cellBounds.Y))
                        graphics.FillPath(Brushes.LawnGreen, labelPath)
                        labelPath.Dispose()
                    End If
                End If
            End If
        End If

        ' ATTENTION!! HARCODED!!
        Dim topLine As Boolean = False
        Dim bottomLine As Boolean = False
        Dim leftLine As Boolean = False
        Dim rightLine As Boolean = False

        ' Outline flags are set from cell, row and column selection first, then from the grid's
        ' drag-and-drop state; any source can turn a side on and none turns one off.
        If Me.Selected OrElse thisRow.Selected OrElse thisColumn.Selected Then
            Dim border As Border = Me.Border
            ' For a plain cell selection, a side is outlined only where the neighbor is missing or
            ' unselected, so a group of selected cells gets one outer outline instead of a box
            ' around each cell.
            If _selected AndAlso Me.SpannedBy._selectedTags.Count = 0 Then
                If border.Top Then
                    If Me.AboveCell Is Nothing OrElse Not Me.AboveCell.Selected() Then
                        topLine = True
                    End If
                End If
                If border.Bottom Then
                    If Me.BelowCell Is Nothing OrElse (Not Me.BelowCell.Selected()) Then
                        bottomLine = True
                    End If
                End If
                If border.Left Then
                    If Me.LeftCell Is Nothing OrElse (Not Me.LeftCell.Selected()) Then
                        leftLine = True
                    End If
                End If
                If border.Right Then
                    If Me.RightCell Is Nothing OrElse Not Me.RightCell.Selected() Then
                        rightLine = True
                    End If
                End If
            End If

            ' Row and column selections take their outline from the grid's outermost selected rows
            ' and columns; a selected column closes at the last row and a selected row at the last
            ' column.
            If Me.Grid.GetSelectedTopRow() Is thisRow Then
                topLine = True
            End If
            If Me.Grid.GetSelectedBottomRow() Is thisRow Then
                bottomLine = True
            End If
            If thisColumn.Selected AndAlso Me.BelowCell Is Nothing Then
                bottomLine = True
            End If

            If Me.Grid.GetSelectedLeftColumn() Is thisColumn Then
                leftLine = True
            End If
            If Me.Grid.GetSelectedRightColumn() Is thisColumn Then
                rightLine = True
            End If
            If thisRow.Selected AndAlso Me.RightCell Is Nothing Then
                rightLine = True
            End If
        End If

        ' A pending row drop marks the boundary where it will land: an index equal to this row
        ' draws the top line and an index one past it draws the bottom, so the mark shows between
        ' rows. Column drops below work the same way.
        If Me.Grid.DragDropRowInfo IsNot Nothing AndAlso Me.Grid.DragDropRowInfo.RowIndexToDrop = Me.RowIndex Then
            topLine = True
        End If

        If Me.Grid.DragDropRowInfo IsNot Nothing AndAlso Me.Grid.DragDropRowInfo.RowIndexToDrop = Me.RowIndex + 1 Then
            bottomLine = True
        End If

        If Me.Grid.DragDropColumnInfo IsNot Nothing AndAlso Me.Grid.DragDropColumnInfo.ColumnIndexToDrop = Me.ColumnIndex Then
            leftLine = True
        End If

        If Me.Grid.DragDropColumnInfo IsNot Nothing AndAlso Me.Grid.DragDropColumnInfo.ColumnIndexToDrop = Me.ColumnIndex + 1 Then
            rightLine = True
        End If

        ' A pending cell drop outlines the target rectangle: each side is drawn on the cells lying
        ' on that edge within the rectangle's column or row range.
        If Me.Grid.DragDropCellInfo IsNot Nothing AndAlso Me.Grid.DragDropCellInfo.TopRowIndexToDrop = Me.RowIndex AndAlso Me.Grid.DragDropCellInfo.LeftColumnIndexToDrop <= Me.ColumnIndex AndAlso Me.Grid.DragDropCellInfo.RightColumnIndexToDrop >= Me.ColumnIndex Then
            topLine = True
        End If

        If Me.Grid.DragDropCellInfo IsNot Nothing AndAlso Me.Grid.DragDropCellInfo.BottomRowIndexToDrop = Me.RowIndex AndAlso Me.Grid.DragDropCellInfo.LeftColumnIndexToDrop <= Me.ColumnIndex AndAlso Me.Grid.DragDropCellInfo.RightColumnIndexToDrop >= Me.ColumnIndex Then
            bottomLine = True
        End If

        If Me.Grid.DragDropCellInfo IsNot Nothing AndAlso Me.Grid.DragDropCellInfo.LeftColumnIndexToDrop = Me.ColumnIndex AndAlso Me.Grid.DragDropCellInfo.TopRowIndexToDrop <= Me.RowIndex AndAlso Me.Grid.DragDropCellInfo.BottomRowIndexToDrop >= Me.RowIndex Then
            leftLine = True
        End If

        If Me.Grid.DragDropCellInfo IsNot Nothing AndAlso Me.Grid.DragDropCellInfo.RightColumnIndexToDrop = Me.ColumnIndex AndAlso Me.Grid.DragDropCellInfo.TopRowIndexToDrop <= Me.RowIndex AndAlso Me.Grid.DragDropCellInfo.BottomRowIndexToDrop >= Me.RowIndex Then
            rightLine = True
        End If

        '------------------------------------------------------------------
        ' Paint Section Header
        '------------------------------------------------------------------
        Dim borderPen As New Pen(ControlPaint.Light(Color.Gray, 1.95F), 1)
        ' Section headers get light vertical lines just inside both side edges.
        If Me.IsSectionHeader Then
            graphics.DrawLine(borderPen, Convert.ToSingle(cellBounds.X + 1), Convert.ToSingle(cellBounds.Y), Convert.ToSingle(cellBounds.X + 1), Convert.ToSingle(cellBounds.Y + cellBounds.Height))
            graphics.DrawLine(borderPen, Convert.ToSingle(cellBounds.X + cellBounds.Width - 1), Convert.ToSingle(cellBounds.Y), Convert.ToSingle(cellBounds.X + cellBounds.Width - 1), Convert.ToSingle(cellBounds.Y + cellBounds.Height))
        End If

        '------------------------------------------------------------------
        ' Paint Pressed Border if cell is selected
        '------------------------------------------------------------------
        borderPen.Dispose()
        ' The outline uses a 2-pixel pen drawn 1 pixel inside the cell bounds.
        borderPen = New Pen(Color.Black, 2)
        If topLine Then
            graphics.DrawLine(borderPen, Convert.ToSingle(cellBounds.X), Convert.ToSingle(cellBounds.Y + 1), Convert.ToSingle(cellBounds.X + cellBounds.Width), Convert.ToSingle(cellBounds.Y + 1))
        End If

        If bottomLine Then
            graphics.DrawLine(borderPen, Convert.ToSingle(cellBounds.X), Convert.ToSingle(cellBounds.Y + cellBounds.Height - 1), Convert.ToSingle(cellBounds.X + cellBounds.Width), Convert.ToSingle(cellBounds.Y + cellBounds.Height - 1))
        End If

        If leftLine Then
            graphics.DrawLine(borderPen, Convert.ToSingle(cellBounds.X + 1), Convert.ToSingle(cellBounds.Y), Convert.ToSingle(cellBounds.X + 1), Convert.ToSingle(cellBounds.Y + cellBounds.Height))
        End If

        If rightLine Then
            graphics.DrawLine(borderPen, Convert.ToSingle(cellBounds.X + cellBounds.Width - 1), Convert.ToSingle(cellBounds.Y), Convert.ToSingle(cellBounds.X + cellBounds.Width - 1), Convert.ToSingle(cellBounds.Y + cellBounds.Height))
        End If
        borderPen.Dispose()
    End Sub

    Protected Overrides Function SetValue(ByVal rowIndex As Integer, ByVal value As Object) As Boolean
        ' Everytime a value is set, we would also reset the value of the cell
        ' used in the formatted string.
        If (value Is Nothing) Then
            ' A Nothing value drops any tag selection before the rest of the refresh.
            Me.SetSelectedTag(-1)
        End If
        _formattedValueString = ""
        Dim length As Integer
        Dim maxtextLen, tempMaxStrLen As Integer

        Dim selectedTag As Parser.Tag = Nothing
        ' The first selected tag is remembered before reparsing, since the tags about to be built
        ' are new objects.
        If Not _selectedTags Is Nothing AndAlso _selectedTags.Count > 0 Then
            selectedTag = CType(_selectedTags(0), Parser.Tag)
        End If

        Dim valueIsDifferent As Boolean = True
        If value Is Nothing OrElse value.ToString() = "" Then
            ' No value, reset
            _parser = New Parser.ASPXParser()
            _formattedStringArray = New ArrayList().ToArray(GetType(String))
            _displayedTags = New ArrayList().ToArray(GetType(Parser.Tag))
        ElseIf value.ToString() <> "" AndAlso value.ToString() <> Me.StringValue Then
            _parser = New Parser.ASPXParser()
            _parser.Parse(value.ToString())

            Dim topLevelList As ArrayList = _parser.GenAndAspInCurrentDomLevel()
            Dim displayedTextArrayList As New ArrayList, tempTagArrayList As New ArrayList
            For Each tempTag As Parser.Tag In topLevelList
                If tempTag.HasIdentifier() Then
                    displayedTextArrayList.Add(tempTag.Identifier)
                    tempTagArrayList.Add(tempTag)
                End If
            Next

            _formattedStringArray = displayedTextArrayList.ToArray(GetType(String))
            _displayedTags = tempTagArrayList.ToArray(GetType(Parser.Tag))
        Else
            ' It's the same value, no need to do anything
            valueIsDifferent = False
        End If

        If valueIsDifferent Then
            ' Reset selected tag because all tags are changed, so select the new tag.
            Me.SetSelectedTag(-1)
            ' Reselects by identifier; if several displayed tags share it, the last match stays
            ' selected, because each call replaces the previous selection.
            If (selectedTag IsNot Nothing) Then
                Dim tempTag As Parser.Tag
                For Each tempTag In _displayedTags
                    If tempTag.Identifier = selectedTag.Identifier Then
                        Me.SetSelectedTag(GetTagIndex(tempTag))
                    End If
                Next
            End If
        End If

        Dim tempLine As String
        '------------------------------------------------------------------
        ' Compute formatted string which is the concatination of all the
        ' lines return by the formatted string array.
        '------------------------------------------------------------------
        For Each tempLine In _formattedStringArray
            ' Joins identifiers with line breaks and Trim drops the trailing one, so three
            ' identifiers give two breaks and no identifiers give an empty string.
            _formattedValueString += tempLine + vbCrLf
        Next
        _formattedValueString = _formattedValueString.Trim()

        '------------------------------------------------------------------
        ' Compute the width and height of the cell. This is not based on
        ' the actual size of cell but just as a guide when the mouse hover
        ' over a cell to display a tooltip, which will then be as wide as
        ' the longest line in the cell instead of being a single huge line.
        '------------------------------------------------------------------
        maxtextLen = 100
        ' The width hint is the widest identifier, or at least 100, plus both paddings and 14; a
        ' widest line of 80 with padding 7 gives 100 + 7 + 7 + 14 = 128. Sizing runs even when the
        ' text is unchanged, and measuring needs the cell to be in a Grid whenever there are
        ' identifiers.
        For Each tempLine In _formattedStringArray
            tempMaxStrLen = Convert.ToInt32(Math.Round(Convert.ToDecimal(SharedUtils.MeasureDisplayStringWidth(Me.Grid.Graphic, tempLine, SelectedStyle.Font))))
            If (maxtextLen < tempMaxStrLen) Then
                maxtextLen = tempMaxStrLen
            End If
        Next
        _requiredWidth = maxtextLen + Style.Padding.Left() + Style.Padding.Right() + 14

        length = _fontHeight + _cellTextSpace
        ' The height hint is 25 per identifier plus 17 and 10, floored at 34: three identifiers
        ' give 75 + 27 = 102, and none gives 27, raised to 34.
        _requiredHeight = length * _formattedStringArray.Length() + 17 + _cellTextSpace
        If _requiredHeight < 34 Then
            _requiredHeight = 34
        End If

        '------------------------------------------------------------------
        ' Set value
        '------------------------------------------------------------------
        Dim result As Boolean
        ' The value is stored last, after all caches are rebuilt, so the caches already match the
        ' text when the base stores it.
        result = MyBase.SetValue(rowIndex, value)

        Return result

    End Function

#Region " Colors "
    ''' <summary>
    ''' Shared brushes for label backgrounds, created once and used by every cell's Paint.
    ''' </summary>
    Private Shared _editableCtrlBrush As Drawing.Brush = New SolidBrush(Drawing.Color.FromArgb(48, 115, 165))
    Private Shared _nonEditableCtrlColor As Drawing.Brush = New SolidBrush(Drawing.Color.FromArgb(96, 96, 96))
#End Region

    ''' <summary>
    ''' Returns 0 for Nothing or an empty list; it measures with the selected style's font, the same
    ''' font Paint draws the identifiers with.
    ''' </summary>
    Private Function GetLongestTagWidth(ByVal tagList As ArrayList, ByVal graphic As Drawing.Graphics) As Single
        If tagList Is Nothing Then
            Return 0
        End If
        Dim longestWidth As Single = 0
        For Each tag As Parser.Tag In tagList
            Dim currWidth As Single = SharedUtils.MeasureDisplayStringWidth(graphic, tag.Identifier, SelectedStyle.Font)
            If currWidth > longestWidth Then
                longestWidth = currWidth
            End If
        Next
        Return longestWidth
    End Function
End Class
