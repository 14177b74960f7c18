Namespace DesignerUI
	Partial Friend Class AAJ
		Inherits Ak

#Region "member variables and properties"

		Friend WithEvents gbxTableProperties As AAAAAAT
		Friend WithEvents lblHideUntilSearched As Label
		Friend WithEvents cbxHideUntilSearched As CheckBox
		Friend components As System.ComponentModel.IContainer

#End Region

	End Class
End Namespace
