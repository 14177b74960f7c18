' Context menu for grid cells built on BaseMenu, whose Reset overrides recompute item states from
' the current cell selection. Cut, copy, paste and delete mirror the grid's flags, merge and split
' follow how the selected cells are spanned, and alignment checks come from Utils. Layout and
' configure items also query the host by passing DataGridCommand objects to _grid.RaiseSendCommand
' and reading ReturnObj afterwards. The Set overrides only defer to BaseMenu.
Option Explicit On

Public Class CellMenu
    Inherits BaseMenu

    Public Sub New(ByVal grid As Object)
        ' CType throws InvalidCastException when grid is not a Grid, so the untyped parameter
        ' still needs a Grid at run time.
        MyBase.New(CType(grid, Grid))
    End Sub
    Protected Overrides Sub ResetCutMIGroupItem()
        ' Each Enabled state copies the matching grid flag, so the menu offers only operations the
        ' grid reports as possible.
        copyMI.Enabled = _grid.CanCopy
        cutMI.Enabled = _grid.CanCut
        pasteMI.Enabled = _grid.CanPaste
        deleteMI.Enabled = _grid.CanDelete
    End Sub

    Protected Overrides Sub SetPropertiesToolBoxGroupItem()
        MyBase.SetPropertiesToolBoxGroupItem()
    End Sub

    Protected Overrides Sub SetEditorGroupItem()
        MyBase.SetEditorGroupItem()
    End Sub

    Protected Overrides Sub SetConfigureEditorMIGroupItem()
        MyBase.SetConfigureEditorMIGroupItem()
    End Sub

    Protected Overrides Sub ResetMergeMIGroupItem()

        Dim selectedCells As ArrayList
        Dim selectedSpannedCells As ArrayList = New ArrayList()

        selectedCells = _grid.GetSelectedCells()
        ' Split starts off and turns on once any selected cell is spanned by a different cell,
        ' that is, it belongs to an existing merge.
        unmergeMI.Enabled = False
        mergeMI.Enabled = True
        For Each cell As GridCell In selectedCells
            If cell.SpannedBy IsNot cell Then
                unmergeMI.Enabled = True
            End If
            ' Each distinct spanning cell is collected once, so all cells of one merged block
            ' count as a single entry.
            If Not selectedSpannedCells.Contains(cell.SpannedBy) Then
                selectedSpannedCells.Add(cell.SpannedBy)
            End If
        Next
        ' Duplicates are skipped, so merge needs at least two distinct cells. For example,
        ' three unmerged selected cells give three entries and enable merge; one cell disables it.
        mergeMI.Enabled = (selectedSpannedCells.Count > 1 AndAlso selectedCells.Count <> 0)
    End Sub

    Protected Overrides Sub ResetAttributeMIGroupItem()

        Dim cells As ArrayList
        cells = _grid.GetSelectedCells()
        Dim ta As TextAlignmentType = Utils.GetTextAlignment(cells)
        ' Utils reduces the selected cells to one alignment value, and each item is checked only
        ' when that value equals its own alignment, so a value matching none leaves all four
        ' unchecked.
        leftAlignMI.Checked = (ta = TextAlignmentType.Left)
        centerAlignMI.Checked = (ta = TextAlignmentType.Center)
        rightAlignMI.Checked = (ta = TextAlignmentType.Right)
        justifyAignMI.Checked = (ta = TextAlignmentType.Justify)

        Dim va As VerticalAlignmentType = Utils.GetVerticalAlignment(cells)
        middleAlignMI.Checked = (va = VerticalAlignmentType.Middle)
        bottomAlignMI.Checked = (va = VerticalAlignmentType.Bottom)
        topAlignMI.Checked = (va = VerticalAlignmentType.Top)
    End Sub

    Protected Overrides Sub ResetLayoutMIGroupItem()

        Dim cells As ArrayList
        ' Every remove and insert item starts disabled and is switched on below only by the
        ' condition that allows it.
        removeTabMI.Enabled = False
        removeAccordMI.Enabled = False
        insertTabMI.Enabled = False
        insertAccordMI.Enabled = False
        insertBlankPanelMI.Enabled = False
        renameMI.Enabled = (_grid.GetTagForContextMenu() IsNot Nothing)
        cells = _grid.GetSelectedCells()

        For Each cell As GridCell In cells
            ' Remove Tab is offered when a selected cell holds a tab container and its spanning
            ' cell has non-blank text; Remove Accordion follows the same rule.
            If cell.SpannedBy.StringValue.Trim() <> "" AndAlso cell.HasTabContainer() Then
                removeTabMI.Enabled = True
            End If
            If cell.SpannedBy.StringValue.Trim() <> "" AndAlso cell.HasAccordion() Then
                removeAccordMI.Enabled = True
            End If
        Next

        ' Insert Tab and Accordion
        Dim cmd As DataGridCommand = New DataGridCommand(CommandType.IsMasterPage, Nothing)
        ' The host answers by setting cmd.ReturnObj during RaiseSendCommand; Convert.ToBoolean
        ' turns a Nothing answer into False, which treats the page as a content page.
        _grid.RaiseSendCommand(cmd)
        Dim isMaster As Boolean = System.Convert.ToBoolean(cmd.ReturnObj)

        For Each cell As GridCell In cells
            If cell.StringValue <> "" Then
                'insert in both master and contentpage
                insertTabMI.Enabled = True
                If Not isMaster Then 'only insert accordion in contentpage
                    insertAccordMI.Enabled = True
                End If
            End If
        Next

        ' AndAlso guards cells(0), which is read only when exactly one cell is selected; a blank
        ' single cell also allows the inserts under the same page rule.
        Dim isCellInSelectCells As Boolean = _grid.IsOnlyOneCellSelected AndAlso CType(cells(0), GridCell).StringValue.Trim() = ""
        If isCellInSelectCells Then
            'insert in both master and contentpage
            insertTabMI.Enabled = True
            If Not isMaster Then 'only insert accordion in contentpage
                insertAccordMI.Enabled = True
            End If
        End If

        If _grid.IsOnlyOneCellSelected Then
            insertBlankPanelMI.Enabled = True
        End If
        EnableDisableInsertRow()
    End Sub

    Protected Overrides Sub ResetConfigureMIGroupItem()
        ' The group is rebuilt on each call, so clearing first drops entries from the previous
        ' selection.
        configureMIGroup.Clear()

        Dim selectedSpannedCells As ArrayList = _grid.GetSelectedSpannedCells()
        Dim firstGridCell As GridCell = Nothing
        Dim currentTag As Parser.Tag
        Dim command As DataGridCommand

        ' Any count other than one, including zero, leaves the configure group empty.
        If (selectedSpannedCells.Count <> 1) Then Exit Sub

        firstGridCell = CType(selectedSpannedCells(0), GridCell)
        currentTag = _grid.GetTagForContextMenu

        ' This query is sent even when currentTag is Nothing, and a non-Nothing ReturnObj is added
        ' as a menu entry unchanged.
        command = New DataGridCommand(CommandType.IsSPAttachToEmbeddedQuery, New Object() {currentTag})
        _grid.RaiseSendCommand(command)
        If command.ReturnObj IsNot Nothing Then
            configureMIGroup.Add(command.ReturnObj)
        End If

        ' The second query needs a tag, so it is skipped when there is none.
        If currentTag Is Nothing Then
            Exit Sub
        End If

        command = New DataGridCommand(CommandType.IsSPAttachToEmbeddedForInSDT, New Object() {currentTag})
        _grid.RaiseSendCommand(command)
        If command.ReturnObj IsNot Nothing Then
            configureMIGroup.Add(command.ReturnObj)
        End If
    End Sub

    Protected Overrides Sub ResetPageDirectiveMIGroupItem()
    End Sub
End Class
