Namespace DesignerUI
Partial Class BackupDlg
	Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Friend components As System.ComponentModel.IContainer

    Friend WithEvents lblMsg1 As System.Windows.Forms.Label
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents bntCancel As System.Windows.Forms.Button
    Friend WithEvents btnHelp As System.Windows.Forms.Button
    Friend WithEvents lblMsg2 As System.Windows.Forms.Label
    Friend WithEvents lblBackup As System.Windows.Forms.Label
    Friend WithEvents cbxCreateBackup As System.Windows.Forms.CheckBox
    Friend WithEvents tbxBackupDirectory As System.Windows.Forms.TextBox
    Friend WithEvents btnBrowse As System.Windows.Forms.Button
    Friend WithEvents lblClickHelp As System.Windows.Forms.Label
    Friend WithEvents imgWarning1 As System.Windows.Forms.PictureBox
    Friend WithEvents imgWarning2 As System.Windows.Forms.PictureBox
    Friend WithEvents lblWarnNoOpenFiles As System.Windows.Forms.Label
    Friend WithEvents pnlBackup As System.Windows.Forms.Panel
    Friend WithEvents lblTitle As System.Windows.Forms.Label
End Class
End Namespace
