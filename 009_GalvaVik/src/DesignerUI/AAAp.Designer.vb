Namespace DesignerUI
	Partial Friend Class AAAp
		Inherits System.Windows.Forms.UserControl

#Region "Protected Member Variables"

		Friend _components As System.ComponentModel.IContainer
		Friend WithEvents pnlApplicationWorkArea As System.Windows.Forms.Panel

#End Region

	End Class
End Namespace
