Namespace DesignerUI
Partial Class PagePreviewPanel
    Inherits System.Windows.Forms.UserControl

    Friend components As System.ComponentModel.IContainer
    Friend WithEvents pnlContents As System.Windows.Forms.Panel
    Friend WithEvents pnlHeader As System.Windows.Forms.Panel
    Friend WithEvents tbxFocus As System.Windows.Forms.TextBox

End Class
End Namespace
