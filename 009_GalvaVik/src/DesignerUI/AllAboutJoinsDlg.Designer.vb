Namespace DesignerUI
Partial Class AllAboutJoinsDlg
	Inherits System.Windows.Forms.Form


	'Required by the Windows Form Designer
	Friend components As System.ComponentModel.IContainer

	'***************************************************
	'*** Join Case
	'***************************************************
	Friend WithEvents pnlJoins As Global.System.Windows.Forms.Panel
	Friend WithEvents pnlGraph As Global.System.Windows.Forms.Panel
	Friend WithEvents pnl1Table As System.Windows.Forms.Panel
	Friend WithEvents pnl2Table As System.Windows.Forms.Panel
	Friend WithEvents pnl4Table As System.Windows.Forms.Panel
	Friend WithEvents pnl3Table As System.Windows.Forms.Panel
	Friend WithEvents btnChange As System.Windows.Forms.Button
	Friend WithEvents lblPnl4 As System.Windows.Forms.Label
	Friend WithEvents lblPnl3 As System.Windows.Forms.Label
	Friend WithEvents lblPnl2 As System.Windows.Forms.Label
	Friend WithEvents lblPnl1 As System.Windows.Forms.Label
	Friend WithEvents btnMore As System.Windows.Forms.Button
	Friend WithEvents lblMainMessage As System.Windows.Forms.Label
	Friend WithEvents btnCancel As System.Windows.Forms.Button
	Friend WithEvents btnOK As System.Windows.Forms.Button
	Friend WithEvents pnlTables As System.Windows.Forms.Panel
End Class
End Namespace
