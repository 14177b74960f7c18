' Modal startup dialog that offers the free edition, product-key activation or a purchase. Load
' sets MainForm.DialogIsOpen and FormClosed clears it, and both pass the form to a shared
' SizeLocationUtils. The free-edition text is built from the table and page limits reported by
' LicenseFeatures. Closing is cancelled unless DialogResult is OK (activate) or Yes (use free),
' and double-clicking a label does the same as its button.
Option Strict Off

Imports System.ComponentModel
Imports GalvaVik.Designer
Imports GalvaVik.DesignerUI.Main

Namespace DesignerUI.Dialogs
Friend Class FreeStartup

    ''' <summary>
    ''' One shared instance serves every FreeStartup dialog.
    ''' </summary>
    Private Shared _sizeLoc As New SizeLocationUtils

    Friend Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Friend Property CustomerMessage() As String
        Get
            Return lblCustomerMsg.Text
        End Get
        Set(ByVal value As String)
            lblCustomerMsg.Text = value
        End Set
    End Property
    Private Sub FreeStartup_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed

        MainForm.DialogIsOpen = False

        _sizeLoc.SetValues(Me)

    End Sub

    Private Sub FreeStartup_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        MainForm.DialogIsOpen = True

        _sizeLoc.InitializeForm(Me)

        ' One font, two points larger than lblFree's design-time font, is shared by all three
        ' labels.
        Dim newFont As New System.Drawing.Font(lblFree.Font.Name, _
        lblFree.Font.Size + 2, System.Drawing.FontStyle.Regular)
        lblBuy.Text = vbCrLf & "Unlock the full power of GalvaVik Designer."
        lblBuy.Font = newFont

        lblActivate.Text = vbCrLf & "Apply your GalvaVik Designer product key."
        lblActivate.Font = newFont

        Dim tblLimit As Integer = LicenseFeatures.GetFreeLimitValue(LicenseFeatures.LimitType.Tables)
        Dim pageLimit As Integer = LicenseFeatures.GetFreeLimitValue(LicenseFeatures.LimitType.Pages)

        lblFree.Text = vbCrLf & "Builds applications with up to " & tblLimit & _
                       " database tables and views and " & pageLimit & " web pages."
        lblFree.Font = newFont
     End Sub

    Private Sub FreeStartup_Closing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles Me.Closing
        ' The close box and btnBuy do not set OK or Yes, so the dialog stays open until the user
        ' activates or chooses the free edition.
        Select Case Me.DialogResult
            Case System.Windows.Forms.DialogResult.OK, System.Windows.Forms.DialogResult.Yes
                'ok
            Case Else
                e.Cancel = True
                Exit Sub
        End Select
    End Sub

    Private Sub btnActivate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnActivate.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub btnBuy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBuy.Click
        ' Buying leaves DialogResult unchanged, so the dialog stays open afterwards.
        HelpMenuHandler.Buy()
    End Sub

    Private Sub btnUseFree_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUseFree.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Yes
    End Sub

    Private Sub lblActivate_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles lblActivate.DoubleClick
        btnActivate_Click(sender, e)
    End Sub

    Private Sub lblBuy_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles lblBuy.DoubleClick
        btnBuy_Click(sender, e)
    End Sub

    Private Sub lblFree_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles lblFree.DoubleClick
        btnUseFree_Click(sender, e)
    End Sub
End Class
End Namespace
