Namespace DesignerUI
	Partial Friend Class AAAo
		Inherits System.Windows.Forms.Form

		Friend _components As System.ComponentModel.IContainer

	End Class
End Namespace
