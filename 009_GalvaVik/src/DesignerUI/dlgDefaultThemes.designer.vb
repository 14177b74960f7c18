Option Explicit On
Option Strict On
Namespace DesignerUI
Partial Class dlgDefaultThemes
    Inherits System.Windows.Forms.Form

    ' Required by the Windows Form Designer
    Friend components As System.ComponentModel.IContainer
End Class
End Namespace
