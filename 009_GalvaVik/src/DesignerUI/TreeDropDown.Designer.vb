Namespace DesignerUI
Partial Class TreeDropDown
    Inherits System.Windows.Forms.UserControl

    Friend components As System.ComponentModel.IContainer
    Friend WithEvents tbxSelectedItem As System.Windows.Forms.TextBox
    Friend WithEvents btnDropDown As System.Windows.Forms.Button
    Friend WithEvents trvCurrentTree As System.Windows.Forms.TreeView

End Class
End Namespace
