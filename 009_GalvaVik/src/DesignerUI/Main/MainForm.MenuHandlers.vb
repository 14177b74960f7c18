' Menu and build-completion handlers of the main designer window: each Click or Popup handler
' checks shared UI state and then hands off to a helper such as FileMenuHandler, EditMenuHandler,
' ToolsMenuHandler, TableHandler or BuildMenuHandler. Many handlers return early when
' FileMenuHandler._OpenApplicationStage is not "0" or DialogIsOpen is True, so the click is
' dropped while an application is being opened or a dialog is up. Build commands first run
' SaveBlockEditor and clear the output area, then call BuildMenuHandler; OnBuildComplete later
' re-enables the UI, records the outcome in StateManager.ChangeType and recomputes the
' current-page commands from the selected tree node. The design and live-preview commands run
' under WebBrowserSyncLockObj and use GotoParentOfCodeFile to move the tree selection from a code
' file to its page before switching the page between live and edit state.
#Region "Imports statements"

Imports System.ComponentModel
Imports System.Management
Imports GalvaVik.Configuration
Imports GalvaVik.Designer
Imports GalvaVik.Design.ApplicationBuilder
Imports GalvaVik.Design.TableHandler
Imports GalvaVik.DesignerUI.Main.MainForm.ApplicationContextManager
Imports GalvaVik.DesignerUI.Common.ToolboxDataHandler
Imports BaseClasses.Data
Imports BaseClasses.Configuration

#End Region

Namespace DesignerUI.Main

Partial Friend Class MainForm
	Inherits Form

#Region "Build Event Handlers"

	''' <summary>
	''' Handles the form's own BuildComplete event; args carries whether the build succeeded and
	''' whether only the current page was built, and both feed the state changes below.
	''' </summary>
	Private Sub OnBuildComplete(ByVal sender As Object, ByVal args As BuildCompleteEventArgs) _
	Handles Me.BuildComplete
		' The pending file list is emptied whatever the outcome, so the next build starts from an
		' empty list; the guard covers the case where no state manager exists.
		If Not CurrentStateManager Is Nothing Then
			CurrentStateManager.FilesToBuildList.Clear()
		End If
		' The designer UI is turned back on first, for successful and failed builds alike, before
		' status text and build state are updated.
		ContextManager.EnableDisableDesignerUI(True)
        ' This branch runs when the build succeeded or when BuildMenuHandler.StopBuild is False,
        ' so a failed build with StopBuild False also writes RegenerateAll = False and shows
        ' buildSuccessMsg; only a failed build with StopBuild True shows buildFailedMsg.
        If args.BuildWasSuccessful = True OrElse BuildMenuHandler.StopBuild = False Then
            'so that the Designer will not regenerate all files in next build
            AppInfoSettings.Current.SetOptionValue("RegenerateAll", "False", Nothing, GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large)
            ' Saving right after the option is set persists RegenerateAll = False to the app
            ' settings.
            AppInfoSettings.Current.SaveAppSettings()
            objMainStatusBar.Text = buildSuccessMsg
        Else
            objMainStatusBar.Text = buildFailedMsg
        End If
		' Resulting ChangeType: a successful full build gives JustBuilt; a successful current-page
		' build gives JustBuilt only when the pending changes were CurrentPageChanges and None
		' otherwise; any failed build gives None.
		If args.BuildWasSuccessful Then
			If Not args.BuildCurrentPageOnly Then
				StateManager.ChangeType = StateManager.BuildStatus.JustBuilt
			Else
				If StateManager.ChangeType = StateManager.BuildStatus.CurrentPageChanges Then
					StateManager.ChangeType = StateManager.BuildStatus.JustBuilt
				Else
					StateManager.ChangeType = StateManager.BuildStatus.None
				End If
			End If
		Else
			StateManager.ChangeType = StateManager.BuildStatus.None
		End If

		' Run Current Page and Build Current Page share one answer from CanEnableRunCurrentPage;
		' with no selected node both keep their previous enabled state.
		If Not Instance.objTreeView.CurrentSelectedNode Is Nothing Then
			Dim result As Boolean = ContextManager.CanEnableRunCurrentPage(CType(Instance.objTreeView.CurrentSelectedNode, DesignerTreeNode))
			ContextManager.EnableDisableRunCurrentPage(result)
			ContextManager.EnableDisableBuildCurrentPage(result)
		End If
	End Sub

#End Region

#Region "Menu Event Handlers"

#Region "File menu"

	''' <summary>
	''' Ignored unless _OpenApplicationStage is "0"; the three view toolbar buttons are unchecked
	''' before the DialogIsOpen check, so they are cleared even when that check then exits.
	''' </summary>
	Private Sub miFile_New_Application_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miFile_New_Application.Click
		Debug.WriteLine("miFile_New_Application_Click")
		If FileMenuHandler._OpenApplicationStage <> "0" Then Exit Sub
		tbbDesignMode.Checked = False
		tbbLivePreview.Checked = False
		tbbTableAndFields.Checked = False
		If DialogIsOpen = True Then Exit Sub
		FileMenuHandler.NewApplication()
		' After NewApplication returns, the tree shows the database tab or the page tab according
		' to DesignerSettings.ViewTablesAndFields, but only if an application is open at that
		' point.
		If ApplicationFunctions.IsApplicationOpen() = True Then
			If DesignerSettings.Current.ViewTablesAndFields Then
				objTreeView.ShowDatabaseTab()
			Else
				objTreeView.ShowPageTab()
			End If
		End If
	End Sub

	''' <summary>
	''' Before the New submenu opens, the tree view fills the New Page item; skipped while the tree
	''' view does not exist.
	''' </summary>
	Friend Sub miFile_New_Popup(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miFile_New.Popup
		Debug.WriteLine("miFile_New_Popup")
		If Not IsNothing(objTreeView) Then
			objTreeView.PopulatePagesMenu(miFile_New_Page)
		End If
	End Sub

	''' <summary>
	''' New Page goes through ToolsMenuHandler.Tables, with the same open-stage and dialog guards as
	''' the other file commands.
	''' </summary>
	Friend Sub miFile_New_Page_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miFile_New_Page.Click
		If FileMenuHandler._OpenApplicationStage <> "0" Then Exit Sub
		If DialogIsOpen = True Then Exit Sub
		ToolsMenuHandler.Tables()
	End Sub

	''' <summary>
	''' Same action as the Database menu's New Database Connection; it checks only DialogIsOpen, not
	''' the open-application stage.
	''' </summary>
	Private Sub miFile_New_DatabaseConnection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miFile_New_DatabaseConnection.Click
		If DialogIsOpen = True Then Exit Sub
		FileMenuHandler.NewDatabaseConnection()
	End Sub

	Private Sub miFile_OpenApplication_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miFile_OpenApplication.Click
		If FileMenuHandler._OpenApplicationStage <> "0" Then Exit Sub
		If DialogIsOpen = True Then Exit Sub
		FileMenuHandler.OpenApplication()
    End Sub

	''' <summary>
	''' Closes through CloseApplication(False, True), then gives focus to the start page's New
	''' Application button and unchecks the three view toolbar buttons.
	''' </summary>
	Private Sub miFile_CloseApplication_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miFile_CloseApplication.Click
		If FileMenuHandler._OpenApplicationStage <> "0" Then Exit Sub
		If DialogIsOpen = True Then Exit Sub
		FileMenuHandler.CloseApplication(False, True)
		objMainTabControl.StartPage.btnNewApplication.Focus()
		tbbDesignMode.Checked = False
		tbbTableAndFields.Checked = False
		tbbLivePreview.Checked = False
	End Sub

	''' <summary>
	''' Save has no open-stage or dialog guard, unlike the other file commands.
	''' </summary>
	Private Sub miFile_Save_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miFile_Save.Click
		FileMenuHandler.Save(False)
	End Sub

	''' <summary>
	''' Exit is ignored while an application is being opened; OnExit(False) does the rest.
	''' </summary>
	Private Sub miFile_Exit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miFile_Exit.Click
		Debug.WriteLine("miFile_Exit_Click")
		If FileMenuHandler._OpenApplicationStage <> "0" Then Exit Sub
		OnExit(False)
	End Sub

#End Region

#Region "Edit Menu"

	''' <summary>
	''' While the UI is locked the Edit menu is left as it is. Otherwise, if the selected tab holds
	''' a page-properties source page, its code editor gets the got-focus registration before
	''' Edit_Popup sets up the items.
	''' </summary>
	Private Sub miEdit_Popup(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miEdit.Popup
		Debug.WriteLine("miEdit_Popup **** START")
		If Not ContextManager.IsUILocked Then
			If Not objMainTabControl Is Nothing AndAlso Not objMainTabControl.GetSelectedTab() Is Nothing Then
				Dim ppSourcePage As PagePropertiesSourcePage = CType(CommonUtils.GetFirstChildFromParent(objMainTabControl.GetSelectedTab(), DesignerMainTabControl.PagePropertiesSourcePageName), PagePropertiesSourcePage)
				If Not IsNothing(ppSourcePage) Then
					ppSourcePage.RegisterGotFocusEventToCodeEditor()
				End If
			End If
			EditMenuHandler.Edit_Popup(sender, e)
		End If
		Debug.WriteLine("miEdit_Popup **** END")
	End Sub

	''' <summary>
	''' Every Edit item handler passes its own sender to the single Edit_Click, so the shared
	''' handler receives the clicked menu item as sender.
	''' </summary>
	Private Sub miEdit_Undo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miEdit_Undo.Click
		EditMenuHandler.Edit_Click(sender, e)
	End Sub

	Private Sub miEdit_Redo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miEdit_Redo.Click
		EditMenuHandler.Edit_Click(sender, e)
	End Sub

	Private Sub miEdit_Cut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miEdit_Cut.Click
		EditMenuHandler.Edit_Click(sender, e)
	End Sub

	Private Sub miEdit_Copy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miEdit_Copy.Click
		EditMenuHandler.Edit_Click(sender, e)
	End Sub

	Private Sub miEdit_Paste_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miEdit_Paste.Click
		EditMenuHandler.Edit_Click(sender, e)
	End Sub

	Private Sub miEdit_Delete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miEdit_Delete.Click
		EditMenuHandler.Edit_Click(sender, e)
	End Sub

	Private Sub miEdit_SelectAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miEdit_SelectAll.Click
		EditMenuHandler.Edit_Click(sender, e)
	End Sub

	Private Sub miEdit_Find_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miEdit_Find.Click
		EditMenuHandler.Edit_Click(sender, e)
	End Sub

	Private Sub miEdit_FindNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miEdit_FindNext.Click
		EditMenuHandler.Edit_Click(sender, e)
	End Sub

	Private Sub miEdit_Replace_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miEdit_Replace.Click
		EditMenuHandler.Edit_Click(sender, e)
	End Sub

	Private Sub miEdit_GoTo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miEdit_GoTo.Click
		EditMenuHandler.Edit_Click(sender, e)
	End Sub

#End Region

#Region "View Menu"

	''' <summary>
	''' ContextManager.EnableShowLineNumbers runs each time the View menu opens.
	''' </summary>
	Private Sub miView_Popup(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miView.Popup
		Debug.WriteLine("miView_Popup")
		ContextManager.EnableShowLineNumbers()
	End Sub

	Private Sub miView_ApplicationExplorer_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miView_ApplicationExplorer.Click
		' The check mark is flipped first and the new value is passed on, so the menu check and
		' the explorer visibility stay in step.
		miView_ApplicationExplorer.Checked = Not miView_ApplicationExplorer.Checked
		ContextManager.ShowMainTreeView(miView_ApplicationExplorer.Checked)
	End Sub

	Private Sub miView_Toolbox_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miView_Toolbox.Click
        ' The check mark flips even when no design page is open; it is applied to the toolbox
        ' docking content only when a design-and-preview page exists.
        miView_Toolbox.Checked = Not miView_Toolbox.Checked
        If Not CurrentDesignAndPreviewPage Is Nothing Then
            CurrentDesignAndPreviewPage.ShowHideContent(CurrentDesignAndPreviewPage.toolBoxDockingContent, miView_Toolbox.Checked)
        End If
    End Sub

	Private Sub miView_Property_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miView_Property.Click
		miView_Property.Checked = Not miView_Property.Checked
        If Not CurrentDesignAndPreviewPage Is Nothing Then
            CurrentDesignAndPreviewPage.ShowHideContent(CurrentDesignAndPreviewPage.propertyDockingContent, miView_Property.Checked)
        End If
    End Sub

	''' <summary>
	''' WebBrowserSyncLockObj is held for the whole switch. SetTabAndViewMenuState(1) runs before
	''' the open-application check, so tab and menu state change even when no application is open.
	''' </summary>
	Friend Sub miView_DesignMode_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miView_DesignMode.Click
		SyncLock WebBrowserSyncLockObj
			Me.SetTabAndViewMenuState(1)
			If Not ApplicationFunctions.IsApplicationOpen() Then Return
			GotoParentOfCodeFile()
			' Which state the page gets depends on miView_LivePreview.Checked as it stands after
			' SetTabAndViewMenuState has run.
			If miView_LivePreview.Checked Then
				Instance.CurrentDesignAndPreviewPage.SetLiveState()
			Else
				Instance.CurrentDesignAndPreviewPage.SetEditState()
			End If
			objTreeView.ShowPageTab()
			' Marks the page-properties page as needing a refresh after the state switch.
			PagePropertiesPage.NeedToRefresh = True
		End SyncLock
	End Sub

	Private Sub miView_SecurityEnabled_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miView_SecurityEnabled.Click
		' Acts only when an application name is set. The menu item is the inverse of the stored
		' SecurityDisabled value: checking the item writes "False", unchecking it writes "True",
		' because Boolean.ToString yields those strings.
		If ApplicationFunctions.GetApplicationName <> "" Then
			Dim webconfigsettings As New WebConfigSettings(False)
			If (Not webconfigsettings Is Nothing) Then
				' Swap the "Public" menu check.
				miView_SecurityEnabled.Checked = Not miView_SecurityEnabled.Checked
				' Update the app settings
				Dim publicToggle As Boolean = Not miView_SecurityEnabled.Checked
				webconfigsettings.SetAppSetting(ApplicationSettings.ConfigurationKey.SecurityDisabled, publicToggle.ToString())
				' The web config settings are written right away with Save(False), so the change
				' does not wait for an application save.
				webconfigsettings.Save(False)
			End If
		End If

	End Sub

	''' <summary>
	''' The two display-order items act as a radio pair: clicking the item that is already checked
	''' returns at once, otherwise the checks swap. If the current page is a proforma page whose
	''' block editor grid has pending cell edits, VersionConflictPageRecreateContinue takes over and
	''' the refresh below is skipped.
	''' </summary>
	Private Sub miView_DisplayAlphabetized_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miView_DisplayAlphabetized.Click
		If miView_DisplayAlphabetized.Checked Then Return

		miView_DisplayInDatabaseFieldOrder.Checked = False
		miView_DisplayAlphabetized.Checked = True

		If Not CurrentDesignAndPreviewPage Is Nothing AndAlso CurrentDesignAndPreviewPage.IsCurrentPageProforma Then
			If Not CurrentDesignAndPreviewPage.blockEditor Is Nothing AndAlso _
			   CurrentDesignAndPreviewPage.blockEditor.DataGridEditor1.HasChangesOnCellEditor() Then
				CurrentDesignAndPreviewPage.VersionConflictPageRecreateContinue()
				Return
			End If
		End If

		PagePropertiesPage.NeedToRefresh = True

		' With no pending grid edits, the page-properties page is flagged and
		' EditMenuHandler.Refresh runs to apply the new field order.
		EditMenuHandler.Refresh()
	End Sub

	''' <summary>
	''' Mirror of the alphabetized handler with the checks reversed; the two must stay alike so that
	''' exactly one order item stays checked.
	''' </summary>
	Private Sub miView_DisplayInDatabaseFieldOrder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miView_DisplayInDatabaseFieldOrder.Click
		If miView_DisplayInDatabaseFieldOrder.Checked Then Return

		miView_DisplayInDatabaseFieldOrder.Checked = True
		miView_DisplayAlphabetized.Checked = False

		If Not CurrentDesignAndPreviewPage Is Nothing AndAlso CurrentDesignAndPreviewPage.IsCurrentPageProforma Then
			If Not CurrentDesignAndPreviewPage.blockEditor Is Nothing AndAlso _
			   CurrentDesignAndPreviewPage.blockEditor.DataGridEditor1.HasChangesOnCellEditor() Then
				CurrentDesignAndPreviewPage.VersionConflictPageRecreateContinue()
				Return
			End If
		End If

		PagePropertiesPage.NeedToRefresh = True

		EditMenuHandler.Refresh()
	End Sub

	''' <summary>
	''' True only for a selected node of one of the four code types (C# or VB class or code-behind)
	''' whose parent is an Ascx or Aspx node, or for a code-behind node whose parent is a Folder.
	''' Examples: CSharpCodeBehind under a Folder gives True, VisualBasicClass under a Folder gives
	''' False, no selection gives False.
	''' </summary>
	Friend Function CanGotoParentOfCodeFile() As Boolean
		Dim cNode As DesignerTreeNode = CType(Instance.objTreeView.CurrentSelectedNode, DesignerTreeNode)
		Dim cNodeOK As Boolean = False
		If Not IsNothing(cNode) Then
			Select Case cNode.NodeType
				Case DesignerTreeNode.TreeNodeType.CSharpClass
					cNodeOK = True
				Case DesignerTreeNode.TreeNodeType.CSharpCodeBehind
					cNodeOK = True
				Case DesignerTreeNode.TreeNodeType.VisualBasicClass
					cNodeOK = True
				Case DesignerTreeNode.TreeNodeType.VisualBasicCodeBehind
					cNodeOK = True
			End Select
			' The parent is cast to DesignerTreeNode, so every parent in the tree is expected to
			' be of that type.
			If cNodeOK AndAlso Not IsNothing(cNode.Parent) Then
                Dim cNodeParent As DesignerTreeNode = CType(cNode.Parent, DesignerTreeNode)
                If cNodeParent.NodeType = DesignerTreeNode.TreeNodeType.Ascx OrElse _
                   cNodeParent.NodeType = DesignerTreeNode.TreeNodeType.Aspx Then
                    Return True
                ElseIf cNodeParent.NodeType = DesignerTreeNode.TreeNodeType.Folder Then
                    If cNode.NodeType = DesignerTreeNode.TreeNodeType.CSharpCodeBehind OrElse _
                       cNode.NodeType = DesignerTreeNode.TreeNodeType.VisualBasicCodeBehind Then
                        Return True
                    End If
                End If
			End If
		End If
		Return False
	End Function

	''' <summary>
	''' Moves the tree selection from a code file to the page it belongs to. Under an Ascx or Aspx
	''' parent the parent itself is selected; under a Folder the page is found by name in the
	''' presentation layer nodes below.
	''' </summary>
	Private Sub GotoParentOfCodeFile()
		Dim SelectedNode As DesignerTreeNode = CType(Instance.objTreeView.CurrentSelectedNode, DesignerTreeNode)
		If CanGotoParentOfCodeFile() Then

			Dim ParentNode As DesignerTreeNode = Nothing
			ParentNode = CType(SelectedNode.Parent, DesignerTreeNode)
			' Folder and Generic parents are never selected directly; the Folder case is handled
			' by the name search that follows.
			If Not IsNothing(ParentNode) AndAlso _
				ParentNode.NodeType <> DesignerTreeNode.TreeNodeType.Folder AndAlso _
				ParentNode.NodeType <> DesignerTreeNode.TreeNodeType.Generic Then
				Instance.objTreeView.SelectedNode = ParentNode
			End If
			If Not IsNothing(ParentNode) AndAlso ParentNode.NodeType = DesignerTreeNode.TreeNodeType.Folder Then
				' The folder is matched by text among the presentation layer node's children, and
				' the page is then searched for among that folder's non-folder, non-generic
				' children.
				Dim pLTN As TreeNode = Instance.objTreeView.PresentationLayerNode
				If Not IsNothing(pLTN.Nodes) Then
					For Each rootNode As TreeNode In pLTN.Nodes
						If rootNode.Text = ParentNode.Text AndAlso Not IsNothing(rootNode.Nodes) Then
							For Each cNode As TreeNode In rootNode.Nodes
								Dim cDTN As DesignerTreeNode = CType(cNode, DesignerTreeNode)
								If Not IsNothing(cDTN) AndAlso _
									cDTN.NodeType <> DesignerTreeNode.TreeNodeType.Folder AndAlso _
									cDTN.NodeType <> DesignerTreeNode.TreeNodeType.Generic Then
									' Example: a selected node "Orders.Controls.vb" becomes
									' "ORDERS" and matches a node "orders.aspx" after
									' upper-casing. A name without either suffix stays whole, so
									' "Orders.vb" would need a node "ORDERS.VB.ASPX".
									Dim stmtName As String = SelectedNode.Text.ToUpper.Replace(".CONTROLS.CS", "").Replace(".CONTROLS.VB", "")
									If stmtName + ".ASPX" = cDTN.Text.ToUpper Then
										Instance.objTreeView.SelectedNode = cDTN
										' Exit For leaves only the inner loop; the outer loop goes
										' on over the remaining root nodes.
										Exit For
									End If
								End If
							Next
						End If
					Next
				End If
			End If
		End If
	End Sub

	''' <summary>
	''' Follows the design-mode command: the same lock, with SetTabAndViewMenuState(3) before the
	''' open-application check. Pending cell edits in a proforma page's grid stop the switch through
	''' VersionConflictPageRecreateContinue.
	''' </summary>
	Private Sub miView_LivePreview_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miView_LivePreview.Click
		SyncLock WebBrowserSyncLockObj
			Me.SetTabAndViewMenuState(3)
			If Not ApplicationFunctions.IsApplicationOpen() Then Return
			If Not CurrentDesignAndPreviewPage Is Nothing AndAlso CurrentDesignAndPreviewPage.IsCurrentPageProforma Then
				If Not CurrentDesignAndPreviewPage.blockEditor Is Nothing AndAlso _
				   CurrentDesignAndPreviewPage.blockEditor.DataGridEditor1.HasChangesOnCellEditor() Then
					CurrentDesignAndPreviewPage.VersionConflictPageRecreateContinue()
					Return
				End If
			End If
			If Not Instance.objTreeView Is Nothing Then
				' With no selected tree node, only the top panel is shown, and only when Live
				' Preview is checked; the state switch and refresh flag below are then skipped.
				' Otherwise the selection first moves from a code file to its page.
				If Instance.objTreeView.CurrentSelectedNode Is Nothing Then
					If Not IsNothing(Instance) AndAlso Not IsNothing(Instance.CurrentDesignAndPreviewPage) _
						AndAlso miView_LivePreview.Checked Then
						Instance.CurrentDesignAndPreviewPage.ShowTopPanel()
					End If
					Return
				Else
					GotoParentOfCodeFile()
				End If
			End If

			' Live or edit state follows miView_LivePreview.Checked, and nothing is switched when
			' no design-and-preview page exists.
			If Not Instance.CurrentDesignAndPreviewPage Is Nothing Then
				If miView_LivePreview.Checked Then
					Instance.CurrentDesignAndPreviewPage.SetLiveState()
				Else
					Instance.CurrentDesignAndPreviewPage.SetEditState()
				End If
			End If

			PagePropertiesPage.NeedToRefresh = True

		End SyncLock
	End Sub

	''' <summary>
	''' Only the check mark changes in this handler.
	''' </summary>
	Private Sub miView_BuildDialog_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miView_BuildDialog.Click
		miView_BuildDialog.Checked = Not miView_BuildDialog.Checked
	End Sub

	''' <summary>
	''' The inverse of the current check is passed on; the check mark itself is not changed in this
	''' handler.
	''' </summary>
	Private Sub miView_Output_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miView_Output.Click
		ContextManager.ShowOutputArea(Not miView_Output.Checked)
	End Sub

    ''' <summary>
    ''' Safe-only and All code files act as a radio pair; both rebuild the tree from its root with
    ''' RefreshRoot("", True) after the choice changes.
    ''' </summary>
    Private Sub miView_SafeCodeFilesOnly_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miView_SafeCodeFilesOnly.Click
        miView_SafeCodeFilesOnly.Checked = True
        miView_AllCodeFiles.Checked = False
        objTreeView.RefreshRoot("", True)
    End Sub

    Private Sub miView_AllCodeFiles_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miView_AllCodeFiles.Click
        miView_SafeCodeFilesOnly.Checked = False
        miView_AllCodeFiles.Checked = True
        objTreeView.RefreshRoot("", True)
    End Sub

	Private Sub miView_Refresh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miView_Refresh.Click
		EditMenuHandler.Refresh()
	End Sub

	Private Sub miView_LineNumbers_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miView_LineNumbers.Click
		' As with the output area, the inverse of the current check is passed and the check mark
		' is not changed here.
		ContextManager.ShowLineNumbers(Not miView_LineNumbers.Checked)
	End Sub

#End Region

#Region "Database Menu"

	''' <summary>
	''' Same action as File &gt; New &gt; Database Connection, with the same DialogIsOpen guard.
	''' </summary>
	Private Sub miDatabase_New_DatabaseConnection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miDatabase_New_DatabaseConnection.Click
		If DialogIsOpen = True Then Exit Sub
		FileMenuHandler.NewDatabaseConnection()
	End Sub

	''' <summary>
	''' IsFreeEnhanced records whether the sample database is in use before the schema search; if it
	''' was before and is not afterwards, freeMsg is shown once the search returns.
	''' </summary>
	Private Sub miRelink_SearchAllSchema_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miTools_Relink_SearchAllSchema.Click
		Instance.IsFreeEnhanced = LicenseFeatures.IsFreeUsingSampleDB()

		With Instance
			If CType(.objMainTabControl.tabctrlTabs.SelectedTab, System.Windows.Forms.TabPage).Name = "tabPageCodeTelescope" Then
				' We need to disable CT tab to prevent resync lock on web browser
				.objMainTabControl.tabctrlTabs.SelectedTab = .objMainTabControl.tabPageClassPage
				' DoEvents lets the tab switch be processed before the schema work begins on the
				' UI thread.
				Application.DoEvents()
			End If
		End With
		TableHandler.SearchAllSchemaChanges(True)

		If Instance.IsFreeEnhanced = True AndAlso LicenseFeatures.IsFreeUsingSampleDB() = False Then
			MessageBox.Show(freeMsg, "Sample database has changed", MessageBoxButtons.OK, MessageBoxIcon.Information)
		End If
	End Sub

	''' <summary>
	''' Same steps as the search handler, with RefreshAllSchemaChanges doing the work.
	''' </summary>
	Private Sub miRelink_RefreshAllSchema_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miTools_Relink_RefreshAllSchema.Click
		Instance.IsFreeEnhanced = LicenseFeatures.IsFreeUsingSampleDB()

		With Instance
			If CType(.objMainTabControl.tabctrlTabs.SelectedTab, System.Windows.Forms.TabPage).Name = "tabPageCodeTelescope" Then
				' We need to disable CT tab to prevent resync lock on web browser
				.objMainTabControl.tabctrlTabs.SelectedTab = .objMainTabControl.tabPageClassPage
				Application.DoEvents()
			End If
		End With
		TableHandler.RefreshAllSchemaChanges()

		If Instance.IsFreeEnhanced = True AndAlso LicenseFeatures.IsFreeUsingSampleDB() = False Then
			MessageBox.Show(freeMsg, "Sample database has changed", MessageBoxButtons.OK, MessageBoxIcon.Information)
		End If

	End Sub

	'Refresh Selected Connections
	Private Sub miRelink_RefreshSelectedSchema_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miTools_Relink_RefreshSelectedSchema.Click
		' Same before-and-after sample database check as the other two schema handlers, with
		' RefreshSelectedSchemaChanges doing the work.
		Instance.IsFreeEnhanced = LicenseFeatures.IsFreeUsingSampleDB()

		With Instance
			If CType(.objMainTabControl.tabctrlTabs.SelectedTab, System.Windows.Forms.TabPage).Name = "tabPageCodeTelescope" Then
				' We need to disable CT tab to prevent resyncLock on web browser
				.objMainTabControl.tabctrlTabs.SelectedTab = .objMainTabControl.tabPageClassPage
				Application.DoEvents()
			End If
		End With

		TableHandler.RefreshSelectedSchemaChanges()


		If Instance.IsFreeEnhanced = True AndAlso LicenseFeatures.IsFreeUsingSampleDB() = False Then
			MessageBox.Show(freeMsg, "Sample database has changed", MessageBoxButtons.OK, MessageBoxIcon.Information)
		End If

	End Sub

#End Region

#Region "Tools Menu"

    ''' <summary>
    ''' The Customize items were moved into Tools (InitializeCustomizeMenu), so one handler serves both menus. The
    ''' code customization wizard and Configure Menu act on the current page, so they are enabled only while an
    ''' application is open with a page in the designer; the other items keep the state ContextManager gives them.
    ''' While the UI is locked or a build runs, the lock or the build decides.
    ''' </summary>
    Private Sub miTools_Popup(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miTools.Popup, miCustomize.Popup
        Debug.WriteLine("miTools_Popup")
        ' After this early return both items keep whatever Enabled state they had before.
        If ContextManager.IsUILocked OrElse BuildProgressEventHandler.BuildInProgress Then Return
        Dim hasPage As Boolean = ApplicationFunctions.IsApplicationOpen() AndAlso Not CurrentDesignAndPreviewPage Is Nothing
        miCustomize_CodeCustomizationWizard.Enabled = hasPage
        miTools_MenuWizard.Enabled = hasPage
    End Sub

    Private Sub miTools_ApplicationWizard_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miTools_ApplicationWizard.Click
        If DialogIsOpen = True Then Exit Sub
        ToolsMenuHandler.ApplicationWizard()
    End Sub

    ''' <summary>
    ''' The three convert commands have no DialogIsOpen guard, unlike the wizard commands around
    ''' them.
    ''' </summary>
    Private Sub miTools_ConvertToWS_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miTools_ConvertToWS.Click
        ToolsMenuHandler.ConvertToWS()
	End Sub

	Private Sub miTools_ConvertToWAP_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miTools_ConvertToWAP.Click
        ToolsMenuHandler.ConvertToWAP()
	End Sub

    Private Sub miTools_ConvertToWAPSP_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miTools_ConvertToWAPSP.Click
        ToolsMenuHandler.ConvertToWAPSP()
    End Sub

	Private Sub miDatabase_New_VirtualPrimaryKey_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miDatabase_New_VirtualPrimaryKey.Click
		' Connections are read by directory from the application directory; the ArrayList is
		' turned into a typed DatabaseConnection array, and ToArray throws an InvalidCastException
		' if any element is not a DatabaseConnection.
		Dim dbconnectionlst As DatabaseConnectionList = New DatabaseConnectionList(SharedUtils.GetApplicationDirectory, DatabaseConnectionList.RetrievalType.ByDirectory)
		Dim dbconn() As DatabaseConnection = CType(dbconnectionlst.GetArrayList.ToArray(GetType(DatabaseConnection)), DatabaseConnection())
		TableHandler.AddNewVirtualPrimaryKey(dbconn, Nothing)
	End Sub

	Private Sub miDatabase_New_VirtualForeignKey_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miDatabase_New_VirtualForeignKey.Click
		TableHandler.AddNewVirtualForeignKey()
	End Sub

    Private Sub miTools_RoleBasedSecurity_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miTools_RoleBasedSecurity.Click
        If DialogIsOpen = True Then Exit Sub
        ToolsMenuHandler.RoleBasedSecurity()
    End Sub

	Private Sub miTools_BatchMeisterWizard_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miTools_BatchMeisterWizard.Click
		If DialogIsOpen = True Then Exit Sub
		ToolsMenuHandler.BatchMeisterWizard()
    End Sub

    Private Sub miTools_EmailServerSetup_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miTools_EmailServerSetup.Click
        If DialogIsOpen = True Then Exit Sub
        ToolsMenuHandler.EmailServerSetup()
    End Sub

#End Region

#Region "Customize Menu"

	Private Sub miCustomize_CodeCustomizationWizard_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miCustomize_CodeCustomizationWizard.Click
		With Instance
			If DialogIsOpen = True Then Exit Sub
			' Reuses the tree view's code-customizations handler, passing Nothing for both sender
			' and event args, so that handler must not depend on them.
			.objTreeView.miCodeCustomizations_Click(Nothing, Nothing)
		End With
	End Sub

	Private Sub miCustomize_CodeTelescope_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miCustomize_CodeTelescope.Click
		' If no selected node then nothing displays in tree; this allows drilling down without showing a node
		If ContextManager.IsUILocked Then Exit Sub
		' Context saving is set to Disabled before the viewer is built and is not set back in this
		' method.
		ContextManager.SaveContext = ContextManager.SaveState.Disabled
		Dim mainTitle As String = Instance.Text
		Dim Telescope As New CodeTelescopeUserControl(True)
		Telescope.btnInsertCode.Visible = False
		Telescope.btnExpand.Visible = False
		Telescope.SetTelescopeTabSelected()
		Telescope.tabsNavigator.NavigatorMode = ComponentFactory.Krypton.Navigator.NavigatorMode.OutlookFull
		' The title uses the selected tree node's text; with no selection the null-conditional
		' yields Nothing, and string concatenation then gives just the suffix.
		Dim CodeDoc As New CodeDocDialog(Telescope) With {.Text = objTreeView.SelectedNode?.Text + " - Code Documentation Viewer"}
		Dim resources As ComponentResourceManager = New ComponentResourceManager(GetType(MainForm))
		CodeDoc.Icon = CType(resources.GetObject("$this.Icon"), Icon)
		' BringToFront is called before and after Show. Top is set to the main form's height
		' divided by 6 and Left to its width divided by 4, with integer division: a 720 by 1280
		' form gives 120 and 320.
		CodeDoc.BringToFront()
		CodeDoc.Show()
		CodeDoc.BringToFront()
        CodeDoc.Top = Me.Height \ 6
        CodeDoc.Left = Me.Width \ 4
        Me.Text = mainTitle  'reset the correct text to the main form text. For some reason, when the Codedoc form is closed, the menuhandler loses the track of changes in mainform text.
	End Sub

	Private Sub miCustomize_LaunchVisualStudio_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miCustomize_LaunchVisualStudio.Click
		LaunchVisualStudio()
	End Sub

	Private Sub miCustomize_Tutorial_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miCustomize_Tutorial.Click
		HelpMenuHandler.OnlineCodeCustomizationTutorial()
	End Sub

	Private Sub miCustomize_AdditionalExamples_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miCustomize_AdditionalExamples.Click
		HelpMenuHandler.OnlineCodeCustomizationExamples()
	End Sub

#End Region

#Region "Window Menu"

	Private Sub miTools_MenuWizard_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miTools_MenuWizard.Click
		' The same command as Configure Menu in the application explorer, for the current page's menu.
		If DialogIsOpen = True Then Exit Sub
		objTreeView.miConfigure.PerformClick()
	End Sub

	Private Sub miTools_ConfigureStartPage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miTools_ConfigureStartPage.Click
		' Start page configuration has no DialogIsOpen guard.
		ToolsMenuHandler.ConfigureStartPage()
	End Sub
#End Region

#Region "Build Menu"

	''' <summary>
	''' Builds only the current page; the last argument, True here, is the only difference from
	''' Build. If SaveBlockEditor returns False, nothing is built and the output area keeps its
	''' text.
	''' </summary>
	Friend Sub miBuild_BuildCurrentPage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miBuild_BuildCurrentPage.Click
		If Not SaveBlockEditor() Then
			Return
		Else
			' The output area is cleared through its TextBoxBase type before each build starts.
			CType(objOutputArea, System.Windows.Forms.TextBoxBase).Clear()
            BuildMenuHandler.BuildApplication(False, _
                                              False, _
                                              False, _
                                              False, _
                                              Nothing, _
                                              DesignerSettings.Current.UsePreCompilation, _
                                              Nothing, _
                                              Nothing, _
                                              Nothing, _
                                              False, _
                                              True, _
                                              True)
        End If
	End Sub

	Private Sub miBuild_Build_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miBuild_Build.Click
		If Not SaveBlockEditor() Then
			Return
		Else
			CType(objOutputArea, System.Windows.Forms.TextBoxBase).Clear()
            ' Full build: the last argument is False, unlike Build Current Page.
            BuildMenuHandler.BuildApplication(False, False, False, False, Nothing, _
            DesignerSettings.Current.UsePreCompilation, Nothing, Nothing, _
            Nothing, False, True, False)
        End If
	End Sub

	Private Sub miBuild_RegenerateStoredProcedures_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miBuild_RegenerateStoredProcedures.Click
		If Not SaveBlockEditor() Then
			Return
		Else
			CType(objOutputArea, System.Windows.Forms.TextBoxBase).Clear()
			' Stored procedure regeneration uses the same save-then-clear steps as the build
			' commands.
			BuildMenuHandler.RegenerateStoredProcedures(Nothing, Nothing, False, True)
		End If
    End Sub

    Private Sub miBuild_RebuildAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miBuild_RebuildAll.Click
        If Not SaveBlockEditor() Then
            Return
        Else
            CType(objOutputArea, System.Windows.Forms.TextBoxBase).Clear()
            ' Rebuild All differs from Build only in the second argument, True here.
            BuildMenuHandler.BuildApplication(False, True, False, False, Nothing, _
            DesignerSettings.Current.UsePreCompilation, Nothing, Nothing, _
            Nothing, False, True, False)
        End If
    End Sub

	''' <summary>
	''' Returns False only when the design-and-preview tab is selected, a page is open, that page is
	''' not in live preview, and SaveCurrentBlockEditor returns False; every other case returns True
	''' so the caller goes on.
	''' </summary>
	Public Function SaveBlockEditor() As Boolean
		If TabInterface.IsDesignAndPreviewTabSelected(False) Then
            'there can be only one Page being edited at a time
            'this ensures that especially you are not being asked twice to save the same Page
            If Not Instance.CurrentDesignAndPreviewPage Is Nothing Then
                ' If user closes the page then do not save the block as it is already
                ' discarded by the web browser control when the leaving the page
                'When we have a CustomCode page which is in LivePreview mode, we shouldn't ask the user if the changes need to be saved.
                If Not Instance.CurrentDesignAndPreviewPage.ShowLivePreview = True Then
                    If Not Instance.CurrentDesignAndPreviewPage.SaveCurrentBlockEditor() Then
                        Return False
                    End If
                End If
            End If
        End If
        Return True
	End Function

	Private Sub miBuild_RunUsingIIS_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miBuild_RunUsingIIS.Click
		RunUsingIISMenucode(sender, e)
	End Sub

    ''' <summary>
    ''' Three outcomes: with IIS already chosen and IISVersionOK True, only the precompilation item
    ''' is enabled; with IIS not usable an error is shown and nothing else changes; the last branch
    ''' is reached only when IIS is usable and RunUsingIIS is False, so the toggle there sets it to
    ''' True.
    ''' </summary>
    Friend Sub RunUsingIISMenucode(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The mutual exclusion of the wap menu items is handled by a radiogroup attribute in the designer
        If DesignerSettings.Current.RunUsingIIS AndAlso WebServerUtils.IISVersionOK() Then
            ' No need to do anything
            miBuild_UsePreCompilation.Enabled = True
            Return
        ElseIf Not WebServerUtils.IISVersionOK() Then
            Dim errMsg As String = "IIS is not available on this machine. "
            WizardUtils.ShowError(Me, "Server not available", errMsg)
            Return
        Else
            ' Do not set default server type change here.
            ' If server type needs to switch password protection needs to be added later
            ' Only caveat is that if default server type is set to false it will override the
            ' stored user preference.
            ' Instead provide user a menu option such that setting is turned on only after user has provided password.
            miBuild_UsePreCompilation.Enabled = True 'allow change
			' SetPreCompileMenu runs before RunUsingIIS changes, so it sees the previous server
			' setting.
			ContextManager.SetPreCompileMenu()
			DesignerSettings.Current.RunUsingIIS = Not DesignerSettings.Current.RunUsingIIS
            ' Both server items are set from the new value, keeping RunUsingIIS and RunUsingDWS
            ' opposite each other.
            miBuild_RunUsingIIS.Checked = DesignerSettings.Current.RunUsingIIS
            miBuild_RunUsingDWS.Checked = Not DesignerSettings.Current.RunUsingIIS

            ' Also change the Web Config Setting.
            WebServerUtils.SetIIS(DesignerSettings.Current.RunUsingIIS)

			' Refresh Live Preview
			If TabInterface.IsDesignAndPreviewTabSelected(False) Then
                ' When no page is open, the design-and-preview tab is refreshed first; RefreshTree
                ' is then called on Instance.CurrentDesignAndPreviewPage in both cases.
                If Instance.CurrentDesignAndPreviewPage Is Nothing Then
                    'We need to do following statement to prevent the nothing reference
                    Instance.objPagePropertiesTabControl.RefreshDesignAndPreviewTab(False)
                End If
                Instance.CurrentDesignAndPreviewPage.RefreshTree(False, True)
            End If
        End If
    End Sub

#End Region

#End Region

End Class

End Namespace
