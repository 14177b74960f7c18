' Shows a fallback dialog after a call to the license server fails during a trial request or an
' activation. It offers two ways to carry on: submit the request in a browser, or read written
' instructions. The constructor passes the mode and the server's error text to SetDialogMode,
' which stores the mode and fills every caption. Both button handlers later branch on that stored
' mode. The handlers read shared state from ActivationDialog and raise its ForceCancelFlg when the
' machine key cannot be obtained.
Option Strict On
Option Explicit On 
Namespace DesignerUI.Main

    Friend Class AlternateActivationDialog

        <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
        Friend Enum DialogMode
            ''' <summary>
            ''' TrialRequest is explicitly zero, so it is also the value of an unassigned DialogMode
            ''' field; Activate and Deactivate follow as 1 and 2.
            ''' </summary>
            TrialRequest = 0
            Activate
            Deactivate
        End Enum

        Friend Sub New(ByVal mode As DialogMode, ByVal errorMessage As String)
            MyBase.New()

            'This call is required by the Windows Form Designer.
            InitializeComponent()
            ' Must come after InitializeComponent, because SetDialogMode writes to label and
            ' button controls that the designer call creates.
            SetDialogMode(mode, errorMessage)

        End Sub

        ''' <summary>
        ''' Set only by SetDialogMode; btnOnline_Click and btnOffline_Click both choose their query
        ''' string or instruction text by this value.
        ''' </summary>
        Private _mode As DialogMode
        Private _errorMessage As String


        ' //
        ' // Set the various dialog fields based on dialog mode and error message.
        ' //
        Private Sub SetDialogMode(ByVal mode As DialogMode, ByVal errorMessage As String)
            _mode = mode

            Dim requestType As String
            Dim requestDesc As String
            ' Each mode picks a title word and a lower-case word that is reused in the instruction
            ' captions; for example, Activate yields the title "Alternate Activation Options" and
            ' the phrase "submit your activation request".
            Select Case mode
                Case DialogMode.TrialRequest
                    requestType = "Evaluation Request"
                    requestDesc = "evaluation"
                Case DialogMode.Activate
                    requestType = "Activation"
                    requestDesc = "activation"
                Case DialogMode.Deactivate
                    ' Note:  Dialog should never be called for Deactivate.
            End Select

            Me.Text = "Alternate " + requestType + " Options"

            Dim errMsg As String
            errMsg = "An error occurred when trying to contact the GalvaVik License Server,  "
            errMsg = errMsg + "which can happen if you are not connected to the Internet, or if you are behind a proxy server "
            errMsg = errMsg + "or firewall and GalvaVik Designer is unable to determine your proxy/firewall configuration."
            ' The server's error text goes after a blank line, wrapped in double quotes; for
            ' example, an errorMessage of Timed out ends the label with "Timed out" in quotes.
            errMsg = errMsg + vbNewLine + vbNewLine + """" + errorMessage + """"
            Me.lblErrorMessage.Text = errMsg

            Me.lblInstructions.Text = "As a backup, you may submit your " + requestDesc + " request in one of two ways.  Please select one of the following options."

            Me.lblOption1.Text = "Option 1: Submit Request Online"
            Me.lblOption1Instructions.Text = "If you are connected to the Internet, click here to open a browser and submit your " + requestDesc + " request online."
            Me.btnOnline.Text = "Launch Browser"

            Me.lblOption2.Text = "Option 2:  View Instructions"
            Me.lblOption2Instructions.Text = "If you are not currently connected to the Internet, click here to view instructions on submitting your " + requestDesc + " request."
            Me.btnOffline.Text = "View Instructions"

            ' Lets the form's KeyDown handler see F1 before the focused control does, so help
            ' opens whichever button has focus.
            Me.KeyPreview = True
        End Sub


        ' //
        ' // If user presses the online activation button, 
        ' // try to connect to the AcS website and start up a browser,
        ' // passing in the necessary info as parameters.
        ' //
        Private Sub btnOnline_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOnline.Click

            Dim dlg As ActivationDialog = CType(Me.Owner, ActivationDialog)

            Dim machineKey As String = ""
            Dim hostName As String = ""
            Dim downloadSrc As String = ""
            Dim url As String = ""
            Dim params As String = ""
            Dim version As String = ""

            ' The session key and host name are read in every mode, while the download source and
            ' version are read only for trial requests.
            Try
                machineKey = GalvaVik.Tools.LicenseManager.GetMachineKey(ActivationDialog.currentsTR)
                hostName = GalvaVik.Tools.ActivationClient.GetHostName()
                If Me._mode = DialogMode.TrialRequest Then
                    downloadSrc = GalvaVik.Tools.ActivationClient.GetDownloadSource
                    version = Designer.SharedUtils.GetVersionMajorMinor
                End If
            Catch ex As Exception
                Dim errormsg As String
                errormsg = "GalvaVik Designer could not retrieve your machine information.  "
                errormsg = errormsg + "Please exit and then re-start GalvaVik Designer."
                MessageBox.Show(errormsg, "Initialization Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                ActivationDialog.ForceCancelFlg = True
                Exit Sub
            End Try


            Select Case Me._mode

                Case DialogMode.TrialRequest

                    ' Contact fields come from ActivationDialog.Activate1Form and are URL-encoded
                    ' so they cannot break the query string; for example, a company of "A&B Co"
                    ' becomes "A%26B+Co".
                    Dim fName As String = System.Web.HttpUtility.UrlEncode(ActivationDialog.Activate1Form.tbxFirstName.Text)
                    Dim lName As String = System.Web.HttpUtility.UrlEncode(ActivationDialog.Activate1Form.tbxLastName.Text)
                    Dim company As String = System.Web.HttpUtility.UrlEncode(ActivationDialog.Activate1Form.tbxCompany.Text)
                    Dim ctryCode As String = System.Web.HttpUtility.UrlEncode(ActivationDialog.Activate1Form.cbCountryCode.Text)
                    Dim areaCode As String = System.Web.HttpUtility.UrlEncode(ActivationDialog.Activate1Form.tbxAreaCode.Text)
                    Dim phone As String = System.Web.HttpUtility.UrlEncode(ActivationDialog.Activate1Form.tbxPhone.Text)
                    Dim email As String = System.Web.HttpUtility.UrlEncode(ActivationDialog.Activate1Form.tbxEmailAddress.Text)

                    Dim sk As String = machineKey
                    sk = System.Web.HttpUtility.UrlEncode(sk)

                    ' Base url, dealing with the fact that it might have been saved as empty in settings file
                    url = GalvaVik.Designer.DesignerSettings.Current.ActivateTrialURL
                    ' A setting saved as Nothing or empty falls back to the built-in request page,
                    ' so url always holds a base address in this branch.
                    If IsNothing(url) OrElse url.Length = 0 Then
                        url = "http://acs.galvavik.com/AcS/Activate/RequestKey.aspx"
                    End If

                    ' params starts with "?" because it is appended directly to the base url when
                    ' the browser is launched.
                    params = "?f=" + fName + "&l=" + lName + "&c=" + company + "&cc=" + ctryCode
                    params = params + "&ac=" + areaCode + "&p=" + phone
                    params = params + "&e=" + email + "&sk=" + sk + "&hn=" + hostName + "&ver=" + version + "&src=" + downloadSrc

                Case DialogMode.Activate
                    ' Activation sends only the serial number, the encoded session key and the
                    ' host name; no contact details are included.
                    Dim sernum As String = ActivationDialog.CurrentLicenseInfo.SerialNumber
                    Dim sk As String = machineKey
                    sk = System.Web.HttpUtility.UrlEncode(sk)

                    ' Base url, dealing with the fact that it might have been saved as empty in settings file
                    url = GalvaVik.Designer.DesignerSettings.Current.ActivateOfflineURL
                    If IsNothing(url) OrElse url.Length = 0 Then
                        url = "http://acs.galvavik.com/AcS/Activate/ActivateKey.aspx"
                    End If

                    params = "?k=" + sernum + "&sk=" + sk + "&hn=" + hostName

                Case DialogMode.Deactivate
                    ' Do nothing.  This code path not hit in this release.
            End Select

            Try
                ' Setting DialogResult to OK closes the modal dialog once the browser starts. On
                ' failure, None keeps the dialog open so the user can pick the View Instructions
                ' option, as the message suggests.
                WebBrowserUtils.Browse(url + params)
                Me.DialogResult = DialogResult.OK
            Catch ex As Exception
                MessageBox.Show("Unable to launch browser:  " + ex.Message + vbNewLine + vbNewLine + "Please select the View Instructions option instead.", _
                    "Error Launching Browser", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Me.DialogResult = DialogResult.None
            End Try

        End Sub


        ' //
        ' // If user presses the offline activation button, 
        ' // write a text file that displays the session key
        ' // and gives instructions for requesting the key online,
        ' // then launch the text file in the user's default text editor.
        ' //
        Private Sub btnOffline_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOffline.Click

            ' Collects the full instruction text. Because GetMachineKey runs before any Append, a
            ' failure there leaves only the error message in the builder.
            Dim iPos As System.Text.StringBuilder = New System.Text.StringBuilder

            ' Adding ".txt" gives the temporary name a text extension, so Process.Start below
            ' opens it with whatever program the shell associates with text files.
            Dim tempFilename As String = System.IO.Path.GetTempFileName() + ".txt"
            Dim machineKey As String = ""
            Try

                machineKey = GalvaVik.Tools.LicenseManager.GetMachineKey(ActivationDialog.currentsTR)

                Select Case Me._mode

                    Case DialogMode.TrialRequest

                        iPos.Append(vbNewLine)
                        iPos.Append(vbNewLine)
                        iPos.Append("Instructions for requesting GalvaVik Designer Trial Edition Product Key")
                        iPos.Append(vbNewLine)
                        iPos.Append(vbNewLine)
                        iPos.Append(vbNewLine)

                        iPos.Append("1. On a system connected to the Internet, open a web browser and go to" + vbNewLine)
                        iPos.Append(vbNewLine)
                        iPos.Append("   http://acs.galvavik.com/AcS/Activate/RequestKey.aspx" + vbNewLine)
                        iPos.Append(vbNewLine)
                        iPos.Append(vbNewLine)

                        iPos.Append("2. Enter values for all requested fields." + vbNewLine)
                        iPos.Append(vbNewLine)
                        ' The session key printed here is the same value the online option would
                        ' send as the sk parameter; per the note below, it is tied to the current
                        ' session.
                        iPos.Append("   For the Session Key field enter:   " + machineKey + vbNewLine)
                        iPos.Append(vbNewLine)
                        iPos.Append(vbNewLine)
                        iPos.Append("   IMPORTANT NOTE: The Session Key is valid only for this session of GalvaVik Designer.  Please do not exit GalvaVik Designer.  " + vbNewLine)
                        iPos.Append("   The Activation Code emailed to you is specific to this session. If you exit GalvaVik Designer, you will need to request a new Activation Code when you restart." + vbNewLine)
                        iPos.Append(vbNewLine)
                        iPos.Append(vbNewLine)

                        iPos.Append("3. An email will be sent to you containing an Product Key and an Activation Code." + vbNewLine)
                        iPos.Append("   Enter both of these codes in the Activate dialog." + vbNewLine)

                    Case DialogMode.Activate


                        iPos.Append(vbNewLine)
                        iPos.Append(vbNewLine)
                        iPos.Append("Instructions for requesting GalvaVik Designer Activation Code")
                        iPos.Append(vbNewLine)
                        iPos.Append(vbNewLine)
                        iPos.Append(vbNewLine)

                        iPos.Append("1. On a system connected to the Internet, open a web browser and go to " + vbNewLine)
                        iPos.Append(vbNewLine)
                        iPos.Append("   http://acs.galvavik.com/AcS/Activate/ActivateKey.aspx" + vbNewLine)
                        iPos.Append(vbNewLine)
                        iPos.Append(vbNewLine)

                        iPos.Append("2. Enter values for all requested fields." + vbNewLine)
                        iPos.Append(vbNewLine)
                        iPos.Append("   For the Session Key field enter:  " + machineKey + vbNewLine)
                        iPos.Append(vbNewLine)
                        iPos.Append(vbNewLine)
                        iPos.Append("   IMPORTANT NOTE: The Session Key is valid only for this session of GalvaVik Designer.  Please do not exit GalvaVik Designer.  " + vbNewLine)
                        iPos.Append("   The Activation Code emailed to you is specific to this session. If you exit GalvaVik Designer, you will need to request a new Activation Code when you restart." + vbNewLine)
                        iPos.Append(vbNewLine)
                        iPos.Append(vbNewLine)

                        iPos.Append("3. On the response page you will be given an Activation Code." + vbNewLine)
                        iPos.Append("   To activate, enter your Product Key and the Activation Code in the Activate dialog." + vbNewLine)

                    Case DialogMode.Deactivate

                        ' Note: Dialog shouldn't even be triggered in this mode, in subsequent releases.

                End Select

            Catch ex As Exception
                Dim errormsg As String
                errormsg = "GalvaVik Designer could not retrieve your machine information.  "
                errormsg = errormsg + "Please exit and then re-start GalvaVik Designer."
                iPos.Append(errormsg)
                ActivationDialog.ForceCancelFlg = True
            End Try


            ' The file is written on every path, including the error path and Deactivate, where
            ' the text is empty.
            Designer.SharedUtils.WriteTextFile(tempFilename, iPos.ToString, False, True, "UTF8")


            ' Opening a file path with Process.Start goes through its shell association. If that
            ' fails, the message box shows the same text, so the instructions are never lost.
            Try
                ' Launch Explorer to display the textfile
                Process.Start(tempFilename)
            Catch
                MessageBox.Show(iPos.ToString, "Instructions", MessageBoxButtons.OK)
            End Try


            ' OK is set unconditionally, so the dialog closes whether or not the machine key was
            ' retrieved.
            Me.DialogResult = DialogResult.OK
        End Sub

        Private Sub btnHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnHelp.Click
            ' Every mode opens the same "Activate" help topic.
            HelpMenuHandler.ShowHelp(Me, "Activate")
        End Sub

        Private Sub Dialog_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
            ' KeyData includes modifier flags, so it equals Keys.F1 only when F1 is pressed alone;
            ' Shift+F1 gives Keys.F1 Or Keys.Shift and does not match.
            If e.KeyData = Keys.F1 Then
                If Not e.Shift AndAlso Not e.Control AndAlso Not e.Alt Then
                    Me.btnHelp.PerformClick()
                End If
            End If
        End Sub

    End Class

End Namespace
