' Declares the signatures of the grid's event delegates, plus a helper that checks whether every
' non-empty selected cell has a tab container.
#Region "Option Statements"

Option Strict On
Option Explicit On

#End Region

Imports ActiproSoftware.SyntaxEditor
Imports LayoutDefintiion
Imports System.ComponentModel

Partial Public Class Grid
    Inherits DataGridView
    Implements CSharpUtilities.MenuManagers.ISupportsEdit

    ''' <summary>
    ''' Cells whose string value is empty are skipped. So an empty selection, or one with only blank
    ''' cells, yields True. The first non-empty cell without a tab container returns False
    ''' immediately.
    ''' </summary>
    Private Function SelectedCellHasTabContainer() As Boolean
        For Each cell As GridCell In GetSelectedCells()
            If cell.StringValue <> "" Then
                If Not (cell.HasTabContainer()) Then
                    Return False
                End If
            End If
        Next
        Return True
    End Function

#Region "Event Delegates"

    Public Delegate Sub CellChangedEventHandler()
    Public Delegate Sub CurrentTagChangedEventHandler(ByVal tag As Parser.Tag)
    Public Delegate Sub ExistingControlDragAndMovedEventHandler()
    Public Delegate Sub LayoutChangedEventHandler(ByVal e As LayoutChangedArgs)
    Public Delegate Sub NewControlDroppingEventHandler(ByVal e As DropEventArgs)
    Public Delegate Sub RemoveFromGridEventHandler(ByVal e As RemoveFromGridEventArgs)
    Public Delegate Sub SendCommandEventHandler(ByVal command As DataGridCommand)

#End Region

    Public Delegate Sub UpdateQuickEditorDelegate( _
        ByVal commitPreviousChanges As Boolean)
End Class
