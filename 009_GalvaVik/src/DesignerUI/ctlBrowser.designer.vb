Option Explicit On
Option Strict On

Namespace DesignerUI

Partial Class ctlBrowser
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents _webBrowser As System.Windows.Forms.WebBrowser

    ' Required by the Windows Form Designer
    Friend components As System.ComponentModel.IContainer

    Friend WithEvents pnlContents As System.Windows.Forms.Panel
    Friend WithEvents pnlHeader As System.Windows.Forms.Panel
    Friend WithEvents tbxFocus As System.Windows.Forms.TextBox

End Class

End Namespace
