' Second page of a multi-page activation wizard whose pages share one host dialog,
' `ActivationDialog`, and are switched by toggling their visibility. The page takes a product key,
' checks its length and prefix against the connection state, and applies it through the dialog. It
' then either hands trial keys on to page three or attempts activation at once and closes the
' dialog. Connection-type radio buttons write the choice to `DesignerSettings` and re-run the
' dialog-wide setup while `IsInitializing` is raised, so the change events that setup causes are
' ignored.
Imports GalvaVik.Tools
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Logging
Imports BaseClasses
Imports BaseClasses.Utils

Namespace DesignerUI

Friend Class Activate2

    'Constructor
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Hides this page, shows page one and points the host's Enter and Escape buttons at page one's
    ''' buttons, so the keyboard defaults follow the visible page. Unlike the forward move, it
    ''' leaves `_lastForm` untouched.
    ''' </summary>
    Private Sub SwitchToForm1()
        Me.Visible = False

        ActivationDialog.Activate1Form.Visible = True
        ActivationDialog.ActivateForm.AcceptButton = ActivationDialog.Activate1Form.btnNext
        ActivationDialog.ActivateForm.CancelButton = ActivationDialog.Activate1Form.btnCancel

    End Sub

    Private Sub SwitchToForm3()
        ' Only the forward move to page three records this page's name in the dialog's shared
        ' `_lastForm`.
        ActivationDialog._lastForm = Me.Name
        Me.Visible = False

        ' Runs against page three before that page is made visible.
        ActivationDialog.HaveActivationCodeChanged(ActivationDialog.Activate3Form)

        ActivationDialog.Activate3Form.Visible = True

        ActivationDialog.ActivateForm.AcceptButton = ActivationDialog.Activate3Form.btnNext
        ActivationDialog.ActivateForm.CancelButton = ActivationDialog.Activate3Form.btnCancel

    End Sub

    ''' <summary>
    ''' The panel shows only when `hideConnType` stays True and `ConnectionState` is False. A
    ''' license of type "Enterprise" hides it in every case. A missing license or any other type
    ''' shows it when offline.
    ''' </summary>
    Friend Sub SetupConnections()
        ' Figure out whether we're using a proxy server or not
        Dim useProxy As Boolean = (DesignerSettings.Current.ConnectionType = "1")
        Dim license As DeployLX.Licensing.v5.SecureLicense = XheoLicensedComponent.License
        Dim hideConnType As Boolean = True
        If Not IsNothing(license) Then
            Select Case license.Type
                Case "Enterprise"
                    hideConnType = False
            End Select
        End If
        pnlConnections.Visible = hideConnType AndAlso Not DesignerSettings.Current.ConnectionState
        ' "1" checks the first button; any other stored value, including empty, checks the second.
        ' These assignments raise `CheckedChanged`, whose handlers return early when the setting
        ' already matches.
        rbtnConn1.Checked = useProxy
        rbtnConn2.Checked = Not useProxy

        Refresh()
    End Sub

    ''' <summary>
    ''' Rewrites the box as trimmed invariant upper case, then runs three checks: not empty or the
    ''' placeholder, exact key length, and a known prefix. Each failing check flags the box, shows a
    ''' warning and returns False.
    ''' </summary>
    Private Function ValidateKeyCodeInput() As Boolean
        ' Validate the product key input.
        tbxProductKeyCode.Text = StringUtils.InvariantUCase(tbxProductKeyCode.Text.Trim)

        errProvider.SetError(tbxProductKeyCode, "")

        Dim keyCode As String


        keyCode = tbxProductKeyCode.Text.Trim

        ' The comparison ignores case, because the text has just been uppercased while the
        ' placeholder may not be.
        If (IsNothing(keyCode) OrElse keyCode.Length = 0 OrElse String.Compare(tbxProductKeyCode.Text, ActivationDialog.productKeyDefaultText, True) = 0) Then

            errProvider.SetError(tbxProductKeyCode, "Please enter a value.")
            MessageBox.Show("Please enter a product key.", "Missing Input", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If
        Dim validationString As String = "Please enter a valid product key."

        ' The exact-length test runs before `Substring(0, 3)`, so that call cannot run past a
        ' too-short key as long as `KeyLength` is at least three.
        If keyCode.Length <> LicenseManager.KeyLength Then


            errProvider.SetError(tbxProductKeyCode, "Please enter a valid value.")
            MessageBox.Show(validationString, "Invalid Input", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        ' "E11" keys always pass. "T11" and "SUB" keys pass only when `ConnectionState` is True.
        ' For example, an offline "SUB…" key gives the message "Please enter a valid product key.
        ' The Subscriber key cannot be used offline."
        Dim keyPrefix As String = keyCode.Substring(0, 3)
        Dim keyType As String
        Select Case keyPrefix
            Case "T11", "SUB"
                If Not DesignerSettings.Current.ConnectionState Then
                    keyType = "Trial"
                    If keyCode.Substring(0, 1) = "S" Then keyType = "Subscriber"
                    validationString = validationString & " The " & keyType & " key cannot be used offline."


                    errProvider.SetError(tbxProductKeyCode, "Please enter a valid value.")
                    MessageBox.Show(validationString, "Invalid Input", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False
                Else
                    Exit Select
                End If

            Case "E11"
                Exit Select
            Case Else


                errProvider.SetError(tbxProductKeyCode, "Please enter a valid value.")
                MessageBox.Show(validationString, "Invalid Input", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
        End Select

        Return True
    End Function

#Region "Event Handlers"

    Private Sub btnBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBack.Click
        SwitchToForm1()
    End Sub

    Private Sub btnNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNext.Click

        ' The key is validated first, then applied through the dialog. Only after both succeed is
        ' it stored as `SerialNumber`; either failure returns focus to the key box.
        tbxProductKeyCode.Text = tbxProductKeyCode.Text.Trim
        If Not ValidateKeyCodeInput() Then
            tbxProductKeyCode.Select()
            tbxProductKeyCode.Focus()
            Return
        End If

        ' try setting the product key
        If Not ActivationDialog.ApplyProductKey(Me) Then
            tbxProductKeyCode.Select()
            tbxProductKeyCode.Focus()
            Return
        End If

        ActivationDialog.CurrentLicenseInfo.SerialNumber = tbxProductKeyCode.Text
        ' Only the first character decides the route. For example, "T11…" is copied to page three
        ' and the wizard moves on, while "E11…" or "SUB…" attempts activation here.
        Dim keyType As String = tbxProductKeyCode.Text.Substring(0, 1)


        If "T" = keyType Then
            ActivationDialog.Activate3Form.tbxProductKeyCode.Text = tbxProductKeyCode.Text
            SwitchToForm3()
        Else
            If ActivationDialog.TryActivation(Me, False) Then
                ActivationDialog.Done(DialogResult.OK)
            ElseIf ActivationDialog.ForceCancelFlg Then
                ActivationDialog.Done(DialogResult.Cancel)
            Else
                If tbxActivationCode.Enabled Then
                    tbxActivationCode.Select()
                    tbxActivationCode.Focus()
                Else
                    tbxProductKeyCode.Select()
                    tbxProductKeyCode.Focus()
                End If
            End If
        End If


    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        TracingUtils.LogTracingMessage("Activate2:Cancel", False, 1)
        ActivationDialog.Done(DialogResult.Cancel)
    End Sub

    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHelp.Click
        HelpMenuHandler.ShowHelp(Me, "Activate")
    End Sub

    ''' <summary>
    ''' Placeholder handling: on entry, text equal to the default (ignoring case) is cleared and
    ''' italic text turns regular, so the user types over an empty box.
    ''' </summary>
    Private Sub DefaultFields_GotFocus(ByRef sender As TextBox, ByVal defaultText As String)
        If String.Equals(sender.Text, defaultText, StringComparison.InvariantCultureIgnoreCase) Then
            sender.Text = ""
        End If
        Dim f As Font = sender.Font
        If f.Italic = True Then
            Dim newFont As New Font(f, FontStyle.Regular)
            sender.Font = newFont
        End If

    End Sub

    ''' <summary>
    ''' On exit, an empty box gets the placeholder back in italics; a box holding real text is left
    ''' as it is.
    ''' </summary>
    Private Sub DefaultFields_LostFocus(ByRef sender As TextBox, ByVal defaultText As String)
        If Not String.Equals(sender.Text, defaultText, StringComparison.InvariantCultureIgnoreCase) AndAlso sender.Text.Equals("") Then
            Dim f As Font = sender.Font
            If Not f.Italic Then
                Dim newFont As New Font(f, FontStyle.Italic)
                sender.Font = newFont
            End If
            sender.Text = defaultText
        End If
    End Sub


    ''' <summary>
    ''' Also fires when `ValidateKeyCodeInput` rewrites the text, which is why that method sets its
    ''' error only after the rewrite.
    ''' </summary>
    Private Sub tbxProductKeyCode_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbxProductKeyCode.TextChanged
        errProvider.SetError(tbxProductKeyCode, "")
    End Sub

    Private Sub Dialog_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' F1 with no Shift, Control or Alt opens help.
        If e.KeyData = System.Windows.Forms.Keys.F1 AndAlso Not e.Shift AndAlso Not e.Control AndAlso Not e.Alt Then
            btnHelp.PerformClick()
        End If
    End Sub

    Private Sub tbxProductKeyCode_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbxProductKeyCode.GotFocus
        DefaultFields_GotFocus(tbxProductKeyCode, ActivationDialog.productKeyDefaultText)
    End Sub

    Private Sub tbxProductKeyCode_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbxProductKeyCode.LostFocus
        DefaultFields_LostFocus(tbxProductKeyCode, ActivationDialog.productKeyDefaultText)
    End Sub

    Private Sub lnkSupport_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkSupport.LinkClicked
        HelpMenuHandler.TechnicalSupport()
    End Sub

    Private Sub Activate2_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        ' Runs each time the page is shown, whether first opened or returned to from another page.
        If Me.Visible Then
            ' make sure we are in the right tab order
            tbxProductKeyCode.Select()
            tbxProductKeyCode.Focus()
        End If
    End Sub

    Private Sub rbtnConn1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtnConn1.CheckedChanged
        ' Do nothing if we've changed programmatically
        If ActivationDialog.IsInitializing OrElse Not rbtnConn1.Checked OrElse DesignerSettings.Current.ConnectionType = "1" Then Return

        ' The setting is stored before the dialog's setup runs, so that setup sees the new type.
        ' `IsInitializing` is held True around it so the radio updates it triggers return early.
        DesignerSettings.Current.ConnectionType = "1"
        ActivationDialog.IsInitializing = True
        ActivationDialog.SetupConnections()
        ActivationDialog.IsInitializing = False
    End Sub

    Private Sub rbtnConn2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtnConn2.CheckedChanged
        ' Do nothing if we've changed programmatically
        If ActivationDialog.IsInitializing OrElse Not rbtnConn2.Checked OrElse DesignerSettings.Current.ConnectionType = "2" Then Return

        ' Mirror of the first handler for connection type "2".
        DesignerSettings.Current.ConnectionType = "2"
        ActivationDialog.IsInitializing = True
        ActivationDialog.SetupConnections()
        ActivationDialog.IsInitializing = False
    End Sub

#End Region

End Class
End Namespace
