Namespace DesignerUI

    Partial Friend Class RoleProviderDialog
        Inherits System.Windows.Forms.Form

        Friend WithEvents tbxName As System.Windows.Forms.TextBox
        Friend WithEvents lblConnectionStringName As System.Windows.Forms.Label
        Friend WithEvents cbxApplicationName As System.Windows.Forms.ComboBox
        Friend WithEvents btnCancel As System.Windows.Forms.Button
        Friend WithEvents btnOK As System.Windows.Forms.Button
        Friend WithEvents cbxConnectionStringName As System.Windows.Forms.ComboBox
        Friend WithEvents lblApplicationName As System.Windows.Forms.Label
        Friend WithEvents roleInfoTipApplicationName As AAAAAAW
        Friend WithEvents roleInfoTipConnectionStringName As AAAAAAW
        Friend WithEvents lblRoleProvider As System.Windows.Forms.Label
        Friend WithEvents tbxRoleProvider As System.Windows.Forms.TextBox
        Friend components As System.ComponentModel.IContainer
        Friend WithEvents lblAddName As System.Windows.Forms.Label

    End Class

End Namespace
