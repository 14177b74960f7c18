Namespace Designer
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CodeCustomizationControl
    Inherits System.Windows.Forms.UserControl

    Friend components As System.ComponentModel.IContainer

    Friend WithEvents proformaPnl As System.Windows.Forms.Panel
    Friend WithEvents proformaLbl As System.Windows.Forms.LinkLabel
    Friend WithEvents noSelectionPnl As System.Windows.Forms.Panel
    Friend WithEvents noSelectionLbl As System.Windows.Forms.Label
    Friend WithEvents tpgCodeEditorTab As Crownwood.DotNetMagic.Controls.TabPage
    Friend WithEvents toolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents btnReset As System.Windows.Forms.ToolStripButton
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents codeEditor As ActiproSoftware.SyntaxEditor.SyntaxEditor
    Friend WithEvents btnCode As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnLaunchDocs As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnExpandCollapse As System.Windows.Forms.ToolStripButton
    Friend WithEvents lblDescription As System.Windows.Forms.ToolStripLabel
    Friend WithEvents btnDoc As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents splitter As System.Windows.Forms.Splitter
    Friend WithEvents brwDocWindow As System.Windows.Forms.WebBrowser
    Friend WithEvents lblUnbuiltApp As System.Windows.Forms.Label
    Friend WithEvents lnklblBuildNow As System.Windows.Forms.LinkLabel
    Friend WithEvents methodTree As Crownwood.DotNetMagic.Controls.TreeControl
End Class
End Namespace
