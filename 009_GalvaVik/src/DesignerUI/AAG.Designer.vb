Namespace DesignerUI
	Partial Friend Class AAG
		Inherits Ak

#Region "member variables and properties"
		Friend components As System.ComponentModel.IContainer
		Friend WithEvents lblTextBoxLabel As Label
		Friend WithEvents txtTextBox As TextBox
		Friend WithEvents gbxUI As AAAAAAT
#End Region

	End Class
End Namespace
