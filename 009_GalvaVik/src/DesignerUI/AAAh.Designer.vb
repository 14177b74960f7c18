Namespace DesignerUI
	Partial Friend Class AAAh
		Inherits System.Windows.Forms.UserControl

		Friend _components As System.ComponentModel.IContainer

		Friend WithEvents pnlContents As Panel
		Friend WithEvents pnlHeader As Panel
		Friend WithEvents tbxFocus As TextBox
		Friend WithEvents ctxMenuPreview As ContextMenuStrip

	End Class
End Namespace
