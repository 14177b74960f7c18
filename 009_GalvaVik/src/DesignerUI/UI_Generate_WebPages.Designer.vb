Namespace DesignerUI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UI_Generate_WebPages
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents noDataSourceLbl As System.Windows.Forms.Label
    Protected WithEvents _TabPage As Crownwood.DotNetMagic.Controls.TabPage
    Friend WithEvents noDataSourcePnl As System.Windows.Forms.Panel
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip

    'Required by the Windows Form Designer
    Friend WithEvents pnlContent As System.Windows.Forms.Panel
    Friend components As System.ComponentModel.IContainer
    Friend WithEvents treeViewForAlp As System.Windows.Forms.TreeView
    Friend WithEvents proformaPnl As System.Windows.Forms.Panel
    Friend WithEvents proformaLbl As System.Windows.Forms.LinkLabel
    Friend WithEvents treeViewForCat As System.Windows.Forms.TreeView
    Friend WithEvents btnAlp As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnCat As System.Windows.Forms.ToolStripButton
End Class
End Namespace
