Namespace DesignerUI
	Partial Friend Class AAD
		Inherits Ak

#Region "member variables and properties"
		Friend components As System.ComponentModel.IContainer
		Friend WithEvents lblTargetWindow As Label
		Friend WithEvents lblRedirectURL As Label
		Friend WithEvents lblText As Label
		Friend WithEvents txtTargetWindow As TextBox
		Friend WithEvents txtRedirectURL As TextBox
		Friend WithEvents txtText As TextBox
		Friend WithEvents gbxUI As AAAAAAT
#End Region

	End Class
End Namespace
