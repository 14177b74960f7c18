Namespace DesignerUI
	Partial Friend Class AAN
		Inherits Ak

		Friend WithEvents pnlFileInfo As System.Windows.Forms.Panel
		Friend components As System.ComponentModel.IContainer

		Friend WithEvents lblSafePath As System.Windows.Forms.Label 'label shows safe path
		Friend WithEvents lblGenPath As System.Windows.Forms.Label
		Friend WithEvents lblGenFilePath As System.Windows.Forms.Label
		Friend WithEvents lblCBFPath As System.Windows.Forms.Label
		Friend WithEvents lblGenFileName As System.Windows.Forms.Label 'label shows generated file name
		Friend WithEvents lblCBFLabel As System.Windows.Forms.Label 'label shows components buildfile information 
		Friend WithEvents gbxFileInfo As AAAAAAT
		Friend WithEvents ttpType As AAAAAAW
		Friend WithEvents gbxCompDef As AAAAAAT
		Friend WithEvents pnlComponentType As System.Windows.Forms.Panel
		Friend WithEvents rbtnButtonPanel As RadioButton
		Friend WithEvents rbtnFooterPanel As RadioButton
		Friend WithEvents rbtnHeaderPanel As RadioButton
		Friend WithEvents rbtnMenuPanel As RadioButton
		Friend WithEvents rbtnPaginationPanel As RadioButton
		Friend WithEvents rbtnRageFilterPanel As RadioButton
		Friend WithEvents rbtnSearchPanel As RadioButton
		Friend WithEvents rbtnTablePanel As RadioButton
		Friend WithEvents rbtnUserControl As RadioButton
		Friend WithEvents rbtnPage As RadioButton

	End Class
End Namespace
