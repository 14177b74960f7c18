' A form whose link label sends each click to a help-menu action chosen by the link's data. Data
' containing "BUY" goes to Buy, data containing "ACCOUNT" goes to MyAccount, and any other
' non-empty data goes to TechnicalSupport.
Imports GalvaVik.DesignerUI

Friend Class ActivateDialogBigExceptionMessage
    Inherits System.Windows.Forms.Form

    Friend Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Friend Property linkLabel() As System.Windows.Forms.LinkLabel
        Get
            Return Me.linkLBL
        End Get
        Set(ByVal Value As System.Windows.Forms.LinkLabel)
            Me.linkLBL = Value
        End Set
    End Property

    Private Sub linkLBL_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles linkLBL.LinkClicked

        Dim textData As String = ""

        textData = CType(e.Link.LinkData, String)


        ' Missing or empty link data does nothing. Matching ignores case because both sides are
        ' upper-cased invariantly, and BUY is tested first, so data containing both words goes to
        ' Buy.
        If Not (IsNothing(textData)) AndAlso (textData <> "") Then

            If BaseClasses.Utils.StringUtils.InvariantUCase(textData).IndexOf(BaseClasses.Utils.StringUtils.InvariantUCase("BUY")) >= 0 Then
                HelpMenuHandler.Buy()
            ElseIf BaseClasses.Utils.StringUtils.InvariantUCase(textData).IndexOf(BaseClasses.Utils.StringUtils.InvariantUCase("ACCOUNT")) >= 0 Then
                HelpMenuHandler.MyAccount()
            Else
                HelpMenuHandler.TechnicalSupport()
            End If

        End If

    End Sub

End Class
