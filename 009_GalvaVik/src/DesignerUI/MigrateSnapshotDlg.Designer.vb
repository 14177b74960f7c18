Namespace DesignerUI
Partial Class MigrateSnapshotDlg
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Friend components As System.ComponentModel.IContainer

    Friend WithEvents pbxSnapshot As System.Windows.Forms.PictureBox
    Friend WithEvents pbxCyraRio As System.Windows.Forms.PictureBox
    Friend WithEvents lblGetStarted As System.Windows.Forms.Label
    Friend WithEvents btnOK As Genghis.Windows.Forms.ThemedButton
    Friend WithEvents btnCancel As Genghis.Windows.Forms.ThemedButton
    Friend WithEvents lblWelcome As System.Windows.Forms.Label
    Friend WithEvents lblBelneRo As System.Windows.Forms.Label
    Friend WithEvents lblTitle As System.Windows.Forms.Label

End Class
End Namespace
