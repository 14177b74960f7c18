Namespace DesignerUI
	Partial Friend Class AAAv
		Inherits System.Windows.Forms.UserControl

		Friend components As System.ComponentModel.IContainer
		Friend WithEvents tabctrlTabs As Crownwood.DotNetMagic.Controls.TabControl
		Friend WithEvents tabpageStartPage As Crownwood.DotNetMagic.Controls.TabPage
		Friend WithEvents tabPageDesignAndPreview As Crownwood.DotNetMagic.Controls.TabPage
		Friend WithEvents tabPageCodeTelescope As Crownwood.DotNetMagic.Controls.TabPage
		Friend WithEvents imglistTabImages As System.Windows.Forms.ImageList
		Friend WithEvents usrWorkArea As AAAp
		Friend WithEvents tabPageClassPage As Crownwood.DotNetMagic.Controls.TabPage
		Friend WithEvents tabPageClassControl As Crownwood.DotNetMagic.Controls.TabPage

	End Class
End Namespace
