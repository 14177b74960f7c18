Namespace DesignerUI

    Partial Friend Class FolderPropertiesControl
        Inherits System.Windows.Forms.UserControl

        Friend components As System.ComponentModel.IContainer
        Friend WithEvents pnlFolderProperties As System.Windows.Forms.Panel
        Friend WithEvents lblDirectory As System.Windows.Forms.Label
        Friend WithEvents lblCreatedDate As System.Windows.Forms.Label
        Friend WithEvents lblModifiedDate As System.Windows.Forms.Label
        Friend WithEvents tbxDirectory As System.Windows.Forms.TextBox
        Friend WithEvents tbxCreatedDate As System.Windows.Forms.TextBox
        Friend WithEvents tbxModifiedDate As System.Windows.Forms.TextBox

    End Class

End Namespace
