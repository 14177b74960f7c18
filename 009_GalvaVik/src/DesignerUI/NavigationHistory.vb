' Keeps a browser-style back and forward history of panel and page name pairs for the designer.
' Push adds a pair after the current position, discarding any forward entries and capping the list
' length. NavigateBackward and NavigateForward move the current position and delete neighbouring
' duplicates they step onto. The list, the current index and the current element are shared state
' that the methods keep consistent: an empty history has index -1 and no element, otherwise the
' element is the list entry at the index. DeleteHistoryForElement and the Delete*History methods
' prune entries, then restore that link or reset to empty.
Namespace DesignerUI

#Region " Browser like navigation"

''' <summary>
'''   This class implements navigation history of our browser
''' </summary>
''' <remarks></remarks>
Friend Class NavigationHistory
    ''' <summary>
    ''' Caps how far the current index may grow; Push trims the oldest entries once the index
    ''' exceeds it, so the list holds 1001 entries after such a trim.
    ''' </summary>
    Private Const MAXIMUMLENGTH As Integer = 1000

    ''' <summary>
    ''' A history entry identified by panel and page name; two entries count as the same place only
    ''' when both names match.
    ''' </summary>
    Public Class Pair
        Friend PageName As String
        Friend PanelName As String

        ''' <summary>
        ''' The constructor takes the panel first and the page second, the reverse of the field
        ''' order.
        ''' </summary>
        Friend Sub New(ByVal panel As String, ByVal page As String)
            Me.PageName = page
            Me.PanelName = panel
        End Sub
    End Class

    ''' <summary>
    ''' Ordered oldest to newest; entries after _currentIndex are the forward history.
    ''' </summary>
    Private _navigationHistoryList As New List(Of Pair)()
    ''' <summary>
    ''' Cached copy of the entry at _currentIndex, used after list edits to find where the current
    ''' place has moved.
    ''' </summary>
    Private _currentElement As Pair
    ''' <summary>
    ''' -1 when the history is empty; otherwise an index into the list.
    ''' </summary>
    Private _currentIndex As Integer

    Friend Sub New()
        Me._currentIndex = -1
        Me._currentElement = Nothing
    End Sub

    ''' <summary>
    ''' Starts the history with a single current entry, so CanNavigateBack and CanNavigateForward
    ''' are both False.
    ''' </summary>
    Friend Sub New(ByVal panelName As String, ByVal pageName As String)
        Me._navigationHistoryList.Add(New Pair(panelName, pageName))
        Me._currentElement = Me._navigationHistoryList(0)
        Me._currentIndex = 0
    End Sub

    ''' <summary>
    ''' Records a visit as the new current entry. Blank panel names are ignored, and a missing page
    ''' is filled from the current entry or, when there is none, from the main form's open page.
    ''' </summary>
    Friend Sub Push(ByVal panel As String, Optional ByVal page As String = Nothing)

        If panel Is Nothing OrElse panel.Trim() = "" Then
            Return
        End If

        ' Rebuilds the list if it was ever set to Nothing, resetting to the empty state.
        If Me._navigationHistoryList Is Nothing Then
            Me._navigationHistoryList = New List(Of Pair)()
            Me._currentIndex = -1
            Me._currentElement = Nothing
        End If

        'if page is Nothing, we will push whatever center pane is current
        If page Is Nothing Then
            ' With no valid current entry there is no page to reuse, so the page is taken from the
            ' main form's design and preview page, if one is open.
            If Me._navigationHistoryList.Count = 0 OrElse Me._currentIndex < 0 OrElse Me._currentIndex >= Me._navigationHistoryList.Count Then

                If Main.MainForm.Instance IsNot Nothing AndAlso Main.MainForm.Instance.CurrentDesignAndPreviewPage IsNot Nothing Then
                    page = Main.MainForm.Instance.CurrentDesignAndPreviewPage.DisplayFileName
                End If
            Else
                ' Otherwise the current page is kept and only the panel changes.
                page = Me._navigationHistoryList(Me._currentIndex).PageName
            End If
        End If

        'Only thing that can be null is the PageName
        Debug.Assert(panel IsNot Nothing AndAlso page IsNot Nothing)

        'Do not push the same thing in the stack again
        If Me._currentIndex >= 0 AndAlso Me._currentElement.PageName = page AndAlso Me._currentElement.PanelName = panel Then
            Return
        End If

        ' Pushing after going back drops the forward entries, as a browser does; e.g. list A,B,C
        ' at index 0 is cut to A before the new pair is added.
        If Me._currentIndex >= 0 AndAlso Me._navigationHistoryList.Count > 0 AndAlso Me._currentIndex < Me._navigationHistoryList.Count - 1 Then
            Me._navigationHistoryList.RemoveRange(Me._currentIndex + 1, Me._navigationHistoryList.Count - Me._currentIndex - 1)
        End If

        Me._navigationHistoryList.Add(New Pair(panel, page))
        Me._currentIndex = Me._currentIndex + 1
        Me._currentElement = Me._navigationHistoryList(Me._currentIndex)

        'handle the situation where the list is too long
        If Me._currentIndex > MAXIMUMLENGTH Then

            ' Number of oldest entries to drop: index 1001 gives 1, leaving the new entry at index
            ' 1000.
            Dim index As Integer = Me._currentIndex - MAXIMUMLENGTH
            Me._navigationHistoryList.RemoveRange(0, index)
            Me._currentIndex = Me._currentIndex - index

            ' Checks that the entry at the shifted index is still the current pair; if not, the
            ' list is searched from the newest end.
            If Me._currentIndex < 0 OrElse Me._currentIndex > Me._navigationHistoryList.Count - 1 OrElse Me._navigationHistoryList(Me._currentIndex).PanelName <> Me._currentElement.PanelName OrElse Me._navigationHistoryList(Me._currentIndex).PageName <> Me._currentElement.PageName Then

                'navigation history has changed since we navigated here, but we can still go back to the current element if we search backwards 
                Dim found As Boolean = False
                ' j walks from the last index down to 0 while i only counts iterations.
                Dim j As Integer = Me._navigationHistoryList.Count - 1

                For i As Integer = 0 To Me._navigationHistoryList.Count - 1
                    If Me._navigationHistoryList(j).PageName = Me._currentElement.PageName AndAlso Me._navigationHistoryList(j).PanelName = Me._currentElement.PanelName Then
                        Me._currentIndex = j
                        found = True
                        Exit For
                    End If
                    j = j - 1
                Next

                ' With the current pair gone from the list, the whole history resets to the empty
                ' state.
                If Not found Then
                    Me._navigationHistoryList.Clear()
                    Me._currentIndex = -1
                    Me._currentElement = Nothing
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Keeps the current entry and the forward history; the current entry becomes index 0.
    ''' </summary>
    Friend Sub DeleteBackHistory()
        If Me._currentIndex > 0 Then
            Me._navigationHistoryList.RemoveRange(0, Me._currentIndex)
            Me._currentIndex = 0
        End If
    End Sub
    ''' <summary>
    ''' Drops entries after the current one; on an empty history Count - 1 is -1, equal to the
    ''' index, so nothing happens.
    ''' </summary>
    Friend Sub DeleteForwardHistory()
        If Me._currentIndex < Me._navigationHistoryList.Count - 1 Then
            Me._navigationHistoryList.RemoveRange(Me._currentIndex + 1, Me._navigationHistoryList.Count - Me._currentIndex - 1)
        End If
    End Sub

    ''' <summary>
    ''' Removes every entry for a page; a blank panelName matches the page in any panel, otherwise
    ''' the panel must match too. If the current entry matches, the whole history is cleared.
    ''' </summary>
    Friend Sub DeleteHistoryForElement(ByVal pageName As String, ByVal panelName As String)

        If (Me._navigationHistoryList.Count = 0) Then
            Return
        ElseIf Me._currentIndex = -1 Then
            Debug.Assert(False) 'len is 0, don't go here
            Return
        End If

        If Me._currentElement Is Nothing Then
            Debug.Assert(False) 'current is nothing, but there is still something in the list?
            Return
        End If

        Dim indexes As New List(Of Integer)()
        Dim exactMatchOnly As Boolean = False
        ' exactMatchOnly is set when no panel is given, and then the panel is not compared.
        If (panelName Is Nothing OrElse panelName.Trim() = "") Then
            exactMatchOnly = True
        End If
        Dim index As Integer = 0
        For Each pair As Pair In Me._navigationHistoryList
            If pair.PageName = pageName Then
                If (exactMatchOnly OrElse pair.PanelName = panelName) Then
                    indexes.Add(index)
                End If
            End If
            index = index + 1
        Next

        If Me._currentElement.PageName = pageName Then
            'we are either going to remove currentElement, or shift the currentIndex
            If (exactMatchOnly OrElse (Me._currentElement.PanelName = panelName)) Then
                'remove currentElement and reset everything
                Me._navigationHistoryList.Clear()
                Me._currentIndex = -1
                Me._currentElement = Nothing
                Return
            End If
        End If

        If (indexes.Count = 0) Then
            'the pattern didn't match anything, so there is nothing to remove
            Return
        End If

        'remove all the elements that match the page name
        index = indexes.Count - 1
        ' Removes from the highest collected index down so the remaining indexes stay valid, and
        ' shifts _currentIndex down for each removed entry before it. E.g. indexes 0 and 3 with
        ' current 2: removing 3 leaves 2, removing 0 gives 1.
        For i As Integer = 0 To indexes.Count - 1
            Me._navigationHistoryList.RemoveAt(indexes(index))
            If indexes(index) < Me._currentIndex Then
                Me._currentIndex = Me._currentIndex - 1
            End If
            index = index - 1
        Next

        'get the index again very naively by looking for current element
        If (Me._currentElement.PanelName <> Me._navigationHistoryList(Me._currentIndex).PanelName) OrElse (Me._currentElement.PageName <> Me._navigationHistoryList(Me._currentIndex).PageName) Then
            'maybe they are not in the same place, try to find currentElement
            index = 0
            For Each pair As Pair In Me._navigationHistoryList
                If pair.PageName = Me._currentElement.PageName AndAlso pair.PanelName = Me._currentElement.PanelName Then
                    Me._currentIndex = index
                    Return
                End If
                index = index + 1
            Next
            'if we can't find anything the same, don't have a currentElement or currentIndex.
            Me._navigationHistoryList.Clear()
            Me._currentIndex = -1
            Me._currentElement = Nothing
        End If
    End Sub

    ''' <summary>
    ''' False on an empty history, where the index is -1, and at the first entry.
    ''' </summary>
    Friend ReadOnly Property CanNavigateBack() As Boolean
        Get
            If Me._currentIndex > 0 Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' On an empty history Count - 1 equals the index -1, so this is False.
    ''' </summary>
    Friend ReadOnly Property CanNavigateForward() As Boolean
        Get
            If Me._currentIndex < Me._navigationHistoryList.Count - 1 Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' Peeks at the next entry without moving; returns Nothing at the end of the history.
    ''' </summary>
    Friend Function GetForwardPair() As Pair
        If CanNavigateForward Then
            Return Me._navigationHistoryList(Me._currentIndex + 1)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Peeks at the previous entry without moving; returns Nothing at the start or on an empty
    ''' history.
    ''' </summary>
    Friend Function GetBackwardPair() As Pair
        If CanNavigateBack Then
            Return Me._navigationHistoryList(Me._currentIndex - 1)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Steps back one entry and returns the new current pair; with nothing behind, it returns the
    ''' current pair unchanged, which is Nothing on an empty history.
    ''' </summary>
    Friend Function NavigateBackward() As Pair
        If Not CanNavigateBack Then
            Return Me._currentElement
        End If

        Dim pageName As String = Me._currentElement.PageName
        Dim panelName As String = Me._currentElement.PanelName

        Me._currentIndex = Me._currentIndex - 1
        Me._currentElement = Me._navigationHistoryList(Me._currentIndex)

        ' Skips and deletes entries equal to the one just left. E.g. A,B,B at index 2: stepping to
        ' index 1 finds B again, removes index 2 and lands on A at index 0.
        While pageName = Me._currentElement.PageName AndAlso panelName = Me._currentElement.PanelName AndAlso CanNavigateBack
            'remove the element that's not valid
            Me._navigationHistoryList.RemoveAt(Me._currentIndex + 1)
            Me._currentIndex = Me._currentIndex - 1
            Me._currentElement = Me._navigationHistoryList(Me._currentIndex)
        End While

        Return Me._currentElement
    End Function

    Friend Function NavigateForward() As Pair
        If Not CanNavigateForward Then
            Return Me._currentElement
        End If

        Dim pageName As String = Me._currentElement.PageName
        Dim panel As String = Me._currentElement.PanelName

        Me._currentIndex = Me._currentIndex + 1
        Me._currentElement = Me._navigationHistoryList(Me._currentIndex)

        ' Mirror of the backward loop. E.g. A,B,B,C at index 1: stepping to index 2 finds B again,
        ' removing index 1 leaves A,B,C with index 2 on C.
        While pageName = Me._currentElement.PageName AndAlso panel = Me._currentElement.PanelName AndAlso CanNavigateForward
            'remove the element that's not valid; the entries after it move down one, so the
            'current index now holds the next entry
            Me._navigationHistoryList.RemoveAt(Me._currentIndex - 1)
            Me._currentElement = Me._navigationHistoryList(Me._currentIndex)
        End While

        Return Me._currentElement
    End Function

    ''' <summary>
    ''' Nothing when the history is empty.
    ''' </summary>
    Friend Function GetCurrentPair() As Pair
        Return Me._currentElement
    End Function

    ''' <summary>
    ''' Returns the newest entry for the page: the current entry if it matches, otherwise the first
    ''' match in a backward scan.
    ''' </summary>
    Friend Function GetLastPairForThisPage(ByVal pageName As String) As Pair

        If Me._currentElement Is Nothing Then
            Return Nothing
        ElseIf Me._currentElement.PageName = pageName Then
            Return Me._currentElement
        End If

        If Me._navigationHistoryList.Count < 2 Then
            Return Nothing
        End If

        ' i starts at Count - 2 and walks down to 0, so the last list entry is not compared.
        Dim i As Integer = Me._navigationHistoryList.Count - 2

        For index As Integer = 0 To Me._navigationHistoryList.Count - 2
            If Me._navigationHistoryList(i).PageName = pageName Then
                Return Me._navigationHistoryList(i)
            End If
            i = i - 1
        Next

        Return Nothing
    End Function

End Class

#End Region

End Namespace
