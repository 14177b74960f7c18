''' <summary>
''' Dialog form that shows a message, up to two optional hyperlinks, and buttons chosen by a
''' MessageBoxButtons value. The constructor fills the designer-created controls, hides any link
''' whose label or URL is missing, and maps the button choice onto btn1 and btn2. Clicking a link
''' opens its URL through the browser helper and closes the dialog.
''' </summary>
Friend Class HttpLinkMessage

    Friend Sub New(ByVal buttons As MessageBoxButtons, ByVal title As String, ByVal msg As String, ByVal linkLabel As String, ByVal link As String, Optional ByVal linkLabel2 As String = Nothing, Optional ByVal link2 As String = Nothing)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        If msg IsNot Nothing Then
            Me.lblMessage.Text = msg
        End If

        ' A link is shown only when both its label and URL are given; otherwise it is hidden and
        ' its stored URL stays empty.
        If link IsNot Nothing AndAlso linkLabel IsNot Nothing Then
            lnkInstall.Text = linkLabel
            _link = link
        Else
            lnkInstall.Visible = False
        End If

        If link2 IsNot Nothing AndAlso linkLabel2 IsNot Nothing Then
            lnkInstall2.Text = linkLabel2
            _link2 = link2
        Else
            lnkInstall2.Visible = False
        End If

        Me.Text = title
        SetupButtons(buttons)

        lblMessage.Width = Me.Width - 10
    End Sub

    ''' <summary>
    ''' Buttons values other than OK and YesNo leave the designer's default buttons unchanged.
    ''' </summary>
    Public Sub SetupButtons(ByVal buttons As MessageBoxButtons)
        Select Case buttons
            Case MessageBoxButtons.OKCancel
                'already set up by default
            Case MessageBoxButtons.OK
                btn2.Visible = False
                btn2.Enabled = False
            Case MessageBoxButtons.YesNo
                btn1.Text = "Yes"
                btn2.Text = "No"
        End Select
    End Sub

    Dim _link As String = ""
    Dim _link2 As String = ""

    ''' <summary>
    ''' Opening a link also closes the dialog with Cancel, whichever buttons are shown.
    ''' </summary>
    Private Sub lnkInstall_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkInstall.LinkClicked
        GalvaVik.DesignerUI.WebBrowserUtils.Browse(_link)
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()

    End Sub
    Private Sub lnkInstall2_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkInstall2.LinkClicked
        GalvaVik.DesignerUI.WebBrowserUtils.Browse(_link2)
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
End Class
