Namespace DesignerUI
	Partial Friend Class AAAu
		Inherits System.Windows.Forms.Form

		Friend _components As System.ComponentModel.IContainer
		Friend WithEvents lblLog As Label
		Friend WithEvents lblTrace As Label
		Friend WithEvents btnAllUsers As RadioButton
		Friend WithEvents btnLocalUsers As RadioButton
		Friend WithEvents chkLog As CheckBox
		Friend WithEvents chkTrace As CheckBox
		Friend WithEvents btnOK As Button
		Friend WithEvents btnCancel As Button
		Friend WithEvents btnHelp As Button
		Friend WithEvents pnlDebug As Panel

	End Class
End Namespace
