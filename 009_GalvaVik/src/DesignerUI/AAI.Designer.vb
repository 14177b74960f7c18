Namespace DesignerUI
	Partial Friend Class AAI
		Inherits Ak

		Friend components As System.ComponentModel.IContainer
		Friend WithEvents lblPaginationType As System.Windows.Forms.Label
		Friend WithEvents gbxProperties As AAAAAAT
		Friend WithEvents lblPaginationButton As System.Windows.Forms.Label
		Friend WithEvents cmbPaginationType As System.Windows.Forms.ComboBox
		Friend WithEvents cmbPaginationButton As System.Windows.Forms.ComboBox
		Friend WithEvents lblPageSizeInstuctions As System.Windows.Forms.Label

	End Class
End Namespace
