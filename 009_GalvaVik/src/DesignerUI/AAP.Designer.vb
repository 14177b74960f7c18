Namespace DesignerUI
	Partial Friend Class AAP
		Inherits Ak

		Friend WithEvents tblDBGrp As Global.AL
		Friend WithEvents cmbQueryPanelTableSelector As ComboBox
		Friend components As System.ComponentModel.IContainer
		Friend WithEvents lblNoLinkedTables As Label
		Friend WithEvents pnlTableStat As Panel
		Friend WithEvents pnlRBs As Panel
		Friend WithEvents rbtnSum As RadioButton
		Friend WithEvents rbtnCount As RadioButton
		Friend WithEvents lblStatType As Label
		Friend WithEvents cmbField As ComboBox

		Friend WithEvents lblField As Label
		Friend WithEvents gbxDisplay As AAAAAAT

	End Class
End Namespace
