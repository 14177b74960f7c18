Option Explicit On
Option Strict On

Namespace DesignerUI
Partial Class dlgRelatedPages
    Inherits System.Windows.Forms.Form

    ' Required by the Windows Form Designer
    Friend components As System.ComponentModel.IContainer
    Friend WithEvents btnCopy As System.Windows.Forms.Button
    Friend WithEvents infoTB As System.Windows.Forms.TextBox
    Friend WithEvents btnOK As System.Windows.Forms.Button
End Class
End Namespace
