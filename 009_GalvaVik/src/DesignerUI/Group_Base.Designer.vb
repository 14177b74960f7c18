Namespace DesignerUI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Group_Base
    Inherits System.Windows.Forms.UserControl

    Protected WithEvents _TabPage As Crownwood.DotNetMagic.Controls.TabPage
    Friend WithEvents pnlContent As System.Windows.Forms.Panel

    'Required by the Windows Form Designer
    Friend components As System.ComponentModel.IContainer
End Class
End Namespace
