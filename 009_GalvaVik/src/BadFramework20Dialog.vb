Imports System.Windows.Forms

Friend Class BadFramework20Dialog
    Inherits System.Windows.Forms.Form

    Friend Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Private Sub lnkMsg_LinkClicked(ByVal sender As System.Object, _
        ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) _
        Handles lnkMsg.LinkClicked
        ' The label text itself is the address opened, so editing the text changes the target.
        GalvaVik.DesignerUI.WebBrowserUtils.Browse(lnkMsg.Text)
        Me.Close()
    End Sub
End Class 'BadFramework20Dialog
