Namespace DesignerUI
Partial Class AboutDlg
    Inherits System.Windows.Forms.Form

    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents lblProduct As System.Windows.Forms.Label
    Friend WithEvents lblVersion As System.Windows.Forms.Label
    Friend WithEvents lblCompany As System.Windows.Forms.Label
    Friend WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents lblCopyright As System.Windows.Forms.Label
    Friend WithEvents lblTrademark As System.Windows.Forms.Label
    Friend WithEvents tbxProduct As System.Windows.Forms.TextBox
    Friend WithEvents tbxVersion As System.Windows.Forms.TextBox
    Friend WithEvents tbxCompany As System.Windows.Forms.TextBox
    Friend WithEvents tbxDescription As System.Windows.Forms.TextBox
    Friend WithEvents tbxCopyright As System.Windows.Forms.TextBox
    Friend WithEvents tbxTrademark As System.Windows.Forms.TextBox

    'Required by the Windows Form Designer
    Friend components As System.ComponentModel.IContainer

    Friend WithEvents lblInstructions As System.Windows.Forms.Label
    Friend WithEvents infoTipVersion As GalvaVik.DesignerUI.IRToolTip
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnHelp As System.Windows.Forms.Button
    Friend WithEvents lblTitle As System.Windows.Forms.Label
End Class
End Namespace
