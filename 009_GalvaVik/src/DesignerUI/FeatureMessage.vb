' Dialog that shows a notice in a rich text box, followed by a purchase link and an upgrade line,
' and opens a web page when a recognised link is clicked.
Namespace DesignerUI
Friend Class FeatureMessage

    Friend Sub New(ByVal message As String, Optional ByVal isMessageFeatureMessage As Boolean = True)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        RichTextBox1.SelectedText = "   " + vbCrLf
        ' With the flag set, message is a feature name wrapped in an unavailability sentence;
        ' otherwise it is shown as given.
        If isMessageFeatureMessage Then
            RichTextBox1.SelectedText = "  The " + message + " feature is not available in this GalvaVik Designer product edition."
        Else
            RichTextBox1.SelectedText = "  " + message
        End If
        RichTextBox1.SelectedText = vbCrLf
        RichTextBox1.SelectedText = vbCrLf
        RichTextBox1.SelectedText = "         - "
        ' This link text must equal the string tested in the click handler, or clicking it opens
        ' nothing.
        RichTextBox1.InsertLink("Purchase")
        RichTextBox1.SelectedText = " the appropriate product edition online and receive a Product Key immediately by email."
        RichTextBox1.SelectedText = vbCrLf
        RichTextBox1.SelectedText = "         - To upgrade, contact GalvaVik at sales@galvavik.com."

    End Sub

    ''' <summary>
    ''' Dispatches on the exact, case-sensitive link text; any other text is ignored.
    ''' </summary>
    Private Sub RichTextBox1_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkClickedEventArgs) Handles RichTextBox1.LinkClicked
        If e.LinkText.Equals("product features chart") Then
            WebBrowserUtils.Browse("http://www.galvavik.com/products/New-Features-V90.aspx")
        ElseIf e.LinkText.Equals("Purchase") Then
            WebBrowserUtils.Browse("http://www.galvavik.com/buy")
        End If
    End Sub
End Class
End Namespace
