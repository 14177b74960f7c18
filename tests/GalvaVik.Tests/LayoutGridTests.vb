' Drives a DataGridEditor hosted on a form. Each test builds a DataLayout with the Cell and Row
' helpers and loads it with Initialize. It then acts on the grid through public methods, menu
' handlers or, for protected members, reflection. Finally it reads the result back with
' GetDataLayout, which Values flattens into one string. The editor asks its host through
' SendCommand and reports through RemoveFromGrid and NewControlDropping, so tests that depend on
' those answers attach handlers. xUnit creates the class per test, so each test gets a new form
' and editor.
Imports System.Collections
Imports System.Windows.Forms
Imports GalvaVik.Designer
Imports GalvaVik.Designer.CustomDataGrid
Imports GalvaVik.Parser

''' <summary>
''' The layout grid (002) as the block editor drives it: a DataGridEditor on a form, initialised
''' with a layout manager, edited through the grid and read back with GetDataLayout.
''' Needs a screen (DISPLAY).
''' </summary>
<Collection("WinForms")>
Public Class LayoutGridTests
    Implements IDisposable

    Private ReadOnly _form As New Form()
    Private ReadOnly _editor As New DataGridEditor()
    ''' <summary>
    ''' Records every command the editor sends, in the order sent.
    ''' </summary>
    Private ReadOnly _commands As New List(Of DataGridCommand)

    Public Sub New()
        _form.Size = New Drawing.Size(1000, 700)
        _editor.Dock = DockStyle.Fill
        _form.Controls.Add(_editor)
        ' Laid out once on screen, then hidden: tests that drive a dialog find the one visible form.
        _form.Show()
        _form.Hide()
        AddHandler _editor.SendCommand, Sub(c) _commands.Add(c)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _form.Close()
        _form.Dispose()
    End Sub

    Private Shared Function Cell(ByVal value As String, ParamArray attrs() As String) As ColumnControl
        Dim c As New ColumnControl
        c.Value = value
        ' Attributes come as name and value pairs; with an odd count the last name is skipped,
        ' since the loop stops at Length - 2.
        For i As Integer = 0 To attrs.Length - 2 Step 2
            c.AddAttribute(attrs(i), attrs(i + 1))
        Next
        Return c
    End Function

    Private Shared Function Row(ByVal type As RowSectionType, ParamArray cells() As ColumnControl) As RowControl
        Dim r As New RowControl
        r.Type = type
        ' The cells array is assigned as given, not copied.
        r.Cell = cells
        Return r
    End Function

    ''' <summary>A 2 x 2 body: field A and B on top, one merged cell holding button C below.</summary>
    Private Function LoadTwoByTwo() As Grid
        Dim dl As New DataLayout
        dl.Name = "Panel1"
        dl.Type = LayoutType.RecordPanel
        dl.Row = {Row(RowSectionType.None, Cell("<GEN:FIELDVALUE NAME=""A""/>"), Cell("<GEN:FIELDVALUE NAME=""B""/>")),
                  Row(RowSectionType.None, Cell("<GEN:BUTTON NAME=""C""/>", "colspan", "2"))}
        _editor.Initialize(New BaseLayout(dl, Cdf.Constants.DeviceSizeEnum.Large), Nothing)
        Return _editor.CurrentGrid
    End Function

    ''' <summary>
    ''' Joins cells with | and rows with " / ", adding *n for a column span and ^n for a row span
    ''' above 1; a Nothing value counts as empty. For example, the two-by-two layout gives A|B / C*2
    ''' with the full tags in place of the letters.
    ''' </summary>
    Private Function Values(ByVal dl As DataLayout) As String
        Dim parts As New List(Of String)
        For Each r As RowControl In dl.Row
            Dim cells As New List(Of String)
            For Each c As ColumnControl In r.Cell
                cells.Add(If(c.Value, "") & If(c.CellSpan > 1, "*" & c.CellSpan, "") & If(c.RowSpan > 1, "^" & c.RowSpan, ""))
            Next
            parts.Add(String.Join("|", cells))
        Next
        Return String.Join(" / ", parts)
    End Function

    <Fact>
    Public Sub LayoutLoadedWithInitializeReadsBackUnchanged()
        LoadTwoByTwo()
        Dim back As DataLayout = _editor.GetDataLayout()
        Assert.Equal("Panel1", back.Name)
        Assert.Equal("<GEN:FIELDVALUE NAME=""A""/>|<GEN:FIELDVALUE NAME=""B""/> / <GEN:BUTTON NAME=""C""/>*2", Values(back))
    End Sub

    <Fact>
    Public Sub RowsAndColumnsInsertedAndRemoved()
        Dim g As Grid = LoadTwoByTwo()
        g.InsertRowBelow(1)
        g.InsertColLeft(0)
        ' The new empty row comes out between the two original rows, and every row gains an empty
        ' first cell; the button keeps its span of 2.
        Assert.Equal("|<GEN:FIELDVALUE NAME=""A""/>|<GEN:FIELDVALUE NAME=""B""/> / || / |<GEN:BUTTON NAME=""C""/>*2", Values(_editor.GetDataLayout()))

        ' Removing the row and column at the same grid indices gives back the layout as loaded.
        g.RemoveRows(New ArrayList({g.GetRow(1)}), True, True)
        g.RemoveColumns(New ArrayList({g.GetColumn(0)}), True, True)
        Assert.Equal("<GEN:FIELDVALUE NAME=""A""/>|<GEN:FIELDVALUE NAME=""B""/> / <GEN:BUTTON NAME=""C""/>*2", Values(_editor.GetDataLayout()))
    End Sub

    <Fact>
    Public Sub RightPressOnCellOpensItsMenuWhoseInsertRowBelowAddsARow()
        Dim g As Grid = LoadTwoByTwo()
        ' OnMouseDown is protected, so it is invoked by reflection with a right press three pixels
        ' inside the top-left cell.
        Dim r As Drawing.Rectangle = g.GetCellDisplayRectangle(0, 0, False)
        Dim press As New MouseEventArgs(MouseButtons.Right, 1, r.Left + 3, r.Top + 3, 0)
        GetType(Grid).GetMethod("OnMouseDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(g, New Object() {press})

        ' The cell menu is a private field; the Insert, Row, Below item is reached by its text.
        Dim menu As ContextMenuStrip = CType(GetType(Grid).GetField("cellMenu", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(g), ContextMenuStrip)
        Assert.True(menu.Visible)
        Dim insert As ToolStripMenuItem = menu.Items.OfType(Of ToolStripMenuItem)().First(Function(i) i.Text = "Insert")
        Dim row As ToolStripMenuItem = insert.DropDownItems.OfType(Of ToolStripMenuItem)().First(Function(i) i.Text = "Row")
        row.DropDownItems.OfType(Of ToolStripMenuItem)().First(Function(i) i.Text = "Below").PerformClick()
        menu.Close()

        ' The new row goes below the pressed cell's row, before the button row.
        Assert.Equal("<GEN:FIELDVALUE NAME=""A""/>|<GEN:FIELDVALUE NAME=""B""/> / | / <GEN:BUTTON NAME=""C""/>*2", Values(_editor.GetDataLayout()))
    End Sub

    <Fact>
    Public Sub CellsMergedAndSplit()
        Dim g As Grid = LoadTwoByTwo()
        ' The selection covers A and B; after merging, one cell spans 2 and keeps A's content.
        g.SetSpannedCellSelected(0, 0, 2, 1)
        g.mergeMI_Click(Nothing, EventArgs.Empty)
        Dim merged As DataLayout = _editor.GetDataLayout()
        Assert.Equal(1, merged.Row(0).Cell.Length)
        Assert.Equal(2, merged.Row(0).Cell(0).CellSpan)
        Assert.Contains("NAME=""A""", merged.Row(0).Cell(0).Value)

        ' Unmerging the button row splits it back into the button cell and an empty cell.
        g.SetSpannedCellSelected(0, 1, 2, 1)
        g.CurrentCell = g.GetCell(1, 0)
        g.unmergeMI_Click(Nothing, EventArgs.Empty)
        Assert.Equal("<GEN:BUTTON NAME=""C""/>|", Values(_editor.GetDataLayout()).Split({" / "}, StringSplitOptions.None)(1))
    End Sub

    <Fact>
    Public Sub ContentCopiedAndMovedBetweenCells()
        Dim g As Grid = LoadTwoByTwo()
        Dim removed As New List(Of RemoveFromGridEventArgs)
        AddHandler _editor.RemoveFromGrid, Sub(e) removed.Add(e)

        ' Copy A over B: B's field is reported as removed from the page.
        g.MoveContentFromCellsToCells(g.GetCell(0, 0), g.GetCell(0, 1), 1, 1)
        ' The copy moves a one-by-one block, and exactly one removal is reported.
        Assert.Equal("<GEN:FIELDVALUE NAME=""A""/>|<GEN:FIELDVALUE NAME=""A""/>", Values(_editor.GetDataLayout()).Split({" / "}, StringSplitOptions.None)(0))
        Assert.Single(removed)

        ' Move: the source is cleared after the copy.
        g.RemoveCells(New ArrayList({g.GetCell(0, 0)}), False)
        Assert.Equal("|<GEN:FIELDVALUE NAME=""A""/>", Values(_editor.GetDataLayout()).Split({" / "}, StringSplitOptions.None)(0))
    End Sub

    <Fact>
    Public Sub TagRenamedAndAttributeChanged()
        Dim g As Grid = LoadTwoByTwo()
        AddHandler _editor.SendCommand,
            Sub(c)
                If c.Command = CommandType.Rename Then
                    CType(c.Args(0), Tag).Identifier = CStr(c.Args(1))
                    c.ReturnObj = True
                End If
            End Sub
        g.SetTagSelected("A", False)
        Assert.True(_editor.RenameSelectedTag("A2"))
        Assert.True(g.UpdateTagAttribute("B", "CssClass", "wide"))
        ' Tags changed by the grid are printed anew with a space before the slash.
        Assert.Equal("<GEN:FIELDVALUE NAME=""A2"" />|<GEN:FIELDVALUE NAME=""B"" CssClass=""wide"" />", Values(_editor.GetDataLayout()).Split({" / "}, StringSplitOptions.None)(0))
    End Sub

    <Fact>
    Public Sub ToolboxObjectDroppedOnCellRaisesNewControlDropping()
        Dim g As Grid = LoadTwoByTwo()
        Dim dropped As DropEventArgs = Nothing
        AddHandler _editor.NewControlDropping,
            Sub(e)
                dropped = e
                e.HTMLReturn = {"<GEN:FIELDVALUE NAME=""D""/>"}
            End Sub
        Dim node As New TreeNode("Field D")
        Dim r As Drawing.Rectangle = g.GetCellDisplayRectangle(1, 0, False)
        ' The drop point lies just inside the bottom of cell B, and the data holds the TreeNode
        ' under its full type name.
        Dim pt As New Drawing.Point(r.Left + 5, r.Bottom - 2)
        Dim drag As New DragEventArgs(New DataObject("System.Windows.Forms.TreeNode", node), 0, pt.X, pt.Y, DragDropEffects.Copy, DragDropEffects.Copy)

        Assert.True(g.DropInCells(g.HitTest(pt.X, pt.Y), pt, drag))
        Assert.Same(node, dropped.TreeNode)
        ' The dropped markup is added to B's content rather than replacing it.
        Dim cellB As String = _editor.GetDataLayout().Row(0).Cell(1).Value
        Assert.Contains("NAME=""B""", cellB)
        Assert.Contains("NAME=""D""", cellB)
    End Sub

    <Fact>
    Public Sub CutCopyAndPasteThroughISupportsEditAskTheHost()
        Dim g As Grid = LoadTwoByTwo()
        Dim held As ColumnControl = Nothing
        AddHandler _editor.SendCommand,
            Sub(c)
                Dim grid As Grid = TryCast(If(c.Args IsNot Nothing AndAlso c.Args.Length > 0, c.Args(0), Nothing), Grid)
                Select Case c.Command
                    Case CommandType.CanCopyOrCut
                        c.ReturnObj = grid.GetSelectedCells().Count > 0
                    Case CommandType.CopyOrCut
                        held = grid.GetUpperLeftSelectedCell().GetColumnControl()
                    Case CommandType.Paste
                        grid.GetUpperLeftSelectedCell().SetColumnControl(held)
                End Select
            End Sub
        Dim edit As GalvaVik.CSharpUtilities.MenuManagers.ISupportsEdit = g
        g.SetSpannedCellSelected(0, 0, 1, 1)
        Assert.True(edit.CanCut)
        edit.Cut()
        ' After Cut the cell is empty, although the handler only copied; clearing the source is
        ' done by the grid.
        Assert.Equal("|<GEN:FIELDVALUE NAME=""B""/>", Values(_editor.GetDataLayout()).Split({" / "}, StringSplitOptions.None)(0))

        ' The selection is set again before pasting into the emptied cell.
        g.SetSpannedCellSelected(0, 0, 1, 1)
        edit.Paste()
        Assert.Equal("<GEN:FIELDVALUE NAME=""A""/>|<GEN:FIELDVALUE NAME=""B""/>", Values(_editor.GetDataLayout()).Split({" / "}, StringSplitOptions.None)(0))
    End Sub

    <Fact>
    Public Sub CellEditorUndoesAndRedoesAnEdit()
        Dim g As Grid = LoadTwoByTwo()
        g.CurrentCell = g.GetCell(0, 0)
        ' The cell editor follows the current cell, so this loads A's text into it.
        _editor.UpdateCellEditor(False)
        Dim cellEditor As CellEditor = _editor.CurrentCellEditor
        Dim text As ActiproSoftware.SyntaxEditor.SyntaxEditor = FindEditor(cellEditor)
        ' The whole text is replaced in one modification, which Undo reverses in one step.
        text.Document.ReplaceText(ActiproSoftware.SyntaxEditor.DocumentModificationType.Default, New ActiproSoftware.SyntaxEditor.TextRange(0, text.Document.Length), "<GEN:FIELDVALUE NAME=""E""/>")
        Assert.True(cellEditor.CanUndo)

        cellEditor.Undo()
        Assert.Equal("<GEN:FIELDVALUE NAME=""A""/>", cellEditor.Text)
        ' The cell's text as loaded is no edit: nothing is left to undo.
        Assert.False(cellEditor.CanUndo)
        cellEditor.Undo()
        Assert.Equal("<GEN:FIELDVALUE NAME=""A""/>", cellEditor.Text)
        ' Redo brings back E, and only CommitChanges writes the editor's text into the layout's
        ' cell.
        cellEditor.Redo()
        cellEditor.CommitChanges()
        Assert.Equal("<GEN:FIELDVALUE NAME=""E""/>", _editor.GetDataLayout().Row(0).Cell(0).Value)
    End Sub

    ''' <summary>
    ''' Depth-first search of nested controls for the first syntax editor.
    ''' </summary>
    Private Shared Function FindEditor(ByVal parent As Control) As ActiproSoftware.SyntaxEditor.SyntaxEditor
        For Each c As Control In parent.Controls
            If TypeOf c Is ActiproSoftware.SyntaxEditor.SyntaxEditor Then Return CType(c, ActiproSoftware.SyntaxEditor.SyntaxEditor)
            Dim inner As ActiproSoftware.SyntaxEditor.SyntaxEditor = FindEditor(c)
            If inner IsNot Nothing Then Return inner
        Next
        Return Nothing
    End Function

    <Fact>
    Public Sub AttributeDialogAppliesEditedValuesAndKeepsVariantOnes()
        Dim dlg As New HTMLAttributeDialog()
        dlg.Reset()
        ' Two cells: align differs between them, valign is the same.
        dlg.LoadAttributes({New AttributeType("align", "left"), New AttributeType("valign", "top")}, True)
        dlg.LoadAttributes({New AttributeType("align", "right"), New AttributeType("valign", "top")}, True)
        ' Each LoadAttributes call with True adds one cell; align differs between the two cells
        ' and so shows an empty value.
        Assert.Equal("", dlg.GetRowWithAttributeName("align").Cells(1).Value)

        dlg.GetRowWithAttributeName("valign").Cells(1).Value = "middle"
        ' The dialog is applied to one cell's attributes: the unedited align keeps that cell's own
        ' left, while the edited valign takes middle.
        Dim result() As AttributeType = dlg.UpdateAttributes({New AttributeType("align", "left"), New AttributeType("valign", "top")})
        Assert.Equal("left", AttributeType.GetAttributeValue(result, "align"))
        Assert.Equal("middle", AttributeType.GetAttributeValue(result, "valign"))

        ' A value cleared by the user removes an attribute that all cells shared.
        dlg.GetRowWithAttributeName("valign").Cells(1).Value = ""
        result = dlg.UpdateAttributes({New AttributeType("align", "left"), New AttributeType("valign", "top")})
        Assert.False(AttributeType.HasAttribute(result, "valign"))
        dlg.Dispose()
    End Sub

    <Fact>
    Public Sub AttributeDialogLoadsCellWithoutAttributesBesideOneWithThem()
        Dim dlg As New HTMLAttributeDialog()
        dlg.Reset()
        ' The first cell has no attributes; the second has align, which the first lacks.
        dlg.LoadAttributes(Nothing, True)
        dlg.LoadAttributes({New AttributeType("align", "left")}, True)
        Assert.Equal("", dlg.GetRowWithAttributeName("align").Cells(1).Value)
        dlg.Dispose()
    End Sub

    ''' <summary>
    ''' The cell editor's Custom border entry: the dialog reads the cell's four widths, and its
    ''' widths go back into the cell's style with a solid border; the grid's align entries add
    ''' to that style.
    ''' </summary>
    <Fact>
    Public Sub BorderDialogAndAlignEntriesGiveWellFormedCellStyle()
        Dim dl As New DataLayout
        dl.Name = "Panel1"
        dl.Type = LayoutType.RecordPanel
        ' The extra spaces between widths are gone when the dialog reads them.
        dl.Row = {Row(RowSectionType.None, Cell("<GEN:FIELDVALUE NAME=""A""/>", "style", "border-width:1px   2px 3px 4px"))}
        _editor.Initialize(New BaseLayout(dl, Cdf.Constants.DeviceSizeEnum.Large), Nothing)
        _editor.CurrentGrid.CurrentCell = _editor.CurrentGrid.GetCell(0, 0)
        _editor.UpdateCellEditor(False)
        Dim cellEditor As CellEditor = _editor.CurrentCellEditor
        Dim read As String = Nothing
        ' The menu click opens the dialog modally and blocks. BeginInvoke queues this code on the
        ' message loop that the modal dialog keeps running, so it finds the open dialog, reads its
        ' widths, sets 5px and presses OK.
        _form.BeginInvoke(Sub()
                              Dim dlg As CustomBorderDialog = Application.OpenForms.OfType(Of CustomBorderDialog)().Single()
                              read = dlg.BorderWidth
                              dlg.Reinitialize("5px")
                              CType(dlg.Controls.Find("OKBtn", True)(0), Button).PerformClick()
                          End Sub)
        ' The border entry is the drop-down item that contains borderCustomMI, whichever toolbar
        ' holds it.
        Dim border As ToolStripDropDownItem = cellEditor.Controls.OfType(Of ToolStrip)().SelectMany(Function(s) s.Items.OfType(Of ToolStripDropDownItem)()).Single(Function(i) i.DropDownItems.ContainsKey("borderCustomMI"))
        border.DropDownItems("borderCustomMI").PerformClick()

        Assert.Equal("1px 2px 3px 4px", read)
        cellEditor.CommitChanges()
        ' Only the first width becomes 5px, the other three stay, and border-style solid is added.
        Assert.Equal("border-width:5px 2px 3px 4px;border-style:solid", _editor.GetDataLayout().Row(0).Cell(0).GetAttributeValue("style"))
        ' The align handlers append text-align and vertical-align after the existing style, each
        ' ending with a semicolon.
        _editor.CurrentGrid.alignCenterMI_Click(Nothing, EventArgs.Empty)
        _editor.CurrentGrid.alignMiddleMI_Click(Nothing, EventArgs.Empty)
        Assert.Equal("border-width:5px 2px 3px 4px;border-style:solid;text-align:center;vertical-align:middle;", _editor.GetDataLayout().Row(0).Cell(0).GetAttributeValue("style"))
    End Sub

    <Fact>
    Public Sub RowsMergedFromTheirOwnCellsOnly()
        Dim dl As New DataLayout
        dl.Name = "Panel1"
        dl.Type = LayoutType.RecordPanel
        dl.Row = {Row(RowSectionType.None, Cell("A", "rowspan", "2"), Cell("B")),
                  Row(RowSectionType.None, Cell("C")),
                  Row(RowSectionType.None, Cell("D"), Cell("E"))}
        _editor.Initialize(New BaseLayout(dl, Cdf.Constants.DeviceSizeEnum.Large), Nothing)
        Dim g As Grid = _editor.CurrentGrid
        ' A reaches into row 1 from above and is left out of the merge. C and E become one cell
        ' spanning two rows, their texts on separate lines, and D stays alone in the last row; the
        ' Replace drops a space before the line break if one is present.
        g.MergeRows(New ArrayList({g.GetRow(1), g.GetRow(2)}))
        Assert.Equal("A^2|B / C" & vbCrLf & "E^2 / D", Values(_editor.GetDataLayout()).Replace(" " & vbCrLf, vbCrLf))
    End Sub

End Class
