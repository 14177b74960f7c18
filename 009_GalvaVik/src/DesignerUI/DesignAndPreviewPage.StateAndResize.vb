' Switches the designer page between design mode and live browser preview, and handles the layout
' work that goes with that switch. SetEditState and SetLiveState swap the block editor and web
' browser controls in and out of the preview panel. They also update shared toolbar and menu state
' on MainForm.Instance and then refresh the navigation buttons. For previews, ProcessUrl writes a
' temporary host page into the application's Temp folder from a designer template and returns a
' URL that points to it. Resize handlers keep the URL bar, buttons, block editor and mobile frame
' laid out. PageObject holds the display data for one entry in the page tree.
Option Strict Off
Option Explicit On
Imports System.IO
Imports System.ComponentModel
Imports System.Reflection
Imports System.Drawing.Drawing2D
Imports GalvaVik.Controls
Imports GalvaVik.DesignerUI.Main
Imports GalvaVik.Designer
Imports GalvaVik.Designer.SharedUtils
Imports GalvaVik.Designer.StringUtil
Imports GalvaVik.Designer.ObjectProperties
Imports GalvaVik.Designer.ApplicationFunctions
Imports GalvaVik.Designer.NamingPolicy
Imports GalvaVik.Designer.DesignPageFile
Imports GalvaVik.Designer.Definition
Imports GalvaVik.Designer.NodeUtils
Imports GalvaVik.Designer.NavigationUtils
Imports GalvaVik.Designer.AppInfoSettings
Imports GalvaVik.Designer.Cdf.PageTypeEnum
Imports GalvaVik.Designer.Cdf.LayoutTypeEnum
Imports GalvaVik.Designer.Cdf.DataSourceTypeEnum
Imports GalvaVik.Designer.Cdf.ControlTypeEnum
Imports GalvaVik.Designer.Cdf.TagLineConstants
Imports GalvaVik.Designer.xmlStaticEvent
Imports GalvaVik.Designer.xmlServerStaticEvent
Imports GalvaVik.Designer.xmlObjectProperty
Imports GalvaVik.Designer.xmlDBExpression
Imports GalvaVik.Designer.MiscDesignerBuildInfo
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.Cdf.TabScrollFunctions
Imports GalvaVik.Designer.CommonUtils
Imports GalvaVik.Designer.DesignerSettings
Imports GalvaVik.Controls.TreeView

Namespace DesignerUI
	Partial Friend Class DesignAndPreviewPage
		Inherits System.Windows.Forms.UserControl

#Region "Sub RefreshButtonsStatus"
		''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
		'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
		Private Sub RefreshButtonsStatus()
			' Forward and Back are recomputed below in every case. Each is enabled only when the
			' navigation history allows that direction and an application name is set.
			If ShowLivePreview = True Then
				'Disable the Forward and Back buttons in live preview
				MainForm.Instance.tbbForward.Enabled = False
				MainForm.Instance.tbbBack.Enabled = False
			End If
			'Now refresh the buttons in the design mode
			If _navigation.CanNavigateForward = True AndAlso ApplicationFunctions.GetApplicationName <> "" Then
				MainForm.Instance.tbbForward.Enabled = True
			Else
				MainForm.Instance.tbbForward.Enabled = False
			End If
			If _navigation.CanNavigateBack = True AndAlso ApplicationFunctions.GetApplicationName <> "" Then
				MainForm.Instance.tbbBack.Enabled = True
			Else
				MainForm.Instance.tbbBack.Enabled = False
			End If

			' Returns early when the tree has nodes but none is selected. The search stops at the
			' first child for which GetLayoutNode returns a node.
			Dim oTreeNode As TreeNode
			'Look for a layout node among the children of the selected node
			If Not Me.pageObjectTree Is Nothing Then
				If Me.pageObjectTree.Nodes.Count > 0 Then
					If Me.pageObjectTree.SelectedNode Is Nothing Then Exit Sub
					If Me.pageObjectTree.SelectedNode.Nodes.Count > 0 Then
						Dim bFound As Boolean = False
						For Each oTreeNode In Me.pageObjectTree.SelectedNode.Nodes
							Dim pgo As TreeNode = Me.GetLayoutNode(oTreeNode, Nothing)
							If Not pgo Is Nothing Then
								bFound = True
								Exit For
							End If
						Next
					End If
				End If
			End If

		End Sub
#End Region


		Private Sub btnStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStop.Click
			' A build started outside the build dialog is stopped through the build path. In every
			' other case the handler cancels any pending preview, stops the browser, removes the
			' progress bar and re-enables the server menus.
			If BuildProgressEventHandler.BuildDialogIsOpen = False AndAlso BuildProgressEventHandler.BuildInProgress Then
				StopBuildAndSwitchToDesign()
			Else
				_previewIsPending = False
				Me.VBrowser._Stop()
				Me.ProgressBarKiller(False)
				ContextManager.EnableDisableUseServerMenus(True)
			End If

		End Sub

		''' <summary>
		''' Wired to KeyDown, so Enter in the URL box runs the Preview button's handler. The
		''' KeyEventArgs is passed on as its EventArgs.
		''' </summary>
		Private Sub txtURL_Enter(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtURL.KeyDown
			If e.KeyCode = Keys.Enter Then
				Me.btnPreview_Click(sender, e)
			End If
		End Sub


#Region "Update buttons and other state"

		''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
		'Set the IE buttons and SupportingCode buttons in edit mode
		Friend Sub SetEditState()
			' Layout stays suspended until the last line, so the many control swaps below cause a
			' single relayout.
			Me.SuspendLayout()

			'Auto-select appropriate tab
			Dim masterForm As MainForm = MainForm.Instance
			If Not IsNothing(masterForm) AndAlso Not IsNothing(masterForm.objTreeView) Then
				' We will switch back to the page tab if we are showing the page tab's layout control
				masterForm.objTreeView.ShowPageTab()
			End If
			'Stop the web browser control
			Me.VBrowser._Stop()
			' Runs before the milestone check at the end of this method, because that check builds
			' its message from the summary this call stores.
			Me.MilestoneUpdateResult()
			' need to refresh current page properties if designer views and exit 
			PagePropertiesPage.NeedToRefresh = False
			Me.txtURL.Enabled = False
			Me.btnPreview.Enabled = False
			Me.btnStop.Enabled = False
			'SupportingCodePanel
			Me.pnlTopLiveControl.Visible = False
			Me.DropdownPanel.Visible = True

			Me.RefreshBreadCrumb()

			Me.RemoveWebBrowserControl()

			'Enable the design menu
			MainForm.Instance.miView_LivePreview.Checked = False
			MainForm.Instance.miView_DesignMode.Checked = True

			Me.ShowTopPanel()

			MainForm.Instance.tbbLivePreview.Checked = False
			' The Design button is shown as checked only when it is enabled, and Tables and Fields
			' follows the same enabled state.
			MainForm.Instance.tbbDesignMode.Checked = MainForm.Instance.tbbDesignMode.Enabled
			MainForm.Instance.tbbTableAndFields.Enabled = MainForm.Instance.tbbDesignMode.Enabled
			Me.ShowLivePreview = False

			Me.AddBlockEditControl()
			' The block editor is refreshed only when an application is loaded (its name is not
			' empty).
			If ApplicationFunctions.GetApplicationName <> "" Then
				Me.RefreshBlockEditor(True, Nothing, Nothing, BlockEditor.ForceBlockEditorRefresh)
			End If
			MainForm.Instance.CurrentStateManager.UpdateButtons(False)
			Me.ProgressBarKiller(True)

			Me.qlToolTip.SetToolTip(Me.PreviewTitleBar, Me.GetTooltip)

			' The selected node is pushed onto the history before RefreshButtonsStatus runs, so
			' Back and Forward reflect this entry.
			If Not GetSelectedTreeNode() Is Nothing Then
				Me._navigation.Push(GetSelectedTreeNode.Text, DisplayFileName)
			End If
			RefreshButtonsStatus()

			' When the milestone check fails, the application always exits here, MilestoneFailed
			' running OnExit(False) first. The message is "Done" followed
			' by the summary letters in brackets, which MilestoneUpdateResult filled in above.
			If GalvaVik.Tools.LicenseManager.MilestoneCheckResult() <> True Then
				Dim rnn As String = "Done"
				' Worked example: if only the server activation and client key checks failed, the
				' summary is " ac", so the message reads "Done [ ac]".
				rnn = rnn & " [" & DesignerMainTabControl.milestoneSummary & "]"
				If HelpMenuHandler.MilestoneFailed() = True Then
					Dim cooties As DialogResult = _
						System.Windows.Forms.MessageBox.Show(rnn)
				End If
				' This path shows the message up to twice: once when MilestoneFailed returns True,
				' then again unconditionally before exiting.
				GalvaVik.Tools.XheoLicensedComponent.ClearAll()
				Dim response As DialogResult = _
						System.Windows.Forms.MessageBox.Show(rnn)
				System.Windows.Forms.Application.Exit()
			End If

			Me.ResumeLayout()
		End Sub

		''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
		'Sets the IE buttons and Block editor in live state
		Friend Sub SetLiveState()


			Me.SuspendLayout()

			'Auto-select appropriate tab
			Dim masterForm As MainForm = MainForm.Instance
			If Not IsNothing(masterForm) AndAlso Not IsNothing(masterForm.objTreeView) Then
				' We will switch back to the page tab if we are showing the page tab's layout control
				masterForm.objTreeView.ShowPageTab()
			End If

			' need to refresh current page properties if designer views and exit 
			PagePropertiesPage.NeedToRefresh = False
			Me.txtURL.Enabled = True
			Me.btnPreview.Enabled = True
			Me.btnStop.Enabled = True

			'Switch the view menu to live preview
			MainForm.Instance.miView_LivePreview.Checked = True
			MainForm.Instance.miView_DesignMode.Checked = False

			MainForm.Instance.tbbLivePreview.Checked = MainForm.Instance.tbbLivePreview.Enabled
			MainForm.Instance.tbbDesignMode.Checked = False

			Me.ShowTopPanel()

			' Flushes the layout after the top panel is shown, then suspends layout again while
			' the block editor is replaced by the browser.
			Me.ResumeLayout(True)
			Me.SuspendLayout()

			Me.ShowLivePreview = True

			MainForm.Instance.CurrentStateManager.UpdateButtons(False)
			'SupportingCodePanel
			Me.DropdownPanel.Visible = False
			Me.pnlTopLiveControl.Visible = True

			Me.RemoveBlockEditControl()
			Me.AddWebBrowserControl()
			' The save state is read before SaveCurrentBlockEditor runs, so it reflects the
			' context as it was on entry.
			Dim savingDisabled As Boolean = (ContextManager.SaveContext = ContextManager.SaveState.Disabled)

			' A failed save rolls the page back to the last saved state files, records "Changes
			' aborted" in the undo buffer and refreshes the code tabs. It then forces the preview
			' refresh below.
			Dim isNowSaved As Boolean = SaveCurrentBlockEditor()
			If isNowSaved = False Then
				' if we were unable to save a block editor, 
				' we just check if it was because the block editor was invalid.
				' If it was invalid, then we can not go to live preview.

				' So the best way to return to the original state is to revert the states files to the last saved ones.
				MainForm.Instance.CurrentStateManager.RetrieveStateFromFiles(True, True)
				MainForm.Instance.CurrentDesignAndPreviewPage._WasCodeReset = True
				MainForm.Instance.CurrentStateManager.UpdateUndoBuffer("Changes aborted", Nothing, True, False, False)

				Me.BlockEditor.DataGridEditor1.UpdateCodeTabs(Me.BlockEditor.DataGridEditor1.CurrentGrid.CurrentTagID, False)
				savingDisabled = True
			End If
			' The preview is refreshed here only when saving was disabled or the save failed. A
			' successful save does not trigger a refresh in this method.
			If savingDisabled = True Then
				Me.RefreshPreview(False, False, "", False)
			End If

			Me.qlToolTip.SetToolTip(Me.PreviewTitleBar, "")

			Me.ResumeLayout()
		End Sub

		''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
#End Region
#Region "Temp ASPX"

		''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
		Private Function ProcessUrl(ByVal originalUrl As String) As String
			' The EncryptURL option defaults to True. Its value is passed to the temporary page as
			' the Encrypted query parameter.
			Dim encryptionEnabled As Boolean = False
			encryptionEnabled = Designer.AppInfoSettings.Current.GetOptionBoolean("EncryptURL", "GeneralAppOptions/Security", True)
			Dim PageType As String = ""
			' Null or blank URLs, and URLs that do not end (case-insensitively) in one of the
			' three page extensions, are returned unchanged.
			If originalUrl Is Nothing OrElse originalUrl.Trim = "" Then Return originalUrl
			If BaseClasses.Utils.StringUtils.InvariantLCase(originalUrl).EndsWith(TypeASCX) Then
				PageType = TypeASCX
			ElseIf BaseClasses.Utils.StringUtils.InvariantLCase(originalUrl).EndsWith(TypeASPX) Then
				PageType = TypeASPX
			ElseIf BaseClasses.Utils.StringUtils.InvariantLCase(originalUrl).EndsWith(TypeMASTER) Then
				PageType = TypeMASTER
			End If
			If PageType <> TypeASCX AndAlso PageType <> TypeASPX AndAlso PageType <> TypeMASTER Then Return originalUrl

			' return original url from master file
			Dim returnUrl As String = originalUrl
			' For master pages the template's SharePoint variant is used when the app type calls
			' for it. The returned URL is the bare URL of the temporary page, with no query
			' string.
			If PageType = TypeMASTER Then
				Dim designerMASTERFilePath As String = GetDesignerPath("DesignerUI/Html", designerMASTERFileName)
				If Designer.AppInfoSettings.Current.GetAppType() = ApplicationProjectType.WebApplicationForSharePoint Then
					designerMASTERFilePath = GetDesignerPath("DesignerUI/Html", designerMASTERSPFileName)
				End If

				' The temporary page path is set before the existence checks because
				' CreateTempASPXFile and ProcessTempMasterASPXFile write to this field. If the
				' template is missing or the Temp folder cannot be created, the URL is returned
				' without a temporary page being written.
				Me._tempASPXFile = GetApplicationDirectory() & "/Temp/_temp_1.aspx"
				If (Not System.IO.File.Exists(designerMASTERFilePath)) Then Return originalUrl
				If (Not System.IO.Directory.Exists(GetApplicationDirectory() & "/Temp")) Then
					System.IO.Directory.CreateDirectory(GetApplicationDirectory() & "/Temp")
				End If
				If (Not System.IO.Directory.Exists(GetApplicationDirectory() & "/Temp")) Then Return originalUrl
				Me.ProcessTempMasterASPXFile(designerMASTERFilePath)
				' The URL is read from the field after processing, because
				' ProcessTempMasterASPXFile may have switched to a fallback file name.
				returnUrl = GalvaVik.Designer.ApplicationFunctions.GetPageUrl(Me._tempASPXFile, False)
			Else
				If PageType = TypeASCX Then
					Dim webServerUrl As String = GetWebServerUrl()
					' Control URLs are made relative by dropping the web server URL and the
					' separator after it. Example: W + "/Sub\Ctl.ascx" becomes "../Sub/Ctl.ascx".
					Dim index As Integer = originalUrl.IndexOf(webServerUrl) + webServerUrl.Length + 1
					originalUrl = "../" & originalUrl.Substring(index).Replace("\", "/")
				End If
				Dim designerASPXFilePath As String = GetDesignerPath("DesignerUI/Html", designerASPXFileName)

				Me._tempASPXFile = GetApplicationDirectory() & "/Temp/_temp_1.aspx"
				If (Not System.IO.File.Exists(designerASPXFilePath)) Then Return originalUrl
				If (Not System.IO.Directory.Exists(GetApplicationDirectory() & "/Temp")) Then
					System.IO.Directory.CreateDirectory(GetApplicationDirectory() & "/Temp")
				End If
				If (Not System.IO.Directory.Exists(GetApplicationDirectory() & "/Temp")) Then Return originalUrl
				Me.CreateTempASPXFile(designerASPXFilePath)
				' The temporary page receives the target page and its settings in the query
				' string, with the table name URL-encoded.
				returnUrl = GalvaVik.Designer.ApplicationFunctions.GetPageUrl(Me._tempASPXFile, False) & Me.toURL & originalUrl & "&PageType=" & PageType & "&IsParamRequired=" & Me._isParameterRequired.ToString & "&TableName=" & System.Web.HttpUtility.UrlEncode(Me._paremeterTableName) & "&Encrypted=" & encryptionEnabled.ToString
			End If
			Return returnUrl
		End Function

		''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
		Private Sub CreateTempASPXFile(ByVal sourceASPXFile As String)
			Dim htmlString, parameterFunctionString As String
			htmlString = ReadTextFile(sourceASPXFile)
			' Fills the template's placeholders and writes the result to the temporary page path,
			' which ProcessUrl must set first.
			Dim tempString As String = htmlString.Replace("{ProjectNamespace}", GetApplicationNamespace())
			parameterFunctionString = ""
			' With a parameter table, the injected code reads the first record of that table and
			' URL-encodes its ID. It encrypts the ID when isEncrypted is "true" in any letter
			' case, and appends it as ?ClassName=value. The isEncrypted and pageURL variables must
			' exist in the template.
			If Not Me._paremeterTableName Is Nothing AndAlso Me._paremeterTableName.Trim <> "" Then
				Dim recordClass As String = ApplicationFunctions.GetGeneratedDataAccessNameSpace() & NamingPolicy.GetRecordClassName(Me._paremeterTableName)
				Dim tableAccessClass As String = ApplicationFunctions.GetGeneratedDataAccessNameSpace() & NamingPolicy.GetTableAccessClassName(Me._paremeterTableName)

				parameterFunctionString &= "Dim wc As WhereClause = New WhereClause" & vbCrLf
				parameterFunctionString &= "						Dim rec() As " & recordClass & " = " & tableAccessClass & ".GetRecords(wc, Nothing, 0, 1)" & vbCrLf

				parameterFunctionString &= "						If rec.Length > 0 Then" & vbCrLf
				parameterFunctionString &= "							Dim param As String = HttpUtility.UrlEncode(rec(0).GetID.ToXmlString)" & vbCrLf
				parameterFunctionString &= "							If isEncrypted.Equals(""true"", System.StringComparison.InvariantCultureIgnoreCase) Then" & vbCrLf
				parameterFunctionString &= "								param = Me.Encrypt(param)" & vbCrLf
				parameterFunctionString &= "							End If" & vbCrLf
				parameterFunctionString &= "							pageURL = pageURL & ""?"" & """ & NamingPolicy.GetClassName(Me._paremeterTableName) + """ & ""="" & param" & vbCrLf
				parameterFunctionString &= "						End If" & vbCrLf

			End If
			' With no parameter table the marker is replaced by an empty string, so it is removed
			' from the output.
			tempString = tempString.Replace("'[ParameteReplaceFunction]", parameterFunctionString)

			' The compatibility meta tag is left out for the Large device size and inserted for
			' every other size.
			If GetDeviceSize() = Constants.DeviceSizeEnum.Large Then
				tempString = tempString.Replace("{IECompatibleMetaTag}", "")
			Else
				tempString = tempString.Replace("{IECompatibleMetaTag}", "<meta http-equiv=""X-UA-Compatible"" content=""IE=7,8,9""/>")
			End If

			System.IO.File.WriteAllText(Me._tempASPXFile, tempString)
		End Sub

		''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
		Private Sub ProcessTempMasterASPXFile(ByVal sourceASPXFile As String)
			Dim htmlString As String
			htmlString = ReadTextFile(sourceASPXFile)
			Dim tempString As String = htmlString.Replace("{ProjectNamespace}", GetApplicationNamespace())

			Dim masterPageRelativeFilePath As String
			' The template's master reference is set to the path of the designed master page,
			' relative to the temporary page.
			masterPageRelativeFilePath = BaseClasses.Utils.FileUtils.GetRelativePathFromFullPath(Me._tempASPXFile, Me.DisplayFileURL)
			tempString = tempString.Replace("{MasterPageFile}", masterPageRelativeFilePath)
			Dim aspxParser As Parser.ASPXParser = New Parser.ASPXParser
			aspxParser.ParseFile(Me.DisplayFileURL)
			' Only the first ContentPlaceHolder found in the master page is used. If the parser
			' returns no list, the placeholder token stays in the output.
			Dim contentPlaceHolderList As ArrayList = aspxParser.GetTagByName("ContentPlaceHolder")
			If Not contentPlaceHolderList Is Nothing Then
				Dim placeHolderTag As Parser.Tag = contentPlaceHolderList.Item(0)
				tempString = tempString.Replace("{ContentPlaceHolderID}", placeHolderTag.Identifier)
			End If
			Try
				System.IO.File.WriteAllText(Me._tempASPXFile, tempString)
			Catch ex As Exception
				' If the first write fails, the file name in the path is swapped for the
				' alternative name and the write is tried once more. A second failure is not
				' caught here.
				Me._tempASPXFile = Me._tempASPXFile.Replace(applicationASPXFileName, applicationASPXFileName2)
				System.IO.File.WriteAllText(Me._tempASPXFile, tempString)
			End Try
		End Sub

		''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
		'Deletes all files in the Temp folder
		Friend Shared Sub DeleteTempFolderContents(Optional ByVal appDirPath As String = "")

			'Delete Temp files
			Try
				' Defaults to the current application directory when no path is given.
				If String.IsNullOrEmpty(appDirPath) Then
					appDirPath = GetApplicationDirectory()
				End If
				If System.IO.Directory.Exists(appDirPath & "/Temp") Then
					Dim d As IO.DirectoryInfo = New IO.DirectoryInfo(appDirPath & "/Temp")
					' Only files directly in Temp are removed, and subfolders are left alone. The
					' import helper file is kept, matched by full path ignoring case.
					Dim fiArr As IO.FileInfo() = d.GetFiles
					If fiArr.Length > 0 Then
						Dim f As IO.FileInfo
						For Each f In fiArr
							If f.FullName.ToUpper() = GetImportHelperFullName.ToUpper() Then
								'Do nothing
							Else
								' The read-only flag is cleared first because File.Delete throws
								' on read-only files.
								BaseClasses.Utils.FileUtils.SetFileReadOnly(f.FullName, False)
								IO.File.Delete(f.FullName)
							End If
						Next
					End If
				End If
			Catch ex As Exception
			End Try

		End Sub

#End Region

#Region "Control Panel Resize"
		Private Sub MainPanel_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MainPanel.SizeChanged
			' Any exception is swallowed, including one partway through the loop above, which then
			' leaves the remaining files in place.
			Try
				' Hides the panel resizing artifact along the top.
				Dim editableDisplayTop As Integer = 1

				'move the pnlToolStrip to remove stray line
				Me.pnlToolStrip.Size = New Size(editableDisplayTop, Me.btnToolStrip.Size.Height)
				' Both the tool strip panel and its button are collapsed to 1 pixel wide, keeping
				' the button's height.
				Me.btnToolStrip.Size = New Size(editableDisplayTop, Me.btnToolStrip.Size.Height)
				' The browser is docked to fill again only while the Design and Preview tab is
				' showing live preview.
				If TabInterface.IsDesignAndPreviewTabSelected(False) AndAlso ShowLivePreview AndAlso Not Me.VBrowser Is Nothing Then
					Me.VBrowser.Location = New System.Drawing.Point(0, 0)
					Me.VBrowser.Dock = DockStyle.Fill
				End If
			Catch ex As Exception
			End Try
		End Sub

		Private Sub pnlTopLiveControl_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles pnlTopLiveControl.Resize
			Try
				Try
					' Layout is adjusted only while the browser is hosted in the preview panel.
					If Not PreviewPanel.Controls.Contains(Me.VBrowser) Then
						Exit Sub
					End If
				Catch ex As Exception
				End Try
				' The buttons are pinned to the right edge. Example: at panel width 500, Preview
				' sits at x 438 and Stop at x 464.
				If Me.btnPreview.Location.X <> pnlTopLiveControl.Width - 62 Then
					Me.btnPreview.Location = New Point(pnlTopLiveControl.Width - 62, Me.btnPreview.Location.Y)
				End If
				If Me.btnStop.Location.X <> pnlTopLiveControl.Width - 36 Then
					Me.btnStop.Location = New Point(pnlTopLiveControl.Width - 36, Me.btnStop.Location.Y)
				End If
				' The URL box stretches to end 4 pixels left of Preview. Example: with the box at
				' x 100 and Preview at 438, its width becomes 334.
				If pnlTopLiveControl.Width - _urlBarDistanceFromBorder - Me.txtURL.Location.X > 0 Then
					If Me.txtURL.Location.X + Me.txtURL.Size.Width <> Me.btnPreview.Location.X - 4 Then
						Me.txtURL.Width = Me.btnPreview.Location.X - 4 - Me.txtURL.Location.X
					End If
					' A visible progress bar is kept the same width as the URL box.
					If pbBar1.Visible Then
						If pbBar1.Width <> Me.txtURL.Width Then
							pbBar1.Width = Me.txtURL.Width
						End If
					End If
					Me.btnPreview.Visible = True
					Me.btnStop.Visible = True
				Else
					' When the panel is too narrow for the URL bar, both buttons are hidden
					' instead.
					Me.btnPreview.Visible = False
					Me.btnStop.Visible = False
				End If
				Dim deviceSize As Constants.DeviceSizeEnum = GetDeviceSize()
				' For the Small device size, the preview panel is placed inside a phone frame
				' image, with sizes and positions taken from the mobile helpers and black
				' backgrounds.
				If Not IsNothing(Me.PreviewPanel.Parent) AndAlso deviceSize = Constants.DeviceSizeEnum.Small Then
					Dim prl As Panel = CType(sender, Panel)
					Dim offsetXHorizontal As Integer = (prl.Size.Width - Me.PreviewPanel.Size.Width) / 2
					Me.MobilePreviewImage.Size = GetMobilePreviewImageSize()
					Me.MobilePreviewImage.Location = GetMobilePreviewImageLocation(Me.pnlTopLiveControl)
					Me.PreviewPanel.ClientSize = GetMobilePreviewPanelClientSize()
					Me.PreviewPanel.Location = GetMobilePreviewPanelLocation(Me.pnlTopLiveControl)
					Me.PreviewPanel.BackColor = System.Drawing.Color.Black
					Me.DockingPanel.BackColor = System.Drawing.Color.Black
				End If
			Catch ex As Exception
			End Try
		End Sub

		Private Sub PreviewPanel_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PreviewPanel.Paint
			'Draw a 3 pixel wide line along the left edge of the preview panel
			Dim G As Graphics = Me.PreviewPanel.CreateGraphics
			' The line covers only the top 33 pixels of the left edge.
			G.DrawLine(New Pen(Color.Black, 3), New Point(0, 0), New Point(0, 33))
		End Sub
		''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
		'Resizes the block edit panel, which is the complete workspace of the designer,
		'when it is hosted in the preview panel.
		Friend Sub SetBlockEditPanelHeight()
			' Reuses the resize handler, and only when the block edit panel is hosted in the
			' preview panel.
			If Me.PreviewPanel.Controls.Contains(Me.BlockEditPanel) Then
				Me.PreviewPanel_Resize(Me.PreviewPanel, New System.EventArgs)
			End If
		End Sub
		''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
		Private Sub PreviewPanel_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles PreviewPanel.Resize
			Try
				If Not Me.BlockEditPanel.Parent Is Nothing Then
					' Height fills the parent below the Y offset when the formula editor is shown,
					' and is parent height minus 10 otherwise. Example: parent 600 with offset 40
					' gives 560 or 590. Width is unchanged.
					If DesignerSettings.Current.ViewFormulaEditor Then
						' On resize it checks and reduces/increases the height
						Me.BlockEditPanel.Size = New Size(Me.BlockEditPanel.Size.Width, Me.BlockEditPanel.Parent.Height - Me.BlockEditPanelYCoOrdinate)
						Me.BlockEditPanel.Location = New Point(0, Me.BlockEditPanelYCoOrdinate)
					Else
						Me.BlockEditPanel.Size = New Size(Me.BlockEditPanel.Size.Width, Me.BlockEditPanel.Parent.Height - 10)
						Me.BlockEditPanel.Location = New Point(0, Me.BlockEditPanelYCoOrdinate)
					End If
				End If

				' The navigation dropdown starts just right of the page section label and is 300
				' pixels narrower than its parent.
				Me.DropDownNavigationList.Location = New Point(Me.lblPageSection.Location.X + Me.lblPageSection.Size.Width, Me.DropDownNavigationList.Location.Y)
				If Not IsNothing(Me.DropDownNavigationList.Parent) Then
					Me.DropDownNavigationList.Size = New System.Drawing.Size(Me.DropDownNavigationList.Parent.Width - 300, Me.DropDownNavigationList.Size.Height)
				End If
			Catch ex As Exception

			End Try
		End Sub

		''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
		'Set the parsed strings during design and live time from the current state manager.
		Friend Sub SetCodeParser()
			' The page source and the control file are parsed together, so one cache miss
			' refreshes both.
			Dim str As String = MainForm.Instance.CurrentStateManager.SourceCode
			Me.ParsedPageClass = CodeManager.GetParsedString(str)
			str = MainForm.Instance.CurrentStateManager.ControlFile
			Me.ParsedControlClass = CodeManager.GetParsedString(str)
		End Sub
		Friend Function GetParsedPageClass() As CodeParser
			' Lazily parses on first use. After ResetCodeParser clears both values, the next call
			' re-parses from the current state manager.
			If Me.ParsedPageClass Is Nothing Then
				Me.SetCodeParser()
			End If
			Return Me.ParsedPageClass
		End Function

		Friend Function GetParsedControlClass() As CodeParser
			If Me.ParsedControlClass Is Nothing Then
				Me.SetCodeParser()
			End If
			Return Me.ParsedControlClass
		End Function

		Private Sub ResetCodeParser()
			Me.ParsedPageClass = Nothing
			Me.ParsedControlClass = Nothing
		End Sub
		''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
		Friend Shared Sub MilestoneUpdateResult()
			' The summary starts as a single space and is published once before any checks. Each
			' failed check then appends its letter in a fixed order, and the result is published
			' again.
			Dim milestoneSummary = " "
			Dim startPageCode As String = "g"
			Dim licensePathCode As String = "x"
			Dim serverActivationCode As String = "a"
			Dim clientKeyCode As String = "c"
			Dim licenseDllCode As String = "d"
			Dim domainCode As String = "m"
			Dim contactOnExitCode As String = "z"
			DesignerMainTabControl.milestoneSummary = milestoneSummary
			If Not GalvaVik.Tools.LicenseManager.MilestoneCheck_checkStartPage Then
				milestoneSummary &= startPageCode
			End If
			If Not GalvaVik.Tools.LicenseManager.MilestoneCheck_xheoLicensePath Then
				milestoneSummary &= licensePathCode
			End If
			If Not GalvaVik.Tools.LicenseManager.MilestoneCheck_serverActivation Then
				milestoneSummary &= serverActivationCode
			End If
			If Not GalvaVik.Tools.LicenseManager.MilestoneCheck_checkClientKey Then
				milestoneSummary &= clientKeyCode
			End If
			If Not GalvaVik.Tools.LicenseManager.MilestoneCheck_checkXheoDll Then
				milestoneSummary &= licenseDllCode
			End If
			' Begin_checkDomain runs before the contact-on-exit check, and domainCode is never
			' appended.
			GalvaVik.Tools.LicenseManager.Begin_checkDomain()
			If Not GalvaVik.Tools.LicenseManager.MilestoneCheck_checkContactOnExit Then
				milestoneSummary &= contactOnExitCode
			End If
			DesignerMainTabControl.milestoneSummary = milestoneSummary
		End Sub
		Private Sub DockingPanel_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles DockingPanel.Paint
		End Sub
#End Region
		Private Sub DropdownPanel_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles DropdownPanel.Paint
			Dim G As System.Drawing.Graphics = DropdownPanel.CreateGraphics()
			' Draws a 1-pixel dark gray line down the left edge, from the top to the block edit
			' panel's Y offset.
			G.DrawLine(New Pen(Color.DarkGray, 1), New Point(0, 0), New Point(0, Me.BlockEditPanelYCoOrdinate))
		End Sub

		Private Sub PreviewTitleBar_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PreviewTitleBar.Paint
		End Sub


		' PageObject a simpler entitiy that holds (visible) component information
		' to be displayed on the tree.  Note: these are not neccessarily components.
		Partial Friend Class PageObject
			Inherits Object

			Private _componentType As String
			Private _panelType As String
			Friend pageDefinitionFilePath As String
			Friend componentText As String
			Friend panelName As String

			Friend Function Clone() As PageObject
				' The copy carries the name, type, text and panel name only; panelType, the file
				' path and the images are not copied.
				Dim po As PageObject = New PageObject(Me.componentName)
				If Not Me.componentType Is Nothing Then po.componentType = Me._componentType.ToString
				If Not Me.componentText Is Nothing Then po.componentText = Me.componentText.ToString
				If Not Me.panelName Is Nothing Then po.panelName = Me.panelName.ToString
				Return po
			End Function
			Private _Image As System.Drawing.Image
			Private _SelectedImage As Image
			Friend Property componentType() As String
				Get
					' A blank type is replaced by NoObject and stored, so this getter never
					' returns Nothing or blank.
					If Me._componentType Is Nothing OrElse Me._componentType.Trim = "" Then
						Me._componentType = NoObject
					End If
					Return Me._componentType
				End Get
				Set(ByVal value As String)
					Me._componentType = value
				End Set
			End Property

			Friend Property panelType() As String
				Get
					' Unlike componentType, a blank panel type returns NoObject without changing
					' the field.
					If Me._panelType Is Nothing OrElse Me._panelType.Trim = "" Then
						Return NoObject
					End If
					Return Me._panelType
				End Get
				Set(ByVal value As String)
					Me._panelType = value
				End Set
			End Property

			Friend ReadOnly Property IsConfigurableComponent() As Boolean
				Get
					Select Case Me.componentType
						' Six component types count as configurable.
						Case TypeSearchFilter, TypeFilter, TypeButtons, TypePanel, TypePageButtons, TypeTableRowButtons
							Return True
						Case Else
							Return False
					End Select
				End Get
			End Property

			Friend ReadOnly Property objectsToAdd() As ArrayList
				Get
					' Returns a new empty list on every call.
					Dim objList As New ArrayList
					Return objList
				End Get
			End Property
			' the order in which components are to be displayed from top of page to bottom.
			Friend ReadOnly Property objectOrder() As Integer
				Get
					' Types not listed here fall through and return 0, the Integer default, so
					' they sort before Header.
					Select Case Me.componentType
						Case TypeHeader
							Return 1
						Case TypeMenu
							Return 2
						Case TypeSearchFilter
							Return 3
						Case TypeFilter
							Return 4
						Case TypeButtons
							Return 5
						Case TypeTableRowButtons
							Return 6
						Case TypePanel
							Return 7
						Case TypeThirdPartyControl
							Return 8
						Case TypePageButtons
							Return 9
						Case TypeFooter
							Return 10
					End Select
				End Get
			End Property

		End Class


	End Class 'DesignAndPreviewPage

End Namespace
