' Provides a TreeView that refuses selection changes while a key is held and reports each accepted
' selection to the shared BindingWizard instance. It also shows the tag text of invalid nodes as a
' tooltip under the mouse. KeyDown and KeyPress raise a flag, KeyUp clears it, and OnBeforeSelect
' consults it.
Namespace DesignerUI

	Friend Class BinderTreeView

		Inherits TreeView
		Private _tipNode As BinderTreeNode = Nothing
		Private _supressAfterSelectProcessing As Boolean
		Private userPressKeyBefore As Boolean = False

		''' <summary>
		''' A one-shot switch: when True, the next AfterSelect skips ShowBinderTag and resets it to
		''' False.
		''' </summary>
		Friend Property SuppressAfterSelectProcessing As Boolean
			Get
				Return Me._supressAfterSelectProcessing
			End Get
			Set(value As Boolean)
				Me._supressAfterSelectProcessing = value
			End Set
		End Property

		Friend Sub New()
			Me.HideSelection = False
			Me.SuppressAfterSelectProcessing = False
		End Sub

		''' <summary>
		''' Because the base method is not called, KeyDown handlers attached to this control are not
		''' raised.
		''' </summary>
		Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
			Me.userPressKeyBefore = True
		End Sub

		Protected Overrides Sub OnKeyPress(e As KeyPressEventArgs)
			Me.userPressKeyBefore = True
		End Sub

		Protected Overrides Sub OnKeyUp(e As KeyEventArgs)
			MyBase.OnKeyUp(e)
			Me.userPressKeyBefore = False
		End Sub

		Protected Overrides Sub OnBeforeSelect(e As TreeViewCancelEventArgs)
			MyBase.OnBeforeSelect(e)
			' While a key is being pressed, selection changes are cancelled, so keyboard input does not
			' move the selection.
			If Me.userPressKeyBefore Then
				e.Cancel = True
			End If
		End Sub

		Private Sub BinderTreeView_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles MyBase.AfterSelect
			Dim binderWizard As BindingWizard = BindingWizard.Instance
			If Not Me.SuppressAfterSelectProcessing Then
				' SelectedNode must be a BinderTreeNode, otherwise CType throws
				' InvalidCastException.
				binderWizard.ShowBinderTag(CType(Me.SelectedNode, BinderTreeNode))
			Else
				Me.SuppressAfterSelectProcessing = False
			End If
		End Sub

		Private Sub BinderTreeView_MouseMove(sender As Object, e As MouseEventArgs) Handles MyBase.MouseMove
			Dim treeNode As BinderTreeNode = CType(Me.GetNodeAt(e.X, e.Y), BinderTreeNode)
			' Only invalid nodes get a tooltip. Empty space or a valid node clears it.
			If treeNode Is Nothing OrElse treeNode.IsValid Then
				BindingWizard.Instance.ToolTip1.SetToolTip(Me, "")
				Me._tipNode = Nothing
			ElseIf treeNode.TagText <> BindingWizard.Instance.ToolTip1.GetToolTip(Me) Then
				' we don't want the ToolTip to flicker
				BindingWizard.Instance.ToolTip1.SetToolTip(Me, treeNode.TagText)
				Me._tipNode = treeNode
			End If
		End Sub
	End Class

End Namespace
