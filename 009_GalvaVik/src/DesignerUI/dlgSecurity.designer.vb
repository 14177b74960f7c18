Option Explicit On
Option Strict On
Namespace DesignerUI
Partial Class dlgSecurity
    Inherits System.Windows.Forms.Form

    ' Required by the Windows Form Designer
    Friend components As System.ComponentModel.IContainer

    Friend WithEvents lblStartPage As System.Windows.Forms.Label
    Friend WithEvents lblErrorPage As System.Windows.Forms.Label
    Friend WithEvents lblForbiddenPage As System.Windows.Forms.Label
    Friend WithEvents lblSignInPage As System.Windows.Forms.Label
    Friend WithEvents lblSignOutPage As System.Windows.Forms.Label
    Friend WithEvents lblInstructions As System.Windows.Forms.Label
    Friend WithEvents cmbStartPage As System.Windows.Forms.ComboBox
    Friend WithEvents cmbErrorPage As System.Windows.Forms.ComboBox
    Friend WithEvents cmbForbiddenPage As System.Windows.Forms.ComboBox
    Friend WithEvents cmbSignInPage As System.Windows.Forms.ComboBox
    Friend WithEvents cmbSignOutPage As System.Windows.Forms.ComboBox
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnHelp As System.Windows.Forms.Button
    Friend WithEvents errProvider As System.Windows.Forms.ErrorProvider
End Class
End Namespace
