' Opens a web page in the user's browser when either of two exact link texts in the about box's
' text control is clicked; any other link text does nothing.
Namespace DesignerUI
Friend Class AboutDialog
    Private Sub LinkTextBoxControl_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkClickedEventArgs) Handles LinkTextBoxControl.LinkClicked
        If e.LinkText.Equals("product features chart") Then
            WebBrowserUtils.Browse("http://www.vendor.example/products/Features.Application.aspx")
        ElseIf e.LinkText.Equals("Purchase") Then
            WebBrowserUtils.Browse("http://www.vendor.example/buy")
        End If
    End Sub
End Class
End Namespace
