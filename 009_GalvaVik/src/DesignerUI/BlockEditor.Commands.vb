' Routes commands raised by the data grid editor to the block editor, the design page and the main
' form, and builds the panel menu items and blank panels those commands ask for. SendCommand
' switches on the command type, reads Args as an object array, checks its length and null elements
' where a case needs them, calls a helper and stores any answer in ReturnObj for the sender to
' read after the event returns. The menu items built for panels carry click handlers
' (configureMI_Click, editMI_Click) that open menu editors or select a file in the main tree.
' CreateBlankPanel writes a new panel tag into the first cell of the current data layout and
' inserts a matching prototype node into the page tree. The tab fields set by RowChanged hold the
' customization tabs for the most recently selected row.
Imports System.IO
Imports GalvaVik.Designer.QueryWizard
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.CustomDataGrid
Imports GalvaVik.DesignerUI.Dialogs
Imports GalvaVik.DesignerUI.Main
Imports GalvaVik.Designer.CustomDataGrid.PropertySheets
Imports GalvaVik.Designer.UndoRedo
Imports GalvaVik.Designer.CustomDataGrid.DataGrids
Namespace DesignerUI
Partial Friend Class BlockEditor
    Inherits System.Windows.Forms.UserControl

#Region " Component Designer generated code "

#End Region

    ''' <summary>
    ''' Data source tab for the control named in the latest RowChanged command; overwritten on every
    ''' row change and left Nothing when that control has no data source tab.
    ''' </summary>
    Private _CurrentDataSourceTab As DataSourceTab
    ''' <summary>
    ''' Read by CodeControlChanged: while True, a selection change coming from the code side leaves
    ''' the property sheet's selected control as it is.
    ''' </summary>
    Private _PropertyGridSelectedControlChanging As Boolean
#Region "Commands to Control"

    ''' <summary>
    ''' Every case reads Args as Object(); where a case checks the count or a null element and the
    ''' check fails, it leaves the Select without touching ReturnObj, so the caller only sees what
    ''' it put there itself.
    ''' </summary>
    Private Sub SendCommand(ByVal command As DataGridCommand) Handles DataGridEditor1.SendCommand
        Dim main As MainForm = MainForm.Instance
        Select Case command.Command
            Case CommandType.AddAccordion
                ' Args are (name, section type); the second element is turned into a
                ' RowSectionType with Enum.Parse, so text that names no member of that enum throws
                ' out of this handler.
                If DirectCast(command.Args, Object()).Length = 2 Then
                    If DirectCast(command.Args, Object())(0) IsNot Nothing AndAlso DirectCast(command.Args, Object())(1) IsNot Nothing Then
                        command.ReturnObj = AddAccordion(DirectCast(command.Args, Object())(0).ToString(), DirectCast([Enum].Parse(GetType(RowSectionType), DirectCast(command.Args, Object())(1).ToString()), RowSectionType))
                    End If
                End If
            ' Same two-argument shape and parsing as AddAccordion, delegating to AddTabContainer.
            Case CommandType.AddTabContainer
                If DirectCast(command.Args, Object()).Length = 2 Then
                    If DirectCast(command.Args, Object())(0) IsNot Nothing AndAlso DirectCast(command.Args, Object())(1) IsNot Nothing Then
                        command.ReturnObj = AddTabContainer(DirectCast(command.Args, Object())(0).ToString(), DirectCast([Enum].Parse(GetType(RowSectionType), DirectCast(command.Args, Object())(1).ToString()), RowSectionType))
                    End If
                End If

            ' Expects exactly one Grid; the answer is the clipboard manager's result for that
            ' grid, and an object of another type fails the DirectCast.
            Case CommandType.CanCopyOrCut
                If DirectCast(command.Args, Object()).Length <> 1 Then Exit Select
                If DirectCast(command.Args, Object())(0) IsNot Nothing Then
                    command.ReturnObj = ClipboardManager.CanCopyOrCut(DirectCast(DirectCast(command.Args, Object())(0), Grid))
                End If
            Case CommandType.CanPaste
                If DirectCast(command.Args, Object()).Length <> 1 Then Exit Select
                If DirectCast(command.Args, Object())(0) IsNot Nothing Then
                    command.ReturnObj = ClipboardManager.CanPaste(DirectCast(DirectCast(command.Args, Object())(0), Grid))
                End If
            Case CommandType.CommitChanges
                CommitChanges()

            ' The SyncLock on the property sheet and the currrentTagChanging flag work together:
            ' the lock is re-entrant on the same thread, so if setting SelectedControlName raises
            ' another CodeControlChanged, the flag makes that nested call exit at once instead of
            ' looping back.
            Case CommandType.CodeControlChanged
                SyncLock PropertySheet
                    If currrentTagChanging Then Exit Select
                    Try
                        currrentTagChanging = True
                        If Not Me._PropertyGridSelectedControlChanging Then
                            ' A Nothing tag means no control is selected in the code; the property
                            ' sheet is cleared only when its current selection is a control on the
                            ' layout.
                            If DirectCast(command.Args, Object())(0) Is Nothing Then
                                If PropertySheet.SelectedControlOnLayout Then
                                    PropertySheet.SelectedControlName = ""
                                End If
                            Else
                                PropertySheet.SelectedControlName = DirectCast(DirectCast(command.Args, Object())(0), Parser.Tag).Identifier
                            End If
                        End If
                    Catch
                    Finally
                        ' Runs after the empty Catch has swallowed any error, so the flag cannot
                        ' stay set and block every later selection change.
                        currrentTagChanging = False
                    End Try
                End SyncLock


            Case CommandType.CommitCodeAndConfigureTabChanges
                CommitCodeAndConfigureTabChanges()

            Case CommandType.CopyOrCut
                If DirectCast(command.Args, Object()).Length <> 1 Then Exit Select
                If DirectCast(command.Args, Object())(0) IsNot Nothing Then
                    ClipboardManager.CopyOrCut(DirectCast(DirectCast(command.Args, Object())(0), Grid))
                End If
            Case CommandType.CreateBlankPanel
                command.ReturnObj = CreateBlankPanel()

            ' Text is appended exactly as passed, with no line break added, and the output area is
            ' then made visible.
            Case CommandType.DisplayOutput
                If DirectCast(command.Args, Object()).Length <> 1 Then Exit Select
                If DirectCast(command.Args, Object())(0) IsNot Nothing Then
                    main.objOutputArea.AppendText(DirectCast(command.Args, Object())(0).ToString())
                    main.objOutputArea.Show()
                End If
            ' Same lookup as SelectTagInTree, but no answer is returned to the caller.
            Case CommandType.FindTagInComponentDefinition
                If DirectCast(command.Args, Object()).Length <> 1 Then Exit Select
                If DirectCast(command.Args, Object())(0) IsNot Nothing Then
                    'if we find the tag in the layout than show it
                    Dim tag1 As Parser.Tag = CType(DirectCast(command.Args, Object())(0), Parser.Tag)
                    Dim dl As DataLayout = MainForm.Instance.CurrentDesignAndPreviewPage.GetDataLayoutForGenTag(tag1)
                    If dl IsNot Nothing Then 'if we found it then select the tree node
                        MainForm.Instance.CurrentDesignAndPreviewPage.SetSelectedTreeNode(tag1.GetAttribute("name"), True)

                    End If
                End If
            Case CommandType.versionConflictPageRecreateContinue
                'tell designandpreviewpage to recreate the page
                MainForm.Instance.CurrentDesignAndPreviewPage.VersionConflictPageRecreateContinue()
            ' With two args the second is converted to the Boolean flag; with one arg that flag
            ' defaults to True; the third argument is False here and True in CreateBlankPanel.
            Case CommandType.GetUniqueName
                If (DirectCast(command.Args, Object()).Length = 2) Then
                    If DirectCast(command.Args, Object())(0) IsNot Nothing AndAlso DirectCast(command.Args, Object())(1) IsNot Nothing Then
                        command.ReturnObj = GetUniqueName(DirectCast(command.Args, Object())(0).ToString(), Convert.ToBoolean(DirectCast(command.Args, Object())(1)), False)
                    End If
                ElseIf (DirectCast(command.Args, Object()).Length = 1) AndAlso DirectCast(command.Args, Object())(0) IsNot Nothing Then
                    command.ReturnObj = GetUniqueName(DirectCast(command.Args, Object())(0).ToString(), True, False)
                End If

            ' Compared ignoring case and culture, so "master" or "MASTER" also count; a missing
            ' attribute compares unequal and answers False.
            Case CommandType.IsCurrentPageMaster
                command.ReturnObj = String.Equals(Me.CompDef.GetSelfAttribute("Type", Nothing), "Master", StringComparison.InvariantCultureIgnoreCase)
            Case CommandType.IsCurrentPageProforma
                command.ReturnObj = MainForm.Instance.CurrentDesignAndPreviewPage.IsCurrentPageProforma
            ' Edits the directives of the current layout when it is a Master layout, otherwise
            ' those of the root layout found in the tree; Return leaves the whole handler when
            ' there is nothing to edit.
            Case CommandType.PageDirectiveEdit
                If Me.CompDef Is Nothing OrElse Me.CompDef.GetLayoutDefinition() Is Nothing Then
                    Return
                End If
                'get the current data layout based on current selection
                If Me.CurrentDataLayout IsNot Nothing AndAlso Me.CurrentDataLayout.Type = LayoutType.Master Then
                    Dim ped As New PageDirectiveEditorDialog(CurrentDataLayout)
                    ped.ShowDialog()
                    If ped.DialogResult = System.Windows.Forms.DialogResult.OK Then
                        command.ReturnObj = CurrentDataLayout
                        Dim undoDescription As String = "Page Directives Change"
                        ' The undo entry is recorded only after the dialog returns OK, at the
                        ' current grid position, and the save state is then set to show an unsaved
                        ' edit.
                        Dim undoPosition As Position = New Position(Me.DataGridEditor1.CurrentGrid.Position)
                        main.CurrentStateManager.UpdateUndoBuffer(undoDescription, undoPosition, False, False, False)

                        'mark that this file has to saved
                        ContextManager.SaveContext = ContextManager.SaveState.FileEditInProgress
                    End If
                Else 'find the top level data layout
                    ' Only the Master branch above returns the edited layout; this branch leaves
                    ' ReturnObj unset.
                    Dim RootDataLayout As DataLayout = DesignAndPreviewPage.GetRootDataLayoutFromTree()
                    If RootDataLayout Is Nothing Then 'no acceptable data layout was in the tree
                        Return
                    End If
                    Dim ped As New PageDirectiveEditorDialog(RootDataLayout)
                    ped.ShowDialog()
                    If ped.DialogResult = System.Windows.Forms.DialogResult.OK Then
                        Dim undoDescription As String = "Page Directives Change"
                        Dim undoPosition As Position = New Position(Me.DataGridEditor1.CurrentGrid.Position)
                        main.CurrentStateManager.UpdateUndoBuffer(undoDescription, undoPosition, False, False, False)

                        'mark that this file has to saved
                        ContextManager.SaveContext = ContextManager.SaveState.FileEditInProgress
                    End If
                End If

            ' The breadcrumb is refreshed after pasting so it matches the grid content that now
            ' exists.
            Case CommandType.Paste
                If DirectCast(command.Args, Object()).Length <> 1 Then Exit Select
                If DirectCast(command.Args, Object())(0) IsNot Nothing Then
                    ClipboardManager.Paste(DirectCast(DirectCast(command.Args, Object())(0), Grid))
                    DesignAndPreviewPage.RefreshBreadCrumb()
                End If
            Case CommandType.RemoveAccordion
                If DirectCast(command.Args, Object()).Length = 1 Then
                    If DirectCast(command.Args, Object())(0) IsNot Nothing Then
                        command.ReturnObj = RemoveAccordion(DirectCast(command.Args, Object())(0).ToString())

                    End If
                End If
            Case CommandType.RemoveTabContainer
                If DirectCast(command.Args, Object()).Length = 1 Then
                    If DirectCast(command.Args, Object())(0) IsNot Nothing Then
                        command.ReturnObj = RemoveTabContainer(DirectCast(command.Args, Object())(0).ToString())

                    End If
                End If
            ' The new name may be Nothing and is then passed on as Nothing instead of being
            ' converted to text; Rename's result goes back to the caller.
            Case CommandType.Rename
                If DirectCast(command.Args, Object()).Length <> 2 Then Exit Select
                Dim tag As Parser.Tag = CType(DirectCast(command.Args, Object())(0), Parser.Tag)
                If DirectCast(command.Args, Object())(1) Is Nothing Then
                    command.ReturnObj = Rename(tag, Nothing)
                Else
                    command.ReturnObj = Rename(tag, DirectCast(command.Args, Object())(1).ToString())
                End If

            ' Builds a "Configure Menu..." item when the tag names a compositor whose Type is
            ' "Menu", or when the component itself has Type "Menu"; Tag is set only in the
            ' compositor case.
            Case CommandType.GetMenuForPanel
                Dim tag As Parser.Tag = CType(DirectCast(command.Args, Object())(0), Parser.Tag)
                Dim mi As New System.Windows.Forms.ToolStripMenuItem()
                Dim compositorExists As Boolean = False
                If tag IsNot Nothing Then
                    Dim compositorName As String = tag.GetAttribute("name")
                    If Not compositorName = "" Then
                        If CompDef.IsCompositorExisting(compositorName) Then
                            Dim bExists As Boolean = CompDef.IsCompositorExisting(compositorName)
                            Dim ca As ComponentAttributeGroup = CompDef.GetCompositor(compositorName, False)
                            If ca.IsAttributePresent("Type") Then
                                If (ca.GetAttribute("Type", Nothing)) = "Menu" Then
                                    mi.Tag = tag
                                    compositorExists = True

                                End If
                            End If
                        End If
                    End If
                End If
                ' Example: a tag with no name in a component whose own Type is "Menu" gives an
                ' item whose Tag is Nothing, which configureMI_Click treats as the current page.
                If CompDef.IsSelfAttributeExisting("Type") AndAlso (CompDef.GetSelfAttribute("Type", Nothing)) = "Menu" Then
                    compositorExists = True

                End If

                ' Without a menu match ReturnObj stays unset and the new item is simply dropped.
                If compositorExists Then
                    mi.Text = "Configure Menu..."
                    AddHandler mi.Click, AddressOf configureMI_Click
                    command.ReturnObj = mi
                End If

            ' Returns an "Edit ..." item only when the tag names a compositor with a non-blank
            ' Layout attribute; each failed check leaves the Select with no answer.
            Case CommandType.GetEditMenuForPanel
                Dim tag As Parser.Tag = CType(DirectCast(command.Args, Object())(0), Parser.Tag)
                Dim mi As New System.Windows.Forms.ToolStripMenuItem()
                Dim name As String = tag.GetAttribute("name")
                If name = "" Then Exit Select
                If Not CompDef.IsCompositorExisting(name) Then Exit Select
                Dim ca As ComponentAttributeGroup = CompDef.GetCompositor(name, False)
                If Not ca.IsAttributePresent("Layout") Then Exit Select
                Dim layoutFileName As String = ca.GetAttribute("Layout", Nothing).Trim()
                If layoutFileName = "" Then Exit Select
                ' Every ".." is removed before the value is appended to the application directory;
                ' for a Layout of "../Panels/Orders.ascx" the path ends in "/Panels/Orders.ascx"
                ' and the item reads "Edit Orders.ascx...".
                layoutFileName = SharedUtils.GetApplicationDirectory() + layoutFileName.Replace("..", "")
                mi.Text = "Edit " + New FileInfo(layoutFileName).Name + "..."
                mi.Tag = layoutFileName
                command.ReturnObj = mi
                AddHandler mi.Click, AddressOf editMI_Click

            ' Answers False up front so that every early exit below still returns a definite
            ' Boolean.
            Case CommandType.IsGenTagPresentInDesign
                command.ReturnObj = False
                If DirectCast(command.Args, Object()).Length <> 1 Then Exit Select
                If DirectCast(command.Args, Object())(0) IsNot Nothing Then
                    Dim tag1 As Parser.Tag = CType(DirectCast(command.Args, Object())(0), Parser.Tag)
                    Dim dl As DataLayout = MainForm.Instance.CurrentDesignAndPreviewPage.GetDataLayoutForGenTag(tag1)
                    If dl IsNot Nothing Then
                        command.ReturnObj = True
                    End If
                End If
            ' Returns tab pages in this order: formula tab if present, the layout tag editor, data
            ' source tab if present, code tab if present; a missing or Nothing argument looks them
            ' up under an empty control name.
            Case CommandType.RowChanged
                Dim controlName As String = ""
                If DirectCast(command.Args, Object()).Length = 1 AndAlso DirectCast(command.Args, Object())(0) IsNot Nothing Then
                    controlName = DirectCast(command.Args, Object())(0).ToString()
                End If
                Dim newRows As ArrayList = New ArrayList() 'used to return tabs that should be added to the tab control
                _CurrentFormulaTab = CustomizationTabs.GetFormulaTab(controlName)
                If _CurrentFormulaTab IsNot Nothing Then 'if a formula tab exists always add it
                    newRows.Add(_CurrentFormulaTab.TabPage)
                End If

                newRows.Add(Me.DataGridEditor.tpgLayoutTagEditor)


                'possible rows are formula, database and code rows

                _CurrentDataSourceTab = CustomizationTabs.GetDataSourceTab(controlName)
                If _CurrentDataSourceTab IsNot Nothing Then   'if a database tab is present add it
                    newRows.Add(_CurrentDataSourceTab.TabPage)
                End If

                _CurrentCodeTabs = CustomizationTabs.GetCodeTab(controlName)
                If Not IsNothing(_CurrentCodeTabs) Then   'if a code tab is required by the control then add it
                    newRows.Add(_CurrentCodeTabs.tpgCodeEditorTab)
                End If

                command.ReturnObj = newRows 'return the added rows

            ' Answers True only when the tag maps to a data layout and its tree node was selected;
            ' otherwise ReturnObj is left as it was.
            Case CommandType.SelectTagInTree
                If DirectCast(command.Args, Object()).Length <> 1 Then Exit Select
                'if we find the tag in the layout than show it
                Dim tag1 As Parser.Tag = CType(DirectCast(command.Args, Object())(0), Parser.Tag)
                Dim dl As DataLayout = MainForm.Instance.CurrentDesignAndPreviewPage.GetDataLayoutForGenTag(tag1)
                If dl IsNot Nothing Then 'if we found it then select the tree node
                    MainForm.Instance.CurrentDesignAndPreviewPage.SetSelectedTreeNode(tag1.GetAttribute("name"), True)
                    command.ReturnObj = True
                End If
            Case CommandType.SetPanelMaxSize


            ' Updates only attributes that already exist on the named compositor; names it does
            ' not have are skipped, not added, and no undo entry or save state is recorded here.
            Case CommandType.SetSelfAttributes
                If DirectCast(command.Args, Object()).Length <> 2 Then Exit Select
                Dim tag As Parser.Tag = CType(DirectCast(command.Args, Object())(0), Parser.Tag)
                Dim compName As String = tag.GetAttribute("name")
                If Me.CompDef Is Nothing Then Exit Select
                Dim ca As ComponentAttributeGroup = Me.CompDef.GetCompositor(compName, False)
                Dim attrSet As ArrayList = CType(DirectCast(command.Args, Object())(1), ArrayList)
                If Not IsNothing(ca) Then
                    Dim attributeSet As AttributeSet
                    ' Each element of the list is cast to AttributeSet as the loop runs, so an
                    ' element of another type throws.
                    For Each attributeSet In attrSet
                        If ca.IsAttributePresent(attributeSet.AttributeName) Then
                            ca.UpdateAttribute(attributeSet.AttributeName, attributeSet.AttributeValue)
                        End If
                    Next
                End If 'IsNothing

            Case CommandType.ShowToolBox
                If MainForm.Instance.CurrentDesignAndPreviewPage IsNot Nothing Then
                    MainForm.Instance.CurrentDesignAndPreviewPage.ShowContentAlways(MainForm.Instance.CurrentDesignAndPreviewPage.toolBoxDockingContent)
                End If
            Case CommandType.ShowPropertySheet
                If MainForm.Instance.CurrentDesignAndPreviewPage IsNot Nothing Then
                    MainForm.Instance.CurrentDesignAndPreviewPage.ShowContentAlways(MainForm.Instance.CurrentDesignAndPreviewPage.propertyDockingContent)
                End If
            ' The four Show...Editor cases share one pattern: turn on the formula editor view,
            ' resize the block edit panel so it shows, then select the editor tab by its caption.
            Case CommandType.ShowFormulaEditor
                DesignerSettings.Current.ViewFormulaEditor = True
                MainForm.Instance.CurrentDesignAndPreviewPage.SetBlockEditPanelHeight()
                DataGridEditor1.SetTabSelectedInDefaultSize("Formulas")
            Case CommandType.ShowCellEditor
                DesignerSettings.Current.ViewFormulaEditor = True
                MainForm.Instance.CurrentDesignAndPreviewPage.SetBlockEditPanelHeight()
                DataGridEditor1.SetTabSelectedInDefaultSize("Cell Editor")
            Case CommandType.ShowDatabaseEditor
                DesignerSettings.Current.ViewFormulaEditor = True
                MainForm.Instance.CurrentDesignAndPreviewPage.SetBlockEditPanelHeight()
                DataGridEditor1.SetTabSelectedInDefaultSize("Data Sources")
            Case CommandType.ShowCustomizationCodeTabsEditor
                DesignerSettings.Current.ViewFormulaEditor = True
                MainForm.Instance.CurrentDesignAndPreviewPage.SetBlockEditPanelHeight()
                DataGridEditor1.SetTabSelectedInDefaultSize("Code")
        End Select
    End Sub
    ''' <summary>
    ''' Picks the menu file to edit: with no Tag, the current page's layout URL with ".html" changed
    ''' to ".xml"; otherwise the compositor's Layout attribute with the same change and ".."
    ''' removed, resolved through FileManager.GetCBFFilePath.
    ''' </summary>
    Private Sub configureMI_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim designPage As DesignAndPreviewPage = MainForm.Instance.CurrentDesignAndPreviewPage
        Dim menuItem As System.Windows.Forms.ToolStripMenuItem = DirectCast(sender, System.Windows.Forms.ToolStripMenuItem)
        Dim menuLayoutFileName As String = ""
        If menuItem.Tag Is Nothing Then 'for the current page
            menuLayoutFileName = designPage.LayoutFileURL.Replace(".html", ".xml")
        Else
            Dim tag As Parser.Tag = CType(menuItem.Tag, Parser.Tag)
            Dim compositorName As String = tag.GetAttribute("name")
            Dim ca As ComponentAttributeGroup = MainForm.Instance.CurrentStateManager.CDF.GetCompositor(compositorName, False)
            If ca IsNot Nothing AndAlso ca.IsAttributePresent("Layout") Then
                Dim name As String = ca.GetAttribute("Layout", Nothing).Replace(".html", ".xml").Replace("..", "")
                menuLayoutFileName = FileManager.GetCBFFilePath(SharedUtils.GetApplicationDirectory() + name, False)
            End If
        End If

        ' When the compositor or its Layout attribute is missing the name is still empty,
        ' File.Exists returns False, and the user sees this message instead.
        If Not File.Exists(menuLayoutFileName) Then
            System.Windows.Forms.MessageBox.Show("This menu properties file cannot be found: " + menuLayoutFileName + ". Please make sure the menu properties are correct and that the menu properties file exists.", "Menu Binding File Not Found", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

            Return
        End If

        ' The block editor is saved before the menu file is read from disk.
        Dim bIsCBFSaved As Boolean = Me.Save()

        ' The menu file is loaded as a component definition only to read its MenuType and, for
        ' multi-level menus, its layout definition.
        Dim cdfCurrent As ComponentDefinition = New ComponentDefinition(menuLayoutFileName)

        ' Multi-level menus open in the site map form and all others in the menu editor dialog;
        ' both mark the design page dirty only when the user confirms with OK.
        If cdfCurrent.GetSelfAttribute("MenuType", Nothing) = "MultiLevelMenu" Then
            Dim mlIndex As String = cdfCurrent.GetLayoutDefinition()
            Using siteMapFile As New frmSiteMap(menuLayoutFileName, mlIndex)
                ' If the site map form built no node tree, the handler returns without showing it;
                ' the Using block still disposes the form.
                If siteMapFile.tvSiteMapNodes Is Nothing Then Return
                Dim menuEditorResult As Integer = siteMapFile.ShowDialog()
                If menuEditorResult = DialogResult.OK Then
                    DesignAndPreviewPage.IsDirty = True
                End If
            End Using

            Return
        End If

        Using menuEditor As New Dialogs.MenuEditorDialog(menuLayoutFileName, "", designPage.LayoutFileURL)
            Dim menuEditorResult1 As Integer = menuEditor.ShowDialog()
            If menuEditorResult1 = DialogResult.OK Then
                DesignAndPreviewPage.IsDirty = True
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Tag holds the full path built by GetEditMenuForPanel; the binding file is found by changing
    ''' ".ascx" to ".xml", and the source file is then selected in the main tree.
    ''' </summary>
    Private Sub editMI_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim menuMI As System.Windows.Forms.ToolStripMenuItem = DirectCast(sender, System.Windows.Forms.ToolStripMenuItem)
        Dim detailsFileName As String = menuMI.Tag.ToString() '- source layout file 
        Dim menuLayoutFileName As String = menuMI.Tag.ToString().Replace(".ascx", ".xml") 'xml menu layout file
        If Not File.Exists(menuLayoutFileName) AndAlso (Not File.Exists(menuLayoutFileName)) Then
            System.Windows.Forms.MessageBox.Show("This properties file cannot be found: " + menuLayoutFileName + ". Please make sure the properties are correct and that the properties file exists.", "Binding File Not Found", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If

        ' The tree is searched by bare file name, so the directory part of the path plays no part
        ' in the selection.
        MainForm.Instance.objTreeView.SelectNodeByPath(New FileInfo(detailsFileName).Name)
    End Sub

    Private Sub panelWizardSubMI_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim menuItem As System.Windows.Forms.ToolStripMenuItem = DirectCast(sender, System.Windows.Forms.ToolStripMenuItem)
        Dim wizardStepName As String = Nothing
        Dim menuItemName As String = menuItem.Text.Replace("...", "").Trim()

        If menuItemName = "Table" Then
            wizardStepName = "TablesStep"
        ElseIf menuItemName = "Fields and Panels" Then
            wizardStepName = "FieldStep"
        ElseIf menuItemName = "Query" Then
            wizardStepName = "QueryStep"
        ElseIf menuItemName = "Order By" Then
            wizardStepName = "OrderByStep"

        End If

    End Sub

    ''' <summary>
    ''' Steps run in order: make a unique name, build the tag text, make sure the layout has a first
    ''' cell, append the tag text to it, configure a PanelControl prototype and insert it into the
    ''' tree; the tag text is returned for the parser.
    ''' </summary>
    Private Function CreateBlankPanel() As String
        Dim panelName As String = GetUniqueName("BlankPanel", True, True)
        ' ControlChars.Quote wraps the name in double quotes, so a name X gives the text
        ' <GEN:PANEL NAME="X"/>.
        Dim panelDefinition As String = "<GEN:PANEL NAME=" + ControlChars.Quote + panelName + ControlChars.Quote + "/>"

        ' A node must be selected in the page object tree, since its Text is read below to find
        ' the control the panel goes into.
        Dim tree As System.Windows.Forms.TreeNode = MainForm.Instance.CurrentDesignAndPreviewPage.pageObjectTree.SelectedNode
        'create a new paneltype data layout


        Dim plw As New GalvaVik.Designer.BlankPanelLayout(CurrentDataLayout, DeviceSize())
        ' A layout with no rows gets one row holding one cell, so Row(0).Cell(0) below exists.
        If CurrentDataLayout.Row Is Nothing OrElse CurrentDataLayout.Row.Length = 0 Then
            CurrentDataLayout.Row = New Designer.RowControl() {New Designer.RowControl()}
            CurrentDataLayout.Row(0).Cell = New Designer.ColumnControl() {New Designer.ColumnControl()}
        End If
        Dim cc As ColumnControl = CurrentDataLayout.Row(0).Cell(0)
        ' The text is appended, never replacing what the cell holds, so panels added earlier keep
        ' their tags in the same cell.
        If cc.Value Is Nothing Then
            cc.Value = "junk" + panelDefinition
        Else
            cc.Value += "junk" + panelDefinition
        End If
        ' When GetPrototype returns Nothing, no prototype settings are made, but the Nothing entry
        ' is still passed in the array to InsertNewNodeToTree.
        Dim prototype As DataLayout = plw.GetPrototype()
        If Not prototype Is Nothing Then
            prototype.Name = panelName
            prototype.PanelControlName = MainForm.Instance.CurrentDesignAndPreviewPage.GetInsideControlFromParent(MainForm.Instance.CurrentDesignAndPreviewPage.pageObjectTree.SelectedNode.Text)
            prototype.Type = GalvaVik.Designer.LayoutType.PanelControl

            'optionally prototype/row/col/controls can be initialized also, but we are not doing any of this right now...
        End If

        'actually add the panel to the tree and the component definition
        DesignAndPreviewPage.InsertNewNodeToTree(tree, CurrentDataLayout, New DataLayout() {prototype}, panelName)

        ' panelDefinition is what we will get returned and the parser will parse for it.
        Return panelDefinition
    End Function
#End Region

End Class 'BlockEditor
End Namespace
