Namespace DesignerUI
	Partial Friend Class AAC
		Inherits System.Windows.Forms.Form

		Friend WithEvents cbCmpDFKA As System.Windows.Forms.CheckBox
		Friend WithEvents cbIgnoreBlankStr As System.Windows.Forms.CheckBox
		Friend WithEvents InfoTip1 As AAAAAAW
		Friend components As System.ComponentModel.IContainer

		Friend WithEvents lblTableViewQueryLabel As System.Windows.Forms.Label
		Friend WithEvents lblOperator As System.Windows.Forms.Label
		Friend WithEvents cmbOperator As System.Windows.Forms.ComboBox

		Friend WithEvents Panel1 As System.Windows.Forms.Panel
		Friend WithEvents rbtnTableField As System.Windows.Forms.RadioButton
		Friend WithEvents rbtnFormula As System.Windows.Forms.RadioButton
		Friend WithEvents txtFormula As System.Windows.Forms.TextBox

		Friend WithEvents btnOK As System.Windows.Forms.Button
		Friend WithEvents btnCancel As System.Windows.Forms.Button

		Friend WithEvents btnHelp As System.Windows.Forms.Button

		Friend WithEvents dbTblFieldGrpLHS As Global.AF
		Friend WithEvents dbTblFieldGrpRHS As Global.AF

		Friend WithEvents btnVideo As System.Windows.Forms.Button
		Friend WithEvents lblHelpLink As System.Windows.Forms.LinkLabel

	End Class
End Namespace
