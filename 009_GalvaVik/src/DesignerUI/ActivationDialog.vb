' Hosts three step controls for product-key activation and coordinates them through shared fields.
' On load it stores itself and the steps in shared fields, shows only the first step, fills the
' country lists from an XML file, and records the serial number and license info in effect at
' startup. ApplyProductKey and TryActivation take a user control that contains children looked up
' by name. ApplyProductKey screens a key against the starting one, and TryActivation then checks
' an optional offline code and calls the activation client. When the web call fails, keys not
' starting with T or S are moved to an offline path. HaveActivationCodeChanged matches the
' activation-code box to the connection state, and FormClosing can veto a close while an offline
' activation is pending.
#Region "Imports"

Imports System.Drawing
Imports System.Drawing.FontStyle
Imports System.Windows.Forms
Imports System.ArgumentException
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Logging
Imports GalvaVik.Tools
Imports GalvaVik.DesignerUI.Main
Imports DeployLX.Licensing.v5

#End Region

Namespace DesignerUI
Partial Public Class ActivationDialog

#Region "Enumerations"


    Public Enum ActivationStatus
        AS_NONE
        AS_INVALID_FIELD
        AS_INVALID_KEY
        AS_INVALID_LEVEL
        AS_INVALID_UPDATE
        AS_SUCCESS
    End Enum

#End Region

#Region "Constructor"


    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

#End Region

#Region "Properties"

    Private Shared _isInitializing As Boolean = False
    Friend Shared Property IsInitializing() As Boolean
        Get
            Return _isInitializing
        End Get
        Set(ByVal Value As Boolean)
            _isInitializing = Value
        End Set
    End Property
    ''' <summary>
    ''' Set to the loaded dialog in Activate0_Load. Done, TryActivation and the alternate activation
    ''' dialogs use it, so any shared call made before the dialog loads finds it Nothing.
    ''' </summary>
    Friend Shared ActivateForm As ActivationDialog

    ''' <summary>
    ''' Shared references to the three step controls, assigned in Activate0_Load. InitializeUI and
    ''' SetupConnections reach the steps only through these.
    ''' </summary>
    Friend Shared Activate1Form As Activate1
    Friend Shared Activate2Form As Activate2
    Friend Shared Activate3Form As Activate3
    Private Shared _sizeLoc As New SizeLocationUtils

    Friend Shared _lastForm As String
    Private Shared _currentKey As String

    ''' <summary>
    ''' Display strings exposed through Friend. TryActivation shows connectFailed when a T or S key
    ''' fails while the settings report no connection.
    ''' </summary>
    Friend Shared productKeyDefaultText As String = "copy and paste your product key here"
    Friend Shared countryDefaultText As String = "country"
    Friend Shared countryCodeDefaultText As String = "country code"
    Friend Shared areaCodeDefaultText As String = "area/city code"
    Friend Shared phoneNumberDefaultText As String = "phone number"
    Friend Shared emailAddressDefaultText As String = "product key will be sent to this email address"
    Friend Shared emailDestinationConfirmation As String = "Product key will be emailed to "

    Friend Shared buyLink As String = "http://www.vendor.example/buy"
    Friend Shared buyString As String = "GalvaVik Store"
    Friend Shared techSupport As String = "GalvaVik Technical Support"
    Friend Shared myAccount As String = "My Account"
    Friend Shared connectFailed As String = "GalvaVik Designer was unable to establish a connection " & _
            "with the activation server when a connection is required.  " & _
            "To activate this key, your machine must be connected to the internet.  " & _
            "Please restart GalvaVik Designer and try again."

    ''' <summary>
    ''' Captured once in InitializeUI before any new key is applied. ApplyProductKey compares each
    ''' new key with this starting serial, and an empty value skips all of its edition checks.
    ''' </summary>
    Friend Shared _startingSerialNumer As String = ""
    Friend Shared _startingLicenseInfo As LicenseInformation = Nothing
    Friend Shared _lanrodexVersion As String = "Version " & SharedUtils.GetVersionFull()

    ''' <summary>
    ''' Set by TryActivation when a T or S key cannot reach the server while disconnected. Once
    ''' true, IsOfflineActivation returns False, so closing is no longer vetoed. Nothing here resets
    ''' it.
    ''' </summary>
    Friend Shared ForceCancelFlg As Boolean = False

    ''' <summary>
    ''' TryActivation reads this instance and sets its SerialNumber, and on a valid offline code its
    ''' ActivationKey, before activating.
    ''' </summary>
    Private Shared _currentLicenseInfo As New LicenseInformation
    Friend Shared Property CurrentLicenseInfo() As LicenseInformation
        Get
            Return _currentLicenseInfo
        End Get
        Set(ByVal Value As LicenseInformation)
            _currentLicenseInfo = Value
        End Set
    End Property

    ''' <summary>
    ''' Set by TryActivation to the entered key just before an alternate activation dialog is shown.
    ''' </summary>
    Friend Shared Property KeyToActivate() As String
        Get
            Return _currentKey
        End Get
        Set(ByVal value As String)
            _currentKey = value
        End Set
    End Property

    Private Shared _currentsTR As sTR
    Friend Shared Property currentsTR() As sTR
        Get
            Return _currentsTR
        End Get
        Set(ByVal Value As sTR)
            _currentsTR = Value
        End Set
    End Property
    ''' <summary>
    ''' Passed to ActivationClient.Activate on each attempt. Nothing here changes it from its
    ''' starting value of 0.
    ''' </summary>
    Private Shared _webRequestID As Integer = 0
    Friend Shared Property WebRequestID() As Integer
        Get
            Return _webRequestID
        End Get
        Set(ByVal Value As Integer)
            _webRequestID = Value
        End Set
    End Property

#End Region

#Region "Private Functions"

    ''' <summary>
    ''' Run from Activate0_Load after the shared step fields are set. It needs Activate1Form through
    ''' Activate3Form to be non-Nothing.
    ''' </summary>
    Private Sub InitializeUI()

        ' Enter and Esc on the dialog press the first step's Next and Cancel buttons.
        Me.AcceptButton = Activate1Form.btnNext
        Me.CancelButton = Activate1Form.btnCancel

        Dim dt As DataTable
        Dim ds As DataSet
        Dim dr As DataTable, newDR As DataRow
        Dim path As String
        Dim dc As DataColumn
        Dim version As String

        'Set the version and edition in the dialog.

        version = "Version " & SharedUtils.GetVersionFull()
        Activate1Form.tbxVersion.Text = version
        Activate2Form.tbxVersion.Text = version
        Activate3Form.tbxVersion.Text = version
        ' Passes the current checked state of each radio button to the first step's enable
        ' methods, so its panels match the option already selected.
        Activate1Form.EnableHaveKey(Activate1Form.rbtnHaveKey.Checked)
        Activate1Form.EnableEmailMe(Activate1Form.rbtnEmailMe.Checked)

        'Set up country codes.
        ds = New DataSet

        ' A missing or unreadable file makes ReadXml throw out of InitializeUI, and then the
        ' starting license details below are never captured. Both country combo boxes bind to the
        ' first table, showing Name and returning Code.
        path = SharedUtils.GetDesignerPath("bin", "CountryCodes.xml")
        ds.ReadXml(path)
        Activate1Form.cbCountryCode.DataSource = ds.Tables(0)
        Activate1Form.cbCountryCode.DisplayMember = "Name"
        Activate1Form.cbCountryCode.ValueMember = "Code"

        Activate3Form.cbCountryCode.DataSource = ds.Tables(0)
        Activate3Form.cbCountryCode.DisplayMember = "Name"
        Activate3Form.cbCountryCode.ValueMember = "Code"


        ' Builds a separate one-column table. Its first row is GetCountry("country"), which
        ' returns "country" unchanged. Then it adds one row per country name that contains a
        ' parenthesis, holding the text inside it. For example, "Alpha (Beta)" adds the row
        ' "Beta".
        dt = New DataTable("Country")
        dc = dt.Columns.Add("Name", Type.GetType("System.String"))
        newDR = dt.NewRow()
        newDR("Name") = GetCountry("country")
        dt.Rows.Add(newDR)
        dr = ds.Tables(0)
        Dim countryName As String
        For Each countryRow As DataRow In dr.Rows
            countryName = CStr(countryRow("Name"))
            If countryName.Contains("(") Then
                Dim newRow As DataRow = dt.NewRow
                newRow("Name") = GetCountry(countryName)
                dt.Rows.Add(newRow)
            End If
        Next

        ' Taken after the UI is wired, so ApplyProductKey can later compare new keys with the key
        ' active when the dialog opened.
        _startingSerialNumer = LicenseManager.GetSerialNumber(Nothing)
        _startingLicenseInfo = LicenseManager.GetLicenseInfo(Nothing)

        'Setup names to be displayed in activation dialogs.
        Me.SetupConnections()
    End Sub

    ''' <summary>
    ''' Forwards to each step control. TryActivation calls it again right after
    ''' ActivationClient.Activate returns, whatever the result. It throws if called before the load
    ''' handler assigns the shared fields.
    ''' </summary>
    Friend Shared Sub SetupConnections()
        Activate1Form.SetupConnections()
        Activate2Form.SetupConnections()
        Activate3Form.SetupConnections()

    End Sub

    ''' <summary>
    ''' Returns the text between the first "(" and the first ")". The input comes back unchanged
    ''' when either character is missing or "(" is at index 0. Example: in "Alpha (Beta)", "(" is at
    ''' 6 and ")" is at 11, so Substring(7, 4) gives "Beta".
    ''' </summary>
    Private Function GetCountry(ByVal txt As String) As String
        Dim text As String = txt
        Dim posstart, posend As Integer

        posstart = txt.IndexOf("(")
        posend = txt.IndexOf(")")
        If posstart > 0 AndAlso posend > 0 Then
            text = txt.Substring(posstart + 1, (posend - posstart - 1))
        End If
        Return text
    End Function

#End Region

#Region "Shared Functions"


    ''' <summary>
    ''' Builds a new Font from the control's current one only when the style differs, so repeated
    ''' calls with the same style create no fonts.
    ''' </summary>
    Friend Shared Sub SetFontStyle(ByRef sender As Control, ByVal newStyle As FontStyle)
        Dim fnt As Font
        fnt = sender.Font
        If fnt.Style <> newStyle Then
            Dim newfnt As New Font(fnt, newStyle)
            sender.Font = newfnt
        End If
    End Sub


    ''' <summary>
    ''' Setting DialogResult before Close gives a ShowDialog caller that result. Close raises
    ''' FormClosing, which may cancel the close during a pending offline activation and reset
    ''' DialogResult to None. The open flag is cleared here either way.
    ''' </summary>
    Friend Shared Sub Done(ByVal result As DialogResult)
        ActivateForm.DialogResult = result
        ActivateForm.Close()
        MainForm.DialogIsOpen = False
    End Sub

    ''' <summary>
    ''' Returns focus to the key box so the user can retype after a rejected key. The box is looked
    ''' up by name, so every control passed in must contain a child named tbxProductKeyCode.
    ''' </summary>
    Private Shared Sub GetNewProductKey(ctl as UserControl)
        ctl.Controls("tbxProductKeyCode").Select()
        ctl.Controls("tbxProductKeyCode").Focus()
    End Sub

    ''' <summary>
    ''' Screens the entered key before any server call. It returns False after showing a message
    ''' when the key is rejected; True means only that the key passed these local checks.
    ''' </summary>
    Friend Shared Function ApplyProductKey(ctl As UserControl) As Boolean
        Dim errorText As String = ""
        ' An "=" in the key is taken as a sign that the activation code was pasted into the key
        ' box.
        If ctl.Controls("tbxProductKeyCode").Text.IndexOf("=") >= 0 Then
            errorText = "The product key you entered is not the proper format for a product key. "
            errorText += "You may be trying to use the activation code as a product key. "
            errorText += "Please enter your product key in the top box and the activation code in the bottom box."
            MessageBox.Show(errorText, "Invalid Product Key", MessageBoxButtons.OK, MessageBoxIcon.Information)
            GetNewProductKey(ctl)
            Return False
        End If
        TracingUtils.LogTracingMessage("Activate:Applying Key Code", False, 1)
        ' Edition rules apply only when a serial was active at startup, and they go by first
        ' letters. A starting F or T accepts only a new key starting S or E. A starting S accepts
        ' only E. Any other starting letter rejects every new key. Example: T to S passes, S to S
        ' is rejected. The match is case-sensitive, so a lowercase "e" fails.
        If _startingSerialNumer.Length > 0 Then
            'Don't allow switching between editions that have the same trial name
            If ctl.Controls("tbxProductKeyCode").Text = _startingSerialNumer Then
                MessageBox.Show("GalvaVik Designer has already been activated with the product key you entered.", "Product Already Activated", MessageBoxButtons.OK, MessageBoxIcon.Information)
                TracingUtils.LogTracingMessage("Activate:Applying Key Code:Same Key Code", False, 1)
                GetNewProductKey(ctl)
                Return False
            Else
                Dim newKey = ctl.Controls("tbxProductKeyCode").Text
                errorText = ""
                Select Case _startingSerialNumer.Substring(0, 1)
                    Case "F", "T"         'Trial Editions
                        Select Case newKey.Substring(0, 1)
                            Case "S", "E"         'Results in Subscriber or Enterprise
                            Case Else
                                errorText = "The new product key must start with either S or E."
                        End Select
                    Case "S"         'Subscriber
                        Select Case newKey.Substring(0, 1)
                            Case "E"
                            Case Else
                                errorText = "The new product key must start with the letter E."
                        End Select
                    Case Else
                        errorText = "To replace your GalvaVik Designer key, you must uninstall GalvaVik Designer."
                End Select
                If errorText <> "" Then
                    MessageBox.Show(errorText, "Invalid Input", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    GetNewProductKey(ctl)
                    Return False
                End If
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Rewrites two known error texts. A message containing " soap " with spaces, in any case, is
    ''' wrapped with firewall advice. A message containing both "clock" and "rolled back" is
    ''' replaced by a clock warning. Anything else is returned unchanged. TryActivation picks its
    ''' branch from the word "firewall" and from whether the text changed.
    ''' </summary>
    Friend Shared Function ConvertExceptionMessage(ByVal msg As String) As String
        Dim result As String

        If msg.IndexOf(" soap ", StringComparison.InvariantCultureIgnoreCase) >= 0 Then
            Dim index As Integer = msg.IndexOf(" soap ", StringComparison.InvariantCultureIgnoreCase)
            result = "The error received was: " & msg & vbCrLf & vbCrLf & " This error may happen if your firewall or proxy server is not properly configured for HTTP/SOAP protocols.  Some firewalls have been known to remove SOAP headers.  Please check with your system administrator to see if this may be the case."
            Return result
        ElseIf msg.IndexOf("clock", StringComparison.InvariantCultureIgnoreCase) >= 0 AndAlso msg.IndexOf("rolled back", StringComparison.InvariantCultureIgnoreCase) >= 0 Then
            result = "Your system clock appears to have been modified since the last time GalvaVik Designer checked the validity of your license.  Please update your system clock to the correct current time."
            Return result
        Else
            Return msg
        End If
    End Function

    ''' <summary>
    ''' Returns True only when the activation server reports success. When offlineOK is set and the
    ''' code box is enabled, the activation code is checked locally first. When the web call fails,
    ''' the key's first letter decides the next step, and T or S keys never take the offline path.
    ''' </summary>
    Friend Shared Function TryActivation(ctl As UserControl, ByVal offlineOK As Boolean) As Boolean
        Dim defaultCursor As Cursor
        defaultCursor = Cursor.Current
        Dim errorText As String = ""
        Dim licenseInfo As LicenseInformation

        licenseInfo = CurrentLicenseInfo
        ' The entered key is written into the shared license info before any check, so it stays
        ' there even when activation fails.
        licenseInfo.SerialNumber = ctl.Controls("tbxProductKeyCode").Text

        'If checking offline activation, first check the Activation number
        'If that passes or offline check is not allowed, then attempt to activate.
        If offlineOK AndAlso ctl.Controls("tbxActivationCode").Enabled Then
            Dim ActivationCode As String = ctl.Controls("tbxActivationCode").Text.Trim()
            ' An empty code opens the alternate activation dialog, owned by ActivateForm, with a
            ' prompt, and the method stops with False.
            If String.IsNullOrEmpty(ActivationCode) Then
                ctl.Controls("tbxProductKeyCode").Focus()
                ActivationDialog.KeyToActivate = ctl.Controls("tbxProductKeyCode").Text
                errorText = "You must enter an Activation code."
                Dim size As sTR = ActivationClient.GetRequestInfo(licenseInfo, 0)
                Dim f As New GalvaVik.DesignerUI.Main.AlternateActivationDialog(GalvaVik.DesignerUI.Main.AlternateActivationDialog.DialogMode.Activate, errorText)
                f.ShowDialog(ActivateForm)
                Return False
            End If
            Dim validActivation As Boolean = False
            If Not IsNothing(ActivationCode) AndAlso ActivationCode.Length > 0 Then
                Try
                    ' A code the licensing library accepts is stored as ActivationKey, and the
                    ' flow continues to the online Activate call below. An ArgumentException from
                    ' the check is shown with its own message.
                    If LicenseManager.ValidateActivationCode(ActivationCode, licenseInfo) Then
                        licenseInfo.ActivationKey = ActivationCode
                    Else
                        errorText = "The Product key and/or Activation code you entered is not valid.  " & vbCrLf
                        errorText += "Please check that they were entered correctly."
                        MessageBox.Show(errorText, "Invalid Product key and/or Activation code", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Return False
                    End If
                Catch ex As System.ArgumentException
                    errorText = "Invalid Product key and/or Activation code"
                    MessageBox.Show(ex.Message, errorText, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Return False
                End Try
            End If
        End If
        Try
            Cursor.Current = Cursors.WaitCursor

            Dim licenseType As String = "Unknown"
            If Not IsNothing(LicenseFeatures.GetProductLevel) Then
                licenseType = LicenseFeatures.GetProductLevel()
            End If
            ' As used here, S means success, M is the message to show, and RC is a code where 2
            ' gets the "Key cannot be used." title.
            Dim sTRstatus As sRC = ActivationClient.Activate(licenseInfo, WebRequestID)
            SetupConnections()
            If sTRstatus.S Then
                MessageBox.Show(sTRstatus.M, "Activation Successful", MessageBoxButtons.OK, MessageBoxIcon.Information)
                ' First-run tracking runs only for a trial license whose recent-applications menu
                ' is empty.
                If LicenseManager.IsTrial(Nothing) Then
                    If Main.MainForm.Instance.miFile_RecentApplications.MenuItems.Count = 0 Then
                        ' I take this to be a first-run event.
                        Tracking.SaveTrack("ActivateDialog", "Activate", HostInfo.Edition)
                    End If
                End If
                ' The product level comes from the licensed component's license type, and
                ' SetFeatures(True) then applies it.
                Dim licence As SecureLicense = XheoLicensedComponent.License
                ' Subscriber licenses are treated as Enterprise.
                LicenseFeatures._productLevel = licence.Type
                If licence.Type = "Subscriber" Then LicenseFeatures._productLevel = "Enterprise"
                LicenseFeatures.SetFeatures(True)
                ' Any failure in Check508jsSetup is swallowed, so a successful activation still
                ' returns True.
                If SharedUtils.GetApplicationDirectory IsNot Nothing Then
                    Try
                        ApplicationFunctions.Check508jsSetup()
                    Catch ex As Exception
                        'OK as long as the original was saved, but if they want the latest versions, then the original would have to be removed.
                        ' Do nothing
                    End Try
                End If
                Return True
            Else
                If sTRstatus.RC = 2 Then
                    MessageBox.Show(sTRstatus.M, "Key cannot be used.", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    MessageBox.Show(sTRstatus.M, "Activation Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    TracingUtils.LogTracingMessage("Activate:Applying Key Code:Error:" & sTRstatus.M, False, 1)
                End If
                Return False
            End If
        Catch ex As System.Net.WebException
            'Trial and subscriber keys cannot be activated offline.
            Dim keyVal As String = ctl.Controls("tbxProductKeyCode").Text.Substring(0, 1)
            ' T and S keys need the server. When the settings report no connection, the user is
            ' told to restart, and ForceCancelFlg ends the close veto. Example: with no
            ' connection, key "T123" gets connectFailed, while "E123" goes on to the offline path.
            If DesignerSettings.Current.ConnectionState = False AndAlso "TS".Contains(keyVal) Then
                errorText = connectFailed
                MessageBox.Show(errorText, "Connection failure", MessageBoxButtons.OK, MessageBoxIcon.Error)
                ForceCancelFlg = True
                Return False
            End If
            TracingUtils.LogTracingMessage("Activate:Applying Key Code:Web Service Error:" & ex.Message, False, 1)
            ' Any key not starting with T or S sets offline mode on the main form, may reveal the
            ' code box, and opens the alternate dialog with the web error. It still returns False
            ' so the user can enter the code and try again.
            If "TS".Contains(keyVal) = False Then
                MainForm.IsOffline = True
                If offlineOK Then ActivationDialog.HaveActivationCodeChanged(ctl)
                ctl.Controls("tbxProductKeyCode").Focus()
                ActivationDialog.KeyToActivate = ctl.Controls("tbxProductKeyCode").Text
                Dim size As sTR = ActivationClient.GetRequestInfo(licenseInfo, 0)
                Dim f As New GalvaVik.DesignerUI.Main.AlternateActivationDialog(GalvaVik.DesignerUI.Main.AlternateActivationDialog.DialogMode.Activate, ex.Message)
                f.ShowDialog(ActivateForm)
            Else
                Dim keyValtext = "Trial"
                If keyVal = "S" Then keyValtext = "Subscriber"
                errorText = " The " & keyValtext & " key cannot be used offline." & vbCrLf & ex.Message
                MessageBox.Show(errorText, "Invalid Input", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
            Return False
        Catch ex As Exception
            'Check if network is down
            Dim keyVal As String = ctl.Controls("tbxProductKeyCode").Text.Substring(0, 1)
            ' Same connection check as for web errors, applied to any other exception.
            If DesignerSettings.Current.ConnectionState = False AndAlso "TS".Contains(keyVal) Then
                errorText = connectFailed
                MessageBox.Show(errorText, "Connection failure", MessageBoxButtons.OK, MessageBoxIcon.Error)
                ForceCancelFlg = True
                Return False
            Else
                Dim isOfflineOk As Boolean = False
                ' A text containing "firewall", as the SOAP advice does, takes the offline path
                ' for keys other than T or S. Any other changed text, the clock warning, is shown
                ' as it is. An unchanged text gets the long help about typing the key and
                ' upgrades.
                errorText = ConvertExceptionMessage(ex.Message)
                If errorText.IndexOf("firewall") >= 0 Then
                    If "TS".Contains(keyVal) = False Then
                        MainForm.IsOffline = True
                        If offlineOK Then ActivationDialog.HaveActivationCodeChanged(ctl)
                        ctl.Controls("tbxProductKeyCode").Focus()
                        ActivationDialog.KeyToActivate = ctl.Controls("tbxProductKeyCode").Text
                        Dim size As sTR = ActivationClient.GetRequestInfo(licenseInfo, 0)
                        Dim f As New GalvaVik.DesignerUI.Main.AlternateActivationDialog(GalvaVik.DesignerUI.Main.AlternateActivationDialog.DialogMode.Activate, errorText)
                        f.ShowDialog(ActivateForm)
                    End If
                    Dim keyValtext = "Trial"
                    If keyVal = "S" Then keyValtext = "Subscriber"
                    errorText = " The " & keyValtext & " key cannot be used offline." & vbCrLf & vbCrLf & errorText
                ElseIf errorText <> ex.Message Then
                    errorText = "The product key you entered could not be validated. " & vbCrLf & vbCrLf & errorText
                    isOfflineOk = True
                Else
                    errorText = "The product key you entered could not be validated. " & vbCrLf & vbCrLf & errorText & _
                        vbCrLf & vbCrLf & "If you typed the key by hand, you may have have gotten certain letters " & _
                        "and numbers mixed up such as 0 (zero) vs. the letter O (oh).  Try copy/paste instead.  If " & _
                        "you have a subscriber key, check your expiration date." & vbCrLf & vbCrLf & "If you are attempting " & _
                        "to enter a product key from an earlier version ..." & vbCrLf & vbCrLf & "    * Do you qualify for " & _
                        "a free product upgrade? Retrieve your new product key from My Account." & vbCrLf & "    * Purchase " & _
                        "an upgrade from the GalvaVik Store or contact our sales department at " & vbCrLf & "      " & _
                        "sales@vendor.example."
                End If
                MessageBox.Show(errorText, "Activation Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If
        Finally
            ' Restores the cursor saved at entry whether the Try block returns or an exception is
            ' handled.
            Cursor.Current = defaultCursor
        End Try
    End Function

    ''' <summary>
    ''' Shows and enables the code box only when the settings report no connection. pnlInfo is moved
    ''' only when that state actually flips, so repeated calls leave the layout in place. Example:
    ''' when connected, newValue is False, so the box is hidden and emptied and Back is enabled
    ''' again.
    ''' </summary>
    Friend Shared Sub HaveActivationCodeChanged(ctl as UserControl)
        Dim newValue, changed As Boolean

        newValue = Not DesignerSettings.Current.ConnectionState
        ' Compares against the box's Enabled state before the next line overwrites it.
        changed = Not newValue.Equals(ctl.Controls("tbxActivationCode").Enabled)
        ctl.Controls("tbxActivationCode").Enabled = newValue
        ctl.Controls("tbxActivationCode").Visible = newValue
        ctl.Controls("lblCode").Visible = newValue

        ctl.Controls("tbxActivationCode").Enabled = newValue

        If changed Then
            Try
                If newValue Then  'tbxActivationCode is displayed
                    ' pnlInfo takes the location of pnlDown when the box is shown and of pnlUp
                    ' when it is hidden. Any exception while moving it is ignored.
                    ctl.Controls("pnlInfo").Location = ctl.Controls("pnlDown").Location
                Else   'hidden
                    ctl.Controls("pnlInfo").Location = ctl.Controls("pnlUp").Location
                End If
            Catch ex As Exception   'won't happen ever
            End Try
        End If
        If newValue = False Then
            ctl.Controls("tbxActivationCode").Text = ""
            ' btnBack is found inside pnlButtons rather than directly on the step control.
            ctl.Controls("pnlButtons").Controls("btnBack").Enabled = True
        Else
            'If trying to activate trial or subscriber, go to top and enter in code.
            ctl.Controls("tbxActivationCode").Select()
            ctl.Controls("tbxActivationCode").Focus()
            ' Back stays disabled while the code box is shown, so the user stays on this step
            ' until the code is entered.
            ctl.Controls("pnlButtons").Controls("btnBack").Enabled = False
        End If
        ctl.Refresh()
    End Sub

#End Region

#Region "Private Functions"


    ''' <summary>
    ''' True only when the main form is offline, no forced cancel has happened, and step 2 or 3 is
    ''' visible with its code box enabled. FormClosing uses it to decide whether to warn.
    ''' </summary>
    Private Function IsOfflineActivation() As Boolean
        If Main.MainForm.IsOffline AndAlso ForceCancelFlg = False Then
            If ctlActivate2.Visible = True Then
                If ctlActivate2.tbxActivationCode.Enabled Then Return True
            End If
            If ctlActivate3.Visible = True Then
                If ctlActivate3.tbxActivationCode.Enabled Then Return True
            End If
        End If
        Return False
    End Function


    ''' <summary>
    ''' The shared fields must be set before InitializeUI, which reaches the steps only through
    ''' them. Only the first step starts visible.
    ''' </summary>
    Private Sub Activate0_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Main.MainForm.DialogIsOpen = True

        ActivateForm = Me

        Activate1Form = ctlActivate1
        ctlActivate1.Visible = True
        Activate2Form = ctlActivate2
        ctlActivate2.Visible = False
        Activate3Form = ctlActivate3
        ctlActivate3.Visible = False

        InitializeUI()
    End Sub

    Private Sub ctlActivate1_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctlActivate1.VisibleChanged
        If ctlActivate1.Visible Then
        End If
    End Sub

    ''' <summary>
    ''' Each time step 2 or 3 becomes visible, its code box is enabled exactly when the main form is
    ''' offline, which IsOfflineActivation checks later.
    ''' </summary>
    Private Sub ctlActivate2_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctlActivate2.VisibleChanged
        If ctlActivate2.Visible Then
            ctlActivate2.tbxActivationCode.Enabled = MainForm.IsOffline
        End If
    End Sub

    Private Sub ctlActivate3_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctlActivate3.VisibleChanged
        If ctlActivate3.Visible Then
            ctlActivate3.tbxActivationCode.Enabled = MainForm.IsOffline
        End If
    End Sub

    Private Sub Dialog_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown, Me.KeyDown, ctlActivate1.KeyDown, ctlActivate2.KeyDown, ctlActivate3.KeyDown
        If e.KeyData = Keys.F1 AndAlso e.Shift = False AndAlso e.Control = False AndAlso e.Alt = False Then
        End If

    End Sub


    ''' <summary>
    ''' With a pending offline activation and a Yes answer, focus returns to the key box of the
    ''' visible step 2 or 3, DialogResult is reset to None, and the close is cancelled. A No answer,
    ''' or no pending activation, lets the close go on and clears the open flag.
    ''' </summary>
    Private Sub ActivateDialog_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        'Do Not close dialog if offline active pending is enabled
        If MainForm.IsOffline Then

            If IsOfflineActivation() Then
                Dim sMsg As String
                sMsg = "Warning:  The offline activation you requested is only valid during this "
                sMsg += "session of GalvaVik Designer.  If you exit now, you will not be able to "
                sMsg += "activate GalvaVik Designer."
                sMsg += vbCrLf & vbCrLf
                sMsg += "We recommend you wait to receive the product key and the offline "
                sMsg += "activation code to the email address you provided.  Please enter this "
                sMsg += "information in the Activation code box to activate GalvaVik Designer."
                sMsg += vbCrLf & vbCrLf & "Click Yes to wait for your offline code to activate GalvaVik Designer."

                Dim result As DialogResult = MessageBox.Show(sMsg, "Offline Activation in Process", MessageBoxButtons.YesNo, MessageBoxIcon.Warning)
                If result = Windows.Forms.DialogResult.Yes Then
                    Dim ctl As UserControl = Nothing
                    If ctlActivate2.Visible Then
                      ctl = ctlActivate2
                    ElseIf ctlActivate3.Visible Then
                      ctl = ctlActivate3
                    End If
                    If Not IsNothing(ctl) Then GetNewProductKey(ctl)
                    Me.DialogResult = System.Windows.Forms.DialogResult.None
                    e.Cancel = True
                    Exit Sub
                End If
            End If
        End If
        ' OnClosing raises the older Closing event with these same arguments before the flag is
        ' cleared.
        MyBase.OnClosing(e)
        MainForm.DialogIsOpen = False
    End Sub

#End Region

End Class
End Namespace
