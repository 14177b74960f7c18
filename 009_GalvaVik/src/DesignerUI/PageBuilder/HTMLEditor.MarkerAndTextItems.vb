Option Strict On
Imports GalvaVik.Designer.PageBuilder

Namespace DesignerUI.PageBuilder

    Partial Friend Class HTMLEditor
        Implements HTMLUpdator

#Region "NestedHTMLItem nested class"

        Partial Friend Class NestedHTMLItem
            Inherits HTMLItem

            ''' <summary>
            ''' Orders items by row first, then by position within the row.
            ''' </summary>
            Private Class TableItemComparer
                Implements IComparer

                Friend Function Compare(ByVal a As Object, ByVal b As Object) As Integer Implements IComparer.Compare
                    If a Is Nothing Then Throw New ArgumentNullException("a")
                    If b Is Nothing Then Throw New ArgumentNullException("b")

                    Dim itemA As BaseItem = DirectCast(a, BaseItem)
                    Dim itemB As BaseItem = DirectCast(b, BaseItem)

                    ' Row and item are folded into one key. For example, row 2 item 7 gives (3 *
                    ' 5000) + 7 = 15007, which sorts before row 3 item 0 at 20000. The order holds
                    ' only while ItemIndex stays below 5000, and the product overflows Integer
                    ' once RowIndex reaches about 429,000.
                    Dim x As Integer = ((itemA.RowIndex + 1) * 5000) + itemA.ItemIndex
                    Dim y As Integer = ((itemB.RowIndex + 1) * 5000) + itemB.ItemIndex

                    Return x.CompareTo(y)
                End Function
            End Class

            ''' <summary>
            ''' Finds last BaseItem of the HTMLEditor that is selectable
            ''' </summary>
            ''' <returns>Last selectable BaseItem or Nothing if NOT found</returns>
            Friend Overrides Function FindLastSelectableTag() As BaseItem
                ' Walks backwards so the selectable item nearest the end wins. An empty list gives
                ' Nothing.
                For i As Integer = (_itemList.Count - 1) To 0 Step -1
                    Dim currItem As BaseItem = DirectCast(_itemList.Item(i), BaseItem)
                    If (currItem.IsSelectable) Then
                        Return currItem
                    End If
                Next
                Return Nothing ' Not Found
            End Function

            ''' <summary>
            ''' Finds the previous BaseItem of the HTMLEditor that is selectable
            ''' based on the item provided
            ''' </summary>
            ''' <param name="item">BaseItem to find before </param>
            ''' <returns>BaseItem that is before the item provided or Nothing if NOT found</returns>
            Friend Overrides Function FindPreviousSelectableTag(ByVal item As BaseItem) As BaseItem
                ' Starts just before the item's own ItemIndex, so an item at index 0 gets Nothing
                ' at once.
                For i As Integer = (item.ItemIndex - 1) To 0 Step -1
                    Dim currItem As BaseItem = DirectCast(_itemList.Item(i), BaseItem)
                    If (currItem Is item) Then
                        Return Nothing ' we have reached the item we were looking for
                    End If

                    ' Only a neighbour of the same kind counts: a cell moves to the previous TD or
                    ' TH, and a GEN: tag moves to the previous GEN: tag. Selectable items of the
                    ' other kind are skipped, so any other tag name always gets Nothing. Tag names
                    ' are compared case-sensitively and are expected in upper case.
                    If (currItem.IsSelectable) Then
                        If item.TagName = "TD" OrElse item.TagName = "TH" Then
                            If currItem.TagName = "TD" OrElse currItem.TagName = "TH" Then
                                Return currItem
                            End If
                        End If

                        If (item.TagName.StartsWith("GEN:") AndAlso currItem.TagName.StartsWith("GEN:")) Then
                            Return currItem
                        End If
                    End If
                Next
                Return Nothing ' Not Found
            End Function

            ''' <summary>
            ''' Finds the next BaseItem in the row specified in the
            ''' HTMLEditor that is selectable based on the item provided
            ''' </summary>
            ''' <param name="currentRow">Current "TR" item</param>
            ''' <param name="currentCell">Current "TD" or "TH" item</param>
            ''' <returns>"TD" or "TH" BaseItem in the next row or Nothing, if NOT found</returns>
            Friend Overrides Function FindNextRowSelectableTag(ByVal currentRow As BaseItem, ByVal currentCell As BaseItem) As BaseItem
                Dim ctr As Integer = 0
                Dim nextRowItem As BaseItem = Nothing
                Dim currRowFound As Boolean = False
                ' Finds the next row by scanning the whole list for currentRow and then taking the
                ' first TR after it, not by RowIndex as the previous-row search does. If
                ' currentRow is not in the list, the result is Nothing.
                While (ctr < _itemList.Count)
                    Dim tableItem As BaseItem = DirectCast(_itemList.Item(ctr), BaseItem)

                    If (tableItem Is currentRow) Then
                        currRowFound = True
                    Else
                        If (currRowFound AndAlso tableItem.TagName = "TR") Then
                            nextRowItem = tableItem
                            Exit While
                        End If
                    End If
                    ctr = ctr + 1
                End While

                If (IsNothing(nextRowItem)) Then
                    ' Can't find a row after this row, don't even bother searching for a cell in that row
                    Return Nothing
                End If

                ' Find the column in the row that is startcol
                Dim colIndex As Integer = currentCell.ColumnIndex
                Dim resultCell As BaseItem = Nothing
                ' The Boolean result is not checked, so whatever resultCell holds afterwards is
                ' returned.
                nextRowItem.FindColumnByIndex(colIndex, resultCell, False)
                Return resultCell
            End Function

            ''' <summary>
            ''' Finds the previous "TR" BaseItem in the HTMLEditor that is selectable
            ''' based on the item provided
            ''' </summary>
            ''' <param name="currentRow">Current "TR" item</param>
            ''' <param name="currentCell">Current "TD" or "TH" item</param>
            ''' <returns>"TD" or "TH" BaseItem in the previous row or Nothing, if NOT found</returns>
            Friend Overrides Function FindPreviousRowSelectableTag(ByVal currentRow As BaseItem, ByVal currentCell As BaseItem) As BaseItem
                ' Row 0 has no row above it, so the search stops before any lookup.
                Dim prevRow As Integer = currentRow.RowIndex - 1
                If (prevRow < 0) Then
                    ' Can't find a row before this row, don't even bother searching for a cell in that row
                    Return Nothing
                End If

                Dim prevRowItem As BaseItem = Nothing
                ' Both lookups must succeed. A missing row, or a row with no cell at that column,
                ' gives Nothing.
                If (Me.FindRowByIndex(prevRow, prevRowItem, False)) Then
                    ' Find the column in the row that is end col
                    Dim colIndex As Integer = currentCell.ColumnIndex
                    Dim resultCell As BaseItem = Nothing
                    If (prevRowItem.FindColumnByIndex(colIndex, resultCell, False)) Then
                        Return resultCell
                    End If
                End If

                Return Nothing ' Not Found
            End Function

            ''' <summary>
            ''' Finds the next BaseItem of the HTMLEditor that is selectable
            ''' based on the item provided
            ''' </summary>
            ''' <param name="item">BaseItem to find after </param>
            ''' <returns>BaseItem that is AFTER the item provided or Nothing if NOT found</returns>
            Friend Overrides Function FindNextSelectableTag(ByVal item As BaseItem) As BaseItem
                ' Mirrors the backward search: cells only move to TD or TH and GEN: tags only to
                ' GEN: tags. The last item, or any other tag kind, gives Nothing.
                For i As Integer = (item.ItemIndex + 1) To (_itemList.Count - 1)
                    Dim currItem As BaseItem = DirectCast(_itemList.Item(i), BaseItem)
                    If (currItem.IsSelectable) Then

                        If item.TagName = "TD" OrElse item.TagName = "TH" Then
                            If currItem.TagName = "TD" OrElse currItem.TagName = "TH" Then
                                Return currItem
                            End If
                        End If

                        If (item.TagName.StartsWith("GEN:") AndAlso currItem.TagName.StartsWith("GEN:")) Then
                            Return currItem
                        End If
                    End If
                Next

                Return Nothing ' Not Found
            End Function

            Private Structure itemAttribute
                Public parentControlName As String
                Public isInsideItemTemplate As Boolean
            End Structure

        End Class

#End Region

#Region "Marker Tag item (This is a tag that marks the structure)"

        ''' <summary>
        ''' Item with tag name "MARKER". Its MarkerType says whether it marks a deletion, an
        ''' insertion or a bookmark.
        ''' </summary>
        Private Class MarkerItem
            Inherits BaseItem

            <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
            Friend Enum MarkerType
                Deleted
                Inserted
                Bookmark
            End Enum

            Friend Sub New(ByVal editor As HTMLEditor, ByVal parentItem As BaseItem, ByVal ID As String, ByVal itemType As MarkerType)
                MyBase.New(editor, parentItem, "MARKER", ID)
                ' Type can be changed later through the property, while the tag name stays
                ' "MARKER".
                Me.Type = itemType
            End Sub

            Private _type As MarkerType

            Friend Property Type() As MarkerType
                Get
                    Return _type
                End Get
                Set(ByVal Value As MarkerType)
                    _type = Value
                End Set
            End Property

            Friend Overrides ReadOnly Property IsMarker() As Boolean
                Get
                    Return True
                End Get
            End Property

        End Class


#End Region

#Region "TextItem class (stores all inbetween tags text)"

        ''' <summary>
        ''' Holds the text between tags under the tag name "TEXT". The text cannot be changed after
        ''' construction.
        ''' </summary>
        Private Class TextItem
            Inherits BaseItem

            Friend Sub New(ByVal editor As HTMLEditor, ByVal parentItem As BaseItem, ByVal ID As String, ByVal text As String)
                MyBase.New(editor, parentItem, "TEXT", ID)
                _text = text
            End Sub

            Private _text As String

            Friend ReadOnly Property Text() As String
                Get
                    Return _text
                End Get
            End Property

            Friend Overrides ReadOnly Property IsText() As Boolean
                Get
                    Return True
                End Get
            End Property

            ''' <summary>
            ''' Returns if the text between tags is white space 
            ''' if treatNbspAsWhitespace is true, treats the special nbsp character as whitespace
            ''' </summary>
            Friend Overloads Overrides ReadOnly Property IsWhiteSpace(Optional ByVal treatNbspAsWhitespace As Boolean = True) As Boolean
                Get
                    Dim tempStr As String = _text
                    ' Only space, CR, LF, vertical tab and tab are stripped, so any other
                    ' character makes the text count as content. Empty text counts as white space.
                    tempStr = tempStr.Replace(" ", "").Replace(vbCr, "").Replace(vbLf, "").Replace(vbVerticalTab, "").Replace(vbTab, "")

                    ' With the default True, the SpecialNBSP character is also treated as white
                    ' space.
                    If (treatNbspAsWhitespace) Then
                        tempStr = tempStr.Replace(SpecialNBSP, "").Replace(SpecialNBSP, "")
                    End If

                    Return (tempStr.Length = 0)
                End Get
            End Property

            Friend Overrides Sub AppendLayoutHTML(ByRef builder As System.Text.StringBuilder, Optional ByVal IDToOverride As String = "", Optional ByRef HTMLToOverride As String = "")
                ' Marked as appended before the override check, so an overridden item is flagged
                ' too.
                AppendedLayoutHTML = True
                ' When this item's ID matches, the override HTML is written in place of the stored
                ' text.
                If ID = IDToOverride Then
                    builder.Append(HTMLToOverride)
                    Return
                End If


                builder.Append(_text)
            End Sub

            Friend Overrides Sub AppendPreviewHTML(ByRef builder As System.Text.StringBuilder)
                Try
                    ' Hidden text adds nothing to the preview.
                    If (IsTagHidden) Then Return

                    Dim whiteSpaceOnly As Boolean = Me.IsWhiteSpace
                    AppendLayoutHTML(builder)
                Catch ex As Exception
                    ' Errors go to the editor's handler and are not rethrown, so one failing text
                    ' item does not stop the rest of the preview.
                    Editor.HandleException(ex)
                End Try
            End Sub
            
        End Class

#End Region

#Region "Undo Buffer class"

        Friend Class UndoBuffer
            ''' <summary>
            ''' Separates selection item entries. The string and char forms must hold the same
            ''' character so that joining and splitting agree.
            ''' </summary>
            Friend Const SelectionItemSeparator As String = ";"
            Friend Const SelectionItemSeparatorChar As Char = ";"c
        End Class

#End Region

#Region "Drag drop direction"

        <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
        Friend Enum DragDirection
            Above
            Below
            Right
        End Enum

#End Region

#Region "Delete Empty Status enum"

        <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
        Friend Enum DeleteEmptyStatus

            ''' <summary>
            ''' Do not delete the empty tag.
            ''' </summary>
            DoNotDelete


            ''' <summary>
            ''' Prompt the user for deleting the tag.
            ''' </summary>
            DeleteWithPrompting


            ''' <summary>
            ''' Delete empty tag without prompting the user.
            ''' </summary>
            Delete

        End Enum

#End Region

        <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
        Friend Enum TextAlignmentType
            Left
            Center
            Justify
            Right

            Unknown
        End Enum

        <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
        Friend Enum VerticalAlignmentType
            Baseline
            Bottom
            Middle
            Subscript
            Superscript
            TextTop
            TextBottom
            Top

            Unknown
        End Enum

    End Class

End Namespace
