' Talks to the licensing service for the designer. GetRequestInfo gathers licence fields, host
' details, registry values and cookie data into one sTR, and ServerSetup prepares an ac instance.
' The Activate, ActivateTrial, Deactivate and verify methods send that request and act on the sRC
' reply. Replies feed shared state: a returned NK key is written to the registry through
' SaveNexusKey, a positive BC updates BuildNum, and S drives the failure counter, local serial
' activation or clearing of the client key. ActivateTrial and Deactivate also adjust the stored
' connection type and state when a call throws, and RequiresActivateVerify decides from licence
' type and client key age whether a verify round trip is due.
Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Data
Imports System.IO
Imports System.Net.Sockets
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Imports System.Security.Cryptography
Imports BaseClasses
Imports System.Threading
Imports GalvaVik.Licensing
Imports GalvaVik.Designer
Imports GalvaVik.DesignerUI

Namespace Tools
Partial Friend Class ActivationClient
    Friend Enum ReturnCodeValues
        RETURN_CODE_NOVALUE
        RETURN_CODE_NO_MORE_TRIALS_AVAILABLE
        RETURN_CODE_KEY_CANNOT_BE_USED
    End Enum

    Const _defaultActivationDelayFree As Integer = 2
    Const _defaultActivationDelayPaid As Integer = 5
    Const _defaultActivationPeriod As Integer = 1

    ''' <summary>
    ''' Passed as the forBuild argument when ActivateVerifySub runs its verify call.
    ''' </summary>
    Shared VerifyForBuildFlag As Boolean
    Shared _trialRequestStr As String = "GalvaVik Designer Trial Request"
    ''' <summary>
    ''' Holds the last positive BC returned to ActivateTrial, Activate or ActivateVerify; a zero or
    ''' negative BC leaves it as it is.
    ''' </summary>
    Friend Shared BuildNum As Integer = 0
    ''' <summary>
    ''' Counts unsuccessful ActivateTrial and Activate replies across calls; CheckActivateFailure
    ''' compares it with FailLimit.
    ''' </summary>
    Shared _failCount As Integer = 0
    Shared ReadOnly FailLimit As Integer = 5
    Friend Shared ReadOnly _tooManyattempts As String = "Too many failed attempts to activate GalvaVik Designer."
    Friend Shared ReadOnly ServiceDomain As String = "acs.vendor.example"

    Private Shared ReadOnly NO_SUBSCRIPTION As String = "You do not have an active subscription"

    ''' <summary>
    ''' Each unsuccessful reply adds one to _failCount. From the fifth failure on, every further
    ''' failure shows a warning, blocks the calling thread for 60 seconds and then throws with the
    ''' too-many-attempts text. Successful replies leave the count unchanged, so the failures need
    ''' not be consecutive: fail, succeed, then fail four more times still reaches the limit.
    ''' </summary>
    Private Shared Sub CheckActivateFailure(ByVal success As Boolean)
            If Not success Then
                _failCount = _failCount + 1
                If _failCount >= FailLimit Then
                    Dim msg As String = _tooManyattempts
                    MessageBox.Show(msg + " Please wait while we check the configuration settings.", Nothing, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Thread.Sleep(60000)
                    Throw New Exception(msg)
                End If
            End If

        End Sub

    '++++++++++++++++++++++++++++++++++++++++++++++
    Friend Shared Function GetRequestInfo(ByVal Optional licInfo As LicenseInformation = Nothing, ByVal Optional webRequestID As Integer = 0) As sTR
        ' A missing licInfo is replaced by one carrying only the current serial number; if that
        ' lookup throws, the caller gets a generic exception in place of the underlying one.
        If IsNothing(licInfo) Then
            licInfo = New LicenseInformation
            Try
                licInfo.SerialNumber = LicenseManager.GetSerialNumber(Nothing)
            Catch e As Exception
                Throw New Exception("Unable to get current Serial Number")
            End Try
        End If

        ' Host details are read fresh on every call; empty IP or MAC values are sent as UNKNOWN,
        ' while the host name and host key are sent as returned.
        Dim IPAddress As String = GalvaVik.Designer.HostInfo.GetIPAddress()
        Dim MACAddress As String = GalvaVik.Designer.HostInfo.GetMACAddress()
        Dim HostName As String = GalvaVik.Designer.HostInfo.GetHostName()
        Dim HostKey As String = LicenseManager.GetXheoMachineKey()
        Dim DownloadSource As String = GetDownloadSource()
        Dim Nexus As String = GetNexusKey()
        Dim UserInfo As String = CType(GetUserInformation(), String)


        If IsNothing(IPAddress) OrElse IPAddress.Length = 0 Then
            IPAddress = "UNKNOWN"
        End If
        If IsNothing(MACAddress) OrElse MACAddress.Length = 0 Then
            MACAddress = "UNKNOWN"
        End If
        Dim encryptTrialRequest As String = LicenseManager.DoCrypto(_trialRequestStr)
        Dim visitorId As String = Nothing
        Dim promoCode As String = Nothing
        ' Fills visitorId and promoCode from browser cookie files; either one stays Nothing when
        ' no matching line is found.
        GetVisitorIdAndPromoCode(visitorId, promoCode)
        ' A promo code replaces the download source only when the registry gave no source or the
        ' default one. Example: with no Source value, GetDownloadSource returns
        ' DEFAULT_DOWNLOAD_SOURCE, so a cookie promo code X is sent as SR = X.
        If IsNothing(DownloadSource) OrElse DownloadSource.Length <= 0 OrElse DownloadSource.Equals(DEFAULT_DOWNLOAD_SOURCE) Then
            If Not IsNothing(promoCode) AndAlso promoCode.Length > 0 Then
                DownloadSource = promoCode
            End If
        End If
        Dim mrf As New sTR

        ' BD starts False here; GetVerifyRequest sets it afterwards for verify calls.
        mrf.[BD] = False
        mrf.PV2 = GalvaVik.Designer.SharedUtils.GetVersionMajorMinor()
        mrf.PV3 = GalvaVik.Designer.SharedUtils.GetVersionMajorMinorBuild()
        mrf.F = licInfo.FirstName
        mrf.L = licInfo.LastName
        mrf.C = licInfo.Company
        mrf.CC = licInfo.CountryCode
        mrf.AC = licInfo.AreaCode
        mrf.P = licInfo.Phone
        mrf.E = licInfo.Email
        mrf.K = licInfo.SerialNumber
        mrf.MA = MACAddress
        mrf.IP = IPAddress
        mrf.HK = HostKey
        mrf.O = encryptTrialRequest
        mrf.MN = HostName
        mrf.VI = visitorId
        mrf.SR = DownloadSource
        mrf.NK = Nexus
        ' The web request ID travels as text, so the default of 0 is sent as "0".
        mrf.WR = CType(webRequestID, String)
        mrf.MI = CType(GetMinutesSinceDownload(), String)
        mrf.VMT = GalvaVik.Designer.HostInfo.GetOSVersion
        mrf.VMI = UserInfo ' Machine Details
        ' UpdateSequenceCounter is called once for every request built, including requests built
        ' only for verify or deactivate calls.
        mrf.VMH = CType(LicenseManager.UpdateSequenceCounter(), String)
        ' Title and address fields are filled only for named users; otherwise they keep whatever
        ' the new sTR starts with.
        If licInfo.IsNamedUser Then
            mrf.TI = licInfo.Title
            mrf.A1 = licInfo.Address1
            mrf.A2 = licInfo.Address2
            mrf.CY = licInfo.City
            mrf.ST = licInfo.State
            mrf.ZC = licInfo.Postcode
            mrf.CN = licInfo.Country
        End If
        ' Each request built is also left in ActivationDialog.currentsTR, overwriting the previous
        ' one.
        ActivationDialog.currentsTR = mrf
        Return mrf
    End Function
    '++++++++++++++++++++++++++++++++++++++++++++++

    ' Returns a comma-separated string of the user domain and name, the remote session flag,
    ' the application name, the page and table counts and the default database name and type.
    ' This string will be encrypted prior to returning
    Private Shared Function GetUserInformation() As Object
        ' dbName and dbType stay empty when no application is open or reading the default
        ' connection throws, and a server type outside the listed cases also leaves dbType empty.
        Dim UserDomain As String = Environment.UserDomainName
        Dim UserName As String = Environment.UserName
        Dim dbName As String = ""
        Dim dbType As String = ""
        Try
            If GalvaVik.Designer.ApplicationFunctions.IsApplicationOpen Then
                Dim dbList As DatabaseConnectionList = New DatabaseConnectionList
                dbName = dbList.GetDefault.DatabaseName
                Select Case dbList.GetDefault.TypeOfServer
                    Case BaseClasses.Configuration.DatabaseConnection.ServerType.ANSI_STD
                        dbType = "ANSI"
                    Case BaseClasses.Configuration.DatabaseConnection.ServerType.MS_ACCESS
                        dbType = "Access"
                    Case BaseClasses.Configuration.DatabaseConnection.ServerType.MS_SQL_SERVER
                        dbType = "SQL Server"
                    Case BaseClasses.Configuration.DatabaseConnection.ServerType.MS_SQL_AZURE
                        dbType = "SQL Azure"
                    Case BaseClasses.Configuration.DatabaseConnection.ServerType.MYSQL
                        dbType = "MySQL"
                    Case BaseClasses.Configuration.DatabaseConnection.ServerType.ORACLE
                        dbType = "Oracle"
                    Case BaseClasses.Configuration.DatabaseConnection.ServerType.UNKNOWN
                        dbType = "Unknown"
                End Select

            End If
        Catch ex As Exception

        End Try

        Dim RDPInfo As String = ""
        Try
            If SystemInformation.TerminalServerSession Then
                RDPInfo = "RDP"
            End If

        Catch ex As Exception

        End Try

        Dim PagesCount As Integer = 0
        Dim TablesCount As Integer = 0
        ' Without a main form instance, the page and table counts are sent as 0.
        Dim myMainForm As Main.MainForm = Main.MainForm.Instance
        If Not (IsNothing(myMainForm)) Then
            PagesCount = myMainForm.NumberOfPages
            TablesCount = myMainForm.NumberOfTables
        End If

        Dim InfoStr As String = UserDomain + "\" + UserName + "," + RDPInfo + "," + GalvaVik.Designer.ApplicationFunctions.GetApplicationName() + "," + PagesCount.ToString + "," + TablesCount.ToString + "," + dbName + "," + dbType
        Return LicenseManager.DoCrypto(InfoStr)
    End Function

    '++++++++++++++++++++++++++++++++++++++
    Private Shared Function ServerSetup(ByVal server As ac, ByVal cntype As String) As String
        ' Applies the URL and proxy to the server, then maps the connection type: "1" switches off
        ' Expect100Continue process-wide and returns "2", while "2" and any other value return
        ' "1". ActivateTrial and Deactivate keep the returned value as currentConType.
        WebServiceUtils.SetServerUrl(server)
        WebServiceUtils.ConfigureWebProxy(server)
        Dim conType As String = "1"
        Select Case cntype
            Case "1" 'soap
                System.Net.ServicePointManager.Expect100Continue = False
                conType = "2"
            Case "2" 'rest
                conType = "1"
            Case Else
                conType = "1"
        End Select
        Return conType
    End Function
    '++++++++++++++++++++++++++++++++++++++

    Friend Shared Function ActivateTrial(ByVal licInfo As LicenseInformation) As sRC

        Dim RetCode As New sRC
        RetCode.[S] = False

        ' currentConType holds the stored setting until ServerSetup returns, so an exception
        ' thrown before then gives the catch block nothing to write back.
        Dim currentConType As String = DesignerSettings.Current.ConnectionType
        Dim server As ac = Nothing
        Dim isOnline As Boolean = True
        Try
            server = New ac
            ' From here on, currentConType holds the mapped value; for example, a stored "1"
            ' becomes "2".
            currentConType = ServerSetup(server, DesignerSettings.Current.ConnectionType)

            'Call the function on the Web Service proxy. The invocation actually takes 
            'place here. This is a synchronous Web Service call, so the method will 
            'block here until the Web Service returns its value.
            '--------------------------------------
            Dim trialReq As sTR = GetRequestInfo(licInfo, 0)
            RetCode = server.TR(trialReq)
            ' isOnline turns False once the service has replied, and the catch block below reads
            ' it to tell a failed call from a failure raised after a reply.
            isOnline = False
            SaveNexusKey(RetCode)   ' Save Nexus key if we got one

            If RetCode.[BC] > 0 Then
                ' The new designer has a build that does not match the first activated client
                BuildNum = RetCode.[BC]
            End If
            Main.MainForm.IsOffline = False
            Try
                ' Failure counting runs after the reply has been applied, so the failed attempt
                ' that reaches FailLimit still saves its NK key and BuildNum before the exception.
                CheckActivateFailure(RetCode.[S])
            Catch ex As Exception
                ' Resets currentConType to the stored setting before the exception reaches the
                ' outer catch.
                currentConType = DesignerSettings.Current.ConnectionType
                Throw ex
            End Try
            Return RetCode
        Catch ex As Exception
            ' Only reset the online status if this is the
            'first time an exception is encountered at this location.
            If isOnline = DesignerSettings.Current.ConnectionState Then
                ' Traced: if the call itself throws, isOnline is True and a True ConnectionState
                ' becomes False; if the failure limit throws after a reply, isOnline is False and
                ' a False ConnectionState becomes True.
                DesignerSettings.Current.ConnectionState = Not isOnline
            End If
            ' If An exception is encountered apply the online setting to the current connection
            'IFF a determination has not already been made that the server being used for the
            'connection is offline. Assume the server is offline if the previous global setting 
            'has been changed.
            If isOnline AndAlso DesignerSettings.Current.ConnectionType <> currentConType Then
                ' Runs only for exceptions raised before a reply. Example: stored type "1",
                ' ServerSetup returns "2", the call throws, so the stored type becomes "2" and the
                ' next ServerSetup maps it back to "1".
                DesignerSettings.Current.ConnectionType = currentConType
            End If
            ' The exception is logged and then rethrown, so callers still have to handle it.
            CommonUtils.LogUnhandledException(ex)
            Throw ex
        End Try


    End Function
    '++++++++++++++++++++++++++++++++++++++

    Friend Shared Function Deactivate() As sRC
        ' Passes no retry flag; the overload below makes one attempt and rethrows any exception.
        Return Deactivate(False)
    End Function

    Friend Shared Function Deactivate(ByVal cmdFlg As Boolean) As sRC
        Dim RetCode As New sRC
        RetCode.[S] = False
        Dim err As String = ""
        ' Because retryCount starts at 1, the loop condition fails after the first pass whatever
        ' cmdFlg is, so both overloads make a single attempt.
        Dim retryCount As Integer = 1
        Dim ex As Exception = Nothing
        Dim currentConType As String = DesignerSettings.Current.ConnectionType
        Dim server As ac = Nothing
        Dim isOnline As Boolean = True

        Do
            ' ex is cleared at the start of each pass, so only an exception from the last pass is
            ' rethrown.
            ex = Nothing
            Try
                server = New ac
                currentConType = ServerSetup(server, DesignerSettings.Current.ConnectionType)

                'Call the function on the Web Service proxy. The invocation actually takes 
                'place here. This is a synchronous Web Service call, so the method will 
                'block here until the Web Service returns its value.
                '--------------------------------------
                Dim trialReq As sTR = GetRequestInfo(Nothing, 0)
                RetCode = server.D(trialReq)
                ' Marks that the service replied, as in ActivateTrial; the catch block uses it in
                ' the same way.
                isOnline = False
                ' Add to Windows Event Log
                err = "GalvaVik Designer license deactivation was "
                ' The event log entry records both outcomes, with the service message appended on
                ' a new line.
                If Not RetCode.[S] Then
                    err = err + "not "
                End If
                err = err + "successful." & vbCrLf & RetCode.M
                BaseClasses.Utils.MiscUtils.LogApplicationEvent(err, EventLogEntryType.Information, True)
                SaveNexusKey(RetCode)   ' Save Nexus key if we got one

                If RetCode.[S] Then
                    ' A successful deactivation calls ActivateSerialNumber with False, whereas
                    ' Activate passes True.
                    LicenseManager.ActivateSerialNumber(False) ' reactivate local serial number
                End If

            Catch e As Exception
                ' The exception is held rather than thrown, so it is written to the event log and
                ' the unhandled-exception log before the loop condition is checked.
                ex = e
                ' Only reset the online status if this is the 
                'first time an exception is encountered at this location.
                If isOnline = DesignerSettings.Current.ConnectionState Then
                    DesignerSettings.Current.ConnectionState = Not isOnline
                End If
                ' If An exception is encountered apply the online setting to the current connection
                'IFF a determination has not already been made that the server being used for the
                'connection is offline. Assume the server is offline if the previous global setting 
                'has been changed.
                If isOnline AndAlso DesignerSettings.Current.ConnectionType <> currentConType Then
                    DesignerSettings.Current.ConnectionType = currentConType
                End If
                err = "GalvaVik Designer deactivation caused an exception." & vbCrLf & ex.Message
                BaseClasses.Utils.MiscUtils.LogApplicationEvent(err, EventLogEntryType.Error, True)
                CommonUtils.LogUnhandledException(e)
            End Try
            retryCount -= 1
        Loop While cmdFlg AndAlso Not RetCode.[S] AndAlso retryCount > 0

        If Not IsNothing(ex) Then
            ' rethrow outer exception
            Throw ex
        End If

        Return RetCode
    End Function
    '++++++++++++++++++++++++++++++++++++++
    ' Sends the licence details and web request ID to the service's A operation. A successful
    ' reply activates the local serial number; every reply counts towards the failure limit as
    ' in ActivateTrial. Exceptions go to the caller.
    Friend Shared Function Activate(ByVal licInfo As LicenseInformation, ByVal webRequestID As Integer) As sRC
        Dim server As New ac
        ' Only ServerSetup's side effects are used here; its returned type is discarded, and no
        ' stored connection setting changes if the call throws.
        ServerSetup(server, DesignerSettings.Current.ConnectionType)
        Dim RetCode As sRC = server.A(GetRequestInfo(licInfo, webRequestID))
        SaveNexusKey(RetCode)
        If RetCode.[BC] > 0 Then
            BuildNum = RetCode.[BC]
        End If
        If RetCode.[S] Then
            LicenseManager.ActivateSerialNumber(True)
        End If
        ' The failure limit is checked last, so an unsuccessful reply still saves its NK key and
        ' BC value first.
        CheckActivateFailure(RetCode.[S])
        Return RetCode
    End Function

    '++++++++++++++++++++++++++++++++++++++
    ' Asks the service's AV operation whether the activation still holds. Exceptions go to the
    ' caller.
    Friend Shared Function ActivateVerify(ByVal forBuild As Boolean, ByVal serialNumber As String) As sRC
        Dim server As New ac
        ServerSetup(server, DesignerSettings.Current.ConnectionType)
        ' Unlike Activate, the reply is not counted towards the failure limit, and a successful
        ' one does not touch the local serial number.
        Dim RetCode As sRC = server.AV(GetVerifyRequest(forBuild, serialNumber))
        SaveNexusKey(RetCode)
        If RetCode.[BC] > 0 Then
            BuildNum = RetCode.[BC]
        End If
        Return RetCode
    End Function

    ' The same request through the service's CE operation, whose reply is only yes or no.
    Friend Shared Function BuildVerify(ByVal forBuild As Boolean, ByVal serialNumber As String) As Boolean
        Dim server As New ac
        ServerSetup(server, DesignerSettings.Current.ConnectionType)
        Return server.CE(GetVerifyRequest(forBuild, serialNumber))
    End Function

    ' BD marks a check made for a build. An empty serial number sends the current licence's.
    Private Shared Function GetVerifyRequest(ByVal forBuild As Boolean, ByVal serialNumber As String) As sTR
        Dim licInfo As LicenseInformation = Nothing
        If Not String.IsNullOrEmpty(serialNumber) Then
            licInfo = New LicenseInformation
            licInfo.SerialNumber = serialNumber
        End If
        Dim request As sTR = GetRequestInfo(licInfo, 0)
        request.[BD] = forBuild
        Return request
    End Function

    '++++++++++++++++++++++++++++++++++++++
    Private Shared Property LastActivateVerify() As Date = DateAdd(DateInterval.Hour, -1, Now)

    '++++++++++++++++++++++++++++++++++++++
    Friend Shared Function RequiresActivateVerify() As Boolean
        ' Trial and subscriber licences return True at once. For other licences the answer depends
        ' on how many whole days old the client key is, compared with ActivateVerifyDays.
        Dim ActivateVerifyFlag As Boolean = False
        Dim visitorId As String = Nothing
        Dim PromoCode As String = Nothing
        GetVisitorIdAndPromoCode(visitorId, PromoCode)

        If LicenseManager.IsTrial(Nothing) OrElse LicenseManager.IsSubscriber(Nothing) Then
            Return True
        End If

        Dim ActivateVerifyDays As Integer

        If Not (IsNothing(System.Configuration.ConfigurationSettings.AppSettings.Item("ActivateVerifyDays"))) Then

            ' A configured value is capped at 1, and a non-numeric one makes Integer.Parse throw
            ' out of this method. Example: 7 becomes 1, while 0 stays 0 and makes any non-negative
            ' key age qualify.
            ActivateVerifyDays = Integer.Parse(System.Configuration.ConfigurationSettings.AppSettings.Item("ActivateVerifyDays"))
            If ActivateVerifyDays > 1 Then
                ActivateVerifyDays = 1
            End If
        Else
            ActivateVerifyDays = 1
        End If
        ' A missing licence or client key, or any failure reading the key's date, asks for a
        ' verify.
        Dim licInfo As LicenseInformation = LicenseManager.GetLicenseInfo(Nothing)
        If IsNothing(licInfo) Then
            ActivateVerifyFlag = True
        Else
            If IsNothing(licInfo.ClientKey) Then
                ActivateVerifyFlag = True
            Else
                Try
                    Dim ckString As String = licInfo.ClientKey
                    Dim ckDate As Date = LicenseManager.GetClientKeyDate(ckString)

                    Dim elapsedSpan As TimeSpan = DateTime.Now.Subtract(ckDate)
                    ' Only whole days count: a key 30 hours old gives Days = 1, so with a limit of
                    ' 1 a verify is due; at 20 hours Days is 0 and none is due.
                    Dim timeElapsed As Integer = elapsedSpan.Days
                    If timeElapsed >= ActivateVerifyDays Then
                        ActivateVerifyFlag = True
                    Else
                        ActivateVerifyFlag = False
                    End If

                Catch e As Exception
                    ActivateVerifyFlag = True
                End Try
            End If
        End If
        Return ActivateVerifyFlag
    End Function

    ' Used for build verification.
    Friend Shared Sub ActivateVerifySub()

        Try
            ' An empty serial number makes GetVerifyRequest send the current licence's serial
            ' number.
            Dim RetCode As sRC = ActivateVerify(VerifyForBuildFlag, "")
            If RetCode.[S] Then
                Exit Sub
            End If
            ' On an unsuccessful reply, the service message is kept in BuildVerifyMessage, all
            ' licensed components are cleared and the client key is saved as empty.
            BuildVerifyHasFailed = True
            BuildVerifyMessage = RetCode.[M]
            XheoLicensedComponent.ClearAll()

            LicenseManager.SaveClientKey("", True)
        Catch e As Exception
            '' no-op. If the first attempt threw exception, don't do anything
        End Try

        ' Every outcome except a successful reply resets LastActivateVerify to one hour before
        ' now, the same value it starts with; a success exits before this line.
        LastActivateVerify = DateAdd(DateInterval.Hour, -1, Now)
    End Sub

    '++++++++++++++++++++++++++++++++++++++
    Private Shared BuildVerifyHasFailed As Boolean = False
    ''' <summary>
    ''' Holds the service's message from the last unsuccessful verify in ActivateVerifySub.
    ''' </summary>
    Friend Shared BuildVerifyMessage As String = ""

    Friend Shared Function GetHostName() As String
        ' Returns the host name after passing it through DoCrypto, the same treatment
        ' GetUserInformation gives its details string.
        Return LicenseManager.DoCrypto(HostInfo.GetHostName())
    End Function

    ''' <summary>
    ''' Fallback when the registry holds no source; GetRequestInfo also lets a promo code replace a
    ''' source equal to this value.
    ''' </summary>
    Private Shared DEFAULT_DOWNLOAD_SOURCE As String = "GalvaVik"
    Friend Shared Function GetDownloadSource() As String
        Dim result As Microsoft.Win32.RegistryKey
        Dim regString As String
        regString = "Software\GalvaVik\Designer"
        ' The key is opened read-only under LocalMachine; a missing key or Source value yields the
        ' default.
        result = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(regString, False)
        If (Not IsNothing(result)) AndAlso (Not IsNothing(result.GetValue("Source"))) Then
            Return result.GetValue("Source").ToString
        End If
        Return DEFAULT_DOWNLOAD_SOURCE
    End Function
    Friend Shared Function GetDownloadTime() As String
        Dim result As Microsoft.Win32.RegistryKey
        Dim regString As String
        regString = "Software\GalvaVik\Designer"
        result = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(regString, False)
        ' InstallDateTime is returned as stored text for GetMinutesSinceDownload to parse; a
        ' missing value gives an empty string.
        If (Not IsNothing(result)) AndAlso (Not IsNothing(result.GetValue("InstallDateTime"))) Then
            Return result.GetValue("InstallDateTime").ToString
        End If
        Return ""
    End Function

    Friend Shared Function GetMinutesSinceDownload() As Integer
        Dim downloadDateTime As String = GetDownloadTime()
        If downloadDateTime <> "" Then
            Try
                Dim downloadDate As DateTime = DateTime.Parse(downloadDateTime)
                Dim elapsedSpan As TimeSpan = DateTime.Now.Subtract(downloadDate)
                ' Ages above 60000 minutes are sent as 60000; otherwise the minutes are rounded
                ' up, so 90.2 minutes gives 91. An unparsable date or no install time gives 0.
                If elapsedSpan.TotalMinutes > 60000 Then
                    Return 60000
                End If
                Dim elapsed As Integer = CInt(Math.Ceiling(elapsedSpan.TotalMinutes))
                Return elapsed
            Catch ex As Exception
                Return 0
            End Try
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Looks for the key first in the designer's registry value, then in the second registry
    ''' location, then in LicenseManager's saved copy; any exception along the way gives an empty
    ''' string.
    ''' </summary>
    Friend Shared Function GetNexusKey() As String
        Try
            Dim regString As String
            regString = "Software\GalvaVik\Designer"
            Dim result As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(regString, False)
            Dim key As String = CStr(result.GetValue("Nexus"))
            If Not IsNothing(key) AndAlso key.Length > 0 Then
                Return key
            End If
            regString = "Software\Nexus\CID"
            Dim key1 As String = Nothing
            Dim result1 As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(regString, False)
            If Not IsNothing(result1) Then
                key1 = CStr(result1.GetValue("Key"))
            End If
            If Not IsNothing(key1) AndAlso key1.Length > 0 Then
                Return key1
            End If

            Return LicenseManager.GetNexusKeySaved
        Catch ex As Exception
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' A reply without NK leaves the stored keys untouched, so a missing key in a reply does not
    ''' erase a saved one.
    ''' </summary>
    Friend Shared Sub SaveNexusKey(ByVal RetCode As sRC)
        If (IsNothing(RetCode)) Then
            Return
        End If

        If IsNothing(RetCode.NK) Then
            Return
        End If
        SaveNexusKey(RetCode.NK)
    End Sub
    '++++++++++++++++++++++++++++++++++++++

    Friend Shared Sub SaveNexusKey(ByVal nxKey As String)

        ' Null or empty keys are ignored; a usable key is written to both registry locations that
        ' GetNexusKey reads, and each key is created when it is missing.
        If IsNothing(nxKey) Then
            Return
        End If

        If nxKey.Length <= 0 Then
            Return
        End If
        ' Any registry exception ends the save silently, possibly after only the first location
        ' has been written.
        Try
            Dim regString As String
            regString = "Software\GalvaVik\Designer"
            Dim result As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(regString, True)
            If (IsNothing(result)) Then
                ' The key returned by CreateSubKey is not kept; the key is reopened as writable
                ' instead.
                Microsoft.Win32.Registry.LocalMachine.CreateSubKey(regString)
                result = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(regString, True)
            End If

            If (Not IsNothing(result)) Then
                result.SetValue("Nexus", nxKey)
            End If

            regString = "Software\Nexus\CID"
            Dim result1 As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(regString, True)
            If (IsNothing(result1)) Then
                Microsoft.Win32.Registry.LocalMachine.CreateSubKey(regString)
                result1 = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(regString, True)
            End If

            If (Not IsNothing(result1)) Then
                result1.SetValue("Key", nxKey)
            End If
        Catch ex As Exception

        End Try
    End Sub
    '++++++++++++++++++++++++++++++++++++++

    Friend Shared Sub GetVisitorIdAndPromoCode(ByRef VisitorId As String, ByRef PromoCode As String)
        ' Reads the current user's Cookies shell folder from the registry and scans each matching
        ' file line by line; any exception, including a missing folder value, leaves the outputs
        ' as they were.
        Try
            Dim regString As String
            Dim result As Microsoft.Win32.RegistryKey
            Dim cookieFolder As String

            regString = "Software\Microsoft\Windows\CurrentVersion\Explorer\Shell Folders"
            result = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(regString, False)
            cookieFolder = CStr(result.GetValue("Cookies"))
            If IsNothing(cookieFolder) OrElse cookieFolder.Length <= 0 Then
                Exit Sub
            End If

            ' Files are read in the order GetFiles returns them, so when several files hold a
            ' value, the last one read wins.
            Dim cookieFiles As String() = System.IO.Directory.GetFiles(cookieFolder, "*@www.galvavik*")

            For Each s As String In cookieFiles
                Dim cookieReader As StreamReader = File.OpenText(s)
                While cookieReader.Peek >= 0
                    Dim line As String = cookieReader.ReadLine
                    If line.StartsWith("PromoCode=") Then
                        ' 10 and 4 are the lengths of the PromoCode= and VID= prefixes, so only
                        ' the trimmed text after the equals sign is kept.
                        PromoCode = line.Substring(10).Trim
                    Else
                        If line.StartsWith("VID=") Then
                            VisitorId = line.Substring(4).Trim
                        End If
                    End If
                End While
                cookieReader.Close()
            Next s
        Catch e As Exception

        End Try
    End Sub

End Class 'ActivationClient
End Namespace
