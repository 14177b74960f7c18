Option Explicit On
Option Strict On
Namespace DesignerUI
Partial Class dlgWebServices
    Inherits System.Windows.Forms.Form

    ' Required by the Windows Form Designer
    Friend components As System.ComponentModel.IContainer
    Friend WithEvents lblInstructions As System.Windows.Forms.Label
    Friend WithEvents lblInstructions2 As System.Windows.Forms.Label
    Friend WithEvents cbxUninstall As System.Windows.Forms.CheckBox
    Friend WithEvents cbxInstall As System.Windows.Forms.CheckBox
    Friend WithEvents cbxScripts As System.Windows.Forms.CheckBox
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnHelp As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
End Class
End Namespace
