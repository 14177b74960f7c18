' Edits the web config's SMTP mail settings and an SSL app setting, and can send a test message
' using the values currently typed. Load reads the smtp element, its network child and the SSL
' setting into the controls. OK validates the fields, writes them back into the same XML elements,
' saves the file and refreshes the main form's code editor. The test button builds an SmtpClient
' straight from the text boxes without saving anything. Load and FormClosed bracket the dialog's
' lifetime by setting MainForm.DialogIsOpen and restoring or storing the window's size and
' location.
Imports System.Xml

Namespace Designer
Partial Friend Class EmailServerSetup

#Region "Class scope variables"
    ''' <summary>
    ''' Shared by every instance, so the size and location stored by SetValues on close are
    ''' available to InitializeForm the next time the dialog opens.
    ''' </summary>
    Private Shared _sizeLoc As New DesignerUI.SizeLocationUtils
    ''' <summary>
    ''' Created once in the constructor, so Load and OK both work on the same in-memory settings.
    ''' </summary>
    Private webConfigXml As WebConfigSettings
#End Region

#Region "Default window constructor, functions"

    Friend Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.webConfigXml = New WebConfigSettings(False)

    End Sub


    ''' <summary>
    ''' Checks run in a fixed order: license, host, port present, port numeric, address, then user
    ''' name and password unless default credentials is selected. The first failure shows a message,
    ''' focuses the box and exits before any XML is touched.
    ''' </summary>
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        If (Not LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.SendEmail)) Then
            Tools.LicenseManager.ShowFeatureMessage(LicenseFeatures.Features.SendEmail)
            Exit Sub
        End If

        If (txtHost.Text = "") Then
            MessageBox.Show(Me, "Outgoing mail server field is empty. Please provide a server name.", "Missing server name")
            txtHost.Focus()
            Exit Sub
        End If

        If (txtPortNumber.Text = "") Then
            MessageBox.Show(Me, "Port Number field is empty. Please provide a port number.", "Missing port number")
            txtPortNumber.Focus()
            Exit Sub
        End If
        Dim portNumber As Integer
        ' TryParse accepts any Int32, such as 0 or 70000. The parsed number is never used, because
        ' the port is stored later as the typed text.
        If Not Integer.TryParse(txtPortNumber.Text, portNumber) Then
            MessageBox.Show(Me, "Port number has invalid characters. Please provide a valid port number", "Invalid port number")
            txtPortNumber.Focus()
            Exit Sub
        End If

        If (txtEmailAddress.Text = "") Then
            MessageBox.Show(Me, "Email address field is empty. Please provide an email address.", "Missing email address")
            txtEmailAddress.Focus()
            Exit Sub
        End If

        If (Not rbtnDefaultCredentials.Checked) Then
            If (txtUserName.Text = "") Then
                MessageBox.Show(Me, "User name field is empty. Please provide a user name.", "Missing user name")
                txtUserName.Focus()
                Exit Sub
            End If

            If (txtPassword.Text = "") Then
                MessageBox.Show(Me, "Password field is empty. Please provide a password.", "Missing password")
                txtPassword.Focus()
                Exit Sub
            End If
        End If

        Dim smtpElement As XmlElement = webConfigXml.GetMailSettingsElement("smtp")
        ' With no smtp element, the dialog stays open, nothing is saved and no message is shown.
        If IsNothing(smtpElement) Then
            Exit Sub
        End If
        smtpElement.SetAttribute("from", txtEmailAddress.Text)

        Dim networkElement As XmlElement = smtpElement("network")
        If (IsNothing(networkElement)) Then
            ' The network child is created when it is absent, so host and port always have an
            ' element to land on.
            networkElement = webConfigXml.CreateNewXmlElement("network")
            smtpElement.AppendChild(networkElement)
        End If

        networkElement.SetAttribute("host", txtHost.Text)
        networkElement.SetAttribute("port", txtPortNumber.Text)
        If (rbtnBasicAuthentication.Checked = True) Then
            networkElement.SetAttribute("userName", txtUserName.Text)
            networkElement.SetAttribute("password", txtPassword.Text)
            networkElement.SetAttribute("defaultCredentials", "false")
        Else
            ' Removing the credentials when default credentials are used keeps stale ones out of
            ' the saved file.
            networkElement.RemoveAttribute("userName")
            networkElement.RemoveAttribute("password")
            networkElement.SetAttribute("defaultCredentials", "true")
        End If

        webConfigXml.SetEmailSettingsElement("smtp", smtpElement)

        If (chbxSSL.Checked = True) Then
            webConfigXml.SetAppSetting(BaseClasses.Configuration.ApplicationSettings.ConfigurationKey.SmtpSSLEnabled, "true")
        Else
            webConfigXml.SetAppSetting(BaseClasses.Configuration.ApplicationSettings.ConfigurationKey.SmtpSSLEnabled, "false")
        End If


        ' The file is saved before the editor is refreshed, so the editor shows the new values.
        webConfigXml.Save(False)
        DesignerUI.Main.MainForm.Instance.RefreshCodeEditor(False)
        Me.DialogResult = Windows.Forms.DialogResult.OK

        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub EmailServerSetup_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        DesignerUI.Main.MainForm.DialogIsOpen = False
        _sizeLoc.SetValues(Me)
    End Sub

    Private Sub EmailServerSetup_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        DesignerUI.Main.MainForm.DialogIsOpen = True
        _sizeLoc.InitializeForm(Me)

        Dim smtpElement As XmlElement = webConfigXml.GetMailSettingsElement("smtp")
        If IsNothing(smtpElement) Then
            Exit Sub
        End If

        ' A missing attribute comes back as "", so the box is simply left empty.
        Me.txtEmailAddress.Text = GetAttributeValueByName("from", smtpElement)

        Dim networkElement As XmlElement = smtpElement("network")
        ' Without a network child, the host, port, SSL and credential controls keep their designer
        ' defaults.
        If IsNothing(networkElement) Then
            Exit Sub
        End If
        Me.txtHost.Text = GetAttributeValueByName("host", networkElement)
        Me.txtPortNumber.Text = GetAttributeValueByName("port", networkElement)
        Dim appSetting As AppSettingsItem = webConfigXml.GetAppSetting(BaseClasses.Configuration.ApplicationSettings.ConfigurationKey.SmtpSSLEnabled)
        If IsNothing(appSetting) Then
            chbxSSL.Checked = False
        ElseIf (appSetting.Value.Equals("true", StringComparison.InvariantCultureIgnoreCase)) Then
            chbxSSL.Checked = True
        Else
            chbxSSL.Checked = False
        End If

        Dim defCredentialValue As String = GetAttributeValueByName("defaultCredentials", networkElement)
        ' Any value other than "true" (in any case), including a missing attribute, selects basic
        ' authentication and loads the stored user name and password.
        If (defCredentialValue.Equals("true", StringComparison.InvariantCultureIgnoreCase)) Then
            rbtnDefaultCredentials.Checked = True
        Else
            rbtnBasicAuthentication.Checked = True
            Me.txtUserName.Text = GetAttributeValueByName("userName", networkElement)
            Me.txtPassword.Text = GetAttributeValueByName("password", networkElement)
        End If
    End Sub

    ''' <summary>
    ''' Scans the attributes and matches the name case-insensitively, returning the first match. For
    ''' example, "Host" matches a request for "host". It returns "" instead of Nothing when there is
    ''' no match, so callers can call Equals on the result directly.
    ''' </summary>
    Private Function GetAttributeValueByName(ByVal attributeName As String, ByVal xmlNode As XmlElement) As String
        Dim attribute As XmlAttribute
        For Each attribute In xmlNode.Attributes
            If (attribute.Name.Equals(attributeName, StringComparison.InvariantCultureIgnoreCase)) Then
                Return attribute.Value
            End If
        Next
        Return ""
    End Function

    Private Sub btnTest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTest.Click
        If (Not LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.SendEmail)) Then
            Tools.LicenseManager.ShowFeatureMessage(LicenseFeatures.Features.SendEmail)
            Exit Sub
        End If

        ' The original cursor is kept so the Finally block can restore it whether the send
        ' succeeds or fails.
        Dim cursor As Cursor = Me.Cursor
        Me.Cursor = Cursors.WaitCursor
        Dim msg As String = ""
        Try
            ' Int32.Parse throws on an empty or non-numeric port, and the Catch reports that the
            ' same way as an SMTP failure.
            Using smtp As New System.Net.Mail.SmtpClient(txtHost.Text, Int32.Parse(txtPortNumber.Text))
            If (chbxSSL.Checked) Then
                smtp.EnableSsl = True
            End If
            Dim credentials As System.Net.NetworkCredential = Nothing
            ' txtUserName.Enabled is tied to the default-credentials radio button by its
            ' CheckedChanged handler, so it shows which credential mode is selected.
            If txtUserName.Enabled Then
                credentials = New System.Net.NetworkCredential(txtUserName.Text, txtPassword.Text)
            Else
                credentials = System.Net.CredentialCache.DefaultNetworkCredentials
            End If
            smtp.Credentials = credentials

            Using message As New System.Net.Mail.MailMessage
            message.From = New System.Net.Mail.MailAddress(txtEmailAddress.Text)
            ' The test mail is sent from and to the same address, so the user can confirm delivery
            ' in their own inbox.
            message.To.Add(New System.Net.Mail.MailAddress(txtEmailAddress.Text))
            message.Subject = "Test"
            message.Body = "Test"
            smtp.Send(message)
            End Using
            End Using
            msg = "Test email sent successfully"
        Catch ex As Exception
            msg = "Outgoing mail server response: " + ex.Message.Trim
            If Not IsNothing(ex.InnerException) Then
                msg += vbCrLf + ex.InnerException.Message
            End If
            ' Trailing "Learn more at" text is cut from server replies, leaving only the reason
            ' for the failure.
            If (msg.EndsWith("Learn more at")) Then
                msg = msg.Replace("Learn more at", "")
            End If
        Finally
            Me.Cursor = cursor
            ' Shown from Finally, so the result appears for both success and failure.
            MessageBox.Show(msg, "Test email", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    ''' <summary>
    ''' Fires when either radio button changes, because unchecking one checks the other. It greys
    ''' out the credential fields whenever default credentials apply.
    ''' </summary>
    Private Sub rbtnDefaultCredentials_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtnDefaultCredentials.CheckedChanged
        If (rbtnDefaultCredentials.Checked) Then
            Me.lblUserName.Enabled = False
            Me.txtUserName.Enabled = False
            Me.lblPassword.Enabled = False
            Me.txtPassword.Enabled = False
        Else
            Me.lblUserName.Enabled = True
            Me.txtUserName.Enabled = True
            Me.lblPassword.Enabled = True
            Me.txtPassword.Enabled = True
        End If
    End Sub

    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHelp.Click
        DesignerUI.HelpMenuHandler.ShowHelp(Me, "EmailServerSetup")
    End Sub

    Private Sub EmailServerSetup_HelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles Me.HelpRequested
        ' Marking the event handled stops it from going further, and routing through the button
        ' means F1 and the Help button open the same topic.
        hlpevent.Handled = True
        btnHelp.PerformClick()
    End Sub
#End Region


End Class
End Namespace
