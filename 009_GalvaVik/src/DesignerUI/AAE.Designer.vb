Namespace DesignerUI
	Partial Friend Class AAE
		Inherits Ak

		Friend components As System.ComponentModel.IContainer
		Friend WithEvents ImageUILIne As AAAAAAT
		Friend WithEvents txtImageUrl As TextBox
		Friend WithEvents lblImageUrl As Label
		Friend WithEvents lblImageInstructions As Label

	End Class
End Namespace
