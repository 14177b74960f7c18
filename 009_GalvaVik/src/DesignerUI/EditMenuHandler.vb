#Region " Imports statements "

' Put the Imports statements in here (use add-using.vbs to add your using statements).

Imports GalvaVik.Designer
Imports GalvaVik.CSharpUtilities.MenuManagers
Imports System.Windows.Forms
Imports System.IO
Imports System.Collections.Generic

#End Region

Namespace DesignerUI
Friend Class EditMenuHandler

#Region " Edit Menu "


    ' Disable copy and cut when nothing is selected.
    Friend Shared Sub Edit_Popup(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Only three of the branches below touch Undo and Redo. They are made visible first, and
        ' only the start-tab branch disables them, so every other branch keeps their earlier
        ' Enabled state or leaves it to the edit manager.
        Dim mainFrm As Main.MainForm = Main.MainForm.Instance
        CType(mainFrm.miEdit_Redo, MenuItem).Visible = True
        CType(mainFrm.miEdit_Undo, MenuItem).Visible = True

        ' The branches are tested in order, and the first match wins: the design/preview tab, then
        ' tree view focus, then the start tab, then a selected node under the databases path, and
        ' finally the shared edit manager. A tree view with focus is therefore only looked at when
        ' the design/preview tab is not selected.
        If TabInterface.IsDesignAndPreviewTabSelected(False) Then
            ' While the blank panel covers the page there is no grid content to act on, so all
            ' four clipboard and delete items are turned off whatever the grid reports.
            If Main.MainForm.Instance.CurrentDesignAndPreviewPage.BlankPanel.Visible Then
                CType(mainFrm.miEdit_Cut, MenuItem).Enabled = False
                CType(mainFrm.miEdit_Copy, MenuItem).Enabled = False
                CType(mainFrm.miEdit_Paste, MenuItem).Enabled = False
                CType(mainFrm.miEdit_Delete, MenuItem).Enabled = False
            Else
                ' Each item mirrors the matching capability flag of the page's grid editor at the
                ' moment the menu opens, so the menu follows the grid's current selection.
                CType(mainFrm.miEdit_Cut, MenuItem).Enabled = _
                            Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.DataGridEditor1.CanCut
                CType(mainFrm.miEdit_Copy, MenuItem).Enabled = _
                            Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.DataGridEditor1.CanCopy
                CType(mainFrm.miEdit_Paste, MenuItem).Enabled = _
                            Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.DataGridEditor1.CanPaste
                CType(mainFrm.miEdit_Delete, MenuItem).Enabled = _
                            Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.DataGridEditor1.CanDelete

            End If
            ' Select All, Find, Find Next, Replace and Go To are always disabled on the
            ' design/preview tab. Delete gets back its plain caption here, because the tree branch
            ' may have left a node-specific caption such as "&Delete Page".
            CType(mainFrm.miEdit_Delete, MenuItem).Text = "&Delete"
            CType(mainFrm.miEdit_SelectAll, MenuItem).Enabled = False
            CType(mainFrm.miEdit_Find, MenuItem).Enabled = False
            CType(mainFrm.miEdit_FindNext, MenuItem).Enabled = False
            CType(mainFrm.miEdit_Replace, MenuItem).Enabled = False
            CType(mainFrm.miEdit_GoTo, MenuItem).Enabled = False

        ElseIf mainFrm.objTreeView.ContainsFocus Then

            ' A node being renamed is skipped, so the caption is not changed while its label is
            ' being edited.
            Dim CurrentNode As DesignerTreeNode = mainFrm.objTreeView.CurrentSelectedNode

            If Not IsNothing(CurrentNode) AndAlso Not CurrentNode.IsEditing Then
                ' Only the caption is chosen here for most node types, and their Enabled state is
                ' left as it was. Folders are the exception: they are enabled only when
                ' CanDeleteFolder allows the delete and no build is running. Node types that are
                ' not listed keep whatever caption the menu already had.
                Select Case CurrentNode.NodeType
                    Case DesignerTreeNode.TreeNodeType.Ascx
                        CType(mainFrm.miEdit_Delete, MenuItem).Text = "&Delete User Control"
                    Case DesignerTreeNode.TreeNodeType.Aspx, _
                         DesignerTreeNode.TreeNodeType.CSharpCodeBehind, _
                         DesignerTreeNode.TreeNodeType.VisualBasicCodeBehind, _
                         DesignerTreeNode.TreeNodeType.Html
                        CType(mainFrm.miEdit_Delete, MenuItem).Text = "&Delete Page"
                    Case DesignerTreeNode.TreeNodeType.Folder
                        If mainFrm.objTreeView.CanDeleteFolder(CurrentNode) Then
                            CType(mainFrm.miEdit_Delete, MenuItem).Text = "&Delete Folder"
                            CType(mainFrm.miEdit_Delete, MenuItem).Enabled = Not BuildProgressEventHandler.BuildInProgress
                        End If
                    Case DesignerTreeNode.TreeNodeType.DatabaseQuery
                        CType(mainFrm.miEdit_Delete, MenuItem).Text = "&Delete Custom Query"
                    Case DesignerTreeNode.TreeNodeType.DatabaseConnection
                        CType(mainFrm.miEdit_Delete, MenuItem).Text = "&Remove DB Connection"
                End Select

                ' This is called with the current node after the caption has been chosen; it also
                ' runs for node types the Select Case does not list.
                ContextManager.SetDesignerTreeNodeSelected(CurrentNode, False)
            Else
                CType(mainFrm.miEdit_Delete, MenuItem).Text = "&Delete"
            End If

        ElseIf TabInterface.IsStartTabSelected Then
            ' On the start tab there is nothing to edit, so every item is disabled, including Undo
            ' and Redo. The toolbar delete button is switched off as well, which the other
            ' branches do not do.
            CType(mainFrm.miEdit_Redo, MenuItem).Enabled = False
            CType(mainFrm.miEdit_Undo, MenuItem).Enabled = False
            CType(mainFrm.miEdit_Cut, MenuItem).Enabled = False
            CType(mainFrm.miEdit_Copy, MenuItem).Enabled = False
            CType(mainFrm.miEdit_Paste, MenuItem).Enabled = False
            CType(mainFrm.miEdit_Delete, MenuItem).Text = "&Delete"
            mainFrm.EnableOrDisableDeleteButton(False)
            CType(mainFrm.miEdit_SelectAll, MenuItem).Enabled = False
            CType(mainFrm.miEdit_Find, MenuItem).Enabled = False
            CType(mainFrm.miEdit_FindNext, MenuItem).Enabled = False
            CType(mainFrm.miEdit_Replace, MenuItem).Enabled = False
            CType(mainFrm.miEdit_GoTo, MenuItem).Enabled = False
        ElseIf mainFrm.objTreeView.SelectedNode IsNot Nothing AndAlso mainFrm.objTreeView.SelectedNode.FullPath.Contains("Databases") Then
            If Not mainFrm.objTreeView.ContainsFocus Then
                ' The clipboard items are enabled as a group only when the shared database formula
                ' tab exists and holds focus; otherwise all four are disabled.
                If Not IsNothing(Designer.DatabaseFormulaTabMethods._databaseFormulaTab) AndAlso Designer.DatabaseFormulaTabMethods._databaseFormulaTab.ContainsFocus Then
                    CType(mainFrm.miEdit_Cut, MenuItem).Enabled = True
                    CType(mainFrm.miEdit_Copy, MenuItem).Enabled = True
                    CType(mainFrm.miEdit_Paste, MenuItem).Enabled = True
                    CType(mainFrm.miEdit_Delete, MenuItem).Enabled = True
                Else
                    CType(mainFrm.miEdit_Cut, MenuItem).Enabled = False
                    CType(mainFrm.miEdit_Copy, MenuItem).Enabled = False
                    CType(mainFrm.miEdit_Paste, MenuItem).Enabled = False
                    CType(mainFrm.miEdit_Delete, MenuItem).Enabled = False
                End If
            End If
        Else
            CType(mainFrm.miEdit_Delete, MenuItem).Text = "&Delete"
            ' Any other focus is handed to the edit manager, which decides the item states itself
            ' after the caption has been reset.
            mainFrm.editManager.Edit_Popup(sender, e)
        End If
    End Sub

    ''' <summary>
    ''' Handles editing.  If label editor is active, app sends message to that, else app needs to send it to either syntax editor
    ''' or the datagrid
    ''' </summary>
    Friend Shared Sub Edit_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        ' The order of the checks decides which target receives the command: a focused grid cell
        ' editor first, then a syntax editor, then the grid. After that come tree view deletes and
        ' finally page-level undo and redo on the design tab.
        Dim mainFrm = Main.MainForm.Instance

        'Must use GetFrameworkControl to get the focused control and not ActiveControl. Only Focused control supports try{}catch{} which we use in GetFrameworkControl
        Dim designPageDataGridEditor As Designer.CustomDataGrid.DataGridEditor
        Dim currentPage As DesignAndPreviewPage
        currentPage = mainFrm.CurrentDesignAndPreviewPage
        ' designPageDataGridEditor stays Nothing when no design page is open, and the null checks
        ' below depend on that.
        If currentPage IsNot Nothing Then designPageDataGridEditor = currentPage.blockEditor.DataGridEditor1
        Dim senderMenuItem As MenuItem = CType(sender, MenuItem)

        Dim focusedhWnd As IntPtr = Win32API.GetFocus()

        Dim focusedControl As Control = Win32API.GetFrameworkControl(focusedhWnd)

        ' When the cell editor inside the grid has focus, Undo and Redo act only on that cell's
        ' text, not on the page's state manager.
        If designPageDataGridEditor IsNot Nothing AndAlso designPageDataGridEditor.CurrentCellEditor IsNot Nothing AndAlso designPageDataGridEditor.CurrentCellEditor.IsFocused Then
            If senderMenuItem Is mainFrm.miEdit_Redo Then
                designPageDataGridEditor.CurrentCellEditor.Redo()

            ElseIf senderMenuItem Is mainFrm.miEdit_Undo Then
                designPageDataGridEditor.CurrentCellEditor.Undo()
            End If

        ElseIf TypeOf (focusedControl) Is ActiproSoftware.SyntaxEditor.SyntaxEditor Then
            ' The undo stack of the editor's document is checked first, so the edit manager is
            ' only called when there is something to redo or undo.
            If senderMenuItem Is mainFrm.miEdit_Redo Then
                If CType(focusedControl, ActiproSoftware.SyntaxEditor.SyntaxEditor).Document.UndoRedo.CanRedo Then
                    mainFrm.editManager.Menu_Click(sender, e)
                End If
                ' The toolbar buttons copy the menu items' Enabled state after the edit manager
                ' has run, so both stay in step.
                mainFrm.tbbRedo.Enabled = CType(mainFrm.miEdit_Redo, MenuItem).Enabled
                mainFrm.tbbUndo.Enabled = CType(mainFrm.miEdit_Undo, MenuItem).Enabled
                Exit Sub
            ElseIf senderMenuItem Is mainFrm.miEdit_Undo Then
                If CType(focusedControl, ActiproSoftware.SyntaxEditor.SyntaxEditor).Document.UndoRedo.CanUndo Then
                    mainFrm.editManager.Menu_Click(sender, e)
                End If
                mainFrm.tbbRedo.Enabled = CType(mainFrm.miEdit_Redo, MenuItem).Enabled
                mainFrm.tbbUndo.Enabled = CType(mainFrm.miEdit_Undo, MenuItem).Enabled
                Exit Sub
            End If
        ElseIf TypeOf (focusedControl) Is Designer.CustomDataGrid.Grid Then

            ' When no state manager exists yet, a new one is created and pointed at the selected
            ' node's CBF file, and the method returns. The click that creates it does not undo or
            ' redo anything.
            If mainFrm.CurrentStateManager Is Nothing Then
                mainFrm.CurrentStateManager = New StateManager
                If Not IsNothing(mainFrm.objTreeView) Then
                    Dim objNode As DesignerTreeNode = CType(mainFrm.objTreeView.CurrentSelectedNode, DesignerTreeNode)
                    mainFrm.CurrentStateManager.SetNewPage(objNode.CBFFile)
                    Exit Sub
                End If

            End If

            ' Undo and Redo for the grid go through the page-level state manager rather than a
            ' control's own undo stack.
            If senderMenuItem Is mainFrm.miEdit_Redo Then
                mainFrm.CurrentStateManager.Redo()
            End If

            If senderMenuItem Is mainFrm.miEdit_Undo Then
                mainFrm.CurrentStateManager.Undo()
            End If

        End If

        'If focused control is null (yet we see the menuitem), handle it in the following.
        ' BUT if focused control is not null, and none of the following conditions match, then ignore it.
        If TypeOf (focusedControl) Is ActiproSoftware.SyntaxEditor.SyntaxEditor OrElse _
           TypeOf (focusedControl) Is Designer.CustomDataGrid.Grid Then
            ' Clipboard, delete, find, select-all and go-to commands for the editor or grid are
            ' forwarded to the edit manager. The method then exits for any command, so none of the
            ' tree view or design-tab handling below runs for these controls.
            If senderMenuItem Is mainFrm.miEdit_Cut OrElse _
               senderMenuItem Is mainFrm.miEdit_Copy OrElse _
               senderMenuItem Is mainFrm.miEdit_Paste OrElse _
               senderMenuItem Is mainFrm.miEdit_Delete OrElse _
               senderMenuItem Is mainFrm.miEdit_Find OrElse _
               senderMenuItem Is mainFrm.miEdit_FindNext OrElse _
               senderMenuItem Is mainFrm.miEdit_Replace OrElse _
               senderMenuItem Is mainFrm.miEdit_SelectAll OrElse _
               senderMenuItem Is mainFrm.miEdit_GoTo Then

                mainFrm.editManager.Menu_Click(sender, e)
            End If
            Exit Sub
        Else
            'Other possibilities are that no datagrid cell is active or that the label editor is open in the datagrid
            'or that the focus is in the treeview.
            'In any case send the message to the label editor if it is open, else let app send it to
            'the component editor or the treeview depending on which has the focus
        End If

        If Not IsNothing(mainFrm.objTreeView) Then
            If mainFrm.objTreeView.ContainsFocus Then
                'in frmMain.EnableOrDisableMenuItems, we check the state of IsEditing before enabling the Rename menu item
                ' so in here, don't call RenameFolder if the folder is already being edited, the Rename menu item would 
                ' not have been enabled by EnableOrDisableMenuItems
                Dim objNode As DesignerTreeNode = CType(mainFrm.objTreeView.CurrentSelectedNode, DesignerTreeNode)
                ' Only the Delete item acts on tree nodes here, and a node being renamed is
                ' skipped. Database connection nodes and node types not listed fall through to the
                ' design-tab check below.
                If objNode IsNot Nothing AndAlso Not objNode.IsEditing AndAlso CType(sender, MenuItem) Is mainFrm.miEdit_Delete Then
                    Select Case objNode.NodeType
                        Case DesignerTreeNode.TreeNodeType.Ascx, _
                             DesignerTreeNode.TreeNodeType.Aspx, _
                             DesignerTreeNode.TreeNodeType.CSharpCodeBehind, _
                             DesignerTreeNode.TreeNodeType.VisualBasicCodeBehind, _
                             DesignerTreeNode.TreeNodeType.Html
                            ' Each delete routine asks for confirmation itself, and its result is
                            ' discarded here.
                            DeletePage()
                            Exit Sub
                        Case DesignerTreeNode.TreeNodeType.Folder
                            DeleteFolder()
                            Exit Sub
                        Case DesignerTreeNode.TreeNodeType.DatabaseQuery
                            TableHandler.DeleteQuery()
                            Exit Sub
                    End Select
                End If
            End If
        End If

        If TabInterface.IsDesignAndPreviewTabSelected(False) Then
            ' This is the same lazy setup as for the grid above, except that it does not return,
            ' so the same click goes on to undo or redo with the new manager.
            If mainFrm.CurrentStateManager Is Nothing Then
                mainFrm.CurrentStateManager = New StateManager
                If Not IsNothing(mainFrm.objTreeView) Then
                    Dim objNode As DesignerTreeNode = CType(mainFrm.objTreeView.CurrentSelectedNode, DesignerTreeNode)
                    mainFrm.CurrentStateManager.SetNewPage(objNode.CBFFile)

                End If
            End If

            If CType(sender, MenuItem) Is mainFrm.miEdit_Redo Then
                mainFrm.CurrentStateManager.Redo()
            End If

            If CType(sender, MenuItem) Is mainFrm.miEdit_Undo Then
                mainFrm.CurrentStateManager.Undo()
            End If
        End If
      
    End Sub


    Friend Shared Sub EditApplication()
        Dim mainFrm As Main.MainForm = Main.MainForm.Instance
        ' The work is handed to the main tab control.
        mainFrm.objMainTabControl.EditApplication()
    End Sub


    ''' <summary>
    ''' Deletes the CBF file stored in the selected node's Tag after a yes/no prompt. It returns
    ''' True only when the conditional delete reported success.
    ''' </summary>
    Friend Shared Function DeleteClasses() As Boolean
        Dim mainFrm As Main.MainForm = Main.MainForm.Instance

        Dim sTitle As String = "Delete Class"
        Dim bDeletedSuccessfully As Boolean = False
        Try

            Dim objNode As DesignerTreeNode = CType(mainFrm.objTreeView.CurrentSelectedNode, DesignerTreeNode)
            Dim sCBFFile As String = CType(objNode.Tag, String)
            If MessageBox.Show("Are you sure you want to delete " & objNode.Text & "?", _
                   sTitle, _
                   MessageBoxButtons.YesNo, _
                   MessageBoxIcon.Question) = _
              Windows.Forms.DialogResult.Yes Then
                Dim saveCursor As Cursor = Cursor.Current
                Cursor.Current = Cursors.WaitCursor
                Try
                    ' All open work is saved before deleting, so the deleted file is not rewritten
                    ' by a later save.
                    FileMenuHandler.Save()
                    ' Files have been deleted. Send notification that page layout has been deleted.
                    ' PageEditorHelper objects listen for this when in Design tab.
                    If PageBuilder.PageUtils.DeleteFileConditionally(sCBFFile, False, True) Then
                        ' The cache entry is dropped only when the file was actually deleted; a
                        ' refused or declined delete leaves the cache as it is.
                        CacheUtils.RemoveFile(sCBFFile)
                        bDeletedSuccessfully = True
                    End If
                Catch ex As Exception
                    WizardUtils.ShowError(mainFrm, sTitle, " Failed to delete. " & ex.Message)
                    Return bDeletedSuccessfully
                Finally
                    ' The events are raised in the Finally block, so listeners hear about a
                    ' successful delete even if a later step throws. The layout-deleted event goes
                    ' first, then the bindings-deleted event for the same file.
                    If mainFrm IsNot Nothing Then
                        If bDeletedSuccessfully Then
                            Dim newArgsPage As New EntityChangeEventArgs(EntityChangeEventArgs.EntityType.PageLayout, EntityChangeEventArgs.EntityAction.Deleted, sCBFFile, True)
                            mainFrm.MainEntityChangeHandler.RaiseEntityChangeEvent(mainFrm, newArgsPage)
                            ' This object removes a page and take the highest order page off
                            newArgsPage = New EntityChangeEventArgs(EntityChangeEventArgs.EntityType.PageBindings, EntityChangeEventArgs.EntityAction.Deleted, sCBFFile, False)
                            mainFrm.MainEntityChangeHandler.RaiseEntityChangeEvent(mainFrm, newArgsPage)
                        End If
                    End If
                End Try
                Cursor.Current = saveCursor
            End If
        Catch ex As Exception
            WizardUtils.ShowError(mainFrm, sTitle, " Failed to delete. " & ex.Message)
            Return bDeletedSuccessfully
        End Try
        Return bDeletedSuccessfully

    End Function

    ''' <summary>
    ''' Collects every file that belongs to the selected page and shows them in one confirmation.
    ''' Read-only files must be allowed to be overwritten, and then the page is deleted through
    ''' FileManager. The generated page path comes from the layout file when it exists, otherwise
    ''' from the CBF file. When neither exists, only names that are not Nothing are listed, and
    ''' nothing is derived from a generated file.
    ''' </summary>
    Friend Shared Function DeletePage() As Boolean
        Dim mainFrm As Main.MainForm = Main.MainForm.Instance
        Dim objNode As DesignerTreeNode = CType(mainFrm.objTreeView.CurrentSelectedNode, DesignerTreeNode)

        Dim bDeletedSuccessfully As Boolean = False
        If Not IsNothing(objNode) Then
            Dim sLayoutFile As String = objNode.LayoutFile
            Dim sCBFFile As String = objNode.CBFFile
            ' Each candidate file that fails the write check is collected here, so the user can
            ' approve overwriting all of them in a single dialog.
            Dim FilesReadOnly As List(Of String) = New List(Of String)

            Dim sGenFile As String
            If File.Exists(sLayoutFile) Then
                sGenFile = FileManager.GetGenFilePath(sLayoutFile)
            ElseIf File.Exists(sCBFFile) Then
                sGenFile = FileManager.GetGenFilePath(sCBFFile)
            End If
            Dim sCodeBehindFile As String
            Dim sSafeCodeBehindFile As String
            Dim sControlsFile As String
            Dim sInterfaceFile As String
            Dim sSitemapFile As String
            If Not IsNothing(sGenFile) Then
                ' The code extension follows the application's code language and is added after a
                ' dot, so the extension value itself carries no dot.
                Dim sCodeExtension As String = CommonUtils.GetCodeFileExtension(ApplicationFunctions.GetApplicationCodeLanguage)
                Dim sGenFilePath As String = Path.GetDirectoryName(sGenFile)
                Dim appType As String = AppInfoSettings.Current.GetOptionString("ApplicationType", Nothing, "", Designer.Cdf.Constants.DeviceSizeEnum.Large)
                Dim sAppType As SharedUtils.ApplicationProjectType = SharedUtils.GetAppTypeNum(appType)
                Dim codeFilepath As String = ""
                If sAppType = SharedUtils.ApplicationProjectType.WebSite Then
                    codeFilepath = "App_Code\"
                End If

                ' For ASP.NET projects "App_Code\" is inserted after the last separator of the
                ' page folder. For example, C:\Site\Pages becomes C:\Site\App_Code\Pages. Other
                ' project types keep the folder unchanged.
                Dim sGenCodeFilePath As String = sGenFilePath.Insert(sGenFilePath.LastIndexOfAny({"\"c, Path.DirectorySeparatorChar}) + 1, codeFilepath)
                Dim sGenFileNoExt As String = Path.GetFileNameWithoutExtension(sGenFile)

                ' The first matching marker in the generated file name decides the code-behind
                ' names. For example, with a vb extension, "C:\Site\Pages\Orders.aspx" gives
                ' "C:\Site\Pages\Orders.vb" and "C:\Site\Pages\Orders.aspx.vb". A name with none
                ' of the three markers leaves both code-behind names as Nothing.
                If sGenFile.IndexOf(".aspx") > 0 Then
                    sCodeBehindFile = sGenFilePath & "\" & sGenFileNoExt & "." & sCodeExtension
                    sSafeCodeBehindFile = sGenFilePath & "\" & sGenFileNoExt & ".aspx." & sCodeExtension
                ElseIf sGenFile.IndexOf(".ascx") > 0 Then
                    sCodeBehindFile = sGenFilePath & "\" & sGenFileNoExt & "." & sCodeExtension
                    sSafeCodeBehindFile = sGenFilePath & "\" & sGenFileNoExt & ".ascx." & sCodeExtension
                ElseIf sGenFile.IndexOf(".master") > 0 Then
                    sCodeBehindFile = sGenFilePath & "\" & sGenFileNoExt & "." & sCodeExtension
                    sSafeCodeBehindFile = sGenFilePath & "\" & sGenFileNoExt & ".master." & sCodeExtension
                End If
                ' For the same page, the controls and interface files are Orders.Controls.vb and
                ' IOrders.vb in the code folder computed above (named as the build writes them).
                sControlsFile = sGenCodeFilePath & "\" & sGenFileNoExt & ".Controls." & sCodeExtension
                sInterfaceFile = sGenCodeFilePath & "\I" & sGenFileNoExt & "." & sCodeExtension
                ' The sitemap sits next to the generated page, not in the code folder; for
                ' Orders.aspx it is "C:\Site\Pages\Orders.sitemap".
                sSitemapFile = sGenFilePath & "\" & sGenFileNoExt & ".sitemap"
            End If

            Dim sbFilesToBeDeleted As New System.Text.StringBuilder

            ' Each block adds a file to the confirmation text only if it exists, and checks it for
            ' write permission. Files that do not exist are neither listed nor deleted from here.
            If Not IsNothing(sLayoutFile) AndAlso File.Exists(sLayoutFile) Then
                sbFilesToBeDeleted.Append("- " & sLayoutFile & "   (page layout)")
                sbFilesToBeDeleted.Append(Microsoft.VisualBasic.vbCrLf)
                If Not PageBuilder.PageUtils.IsWriteAllowed(sLayoutFile, False, False, "saved", False) Then
                    FilesReadOnly.Add(sLayoutFile)
                End If
            End If
            If Not IsNothing(sCBFFile) AndAlso File.Exists(sCBFFile) Then
                If Not PageBuilder.PageUtils.IsWriteAllowed(sCBFFile, False, False, "saved", False) Then
                    FilesReadOnly.Add(sCBFFile)
                End If

                sbFilesToBeDeleted.Append("- " & sCBFFile & "   (properties)")
                sbFilesToBeDeleted.Append(Microsoft.VisualBasic.vbCrLf)
            End If
            If Not IsNothing(sGenFile) AndAlso File.Exists(sGenFile) Then

                If Not PageBuilder.PageUtils.IsWriteAllowed(sGenFile, False, False, "saved", False) Then
                    FilesReadOnly.Add(sGenFile)
                End If
                sbFilesToBeDeleted.Append("- " & sGenFile & "   (page)")
                sbFilesToBeDeleted.Append(Microsoft.VisualBasic.vbCrLf)
            End If
            If Not IsNothing(sCodeBehindFile) AndAlso File.Exists(sCodeBehindFile) Then

                If Not PageBuilder.PageUtils.IsWriteAllowed(sCodeBehindFile, False, False, "saved", False) Then
                    FilesReadOnly.Add(sCodeBehindFile)
                End If
                sbFilesToBeDeleted.Append("- " & sCodeBehindFile & "   (page codebehind)")
                sbFilesToBeDeleted.Append(Microsoft.VisualBasic.vbCrLf)
            End If
            If Not IsNothing(sSafeCodeBehindFile) AndAlso File.Exists(sSafeCodeBehindFile) Then

                If Not PageBuilder.PageUtils.IsWriteAllowed(sSafeCodeBehindFile, False, False, "saved", False) Then
                    FilesReadOnly.Add(sSafeCodeBehindFile)
                End If
                sbFilesToBeDeleted.Append("- " & sSafeCodeBehindFile & "   (page safe codebehind)")
                sbFilesToBeDeleted.Append(Microsoft.VisualBasic.vbCrLf)
            End If
            If Not IsNothing(sControlsFile) AndAlso File.Exists(sControlsFile) Then

                If Not PageBuilder.PageUtils.IsWriteAllowed(sControlsFile, False, False, "saved", False) Then
                    FilesReadOnly.Add(sControlsFile)
                End If
                sbFilesToBeDeleted.Append("- " & sControlsFile & " (controls)")
                sbFilesToBeDeleted.Append(Microsoft.VisualBasic.vbCrLf)
            End If
            If Not IsNothing(sInterfaceFile) AndAlso File.Exists(sInterfaceFile) Then

                If Not PageBuilder.PageUtils.IsWriteAllowed(sInterfaceFile, False, False, "saved", False) Then
                    FilesReadOnly.Add(sInterfaceFile)
                End If
                sbFilesToBeDeleted.Append("- " & sInterfaceFile & " (interface)")
                sbFilesToBeDeleted.Append(Microsoft.VisualBasic.vbCrLf)
            End If
            If Not IsNothing(sSitemapFile) AndAlso File.Exists(sSitemapFile) Then

                If Not PageBuilder.PageUtils.IsWriteAllowed(sSitemapFile, False, False, "saved", False) Then
                    FilesReadOnly.Add(sSitemapFile)
                End If
                sbFilesToBeDeleted.Append("- " & sSitemapFile & " (sitmap)")
                sbFilesToBeDeleted.Append(Microsoft.VisualBasic.vbCrLf)
            End If

            ' Also get a list of other associated files that might exist.
            Dim dirFiles As FileInfo() = {}
            Dim sFilenameBase As String
            ' Extra files are found by prefix. "C:\Site\Orders.html" becomes "C:\Site\Orders.", so
            ' sibling files such as "C:\Site\Orders.Button1.word" or
            ' "C:\Site\Orders.Button1.report" match. The same applies to a CBF file ending in
            ' ".xml".
            If File.Exists(sLayoutFile) Then
                dirFiles = Directory.GetParent(sLayoutFile).GetFiles
                sFilenameBase = sLayoutFile.Replace(".html", ".")
            ElseIf File.Exists(sCBFFile) Then
                dirFiles = Directory.GetParent(sCBFFile).GetFiles
                sFilenameBase = sCBFFile.Replace(".xml", ".")
            End If
            For Each fi As FileInfo In dirFiles
                ' Only files ending in .word or .report are listed from the folder; other files
                ' sharing the prefix are ignored here.
                If fi.FullName.StartsWith(sFilenameBase) Then
                    If fi.FullName.EndsWith(".word") Then
                        If Not PageBuilder.PageUtils.IsWriteAllowed(fi.FullName, False, False, "saved", False) Then
                            FilesReadOnly.Add(fi.FullName)
                        End If
                        ' Keep the list of files growing
                        sbFilesToBeDeleted.Append("- " & fi.FullName & " (Word button specific)")
                        sbFilesToBeDeleted.Append(Microsoft.VisualBasic.vbCrLf)
                    ElseIf fi.FullName.EndsWith(".report") Then
                        If Not PageBuilder.PageUtils.IsWriteAllowed(fi.FullName, False, False, "saved", False) Then
                            FilesReadOnly.Add(fi.FullName)
                        End If
                        ' Keep the list of files growing
                        sbFilesToBeDeleted.Append("- " & fi.FullName & " (PDF button specific)")
                        sbFilesToBeDeleted.Append(Microsoft.VisualBasic.vbCrLf)
                    End If
                End If
            Next

            ' User controls, master pages and the mobile start page each get an extra warning
            ' first, because other pages may reference them. Cancelling any one of these warnings
            ' returns False before the main confirmation is shown.
            If objNode.NodeType = DesignerTreeNode.TreeNodeType.Ascx Then
                Dim result As Integer = MessageBox.Show( _
                    "You are deleting an ASCX control that may be used by other pages and controls in your application.  " & _
                    "After deleting you will need to update all references to this control with the name of another control. " & _
                    "Otherwise your application may not compile and run correctly. " & vbCrLf & vbCrLf & _
                    "Are you sure you wish to proceed?", _
                    "Delete ASCX Control?", _
                    MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation)

                If result = Windows.Forms.DialogResult.Cancel Then
                    Return False
                End If
            End If


            If objNode.NodeType = DesignerTreeNode.TreeNodeType.Master Then
                Dim result As Integer = MessageBox.Show( _
                    "You are deleting a Master Page that may be used by other pages in your application.  " & _
                    "After deleting you will need to update all references to this page with the name of another master page. " & _
                    "Otherwise your application may not compile and run correctly. " & vbCrLf & vbCrLf & _
                    "Are you sure you wish to proceed?", _
                    "Delete Master Page?", _
                    MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation)

                If result = Windows.Forms.DialogResult.Cancel Then
                    Return False
                End If
            End If

            ' The mobile start page is recognised by the node's display text matching the
            ' configured start page path and file name exactly.
            If objNode.Text.Equals(ApplicationFunctions.GetMobileStartPagePathFilename) Then
                Dim result As DialogResult = MessageBox.Show( _
                    "You are deleting the mobile start page that may be used by other pages in your application.  " & _
                    "After deleting you will need to update all references to this page with the name of another page. " & _
                    "Otherwise your application may not run correctly. " & vbCrLf & vbCrLf & _
                    "Are you sure you wish to proceed?", _
                    "Delete Mobile Start Page?", _
                    MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation)

                If result = DialogResult.Cancel Then
                    Return False
                End If
            End If

            Dim sTitle As String
            If objNode.NodeType = DesignerTreeNode.TreeNodeType.Ascx Then
                sTitle = "Delete User Control"
            Else
                sTitle = "Delete Page"
            End If
            ' The final yes/no shows the full file list built above. Answering No returns False
            ' without touching any file.
            If MessageBox.Show("Are you sure you want to delete " & objNode.Text & "?  The following files will be deleted:" & vbCrLf & vbCrLf & sbFilesToBeDeleted.ToString(), _
                   sTitle, _
                   MessageBoxButtons.YesNo, _
                   MessageBoxIcon.Question) = _
              Windows.Forms.DialogResult.Yes Then
                If (Not IsNothing(FilesReadOnly) AndAlso (FilesReadOnly.Count > 0)) Then
                    Dim ReadOnlyMessage As DialogResult
                    ' Duplicates are removed and the list is sorted before display, because the
                    ' same path can be added twice, for example when the layout and CBF file names
                    ' resolve to the generated file.
                    PageBuilder.PageUtils.EliminateDuplicatesAndSort(FilesReadOnly)
                    Dim warningTexts() As String = PageBuilder.PageUtils.GetTextForReadOnlyWarningMultipleFilesOverwriteOption("delete")
                    Dim optionLabels() As String = New String() {"Overwrite", "", "Cancel"}
                    Dim dlg As ButtonsForOverwriteMessageBox = New ButtonsForOverwriteMessageBox(optionLabels)
                    Dim overwriteBox As OverwriteMessageBox = New OverwriteMessageBox(warningTexts(0), warningTexts(1), _
                                                                                FilesReadOnly, "Save Changes?", dlg)
                    ReadOnlyMessage = overwriteBox.ShowDialog()
                    ' Only Cancel stops the delete; the Overwrite button lets the read-only files
                    ' be deleted.
                    If ReadOnlyMessage = Windows.Forms.DialogResult.Cancel Then
                        Return False
                    End If
                End If

                Dim sDeleteSaveCursor As Cursor = Cursor.Current
                Cursor.Current = Cursors.WaitCursor
                Dim sCurrentPage As String
                ' FileManager.DeletePage is given the layout path, or the CBF path when the layout
                ' path is Nothing. The same path is used as the key in both change events.
                sCurrentPage = sLayoutFile
                If IsNothing(sCurrentPage) Then
                    sCurrentPage = sCBFFile
                End If
                Try
                    ' Saving first keeps pending edits from being written back after the page's
                    ' files are gone.
                    FileMenuHandler.Save()
                    FileManager.DeletePage(sCurrentPage, True)
                    bDeletedSuccessfully = True

                Catch ex As Exception
                    WizardUtils.ShowError(mainFrm, sTitle, " Failed to delete. " & ex.Message)
                    Return bDeletedSuccessfully
                Finally
                    If mainFrm IsNot Nothing Then
                        If bDeletedSuccessfully Then
                            Dim newArgsPage As New EntityChangeEventArgs(EntityChangeEventArgs.EntityType.PageLayout, EntityChangeEventArgs.EntityAction.Deleted, sCurrentPage, True)
                            mainFrm.MainEntityChangeHandler.RaiseEntityChangeEvent(mainFrm, newArgsPage)
                            ' This object removes a page and take the highest order page off
                            newArgsPage = New EntityChangeEventArgs(EntityChangeEventArgs.EntityType.PageBindings, EntityChangeEventArgs.EntityAction.Deleted, sCurrentPage, False)
                            mainFrm.MainEntityChangeHandler.RaiseEntityChangeEvent(mainFrm, newArgsPage)
                            ' Navigation history is keyed by bare file name.
                            ' "C:\Site\Pages\Orders.aspx" is reduced to "Orders.aspx" before its
                            ' entries are cleared from the open design page.
                            If Not mainFrm.CurrentDesignAndPreviewPage Is Nothing AndAlso Not IsNothing(sGenFile) Then
                                If sGenFile.Contains("\") OrElse sGenFile.Contains("/") Then
                                    sGenFile = Path.GetFileName(sGenFile)
                                End If
                                mainFrm.CurrentDesignAndPreviewPage.DeleteNavigationHistoryForElement(sGenFile, "")
                            End If
                        End If
                    End If
                End Try
                Cursor.Current = sDeleteSaveCursor
            End If
        End If
        Return bDeletedSuccessfully
    End Function


    ''' <summary>
    ''' Deletes a folder node's directory, whose path is stored in the node Tag, after confirmation.
    ''' The tree is refreshed only when the whole recursive delete finished. A declined prompt, a
    ''' non-folder node or a failed delete returns False.
    ''' </summary>
    Friend Shared Function DeleteFolder() As Boolean
        Dim mainFrm As Main.MainForm = Main.MainForm.Instance
        Dim objNode As DesignerTreeNode = CType(mainFrm.objTreeView.CurrentSelectedNode, DesignerTreeNode)
        Dim bDeletedSuccessfully As Boolean = False
        If Not IsNothing(objNode) AndAlso _
        objNode.NodeType = DesignerTreeNode.TreeNodeType.Folder Then
            If MessageBox.Show("Are you sure you want to delete the " & _
                        objNode.Text & " folder and all its contents?", _
                        "Delete Folder", MessageBoxButtons.YesNo, _
                        MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                If DeleteFolderContents(CType(objNode.Tag, String)) Then
                    Refresh()
                    Return True
                End If
            End If
        End If
        Return bDeletedSuccessfully
    End Function

    ''' <summary>
    ''' Works from the bottom up: first page XML files, then the remaining files, then each
    ''' subfolder recursively, and finally the folder itself. A folder that is already gone counts
    ''' as success. Any cancel, failed page delete or exception returns False at once and leaves the
    ''' rest untouched.
    ''' </summary>
    Private Shared Function DeleteFolderContents(ByVal folderPath As String) As Boolean

        If Not Directory.Exists(folderPath) Then
            Return True
        End If

        Dim folderName As String
        Dim foldersFound As String()
        Dim filesFound As String()
        Dim fileName As String
        Dim pageFileName As String
        Try
            ' Must first delete page files before deleting the folder
            filesFound = Directory.GetFiles(folderPath, "*.xml")
            For Each fileName In filesFound
                If File.Exists(fileName) Then
                    ' The generated page name is worked out before the delete, so the navigation
                    ' history can still be cleared by file name afterwards.
                    pageFileName = FileManager.GetGenFilePath(fileName)

                    If pageFileName.Contains("\") OrElse pageFileName.Contains("/") Then
                        pageFileName = Path.GetFileName(pageFileName)
                    End If

                    ' FileManager.DeletePage removes the page together with its associated files.
                    ' The second scan below therefore only sees what is left over.
                    If Not FileManager.DeletePage(fileName, False) Then
                        Return False
                    Else
                        'clear the navigation History. 
                        If Not Main.MainForm.Instance Is Nothing Then
                            If Not Main.MainForm.Instance.CurrentDesignAndPreviewPage Is Nothing Then
                                Main.MainForm.Instance.CurrentDesignAndPreviewPage.DeleteNavigationHistoryForElement(pageFileName, "")
                            End If
                        End If
                    End If

                End If
            Next

            ' delete all the other files in the folder
            filesFound = Directory.GetFiles(folderPath)
            For Each fileName In filesFound
                ' OK drops the file from the cache and Cancel aborts the whole folder delete. Any
                ' other result skips that file and goes on with the next one.
                Select Case PageBuilder.PageUtils.DeleteFileConditionallyWithCancel(fileName, False, True)
                    Case Windows.Forms.DialogResult.OK
                        CacheUtils.RemoveFile(fileName)
                    Case Windows.Forms.DialogResult.Cancel
                        Return False
                End Select
            Next

            ' next level
            foldersFound = Directory.GetDirectories(folderPath)
            ' recurse to handle sub-folders
            For Each folderName In foldersFound
                ' A cancel or failure deep in the tree propagates up through every level, so no
                ' parent folder is deleted.
                If Not DeleteFolderContents(folderName) Then
                    Return False
                End If
            Next

            ' folder is empty, now let's delete
            If Directory.GetFileSystemEntries(folderPath).Length = 0 Then
                ' The directory is removed only when it is truly empty. A file skipped above
                ' leaves the folder in place, yet the function still returns True.
                Directory.Delete(folderPath)
            End If
        Catch e As Exception
            MessageBox.Show("Error while deleting folder " & folderPath & ". " & _
                  e.Message, "Error Deleting Folder", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Reloads the designer's view of the application. It runs only when the designer database can
    ''' be reached, and only after a successful save, so unsaved edits are never thrown away by the
    ''' reload.
    ''' </summary>
    Friend Shared Sub Refresh()
        Dim runningInDesignModeForms As Boolean = Main.MainForm.Instance.CanConnectToDesignerDatabse

        If Not runningInDesignModeForms Then
            Exit Sub
        Else
            ' Exit the last selected page before updating the pages
            If Not FileMenuHandler.Save() Then
                Exit Sub
            End If

            Dim mainFrm As Main.MainForm = Main.MainForm.Instance

            Try

                If Not mainFrm Is Nothing Then
                    ' The output area and temporary browser files are cleared before the trees and
                    ' caches are rebuilt.
                    mainFrm.objOutputArea.Clear()
                End If

                WebBrowserControl.CleanupTempFiles()

                Dim culture As String = CStr(SessionState.Item("DesignerUICulture"))
                ' Updates the tree(s)
                Designer.SchemaLookup.RefreshDatabaseConnections(True)

                If Not mainFrm Is Nothing Then
                    ' One "All/Added" change event with an empty path asks every listener to
                    ' reload. The status text is cleared afterwards only if no listener replaced
                    ' "Refreshing..." with a message of its own.
                    Dim objEventArgs As New EntityChangeEventArgs(EntityChangeEventArgs.EntityType.All, EntityChangeEventArgs.EntityAction.Added, "", False)
                    mainFrm.objMainStatusBar.Text = "Refreshing..."
                    mainFrm.MainEntityChangeHandler.RaiseEntityChangeEvent(mainFrm, objEventArgs)

                    If mainFrm.objMainStatusBar.Text = "Refreshing..." Then
                        mainFrm.objMainStatusBar.Text = ""
                    End If

                    ' The app wizard, template UI items and reserved word list are rebuilt after
                    ' the entity event, so they see the refreshed data.
                    mainFrm.ClearAppWizard()

                    mainFrm.RefreshTemplateUiItems()

                    ReservedWords.Instance.RefreshList()

                End If

                ' Now flush it
                Designer.CacheUtils.Flush()
                GC.Collect()
            Finally
            End Try
        End If
    End Sub

#End Region

End Class
End Namespace
