Imports System.Windows.Forms

Namespace DesignerUI
Friend Class OverwriteLayoutDlg
    Inherits System.Windows.Forms.Form

    Friend Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Me.ActiveControl = btnYes
        ' Hides the title-bar buttons. The dialog closes through Yes, No or Esc.
        ControlBox = False
    End Sub

End Class
End Namespace
