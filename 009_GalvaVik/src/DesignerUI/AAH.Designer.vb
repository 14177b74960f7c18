Namespace DesignerUI
	Partial Friend Class AAH
		Inherits Control

#Region "Properties"
		Friend components As System.ComponentModel.IContainer

		Friend WithEvents lblNotBindableText As Label

#End Region

	End Class
End Namespace
