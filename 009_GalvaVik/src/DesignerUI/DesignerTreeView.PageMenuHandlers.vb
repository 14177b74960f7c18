' Handles mouse clicks and the toolbar and context-menu commands of the designer's page and
' database trees. A mouse-up on the already selected page, user control or master node starts an
' inline rename. The create handlers call PageCreator.CreateNewPage, look up the new file's node,
' select it, run DesignerTreeView_AfterSelect directly and begin a rename. The start-page,
' default-master and default-menu handlers turn the selected node's FullPath or Tag into an
' application-relative URL, store it, and refresh the marker node. The rest forward to MainForm,
' FileMenuHandler or TableHandler, and the handlers share LabelEdit, CurrentSelectedNode,
' _mainFormInstance and _isNewASCXorMaster.
Option Explicit On
Option Strict Off

Imports System.IO
Imports BaseClasses.Utils
Imports ComponentFactory.Krypton.Navigator
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.Cdf.Constants
Imports GalvaVik.Designer.Cdf.Generated
Imports ComponentDefinition = GalvaVik.Designer.Cdf.ComponentDefinition
Imports GalvaVik.DesignerUI.PageBuilder

Namespace DesignerUI

	' Designer Tree View parts

	Partial Friend Class DesignerTreeView
		Inherits KryptonNavigator

#Region "Fields"

#End Region

#Region "Presentation Layer Nodes"

		''' <summary>
		''' Shared by codeTree and dbTree, this decides whether a left-button release starts a
		''' rename. Any exception in the checks is swallowed by the empty Catch, so a failed click
		''' leaves the editing state unchanged.
		''' </summary>
		Private Sub DesignerTreeView_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles codeTree.MouseUp, dbTree.MouseUp
			' Mouse-ups that arrive while IsCollapsing is set are ignored, so no rename can start
			' in that state.
			If IsCollapsing Then
				Return
			End If
			Try
				If e.Button = MouseButtons.Left Then
					Dim clickNode As DesignerTreeNode = GetNodeAt(e.X, e.Y)
					' A rename starts only on a second click: the node must already be
					' CurrentSelectedNode, not already editing, LabelEdit must still be off, and
					' the node must be an Aspx, Ascx or Master page. The first click on a node
					' only selects it.
					If (clickNode Is CurrentSelectedNode) AndAlso (Not clickNode.IsEditing) AndAlso (Not LabelEdit) AndAlso _
					(clickNode.NodeType = DesignerTreeNode.TreeNodeType.Aspx Or _
					 clickNode.NodeType = DesignerTreeNode.TreeNodeType.Ascx Or _
					 clickNode.NodeType = DesignerTreeNode.TreeNodeType.Master) Then
						LabelEdit = True
						clickNode.BeginEdit()
					Else
						' Any other node type turns LabelEdit off, so it cannot be renamed. A page
						' node clicked while not yet selected leaves LabelEdit as it was.
						If clickNode.NodeType <> DesignerTreeNode.TreeNodeType.Aspx AndAlso _
						clickNode.NodeType <> DesignerTreeNode.TreeNodeType.Ascx AndAlso _
						clickNode.NodeType <> DesignerTreeNode.TreeNodeType.Master Then
							LabelEdit = False
						End If
					End If
					' When the design-and-preview tab is selected with live preview on, LabelEdit
					' is forced off again, even if a rename was just started above.
					If Not Main.MainForm.Instance.CurrentDesignAndPreviewPage Is Nothing Then
						If TabInterface.IsDesignAndPreviewTabSelected(False) Then
							If Main.MainForm.Instance.CurrentDesignAndPreviewPage.ShowLivePreview Then
								LabelEdit = False
							End If
						End If
					End If
				End If
			Catch ex As Exception
			End Try
		End Sub

		''' <summary>
		''' The toolbar button shares its behaviour with the menu item by forwarding the same sender
		''' and arguments.
		''' </summary>
		Private Sub miNewASPXPageToolbar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miNewASPXPageToolbar.Click
			miNewASPXPage_Click(sender, e)
		End Sub

		''' <summary>
		''' Creation is left to MainForm's File &gt; New Page handler, and nothing happens when no
		''' main form instance exists.
		''' </summary>
		Private Sub miNewASPXPage_Click(ByVal sender As Object, ByVal e As EventArgs) Handles miNewASPXPage.Click
			Dim mainFormInstance As Main.MainForm = Main.MainForm.Instance
			If Not IsNothing(mainFormInstance) Then
				mainFormInstance.miFile_New_Page_Click(sender, e)
			End If

		End Sub

		''' <summary>
		''' The clicked item's text names a page template. The handler strips menuTextSuffix from
		''' it, picks Page or Master from the selected code-tree node, reads the device size of the
		''' master page named by the same text, creates the page, and starts a rename of its node.
		''' </summary>
		Private Sub miNewPage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miNewPage.Click

			Dim selectedMenu As String = ""
			' The sender is either a CoolMenuItem or a ToolStripMenuItem. The CoolMenuItem cast is
			' tried first, and its failure falls back to the ToolStripMenuItem cast.
			Try
				Dim selectedMenuItem As Genghis.Windows.Forms.CoolMenuItem = CType(sender, Genghis.Windows.Forms.CoolMenuItem)
				selectedMenu = selectedMenuItem.Text
			Catch ex As Exception
				Dim menuItem As ToolStripMenuItem = DirectCast(sender, ToolStripMenuItem)
				selectedMenu = menuItem.Text
			End Try

			If Main.MainForm.DialogIsOpen Then
				Return
			End If
			_mainFormInstance = Main.MainForm.Instance
			If Not IsNothing(_mainFormInstance) Then
				'disable shortcuts
				If Not _mainFormInstance.miFile_New_Page.Enabled Then
					Return
				End If
				' Both the New Page and New Application menu items on the main form must be
				' enabled, or the request is dropped.
				If Not _mainFormInstance.miFile_New_Application.Enabled Then
					Return
				End If

				' SuppressShortcutRepeat acts as a one-shot guard. A value of 1 or more stops
				' here, and a value of 0 is raised to 1 before creation continues, so a repeated
				' call while the flag is still set does nothing.
				If _mainFormInstance.SuppressShortcutRepeat >= 1 Then
					Return
				End If
				If _mainFormInstance.SuppressShortcutRepeat = 0 Then
					_mainFormInstance.SuppressShortcutRepeat = 1
				End If

				' The suffix is removed only when it ends the text, so a template name such as
				' "Blank" followed by the suffix becomes "Blank".
				If selectedMenu.EndsWith(menuTextSuffix) Then
					selectedMenu = selectedMenu.Substring(0, selectedMenu.Length - menuTextSuffix.Length)
				End If

				' The default is a normal page. A Master is created when the selected node's Tag
				' ends in ".master" or in "\Master Pages", for example a Tag of "C:\App\Master
				' Pages".
				Dim pageTypeToCreate As String = "Page"
				If Not IsNothing(codeTree) Then
					If Not IsNothing(codeTree.SelectedNode) Then
						If codeTree.SelectedNode.Tag.ToString.EndsWith(".master") OrElse codeTree.SelectedNode.Tag.ToString.EndsWith("\Master Pages") Then
							pageTypeToCreate = "Master"
						End If
					End If
				End If


				Dim deviceSize As DeviceSizeEnum
				Dim previouslySelectedMasterPage As String = ""
				' The unstripped item text is read again here and treated as a master page name.
				' The suffix is removed by Replace below, which strips it anywhere in the text,
				' not only at the end.
				If Not IsNothing(sender) Then
					If TypeOf sender Is Genghis.Windows.Forms.CoolMenuItem Then
						Dim ssenderMenu As Genghis.Windows.Forms.CoolMenuItem = Nothing
						ssenderMenu = CType(sender, Genghis.Windows.Forms.CoolMenuItem)
						previouslySelectedMasterPage = ssenderMenu.Text
					Else
						Dim ssenderMenu As ToolStripMenuItem = Nothing
						ssenderMenu = CType(sender, ToolStripMenuItem)
						previouslySelectedMasterPage = ssenderMenu.Text
					End If
				End If
				' The item text "Blank" plus the suffix resolves to "../Master
				' Pages/Blank.master", and that master's device size is used for the new page.
				deviceSize = PageUtils.GetMasterPageDeviceSize("../Master Pages/" & previouslySelectedMasterPage.Replace(menuTextSuffix, "") & ".master", False)


				' CreateNewPage returns the created file's path, which FindPresentationLayerNode
				' maps back to its tree node. If no node is found, no selection or rename happens.
				Dim fileName As String = PageCreator.CreateNewPage(pageTypeToCreate, selectedMenu, "MyPage", Nothing, deviceSize, Nothing)
				Dim NewNode As DesignerTreeNode = FindPresentationLayerNode(fileName, True)
				If Not IsNothing(NewNode) Then
					SelectedNode = NewNode
					' AfterSelect is called by hand with the new node so the work tied to
					' selection runs for it immediately.
					DesignerTreeView_AfterSelect(sender, New TreeViewEventArgs(NewNode))
					' The rename begins only when the live-preview toolbar button is unchecked.
					' Otherwise LabelEdit stays off.
					LabelEdit = Not _mainFormInstance.tbbLivePreview.Checked
					If LabelEdit Then
						SelectedNode.BeginEdit()
					End If
				End If
			End If
		End Sub

		''' <summary>
		''' The toolbar button forwards to the menu handler unchanged.
		''' </summary>
		Private Sub miNewASCXPageToolbar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miNewASCXPageToolbar.Click
			miNewASCXPage_Click(sender, e)
		End Sub

		''' <summary>
		''' User controls are always created from the "Blank" template at the Large device size,
		''' with no master lookup and no shortcut-repeat guard.
		''' </summary>
		Private Sub miNewASCXPage_Click(ByVal sender As Object, ByVal e As EventArgs) Handles miNewASCXPage.Click

			If Main.MainForm.DialogIsOpen Then
				Return
			End If
			_mainFormInstance = Main.MainForm.Instance

			Dim fileName As String = PageCreator.CreateNewPage("UserControl", "Blank", "MyPage", Nothing, DeviceSizeEnum.Large, Nothing)
			Dim NewNode As DesignerTreeNode = FindPresentationLayerNode(fileName, True)
			If Not IsNothing(NewNode) Then
				SelectedNode = NewNode
				DesignerTreeView_AfterSelect(sender, New TreeViewEventArgs(NewNode))
				LabelEdit = True
				' The flag is set just before BeginEdit so the rename that follows is marked as
				' belonging to a freshly created user control or master. NewMasterPage sets it the
				' same way.
				_isNewASCXorMaster = True
				SelectedNode.BeginEdit()
			End If
		End Sub

		''' <summary>
		''' Both master-page toolbar buttons forward to their menu handlers, which differ only in
		''' device size.
		''' </summary>
		Private Sub miNewMasterPageToolbar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miNewMasterPageToolbar.Click
			miNewMasterPage_Click(sender, e)
		End Sub

		Private Sub miNewMobileMasterPageToolbar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miNewMobileMasterPageToolbar.Click
			miNewMobileMasterPage_Click(sender, e)
		End Sub


		''' <summary>
		''' Shared by the desktop and mobile master menu items. Unlike the other create handlers, it
		''' shows a message when a dialog is open and passes any exception to
		''' PagePropertiesPageUtils.HandleException instead of letting it escape.
		''' </summary>
		Private Sub NewMasterPage(ByVal sender As Object, ByVal deviceSize As DeviceSizeEnum)
			Try
				If Main.MainForm.DialogIsOpen Then
					MsgBox("Dialog Is Open", MsgBoxStyle.Information, "Dialog Is Open")
					Return
				End If
				_mainFormInstance = Main.MainForm.Instance

				Dim fileName As String = PageCreator.CreateNewPage("Master", "Blank", "MyPage", Nothing, deviceSize, Nothing)
				Dim NewNode As DesignerTreeNode = FindPresentationLayerNode(fileName, True)
				If Not IsNothing(NewNode) Then
					SelectedNode = NewNode
					DesignerTreeView_AfterSelect(sender, New TreeViewEventArgs(NewNode))
					LabelEdit = True
					_isNewASCXorMaster = True
					SelectedNode.BeginEdit()
				End If
			Catch ex As Exception
				PagePropertiesPageUtils.HandleException(ex)
			End Try

		End Sub
		''' <summary>
		''' The mobile master uses the Small device size.
		''' </summary>
		Private Sub miNewMobileMasterPage_Click(ByVal sender As Object, ByVal e As EventArgs) Handles miNewMobileMasterPage.Click
			NewMasterPage(sender, DeviceSizeEnum.Small)

		End Sub

		''' <summary>
		''' The desktop master uses the Large device size.
		''' </summary>
		Private Sub miNewMasterPage_Click(ByVal sender As Object, ByVal e As EventArgs) Handles miNewMasterPage.Click
			NewMasterPage(sender, DeviceSizeEnum.Large)
		End Sub

		''' <summary>
		''' No new connection is started while a dialog is open.
		''' </summary>
		Private Sub miNewDB_Click(ByVal sender As Object, ByVal e As EventArgs) Handles miNewDB.Click
			If Main.MainForm.DialogIsOpen Then
				Return
			End If
			FileMenuHandler.NewDatabaseConnection()
		End Sub

		''' <summary>
		''' These schema and table commands forward to TableHandler with no arguments and without
		''' the DialogIsOpen check.
		''' </summary>
		Private Sub miScanForChanges_Click(ByVal sender As Object, ByVal e As EventArgs) Handles miScanForChanges.Click
			TableHandler.SearchSelectedSchema()
		End Sub

		Private Sub miAcceptChanges_Click(ByVal sender As Object, ByVal e As EventArgs) Handles miAcceptChanges.Click
			TableHandler.AcceptSelectedSchema()
		End Sub

		Private Sub miIncludeInApplication_Click(ByVal sender As Object, ByVal e As EventArgs) Handles miIncludeInApplication.Click
			TableHandler.IncludeInApplciation()
		End Sub

		Private Sub miIncludeTable_Click(ByVal sender As Object, ByVal e As EventArgs) Handles miIncludeTable.Click
			TableHandler.IncludeTable()
		End Sub

		Private Sub miAllowEditing_Click(ByVal sender As Object, ByVal e As EventArgs) Handles miAllowEditing.Click
			TableHandler.AllowEditing()
		End Sub


		' Need to use the same casing as the folder names.

		Private Sub miSetAsStartPage_Click(ByVal sender As Object, ByVal e As EventArgs) Handles miSetAsStartPage.Click
			' The node's FullPath becomes a URL relative to the page folder: the root prefix is
			' removed and backslashes become slashes, so "Presentation Layer
			' (Pages)\Orders\Show.aspx" becomes "Orders/Show.aspx".
			If Not IsNothing(CurrentSelectedNode) Then
				Dim newStartPage As String = CurrentSelectedNode.FullPath
				If newStartPage.StartsWith("Presentation Layer (Pages)\") Then
					newStartPage = newStartPage.Substring("Presentation Layer (Pages)\".Length)
				End If
				newStartPage = newStartPage.Replace("\"c, "/"c)

				Dim tempString As String = ""
				' The path is checked in order against the sign-in, error and forbidden pages.
				' Each comparison uses "=", which is case-sensitive under the default binary
				' compare, and any match shows a warning and returns before anything is stored.
				tempString = ApplicationFunctions.GetSignInPage(DeviceSizeEnum.Large)
				If tempString = newStartPage Then
					MessageBox.Show(newStartPage & " is your application's sign in page.  A page cannot simultaneously be the sign in page and start page.  Note that if you're start page requires the user to log in, the user will be first taken to the sign in page before going to the start page.", "Unable To Set Start Page", MessageBoxButtons.OK, MessageBoxIcon.Warning)
					Return
				End If

				tempString = ApplicationFunctions.GetErrorPage(DeviceSizeEnum.Large)
				If tempString = newStartPage Then
					MessageBox.Show(newStartPage & " is your application's error page.  A page cannot simultaneously be the error page and start page.", "Unable To Set Start Page", MessageBoxButtons.OK, MessageBoxIcon.Warning)
					Return
				End If

				tempString = ApplicationFunctions.GetForbiddenPage(DeviceSizeEnum.Large)
				If tempString = newStartPage Then
					MessageBox.Show(newStartPage & " is your application's forbidden page.  A page cannot simultaneously be the forbidden page and start page.", "Unable To Set Start Page", MessageBoxButtons.OK, MessageBoxIcon.Warning)
					Return
				End If


				' The page is stored first, then the start-page node is refreshed. The status
				' message reads the URL back through GetUrl instead of echoing newStartPage.
				ApplicationFunctions.SetStartPage(DeviceSizeEnum.Large, newStartPage)
				UpdateStartPageNode()

				Dim mainFormInstance As Main.MainForm = Main.MainForm.Instance
				If mainFormInstance IsNot Nothing Then
					mainFormInstance.StatusBarMessage("Start page has been set to: " + ApplicationFunctions.GetUrl(DeviceSizeEnum.Large))
				End If
			End If
		End Sub

		''' <summary>
		''' This mirrors the desktop handler step for step, but every lookup, the stored value and
		''' the URL use DeviceSizeEnum.Small.
		''' </summary>
		Private Sub miSetAsMobileStartPage_Click(ByVal sender As Object, ByVal e As EventArgs) Handles miSetAsMobileStartPage.Click
			If Not IsNothing(CurrentSelectedNode) Then
				Dim newStartPage As String = CurrentSelectedNode.FullPath
				If newStartPage.StartsWith("Presentation Layer (Pages)\") Then
					newStartPage = newStartPage.Substring("Presentation Layer (Pages)\".Length)
				End If
				newStartPage = newStartPage.Replace("\"c, "/"c)

				Dim tempString As String = ""
				tempString = ApplicationFunctions.GetSignInPage(DeviceSizeEnum.Small)
				If tempString = newStartPage Then
					MessageBox.Show(newStartPage & " is your application's Mobile sign in page.  A page cannot simultaneously be the sign in page and start page.  Note that if you're start page requires the user to log in, the user will be first taken to the sign in page before going to the start page.", "Unable To Set Start Page", MessageBoxButtons.OK, MessageBoxIcon.Warning)
					Return
				End If

				tempString = ApplicationFunctions.GetErrorPage(DeviceSizeEnum.Small)
				If tempString = newStartPage Then
					MessageBox.Show(newStartPage & " is your application's error page.  A page cannot simultaneously be the error page and start page.", "Unable To Set Start Page", MessageBoxButtons.OK, MessageBoxIcon.Warning)
					Return
				End If

				tempString = ApplicationFunctions.GetForbiddenPage(DeviceSizeEnum.Small)
				If tempString = newStartPage Then
					MessageBox.Show(newStartPage & " is your application's forbidden page.  A page cannot simultaneously be the forbidden page and start page.", "Unable To Set Start Page", MessageBoxButtons.OK, MessageBoxIcon.Warning)
					Return
				End If


				ApplicationFunctions.SetStartPage(DeviceSizeEnum.Small, newStartPage)
				UpdateStartPageNode()

				Dim mainFormInstance As Main.MainForm = Main.MainForm.Instance
				If mainFormInstance IsNot Nothing Then
					mainFormInstance.StatusBarMessage("Start page has been set to: " + ApplicationFunctions.GetUrl(DeviceSizeEnum.Small))
				End If
			End If
		End Sub


		''' <summary>
		''' Running forwards to MainForm with Nothing for both arguments, so the main form's handler
		''' cannot tell which control invoked it.
		''' </summary>
		Private Sub miRunPage_Click(ByVal sender As Object, ByVal e As EventArgs) Handles miRunPage.Click
			Dim mainFormInstance As Main.MainForm = Main.MainForm.Instance
			If IsNothing(mainFormInstance) Then
				Return
			End If
			mainFormInstance.miRun_Current_Application2_Click(Nothing, Nothing)
		End Sub

		Private Sub miBuildCurrentPage_Click(ByVal sender As Object, ByVal e As EventArgs) Handles miBuildCurrentPage.Click
			' This is now a build page operation only

			Dim mainFormInstance As Main.MainForm = Main.MainForm.Instance
			If IsNothing(mainFormInstance) Then
				Return
			End If
			mainFormInstance.miBuild_BuildCurrentPage_Click(Nothing, Nothing)
		End Sub

		''' <summary>
		''' The master's Tag holds its full file path, which is made relative to the application
		''' directory. WebSite projects get a "../" prefix and other project types "~/", so a
		''' relative result of "Master Pages\Main.master" becomes "../Master Pages/Main.master" or
		''' "~/Master Pages/Main.master" once backslashes are turned into slashes.
		''' </summary>
		Private Sub miSetAsDefaultMaster_Click(ByVal sender As Object, ByVal e As EventArgs) Handles miSetAsDefaultMaster.Click
			If Not IsNothing(CurrentSelectedNode) Then
				Dim master As String = CStr(CurrentSelectedNode.Tag)
				Dim defaultMasterPage As String = ""
				If AppInfoSettings.Current.GetAppType() = SharedUtils.ApplicationProjectType.WebSite Then
					defaultMasterPage = "../" + BaseClasses.Utils.FileUtils.GetRelativePathFromFullPath(SharedUtils.GetApplicationDirectory(), master)
				Else
					defaultMasterPage = "~/" + BaseClasses.Utils.FileUtils.GetRelativePathFromFullPath(SharedUtils.GetApplicationDirectory(), master)
				End If

				defaultMasterPage = defaultMasterPage.Replace("\", "/")


				' The value is written to the "DefaultMasterPage" option with no section path, for
				' the Large device size.
				AppInfoSettings.Current.SetOptionValue("DefaultMasterPage", defaultMasterPage, Nothing, DeviceSizeEnum.Large)
				UpdateDefaultMasterPageNode()

				Dim mainFormInstance As Main.MainForm = Main.MainForm.Instance
				If mainFormInstance IsNot Nothing Then
					mainFormInstance.StatusBarMessage("Default master page has been set to: " + ApplicationFunctions.GetUrl(DeviceSizeEnum.Large))
				End If
			End If
		End Sub

		''' <summary>
		''' This is the same path conversion as the desktop handler. It stores under
		''' "DefaultMobileMasterPage", still passing DeviceSizeEnum.Large, while the status message
		''' reads GetUrl for Small.
		''' </summary>
		Private Sub miSetAsMobileDefaultMaster_Click(ByVal sender As Object, ByVal e As EventArgs) Handles miSetAsMobileDefaultMaster.Click
			If Not IsNothing(CurrentSelectedNode) Then
				Dim master As String = CStr(CurrentSelectedNode.Tag)
				Dim defaultMasterPage As String = ""
				If AppInfoSettings.Current.GetAppType() = SharedUtils.ApplicationProjectType.WebSite Then
					defaultMasterPage = "../" + BaseClasses.Utils.FileUtils.GetRelativePathFromFullPath(SharedUtils.GetApplicationDirectory(), master)
				Else
					defaultMasterPage = "~/" + BaseClasses.Utils.FileUtils.GetRelativePathFromFullPath(SharedUtils.GetApplicationDirectory(), master)
				End If
				defaultMasterPage = defaultMasterPage.Replace("\", "/")

				AppInfoSettings.Current.SetOptionValue("DefaultMobileMasterPage", defaultMasterPage, Nothing, DeviceSizeEnum.Large)
				UpdateDefaultMasterPageNode()

				Dim mainFormInstance As Main.MainForm = Main.MainForm.Instance
				If mainFormInstance IsNot Nothing Then
					mainFormInstance.StatusBarMessage("Default master page has been set to: " + ApplicationFunctions.GetUrl(DeviceSizeEnum.Small))
				End If
			End If
		End Sub

		''' <summary>
		''' Sets the selected master to be the default top level master for new pages.
		''' </summary>
		''' <param name="sender"></param>
		''' <param name="e"></param>
		''' <remarks></remarks>
		Private Sub miSetAsDefaultTopMaster_Click(ByVal sender As Object, ByVal e As EventArgs) Handles miSetAsDefaultTopMaster.Click
			' Unlike the default-master handlers, the prefix here is always "../" whatever the
			' project type, and the value goes under the "NewPageOptions/MasterPages" section.
			If Not IsNothing(CurrentSelectedNode) Then
				Dim master As String = CStr(CurrentSelectedNode.Tag)
				Dim defaultMasterPage As String = ""
				defaultMasterPage = "../" + BaseClasses.Utils.FileUtils.GetRelativePathFromFullPath(SharedUtils.GetApplicationDirectory(), master)
				defaultMasterPage = defaultMasterPage.Replace("\", "/")

				AppInfoSettings.Current.SetOptionValue("DefaultTopLevelMasterPage", defaultMasterPage, "NewPageOptions/MasterPages", DeviceSizeEnum.Large)
				UpdateDefaultMasterPageNode()

				Dim mainFormInstance As Main.MainForm = Main.MainForm.Instance
				If mainFormInstance IsNot Nothing Then
					mainFormInstance.StatusBarMessage("Default top level master page has been set to: " + ApplicationFunctions.GetUrl(DeviceSizeEnum.Large))
				End If
			End If
		End Sub
		''' <summary>
		''' This mirrors the top-level master handler, but stores under the
		''' "DefaultTopLevelMasterPageMobile" key. The status message uses the Small URL.
		''' </summary>
		Private Sub miSetAsDefaultTopMasterMobile_Click(ByVal sender As Object, ByVal e As EventArgs) Handles miSetAsDefaultTopMasterMobile.Click
			If Not IsNothing(CurrentSelectedNode) Then
				Dim master As String = CStr(CurrentSelectedNode.Tag)
				Dim defaultMasterPage As String = ""
				defaultMasterPage = "../" + BaseClasses.Utils.FileUtils.GetRelativePathFromFullPath(SharedUtils.GetApplicationDirectory(), master)
				defaultMasterPage = defaultMasterPage.Replace("\", "/")

				AppInfoSettings.Current.SetOptionValue("DefaultTopLevelMasterPageMobile", defaultMasterPage, "NewPageOptions/MasterPages", DeviceSizeEnum.Large)
				UpdateDefaultMasterPageNode()

				Dim mainFormInstance As Main.MainForm = Main.MainForm.Instance
				If mainFormInstance IsNot Nothing Then
					mainFormInstance.StatusBarMessage("Default top level master page has been set to: " + ApplicationFunctions.GetUrl(DeviceSizeEnum.Small))
				End If
			End If
		End Sub
		''' <summary>
		''' The selected node's Tag path goes to UpdateDefaultMenu with False and the Large size.
		''' The mobile handler below differs only in passing Small.
		''' </summary>
		Private Sub miSetAsDefaultMenu_Click(ByVal sender As Object, ByVal e As EventArgs) Handles miSetAsDefaultMenu.Click
			If Not IsNothing(CurrentSelectedNode) Then
				Dim master As String = CStr(CurrentSelectedNode.Tag)
				UpdateDefaultMenu(master, False, DeviceSizeEnum.Large)
			End If
		End Sub

		Private Sub miSetAsMobileDefaultMenu_Click(ByVal sender As Object, ByVal e As EventArgs) Handles miSetAsMobileDefaultMenu.Click
			If Not IsNothing(CurrentSelectedNode) Then
				Dim master As String = CStr(CurrentSelectedNode.Tag)
				UpdateDefaultMenu(master, False, DeviceSizeEnum.Small)
			End If
		End Sub

		''' <summary>
		''' Lists the content pages whose layout files refer to the selected master and shows them
		''' in the output area. Only Master nodes are scanned.
		''' </summary>
		Private Sub miShowContentPages_Click(ByVal sender As Object, ByVal e As EventArgs) Handles miShowContentPages.Click

			Dim contentPageList As String = ""
			Try
				If Not IsNothing(CurrentSelectedNode) Then
					If (DirectCast(CurrentSelectedNode, DesignerTreeNode)).NodeType = DesignerTreeNode.TreeNodeType.Master Then
						Dim PageLayerPathName As String = CStr(PresentationLayerNode.Tag)
						' Only the top-level folders under the presentation layer are searched,
						' and only their direct files. Files in the root or in deeper subfolders
						' are not read, and reserved application or page folders are skipped.
						Dim rootDirectories As String() = Directory.GetDirectories(PageLayerPathName)
						For Each folder As String In rootDirectories
							Dim directoryname As String = Path.GetFileName(folder)
							If GalvaVik.Designer.ApplicationFunctions.IsReservedApplicationFolder(directoryname, False) OrElse GalvaVik.Designer.ApplicationFunctions.IsReservedPageFolder(directoryname, False) Then
								Continue For
							End If
							Dim fileNames As String() = Directory.GetFiles(folder)
							For Each layoutFile As String In fileNames
								If layoutFile.EndsWith(".xml") Then

									' IsFileOK screens each .xml file before it is parsed as a
									' ComponentDefinition.
									If ComponentDefinition.IsFileOK(New FileInfo(layoutFile)) Then

										Dim aspxLayout As ComponentDefinition = New ComponentDefinition(layoutFile)
										' A layout counts only if it has a MasterLayout attribute
										' and its Type attribute is "Page".
										If Not aspxLayout Is Nothing AndAlso aspxLayout.IsSelfAttributeExisting("MasterLayout") Then
											If aspxLayout.GetSelfAttribute("Type", Nothing).Equals("Page") Then
												' A top-level master matches by the file name of
												' TopMasterLayout; for example, "../Master
												' Pages/Site.master" matches a node whose text is
												' "Site.master". ContentPage and MasterPage subtypes
												' fall through to the MasterLayout comparison below.
												' Every other subtype skips the file.
												Select Case PageUtils.GetMasterPageSubType(CurrentSelectedNode.Tag.ToString(), True)
													Case ComponentSubType.TopMasterPage
														Dim masterName As String = Path.GetFileName(aspxLayout.GetSelfAttribute("TopMasterLayout", Nothing))
														If Not masterName.Equals(CurrentSelectedNode.Text) Then
															Continue For
														End If
														If contentPageList.Trim() = "" Then
															' The Layout attribute is reported as a page name,
															' so "Orders/Show.xml" or "Orders/Show.html" becomes
															' "Orders/Show.aspx". Entries are joined with CRLF.
															contentPageList = aspxLayout.GetSelfAttribute("Layout", Nothing).Replace(".html", ".aspx").Replace(".xml", ".aspx")
														Else
															contentPageList = contentPageList + vbCrLf + aspxLayout.GetSelfAttribute("Layout", Nothing).Replace(".html", ".aspx").Replace(".xml", ".aspx")
														End If
														' Continue For inside the Select moves on to the
														' next file of the inner loop.
														Continue For
													Case ComponentSubType.ContentPage
													Case ComponentSubType.MasterPage
													Case Else
														Continue For
												End Select

												' The comparison uses only the file name of
												' MasterLayout against the node text and is
												' case-sensitive.
												Dim masterLayoutName As String = Path.GetFileName(aspxLayout.GetSelfAttribute("MasterLayout", Nothing))
												If masterLayoutName.Equals(CurrentSelectedNode.Text) Then
													If contentPageList.Trim() = "" Then
														contentPageList = aspxLayout.GetSelfAttribute("Layout", Nothing).Replace(".html", ".aspx").Replace(".xml", ".aspx")
													Else
														contentPageList = contentPageList + vbCrLf + aspxLayout.GetSelfAttribute("Layout", Nothing).Replace(".html", ".aspx").Replace(".xml", ".aspx")
													End If
												End If

											End If
										End If
									End If
								End If
							Next
						Next

					End If
				End If

			Catch ex As Exception

			End Try

			' An empty result, including one cut short by an exception caught above, is replaced
			' by a fixed message, so the output area always receives some text.
			If Not contentPageList.Trim() = "" Then
			Else
				contentPageList = "There are no Content Pages that refer to this master page."
			End If


			' IsContentPageListShown is set before the output area is cleared, filled, docked into
			' view and focused.
			Main.MainForm.Instance.IsContentPageListShown = True
			Main.MainForm.Instance.objOutputArea.Clear()
			Main.MainForm.Instance.objOutputArea.AppendText(contentPageList)

			Main.MainForm.Instance.objOutputAreaDockingManager.ShowContent(Main.MainForm.Instance.objOutputAreaContent)
			Main.MainForm.Instance.objOutputArea.Focus()

		End Sub

		''section added to save parent changes if any so that copy works with latest changes

		Private Sub miCopy_Click(ByVal sender As Object, ByVal e As EventArgs) Handles miCopy.Click

			' Save runs once here and again inside the Try before the copy. If either call returns
			' False, the copy is cancelled.
			If Not FileMenuHandler.Save() Then
				Return
			End If

			If CurrentSelectedNode IsNot Nothing AndAlso CurrentSelectedNode.Parent IsNot Nothing Then

				' The parent is captured before the copy so the new node can be looked up under it
				' by file name afterwards.
				Dim parentNode As DesignerTreeNode = CType(CurrentSelectedNode.Parent, DesignerTreeNode)

				Dim fileName As String = CStr(CurrentSelectedNode.Tag)
				Dim newFileName As String
				Try
					If Not FileMenuHandler.Save() Then
						Return
					End If
					' CopyPage returns the new file's path. An empty result ends the handler
					' silently, while an exception shows a warning with its message.
					newFileName = FileManager.CopyPage(fileName)
					If newFileName = "" Then
						Return
					End If
				Catch ex As Exception
					MessageBox.Show("Unable to copy page " & CurrentSelectedNode.Text & ".  " & ex.Message, "Copy Failed", MessageBoxButtons.OK, MessageBoxIcon.Warning)
					Return
				End Try
				RefreshPresentationLayerNode()
				' The layout sits beside the new page with the same base name. The .html file is
				' preferred and the .xml file is the fallback, so "C:\App\Orders\Show2.aspx" gives
				' "C:\App\Orders\Show2.html" when that file exists.
				Dim layoutFile As String = Path.GetDirectoryName(newFileName) & "\" & Path.GetFileNameWithoutExtension(newFileName) & ".html"
				If Not File.Exists(layoutFile) Then
					layoutFile = Path.GetDirectoryName(newFileName) & "\" & Path.GetFileNameWithoutExtension(newFileName) & ".xml"
				End If
				' A PageLayout Added change event for the layout file is raised through the main
				' form's entity change handler.
				Dim e2 As EntityChangeEventArgs = _
				  New EntityChangeEventArgs(EntityChangeEventArgs.EntityType.PageLayout, EntityChangeEventArgs.EntityAction.Added, layoutFile, False)
				Main.MainForm.Instance.MainEntityChangeHandler.RaiseEntityChangeEvent(Main.MainForm.Instance, e2)

				Dim shortFileName As String = Path.GetFileName(newFileName)
				' The copy is found among the parent's nodes by its short file name, with False
				' passed as FindNode's second argument.
				Dim newNode As DesignerTreeNode = CType(parentNode.FindNode(shortFileName, False), DesignerTreeNode)

				' Once found, the copy is selected, AfterSelect is run for it, and a rename begins
				' regardless of live preview.
				If Not IsNothing(newNode) Then
					SelectedNode = newNode
					DesignerTreeView_AfterSelect(sender, New TreeViewEventArgs(newNode))
					LabelEdit = True
					SelectedNode.BeginEdit()
				End If

			End If
		End Sub


#End Region


	End Class

End Namespace
