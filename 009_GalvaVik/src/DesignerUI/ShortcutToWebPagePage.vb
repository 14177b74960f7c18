' Provides a user control that shows the path of the current tree node's file, with buttons for
' documentation, code customizations and a tutorial, and a lock image in read-only mode.
' RefreshContents picks the node, shortens the path and sets visibility. It has to be called again
' after IsReadOnly, ShowLayout or TreeNode change, since those plain properties act on nothing
' themselves. The edited flag is shared by all instances.
Imports System.Windows.Forms.Design
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Timers
Imports Microsoft.Win32
Imports Genghis.Windows.Forms
Imports Array = System.Array

Imports GalvaVik.DbComponentImportUI
Imports GalvaVik.Designer
Imports GalvaVik.DesignerUI.Main

Namespace DesignerUI
	Friend Class ShortcutToWebPagePage
		Inherits UserControl

		Friend Property IsReadOnly() As Boolean
		Friend Property ShowLayout() As Boolean = False

		Private _currentTreeNode As DesignerTreeNode
		Friend Property TreeNode() As DesignerTreeNode

		''' <summary>
		''' needButtons fixes whether the control shows when not read-only. TreeNode is still unset
		''' here, so RefreshContents reads the main form's selected node.
		''' </summary>
		Friend Sub New(Optional ByVal needButtons As Boolean = True)
			InitializeComponent()

			If (needButtons = True) Then
				Me.Visible = True
				_needButtons = True
			Else
				Me.Visible = False
				_needButtons = False
			End If

			Call RefreshContents()
			IsReadOnly = False
			UpdateImageForCCW()
		End Sub

		Private Sub UpdateImageForCCW()
			btnCCW.Image = MainForm.LoadImageResource("text_code.gif")
		End Sub

#Region " UI "

		Private _displayFilePath As String
		Private _displayUnEditedFilePath As String
		Private _displayEditedFilePath As String

		''' <summary>
		''' An assigned TreeNode wins over the main form's selection. If neither exists, the
		''' previous node is kept.
		''' </summary>
		Friend Sub RefreshContents()
			Dim objMainForm As MainForm = MainForm.Instance
			If Not IsNothing(TreeNode) Then
				_currentTreeNode = TreeNode
			ElseIf Not IsNothing(objMainForm) Then
				_currentTreeNode = CType(objMainForm.objTreeView.CurrentSelectedNode, DesignerTreeNode)
			End If

			Dim displayFile As String = ""
			If Not IsNothing(_currentTreeNode) Then
				If ShowLayout Then
					displayFile = _currentTreeNode.LayoutFile
				Else
					displayFile = CType(_currentTreeNode.Tag, String)
				End If
			End If
			If IsNothing(displayFile) Then
				displayFile = ""
			End If

			' The display text is "..." plus everything after the application directory's length.
			' With C:\App, the path C:\App\Pages\Home.aspx becomes "...\Pages\Home.aspx".
			If displayFile.IndexOf(SharedUtils.GetApplicationDirectory()) >= 0 Then
				_displayFilePath = "..." + displayFile.Substring(SharedUtils.GetApplicationDirectory().Length)
			Else
				_displayFilePath = displayFile
			End If

			' Both forms are kept so FlagAsEdited can switch between them; the edited one ends in
			' " *".
			_displayUnEditedFilePath = _displayFilePath
			_displayEditedFilePath = _displayFilePath & " *"

			' Read-only wins: the control shows the lock and no buttons. Otherwise needButtons
			' shows the tutorial and CCW buttons, and False hides the whole control.
			If IsReadOnly Then
				Me.Visible = True
				btnTutorial.Visible = False
				btnCCW.Visible = False
				btnDocumentation.Visible = False

				imgLock.Visible = True
			ElseIf _needButtons Then
				Me.Visible = True
				btnTutorial.Visible = True
				btnCCW.Visible = True

				imgLock.Visible = False
			Else
				Me.Visible = False
			End If
		End Sub

		''' <summary>
		''' Shared, so one edit flag serves every instance.
		''' </summary>
		Private Shared _isEdited As Boolean = False
		Friend Shared Property IsEdited() As Boolean
			Get
				Return _isEdited
			End Get
			Set(ByVal value As Boolean)
				' Only a change to True clears the main status bar, and only when the main form
				' exists.
				If value <> _isEdited Then
					Dim objMainForm As MainForm = MainForm.Instance
					If (value AndAlso Not IsNothing(objMainForm)) Then
						objMainForm.objMainStatusBar.Text = ""
					End If
				End If
				_isEdited = value
			End Set
		End Property

		Friend Sub FlagAsEdited(ByVal changed As Boolean)
			IsEdited = changed
			If changed Then
				_displayFilePath = _displayEditedFilePath
			Else
				_displayFilePath = _displayUnEditedFilePath
			End If
		End Sub

		Private Sub EnableFilenameToolTip(ByVal showToolTip As Boolean)
			If showToolTip Then
				If ShowLayout Then
				End If
			End If
		End Sub

		''' <summary>
		''' The page properties two parents up are saved first, so the action uses current values. A
		''' button captioned "Run" runs the page, and any other caption calls BuildApplication with
		''' the page URL. Nothing happens if no URL is found.
		''' </summary>
		Private Sub btnRun_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
			' Save property values before building.
			If TypeOf (Parent.Parent) Is PagePropertiesSourcePage Then
				CType(Parent.Parent, PagePropertiesSourcePage).Save(False)
			End If

			Dim buildIt As Boolean = True
			Dim btn As Button = CType(sender, Button)
			If btn.Text = "Run" Then
				buildIt = False
			End If

			Dim ReqFilePath As String = CType(_currentTreeNode.Tag, String)
			Dim pageURL As String = ApplicationFunctions.GetPageUrl(ReqFilePath, False)

			If Not IsNothing(pageURL) AndAlso pageURL.Length > 0 Then
				Dim savedCursor As Cursor = Cursor.Current
				Cursor.Current = Cursors.WaitCursor
				If buildIt Then
					BuildMenuHandler.BuildApplication(True, False, False, True, pageURL, DesignerSettings.Current.UsePreCompilation, Nothing, Nothing, Nothing, False, True, False)
				Else
					BuildMenuHandler.RunPage(pageURL)
				End If
				Cursor.Current = savedCursor
			End If
		End Sub

#End Region

		''' <summary>
		''' CursorNotBusy always returns to this Default cursor.
		''' </summary>
		Private _currentStatusOfCursor As Cursor = Cursors.Default

		Private Sub CursorBusy()
			Dim savedCursor As Cursor = Cursor.Current
			Cursor.Current = Cursors.WaitCursor
		End Sub

		Private Sub CursorNotBusy()
			Cursor.Current = _currentStatusOfCursor
		End Sub

		Dim _needButtons As Boolean = False

		Private Sub tbxFilePath_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
			If ShowLayout Then
			End If
		End Sub

		Private Sub tbxFilePath_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
		End Sub

		''' <summary>
		''' Errors here are caught without a message, unlike the CCW and tutorial handlers. The
		''' cursor is reset either way.
		''' </summary>
		Private Sub Documentation_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnDocumentation.Click
			Try
				CursorBusy()
				Dim objMainForm As MainForm = MainForm.Instance

				objMainForm.objTreeView.miCodeTelescope_Click(Nothing, Nothing)
			Catch ex As Exception
			Finally
				CursorNotBusy()
			End Try
		End Sub

		Private Sub CCW_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCCW.Click
			Try
				CursorBusy()
				Dim objMainForm As MainForm = MainForm.Instance

				objMainForm.objTreeView.miCodeCustomizations_Click(Nothing, Nothing)
			Catch ex As Exception
				MessageBox.Show(ex.Message)
			Finally
				CursorNotBusy()
			End Try
		End Sub

		Private Sub btnTutorial_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnTutorial.Click
			Try
				CursorBusy()
				HelpMenuHandler.OnlineCodeCustomizationTutorial()
			Catch ex As Exception
				MessageBox.Show(ex.Message)
			Finally
				CursorNotBusy()
			End Try
		End Sub

	End Class
End Namespace
