Namespace DesignerUI
Partial Class FormulaTabInPagesTab
	Inherits FormulaTab
	
	Friend WithEvents treeView As System.Windows.Forms.TreeView
	Friend WithEvents proformaPnl As System.Windows.Forms.Panel
	Friend WithEvents proformaLbl As System.Windows.Forms.LinkLabel
    Friend WithEvents noSelectionPnl As System.Windows.Forms.Panel
    Friend WithEvents noSelectionLbl As System.Windows.Forms.Label
End Class
End Namespace
