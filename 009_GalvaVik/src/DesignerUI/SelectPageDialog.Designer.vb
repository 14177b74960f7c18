Namespace DesignerUI

	Partial Class SelectPageDialog
		Inherits System.Windows.Forms.Form

		'Required by the Windows Form Designer
		Friend components As System.ComponentModel.IContainer

	End Class

End Namespace
