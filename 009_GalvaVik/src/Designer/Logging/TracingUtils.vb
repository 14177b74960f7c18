' Sends diagnostic trace messages to a remote logging service without blocking the caller.
' LogTracingMessage checks a per-session flag that is seeded once from DesignerSettings. On the
' first message that passes, it stores host details in SessionState. It then hands the text to a
' TracingService, which runs on its own low-priority background thread. That thread reads the
' stored SessionState values and license data, posts one entry through AddLogService, and swallows
' any failure. TurnOffTracing clears the session flag and can also remove the trace key from the
' config file.
Imports System.Threading
Imports System.Text
Imports MySql.Data.MySqlClient
Imports System.Data.OleDb
Imports System.Runtime.InteropServices
Imports System.Web

Imports Microsoft.Win32
Imports System.Net
Imports System.Security.Permissions
Imports System.Globalization


Namespace Designer.Logging


    Friend Class TracingUtils
        Friend Sub New(ByVal TheURL As String)


        End Sub

        ' made this member variable since we don't want to ask for it repeatedly
        Private Shared InfoLogged As Boolean = False

        ''' <summary>
        ''' Stores the version, network, machine, OS, framework and host application values that
        ''' TracingService.Main reads later. InfoLogged is set only after every value is stored, so
        ''' if a lookup throws, the flag stays False and the next call gathers everything again.
        ''' </summary>
        Private Shared Sub GetSessionInfoForLogging()
            If InfoLogged = False Then
                Dim DesignerVersion As String = SharedUtils.GetVersionMajorMinor()
                Dim subVersion As String = SharedUtils.GetVersionMajorMinorBuild()
                Dim DesignerFramework As String
                Dim DesignerAccessVersion As String = HostInfo.GetAccessVersion()

                Dim DesignerTempVersion As String
                ' The stored version is the major.minor text with CRLFs removed, followed by a
                ' space and the product level.
                DesignerTempVersion = DesignerVersion.Replace(vbCrLf, "") & " " & LicenseFeatures.GetProductLevel()

                SessionState.Item("DesignerVersion") = DesignerTempVersion
                SessionState.Item("DesignerSubVersion") = subVersion.Replace(vbCrLf, "")

                ' grab IP Address
                SessionState.Item("DesignerIPAddress") = HostInfo.GetIPAddress()

                SessionState.Item("DesignerMachineName") = Environment.MachineName
                SessionState.Item("DesignerMAC") = HostInfo.GetMACAddress()
                SessionState.Item("DesignerOS") = TracingOSVersion(HostInfo.GetOSVersion())

                DesignerFramework = CStr(System.Runtime.InteropServices.RuntimeEnvironment.GetSystemVersion())
                ' Worked example: GetSystemVersion returns text such as "v2.0.50727". Removing "v"
                ' gives "2.0.50727", and cutting at the last dot leaves "2.0". A value with no dot
                ' is kept whole.
                DesignerFramework = DesignerFramework.Replace("v", "")
                Dim ind As Integer = DesignerFramework.LastIndexOf(".")
                If ind >= 0 Then
                    DesignerFramework = DesignerFramework.Substring(0, ind)
                End If
                SessionState.Item("DesignerFramework") = DesignerFramework
                SessionState.Item("DesignerAccessVersion") = DesignerAccessVersion


                InfoLogged = True
            End If

        End Sub

        ''' <summary>
        ''' The tracing flag is kept in SessionState as the upper-case text "TRUE" or "FALSE".
        ''' ForceLogging lets a message through even when the flag is "FALSE". logType is passed
        ''' unchanged to the service.
        ''' </summary>
        Friend Shared Sub LogTracingMessage(Optional ByVal message As String = Nothing, Optional ByVal ForceLogging As Boolean = False, Optional ByVal logType As Integer = 1)

            ' get user's option to turn tracing on or off

            If ForceLogging = False AndAlso Not IsNothing(SessionState.Item("DesignerTracingEnabled")) Then
                ' If the flag is already set and is not "TRUE", an unforced message stops here.
                If SessionState.Item("DesignerTracingEnabled") <> "true".ToUpper(CultureInfo.InvariantCulture) Then
                    Return
                End If
            End If

            ' The first call in a session seeds the flag from
            ' DesignerSettings.Current.TraceEnabled. Later calls use the stored flag and do not
            ' reread the setting.
            If IsNothing(SessionState.Item("DesignerTracingEnabled")) Then
                If Not DesignerSettings.Current.TraceEnabled Then
                    SessionState.Item("DesignerTracingEnabled") = "false".ToUpper(CultureInfo.InvariantCulture)
                    ' With tracing disabled, a forced message still continues once the flag has
                    ' been stored.
                    If ForceLogging = False Then
                        Return
                    End If
                Else
                    SessionState.Item("DesignerTracingEnabled") = "true".ToUpper(CultureInfo.InvariantCulture)
                End If
            ElseIf SessionState.Item("DesignerTracingEnabled") <> _
                                    "true".ToUpper(CultureInfo.InvariantCulture) Then
                If ForceLogging = False Then
                    Return
                End If
            End If


            ' grab info that need be grabbed only once
            GetSessionInfoForLogging()

            ' Forced messages with any logType other than 2 get an "Environment Details" block
            ' holding the full assembly version and the application name. Each lookup has its own
            ' Try, so a failing lookup drops only its own line. If building fails before the
            ' result is assigned, the original message is kept.
            If ForceLogging = True AndAlso _
                logType <> 2 Then

                Try
                    Dim messageBuilder As StringBuilder = New StringBuilder(message)

                    Try
                        messageBuilder.AppendFormat(vbCrLf & vbCrLf & "Environment Details:")
                        messageBuilder.AppendFormat(vbCrLf & vbTab & "Assembly: {0}.", SharedUtils.GetVersionFull())
                    Catch ex As System.Exception
                    End Try

                    Try
                        messageBuilder.AppendFormat(vbCrLf & vbTab & "Application Name: {0}.", ApplicationFunctions.GetApplicationName())
                    Catch ex As System.Exception
                    End Try

                    message = messageBuilder.ToString

                Catch ex As System.Exception
                End Try
            End If

            ' The send happens on a separate thread. This method returns before the entry is
            ' posted and never sees a failure.
            Dim LoggingReq As New TracingService(message, logType)
            LoggingReq.createAndStartThread()

        End Sub

        ''' <summary>
        ''' Incremented with Interlocked.Increment in TracingService.Main, so concurrent threads get
        ''' distinct numbers; the first entry sent carries "1".
        ''' </summary>
        Friend Shared TracingSequenceNumber As Integer = 0


        Private Class TracingService

            Private Message As String
            Private _logType As Integer = 1


            Friend Sub New(ByVal msg As String)
                Message = msg

            End Sub

            Friend Sub New(ByVal msg As String, ByVal lt As Integer)
                Message = msg
                LogType = lt
            End Sub

            Friend Property LogType() As Integer
                Get
                    Return _logType
                End Get
                Set(ByVal Value As Integer)
                    _logType = Value
                End Set
            End Property

            ''' <summary>
            ''' Thread entry point. It reads the values that GetSessionInfoForLogging stored, and
            ''' LogTracingMessage runs that method before starting the thread. Any exception,
            ''' whether from the license lookups or the service call, is caught and the entry is
            ''' lost.
            ''' </summary>
            Friend Sub Main()


                Try

                    Dim UserName As String
                    Dim CultureInfoName As String
                    Dim DesignerSequenceNum As String
                    Dim SerialNumber As String
                    Dim CustomerNotes As String
                    Dim ParentName As String
                    Dim Cookie As String
                    Dim LoginDate As String

                    Dim TimeStamp As DateTime = DateTime.Now
                    ' LoginDate is the send time as two-digit month/day/year, followed by the
                    ' invariant long time pattern (24-hour HH:mm:ss).
                    LoginDate = TimeStamp.ToString("MM/dd/yy", DateTimeFormatInfo.InvariantInfo) + " " + TimeStamp.ToString("T", DateTimeFormatInfo.InvariantInfo)
                    Dim ipaddress As String = CStr(SessionState.Item("DesignerIPAddress"))

                    Dim AssemblyVersion As String = CStr(SessionState.Item("DesignerVersion"))
                    Dim subVer As String = CStr(SessionState.Item("DesignerSubVersion"))
                    Dim MName As String = CStr(SessionState.Item("DesignerMachineName"))
                    Dim MACAddress As String = CStr(SessionState.Item("DesignerMAC"))

                    Dim OSVersion As String = CStr(SessionState.Item("DesignerOS"))
                    Dim DotNetVer As String = TracingUtils.TracingdotNetInfo()

                    ParentName = "Designer"

                    Dim Msg As String = Message
                    Dim MachineKey As String = Tools.LicenseManager.GetXheoMachineKey()

                    Cookie = ""
                    CultureInfoName = System.Globalization.CultureInfo.CurrentCulture.ToString
                    UserName = ""
                    ' Numbers are taken when each thread runs. With several threads in flight,
                    ' they follow run order rather than the order of the LogTracingMessage calls.
                    DesignerSequenceNum = Interlocked.Increment(TracingSequenceNumber).ToString()
                    SerialNumber = Tools.LicenseManager.GetSerialNumber(Nothing)
                    CustomerNotes = ""

                    Dim LabUserEmail As String
                    LabUserEmail = ""
                    Dim LicenseInfo As Tools.LicenseInformation = Tools.LicenseManager.GetLicenseInfo(Nothing)
                    ' The email is sent only if it contains "@"; otherwise an empty string goes
                    ' out. CustomerNotes becomes "First Last; Company" from the license, or stays
                    ' empty when no license info is returned.
                    If Not IsNothing(LicenseInfo) Then
                        If LicenseInfo.Email.Contains("@") Then
                            LabUserEmail = LicenseInfo.Email
                        End If
                        CustomerNotes = LicenseInfo.FirstName + " " + LicenseInfo.LastName + "; " + LicenseInfo.Company
                    End If

                    Dim Tracer As New AddLogService

                    WebServiceUtils.ConfigureWebProxy(Tracer)

                    Dim gatherID As String = Tools.ActivationClient.GetNexusKey()

                    ' To pass logtype from error handling, or trace or a debugging situation
                    Tracer.AddLogEntryService(Msg, ipaddress, _
                            AssemblyVersion, MName, MACAddress, _
                            OSVersion, Cookie, DotNetVer, CultureInfoName, _
                            UserName, DesignerSequenceNum, SerialNumber, _
                            CustomerNotes, LabUserEmail, _
                            ParentName, subVer, MachineKey, LoginDate, gatherID, LogType)


                    Return

                Catch ex As Exception
                    ' just ignore it
                    Return
                End Try

            End Sub


            Friend Function createAndStartThread() As Thread
                Dim myThreadRef As Thread = createThread(Me)
                myThreadRef.Start()
                Return myThreadRef
            End Function

            ''' <summary>
            ''' Lowest priority lets other threads run first. IsBackground means the process can
            ''' exit while a send is still pending, and that entry is then dropped.
            ''' </summary>
            Friend Shared Function createThread(ByVal obj As TracingService) As Thread
                Dim myDelegate As New ThreadStart(AddressOf obj.Main)
                createThread = New Thread(myDelegate)
                createThread.Name = "TracingService" & CommonUtils.LogID(False)
                createThread.Priority = ThreadPriority.Lowest
                createThread.IsBackground = True
            End Function

        End Class
        ' End of class Service        

        Friend Shared Sub TurnOffTracing(ByVal Permanent As Boolean, Optional ByVal ReportString As String = Nothing)

            ' ReportString is logged unforced before the flag is cleared. It is therefore sent
            ' only if tracing is on for this session at that moment.
            If Not IsNothing(ReportString) Then
                LogTracingMessage(ReportString, False)
            End If

            SessionState.Item("DesignerTracingEnabled") = "false".ToUpper(CultureInfo.InvariantCulture)

            ' saving it to Designer.config does not help, as the DesignerSettings instance is
            ' not reloaded, and then saved when the Designer closes, will wipe out the trace key
            If Permanent Then
                Dim ConfigFileName As String
                Dim editor As AppSettingsEditor

                ' The file is the code path plus \Designer\Designer.config. The TraceEnabled key
                ' is removed if present, and the file is saved either way.
                ConfigFileName = SharedUtils.GetCodePath & "\Designer\Designer.config"
                editor = New AppSettingsEditor(ConfigFileName)

                Dim traceKey As AppSettingsItem = editor.Item(DesignerSettings.ConfigurationKey.TraceEnabled.ToString)
                If Not IsNothing(traceKey) Then
                    editor.Remove(traceKey)
                End If

                editor.Save()

            End If

        End Sub

        ''' <summary>
        ''' Maps long OS descriptions to short tags by substring match. "Professional" and "Home"
        ''' are tested before plain "Windows XP", because that shorter text also matches them and
        ''' would return "WinXP". Anything unmatched is returned unchanged.
        ''' </summary>
        Private Shared Function TracingOSVersion(ByVal version As String) As String

            If version.IndexOf("Windows XP Professional") >= 0 Then
                Return "WinXP-Pro"
            ElseIf version.IndexOf("Windows XP Home") >= 0 Then
                Return "WinXP-Home"
            ElseIf version.IndexOf("Windows XP") >= 0 Then
                Return "WinXP"
            ElseIf version.IndexOf("Windows 2000") >= 0 Then
                Return "Win2000"
            ElseIf version.IndexOf("Windows 2003") >= 0 Then
                Return "Win2003"
            End If

            Return version
        End Function

        Friend Shared Function TracingdotNetInfo() As String

            ' Builds four slots separated by ", ", each filled only when its check passes. With
            ' nothing detected the result is ".NET info: , , , ", so each slot keeps its position.
            Dim dotNetVer As StringBuilder = New StringBuilder(".NET info: ")

            If CommonUtils.IsFramework20Installed() Then
                dotNetVer.Append("2.0")
            End If
            dotNetVer.Append(", ")

            If CommonUtils.IsFramework35Installed() Then
                dotNetVer.Append("3.5")
            End If
            dotNetVer.Append(", ")

            If SharedUtils.IsVS2005Installed() Then
                dotNetVer.Append("VS2005")
            End If
            dotNetVer.Append(", ")

            If SharedUtils.IsVS2005Installed() Then
                dotNetVer.Append("VS2008")
            End If

            Return dotNetVer.ToString
        End Function
        ' End of class TracingUtils
    End Class
End Namespace
