Option Explicit On
Option Strict On

Namespace DesignerUI
Partial Class dlgPagesSecurity
    Inherits System.Windows.Forms.Form

    ' Required by the Windows Form Designer
    Friend components As System.ComponentModel.IContainer

    Friend WithEvents lblMessage As System.Windows.Forms.Label
    Friend WithEvents pbProgressBar As System.Windows.Forms.ProgressBar
End Class
End Namespace
