Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.CustomDataGrid
Imports GalvaVik.DesignerUI.Main

Namespace DesignerUI
Partial Friend Class BlockEditor
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' True only while the property sheet selection is being cleared in
    ''' DataGridEditor1_CurrentTagChanged.
    ''' </summary>
    Private currrentTagChanging As Boolean

    ''' <summary>
    ''' Removes the tags that are no longer in the current gen tags within a control
    ''' </summary>
    ''' <remarks>Also removes dataprovider composers, formulas, etc which belonged to the
    ''' tags which are not in the current list.</remarks>
    Private Sub RemoveTag(ByVal tags() As Parser.Tag)

        For Each tag As Parser.Tag In tags
            If tag.HasIdentifier Then

                Dim controlName As String = tag.Identifier
                ' A tag with an empty identifier skips compositor, dictionary and query cleanup,
                ' but a GEN:CONTROL tag still has its page class code removed below.
                If (controlName <> "") Then
                    If CompDef.IsCompositorExisting(controlName) Then
                        CompDef.RemoveCompositor(controlName, False)
                    End If

                    If MasterDict.ContainsKey(BaseClasses.Utils.StringUtils.InvariantUCase(controlName)) Then
                        MasterDict.Remove(BaseClasses.Utils.StringUtils.InvariantUCase(controlName))
                    End If

                    'Deleting the navigation history for that tag related nodes
                    MainForm.Instance.CurrentDesignAndPreviewPage.DeleteNavigationHistoryForElement("", controlName)

                    ' Now remove all grids.
                    Dim nodes As ArrayList = MainForm.Instance.CurrentDesignAndPreviewPage.GetSubNodes(controlName)
                    Dim RemoveDataLayouts As New ArrayList
                    Dim layout As DataLayout = MainForm.Instance.CurrentDesignAndPreviewPage.GetDataLayoutForGenTag(tag)
                    ' Child nodes are only cleaned up when the tag owns a data layout. Otherwise
                    ' the sub nodes list is fetched but never used.
                    If layout IsNot Nothing Then
                        For Each child As TreeNode In nodes
                            If CompDef.IsCompositorExisting(child.Text) Then
                                CompDef.RemoveCompositor(child.Text, False)
                            End If

                            If MasterDict.ContainsKey(BaseClasses.Utils.StringUtils.InvariantUCase(child.Text)) Then
                                MasterDict.Remove(BaseClasses.Utils.StringUtils.InvariantUCase(child.Text))
                            End If

                            Dim DataLayout As DataLayout = DesignAndPreviewPage.GetDataLayoutFromNode(child)
                            If DataLayout IsNot Nothing Then
                                'Deleting the navigation history for that tag related nodes
                                MainForm.Instance.CurrentDesignAndPreviewPage.DeleteNavigationHistoryForElement("", child.Text)
                                RemoveDataLayouts.Add(DataLayout)

                            End If
                        Next
                        Dim LD As New LayoutDefinition
                        LD.Layout = CType(RemoveDataLayouts.ToArray(GetType(DataLayout)), DataLayout())
                        ' Names defined inside the removed layouts, such as controls nested in a
                        ' grid, are also removed from the dictionary. These keys are used exactly
                        ' as returned, without upper-casing.
                        Dim CannotBeDeleted As ICollection = PageBuilder.PageUtils.GetMasterDictionary(LD).Keys
                        For Each RemovedControlName As String In CannotBeDeleted
                            If MasterDict.ContainsKey(RemovedControlName) Then
                                MasterDict.Remove(RemovedControlName)
                            End If
                        Next

                    End If

                    'Remove the non UI compositors whose control does not exist anymore.
                    Dim compositors As ComponentAttributeGroup() = CompDef.GetCompositors("")
                    For Each comp As ComponentAttributeGroup In compositors
                        If comp.IsNonUICompositor Then

                            ' If the control doesn't exist, get rid of the compositor.
                            ' Sometimes users will "cut" fields and paste them some place else.
                            ' We don't have a specific mechanism for this yet, so all we can
                            ' do is assume that they will be pasted on the same control.

                            If Not (comp.InsideControl = "") Then
                                ' This must run after the tag's own compositors are removed above,
                                ' so a non-UI compositor whose control was just deleted is seen as
                                ' orphaned.
                                If Not CompDef.IsCompositorExisting(comp.InsideControl) Then
                                    CompDef.RemoveCompositor(comp.Name, False)
                                End If
                            End If
                        End If
                    Next

                    'Reset Query flag for the components which might have query flag set
                    'dependant on the control
                    compositors = CompDef.GetCompositors("")
                    For Each comp As ComponentAttributeGroup In compositors
                        ' Type is checked for presence before it is read. Only Table, Record and
                        ' DataSource components carry queries tied to a control.
                        If comp.IsAttributePresent("Type") AndAlso (comp.Type = "Table" OrElse comp.Type = "Record" OrElse comp.Type = "DataSource") Then
                            If comp.HasQuerys() Then
                                If comp.GetQueryControlName() = controlName Then
                                    comp.RemoveQuerys()
                                End If
                            End If
                        End If
                    Next

                End If

                'Remove the code from the PageClass for the gentag control.
                If BaseClasses.Utils.StringUtils.InvariantUCase(tag.Name) = "GEN:CONTROL" Then
                    Dim Group As String = tag.GetAttribute("Group")
                    If Group <> "" Then
                        Dim ps As CodeParser = MainForm.Instance.CurrentDesignAndPreviewPage.GetParsedPageClass()
                        Dim succeeded As Boolean
                        ' Each successful replace refreshes the parser and tries again, so every
                        ' region for the group is removed. The loop stops at the first failed
                        ' replace.
                        Do
                            succeeded = ps.ReplaceRegion(Group, "", "", True, False, True, True)
                            If succeeded Then
                                ps.Refresh(True)
                                Continue Do
                            Else
                                Exit Do
                            End If
                        Loop
                        ps.ReplaceRegion(Group, "", "", True, False, True, True)
                        ' The edited page class only reaches the state manager here, after all
                        ' regions are replaced.
                        MainForm.Instance.CurrentStateManager.SourceCode = ps.Contents
                    End If

                End If
            End If
        Next

    End Sub

    Private Sub DataGridEditor1_NewControlDropping(ByVal e As DropEventArgs) Handles DataGridEditor1.NewControlDropping
        Dim html() As String = Nothing
        Try
            'The lock is set here because whenever the page is being saved, this program is called again to ensure
            'that the latest layout get picked up for save but there is no change in the layout at that point.
            'Hence this is used to lock the select case.
            NewControlDropping = True
            'Need to bypass the tree expansion for the selected dropped
            'column header in case of ordersort
            Dim IsOrderSortCntrl As Boolean
            IsOrderSortCntrl = False
            If e.TreeNode IsNot Nothing Then

                Dim dragNDropObj As DragNDropObject = CType(e.TreeNode.Tag, DragNDropObject)

                ' The toolbox tab is taken from the parent of the focused control. If that parent
                ' is not a BaseToolBoxTab, the cast throws, the catch below swallows it, and the
                ' drop is abandoned.
                Dim ctl As Control = GalvaVik.CSharpUtilities.MenuManagers.Win32API.GetFrameworkControl(GalvaVik.CSharpUtilities.MenuManagers.Win32API.GetFocus())
                Dim currentTab As BaseToolBoxTab = CType(ctl.Parent, BaseToolBoxTab)
                If dragNDropObj IsNot Nothing Then
                    Dim UpdateControl As UpdateForDrop = currentTab.Drop(e)

                    ' A cancelled drop leaves e.HTMLReturn unset and skips the positioning below.
                    If UpdateControl Is Nothing Then
                        Exit Sub
                    End If
                    html = UpdateControl.Html


                    If html IsNot Nothing Then
                        ' Blank panels whose BlankPanelObjectType is empty skip the layout,
                        ' dictionary and tree updates.
                        If TypeOf dragNDropObj IsNot PanelsTreeObject OrElse CType(dragNDropObj, _
                                                                                   PanelsTreeObject).BlankPanelObjectType <> "" Then
                            ' This guarantees Row(0).Cell(0) exists before the cell is read.
                            If CurrentDataLayout.Row Is Nothing OrElse CurrentDataLayout.Row.Length = 0 Then
                                CurrentDataLayout.Row = New RowControl() {New RowControl()}

                                CurrentDataLayout.Row(0).Cell = New ColumnControl() {New ColumnControl()}
                            End If

                            Dim currentCell As ColumnControl = CurrentDataLayout.Row(0).Cell(0)

                            ' As a temporary fix  -  if a cell is "empty", then we are in the first time
                            ' mode, where we do not remove the empty tag.
                            If currentCell.Value Is Nothing Then
                                currentCell.Value = "junk" & String.Concat(dragNDropObj.GetGenTagPrototype)
                            Else
                                ' Prototypes are appended, so the cell's earlier content is kept.
                                currentCell.Value &= "junk" & String.Concat(dragNDropObj.GetGenTagPrototype)
                            End If

                            Dim CurrentNode As TreeNode = MainForm.Instance.CurrentDesignAndPreviewPage.pageObjectTree.SelectedNode

                            'For adding new dictionary entry(s)created due to new compositorobject added on page during drag and drop
                            For Each Html1 As String In html
                                ' A fragment that fails to parse is skipped silently, so the
                                ' remaining fragments still add their dictionary entries.
                                Try
                                    Dim pObj As New Parser.ASPXParser()
                                    pObj.Parse(Html1)
                                    Dim mdict As Hashtable = pObj.GetMasterDictionary()
                                    For Each key As String In mdict.Keys
                                        If Not masterDictionary.ContainsKey(key) Then
                                            masterDictionary.Add(key, "")
                                        End If
                                    Next
                                Catch exc As Exception
                                End Try
                            Next

                            'Only when it is datagrid type layout and an element added in column header. This case should not happen for 
                            'achcording to the design given that the header does not have any tags.
                            If dragNDropObj.GetGenTagPrototype.Count > 0 Then
                                If dragNDropObj.GetGenTagPrototype.Count > 1 Then
                                    If dragNDropObj.GetGenTagPrototype(0).Contains("ORDERSORT") OrElse dragNDropObj.GetGenTagPrototype(1).Contains("ORDERSORT") Then
                                        IsOrderSortCntrl = True
                                    End If
                                Else
                                    If dragNDropObj.GetGenTagPrototype(0).Contains("ORDERSORT") Then
                                        IsOrderSortCntrl = True
                                    End If
                                End If

                            End If


                            ' Order sort controls add no names to the dictionary and no nodes to
                            ' the tree.
                            If Not IsOrderSortCntrl Then
                                For Each name As String In dragNDropObj.Names
                                    If Not masterDictionary.Contains(BaseClasses.Utils.StringUtils.InvariantUCase(name)) Then
                                        masterDictionary.Add(BaseClasses.Utils.StringUtils.InvariantUCase(name), "")
                                    End If
                                    DesignAndPreviewPage.InsertNewNodeToTree(CurrentNode, CurrentDataLayout, Nothing, name)
                                Next

                            End If

                        End If
                    End If
                End If
            End If

            e.HTMLReturn = html
            ' With no device size the control is placed absolutely. Any device size uses relative
            ' positioning.
            If DeviceSize() = GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large Then
                e.ControlPositioning = DropEventArgs.Orientation.AbsolutePosition
            Else
                e.ControlPositioning = DropEventArgs.Orientation.RelativePosition
            End If
            ContextManager.SaveContext = ContextManager.SaveState.FileEditInProgress

        Catch exc As Exception
        Finally
            NewControlDropping = False
        End Try
    End Sub

    Private Sub DataGridEditor1_LayoutChanged(ByVal e As LayoutChangedArgs) Handles DataGridEditor1.LayoutChanged
        'There is no need to update node because I dont want the naming reference to wrongly jump tags in the tree view by just performing
        'action on the grid. The tree is controlled by action on the tree. The grid is controlled by the tree.
        CurrentDataLayout = e.Layout

        ' If the layout cannot be set on the selected node, the file is not marked as edited and
        ' no undo entry is recorded. CurrentDataLayout has already been replaced by this point.
        If Not DesignAndPreviewPage.SetDataLayoutToNode(MainForm.Instance.CurrentDesignAndPreviewPage.pageObjectTree.SelectedNode, e.Layout, RowSectionType.Table) Then Exit Sub
        ContextManager.SaveContext = ContextManager.SaveState.FileEditInProgress
        ' The state manager gets the rebuilt layout definition before the undo entry is recorded.
        Dim LD As LayoutDefinition = MainForm.Instance.CurrentDesignAndPreviewPage.ReCreateLayoutDefinition()
        MainForm.Instance.CurrentStateManager.LD = LD
        Dim UndoKind As String = "Layout Change"
        Dim position As New GalvaVik.Designer.CustomDataGrid.Position(Me.DataGridEditor1.CurrentGrid.Position)
        '!!! Hack for now.  If you dbl-click and then Esc, events are fired
        ' that enable the propertysheet. Then when you change the layout
        ' then the layout of all the cells are redone, causing the currentcellchanged
        ' event which doesn't wait if the propertysheet is enabled.  Change this later.
        PropertySheet.Enabled = True

        'The X here is the kind of undo/redo change  - all others begin with Update,
        'Insert or Delete
        MainForm.Instance.CurrentStateManager.UpdateUndoBuffer(UndoKind, position, False, False, False)
        DesignAndPreviewPage.RefreshBreadCrumb()
        ' The data source tab (made once a control's row is shown) is reset against the compositor of the grid's current tag.
        Dim comp As ComponentAttributeGroup = CompDef.GetCompositor(DataGridEditor1.CurrentGrid.CurrentTagID, True)
        Me.DataSourceTab?.ResetOnNextVisit(comp, True)
    End Sub

    Private Sub DataGridEditor1_CurrentTagChanged() Handles DataGridEditor1.CellSelectionChanged
        If Me.DataGridEditor.CurrentGrid IsNot Nothing Then MainForm.Instance.CurrentStateManager.Position = (Me.DataGridEditor.CurrentGrid.Position)

        ' Make sure only one tag/span is selected at a time.
        ' This code here checks for multiple tags in a span, or multiple spans
        If Me.DataGridEditor.CurrentGrid IsNot Nothing Then
            Dim selectedSpan As ArrayList = Me.DataGridEditor.CurrentGrid.GetSelectedSpannedCells()
            Dim list As New ArrayList()
            ' Clearing happens only when more than one spanned cell is selected, together they
            ' display more than one tag, and the property sheet already has a tag. A single tag is
            ' left selected.
            If selectedSpan.Count > 1 Then
                For Each gridCell As GalvaVik.Designer.CustomDataGrid.GridCell In selectedSpan
                    list.AddRange(gridCell.GetDisplayedTag())
                Next
                If list.Count > 1 AndAlso PropertySheet.SelectedTag IsNot Nothing Then
                    Try
                        ' The flag marks that the selection change comes from here. The Finally
                        ' block clears it even if the assignment throws.
                        currrentTagChanging = True
                        PropertySheet.SelectedControlName = ""
                    Catch
                    Finally
                        currrentTagChanging = False
                    End Try
                    Return
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Save the current work in progress
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub CommitChanges()
        ' The grid commits before the code and formula tabs save, so pending grid edits are written first.
        Me.DataGridEditor1.CommitChanges()
        Me.CommitCodeAndConfigureTabChanges()
    End Sub
End Class
End Namespace
