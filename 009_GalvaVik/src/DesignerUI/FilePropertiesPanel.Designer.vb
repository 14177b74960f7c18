Namespace DesignerUI
Partial Class FilePropertiesPanel
    Inherits System.Windows.Forms.UserControl

    Friend components As System.ComponentModel.IContainer
    Friend WithEvents pnlFileProperties As System.Windows.Forms.Panel
    Friend WithEvents lblCreatedDate As System.Windows.Forms.Label
    Friend WithEvents lblModifiedDate As System.Windows.Forms.Label
    Friend WithEvents tbxCreatedDate As System.Windows.Forms.TextBox
    Friend WithEvents tbxModifiedDate As System.Windows.Forms.TextBox
    Friend WithEvents lblType As System.Windows.Forms.Label
    Friend WithEvents lblFile As System.Windows.Forms.Label
    Friend WithEvents tbxType As System.Windows.Forms.TextBox
    Friend WithEvents tbxFile As System.Windows.Forms.TextBox

End Class
End Namespace
