' A user control that serves as the first page of the activation dialog. The user picks one of two
' modes: request an evaluation key by email, which uses the contact fields, or enter a product key
' they already have. btnNext_Click validates the fields for the chosen mode and calls
' ActivationClient.ActivateTrial or ActivationDialog.ApplyProductKey and TryActivation. It then
' hides this page and shows Activate2Form or Activate3Form, or closes the dialog through
' ActivationDialog.Done. The pages share state through static members on ActivationDialog,
' Main.MainForm.IsOffline and DesignerSettings.Current. Focus handlers swap each field's
' placeholder text in and out using an italic font.
Imports System.Net
Imports System.Windows.Forms
Imports BaseClasses.Utils.StringUtils
Imports GalvaVik.Tools
Imports GalvaVik.Designer
Namespace DesignerUI
Partial Friend Class Activate1
    Inherits System.Windows.Forms.UserControl
    ''' <summary>
    ''' Shows the connection-choice panel only when the license type is not "Enterprise" and
    ''' DesignerSettings.Current.ConnectionState is False. It also syncs the two radio buttons with
    ''' the stored ConnectionType.
    ''' </summary>
    Friend Sub SetupConnections()
        ' Only the exact string "1" selects rbtnConn1; any other stored value, including an empty
        ' one, leaves rbtnConn2 checked.
        Dim proxState As Boolean = (DesignerSettings.Current.ConnectionType.Equals("1"))
        Dim lic As DeployLX.Licensing.v5.SecureLicense = XheoLicensedComponent.License
        Dim enableConnections As Boolean = True
        ' With no license object, enableConnections stays True, so the panel's visibility depends
        ' only on ConnectionState.
        If Not (IsNothing(lic)) Then
            Select Case lic.Type
                Case "Enterprise"
                    enableConnections = False
            End Select
        End If
        ' For example, when ConnectionState is True the panel is hidden whatever the license type
        ' is.
        Me.pnlConnections.Visible = (enableConnections AndAlso (Not (DesignerSettings.Current.ConnectionState)))
        ' Setting Checked raises rbtnConn1_CheckedChanged and rbtnConn2_CheckedChanged. Those
        ' handlers return early while ActivationDialog.IsInitializing is set, and otherwise write
        ' settings only when the type actually differs, so this sync cannot loop.
        Me.rbtnConn1.Checked = proxState
        Me.rbtnConn2.Checked = Not (proxState)
        Me.Refresh()
    End Sub
    ''' <summary>
    ''' Called from rbtnHaveKey_CheckedChanged with the button's new state. Clearing the validators
    ''' removes error icons left over from the other mode.
    ''' </summary>
    Friend Sub EnableHaveKey(ByVal enableFlg As Boolean)
        Me.tbxProductKeyCode.Enabled = enableFlg
        ClearValidators()
    End Sub
    ''' <summary>
    ''' Enables or disables every contact field used by the email request as a group. It is driven
    ''' by rbtnEmailMe_CheckedChanged.
    ''' </summary>
    Friend Sub EnableEmailMe(ByVal enableFlg As Boolean)
        Me.tbxFirstName.Enabled = enableFlg
        Me.tbxLastName.Enabled = enableFlg
        Me.tbxCompany.Enabled = enableFlg
        Me.tbxEmailAddress.Enabled = enableFlg
        Me.cbCountryCode.Enabled = enableFlg
        Me.tbxAreaCode.Enabled = enableFlg
        Me.tbxPhone.Enabled = enableFlg
        ClearValidators()
    End Sub


    '*******************************************************************
    ' error provider functionality
    '*******************************************************************
    Private Sub ClearValidators()
        ' Passing an empty message removes the icon. The product key box is cleared separately, by
        ' its TextChanged handler and at the start of ValidateKeyCodeInput.
        errProvider.SetError(tbxFirstName, "")
        errProvider.SetError(tbxLastName, "")
        errProvider.SetError(tbxCompany, "")
        errProvider.SetError(cbCountryCode, "")
        errProvider.SetError(tbxAreaCode, "")
        errProvider.SetError(tbxPhone, "")
        errProvider.SetError(tbxEmailAddress, "")
    End Sub

    '*******************************************************************
    '     validate 
    '******************************************************************
    Private Function ValidateEvalInput() As Boolean
        ' clear validator errors
        Dim missingData As Boolean = False
        Dim isValid As Boolean = False
        ' Errors from a previous attempt are removed first, so only the fields that fail this pass
        ' show an icon.
        ClearValidators()

        ' trim the fields
        Me.tbxFirstName.Text = Me.tbxFirstName.Text.Trim()
        ' The trimmed text is written back into the boxes, so the values that RequestFreeEval
        ' later copies into LicenseInformation are already trimmed.
        Me.tbxLastName.Text = Me.tbxLastName.Text.Trim()
        Me.tbxCompany.Text = Me.tbxCompany.Text.Trim()
        Me.tbxAreaCode.Text = Me.tbxAreaCode.Text.Trim()
        Me.tbxPhone.Text = Me.tbxPhone.Text.Trim()
        Me.tbxEmailAddress.Text = Me.tbxEmailAddress.Text.Trim()


        ' validate required fields
        If (Me.tbxFirstName.Text = "") Then
            errProvider.SetError(Me.tbxFirstName, "Please enter a value.")
            ' missingData is still False only for the first empty field in this order, so focus
            ' lands on the topmost problem while every empty field still gets its icon.
            If missingData = False Then
                Me.tbxFirstName.Focus()
            End If
            missingData = True
        End If

        If (Me.tbxLastName.Text = "") Then
            errProvider.SetError(Me.tbxLastName, "Please enter a value.")
            If missingData = False Then
                Me.tbxLastName.Focus()
            End If
            missingData = True
        End If

        If (Me.tbxCompany.Text = "") Then
            errProvider.SetError(Me.tbxCompany, "Please enter a value.")
            If missingData = False Then
                Me.tbxCompany.Focus()
            End If
            missingData = True
        End If

        ' A field still showing its placeholder counts as empty, because the LostFocus handlers
        ' put the default text back into blank fields. The area code is trimmed but is not
        ' required.
        If (Me.cbCountryCode.Text = "" OrElse Me.cbCountryCode.Text = ActivationDialog.countryCodeDefaultText) Then
            errProvider.SetError(Me.cbCountryCode, "Please enter a value.")
            If missingData = False Then
                Me.cbCountryCode.Focus()
            End If
            missingData = True
        End If

        If (Me.tbxPhone.Text = "" OrElse (Me.tbxPhone.Text = ActivationDialog.phoneNumberDefaultText)) Then
            errProvider.SetError(Me.tbxPhone, "Please enter a value.")
            If missingData = False Then
                Me.tbxPhone.Focus()
            End If
            missingData = True
        End If


        If (Me.tbxEmailAddress.Text = "" OrElse (Me.tbxEmailAddress.Text = ActivationDialog.emailAddressDefaultText)) Then
            errProvider.SetError(Me.tbxEmailAddress, "Please enter a value.")
            If missingData = False Then
                Me.tbxEmailAddress.Focus()
            End If
            missingData = True
        End If

        ' All missing fields are marked before a single message box is shown, and the email format
        ' check is skipped until they are filled.
        If missingData = True Then
            MessageBox.Show("Please fill in all required fields.", "Missing Input", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If

        ' The format check runs only once every required field is present. The second argument is
        ' passed as True.
        isValid = BaseClasses.Data.EmailColumn.ValidateEmail(tbxEmailAddress.Text, True)
        If Not isValid Then
            errProvider.SetError(Me.tbxEmailAddress, "Please enter a valid email address.")
            tbxEmailAddress.Focus()
            tbxEmailAddress.Select()
            MessageBox.Show("Please enter a valid email address.", "Invalid Email Address", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If
        Return True
    End Function


    Private Function ValidateKeyCodeInput() As Boolean
        ' The key is upper-cased with invariant culture before any check, so a typed "t11..."
        ' becomes "T11..." and passes the prefix test below.
        Me.tbxProductKeyCode.Text = InvariantUCase(tbxProductKeyCode.Text.Trim())
        ' check for missing key at the start - do not allow paste later from validate logic
        errProvider.SetError(Me.tbxProductKeyCode, "")
        Dim inputCode As String = Me.tbxProductKeyCode.Text.Trim()
        ' The placeholder comparison ignores case (third argument True), so the default prompt
        ' text is rejected as missing input.
        If IsNothing(inputCode) OrElse inputCode.Length = 0 OrElse _
            String.Compare(Me.tbxProductKeyCode.Text, ActivationDialog.productKeyDefaultText, True) = 0 Then
            errProvider.SetError(Me.tbxProductKeyCode, "Please enter a value.")
            MessageBox.Show("Please enter a product key.", "Missing Input", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If

        Dim invalidMsg As String = "Please enter a valid product key."
        ' need to do a small local validation using constant string prefixes and length
        If inputCode.Length <> LicenseManager.KeyLength Then
            errProvider.SetError(Me.tbxProductKeyCode, "Please enter a valid value.")
            MessageBox.Show(invalidMsg, "Invalid Input", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If
        ' This is a purely local check: only keys that begin with T11, SUB or E11 pass. The real
        ' validation happens later in ActivationDialog.ApplyProductKey.
        Select Case inputCode.Substring(0, 3)
            Case "T11", "SUB", "E11"
            Case Else
                errProvider.SetError(Me.tbxProductKeyCode, "Please enter a valid value.")
                MessageBox.Show(invalidMsg, "Invalid Input", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
        End Select
        Return True
    End Function

    ''' <summary>
    ''' A re-entrancy guard for RequestFreeEval. It is set at the start of a request, and each
    ''' return path below clears it again.
    ''' </summary>
    Private _requestActiveFlg As Boolean = False

    Private Function RequestFreeEval() As Boolean
        ' A second Next press that arrives while a request is still running, for example while a
        ' message box is pumping messages, returns False without sending anything.
        If _requestActiveFlg Then
            ' need to prevent double processing of next
            Return False
        End If
        _requestActiveFlg = True
        If Not ValidateEvalInput() Then
            _requestActiveFlg = False
            Return False
        End If
        Dim info As New GalvaVik.Tools.LicenseInformation

        info.FirstName = Me.tbxFirstName.Text
        info.LastName = Me.tbxLastName.Text
        info.Company = Me.tbxCompany.Text
        ' When the combo box supplies a SelectedValue, that value is used as the country code;
        ' otherwise the typed text is sent as is.
        If Not IsNothing(Me.cbCountryCode.SelectedValue) Then
            info.CountryCode = CStr(Me.cbCountryCode.SelectedValue)
        Else
            info.CountryCode = Me.cbCountryCode.Text
        End If
        info.AreaCode = Me.tbxAreaCode.Text
        info.Phone = Me.tbxPhone.Text
        info.Email = Me.tbxEmailAddress.Text
        ' The filled info object is published on ActivationDialog before the web call, replacing
        ' the empty one that btnNext_Click created.
        ActivationDialog.CurrentLicenseInfo = info
        Logging.TracingUtils.LogTracingMessage("Activate:Requesting Trial: FN:" & info.FirstName & ";LN:" & info.LastName & ";C:" & info.Company & ";CC:" & info.CountryCode & ";AC:" & info.AreaCode & ";P:" & info.Phone & ";E:" & info.Email, True, 1)
        Try
            Dim cur As System.Windows.Forms.Cursor = Windows.Forms.Cursor.Current
            ' The previous cursor is captured first so it can be restored once ActivateTrial
            ' returns normally.
            Windows.Forms.Cursor.Current = Cursors.WaitCursor
            Dim trialResult As sRC = ActivationClient.ActivateTrial(info)
            ' The connection panel is recomputed after the call, since ActivateTrial may have
            ' changed the license or ConnectionState that SetupConnections reads.
            SetupConnections()
            Windows.Forms.Cursor.Current = cur
            ' When S is False, an RC of 1 shows M as an information box titled "Trials completed".
            ' Any other RC shows M as an error and also logs it. Both branches return False, so
            ' btnNext_Click stays on this page.
            If Not trialResult.S Then
                Select Case trialResult.RC
                    Case 1
                        MessageBox.Show(Me, trialResult.M, "Trials completed", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Case Else
                        Dim msg As String = trialResult.M
                        MessageBox.Show(msg, "Evaluation Request Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Logging.TracingUtils.LogTracingMessage("Activate:Requesting Trial:Error:" & msg, False, 1)
                End Select
                _requestActiveFlg = False
                Return False
            Else
                MessageBox.Show(Me, "Congratulations! Your product key has been sent to " & info.Email & "." & vbCrLf & vbCrLf _
                           & "1. Check your email for the product key." & vbCrLf _
                           & "2. Be sure to check your spam, junk or bulk folder for the product key." & vbCrLf _
                           & "3. To begin your evaluation, copy and paste the product key in the Apply Product Key form.", "Product key sent", MessageBoxButtons.OK, MessageBoxIcon.Information)
                ' WR is converted with CInt and stored on ActivationDialog.WebRequestID for later
                ' pages to use.
                ActivationDialog.WebRequestID = CInt(trialResult.WR)
                Logging.TracingUtils.LogTracingMessage("Activate:Requesting Trial:Success", False, 1)
                ' Focus moves to the key box here, but because True is returned, btnNext_Click
                ' then clears page 2's key box and switches to that page.
                Me.tbxProductKeyCode.Select()
                Me.tbxProductKeyCode.Focus()
            End If
        Catch eX As Net.WebException
            Logging.TracingUtils.LogTracingMessage("Activate:Requesting Trial:Web Service Error:" & eX.Message, False, 1)
            Dim msg As String = ""
            ' A web failure marks the main form offline. When ConnectionState is also False,
            ' ForceCancelFlg makes btnNext_Click close the whole dialog with Cancel after this
            ' returns.
            Main.MainForm.IsOffline = True
            Dim feChar As String = Me.tbxProductKeyCode.Text.Substring(0, 1)
            If (Not (DesignerSettings.Current.ConnectionState)) Then
                ActivationDialog.ForceCancelFlg = True
            End If
            msg &= " The Trial key cannot be requested offline." & vbCrLf

            msg &= "Please request a Trial key at the GalvaVik web site:" & vbCrLf
            msg &= "http://www.galvavik.com/products/Registration.aspx" & vbCrLf & vbCrLf & eX.Message
            MessageBox.Show(msg, "Trial Key not available offline", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            _requestActiveFlg = False
            Return False
        Catch eX As Exception
            Logging.TracingUtils.LogTracingMessage("Activate:Requesting Trial:Error:" & eX.Message, False, 1)
            Dim msg As String = ""

            ' For any other exception while ConnectionState is False, the connection-failure text
            ' is shown first and a forced cancel is requested, as in the web-error path.
            If (Not (DesignerSettings.Current.ConnectionState)) Then
                msg = ActivationDialog.connectFailed
                MessageBox.Show(msg, "Connection failure", MessageBoxButtons.OK, MessageBoxIcon.Error)
                ActivationDialog.ForceCancelFlg = True
            End If
            ' msg is overwritten with the exception text, plus the inner exception's full ToString
            ' when there is one.
            msg = eX.Message
            If (Not (IsNothing(eX.InnerException))) Then
                msg &= vbCrLf & eX.InnerException.ToString()
            End If
            ' Messages that contain ActivationClient._tooManyattempts are neither shown nor logged
            ' again here.
            If Not msg.Contains(ActivationClient._tooManyattempts) Then
                MessageBox.Show(msg, "Evaluation Request Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                GalvaVik.Designer.Logging.TracingUtils.LogTracingMessage("Activate:Requesting Trial:Error:" + msg, False, 1)
            End If
            _requestActiveFlg = False
            Return False
        End Try
        _requestActiveFlg = False
        Return True
    End Function

    Private Sub btnBack_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnBack.Click

    End Sub

    ''' <summary>
    ''' The page's single Next action branches on the selected mode. It ends by switching pages,
    ''' closing the dialog through ActivationDialog.Done, or returning focus to the key box so the
    ''' user can retry.
    ''' </summary>
    Private Sub btnNext_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnNext.Click
        ' Each Next press starts from an empty LicenseInformation, so data from an earlier attempt
        ' is not carried over.
        ActivationDialog.CurrentLicenseInfo = New LicenseInformation
        If Me.rbtnEmailMe.Checked Then
            If Me.RequestFreeEval Then
                ' Page 2's key box is emptied so that the user pastes the emailed key into a blank
                ' field.
                ActivationDialog.Activate2Form.tbxProductKeyCode.Text = ""
                SwitchToForm2()
            End If
            ' This is checked even when the request failed. A web or other failure while
            ' ConnectionState is False sets ForceCancelFlg, and the dialog then closes with
            ' Cancel.
            If ActivationDialog.ForceCancelFlg Then
                ActivationDialog.Done(DialogResult.Cancel)
                Exit Sub
            End If
        Else
            ' Leading and trailing spaces are removed before validation and before the key is
            ' copied to other pages.
            Me.tbxProductKeyCode.Text = Me.tbxProductKeyCode.Text.Trim()
            If Not Me.ValidateKeyCodeInput() Then
                Me.tbxProductKeyCode.Select()
                Me.tbxProductKeyCode.Focus()
                Exit Sub
            End If
            ' ApplyProductKey receives this control. A False result leaves the user on this page
            ' with the key box focused.
            Dim res As Boolean = ActivationDialog.ApplyProductKey(Me)
            If Not res Then
                Me.tbxProductKeyCode.Select()
                Me.tbxProductKeyCode.Focus()
                Exit Sub
            End If
            Dim letter As String = Me.tbxProductKeyCode.Text.Substring(0, 1)
            ' After a successful apply, any key not starting with "T" continues on page 3 with the
            ' key copied over. For example, "SUB..." and "E11..." keys go to page 3, while
            ' "T11..." keys are activated here by TryActivation.
            If "T" <> letter Then
                ActivationDialog.Activate3Form.tbxProductKeyCode.Text = Me.tbxProductKeyCode.Text
                ' Regular font marks the copied key as real input rather than an italic
                ' placeholder.
                ActivationDialog.SetFontStyle(ActivationDialog.Activate3Form.tbxProductKeyCode, Drawing.FontStyle.Regular)
                SwitchToForm3()
                Exit Sub
            End If
            ' The False argument is passed through to TryActivation. Success closes the dialog
            ' with OK; a forced cancel closes it with Cancel.
            If ActivationDialog.TryActivation(Me, False) Then
                ActivationDialog.Done(DialogResult.OK)
                Exit Sub
            ElseIf ActivationDialog.ForceCancelFlg Then
                ActivationDialog.Done(DialogResult.Cancel)
                Exit Sub
            End If

            ' activation errors
            If Main.MainForm.IsOffline Then
                letter = Me.tbxProductKeyCode.Text.Substring(0, 1)
                If Not "TS".Contains(letter) Then
                    ActivationDialog.Activate2Form.tbxProductKeyCode.Text = Me.tbxProductKeyCode.Text
                    ActivationDialog.SetFontStyle(ActivationDialog.Activate2Form.tbxProductKeyCode, Drawing.FontStyle.Regular)
                    SwitchToForm2()
                    Exit Sub
                End If
                Dim label As String = "Trial"
                If letter = "S" Then
                    label = "Subscriber"
                End If
                Dim msg As String = " The " & label & " key cannot be used offline."
                Me.errProvider.SetError(Me.tbxProductKeyCode, "Please enter a valid value.")
                MessageBox.Show(msg, "Invalid Input", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
            ' Every failure path that does not switch pages ends with the key box selected for
            ' another try.
            Me.tbxProductKeyCode.Select()
            Me.tbxProductKeyCode.Focus()
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Hides this page and shows page 2. It records this page's Name in ActivationDialog._lastForm,
    ''' and lets ActivationDialog.HaveActivationCodeChanged update page 2 before that page is made
    ''' visible.
    ''' </summary>
    Private Sub SwitchToForm2()
        ' need to clear the errors here so they do not reappear
        ClearValidators()
        ActivationDialog._lastForm = Me.Name
        Me.Visible = False
        ActivationDialog.HaveActivationCodeChanged(ActivationDialog.Activate2Form)
        ActivationDialog.Activate2Form.Visible = True
        ' The host form's Enter and Esc keys are rebound to page 2's buttons; without this they
        ' would still target this now-hidden page.
        ActivationDialog.ActivateForm.AcceptButton = ActivationDialog.Activate2Form.btnNext
        ActivationDialog.ActivateForm.CancelButton = ActivationDialog.Activate2Form.btnCancel
    End Sub


    ''' <summary>
    ''' Does the same as SwitchToForm2 for page 3, but with one extra check after
    ''' HaveActivationCodeChanged has run. If page 3's tbxActivationCode control is visible and the
    ''' key starts with "S", this page is shown again with an information message, and page 3 is
    ''' never displayed.
    ''' </summary>
    Private Sub SwitchToForm3()
        ClearValidators()
        ActivationDialog._lastForm = Me.Name
        Me.Visible = False
        ActivationDialog.HaveActivationCodeChanged(ActivationDialog.Activate3Form)
        ' The control is looked up by its name, so renaming tbxActivationCode on page 3 would
        ' break this lookup.
        If ActivationDialog.Activate3Form.Controls("tbxActivationCode").Visible AndAlso _
                (Me.tbxProductKeyCode.Text.Substring(0, 1) = "S") Then
            Me.Visible = True
            Dim msg As String = _
                "This computer appears to be offline, and the Subscription key cannot be activated offline"
            MsgBox(msg, MsgBoxStyle.Information, "Cannot Activate Offline")
            Exit Sub
        End If
        ActivationDialog.Activate3Form.Visible = True
        ActivationDialog.ActivateForm.AcceptButton = ActivationDialog.Activate3Form.btnNext
        ActivationDialog.ActivateForm.CancelButton = ActivationDialog.Activate3Form.btnCancel
    End Sub


    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        Logging.TracingUtils.LogTracingMessage("Activate1:Cancel", False, 1)
        ' Cancel is logged and then closes the whole dialog through ActivationDialog.Done rather
        ' than just this page.
        ActivationDialog.Done(DialogResult.Cancel)
    End Sub

    Private Sub btnHelp_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnHelp.Click
        HelpMenuHandler.ShowHelp(Me, "Activate")
    End Sub

    ''' <summary>
    ''' Shared placeholder logic for entering a field. The default text is compared ignoring case
    ''' and is cleared, and an italic font is replaced with a Regular copy so typed input looks
    ''' normal.
    ''' </summary>
    Private Sub DefaultFields_GotFocus(ByRef sender As Control, ByVal defaultText As String)
        If String.Equals(sender.Text, defaultText, StringComparison.InvariantCultureIgnoreCase) Then
            sender.Text = ""
        End If
        With sender.Font
            If (.Italic) Then
                Dim aFont As New System.Drawing.Font(sender.Font, System.Drawing.FontStyle.Regular)
                sender.Font = aFont
            End If
        End With
    End Sub

    ''' <summary>
    ''' The reverse step when leaving a field. Only an empty field gets the italic placeholder back;
    ''' for example, "Smith" is kept, while a blank box shows the default text again, which the
    ''' validators then treat as missing.
    ''' </summary>
    Private Sub DefaultFields_LostFocus(ByRef sender As Control, ByVal defaultText As String)
        If Not String.Equals(sender.Text, defaultText, StringComparison.InvariantCultureIgnoreCase) Then
            If sender.Text.Equals("") Then
                With sender.Font
                    If Not (.Italic) Then
                        Dim aFont As New System.Drawing.Font(sender.Font, System.Drawing.FontStyle.Italic)
                        sender.Font = aFont
                    End If
                End With
                sender.Text = defaultText
            End If
        End If
    End Sub

    Private Sub tbxProductKeyCode_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles tbxProductKeyCode.TextChanged
        ' Any edit removes the key box's error icon, so a stale "invalid" mark disappears as soon
        ' as the user starts correcting it.
        errProvider.SetError(Me.tbxProductKeyCode, "")
    End Sub

    Private Sub Dialog_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown, Me.KeyDown
        ' Plain F1 with no modifier key triggers the Help button's click, so keyboard help and the
        ' button share one path.
        If (e.KeyData = Keys.F1 AndAlso (Not e.Shift) AndAlso (Not e.Control) AndAlso (Not e.Alt)) Then
            Me.btnHelp.PerformClick()
        End If
    End Sub


    ' functionality to clear text boxes on initial default text entry
    ' and replace on lost focus - for usablity
    Private Sub cbCountryCode_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles cbCountryCode.GotFocus
        ' The combo box uses the same placeholder handling as the text boxes. The first name, last
        ' name and company fields have no placeholder handlers.
        DefaultFields_GotFocus(Me.cbCountryCode, ActivationDialog.countryCodeDefaultText)
    End Sub
    Private Sub cbCountryCode_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles cbCountryCode.LostFocus
        DefaultFields_LostFocus(Me.cbCountryCode, ActivationDialog.countryCodeDefaultText)
    End Sub

    ' functionality to clear text boxes on initial default text entry
    ' and replace on lost focus - for usablity
    Private Sub tbxAreaCode_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles tbxAreaCode.GotFocus
        DefaultFields_GotFocus(Me.tbxAreaCode, ActivationDialog.areaCodeDefaultText)
    End Sub
    Private Sub tbxAreaCode_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles tbxAreaCode.LostFocus
        DefaultFields_LostFocus(Me.tbxAreaCode, ActivationDialog.areaCodeDefaultText)
    End Sub
    ' functionality to clear text boxes on initial default text entry
    ' and replace on lost focus - for usablity
    Private Sub tbxPhone_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles tbxPhone.GotFocus
        DefaultFields_GotFocus(Me.tbxPhone, ActivationDialog.phoneNumberDefaultText)
    End Sub
    Private Sub tbxPhone_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles tbxPhone.LostFocus
        DefaultFields_LostFocus(Me.tbxPhone, ActivationDialog.phoneNumberDefaultText)
    End Sub

    Private Sub tbxEmailAddress_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles tbxEmailAddress.GotFocus
        DefaultFields_GotFocus(Me.tbxEmailAddress, ActivationDialog.emailAddressDefaultText)
    End Sub

    Private Sub tbxEmailAddress_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles tbxEmailAddress.LostFocus
        DefaultFields_LostFocus(Me.tbxEmailAddress, ActivationDialog.emailAddressDefaultText)
    End Sub

    Private Sub tbxProductKeyCode_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles tbxProductKeyCode.GotFocus
        DefaultFields_GotFocus(Me.tbxProductKeyCode, ActivationDialog.productKeyDefaultText)
    End Sub
    Private Sub tbxProductKeyCode_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles tbxProductKeyCode.LostFocus
        DefaultFields_LostFocus(Me.tbxProductKeyCode, ActivationDialog.productKeyDefaultText)
    End Sub
    Private Sub lblMyAccount_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblMyAccount.LinkClicked
        ' The three link labels only delegate to HelpMenuHandler; nothing on this page depends on
        ' their result.
        HelpMenuHandler.MyAccount()
    End Sub

    Private Sub lnkSupport_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkSupport.LinkClicked
        HelpMenuHandler.TechnicalSupport()
    End Sub

    Private Sub lblPrivacyPolicy_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblPrivacyPolicy.LinkClicked
        HelpMenuHandler.PrivacyPolicy()
    End Sub


    ''' <summary>
    ''' The two mode radio buttons are exclusive, so checking one raises both handlers, and each one
    ''' enables or disables its own fields. Focus goes to the key box only for the newly selected
    ''' mode.
    ''' </summary>
    Private Sub rbtnHaveKey_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles rbtnHaveKey.CheckedChanged
        EnableHaveKey(Me.rbtnHaveKey.Checked)
        If Me.rbtnHaveKey.Checked Then
            Me.tbxProductKeyCode.Select()
            Me.tbxProductKeyCode.Focus()
        End If
    End Sub

    Private Sub rbtnEmailMe_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles rbtnEmailMe.CheckedChanged
        EnableEmailMe(Me.rbtnEmailMe.Checked)
        If Me.rbtnEmailMe.Checked Then
            Me.tbxFirstName.Select()
            Me.tbxFirstName.Focus()
        End If
    End Sub

    Private Sub pbxHaveKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbxHaveKey.Click
        ' Clicking the picture performs a click on its radio button, so the image selects the mode
        ' exactly as the button does.
        rbtnHaveKey.PerformClick()
    End Sub

    Private Sub pbxEmailMe_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbxEmailMe.Click
        rbtnEmailMe.PerformClick()
    End Sub

    Private Sub Activate1_VisibleChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        ' When the page becomes visible again, for example after another page hands back to it,
        ' focus returns to the first input of whichever mode is selected.
        If Me.Visible Then
            If Me.rbtnHaveKey.Checked Then
                Me.tbxProductKeyCode.Select()
                Me.tbxProductKeyCode.Focus()
            End If
            If Me.rbtnEmailMe.Checked Then
                Me.tbxFirstName.Select()
                Me.tbxFirstName.Focus()
            End If
        End If
    End Sub


    Private Sub rbtnConn1_CheckedChanged(ByVal sender As System.Object, ByVal e As EventArgs) Handles rbtnConn1.CheckedChanged
        ' Skipped while ActivationDialog is initializing, including the programmatic Checked
        ' changes made inside ActivationDialog.SetupConnections.
        If ActivationDialog.IsInitializing Then
            Return
        End If
        If Me.rbtnConn1.Checked Then
            If Not DesignerSettings.Current.ConnectionType = "1" Then
                DesignerSettings.Current.ConnectionType = "1"
                ' IsInitializing is raised around the dialog-wide refresh so that the radio
                ' changes it makes do not re-enter this handler.
                ActivationDialog.IsInitializing = True
                ActivationDialog.SetupConnections()
                ActivationDialog.IsInitializing = False
            End If
        End If
    End Sub

    Private Sub rbtnConn2_CheckedChanged(ByVal sender As System.Object, ByVal e As EventArgs) Handles rbtnConn2.CheckedChanged
        ' Mirrors rbtnConn1_CheckedChanged for ConnectionType "2". The setting is written and the
        ' dialog refreshed only when the stored type actually changes.
        If ActivationDialog.IsInitializing Then
            Return
        End If
        If Me.rbtnConn2.Checked Then
            If Not DesignerSettings.Current.ConnectionType = "2" Then
                DesignerSettings.Current.ConnectionType = "2"
                ActivationDialog.IsInitializing = True
                ActivationDialog.SetupConnections()
                ActivationDialog.IsInitializing = False
            End If
        End If
    End Sub
End Class
End Namespace
