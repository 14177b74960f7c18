Imports GalvaVik.Designer
Imports GalvaVik.Designer.CustomDataGrid
Imports GalvaVik.DesignerUI.Main

Namespace DesignerUI

    ''' <summary>
    ''' Copy, cut and paste of the layout grid's cells. A copy keeps the selected region's data
    ''' layout; a paste writes it into the grid from the first selected cell on. The grid removes
    ''' the cells itself after a cut.
    ''' </summary>
    Friend NotInheritable Class ClipboardManager

        Private Shared _copiedLayout As DataLayout

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Something can be copied or cut when a selected cell holds content.
        ''' </summary>
        Friend Shared Function CanCopyOrCut(ByVal grid As Grid) As Boolean
            For Each cell As GridCell In grid.GetCellsInSelectedRegion()
                If cell.StringValue <> "" Then Return True
            Next
            Return False
        End Function

        Friend Shared Function CanPaste(ByVal grid As Grid) As Boolean
            Return _copiedLayout IsNot Nothing AndAlso grid.GetFirstSelectedCell() IsNot Nothing
        End Function

        Friend Shared Sub CopyOrCut(ByVal grid As Grid)
            _copiedLayout = grid.GetDataLayout(False, True, False)
        End Sub

        Friend Shared Sub Paste(ByVal grid As Grid)
            Dim startCell As GridCell = grid.GetFirstSelectedCell()
            If _copiedLayout Is Nothing OrElse startCell Is Nothing Then Return
            grid.ReplaceCells(_copiedLayout, startCell)
        End Sub

        ''' <summary>
        ''' Whether a component put in at the grid's selection sits inside the item template: that
        ''' of the section the first selected cell lies in.
        ''' </summary>
        Friend Shared Function GetInheritedInsideItemTemplate(ByVal grid As Grid) As Boolean
            Dim cell As GridCell = grid.GetFirstSelectedCell()
            If cell Is Nothing Then Return False
            Return MainForm.Instance.CurrentDesignAndPreviewPage.GetInsideitemTemplateOfCurrentLayout(grid.GetCellSection(cell))
        End Function

    End Class

End Namespace
