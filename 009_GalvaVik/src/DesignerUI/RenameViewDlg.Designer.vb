Namespace DesignerUI
Partial Class RenameViewDlg
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Friend components As System.ComponentModel.IContainer

    Friend WithEvents lblOldName As System.Windows.Forms.Label
    Friend WithEvents lblOldNameValue As System.Windows.Forms.Label
    Friend WithEvents lblNewName As System.Windows.Forms.Label
    Friend WithEvents txtNewNameValue As System.Windows.Forms.TextBox
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents lblWarning As System.Windows.Forms.Label
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents lblInfo As System.Windows.Forms.Label
End Class
End Namespace
