Namespace DesignerUI
	Partial Friend Class AAL
		Inherits Ak

#Region "member variables and properties"

		Friend components As System.ComponentModel.IContainer
		Friend WithEvents gbxUI As AAAAAAT
		Friend WithEvents lblTextBoxColumns As Label
		Friend WithEvents txtTextBoxColumns As Global.AG

#End Region

	End Class
End Namespace
