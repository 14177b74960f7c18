' Pairs a grid of layout cells with a cell editor and a tab control of code-editor pages, split by
' a SplitContainer, and relays their events to the host. Initialize binds the grid to a layout
' manager and position. It also gives the grid a callback for refreshing the cell editor and wires
' current-cell changes. After that, each cell move asks the host to commit tab changes and then
' loads the spanning cell into the cell editor. Tab pages come from the host, which answers a
' ResetAllTabs command by setting the command's ReturnObj. Clipboard queries go to the grid or to
' a focused SyntaxEditor. Splitter height, editor visibility and the selected tab persist in
' DesignerSettings.Current.
Imports Crownwood.DotNetMagic.Common

Partial Public Class DataGridEditor
    Inherits UserControl

    ''' <summary>
    ''' Same text as the name of the tab page field whose Leave handler is attached in the
    ''' constructor.
    ''' </summary>
    Public Const dge_BaseTabName = "tpgLayoutTagEditor"

    Private Const QuickEditorName As String = "Cell Editor"

    ''' <summary>
    ''' A zero height means the control has no layout area yet, so the saved splitter distance is
    ''' applied only once there is room and the formula editor view is on.
    ''' </summary>
    Private Sub DataGridEditor_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        If Me.Size.Height = 0 Then
            Return
        End If
        If (DesignerSettings.Current.ViewFormulaEditor) Then
            SplitContainer1.SplitterDistance = DesignerSettings.Current.FormulaEditorHeight
        End If
    End Sub

    ''' <summary>
    ''' Runs on resize of the grid or the cell editor. It finds the first column whose row-0 cell is
    ''' displayed and toggles the scrollbars so the rendering area is recomputed. It then scrolls
    ''' back to that column. Example: if columns 0 to 2 are scrolled off and column 3 is the first
    ''' displayed, first_column is 3 and the grid is scrolled back to column 3. With no rows or
    ''' columns, first_column stays 0.
    ''' </summary>
    Private Sub SplitContainer1Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dataGridView.Resize, cellEditor.Resize
        Dim first_column As Integer = 0
        Dim idx As Integer
        ' Any failure while probing leaves first_column at 0 or at the index already found.
        Try
            If (dataGridView.ColumnCount > 0 AndAlso _
                dataGridView.RowCount > 0) Then
                For idx = 0 To dataGridView.ColumnCount - 1
                    If dataGridView.Rows(0).Cells(idx).Displayed Then
                        first_column = idx
                        Exit For
                    End If
                Next
            End If
        Catch
        End Try
        dataGridView.ScrollBars = ScrollBars.None
        'need to do this to determine the proper rendering area
        dataGridView.ScrollBars = ScrollBars.Both
        Try
            ' Restores only when the index is still in range and the grid reports a scrolling
            ' column, since the property is -1 when there is none.
            If (first_column < dataGridView.ColumnCount) AndAlso _
                dataGridView.FirstDisplayedScrollingColumnIndex >= 0 Then
                dataGridView.FirstDisplayedScrollingColumnIndex = first_column
            End If
        Catch ex As Exception
        End Try
        ' The same off-and-on toggle for the cell editor, using the numeric values named in the
        ' trailing comments.
        cellEditor.ScrollBarType = 6 'ScrollBarType.None
        cellEditor.ScrollBarType = 0 'ScrollBarType.Automatic
        ' Turning AutoScroll off and on makes the user control recompute its own scroll area after
        ' the children resized.
        Me.AutoScroll = False
        Me.AutoScroll = True

    End Sub

    ''' <summary>
    ''' Leave is wired here rather than with a Handles clause, so leaving the layout tag page
    ''' commits the cell editor through CommitChanges.
    ''' </summary>
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        AddHandler tpgLayoutTagEditor.Leave, AddressOf tpgLayoutTagEditor_Leave

    End Sub

    Private _prevContentInQuickEditor As String

    ''' <summary>
    ''' Stored by Initialize after the grid has been set up with the same layout manager.
    ''' </summary>
    Private _layoutMgr As BaseLayout

    ''' <summary>
    ''' Looked up only on the first Initialize, so the SizeChanged handler is attached once even
    ''' when Initialize runs again.
    ''' </summary>
    Private WithEvents mainForm As Form

    ''' <summary>
    ''' Set whenever the user switches between two tabs. UpdateCodeTabs(String) reselects the tab
    ''' with this title after the pages are rebuilt.
    ''' </summary>
    Public currentTabTitle As String = ""

    ''' <summary>
    ''' Flipped together with the grid panel's collapse state by MaximizeEditor. It decides which
    ''' image the expand/collapse button shows.
    ''' </summary>
    Public _isMaximized As Boolean = False

    ''' <summary>
    ''' The CurrentCellChanged handler is removed while the grid re-initializes, so setup does not
    ''' trigger commit requests. Removing before adding also keeps repeated calls from subscribing
    ''' twice. The first UpdateCellEditor call passes False, so it loads the cell without asking the
    ''' host to commit.
    ''' </summary>
    Public Sub Initialize(ByVal layoutMgr As BaseLayout, ByVal gridPosition As Position)
        RemoveHandler dataGridView.CurrentCellChanged, AddressOf dataGridView_CurrentCellChanged
        dataGridView.Initialize(layoutMgr, gridPosition)
        dataGridView.SetUpdateQuickEditorFunc(New Grid.UpdateQuickEditorDelegate(AddressOf UpdateCellEditor))
        UpdateCellEditor(False)
        AddHandler dataGridView.CurrentCellChanged, AddressOf dataGridView_CurrentCellChanged
        If mainForm Is Nothing Then
            mainForm = Me.FindForm()
            AddHandler mainForm.SizeChanged, AddressOf MainForm_SizeChanged
        End If
        _layoutMgr = layoutMgr
        SplitContainer1.BackColor = Color.DarkGray
        dataGridView.Focus()
    End Sub

    ' Definition of Event on DataGridEditor
    Public Event GenTagChangingOnQuickEditor(ByVal e As ChangeOnQEEventArgs)
    Public Event RemoveFromGrid(ByVal e As RemoveFromGridEventArgs)
    Public Event NewControlDropping(ByVal e As DropEventArgs)
    Public Event LayoutChanged(ByVal e As LayoutChangedArgs)
    ''' <summary>
    ''' Grid commands are forwarded unchanged. ResetAllTabs commands sent from this class expect a
    ''' handler to fill ReturnObj.
    ''' </summary>
    Public Event SendCommand(ByVal command As DataGridCommand)
    Public Event RequireUndoRedoButtonChange()

    'This event should be raised whenever there is a selection
    'or content change.  This should be the event that is used
    'to update the button state for copy-paste etc.
    Public Event CellSelectionChanged()

    Private Sub dataGridView_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dataGridView.CellClick
    End Sub

    ''' <summary>
    ''' Attached only by Initialize. Each current-cell move commits pending tab changes before the
    ''' editor switches cells.
    ''' </summary>
    Private Sub dataGridView_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        UpdateCellEditor()
    End Sub

    Private Sub dataGridView_SendCommand(ByVal command As DataGridCommand) Handles dataGridView.SendCommand
        RaiseEvent SendCommand(command)
    End Sub

    Public Function RenameSelectedTag(Optional ByVal newname As String = Nothing) As Boolean
        Return dataGridView.RenameSelectedTag(newname)
    End Function

    Public Function UpdateTagAttribute(ByVal tagIdentifier As String, ByVal attrname As String, ByVal attrval As String) As Boolean
        Return dataGridView.UpdateTagAttribute(tagIdentifier, attrname, attrval)
    End Function

    Private Sub dataGridView_GenTagRemovingFromCell(ByVal e As RemoveFromGridEventArgs) Handles dataGridView.RemoveFromGrid
        RaiseEvent RemoveFromGrid(e)
    End Sub

    ''' <summary>
    ''' Reloads the cell editor with the grid's current cell as it stands, not its SpannedBy cell as
    ''' UpdateCellEditor uses, before passing the event on.
    ''' </summary>
    Private Sub dataGridView_LayoutChanged(ByVal e As LayoutChangedArgs) Handles dataGridView.LayoutChanged
        cellEditor.SetCell(CType(dataGridView.CurrentCell, GridCell))
        RaiseEvent LayoutChanged(e)
    End Sub

    Private Sub dataGridView_NewControlDropping(ByVal e As DropEventArgs) Handles dataGridView.NewControlDropping
        RaiseEvent NewControlDropping(e)
    End Sub

    Private Sub dataGridView_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles dataGridView.GotFocus
        RaiseEvent RequireUndoRedoButtonChange()
    End Sub

    Private Sub dataGridView_LostFocus1(ByVal sender As Object, ByVal e As System.EventArgs) Handles dataGridView.LostFocus
        RaiseEvent RequireUndoRedoButtonChange()
    End Sub

    ''' <summary>
    ''' Grid focus wins. Otherwise the focused descendant must be exactly a SyntaxEditor, because
    ''' the type check is exact and subclasses do not match. Cut is then allowed when that editor
    ''' has a non-empty selection. Every other case returns False.
    ''' </summary>
    Public Function CanCut() As Boolean
        Dim ctrl As Control = Utils.FindFocusedControl(Me)
        If dataGridView.Focused Then
            Return dataGridView.CanCut
        ElseIf (Not ctrl Is Nothing) AndAlso ctrl.GetType() Is GetType(ActiproSoftware.SyntaxEditor.SyntaxEditor) Then
            Dim editor As ActiproSoftware.SyntaxEditor.SyntaxEditor = CType(ctrl, ActiproSoftware.SyntaxEditor.SyntaxEditor)
            Return editor.SelectedView.SelectedText <> ""
        End If
        Return False
    End Function

    ''' <summary>
    ''' Same routing as CanCut: the grid's own answer, else a non-empty selection in a focused
    ''' SyntaxEditor.
    ''' </summary>
    Public Function CanCopy() As Boolean
        Dim ctrl As Control = Utils.FindFocusedControl(Me)
        If dataGridView.Focused Then
            Return dataGridView.CanCopy
        ElseIf (Not ctrl Is Nothing) AndAlso ctrl.GetType() Is GetType(ActiproSoftware.SyntaxEditor.SyntaxEditor) Then
            ' Pan2 has the focus - we'll query to see if the canCopy operation is
            ' enabled there.
            Dim editor As ActiproSoftware.SyntaxEditor.SyntaxEditor = CType(ctrl, ActiproSoftware.SyntaxEditor.SyntaxEditor)
            Return editor.SelectedView.SelectedText <> ""
        End If
        Return False
    End Function

    ''' <summary>
    ''' Unlike the other queries, the SyntaxEditor branch asks the view whether it can paste instead
    ''' of looking at the selection.
    ''' </summary>
    Public Function CanPaste() As Boolean
        Dim ctrl As Control = Utils.FindFocusedControl(Me)
        If dataGridView.Focused Then
            Return dataGridView.CanPaste
        ElseIf (Not ctrl Is Nothing) AndAlso ctrl.GetType() Is GetType(ActiproSoftware.SyntaxEditor.SyntaxEditor) Then
            Dim editor As ActiproSoftware.SyntaxEditor.SyntaxEditor = CType(ctrl, ActiproSoftware.SyntaxEditor.SyntaxEditor)
            Return editor.SelectedView.CanPaste
        End If
        Return False
    End Function

    ''' <summary>
    ''' Delete needs selected text in the SyntaxEditor, as cut does.
    ''' </summary>
    Public Function CanDelete() As Boolean
        Dim ctrl As Control = Utils.FindFocusedControl(Me)
        If dataGridView.Focused Then
            Return dataGridView.CanDelete
        ElseIf (Not ctrl Is Nothing) AndAlso ctrl.GetType() Is GetType(ActiproSoftware.SyntaxEditor.SyntaxEditor) Then
            Dim editor As ActiproSoftware.SyntaxEditor.SyntaxEditor = CType(ctrl, ActiproSoftware.SyntaxEditor.SyntaxEditor)
            Return editor.SelectedView.SelectedText <> ""
        End If
        Return False
    End Function

    ''' <summary>
    ''' False when no cell editor exists, so callers need no check of their own.
    ''' </summary>
    Public Function HasChangesOnCellEditor() As Boolean
        If cellEditor Is Nothing Then
            Return False
        Else
            Return cellEditor.HasChanges
        End If
    End Function

    ''' <summary>
    ''' Applies pending cell editor edits first, then sends CommitCodeTabInput through the grid, so
    ''' the code tabs commit after the cell editor.
    ''' </summary>
    Public Sub CommitChanges()
        If cellEditor Is Nothing Then
            Return
        End If
        cellEditor.CommitChanges()
        dataGridView.RaiseSendCommand(New DataGridCommand(CommandType.CommitCodeTabInput, Nothing))

    End Sub

    ''' <summary>
    ''' By default the cell editor is committed first, so the returned layout includes edits not yet
    ''' applied. Pass False to read the layout without committing.
    ''' </summary>
    Public Function GetDataLayout(Optional ByVal commitQEUpdate As Boolean = True) As DataLayout
        If dataGridView Is Nothing Then
            Return Nothing
        End If
        ' Doing this to clean up the layout 
        ' when switching from markup view.
        If commitQEUpdate Then
            cellEditor.CommitChanges()
        End If
        Return dataGridView.GetDataLayout(False, False, False)
    End Function

    ''' <summary>
    ''' Nothing when the grid does not exist.
    ''' </summary>
    Public ReadOnly Property Position() As Position
        Get
            If dataGridView IsNot Nothing Then
                Return dataGridView.Position
            End If
            Return Nothing
        End Get
    End Property

    Private Sub quickEditor_RequireUndoRedoButtonChange() Handles cellEditor.RequireUndoRedoButtonChange
        RaiseEvent RequireUndoRedoButtonChange()
    End Sub

    Private Sub cellEditor_LayoutChanged(ByVal e As LayoutChangedArgs) Handles cellEditor.LayoutChanged
        RaiseEvent LayoutChanged(e)
    End Sub

    ''' <summary>
    ''' The editor tabs are reset generically when more than one spanned cell is selected and those
    ''' cells together display more than one tag. Example: two selected cells with one tag each give
    ''' a count of 2, so the tabs are reset. A single cell holding two tags has links.Count 1, so
    ''' nothing is reset. CellSelectionChanged is raised in every case.
    ''' </summary>
    Private Sub CellChanged() Handles dataGridView.CellChanged
        ' Add the code to disable the formula editor if:
        ' 1. If there are more than one item selected in the datagrid
        '    and the concat of all the cells selected has > 1 tag.
        Dim links As ArrayList = CurrentGrid.GetSelectedSpannedCells
        Dim totalHTML As ArrayList = New ArrayList
        If (links.Count > 1) Then
            For Each c As GridCell In links
                totalHTML.AddRange(c.GetDisplayedTag)
            Next
            If (totalHTML.Count > 1) Then
                ' Need to reset all tabs so the user can see that the editor is disabled
                ResetTabs()
            End If
        End If
        RaiseEvent CellSelectionChanged()
    End Sub

    ''' <summary>
    ''' Proforma grids always get the generic tab set. Other grids get the tabs for the tag's
    ''' identifier. The tag is then forwarded as a CurrentTagChanged command.
    ''' </summary>
    Private Sub CurrentTagChanged(ByVal tag As Parser.Tag) Handles dataGridView.CurrentTagChanged
        If Utils.IsProforma(dataGridView) Then
            ResetTabs()
        Else
            UpdateCodeTabs(tag)
        End If
        dataGridView.RaiseSendCommand(New DataGridCommand(CommandType.CurrentTagChanged, tag))
    End Sub

    Private Sub cellEditor_GenTagChangingOnQuickEditor(ByVal e As ChangeOnQEEventArgs) Handles cellEditor.GenTagChangingOnQuickEditor
        RaiseEvent GenTagChangingOnQuickEditor(e)
    End Sub

    ''' <summary>
    ''' Also handed to the grid as its callback. With no current cell, or with a section header as
    ''' current cell, the cell editor is cleared.
    ''' </summary>
    Public Sub UpdateCellEditor(Optional ByVal commitPreviousChanges As Boolean = True)
        If commitPreviousChanges Then
            RaiseEvent SendCommand(New DataGridCommand(CommandType.CommitAllTabChanges, Nothing))
        End If

        If dataGridView.CurrentCell Is Nothing OrElse _
            CType(dataGridView.CurrentCell, GridCell).IsSectionHeader Then
            cellEditor.SetCell(Nothing)
            Return
        End If

        ' Deal with the situation of CellSpan in subCel?
        ' If one grid cell is chosen and all the tags within this cell is on display, the "whole" grid
        ' cell will be HTMLSelected. When any change is applied to the cell, the change should be 
        ' applied to the top most cell (Image tag takes the whole cell). It doesnt matter which sub-cell
        ' is the current cell of markup.
        Dim cell As GridCell = CType(dataGridView.CurrentCell, GridCell).SpannedBy

        cellEditor.SetCell(cell)


        dataGridView.Focus()

    End Sub

    ''' <summary>
    ''' Layout is suspended for both this control and the tab control while pages are swapped. A
    ''' Nothing tag falls back to the generic reset.
    ''' </summary>
    Private Sub UpdateCodeTabs(Optional ByVal tag As Parser.Tag = Nothing)
        Me.SuspendLayout()
        tcEditorTabControl.SuspendLayout()
        If tag Is Nothing Then
            ' Reset all tabs
            ResetTabs()
        Else
            ResetTabs(tag.Identifier)
        End If
        tcEditorTabControl.ResumeLayout()
        Me.ResumeLayout()
        dataGridView.Focus()
    End Sub

    ''' <summary>
    ''' After rebuilding for tagId, any tab whose title matches currentTabTitle, ignoring case, is
    ''' selected. A page named CellEditor is selected without Select(). Pass needToFocus False to
    ''' leave keyboard focus where it is.
    ''' </summary>
    Public Sub UpdateCodeTabs(ByVal tagId As String, Optional ByVal needToFocus As Boolean = True)
        tcEditorTabControl.SuspendLayout()
        ResetTabs(tagId)
        If (currentTabTitle IsNot Nothing AndAlso _
            currentTabTitle.Trim() <> "" AndAlso _
            (tcEditorTabControl.TabPages.Count <> 0)) Then
            Dim tp As Crownwood.DotNetMagic.Controls.TabPage
            For Each tp In tcEditorTabControl.TabPages
                If tp.Title.Equals(currentTabTitle, StringComparison.InvariantCultureIgnoreCase) Then
                    tp.Selected = True
                    If Not tp.Name.Equals("CellEditor", StringComparison.InvariantCultureIgnoreCase) Then
                        tp.Select()
                    End If
                End If
            Next
        End If
        tcEditorTabControl.ResumeLayout()
        If needToFocus Then
            dataGridView.Focus()
        End If

    End Sub

    Public Sub ResetTabs()
        ' The host fills dgc.ReturnObj while handling SendCommand. The returned value must be an
        ' ArrayList of TabPage, which replace the tabs shown when they differ (each control chosen
        ' has its own); if no handler sets ReturnObj, the tabs shown are kept.
        Dim dgc As New DataGridCommand(CommandType.ResetAllTabs)
        RaiseEvent SendCommand(dgc)
        ' Rebuilds when no pages are shown, or when the host returned a list that differs by
        ' count, order or page instance. With pages shown and no ReturnObj, the current pages
        ' stay. While adding, the page titled like the saved FormulaEditorSelectedTab becomes
        ' selected.
        If tcEditorTabControl.TabPages.Count = 0 OrElse (dgc.ReturnObj IsNot Nothing AndAlso Not ShowsTabs(CType(dgc.ReturnObj, ArrayList))) Then
            If Not IsNothing(tcEditorTabControl.Controls) Then
                tcEditorTabControl.TabPages.Clear()
            End If
            dataGridView.Focus()
            If dgc.ReturnObj IsNot Nothing Then
                Dim tabs As ArrayList = CType(dgc.ReturnObj, ArrayList)
                For Each tb As Crownwood.DotNetMagic.Controls.TabPage In tabs
                    tcEditorTabControl.TabPages.Add(tb)
                    If (DesignerSettings.Current.FormulaEditorSelectedTab IsNot Nothing) Then
                        If DesignerSettings.Current.FormulaEditorSelectedTab = tb.Title Then
                            tb.Selected = True
                        End If
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>Whether the tab control shows these pages, in this order.</summary>
    Private Function ShowsTabs(ByVal tabs As ArrayList) As Boolean
        ' Compares page references position by position. The same pages in a different order count
        ' as different and cause a rebuild.
        If tabs.Count <> tcEditorTabControl.TabPages.Count Then Return False
        For i As Integer = 0 To tabs.Count - 1
            If tabs(i) IsNot tcEditorTabControl.TabPages(i) Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' Selects the tab whose trimmed title equals str. Without a saved editor height, the splitter
    ''' is placed 300 pixels above the bottom, floored at 0. Example: a height of 800 gives a
    ''' distance of 500, which is then saved.
    ''' </summary>
    Public Sub SetTabSelectedInDefaultSize(ByVal str As String)
        Dim tb As Crownwood.DotNetMagic.Controls.TabPage
        For Each tb In tcEditorTabControl.TabPages
            If tb.Title.Trim = str Then
                tb.Selected = True
            End If
        Next

        If (DesignerSettings.Current.FormulaEditorHeight = 0) Then
            SplitContainer1.SplitterDistance = Math.Max(0, Me.Size.Height - 300)
            ' Store the new value
            DesignerSettings.Current.FormulaEditorHeight = SplitContainer1.SplitterDistance
        End If

        DesignerSettings.Current.ViewFormulaEditor = True
        DesignerSettings.Current.FormulaEditorSelectedTab = str
    End Sub

    ''' <summary>
    ''' Same rebuild as ResetTabs(), but ctrlName travels as the command's single argument so the
    ''' host can return that control's pages.
    ''' </summary>
    Private Sub ResetTabs(ByVal ctrlName As String)
        Dim dgc As New DataGridCommand(CommandType.ResetAllTabs, New Object() {ctrlName})
        RaiseEvent SendCommand(dgc)
        If tcEditorTabControl.TabPages.Count = 0 OrElse (dgc.ReturnObj IsNot Nothing AndAlso Not ShowsTabs(CType(dgc.ReturnObj, ArrayList))) Then
            If Not IsNothing(tcEditorTabControl.Controls) Then
                tcEditorTabControl.TabPages.Clear()
            End If
            dataGridView.Focus()
            If dgc.ReturnObj IsNot Nothing Then
                Dim tabs As ArrayList = CType(dgc.ReturnObj, ArrayList)
                For Each tb As Crownwood.DotNetMagic.Controls.TabPage In tabs
                    tcEditorTabControl.TabPages.Add(tb)
                    If DesignerSettings.Current.FormulaEditorSelectedTab IsNot Nothing Then
                        If DesignerSettings.Current.FormulaEditorSelectedTab = tb.Title Then
                            tb.Selected = True
                        End If
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Text edits in the cell editor change what undo and redo can do, so the host is told to
    ''' refresh those buttons.
    ''' </summary>
    Public Sub QuickEditor_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cellEditor.TextChanged
        RaiseEvent RequireUndoRedoButtonChange()
    End Sub

    ''' <summary>
    ''' Shadows, so this runs only when called through a DataGridEditor reference; through a Control
    ''' reference the base Focus runs. It prefers the grid when the grid is visible.
    ''' </summary>
    Public Shadows Sub Focus()
        If dataGridView IsNot Nothing AndAlso dataGridView.Visible Then
            dataGridView.Focus()
        Else
            MyBase.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Nudges the splitter by one pixel and back to force a re-layout after the main form resizes.
    ''' Above a height of 300 it shrinks first; otherwise it grows first. Panel1 is expanded for the
    ''' nudge and collapsed again if it was collapsed. The nudge needs a height above twice
    ''' Panel1MinSize. Errors are ignored.
    ''' </summary>
    Public Sub MainForm_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            If DesignerSettings.Current.ViewFormulaEditor Then
                If Me.Size.Height > 0 Then
                    ' We only want to call this function if the control is visible
                    If (Me.Size.Height > SplitContainer1.Panel1MinSize * 2) Then

                        Dim ischecked As Boolean = SplitContainer1.Panel1Collapsed
                        SplitContainer1.Panel1Collapsed = False
                        If Me.Size.Height > 300 Then
                            SplitContainer1.SplitterDistance = SplitContainer1.SplitterDistance - 1
                            SplitContainer1.SplitterDistance = SplitContainer1.SplitterDistance + 1
                        Else
                            SplitContainer1.SplitterDistance = SplitContainer1.SplitterDistance + 1
                            SplitContainer1.SplitterDistance = SplitContainer1.SplitterDistance - 1
                        End If
                        If ischecked Then
                            SplitContainer1.Panel1Collapsed = True
                        End If
                    End If
                End If
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Toggles Panel1's collapse state and the maximized flag together, then updates the button
    ''' image to match.
    ''' </summary>
    Public Sub MaximizeEditor()
        SplitContainer1.Panel1Collapsed = Not SplitContainer1.Panel1Collapsed()
        _isMaximized = Not _isMaximized
        SetMaximizeRestoreImage()
    End Sub

    ''' <summary>
    ''' Recorded only when both the old and the new page exist, so the first selection from no page
    ''' is not saved as the user's choice.
    ''' </summary>
    Private Sub tcEditorTabControl_SelectionChanged(ByVal sender As Crownwood.DotNetMagic.Controls.TabControl, ByVal oldPage As Crownwood.DotNetMagic.Controls.TabPage, ByVal newPage As Crownwood.DotNetMagic.Controls.TabPage) Handles tcEditorTabControl.SelectionChanged
        If newPage IsNot Nothing AndAlso oldPage IsNot Nothing Then
            currentTabTitle = newPage.Title
            DesignerSettings.Current.FormulaEditorSelectedTab = newPage.Title
        End If
    End Sub

    ''' <summary>
    ''' Entering the layout tag page refreshes the maximize/restore image from the current flag.
    ''' </summary>
    Private Sub tpgLayoutTagEditor_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles tpgLayoutTagEditor.Enter
        SetMaximizeRestoreImage()
    End Sub

    Private Sub tpgLayoutTagEditor_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
        CommitChanges()
    End Sub

    ''' <summary>
    ''' The image names the action the button will take: restore while maximized, maximize
    ''' otherwise.
    ''' </summary>
    Private Sub SetMaximizeRestoreImage()
        If _isMaximized Then
            cellEditor.btnExpandCollapse.Image = BaseMenu.LoadImageResource("CodeEditorRestore.gif", dataGridView)
        Else
            cellEditor.btnExpandCollapse.Image = BaseMenu.LoadImageResource("CodeEditorMaximize.gif", dataGridView)
        End If
    End Sub

    Public ReadOnly Property CurrentCellEditor() As CellEditor
        Get
            Return cellEditor
        End Get
    End Property

    ''' <summary>
    ''' CellChanged reads the selected spanned cells through this property.
    ''' </summary>
    Public ReadOnly Property CurrentGrid() As Grid
        Get
            Return dataGridView
        End Get
    End Property
End Class
