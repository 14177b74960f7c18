Namespace DesignerUI
	Partial Friend Class AAM
		Inherits Ak

#Region "member variables and properties"

		Friend components As System.ComponentModel.IContainer
		Friend WithEvents lblSelectionLabel As System.Windows.Forms.Label

#End Region

	End Class
End Namespace
