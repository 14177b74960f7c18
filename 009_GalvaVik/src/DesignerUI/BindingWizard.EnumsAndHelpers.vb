' Holds the binding wizard's shared enums and event-handler signatures, plus helpers for checking
' layout file names, nudging controls, spotting duplicate tree nodes, toggling the tree pane and
' remembering the last tab and mode. Duplicate detection depends on `_allFoundNodes`, which
' `FindExistingNodeInList` searches by display text. `HideTree` stores the tree's width before
' collapsing it, and `ShowTree` restores that width, falling back to `TREE_WIDTH_SHOWING` until a
' width has been saved. `SaveLastTabAndMode` writes its results to `MainForm.Instance`.
Imports GalvaVik.DesignerUI.Main

Namespace DesignerUI
Partial Friend Class BindingWizard
	Inherits System.Windows.Forms.Form

	<System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
	Friend Enum BindingMode
		DefaultMode = 0
		Basic = 1
		Advanced = 2
		SuperBasic = 3
	End Enum

	<System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
	Friend Enum StartingTab
		ControlType = 0
		Styles = 1
		Initialize = 2
		Bindings = 3
		Record = 4
		Properties = 5
		Security = 6
		Events = 7
	End Enum

	''' <summary>
	''' A handler can set `Cancel` on the `CancelEventArgs` to signal that the exit should be
	''' stopped.
	''' </summary>
	Friend Delegate Sub BinderExitingEventHandler( _
		ByVal sender As Object, ByVal e As ComponentModel.CancelEventArgs)

	Friend Delegate Sub ComponentTypeChangedEventHandler( _
		ByVal sender As Object, ByVal btna As _
		GalvaVik.DesignerUI.BinderTreeNodeArgs)

	Friend Delegate Sub EventsChangedEventHandler( _
		ByVal sender As Object, ByVal btna As _
		GalvaVik.DesignerUI.BinderTreeNodeArgs)

	Friend Delegate Sub ComponentPassthroughAttributesChangedEventHandler( _
		ByVal sender As Object, ByVal btna As _
		GalvaVik.DesignerUI.BinderTreeNodeArgs)

	Friend Delegate Sub ComponentDisplayStyleChangedEventHandler( _
		ByVal sender As Object, ByVal btna As _
		GalvaVik.DesignerUI.BinderTreeNodeArgs)

	Friend Delegate Sub NodeBoundEventHandler( _
		ByVal sender As Object, ByVal btna As _
		GalvaVik.DesignerUI.BinderTreeNodeArgs)

	Friend Delegate Sub NodeUnBoundEventHandler( _
		ByVal sender As Object, ByVal btna As _
		GalvaVik.DesignerUI.BinderTreeNodeArgs)

	''' <summary>
	''' Only `FileInfo.Name` is examined, so the directory part of the path never affects the
	''' result.
	''' </summary>
	Friend Shared Function LayoutNameIsValid(ByVal layoutFileName As String) As Boolean
		Dim aFile As New System.IO.FileInfo(layoutFileName)
		Dim layoutFileNameNoExt As String
		With aFile
			Dim shortFileName As String
			shortFileName = .Name
			' `IndexOf` returns 0 for a leading space, so only a space after the first character
			' fails this test.
			If shortFileName.IndexOf(" ") > 0 Then
				Return False
			End If
			' The stem runs up to the first dot, so "a.b.aspx" gives "a". A name with no dot is
			' rejected.
			If shortFileName.IndexOf(".") < 0 Then
				Return False
			End If
			layoutFileNameNoExt = shortFileName.Substring(0, shortFileName.IndexOf("."))
		End With

		' The stem is checked against the reserved words first, then case-insensitively against
		' four root names; for example "System.aspx" gives "system" and is rejected.
		If GalvaVik.Designer.ReservedWords.Instance.IsReserved(layoutFileNameNoExt) Then
			Return False
		End If
		Select Case BaseClasses.Utils.StringUtils.InvariantLCase(layoutFileNameNoExt)
			Case BaseClasses.Utils.StringUtils.InvariantLCase("system"), BaseClasses.Utils.StringUtils.InvariantLCase("microsoft"), BaseClasses.Utils.StringUtils.InvariantLCase("galvavik"), BaseClasses.Utils.StringUtils.InvariantLCase("baseclasses")
				Return False
		End Select
		Return True
	End Function

	''' <summary>
	''' Positive distances move the control up and left; negative distances move it down and right.
	''' </summary>
	Friend Shared Sub MoveControlUpAndLeft(ByVal ctrl As System.Windows.Forms.Control, ByVal xdist As Integer, ByVal ydist As Integer)
		ctrl.Location = New Drawing.Point(ctrl.Location.X - xdist, ctrl.Location.Y - ydist)
	End Sub

	''' <summary>
	''' A node is a duplicate only if another node with the same text was already found. A
	''' template-type node with an empty `NameParam` is never a duplicate. A node whose parent is a
	''' template is allowed when the existing node has the same tag type and sits under a
	''' differently named template. Every other match counts as a duplicate.
	''' </summary>
	Private Function IsDuplicateTag(ByVal node As BinderTreeNode) As Boolean
		Dim existing As BinderTreeNode = FindExistingNodeInList(node)
		If Not existing Is Nothing Then
			If (BaseClasses.Utils.StringUtils.InvariantUCase(node.TagType).EndsWith(BaseClasses.Utils.StringUtils.InvariantUCase("TEMPLATE"))) AndAlso (node.NameParam = "") Then
				Return False
			ElseIf BaseClasses.Utils.StringUtils.InvariantUCase(CType(node.Parent, BinderTreeNode).TagType).EndsWith(BaseClasses.Utils.StringUtils.InvariantUCase("TEMPLATE")) Then
				Dim existingTemplate As BinderTreeNode
				existingTemplate = existing.Parent
				If BaseClasses.Utils.StringUtils.InvariantUCase(existingTemplate.TagType).EndsWith(BaseClasses.Utils.StringUtils.InvariantUCase("TEMPLATE")) Then
					' For example, "Label1" under "ItemTemplate" and an existing "Label1" of the
					' same tag type under "EditTemplate" returns False.
					If (existingTemplate.Text <> node.Parent.Text) AndAlso (BaseClasses.Utils.StringUtils.InvariantUCase(existing.TagType) = BaseClasses.Utils.StringUtils.InvariantUCase(node.TagType)) Then
						Return False
					End If
					Return True

				Else
					Return True
				End If
			Else
				Return True
			End If

		Else
			Return False
		End If
	End Function

	''' <summary>
	''' The scan is linear and compares `Text` case-sensitively, returning the first match or
	''' `Nothing`.
	''' </summary>
	Private Function FindExistingNodeInList(ByVal node As BinderTreeNode) As BinderTreeNode
		Dim comp As BinderTreeNode
		For Each comp In _allFoundNodes
			If comp.Text = node.Text Then
				Return comp
			End If
		Next
		Return Nothing
	End Function

	Private Sub ShowTree()
		treeBinderMain.Visible = True
		' A width of zero or less means no width has been saved yet.
		If _currentTreeWidth > 0 Then
			treeBinderMain.Width = _currentTreeWidth
		Else
			treeBinderMain.Width = TREE_WIDTH_SHOWING
		End If
		splitBinderMain.Visible = True
	End Sub

	Private Sub HideTree()
		' The width is saved before being zeroed, so `ShowTree` can restore the user's width.
		_currentTreeWidth = treeBinderMain.Width
		treeBinderMain.Width = 0
		treeBinderMain.Visible = False
		splitBinderMain.Visible = False
	End Sub

	Private Sub SaveLastTabAndMode()
		' If the selected tab matches none of these cases, `LastBinderTab` keeps its previous
		' value, but the mode below is still saved.
		Select Case BaseClasses.Utils.StringUtils.InvariantLCase(tabctrlBinderMain.SelectedTab.Name)
			Case BaseClasses.Utils.StringUtils.InvariantLCase(tabpageStyles.Name)
				MainForm.Instance.LastBinderTab = StartingTab.Styles
			Case BaseClasses.Utils.StringUtils.InvariantLCase(tabpageBindings.Name)
				MainForm.Instance.LastBinderTab = StartingTab.Bindings
			Case BaseClasses.Utils.StringUtils.InvariantLCase(tabpageInitialize.Name)
				MainForm.Instance.LastBinderTab = StartingTab.Initialize
			Case BaseClasses.Utils.StringUtils.InvariantLCase(tabpageControlType.Name)
				MainForm.Instance.LastBinderTab = StartingTab.ControlType
			Case BaseClasses.Utils.StringUtils.InvariantLCase(tabpageSecurity.Name)
				MainForm.Instance.LastBinderTab = StartingTab.Security
			Case BaseClasses.Utils.StringUtils.InvariantLCase(tabpageProperties.Name)
				MainForm.Instance.LastBinderTab = StartingTab.Properties
		End Select

		MainForm.Instance.LastBinderMode = _bindingMode
	End Sub

	Private Enum FileType
		LayoutFile = 0
		ComponentBindingFile = 1
	End Enum

#Region "Bridge events"

	Private Sub btnVideo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnVideo.Click
		' Passes a fixed key to `HelpMenuHandler.ShowVideo`.
		HelpMenuHandler.ShowVideo("Video:FieldProperties")
	End Sub

#End Region

End Class
End Namespace
