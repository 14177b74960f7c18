' Dialog with three option checkboxes whose labels show the ASP.NET version picked from the
' designer's framework setting. OK is refused unless at least one box is checked, F1 opens the
' help topic, and the main form's DialogIsOpen flag is set on load and cleared on close. One
' shared SizeLocationUtils sizes the form on load and stores its values on close.
Imports GalvaVik.Designer

Namespace DesignerUI
Friend Class AspNetRegDialog

    ''' <summary>
    ''' Shared, so a single instance serves every opening of this dialog.
    ''' </summary>
    Private Shared _sizeLoc As SizeLocationUtils = New SizeLocationUtils()

	Friend Sub New()
		MyBase.New()

		InitializeComponent()

        InitUI()

    End Sub

    Private Sub InitUI()
        ' Stays "2.0" unless the setting is v4_0 or V4_5.
        Dim aspnetVersion As String = "2.0"

        Select Case DesignerSettings.Current.FrameworkVersion

            Case DesignerSettings.WhichFrameworkVersion.v4_0
                ' Under v4_0, 4.0 wins when both are installed; with neither, the labels keep
                ' "2.0".
                If CommonUtils.IsFramework40Installed() Then
                    aspnetVersion = "4.0"
                ElseIf CommonUtils.IsFramework45Installed() Then
                    aspnetVersion = "4.5"
                End If

            Case DesignerSettings.WhichFrameworkVersion.V4_5
                aspnetVersion = "4.5"
        End Select

        If aspnetVersion <> "2.0" Then
            ' Replace changes every "2.0" in the label, e.g. "ASP.NET 2.0" becomes "ASP.NET 4.5".
            cbxUninstall.Text = cbxUninstall.Text.Replace("2.0", aspnetVersion)
            cbxInstall.Text = cbxInstall.Text.Replace("2.0", aspnetVersion)
            cbxScripts.Text = cbxScripts.Text.Replace("2.0", aspnetVersion)
        End If

    End Sub

    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        If Not cbxUninstall.Checked AndAlso Not cbxInstall.Checked AndAlso Not cbxScripts.Checked Then
            MessageBox.Show("Please select at least one option.", "Select Options", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            ' Resetting DialogResult to None keeps the dialog open so the user can still choose.
            Me.DialogResult = System.Windows.Forms.DialogResult.None
        End If
    End Sub

    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHelp.Click
        HelpMenuHandler.ShowHelp(Me, "RegisterAspNetWithIIS")
    End Sub

    Private Sub AspNetRegDialog_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Main.MainForm.DialogIsOpen = False
        _sizeLoc.SetValues(Me)
    End Sub

    Private Sub Dialog_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Only a bare F1 opens help; Shift, Ctrl or Alt with F1 does nothing.
        If e.KeyData = Keys.F1 AndAlso Not e.Shift AndAlso Not e.Control AndAlso Not e.Alt Then
            btnHelp.PerformClick()
        End If
    End Sub

    Private Sub AspNetRegDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Main.MainForm.DialogIsOpen = True
        _sizeLoc.InitializeForm(Me)
    End Sub

End Class
End Namespace
