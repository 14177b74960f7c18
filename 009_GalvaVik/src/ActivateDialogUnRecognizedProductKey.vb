' Partial form class that exposes its link label through a property and, when a link in it is
' clicked, reads that link's attached data to pick one of three help-menu actions.
Imports BaseClasses.Utils
Imports GalvaVik.DesignerUI

Partial Friend Class ActivateDialogUnRecognizedProductKey
    Friend Property linkLabel() As System.Windows.Forms.LinkLabel
        Get
            Return linkLBL
        End Get
        Set(ByVal Value As System.Windows.Forms.LinkLabel)
            linkLBL = Value
        End Set
    End Property

    Friend Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub linkLBL_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles linkLBL.LinkClicked
        Dim linkData As String = ""

        linkData = CStr(e.Link.LinkData)
        If Not IsNothing(linkData) Then
            If linkData <> "" Then
                ' Matching ignores case and looks anywhere in the text. BUY wins over ACCOUNT when
                ' both appear, so "Account_Buy" opens Buy, while "myaccount" matches only the
                ' ACCOUNT test.
                If StringUtils.InvariantUCase(linkData).IndexOf(StringUtils.InvariantUCase("BUY")) >= 0 Then
                    HelpMenuHandler.Buy()
                ElseIf StringUtils.InvariantUCase(linkData).IndexOf(StringUtils.InvariantUCase("ACCOUNT")) >= 0 Then
                    HelpMenuHandler.MyAccount()
                Else
                    ' Every non-empty value that contains neither word lands here; Nothing or an
                    ' empty string skips all three actions.
                    HelpMenuHandler.TechnicalSupport()
                End If
            End If
        End If
    End Sub

End Class
