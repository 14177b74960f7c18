' Runs one page of a multi-page activation wizard hosted by ActivationDialog: it takes a product
' key and, for keys not starting with "T", the user's contact details, then asks ActivationDialog
' to try activation. Pages switch by hiding this one, showing a sibling, and pointing the host
' form's AcceptButton and CancelButton at that sibling's buttons. State lives in ActivationDialog:
' CurrentLicenseInfo, _lastForm, ForceCancelFlg, IsInitializing and the placeholder texts. Next
' runs key checks, then ApplyProductKey; "T" keys go straight to TryActivation, others first pass
' ValidateUserInput and CollectUserInfo. Focus handlers swap each field's placeholder for an
' empty, non-italic field and back.
Namespace DesignerUI
Friend Class Activate3

    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Clears error markers first so they are not still showing when the user returns. The host's
    ''' Accept and Cancel buttons are retargeted so Enter and Esc act on the page now visible.
    ''' </summary>
    Private Sub SwitchToForm1()
        ClearValidators()

        Me.Visible = False
        ActivationDialog.Activate1Form.Visible = True
        ActivationDialog.ActivateForm.AcceptButton = ActivationDialog.Activate1Form.btnNext
        ActivationDialog.ActivateForm.CancelButton = ActivationDialog.Activate1Form.btnCancel
    End Sub

    Private Sub SwitchToForm2()
        ClearValidators()

        Me.Visible = False

        ' ActivationDialog is given the second page before that page is made visible.
        ActivationDialog.HaveActivationCodeChanged(ActivationDialog.Activate2Form)
        ActivationDialog.Activate2Form.Visible = True
        ActivationDialog.ActivateForm.AcceptButton = ActivationDialog.Activate2Form.btnNext
        ActivationDialog.ActivateForm.CancelButton = ActivationDialog.Activate2Form.btnCancel
    End Sub

    ''' <summary>
    ''' The connections panel is shown only when there is no license or its Type is not
    ''' "Enterprise", and ConnectionState is False. Example: no license, ConnectionState False,
    ''' ConnectionType "2" gives a visible panel with rbtnConn2 checked. Any ConnectionType other
    ''' than "1" checks rbtnConn2.
    ''' </summary>
    Friend Sub SetupConnections()
        Dim bState As Boolean = GalvaVik.Designer.DesignerSettings.Current.ConnectionType = "1"
        Dim license As DeployLX.Licensing.v5.SecureLicense = Tools.XheoLicensedComponent.License
        Dim bHide As Boolean = True
        If Not IsNothing(license) Then
            Select Case license.Type
                Case "Enterprise"
                    bHide = False
            End Select
        End If
        pnlConnections.Visible = bHide AndAlso Not GalvaVik.Designer.DesignerSettings.Current.ConnectionState
        ' Setting Checked raises the CheckedChanged handlers below; they ignore it while
        ' ActivationDialog.IsInitializing is True.
        rbtnConn1.Checked = bState
        rbtnConn2.Checked = Not bState

        Me.Refresh()
    End Sub

    Private Sub ClearValidators()
        errProvider.SetError(tbxFirstName, "")
        errProvider.SetError(tbxLastName, "")
        errProvider.SetError(tbxCompany, "")
        errProvider.SetError(cbCountryCode, "")
        errProvider.SetError(tbxAreaCode, "")
        errProvider.SetError(tbxPhone, "")
        errProvider.SetError(tbxEmailAddress, "")
    End Sub

    ''' <summary>
    ''' Every required field is checked in one pass so all missing fields are marked together.
    ''' seen_error gives focus only to the first failing field, in form order. Area code and title
    ''' are never required.
    ''' </summary>
    Private Function ValidateUserInput() As Boolean
        ' return: true:  validation passed
        '         false: validation failed
        Dim seen_error As Boolean = False

        ClearValidators()

        ' Trimming writes back into the boxes, so CollectUserInfo later stores the trimmed values.
        tbxFirstName.Text = tbxFirstName.Text.Trim
        tbxLastName.Text = tbxLastName.Text.Trim
        tbxCompany.Text = tbxCompany.Text.Trim
        tbxAreaCode.Text = tbxAreaCode.Text.Trim
        tbxPhone.Text = tbxPhone.Text.Trim
        tbxEmailAddress.Text = tbxEmailAddress.Text.Trim


        ' Example: empty first name and empty company both get markers, focus goes to first name,
        ' and a single message box is shown.
        If (tbxFirstName.Text = "") Then
            errProvider.SetError(tbxFirstName, "Please enter a value.")
            If Not seen_error Then
                tbxFirstName.Focus()
            End If
            seen_error = True
        End If

        If (tbxLastName.Text = "") Then
            errProvider.SetError(tbxLastName, "Please enter a value.")
            If Not seen_error Then
                tbxLastName.Focus()
            End If
            seen_error = True
        End If

        If (tbxCompany.Text = "") Then
            errProvider.SetError(tbxCompany, "Please enter a value.")
            If Not seen_error Then
                tbxCompany.Focus()
            End If
            seen_error = True
        End If

        ' Country code and phone also fail when they still hold their placeholder text, which the
        ' LostFocus handlers put back into empty fields.
        If cbCountryCode.Text = "" OrElse cbCountryCode.Text = ActivationDialog.countryCodeDefaultText Then
            errProvider.SetError(cbCountryCode, "Please enter a value.")
            If Not seen_error Then
                cbCountryCode.Focus()
            End If
            seen_error = True
        End If

        If tbxPhone.Text = "" OrElse tbxPhone.Text = ActivationDialog.phoneNumberDefaultText Then
            errProvider.SetError(tbxPhone, "Please enter a value.")
            If Not seen_error Then
                tbxPhone.Focus()
            End If
            seen_error = True
        End If

        If tbxEmailAddress.Text = "" Then
            errProvider.SetError(tbxEmailAddress, "Please enter a value.")
            If Not seen_error Then
                tbxEmailAddress.Focus()
            End If
            seen_error = True
        End If

        ' put some popup messages to help the user
        If seen_error Then
            MessageBox.Show("Please fill in all required fields.", "Missing Input", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If

        ' The email format is checked only after every required field is present, so at most one
        ' message box appears per call.
        Dim validEmail As Boolean = BaseClasses.Data.EmailColumn.ValidateEmail(tbxEmailAddress.Text, True)

        If Not validEmail Then
            errProvider.SetError(tbxEmailAddress, "Please enter a valid email address.")
            tbxEmailAddress.Focus()
            tbxEmailAddress.Select()
            MessageBox.Show("Please enter a valid email address.", "Invalid Email Address", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' The key is trimmed and upper-cased with the invariant culture before any check. It must not
    ''' be empty or the placeholder, must be exactly LicenseManager.KeyLength characters, and must
    ''' start with T11, SUB or E11. Example: lower-case "e11…" of the right length becomes "E11…"
    ''' and passes.
    ''' </summary>
    Private Function ValidateKeyCodeInput() As Boolean
        tbxProductKeyCode.Text = BaseClasses.Utils.StringUtils.InvariantUCase(tbxProductKeyCode.Text.Trim)
        errProvider.SetError(tbxProductKeyCode, "")
        Dim errMessage As String
        Dim productKey As String = tbxProductKeyCode.Text.Trim
        ' The placeholder test ignores case because the text was just upper-cased and may no
        ' longer match the placeholder exactly.
        If IsNothing(productKey) OrElse productKey.Length = 0 OrElse (String.Compare(tbxProductKeyCode.Text, ActivationDialog.productKeyDefaultText, True) = 0) Then
            errProvider.SetError(tbxProductKeyCode, "Please enter a value.")
            MessageBox.Show("Please enter a product key.", "Missing Input", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If

        errMessage = "Please enter a valid product key."
        ' validate key prefix - we don't want to let them get down into DoGeneratePartialActivationCodes if they don't have a real product key
        If productKey.Length <> GalvaVik.Tools.LicenseManager.KeyLength Then
            errProvider.SetError(tbxProductKeyCode, "Please enter a valid value.")
            MessageBox.Show(errMessage, "Invalid Input", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If

        ' The length test has already passed, so this prefix is taken from a key of the expected
        ' length.
        Dim prefix As String = productKey.Substring(0, 3)
        Select Case prefix
            Case "T11", "SUB", "E11"
            Case Else
                ' unsupported prefix.
                errProvider.SetError(tbxProductKeyCode, "Please enter a valid value.")
                MessageBox.Show(errMessage, "Invalid Input", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
        End Select
        Return True
    End Function

    ''' <summary>
    ''' A new LicenseInformation replaces ActivationDialog.CurrentLicenseInfo, dropping any
    ''' SerialNumber already set on the old object. It always returns True.
    ''' </summary>
    Private Function CollectUserInfo() As Boolean
        ' gather info from form and store in class member variable
        Dim userInfo As New GalvaVik.Tools.LicenseInformation()
        userInfo.FirstName = tbxFirstName.Text
        userInfo.LastName = tbxLastName.Text
        userInfo.Company = tbxCompany.Text
        ' The combo's bound SelectedValue is used when there is one; otherwise the typed text is
        ' stored.
        If Not IsNothing(cbCountryCode.SelectedValue) Then
            userInfo.CountryCode = cbCountryCode.SelectedValue.ToString()
        Else
            userInfo.CountryCode = cbCountryCode.Text
        End If

        userInfo.AreaCode = tbxAreaCode.Text
        userInfo.Phone = tbxPhone.Text
        userInfo.Email = tbxEmailAddress.Text
        userInfo.IsNamedUser = True
        userInfo.Title = Me.tbxTitle.Text

        ActivationDialog.CurrentLicenseInfo = userInfo

        Return True

    End Function

    ''' <summary>
    ''' Back returns to the second page only when ActivationDialog._lastForm names it; any other
    ''' value, including an unset one, goes to the first page.
    ''' </summary>
    Private Sub btnBack_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBack.Click
        Dim lastScreen As String = ActivationDialog._lastForm
        If (lastScreen = ActivationDialog.Activate2Form.Name) Then
            SwitchToForm2()
        Else
            SwitchToForm1()
        End If
    End Sub

    ''' <summary>
    ''' Order matters: the key is checked and applied before the key's first letter decides which
    ''' activation path runs.
    ''' </summary>
    Private Sub btnNext_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNext.Click
        ' validation
        ' set default values
        ' moves to next screen
        tbxProductKeyCode.Text = tbxProductKeyCode.Text.Trim
        If Not ValidateKeyCodeInput() Then
            tbxProductKeyCode.Select()
            tbxProductKeyCode.Focus()
            Return
        End If

        If Not ActivationDialog.ApplyProductKey(Me) Then
            tbxProductKeyCode.Select()
            tbxProductKeyCode.Focus()
            Return
        End If
        ' For "T" keys this is the object used by TryActivation. The other path builds a new
        ' object in CollectUserInfo, so the serial is set again below.
        ActivationDialog.CurrentLicenseInfo.SerialNumber = tbxProductKeyCode.Text

        ' Keys starting with "T" skip the contact fields entirely and pass False to TryActivation.
        If tbxProductKeyCode.Text.Substring(0, 1) = "T" Then
            If (ActivationDialog.TryActivation(Me, False)) Then
                ActivationDialog.Done(DialogResult.OK)
            Else
                ' When activation fails and ForceCancelFlg is set, the whole dialog closes with
                ' Cancel. Otherwise focus goes to the activation code box if it is enabled, else
                ' back to the key.
                If ActivationDialog.ForceCancelFlg Then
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
            Return
        End If
        If Not ValidateUserInput() Then
            Return
        End If
        If Not CollectUserInfo() Then
            Return
        End If
        ActivationDialog.CurrentLicenseInfo.SerialNumber = tbxProductKeyCode.Text
        ' The second argument is False for keys starting with "S" and True for the rest, which
        ' after key validation means E11 keys.
        If ActivationDialog.TryActivation(Me, tbxProductKeyCode.Text.Substring(0, 1) <> "S") Then
            ActivationDialog.Done(DialogResult.OK)
        Else
            If ActivationDialog.ForceCancelFlg Then
                ActivationDialog.Done(DialogResult.Cancel)
            Else
                tbxProductKeyCode.Select()
                tbxProductKeyCode.Focus()
            End If
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' user cancels activation process 
        Designer.Logging.TracingUtils.LogTracingMessage("Activate3:Cancel", False, 1)

        ActivationDialog.Done(DialogResult.Cancel)
    End Sub

    Private Sub btnHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnHelp.Click
        ' display help info for dialog
        HelpMenuHandler.ShowHelp(Me, "Activate")
    End Sub

    ''' <summary>
    ''' The match ignores case so the product key box, which holds upper-cased text after
    ''' validation, still clears its placeholder. Only an italic font is swapped for a regular one.
    ''' </summary>
    Private Overloads Sub DefaultFields_GotFocus(ByRef sender As Control, ByVal defaultText As String)
        ' clear the out disabled text fields that are by default italicised
        ' if the user hasn't already typed their own
        If String.Equals(sender.Text, defaultText, StringComparison.InvariantCultureIgnoreCase) Then
            sender.Text = ""
        End If
        Dim f As Font = sender.Font
        If f.Italic Then
            Dim f2 As New Font(f, FontStyle.Regular)
            sender.Font = f2
        End If
    End Sub

    ''' <summary>
    ''' The placeholder comes back only when the box is empty. The font is italicised before the
    ''' text is set, so placeholders always appear italic.
    ''' </summary>
    Private Overloads Sub DefaultFields_LostFocus(ByRef sender As Control, ByVal defaultText As String)
        ' if the user has deleted all the text in a textbox,
        ' put back the default text, and italicise it
        If (Not String.Equals(sender.Text, defaultText, StringComparison.InvariantCultureIgnoreCase) AndAlso sender.Text.Equals("")) Then
            Dim f As Font = sender.Font
            If Not f.Italic Then
                Dim f2 As New Font(f, FontStyle.Italic)
                sender.Font = f2
            End If
            sender.Text = defaultText
        End If
    End Sub

    ''' <summary>
    ''' Typing clears the key's error marker so it does not stay on a value the user is changing.
    ''' </summary>
    Private Sub tbxProductKeyCode_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbxProductKeyCode.TextChanged
        errProvider.SetError(tbxProductKeyCode, "")
    End Sub

    ''' <summary>
    ''' F1 opens help only when pressed without Shift, Control or Alt.
    ''' </summary>
    Private Sub Dialog_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyData = Keys.F1 AndAlso Not e.Shift AndAlso Not e.Control AndAlso Not e.Alt Then
            btnHelp.PerformClick()
        End If
    End Sub

    Private Sub cbCountryCode_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbCountryCode.GotFocus
        ' clear the out disabled text fields that are by default italicised
        DefaultFields_GotFocus(cbCountryCode, ActivationDialog.countryCodeDefaultText)
    End Sub

    Private Sub cbCountryCode_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbCountryCode.LostFocus
        DefaultFields_LostFocus(cbCountryCode, ActivationDialog.countryCodeDefaultText)
    End Sub

    Private Sub tbxAreaCode_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbxAreaCode.GotFocus
        ' clear the out disabled text fields that are by default italicised
        DefaultFields_GotFocus(tbxAreaCode, ActivationDialog.areaCodeDefaultText)
    End Sub

    Private Sub tbxAreaCode_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbxAreaCode.LostFocus
        DefaultFields_LostFocus(tbxAreaCode, ActivationDialog.areaCodeDefaultText)
    End Sub

    Private Sub tbxPhone_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbxPhone.GotFocus
        ' clear the out disabled text fields that are by default italicised
        DefaultFields_GotFocus(tbxPhone, ActivationDialog.phoneNumberDefaultText)
    End Sub

    Private Sub tbxPhone_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbxPhone.LostFocus
        DefaultFields_LostFocus(tbxPhone, ActivationDialog.phoneNumberDefaultText)
    End Sub

    Private Sub tbxProductKeyCode_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbxProductKeyCode.GotFocus
        ' clear the out disabled text fields that are by default italicised
        DefaultFields_GotFocus(tbxProductKeyCode, ActivationDialog.productKeyDefaultText)
    End Sub

    Private Sub tbxProductKeyCode_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbxProductKeyCode.LostFocus
        DefaultFields_LostFocus(tbxProductKeyCode, ActivationDialog.productKeyDefaultText)
    End Sub

    ''' <summary>
    ''' Each time this page becomes visible, focus goes to the first name box.
    ''' </summary>
    Private Sub Activate3_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        If Me.Visible Then
            tbxFirstName.Select()
            tbxFirstName.Focus()
        End If
    End Sub

    ''' <summary>
    ''' IsInitializing stops this handler from reacting to changes made by SetupConnections or by
    ''' the setup code itself. The flag is set around the SetupConnections call so the radio updates
    ''' it makes do not re-enter here. A change is saved only when the stored ConnectionType
    ''' differs.
    ''' </summary>
    Private Sub rbtnConn1_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles rbtnConn1.CheckedChanged
        If ActivationDialog.IsInitializing Then Return
        If rbtnConn1.Checked AndAlso GalvaVik.Designer.DesignerSettings.Current.ConnectionType <> "1" Then
            GalvaVik.Designer.DesignerSettings.Current.ConnectionType = "1"
            ActivationDialog.IsInitializing = True
            ActivationDialog.SetupConnections()
            ActivationDialog.IsInitializing = False
        End If
    End Sub

    ''' <summary>
    ''' This mirrors the first radio button's handler for ConnectionType "2", under the same
    ''' IsInitializing guard.
    ''' </summary>
    Private Sub rbtnConn2_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles rbtnConn2.CheckedChanged
        If ActivationDialog.IsInitializing Then Return
        If rbtnConn2.Checked AndAlso GalvaVik.Designer.DesignerSettings.Current.ConnectionType <> "2" Then
            GalvaVik.Designer.DesignerSettings.Current.ConnectionType = "2"
            ActivationDialog.IsInitializing = True
            ActivationDialog.SetupConnections()
            ActivationDialog.IsInitializing = False
        End If
    End Sub
End Class
End Namespace
