' Manages the local web server that hosts the application being designed: either IIS, or a
' development server process started for the application directory on a chosen port. IIS checks
' mostly run aspnet_regiis.exe through AspNetRegIIS, remove spaces and tabs from its output,
' upper-case it, and search it for the framework folder or version string. Registry and service
' probes keep their first answer in shared string fields holding Boolean.TrueString or
' FalseString, where Nothing means not yet computed. The development server's port and process id
' live on MainForm.Instance, with -1 meaning none; starting, stopping, the Exited handler and the
' port helpers all read and reset those two values. UseIIS decides which path WebServerStart,
' WebServerRunning and GetWebServerPortNumber take.
Imports System.Management
Imports System.Threading
Imports System.IO
Imports System.DirectoryServices
Imports System.Text
Imports GalvaVik.DesignerUI.Main
Imports Microsoft.Win32
Imports GalvaVik.Designer.Logging
Imports System.ServiceProcess
Imports System.Xml
Imports System.Globalization
Imports System.Windows.Forms
Imports BaseClasses.Utils

Imports System.Configuration
Imports System.Net

Imports System.Net.Sockets
Imports System.Net.Dns


Namespace Designer

	Friend Class WebServerUtils


        ''' <summary>
        ''' Source name passed to Tracking.SaveTrack, so start, stop and error entries recorded here
        ''' all carry the same location.
        ''' </summary>
        Private Shared myLocation As String = "WebServerUtils"

        ''' <summary>
        ''' Bitness used by FameworkDirectory. Only a ListVersions run of AspNetRegIIS changes it,
        ''' and only when the output names just one of the Framework and Framework64 folders; until
        ''' then it stays False.
        ''' </summary>
        Private Shared _Use64Bit As Boolean = False
        ''' <summary>
        ''' Cached IISInstalled answer as a Boolean string. Nothing means not probed yet; once set,
        ''' nothing in this class clears it, so it holds for the rest of the process.
        ''' </summary>
        Private Shared _iisInstalled As String = Nothing
		''' <summary>
		''' Cached by IISVersion only after a successful parse. A failed parse leaves it Nothing, so
		''' the registry is read again on the next call.
		''' </summary>
		Private Shared _iisVersion As System.Version = Nothing
		''' <summary>
		''' Cached IISVersionOK answer as a Boolean string. It is set only once a version has been
		''' parsed, so a missing version is retried on later calls.
		''' </summary>
		Private Shared _iisVersionOK As String = Nothing
        ''' <summary>
        ''' Nothing until IISExpressInstalled first runs. After that it holds one executable path
        ''' for each registry subkey whose file exists; an empty list means probed and nothing
        ''' found.
        ''' </summary>
        Private Shared _iisExpressPaths As ArrayList = Nothing
        ''' <summary>
        ''' Pairs of registry subkey name and executable path, rebuilt together with
        ''' _iisExpressPaths so the two lists always describe the same probe.
        ''' </summary>
        Private Shared _iisExpressVersions As New List(Of KeyValuePair(Of String, String))
		''' <summary>
		''' Operations AspNetRegIIS can run. Each member maps to exactly one command-line switch set
		''' in that method's Select Case.
		''' </summary>
		<System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
		Friend Enum AspNetRegIISOption
			InstallAndUpdateScriptmaps
			InstallRegisterOnly
			''' <summary>
			''' Uses -sn with the quoted path when a non-empty path is given, and -s on its own
			''' otherwise.
			''' </summary>
			InstallScriptmaps
			Uninstall
			ListVersions
            ListKeys
            InstallClientScripts
		End Enum

		''' <summary>
		''' Returns True only when the application's Web.config has a system.web/sessionState
		''' element whose mode attribute equals StateServer, ignoring case. A missing file, element
		''' or attribute leaves SessionState empty and gives False. A read or parse failure shows a
		''' warning and also gives False.
		''' </summary>
		Friend Shared Function ASPNetStateServiceRequired() As Boolean
			Dim SessionState As String = ""
			Dim args As String = SharedUtils.GetApplicationPath("", "Web.config", "")
			Try
				If System.IO.File.Exists(args) Then
					Dim xdoc As New XmlDocument()
					' The text comes through CacheUtils.GetFile rather than a direct file read.
					' LoadXml throws on malformed XML, and the Catch turns that into a warning.
					xdoc.LoadXml(CacheUtils.GetFile(args))
					If Not IsNothing(xdoc) Then
						Dim root As XmlElement = xdoc.DocumentElement
						If Not IsNothing(root) Then
							' Item returns the first direct child with this name, so only the
							' top-level system.web element is examined.
							Dim sysWeb As XmlElement = root.Item("system.web")
							If Not IsNothing(sysWeb) Then
								Dim sessionStateEl As XmlElement = sysWeb.Item("sessionState")
								If Not IsNothing(sessionStateEl) Then
									If Not IsNothing(sessionStateEl.Attributes.ItemOf("mode")) Then
										SessionState = sessionStateEl.Attributes.ItemOf("mode").Value
									End If
								End If
							End If
						End If
					End If
				End If
			Catch ex As Exception
				StatusMessage.Show(StatusMessage.MessageLevel.Warning, "Unable to read " + args + vbCrLf + vbCrLf + ex.Message, StatusMessage.MessagePriority.Normal, False)
				Return False
			End Try

			' Worked example: mode="StateServer" lower-cases to "stateserver" and gives True;
			' "InProc" or an empty value gives False.
			If (StringUtils.InvariantLCase(SessionState) = "stateserver") Then
				Return True
			Else
				Return False
			End If

		End Function

		Friend Shared Function ASPNetStateServiceRunning() As Boolean
			' Reading Status throws when no aspnet_state service exists, and nothing here catches
			' it, so callers see the exception.
			Dim st As ServiceController = New ServiceController("aspnet_state")
			Return (st.Status = ServiceControllerStatus.Running)
		End Function

		''' <summary>
		''' Starts aspnet_state unless it is already running and waits up to 10 seconds for it. A
		''' start failure or a timeout from WaitForStatus shows the message and returns False.
		''' Otherwise the final status is shown and the result reflects it.
		''' </summary>
		Friend Shared Function ASPNetStateServiceStart() As Boolean
			Dim st As ServiceController = New ServiceController("aspnet_state")
			If Not (st.Status = ServiceControllerStatus.Running) Then
				Try
					st.Start()
					Dim ts As System.TimeSpan = New TimeSpan(0, 0, 10)
					st.WaitForStatus(ServiceControllerStatus.Running, ts)
				Catch ex As Exception
					StatusMessage.Show(StatusMessage.MessageLevel.Information, ex.Message, StatusMessage.MessagePriority.Normal, False)
					Return False
				End Try
			End If
			' Reached both when the service was already running and after a successful wait, so
			' the user always gets a status line.
			Dim final As String = "ASP.Net State Service is " + st.Status.ToString() + "."
			StatusMessage.Show(StatusMessage.MessageLevel.Information, final, StatusMessage.MessagePriority.Normal, False)
			Return (st.Status = ServiceControllerStatus.Running)

		End Function

		''' <summary>
		''' Mirror of ASPNetStateServiceStart: stops the service unless it is already stopped, waits
		''' up to 10 seconds, and returns whether it ended up Stopped.
		''' </summary>
		Friend Shared Function ASPNetStateServiceStop() As Boolean
			Dim st As ServiceController = New ServiceController("aspnet_state")

			If Not (st.Status = ServiceControllerStatus.Stopped) Then
				Try
					st.Stop()
					Dim ts As System.TimeSpan = New TimeSpan(0, 0, 10)
					st.WaitForStatus(ServiceControllerStatus.Stopped, ts)
				Catch ex As Exception
					StatusMessage.Show(StatusMessage.MessageLevel.Information, ex.Message, StatusMessage.MessagePriority.Normal, False)
					Return False
				End Try
			End If

			Dim final As String = "ASP.Net State Service is " + st.Status.ToString() + "."
			StatusMessage.Show(StatusMessage.MessageLevel.Information, final, StatusMessage.MessagePriority.Normal, False)
			Return (st.Status = ServiceControllerStatus.Stopped)

		End Function
		''' <summary>
		''' Upper-cased framework folder that the scriptmap checks search for in aspnet_regiis
		''' output. Settings v2_0 and v3_5 both map to the v2_0 folder, and other settings use their
		''' own folder. Bitness follows _Use64Bit, so an earlier ListVersions run can change the
		''' result. Upper-casing matches the InvariantUCase applied to tool output before each
		''' IndexOf.
		''' </summary>
		Private Shared ReadOnly Property FameworkDirectory() As String
			Get

                ' v3_5 runs on the v2_0 folder here, so both settings produce the same directory.
                If (DesignerSettings.Current.FrameworkVersion = DesignerSettings.WhichFrameworkVersion.v2_0) OrElse _
                   (DesignerSettings.Current.FrameworkVersion = DesignerSettings.WhichFrameworkVersion.v3_5) Then
                    Return (StringUtils.InvariantUCase(CommonUtils.GetFrameworkDirectory(DesignerSettings.WhichFrameworkVersion.v2_0, _Use64Bit)))
                End If

				Return (StringUtils.InvariantUCase(CommonUtils.GetFrameworkDirectory(DesignerSettings.Current.FrameworkVersion, _Use64Bit)))

			End Get
		End Property
        ''' <summary>
        ''' Runs aspnet_regiis.exe with the switch for regOption and returns its standard output.
        ''' Returns "" when IIS is absent or no framework folder is found, and Nothing after an
        ''' exception, with exitCode set to -1. InstallAndUpdateScriptmaps, InstallRegisterOnly and
        ''' Uninstall, and any option whose first run exits with 1, run the tool a second time from
        ''' the folder of the other bitness. The second run's output, error text and exit code then
        ''' replace the first's. exitCode is ByRef so callers can test it.
        ''' </summary>
        Friend Shared Function AspNetRegIIS(ByVal regOption As AspNetRegIISOption, ByVal path As String, ByVal showStatusMessages As Boolean, ByRef exitCode As Integer, Optional ByVal use64bitDir As Boolean = False) As String
            ' exitCode is left untouched here, so a caller that started with 0 still reads 0
            ' together with empty output.
            If Not IISInstalled() Then Return ""

            ' Starts from the 64-bit v2_0 folder; the v4_0 and v4_5 settings switch to the 32-bit
            ' v4_0 folder.
            Dim iisRootFolder As String = CommonUtils.GetFrameworkDirectory(DesignerSettings.WhichFrameworkVersion.v2_0, True)

            If DesignerSettings.Current.FrameworkVersion = DesignerSettings.WhichFrameworkVersion.v4_0 OrElse _
           DesignerSettings.Current.FrameworkVersion = DesignerSettings.WhichFrameworkVersion.v4_5 Then
                iisRootFolder = CommonUtils.GetFrameworkDirectory(DesignerSettings.WhichFrameworkVersion.v4_0, False)
            End If

            ' GetFrameworkDirectory may give Nothing; turning it into "" reduces the later tests
            ' to a plain empty-string comparison.
            If IsNothing(iisRootFolder) Then iisRootFolder = ""

            If iisRootFolder <> "" Then
                ' This folder is kept as an override only when IIS7ApplicationManager reports IIS
                ' 7 loaded; otherwise it is cleared and the normal folder below is used.
                If Not IIS7ApplicationManager.IsIIS7Loaded() Then
                    iisRootFolder = ""
                End If
            End If

            Try
                'Local Variables
                Dim process As Process = New Process()
                Dim frameworkDir As String

                'Setup the options for the Process
                frameworkDir = CommonUtils.GetFrameworkDirectory(DesignerSettings.WhichFrameworkVersion.v2_0, False)
                If DesignerSettings.Current.FrameworkVersion = DesignerSettings.WhichFrameworkVersion.v4_0 OrElse _
                DesignerSettings.Current.FrameworkVersion = DesignerSettings.WhichFrameworkVersion.v4_5 Then
                    frameworkDir = CommonUtils.GetFrameworkDirectory(DesignerSettings.WhichFrameworkVersion.v4_0, False)
                End If
                ' Worked example: with a v2_0 or v3_5 setting and IIS 7 loaded, this swaps in the
                ' 64-bit v2_0 folder. For v4_0 or v4_5 both values are the same 32-bit v4_0
                ' folder, so nothing changes.
                If iisRootFolder <> "" Then frameworkDir = iisRootFolder '7.5.8 override

                ' A Nothing folder returns "" before the process starts, and exitCode keeps
                ' whatever the caller passed in.
                If Not IsNothing(frameworkDir) Then
                    process.StartInfo.WorkingDirectory = frameworkDir
                    process.StartInfo.FileName = frameworkDir + "\aspnet_regiis.exe"
                Else
                    Return "" 'if there is no Framework Directory then leave.
                End If
                process.EnableRaisingEvents = False
                ' UseShellExecute must be False for the output and error streams to be redirected.
                process.StartInfo.UseShellExecute = False
                process.StartInfo.RedirectStandardOutput = True
                process.StartInfo.RedirectStandardError = True
                process.StartInfo.CreateNoWindow = True
                ' e.g. ListVersions passes -lv, whose output IsAspNetRegisteredWithIIS and
                ' IsAnyAspNetRegisteredAsRoot parse, and ListKeys passes -lk for the virtual
                ' directory checks.
                Select Case regOption
                    Case AspNetRegIISOption.InstallAndUpdateScriptmaps
                        process.StartInfo.Arguments = "-i -enable"
                    Case AspNetRegIISOption.InstallRegisterOnly
                        process.StartInfo.Arguments = "-ir -enable"
                    Case AspNetRegIISOption.InstallScriptmaps
                        If Not IsNothing(path) AndAlso path.Length > 0 Then
                            ' The path is wrapped in quotes so a folder name with spaces reaches
                            ' the tool as one argument.
                            process.StartInfo.Arguments = "-sn """ + path + """"
                        Else
                            process.StartInfo.Arguments = "-s"
                        End If
                    Case AspNetRegIISOption.Uninstall
                        process.StartInfo.Arguments = "-u"
                    Case AspNetRegIISOption.InstallClientScripts
                        process.StartInfo.Arguments = "-c"
                    Case AspNetRegIISOption.ListVersions
                        process.StartInfo.Arguments = "-lv"
                    Case AspNetRegIISOption.ListKeys
                        process.StartInfo.Arguments = "-lk"
                End Select

                'Run the process.
                process.Start()
                Dim StandardOutput As System.IO.StreamReader = process.StandardOutput
                Dim StandardError As System.IO.StreamReader = process.StandardError
                Dim ErrorText As New StringBuilder(1024)
                Dim OutputText As New StringBuilder(1024)
                ' ReadToEnd on standard output returns only when the tool closes that stream, and
                ' standard error is then read the same way. WaitForExit(50) polls until exit, and
                ' the reads after the loop collect anything still buffered.
                While Not process.HasExited()
                    OutputText.Append(StandardOutput.ReadToEnd())
                    ErrorText.Append(StandardError.ReadToEnd())
                    process.WaitForExit(50)
                End While
                OutputText.Append(StandardOutput.ReadToEnd())
                ErrorText.Append(StandardError.ReadToEnd())
                Dim output As String = OutputText.ToString()
                Dim errtext As String = ErrorText.ToString()
                ' ExitCode is read before Close, because Close releases the process handle that
                ' ExitCode depends on.
                exitCode = process.ExitCode
                StandardOutput.Close()
                StandardError.Close()
                process.Close()

                ' Retry condition: an exit code of 1 on any option, or always for the install,
                ' register-only and uninstall options. e.g. Uninstall exiting with 0 still runs a
                ' second time from the folder of the other bitness.
                If exitCode = 1 OrElse (regOption = AspNetRegIISOption.InstallAndUpdateScriptmaps OrElse _
                                        regOption = AspNetRegIISOption.InstallRegisterOnly OrElse _
                                        regOption = AspNetRegIISOption.Uninstall) Then

                    ' Flips the optional argument, False by default, so the retry uses the
                    ' opposite bitness. Because it is ByVal, the change stays inside this call.
                    use64bitDir = Not use64bitDir

                    'Local Variables
                    Dim process2 As Process = New Process()
                    Dim otherFrameworkDir As String

                    'Setup the options for the Process
                    otherFrameworkDir = CommonUtils.GetFrameworkDirectory(DesignerSettings.WhichFrameworkVersion.v2_0, use64bitDir)
                    ' Unlike the first run, a v4_5 setting resolves to its own v4_5 folder here
                    ' rather than to v4_0.
                    If DesignerSettings.Current.FrameworkVersion = DesignerSettings.WhichFrameworkVersion.v4_0 Then
                        otherFrameworkDir = CommonUtils.GetFrameworkDirectory(DesignerSettings.WhichFrameworkVersion.v4_0, use64bitDir)
                    End If
                    If DesignerSettings.Current.FrameworkVersion = DesignerSettings.WhichFrameworkVersion.v4_5 Then
                        otherFrameworkDir = CommonUtils.GetFrameworkDirectory(DesignerSettings.WhichFrameworkVersion.v4_5, use64bitDir)
                    End If

                    ' If no folder of the other bitness exists, the first run's output, error text
                    ' and exit code are kept.
                    If Not IsNothing(otherFrameworkDir) Then
                        process2.StartInfo.WorkingDirectory = otherFrameworkDir
                        process2.StartInfo.FileName = otherFrameworkDir + "\aspnet_regiis.exe"
                        process2.EnableRaisingEvents = False
                        process2.StartInfo.UseShellExecute = False
                        process2.StartInfo.RedirectStandardOutput = True
                        process2.StartInfo.RedirectStandardError = True
                        process2.StartInfo.CreateNoWindow = True
                        ' Same switch mapping as the first run, so both runs perform the same
                        ' operation.
                        Select Case regOption
                            Case AspNetRegIISOption.InstallAndUpdateScriptmaps
                                process2.StartInfo.Arguments = "-i -enable"
                            Case AspNetRegIISOption.InstallRegisterOnly
                                process2.StartInfo.Arguments = "-ir -enable"
                            Case AspNetRegIISOption.InstallScriptmaps
                                If Not IsNothing(path) AndAlso path.Length > 0 Then
                                    process2.StartInfo.Arguments = "-sn """ + path + """"
                                Else
                                    process2.StartInfo.Arguments = "-s"
                                End If
                            Case AspNetRegIISOption.Uninstall
                                process2.StartInfo.Arguments = "-u"
                            Case AspNetRegIISOption.InstallClientScripts
                                process2.StartInfo.Arguments = "-c"
                            Case AspNetRegIISOption.ListVersions
                                process2.StartInfo.Arguments = "-lv"
                            Case AspNetRegIISOption.ListKeys
                                process2.StartInfo.Arguments = "-lk"
                        End Select
                        'Run the process.
                        process2.Start()
                        Dim StandardOutput2 As System.IO.StreamReader = process2.StandardOutput
                        Dim StandardError2 As System.IO.StreamReader = process2.StandardError
                        Dim ErrorText2 As New StringBuilder(1024)
                        Dim OutputText2 As New StringBuilder(1024)
                        While Not process2.HasExited()
                            OutputText2.Append(StandardOutput2.ReadToEnd())
                            ErrorText2.Append(StandardError2.ReadToEnd())
                            process2.WaitForExit(50)
                        End While
                        OutputText2.Append(StandardOutput2.ReadToEnd())
                        ErrorText2.Append(StandardError2.ReadToEnd())
                        ' The retry's results replace the first run's entirely, so the returned
                        ' text and exitCode describe only the last run.
                        output = OutputText2.ToString()
                        errtext = ErrorText2.ToString()
                        exitCode = process2.ExitCode
                        StandardOutput2.Close()
                        StandardError2.Close()
                        process2.Close()

                    End If '"If Not IsNothing(otherFrameworkDir)"

                End If '"If exitCode = 1 OrElse (...)"

                ' Empty output skips the bitness detection and the exit-code handling below; error
                ' text is still handled after this block.
                If output.Length > 0 Then
                    If regOption = AspNetRegIISOption.ListVersions Then
                        ' Bitness detection from the listed install paths. Output naming only
                        ' ...\Framework64\... sets _Use64Bit True; output naming only
                        ' ...\Framework\... sets it False; output naming both, or neither, leaves
                        ' it unchanged. "framework" followed by a slash can't match inside
                        ' "framework64", so the two tests don't overlap.
                        If output.ToLower(CultureInfo.InvariantCulture).Contains("framework64") AndAlso _
                        Not (output.ToLower(CultureInfo.InvariantCulture).Contains("framework" + "\"c) OrElse _
                        output.ToLower(CultureInfo.InvariantCulture).Contains("framework" + "/"c)) Then
                            _Use64Bit = True

                        ElseIf Not output.ToLower(CultureInfo.InvariantCulture).Contains("framework64") Then
                            If output.ToLower(CultureInfo.InvariantCulture).Contains("framework" + "\"c) OrElse _
                            output.ToLower(CultureInfo.InvariantCulture).Contains("framework" + "/"c) Then
                                _Use64Bit = False

                            End If
                        End If

                    End If

                    ' An exit code of 1 that remains after the retry creates a virtual directory
                    ' for the application's name and directory. This happens only when the tool
                    ' produced some output.
                    If exitCode = 1 Then
                        CreateVirtualDirectory(ApplicationFunctions.GetApplicationName(), SharedUtils.GetApplicationDirectory(), "", "", "")
                    End If

                    If Not exitCode = 0 Then
                        ' Non-zero exit codes log the output as an error trace; a zero exit code
                        ' logs nothing.
                        GalvaVik.Designer.Logging.TracingUtils.LogTracingMessage("Error: " + output, False, 1)
                    End If
                End If
                ' Error text is logged only with a non-zero exit code, but it is shown to the user
                ' whenever showStatusMessages is set. The replacements turn each CRLF into an HTML
                ' break plus indentation and drop any stray LF or CR; e.g. "a" CRLF "b" becomes
                ' "a<br>      b".
                If errtext.Length > 0 Then
                    If Not exitCode = 0 Then
                        GalvaVik.Designer.Logging.TracingUtils.LogTracingMessage("Error: " + errtext, False, 1)
                    End If
                    If showStatusMessages Then
                        StatusMessage.Show(StatusMessage.MessageLevel.InternalError, errtext.Replace(vbCrLf, "<br>      ").Replace(vbLf, "").Replace(vbCr, ""), StatusMessage.MessagePriority.Normal, False)
                    End If
                End If
                Return output
            Catch ex As Exception
                Dim msg As String = ex.Message
                If (showStatusMessages) Then
                    StatusMessage.Show(StatusMessage.MessageLevel.InternalError, "Error: " + msg, StatusMessage.MessagePriority.Normal, False)
                End If
                exitCode = -1
                ' Nothing, not "", marks an exception. Callers use the text only after checking
                ' exitCode = 0, and the -1 set here fails that check.
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Creates an application under site 1's root in the IIS metabase through ADSI, but only
        ''' when the AppIsolated schema syntax is not BOOLEAN; otherwise it does nothing. An
        ''' existing child named AppName is deleted first. A physical folder created by this call is
        ''' removed again if any later step fails, and the exception is rethrown to the caller.
        ''' </summary>
        Private Shared Sub CreateVirtualDir(ByVal WebSite As String, ByVal AppName As String, ByVal Path As String)
            'Local Variables
            Dim IIS As System.DirectoryServices.DirectoryEntry
            Dim webRoot As System.DirectoryServices.DirectoryEntry
            Dim newApp As System.DirectoryServices.DirectoryEntry
            Dim item As System.DirectoryServices.DirectoryEntry
            Dim bDirCreated As Boolean
            Dim AppCreationIsBoolean As Boolean

            'Check whether the AppIsolated property is boolean (will not be on Windows 2000 Server)
            IIS = New System.DirectoryServices.DirectoryEntry("IIS://" + WebSite + "/Schema/AppIsolated")
            ' Runs before the Try, so a failure here propagates before any folder has been
            ' created.
            AppCreationIsBoolean = CBool(IIS.Properties("Syntax").Value.ToString.ToUpper = "BOOLEAN")
            IIS.Dispose()

            'Set the application protection only when the syntax is not boolean
            If Not AppCreationIsBoolean Then
                Try
                    'Bind to IIS directory
                    webRoot = New System.DirectoryServices.DirectoryEntry("IIS://" + WebSite + "/W3SVC/1/Root")
                    'Create the directory if it doesn't exist
                    If Not System.IO.Directory.Exists(Path) Then
                        System.IO.Directory.CreateDirectory(Path)
                        ' Records that this call made the folder, so the Catch deletes only a
                        ' folder it created and never one that already existed.
                        bDirCreated = True
                    End If
                    'Delete the App if it exists
                    For Each item In webRoot.Children
                        If item.Name = AppName Then
                            ' Deletes through the parent's Delete method using the child's schema
                            ' class. Exit For stops after the first match, so the loop does not
                            ' continue over the changed Children collection.
                            webRoot.Invoke("Delete", New String() {item.SchemaClassName, AppName})
                            webRoot.CommitChanges()
                            Exit For
                        End If
                    Next
                    'Create the App , AppPoolId, and CharacterSet
                    newApp = webRoot.Children.Add(AppName, "IIsWebVirtualDir")
                    ' Each property is set through index 0 of its value collection. Nothing
                    ' reaches the metabase until CommitChanges runs.
                    newApp.Properties("Path")(0) = Path
                    newApp.Properties("AppFriendlyName")(0) = AppName
                    newApp.Properties("EnableDirBrowsing")(0) = False
                    newApp.Properties("AccessRead")(0) = True
                    newApp.Properties("AccessExecute")(0) = True
                    newApp.Properties("AccessWrite")(0) = False
                    newApp.Properties("AccessScript")(0) = True
                    newApp.Properties("AuthNTLM")(0) = True
                    newApp.Properties("EnableDefaultDoc")(0) = True
                    newApp.Properties("DefaultDoc")(0) = "default.htm,default.aspx,default.asp"
                    newApp.Properties("AspEnableParentPaths")(0) = True
                    newApp.CommitChanges()
                    ' AppCreate is invoked after CommitChanges, so the directory entry already
                    ' exists when it is turned into an application.
                    newApp.Invoke("AppCreate", New Object() {1})
                Catch Ex As Exception
                    If bDirCreated Then
                        ' Directory.Delete without recursion removes only an empty folder, which a
                        ' folder created moments earlier by this call is.
                        System.IO.Directory.Delete(Path)
                    End If
                    Throw Ex
                End Try
            End If

        End Sub

		' This function checks to see if the actual path of ASP.NET we are referencing 
		' exists as a ; delimited list in IIS Script Maps
		Friend Shared Function IsAspNetRegisteredWithIIS(ByRef isRoot As Boolean) As Boolean
			' Parses -lv output after removing spaces and tabs and upper-casing it. e.g. a line
			' "2.0 Valid (Root) <dir>\aspnet_isapi.dll" becomes
			' "2.0VALID(ROOT)<DIR>\ASPNET_ISAPI.DLL", where ")" directly precedes the folder, so
			' isRoot becomes True. If IIS is absent, AspNetRegIIS returns "" with exitCode still
			' 0, so nothing matches and the result is False.
			Dim exitCode As Integer
			Dim res As Boolean = False
			Dim aspnetvers As String = AspNetRegIIS(AspNetRegIISOption.ListVersions, Nothing, False, exitCode)

			' if AspNetRegisteredWithIIS.exe throws an error, this means that .Net Framework 1.0 is 
			' installed and IIS is not installed, so return false immediately.
			If exitCode = 0 AndAlso _
			Not FameworkDirectory = "" _
			Then
				' Removing spaces and tabs lets the tests below match ")" or "INVALID" directly
				' followed by the folder; e.g. "Invalid <dir>" becomes "INVALID<DIR>".
				aspnetvers = StringUtils.InvariantUCase(aspnetvers.Replace(" ", "").Replace(vbTab, ""))
				If aspnetvers.IndexOf(FameworkDirectory) >= 0 Then
					' A plain match counts as non-root. The ")" test below runs second, so it can
					' still turn isRoot to True.
					isRoot = False
					res = True
				End If

				'.Net Framework 2.0 
				If aspnetvers.IndexOf(")" + FameworkDirectory) >= 0 Then
					isRoot = True
					res = True
				End If

				' Can only clear a match found above, and it needs "INVALID" immediately before
				' the folder once spaces are removed.
				If res AndAlso (aspnetvers.IndexOf("INVALID" + FameworkDirectory) >= 0) Then
					res = False
				End If

				'Win 2003 Only - this is stiff and there is no good way of figuring this out.
				Dim iisVer As Version = IISVersion()
				If Not IsNothing(iisVer) AndAlso iisVer.Major >= 6 Then
					Dim OS As String = HostInfo.GetOSVersion()
					If OS.IndexOf("2003") >= 0 Then
						Try
							Dim process As Process = New Process()
							process.EnableRaisingEvents = False
							process.StartInfo.UseShellExecute = False
							process.StartInfo.RedirectStandardOutput = True
							process.StartInfo.RedirectStandardError = True
							process.StartInfo.CreateNoWindow = True
							process.StartInfo.WorkingDirectory = Environment.SystemDirectory
							' cscript is started with the system directory as its working
							' directory, so the bare script name in the arguments is found there.
							process.StartInfo.FileName = Environment.SystemDirectory + "\cscript.exe"
							process.StartInfo.Arguments = "iisext.vbs /ListFile"
							process.Start()

							'Run the process.
							Dim StandardOutput As System.IO.StreamReader = process.StandardOutput
							Dim StandardError As System.IO.StreamReader = process.StandardError
							Dim ErrorText As New StringBuilder(1024)
							Dim OutputText As New StringBuilder(1024)
							While Not process.HasExited()
								OutputText.Append(StandardOutput.ReadToEnd())
								ErrorText.Append(StandardError.ReadToEnd())
								process.WaitForExit(50)
							End While
							OutputText.Append(StandardOutput.ReadToEnd())
							ErrorText.Append(StandardError.ReadToEnd())
							Dim output As String = OutputText.ToString()
							Dim errtext As String = ErrorText.ToString()
							' Reuses exitCode for the script's exit code. The outer test on the
							' aspnet_regiis exit code has already passed by this point.
							exitCode = process.ExitCode
							StandardOutput.Close()
							StandardError.Close()
							process.Close()


							' res is cleared unless the flattened, upper-cased listing contains
							' "1" immediately followed by the framework folder. A failed run or an
							' empty listing leaves res as it was.
							If exitCode = 0 And output.Length > 0 Then
								output = StringUtils.InvariantUCase(output.Replace(" ", "").Replace(vbTab, ""))
								If output.IndexOf("1" + FameworkDirectory) < 0 Then
									res = False
								End If
							End If
						Catch ex As Exception
							'Second attempt to find the script maps failed.
						End Try
					End If
				End If
			End If

			If res Then
				' Only a positive result is recorded in settings; a negative one never clears
				' AspnetRegistrationChecked.
				DesignerSettings.Current.AspnetRegistrationChecked = True
			End If

			' isRoot stays True on return only when the result is True as well.
			isRoot = isRoot AndAlso res
			Return res

		End Function

		' This function checks to see if the any version w/ Valid(Root) of ASP.NET is
		' an aspnet version listed in IIS Script Maps
		Friend Shared Function IsAnyAspNetRegisteredAsRoot() As Boolean
			' Returns True when any -lv entry reads Valid (Root), whatever its folder. An
			' exception in AspNetRegIIS gives exitCode -1 and therefore False.
			Dim exitCode As Integer
			Dim ret As Boolean = False
			Dim aspnetvers As String = AspNetRegIIS(AspNetRegIISOption.ListVersions, Nothing, False, exitCode)

			' if AspNetRegisteredWithIIS.exe throws an error, this means that .Net Framework 1.0 is 
			' installed and IIS is not installed, so return false immediately.
			If exitCode = 0 Then
				aspnetvers = StringUtils.InvariantUCase(aspnetvers.Replace(" ", "").Replace(vbTab, ""))
				' Every "INVALID(ROOT)" is removed first so its "VALID(ROOT)" tail can't match.
				' e.g. "1.1INVALID(ROOT)...2.0VALID(ROOT)..." still gives True, while text with
				' only "INVALID(ROOT)" gives False.
				If aspnetvers.Replace("INVALID(ROOT)", "").IndexOf("VALID(ROOT)") >= 0 Then
					ret = True
				End If
			End If

			Return ret

		End Function

		' This function checks to see if the actual path of ASP.NET we are referencing 
		' is IIS Script Maps
		Friend Shared Function IsAspNetIISScriptMapValid(ByVal virtualDirectory As String, ByVal dirPath As String) As Boolean
			' Requires the virtual directory to exist at dirPath, then looks in the flattened
			' aspnet_regiis -lk output for ROOT/<VIRTUAL DIRECTORY>/<version string>. The version
			' string follows the framework setting: v4_0 and v4_5 have their own, and any other
			' setting uses the v2_0 string.
			Dim exitCode As Integer

			Try
				Dim scriptPath As String = ""

				If Not VirtualDirectoryExists(virtualDirectory, dirPath) Then
					Return False
				End If

				Dim serverName As String = WebServerUtils.GetWebServerName()
				scriptPath = VirtualDirectoryManager.GetIISPath(serverName, "1", virtualDirectory)
				' Keeps the path from W3SVC onward. If W3SVC is absent, IndexOf gives -1 and
				' Substring throws, and the Catch reports it as a missing virtual directory.
				scriptPath = scriptPath.Substring(scriptPath.IndexOf("W3SVC"))

				Dim aspnetvers As String = AspNetRegIIS(AspNetRegIISOption.ListKeys, Nothing, False, exitCode)
				If exitCode = 0 AndAlso Not IsNothing(FameworkDirectory) Then
					aspnetvers = StringUtils.InvariantUCase(aspnetvers.Replace(" ", "").Replace(vbTab, ""))

					Dim ret As Boolean
					Dim frameWorkVersionString As String = CommonUtils.FrameworkVersionDisplayString(DesignerSettings.WhichFrameworkVersion.v2_0)
					If DesignerSettings.Current.FrameworkVersion = DesignerSettings.WhichFrameworkVersion.v4_0 Then
						frameWorkVersionString = CommonUtils.FrameworkVersionDisplayString(DesignerSettings.WhichFrameworkVersion.v4_0)
					End If
					If DesignerSettings.Current.FrameworkVersion = DesignerSettings.WhichFrameworkVersion.v4_5 Then
						frameWorkVersionString = CommonUtils.FrameworkVersionDisplayString(DesignerSettings.WhichFrameworkVersion.v4_5)
					End If
					Dim w3 As Boolean = aspnetvers.IndexOf("W3SVC") >= 0
					Dim ver As Boolean = aspnetvers.IndexOf("W3SVC" + "/" + frameWorkVersionString) >= 0
					' The virtual directory name is upper-cased to match the output, while the
					' version string is inserted as returned, so any letters in it must already be
					' upper-case to match.
					Dim vdSlash As Boolean = aspnetvers.IndexOf("ROOT" + "/" + StringUtils.InvariantUCase(virtualDirectory)) >= 0
					Dim vdSlashVer As Boolean = aspnetvers.IndexOf("ROOT" + "/" + StringUtils.InvariantUCase(virtualDirectory) + "/" + frameWorkVersionString) >= 0
                    ' Worked example: virtual directory "MyApp" with version string V needs
                    ' "ROOT/MYAPP/V" somewhere in the flattened -lk output to give True.
                    ret = vdSlashVer
                    If ret Then
                        Return True
                    End If
                    Return False
                End If

            Catch ex As Exception
                ' Any exception, from the metabase lookup or from the tool run, ends here with the
                ' web-server warning and then falls through to False.
                StatusMessage.Show(StatusMessage.MessageLevel.Warning, "Virtual Directory does not exist. " + vbCrLf + "This problem may occur if the Web.Config setting for the web server is incorrect.  Review the entry below to make sure it is correct:     <add key=""WebServer"" value=""http://localhost"" /> " + vbCrLf + vbCrLf + ex.Message, StatusMessage.MessagePriority.Normal, False)
			End Try

            Return False

        End Function

    
        ' This function checks if the default web site and ASP.NET is configured properly in the IIS WebSite properties
        Friend Shared Function IsDefaultWebsite20() As Boolean
            ' Same -lk search as IsAspNetIISScriptMapValid, but for ROOT/<version string> with no
            ' virtual directory, which is the mapping at the site root. A non-zero exit code or an
            ' exception gives False.
            Dim exitCode As Integer
            Try

                Dim aspnetvers As String = AspNetRegIIS(AspNetRegIISOption.ListKeys, Nothing, False, exitCode)
                If exitCode = 0 AndAlso Not IsNothing(FameworkDirectory) Then
                    aspnetvers = StringUtils.InvariantUCase(aspnetvers.Replace(" ", "").Replace(vbTab, ""))

                    Dim ret As Boolean
                    Dim frameWorkVersionString As String = CommonUtils.FrameworkVersionDisplayString(DesignerSettings.WhichFrameworkVersion.v2_0)
                    If DesignerSettings.Current.FrameworkVersion = DesignerSettings.WhichFrameworkVersion.v4_0 Then
                        frameWorkVersionString = CommonUtils.FrameworkVersionDisplayString(DesignerSettings.WhichFrameworkVersion.v4_0)
                    End If
                    If DesignerSettings.Current.FrameworkVersion = DesignerSettings.WhichFrameworkVersion.v4_5 Then
                        frameWorkVersionString = CommonUtils.FrameworkVersionDisplayString(DesignerSettings.WhichFrameworkVersion.v4_5)
                    End If
                    ' e.g. with version string V, output containing "W3SVC/1/ROOT/V" gives True.
                    ret = aspnetvers.IndexOf("ROOT" + "/" + frameWorkVersionString) >= 0
                    If ret Then
                        Return True
                    End If
                    Return False
                End If

            Catch ex As Exception
                StatusMessage.Show(StatusMessage.MessageLevel.Warning, "Virtual Directory does not exist. " + vbCrLf + "This problem may occur if the Web.Config setting for the web server is incorrect.  Review the entry below to make sure it is correct:     <add key=""WebServer"" value=""http://localhost"" /> " + vbCrLf + vbCrLf + ex.Message, StatusMessage.MessagePriority.Normal, False)
            End Try

            Return False

        End Function

        ''' <summary>
        ''' Compares every file in the framework's ASP.NETClientFiles folder with the same-named
        ''' file under &lt;web root&gt;\aspnet_client\system_web\&lt;version folder&gt;, by
        ''' existence and length only. Returns True when there is nothing to compare: no framework
        ''' folder, no web root, or no ASP.NETClientFiles folder. The version folder comes from
        ''' FameworkDirectory, not from the version argument.
        ''' </summary>
        Friend Shared Function IsAspNetClientScriptsValid(ByVal version As DesignerSettings.WhichFrameworkVersion) As Boolean
            Dim iisWebRootDir As String = IISWebRootDirectory()

            ' if either the .Net Framework installation or IIS is missing then return TRUE.
            If FameworkDirectory = "" Or iisWebRootDir = "" Then
                Return True
            End If

            Dim ASPNET_ClientScripts As String = Path.Combine(FameworkDirectory, "ASP.NETClientFiles")

            'DotNet20Version variable is the Framework Directory name without its leading "V", with "." replaced by "_".
            Dim DotNet20Version As String = FameworkDirectory.Substring(2 + FameworkDirectory.LastIndexOf("\")).Replace(".", "_")

            '------------------------------------
            'Get .dir of aspnet_client/system_web in the aspnet_client directory for the given requested framework version(DotNet20Version) 
            'AND the IIS WebRoot dir.
            'The aspnet_client/system_web folder is only created on the IIS WebRoot when you run aspnet_regiis.exe (aspnet_regiis -c)
            'This folder will not exist unless IIS is installed on the computer.  
            'See the IISWebRootDirectory() function for a definition of where IIS WebRoot is.
            '------------------------------------
            Dim ASPNET_ClientScripts_system_web_DotNet_n As String = Path.Combine(iisWebRootDir, "aspnet_client")
            ASPNET_ClientScripts_system_web_DotNet_n = Path.Combine(ASPNET_ClientScripts_system_web_DotNet_n, "system_web")
            ASPNET_ClientScripts_system_web_DotNet_n = Path.Combine(ASPNET_ClientScripts_system_web_DotNet_n, DotNet20Version)
            '------------------------------------

            '------------------------------------
            'The ASPNETClientFiles directory is only created on a machine that the .Net Framework has been installed on and will exist
            'whether IIS is installed or not. It is located in the main .Net Framework folder. See the FameworkDirectory() function for a
            'definition of where the .Net Framework is.
            '------------------------------------
            If IO.Directory.Exists(ASPNET_ClientScripts) Then  'Does exist because .Net Framework is installed on machine?
                ' With the framework's client folder present, a missing web-root copy of the
                ' version folder makes the result False.
                If Not IO.Directory.Exists(ASPNET_ClientScripts_system_web_DotNet_n) Then Return False

                Dim fName As String

                ' Get a list of Matching files that we expect on the WebRoot/aspnetclient folder..
                For Each fName In IO.Directory.GetFiles(ASPNET_ClientScripts)
                    'If  the file exists AND has the correct file length, then it is valid and return ok.
                    Dim fiDotNetClientFile As New IO.FileInfo(fName)
                    Dim fiWebRootClientFile As New IO.FileInfo(IO.Path.Combine(ASPNET_ClientScripts_system_web_DotNet_n, fiDotNetClientFile.Name))
                    If Not fiWebRootClientFile.Exists Then Return False
                    ' Length is the only content check, so a web-root file of the same size but
                    ' with different bytes still passes.
                    If fiDotNetClientFile.Length <> fiWebRootClientFile.Length Then Return False
                Next

            End If

            Return True
        End Function
#Region "IIS"
        ''' <summary>
        ''' Lists IIS Express executables from the registry and caches the result. Unless forceflg
        ''' is set, a previous probe is reused. Each subkey contributes its InstallPath plus
        ''' "iisexpress.exe" when that file exists. The lists are replaced before the registry read,
        ''' so a missing key or an exception leaves them empty, and later unforced calls return
        ''' False from the cache.
        ''' </summary>
        Friend Shared Function IISExpressInstalled(Optional ByVal forceflg As Boolean = False) As Boolean
            If Not forceflg AndAlso Not IsNothing(_iisExpressPaths) Then
                Return _iisExpressPaths.Count > 0
            End If
            ' Both lists are replaced before probing, so a forced re-probe never mixes old and new
            ' entries.
            _iisExpressPaths = New ArrayList()
            _iisExpressVersions = New List(Of KeyValuePair(Of String, String))

            Try
                Dim subKeyName As String = "SOFTWARE\Microsoft\IISExpress"
                Dim iisExpressKey As RegistryKey = Registry.LocalMachine.OpenSubKey(subKeyName, False)
                If IsNothing(iisExpressKey) Then
                    Return False
                Else
                    Dim subKeys() As String = iisExpressKey.GetSubKeyNames()

                    For Each keyN In subKeys
                        Dim key2 As RegistryKey = iisExpressKey.OpenSubKey(keyN)
                        ' InstallPath is appended to directly, so it must end with a separator. A
                        ' missing value leaves just "iisexpress.exe", which File.Exists checks
                        ' against the current directory.
                        Dim installPath As String = CStr(key2.GetValue("InstallPath")) + "iisexpress.exe"
                        If File.Exists(installPath) Then
                            _iisExpressPaths.Add(installPath)
                            _iisExpressVersions.Add(New KeyValuePair(Of String, String)(keyN, installPath))
                        End If
                    Next
                    Return _iisExpressPaths.Count > 0
                End If
            Catch ex As Exception
            End Try
            Return False
        End Function
        ''' <summary>
        ''' Returns the cached list only when it has at least one entry, otherwise Nothing. Callers
        ''' must test for Nothing before indexing.
        ''' </summary>
        Friend Shared Function IISExpressPaths() As ArrayList
            If IISExpressInstalled() Then
                Return _iisExpressPaths
            End If
            Return Nothing
        End Function
        ''' <summary>
        ''' Always returns a list, possibly empty, after making sure the probe has run at least
        ''' once.
        ''' </summary>
        Friend Shared Function IISExpressVersions() As List(Of KeyValuePair(Of String, String))
            IISExpressInstalled()
            Return _iisExpressVersions
        End Function
        ''' <summary>
        ''' True when the InetStp registry key exists, or IIS7ApplicationManager.ShouldUseIIS7 says
        ''' so, and the W3SVC service's Status can be read. The first answer, True or False, is
        ''' cached for the rest of the process.
        ''' </summary>
        Friend Shared Function IISInstalled() As Boolean
            ' Boolean.Parse reads back the TrueString or FalseString stored below.
            If Not IsNothing(_iisInstalled) Then Return Boolean.Parse(_iisInstalled)

            Dim subKeyName As String = "Software\Microsoft\InetStp"
            Dim iisKey As RegistryKey = Registry.LocalMachine.OpenSubKey(subKeyName, False)

            If Not IsNothing(iisKey) OrElse IIS7ApplicationManager.ShouldUseIIS7() Then
                Try
                    Dim iis As ServiceController = New ServiceController("W3SVC")
                    If Not IsNothing(iis) Then
                        Dim s As ServiceControllerStatus = iis.Status  'Fails if IIS not installed or running
                        _iisInstalled = Boolean.TrueString
                        Return True
                    End If
                Catch ex As Exception
                End Try
            End If

            ' Reached when both the key and the IIS 7 test fail, or when reading Status throws.
            ' False is cached too, so an IIS installed later is not seen by this process.
            _iisInstalled = Boolean.FalseString
            Return False
        End Function
		''' <summary>
		''' Parses the registry VersionString by skipping leading non-digits and taking the first
		''' two dot-separated numbers. e.g. "Version 7.5": i stops at "7", giving "7.5", which
		''' splits into {"7","5"} and becomes Version(7,5). Returns Nothing, without caching, when
		''' IIS is absent, the key or value is missing, or no usable digits or dot are found.
		''' </summary>
		Friend Shared Function IISVersion() As System.Version
			If Not IISInstalled() Then Return Nothing
			If Not IsNothing(_iisVersion) Then Return _iisVersion

			Const subKeyName As String = "Software\Microsoft\InetStp"
			Dim iisKey As RegistryKey = Registry.LocalMachine.OpenSubKey(subKeyName, False)

			If Not IsNothing(iisKey) Then
				If Not IsNothing(iisKey.GetValue("VersionString")) Then
					Dim versionInfo As String = iisKey.GetValue("VersionString").ToString()
					Dim i As Integer = 0
					' The loop stops one short of the end, so i reaching Length - 1 counts as no
					' digit found, even when the last character is a digit; e.g. "V6" gives
					' Nothing. An empty string gives splits {""} and also Nothing.
					While (i < versionInfo.Length - 1) AndAlso (Not Char.IsDigit(versionInfo(i)))
						i += 1
					End While
					If (i = versionInfo.Length - 1) Then Return Nothing

					versionInfo = versionInfo.Substring(i)
					Dim splits As String() = versionInfo.Split(".".ToCharArray())
					If (splits.Length < 2) Then Return Nothing

					' Int32.Parse throws on a non-numeric piece such as "5 beta", and this method
					' does not catch it.
					Dim major As Integer = Int32.Parse(splits(0))
					Dim minor As Integer = Int32.Parse(splits(1))
					_iisVersion = New System.Version(major, minor)
					Return _iisVersion
				End If
			End If

			Return Nothing
		End Function
		''' <summary>
		''' e.g. versions 5.0, 6.0 and 7.5 pass and 4.0 fails. A missing version returns False
		''' without caching, so the next call looks again.
		''' </summary>
		Friend Shared Function IISVersionOK() As Boolean
			If Not IISInstalled() Then Return False
			If Not IsNothing(_iisVersionOK) Then Return Boolean.Parse(_iisVersionOK)

			Dim versionInstalled As System.Version = IISVersion()
			If (versionInstalled Is Nothing) Then Return False

			' Is the version >= 5.0
			If versionInstalled.Major >= 5 AndAlso versionInstalled.Minor >= 0 Then
				_iisVersionOK = Boolean.TrueString
				Return True

			Else
				_iisVersionOK = Boolean.FalseString
				Return False
			End If
		End Function


		''' <summary>
		''' Asks VirtualDirectoryManager for site 1's root physical path first, then falls back to
		''' the PathWWWRoot registry value. Returns Nothing when IIS is not installed or neither
		''' source gives a value.
		''' </summary>
		Private Shared Function IISWebRootDirectory() As String
			Dim iisWebRootDir As String = Nothing
			If IISInstalled() Then

				'First try the VirtualDirectoryManager method to get the value.
				Dim currentServerName As String = WebServerUtils.GetWebServerName
				' GetPhysicalPath fills iisWebRootDir through its last argument; an empty virtual
				' directory name is passed.
				If (VirtualDirectoryManager.GetPhysicalPath(currentServerName, "1", "", iisWebRootDir)) Then Return iisWebRootDir

				'Second try the system Registry method to get the value.
				Dim subKeyName As String = "Software\Microsoft\InetStp"
				Dim iisKey As RegistryKey = Registry.LocalMachine.OpenSubKey(subKeyName, False)

				If Not IsNothing(iisKey) Then
					If Not IsNothing(iisKey.GetValue("PathWWWRoot")) Then
                        iisWebRootDir = iisKey.GetValue("PathWWWRoot").ToString()
                    End If
                End If
			End If
			Return iisWebRootDir

		End Function

        ''' <summary>
        ''' Guards with IISInstalled, so on a machine without IIS it returns False instead of
        ''' throwing from Status.
        ''' </summary>
        Friend Shared Function IISRunning() As Boolean
            If Not IISInstalled() Then Return False

            Dim iis As ServiceController = New ServiceController("W3SVC")

            Return (iis.Status = ServiceControllerStatus.Running)

        End Function

        ''' <summary>
        ''' Starts W3SVC unless it is already running and waits up to 10 seconds. Status is read
        ''' before the Try, so a missing service throws to the caller instead of returning False.
        ''' </summary>
        Friend Shared Function IISStart() As Boolean

			Dim iis As ServiceController = New ServiceController("W3SVC")

			If Not iis.Status = ServiceControllerStatus.Running Then
				Try
					iis.Start()
					Dim ts As System.TimeSpan = New TimeSpan(0, 0, 10)
					iis.WaitForStatus(ServiceControllerStatus.Running, ts)
				Catch ex As Exception
					StatusMessage.Show(StatusMessage.MessageLevel.Information, ex.Message, StatusMessage.MessagePriority.Normal, False)
					Return False
				End Try
			End If

			Dim final As String = "Microsoft IIS is " + iis.Status.ToString() + "."
			StatusMessage.Show(StatusMessage.MessageLevel.Information, final, StatusMessage.MessagePriority.Normal, False)
			Return (iis.Status = ServiceControllerStatus.Running)

		End Function

		''' <summary>
		''' Mirror of IISStart: stops W3SVC unless it is already stopped and returns whether it
		''' ended up Stopped.
		''' </summary>
		Friend Shared Function IISStop() As Boolean

			Dim iis As ServiceController = New ServiceController("W3SVC")

			If Not iis.Status = ServiceControllerStatus.Stopped Then
				Try
					iis.Stop()
					Dim ts As System.TimeSpan = New TimeSpan(0, 0, 10)
					iis.WaitForStatus(ServiceControllerStatus.Stopped, ts)
				Catch ex As Exception
					StatusMessage.Show(StatusMessage.MessageLevel.Information, ex.Message, StatusMessage.MessagePriority.Normal, False)
					Return False
				End Try
			End If

			Dim final As String = "Microsoft IIS is " + iis.Status.ToString() + "."
			StatusMessage.Show(StatusMessage.MessageLevel.Information, final, StatusMessage.MessagePriority.Normal, False)
			Return (iis.Status = ServiceControllerStatus.Stopped)

		End Function

#End Region

		''' <summary>
		''' Chooses a subfolder and executable name from fw and the solution's version string, then
		''' returns the first existing file among a fixed list of base folders, or "" when none
		''' exists. Rules based on the version string override the fw-only defaults. e.g. fw v4_0
		''' with "VS2010" gives DevServer\10.0 and WebDev.WebServer40.EXE; fw v3_5 with "VS2010"
		''' gives the same folder with WebDev.WebServer20.EXE; no version string with fw v2_0 keeps
		''' the 9.0 folder and WebDev.WebServer.EXE.
		''' </summary>
		Friend Shared Function FrameworkWebServerPath(ByVal fw As DesignerSettings.WhichFrameworkVersion) As String
			Dim webServerExePath As String = ""

			'find out which devserver that match project version
			Dim versubfolder As String = "\Microsoft Shared\DevServer\9.0" 'VS2008 is the default
			Dim webServerExe As String = "WebDev.WebServer.EXE"
            Dim vsversion As String = VS2005SolutionFile.GetVSVersion()

            If Not IsNothing(fw) Then
                If fw = DesignerSettings.WhichFrameworkVersion.v4_0 Then
                    webServerExe = "WebDev.WebServer40.EXE"
                ElseIf fw = DesignerSettings.WhichFrameworkVersion.v4_5 Then
                    webServerExe = "iisexpress.exe"
                End If
            End If

            If Not String.IsNullOrEmpty(vsversion) Then
                If vsversion = "VS2010" Then
                    versubfolder = "\Microsoft Shared\DevServer\10.0"
                    If Not IsNothing(fw) AndAlso fw = DesignerSettings.WhichFrameworkVersion.v3_5 Then
                        webServerExe = "WebDev.WebServer20.EXE"
                    Else
                        webServerExe = "WebDev.WebServer40.EXE"
                    End If
                End If
                ' For "VS2012" or "VS2013", an installed IIS Express replaces any folder and
                ' executable chosen above.
                If (vsversion = "VS2012" OrElse vsversion = "VS2013") AndAlso _
                    IISExpressInstalled() Then
                    versubfolder = "\IIS Express"
                    webServerExe = "iisexpress.exe"
                End If
            End If

            'If Visual studio or FW version is not set, go with 4.0 if available.
            If String.IsNullOrEmpty(vsversion) Then
                If fw = DesignerSettings.WhichFrameworkVersion.v4_0 Then
                    versubfolder = "\Microsoft Shared\DevServer\10.0"
                    webServerExe = "WebDev.WebServer40.EXE"
                End If
                If fw = DesignerSettings.WhichFrameworkVersion.v4_5 Then
                    If IISExpressInstalled() Then
                        versubfolder = "\IIS Express"
                        webServerExe = "iisexpress.exe"
                    End If
                End If
            End If

            ' Search order: the 32-bit v2_0 framework folder itself, without the subfolder; the
            ' environment's common and program files folders with the subfolder; fixed drive
            ' paths; and finally the application's WebServer folder. The first file that exists
            ' wins.
            For Each searchDir In {CommonUtils.GetFrameworkDirectory(DesignerSettings.WhichFrameworkVersion.v2_0, False), _
                               System.Environment.GetEnvironmentVariable("CommonProgramFiles") + versubfolder, _
                               System.Environment.GetEnvironmentVariable("ProgramFiles") + versubfolder, _
                               "C:\Program Files\Common Files" + versubfolder, _
                               "C:\Program Files" + versubfolder, _
                               "C:\Program Files (x86)\Common Files" + versubfolder, _
                                "C:\Program Files (x86)" + versubfolder, _
                               SharedUtils.GetCombinedPath("WebServer", "", "")}

                ' Only for entries whose path contains "WebServer", and only under "VS2010" with
                ' fw v3_5, the name switches back to WebDev.WebServer.EXE. That entry is last in
                ' the list, so earlier entries keep the name chosen above.
                If searchDir.Contains("WebServer") AndAlso _
                    Not String.IsNullOrEmpty(vsversion) AndAlso _
                    vsversion = "VS2010" AndAlso _
                    Not IsNothing(fw) AndAlso _
                    fw = DesignerSettings.WhichFrameworkVersion.v3_5 Then
                    webServerExe = "WebDev.WebServer.EXE"
                End If
                Dim webServerExePath2 As String = Path.Combine(searchDir, webServerExe)

                If IO.File.Exists(webServerExePath2) Then
                    webServerExePath = webServerExePath2
                    Exit For
                End If
            Next

            'if IISExpress is uused then there could be multiple instances 
            If String.IsNullOrEmpty(webServerExePath) AndAlso _
                CommonUtils.IsFramework45Installed() AndAlso IISExpressInstalled() Then
                Dim iisExpressAP As ArrayList = IISExpressPaths()
                If Not IsNothing(iisExpressAP) AndAlso iisExpressAP.Count > 0 Then
                    webServerExePath = CStr(IISExpressPaths()(0))
                End If
            End If

            Return webServerExePath
        End Function

		''' <summary>
		''' Delegates to GetWebServerPortNumber. With forDevServer False in IIS mode it returns the
		''' site's port; otherwise it can return the running server's port or the configured port
		''' before binding a fresh one.
		''' </summary>
		Friend Shared Function GetFreePort(Optional ByVal forDevServer As Boolean = False) As String
            Return GetWebServerPortNumber(forDevServer)
        End Function

        ''' <summary>
        ''' Handles webServerProc.Exited, which fires because EnableRaisingEvents is set before
        ''' Start. When the exited server was on the configured development port, MainForm's port is
        ''' replaced by a fresh OS-assigned one and the process id is cleared. A server on any other
        ''' port leaves both values untouched. WebServerStop clears the id before killing, so this
        ''' returns immediately in that case.
        ''' </summary>
        Friend Shared Sub WebServerExited(ByVal sender As Object, ByVal e As EventArgs) Handles webServerProc.Exited
            If MainForm.Instance.WebServerProcessId = -1 Then Return

			If MainForm.Instance.PortNumber = DesignerSettings.Current.DevelopmentServerPort Then
				' Give up port so that its free for any other later running webservers.
				Try
					Dim ipAdr As IPAddress = IPAddress.Parse(HostInfo.GetIPAddress())
					Dim ipEndPoint As EndPoint = New IPEndPoint(ipAdr, 0)
					Dim s As Socket = New Socket(ipEndPoint.AddressFamily, SocketType.Stream, ProtocolType.Tcp)
					' Binding to port 0 makes the OS choose a free port. The number is read and
					' the socket closed, so the port is not held for the next server.
					s.Bind(ipEndPoint)
					MainForm.Instance.PortNumber = CType(s.LocalEndPoint, IPEndPoint).Port.ToString()
					s.Close()

					MainForm.Instance.WebServerProcessId = -1

				Catch ee As Exception
				End Try
			End If
		End Sub

        ''' <summary>
        ''' Returns the port to start the development server on, or Nothing when the user declines a
        ''' replacement. MainForm's port is used unless it is -1 or 80, which fall back to the
        ''' configured port and then to GetFreePort(True). The port is test-bound on an IPv4
        ''' localhost address; if that bind fails, a fresh OS-assigned port on the host IP is used.
        ''' A non-numeric port goes straight to a fresh port.
        ''' </summary>
        Private Shared Function VerifyPort() As String
            Dim port As String = MainForm.Instance.PortNumber
            If port = "-1" _
            OrElse port = "80" _
            Then
                port = DesignerSettings.Current.DevelopmentServerPort
                If IsNothing(port) OrElse _
                port = "" OrElse _
                port = "-1" Then
                    ' GetFreePort(True) skips the IIS branch, so it gives the running server's
                    ' port, the configured port, or a freshly bound one.
                    port = WebServerUtils.GetFreePort(True)
                End If
            End If
            Dim p As Integer
            If Integer.TryParse(port, p) Then
                Dim fAdr As IPAddress = Nothing
                ' Walks localhost's addresses from last to first and takes the first whose Address
                ' property reads without throwing. IPAddress.Address throws for IPv6, so only an
                ' IPv4 address is chosen. Setting s to -1 ends the loop.
                Dim s As Integer = Dns.GetHostEntry("localhost").AddressList.Length
                While s > 0
                    Try
                        s -= 1
                        Dim foo As Long = Dns.GetHostEntry("localhost").AddressList(s).Address
                        fAdr = Dns.GetHostEntry("localhost").AddressList(s)
                    Catch ex As Exception
                    End Try
                    If Not fAdr Is Nothing Then
                        s = -1
                    End If
                End While

                ' No IPv4 localhost address was found, so the port is replaced by a fresh
                ' OS-assigned one on the host IP.
                If fAdr Is Nothing Then
                    Dim ipAdr As IPAddress = IPAddress.Parse(HostInfo.GetIPAddress())
                    Dim prt As Integer = 0
                    Dim ipEndPoint As EndPoint = New IPEndPoint(ipAdr, 0)
                    Dim sok As New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
                    sok.Close()
                    sok = New Socket(ipEndPoint.AddressFamily, SocketType.Stream, ProtocolType.Tcp)
                    sok.Bind(ipEndPoint)
                    prt = CType(sok.LocalEndPoint, IPEndPoint).Port
                    port = prt.ToString()
                    sok.Close()

                Else

                    Dim ipEndPoint As IPEndPoint = New IPEndPoint(fAdr, p)
                    ' InterNetwork matches the IPv4 address chosen above.
                    Dim sok As New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)

                    Try
                        ' Only a successful bind keeps the requested port. The Finally closes the
                        ' socket either way, freeing the port for the server.
                        sok.Bind(ipEndPoint)
                    Catch

                        ' The user is asked only when the busy port is the configured one; any
                        ' other busy port is replaced silently.
                        If port = DesignerSettings.Current.DevelopmentServerPort Then
                            Dim rslt As DialogResult = MessageBox.Show("Can't start web server on designated port " + port + ". Do you want to use another free port?", "WebServer Failed to Start", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                            If (rslt <> DialogResult.Yes) Then
                                ' Declining resets the shared port and process id to -1 and
                                ' returns Nothing, which makes Framework20WebServerStart return
                                ' False.
                                MainForm.Instance.PortNumber = "-1"
                                MainForm.Instance.WebServerProcessId = -1
                                Return Nothing
                            End If
                        End If

                        sok.Close()
                        Dim ipAdr As IPAddress = IPAddress.Parse(HostInfo.GetIPAddress())
                        Dim prt As Integer = 0
                        Dim ipEndPoint2 As EndPoint = New IPEndPoint(ipAdr, 0)
                        sok = New Socket(ipEndPoint2.AddressFamily, SocketType.Stream, ProtocolType.Tcp)
                        ' e.g. configured port 8081 busy and the user answers Yes: the OS picks a
                        ' free port on the host IP, and that number is returned.
                        sok.Bind(ipEndPoint2)
                        prt = CType(sok.LocalEndPoint, IPEndPoint).Port
                        port = prt.ToString()

                    Finally
                        sok.Close()
                    End Try
                End If
            Else
                Dim ipAdr As IPAddress = IPAddress.Parse(HostInfo.GetIPAddress())
                Dim prt As Integer = 0
                Dim ipEndPoint As EndPoint = New IPEndPoint(ipAdr, 0)
				Dim sok As New Socket(ipEndPoint.AddressFamily, SocketType.Stream, ProtocolType.Tcp)
				sok.Bind(ipEndPoint)
                prt = CType(sok.LocalEndPoint, IPEndPoint).Port
                port = prt.ToString()
                sok.Close()
            End If

            Return port
        End Function
        ''' <summary>
        ''' WithEvents makes the Handles clause on WebServerExited follow whichever Process object
        ''' is assigned here, so each newly started server is wired to that handler.
        ''' </summary>
        Private Shared WithEvents webServerProc As System.Diagnostics.Process
        ''' <summary>
        ''' Time of the last start attempt; MinValue means no attempt has been made yet.
        ''' </summary>
        Private Shared lastStarted As DateTime = DateTime.MinValue
        ''' <summary>
        ''' Starts the development server for path, hidden, on the port from VerifyPort, and records
        ''' its port and process id on MainForm. After a 3-second wait, an exited process on the
        ''' configured port is taken as a port clash and restarted once on a fresh port. Any other
        ''' early exit is a failure and resets port and id to -1. A missing executable, a declined
        ''' port or an exception also returns False.
        ''' </summary>
        Friend Shared Function Framework20WebServerStart(ByVal path As String) As Boolean
            'Guard against repeated calls
            If DateTime.Compare(lastStarted, DateTime.MinValue) = 0 Then
                lastStarted = DateTime.Now
            Else
                Dim lapsTime As Double = (DateTime.Now - lastStarted).TotalMilliseconds
                'Within 0.5 second being called
                If lapsTime < 500 Then
                    Thread.Sleep(4000)  'Wait for webserver to come up
                    If IsWebserverRunning() Then
                        Return True
                    End If
                End If
            End If
            ' Updated before starting, so the next call's 500 ms window counts from this attempt.
            lastStarted = DateTime.Now

            Try
                Dim port As String = VerifyPort()
                ' Nothing from VerifyPort means the user declined a replacement port, and that
                ' ends the start here.
                If port Is Nothing OrElse port.Trim() = "" Then Return False

                Dim webServerExePath As String = WebServerUtils.FrameworkWebServerPath(AppInfoSettings.Current.GetFrameworkFromString())

                If (IsNothing(webServerExePath) OrElse webServerExePath = "") Then
                    Dim stat As String = "Unable to start development server: " + webServerExePath + " Not found."
                    Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, stat)
                    StatusMessage.Show(StatusMessage.MessageLevel.Information, stat, StatusMessage.MessagePriority.Normal, False)
                    Return False
                End If

                webServerProc = New Process()
				webServerProc.EnableRaisingEvents = False
				webServerProc.StartInfo.FileName = webServerExePath
				' e.g. port "8081" and path C:\App give /port:8081 /path:"C:\App"; the quotes keep
				' a path with spaces together.
				webServerProc.StartInfo.Arguments = "/port:" + port + " /path:""" + path + """"
				webServerProc.StartInfo.CreateNoWindow = True
                webServerProc.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                ' Must be True before Start for Exited to fire and reach WebServerExited.
                webServerProc.EnableRaisingEvents = True
                webServerProc.Start()


                ' Fixed 3-second wait before judging whether the server stayed up. A later exit is
                ' noticed only through Exited or IsWebserverRunning.
                Thread.Sleep(3000)
                If IsNothing(webServerProc) OrElse webServerProc.HasExited Then
                    ' Only the configured port gets a retry on a fresh port, because a busy
                    ' configured port is the assumed cause.
                    If port = DesignerSettings.Current.DevelopmentServerPort Then
                        ' assume that the port port is being used. pick another port.
                        Dim ipAdr As IPAddress = IPAddress.Parse(HostInfo.GetIPAddress())
                        Dim prt As Integer = 0
                        Dim ipEndPoint As EndPoint = New IPEndPoint(ipAdr, 0)
                        Dim s As Socket = New Socket(ipEndPoint.AddressFamily, SocketType.Stream, ProtocolType.Tcp)
                        s.Bind(ipEndPoint)
                        prt = CType(s.LocalEndPoint, IPEndPoint).Port
                        s.Close()
                        port = prt.ToString()
                        webServerProc.StartInfo.Arguments = "/port:" + port + " /path:""" + path + """"
                        ' Retries through the same Process object, with only the port argument
                        ' changed.
                        webServerProc.Start()
                        Thread.Sleep(3000)

                        If IsNothing(webServerProc) OrElse webServerProc.HasExited Then
                            Dim stat As String = "Server has exited for unknown reason."
                            Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, stat)
                            StatusMessage.Show(StatusMessage.MessageLevel.Information, stat, StatusMessage.MessagePriority.Normal, False)
                            MainForm.Instance.PortNumber = "-1"
                            MainForm.Instance.WebServerProcessId = -1
                            Return False
                        Else
                            MainForm.Instance.PortNumber = port
                            MainForm.Instance.WebServerProcessId = webServerProc.Id
                        End If

                    Else
                        Dim stat As String = "Server has exited for unknown reason."
                        Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, stat)
                        StatusMessage.Show(StatusMessage.MessageLevel.Information, stat, StatusMessage.MessagePriority.Normal, False)
                        MainForm.Instance.PortNumber = "-1"
                        MainForm.Instance.WebServerProcessId = -1
                        Return False
                    End If
                Else
                    ' The server survived the wait, so its port and id become the shared state
                    ' that IsWebserverRunning and WebServerStop use.
                    MainForm.Instance.PortNumber = port
                    MainForm.Instance.WebServerProcessId = webServerProc.Id
                End If

				Return True

			Catch ex As Exception
				Dim stat As String = "Unable to start development server. " + ex.Message
				Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, stat)
				StatusMessage.Show(StatusMessage.MessageLevel.Information, stat, StatusMessage.MessagePriority.Normal, False)
				Return False

			End Try

		End Function

		''' <summary>
		''' True exactly when FrameworkWebServerPath finds an executable; an empty path fails
		''' File.Exists.
		''' </summary>
		Friend Shared Function IsWebserverInstalled() As Boolean
            Dim webServerExePath As String = WebServerUtils.FrameworkWebServerPath(AppInfoSettings.Current.GetFrameworkFromString())
            If Not IsNothing(webServerExePath) Then
                If IO.File.Exists(webServerExePath) Then
                    Return True
                End If
            End If
			Return False
		End Function


		Friend Shared Function IsWebserverRunning() As Boolean
			' -1 means no recorded server. Only the id on MainForm is checked, not webServerProc.
			If Not MainForm.Instance.WebServerProcessId = -1 Then
				Try
					Dim proc As Process = Process.GetProcessById(MainForm.Instance.WebServerProcessId)
                    ' An exited process clears the id. If GetProcessById throws, the result is False
                    ' and the id is kept. (The server has no window, so Responding would tell nothing.)
                    If Not proc.HasExited Then
                        Return True
                    Else
						MainForm.Instance.WebServerProcessId = -1
						Return False
					End If
				Catch ex As Exception
					Return False
				End Try

			Else
				Return False
			End If
		End Function

		''' <summary>
		''' Kills the process with procId. A missing process or a failed kill is ignored, so the
		''' caller can't tell whether it stopped; -1 does nothing.
		''' </summary>
		Friend Shared Sub FrameworkWebserverStop(ByVal procId As Integer)

			If Not procId = -1 Then
				Try
					Dim proc As Process = Process.GetProcessById(procId)
                    proc.Kill()

                Catch ex As Exception
				End Try
			End If

		End Sub

		''' <summary>
		''' Removes the virtual directory through the IIS 7 manager when ShouldUseIIS7, otherwise
		''' through the metabase of site 1 when UseIIS. Returns False when neither applies or on any
		''' exception, which is swallowed. dirPath is passed only to the IIS 7 manager.
		''' </summary>
		Friend Shared Function RemoveVirtualDirectory(ByVal virtualDirectory As String, ByVal dirPath As String) As Boolean
			Dim currentServerName As String = WebServerUtils.GetWebServerName

			Dim retVal As Boolean = False

			Try
                If IIS7ApplicationManager.ShouldUseIIS7() Then
                    ' The metabase branch returns retVal, which is True only after its delete
                    ' completes. The metabase branch always uses "localhost", not
                    ' GetWebServerName.
                    Return IIS7ApplicationManager.RemoveVirtualDir(virtualDirectory, dirPath)
                End If

                If WebServerUtils.UseIIS() Then
                    Dim virtualDirectoryManager As VirtualDirectoryManager = New VirtualDirectoryManager()
                    Dim rootIISPath As String = VirtualDirectoryManager.GetIISPath("localhost", "1", "")

                    virtualDirectoryManager.Delete(rootIISPath, virtualDirectory)
                    retVal = True
                End If

                Return retVal
            Catch ex As Exception
			End Try

			Return False

		End Function

		''' <summary>
		''' Removes the application's virtual directory, then a second one named after the
		''' application when the two names differ, and only if the first removal succeeded. e.g.
		''' virtual directory "Shop/App" with name "App" removes both; equal names make one call.
		''' </summary>
		Friend Shared Function RemoveVirtualDirectory() As Boolean
			Dim bothWorked As Boolean = True
			Dim thirdWorked As Boolean = True

			Dim virtualDirectoryUrl As String = ApplicationFunctions.GetApplicationVirtualDirectory()
			bothWorked = RemoveVirtualDirectory(virtualDirectoryUrl, SharedUtils.GetApplicationDirectory())

			Dim appName As String = ApplicationFunctions.GetApplicationName()
			thirdWorked = True
			If bothWorked AndAlso virtualDirectoryUrl <> appName Then
				thirdWorked = RemoveVirtualDirectory(appName, SharedUtils.GetApplicationDirectory())
			End If

			If Not bothWorked OrElse Not thirdWorked Then
				Return False
			End If
			Return True
		End Function

		''' <summary>
		''' With UseIIS False there is no virtual directory, so this returns whether the development
		''' server executable is installed. Otherwise the IIS 7 manager answers, or the metabase
		''' entry must exist with a physical path equal to dirPath ignoring case. e.g. C:\App and
		''' c:\app match, but C:\App\ and C:\App don't.
		''' </summary>
		Friend Shared Function VirtualDirectoryExists(ByVal virtualDirectory As String, ByVal dirPath As String) As Boolean
            Dim currentServerName As String = Nothing
            If UseIIS() = False Then
                'checks static file with version.
                Return IsWebserverInstalled()
            End If

			Try
                If IIS7ApplicationManager.ShouldUseIIS7() Then
                    Return IIS7ApplicationManager.VirtualDirectoryExists(virtualDirectory, dirPath)
                End If

                currentServerName = WebServerUtils.GetWebServerName
                Dim webIISPath As String = VirtualDirectoryManager.GetIISPath(currentServerName, "1", virtualDirectory)
                If VirtualDirectoryManager.VirDirExists(webIISPath) Then
                    Dim ExistingPhysicalPath As String = ""
                    If VirtualDirectoryManager.GetPhysicalPath(currentServerName, "1", virtualDirectory, ExistingPhysicalPath) Then
                        If StringUtils.InvariantUCase(ExistingPhysicalPath) = StringUtils.InvariantUCase(dirPath) Then
                            Return True
                        End If
                    End If
                End If
            Catch ex As Exception
                Dim msg As String = ex.Message
                If Not IsNothing(ex.InnerException) Then
                    msg = msg & vbCrLf & ex.InnerException.Message
                End If
                ' Only a message containing "insufficient permission", from the exception or its
                ' inner exception, shows the dialog and is logged. Other errors are swallowed and
                ' give False. In the text, {0}, {1} and {2} take dirPath, virtualDirectory and the
                ' server name.
                If msg.Contains("insufficient permission") Then
                    Dim permMsg As String = "Could not create virtual directory ""http://{2}/{1}/"". " + _
                    "Make sure you have permission to create a virtual directory ""http://{2}/{1}/"" that points to the physical directory ""{0}"". " + _
                    "If you do not have permissions to use IIS, then switch to development server." + vbCrLf + vbCrLf + "The system error message is: " + vbCrLf + msg
                    Dim severeErrMsg As String = String.Format(permMsg, dirPath, virtualDirectory, currentServerName)
                    System.Windows.Forms.MessageBox.Show(severeErrMsg, "Virtual Directory")
                    CommonUtils.LogException(ex, "Could not create virtual directory http://" + currentServerName + "/" + virtualDirectory + "/", "WizardUtils.VirtualDirectoryManager()", EventLogEntryType.Warning)
                End If
            End Try

            Return False

        End Function

        Friend Shared Function VirtualDirectoryExists() As Boolean
            Dim virtualDirectoryUrl As String = ApplicationFunctions.GetApplicationVirtualDirectory()
            Return VirtualDirectoryExists(virtualDirectoryUrl, SharedUtils.GetApplicationDirectory())
        End Function


        ''' <summary>
        ''' A processor string containing "32-bit" skips the scan and gives False. Otherwise the
        ''' result is True as soon as any configured connection has the MS_ACCESS server type.
        ''' </summary>
        Friend Shared Function Require32bitPool() As Boolean
            'We need a 32-bit pool if the connection string contains an 
            'Access DB or if the OS platform is Win32.

            Dim platform As String = HostInfo.Processor
            If Not platform.Contains("32-bit") Then
                Dim dbconnlst As New DatabaseConnectionList()
                Dim dbli As ArrayList = dbconnlst.GetArrayList()
                Dim bAccessFound As Boolean = False
                For Each dbconn As BaseClasses.Configuration.DatabaseConnection In dbli
                    If (dbconn.TypeOfServer = BaseClasses.Configuration.DatabaseConnection.ServerType.MS_ACCESS) Then
                        Return True
                    End If
                Next
            End If

            Return False

        End Function

		''' <summary>
		''' On IIS 7 this delegates, passing the pool flag from Require32bitPool. Otherwise, under
		''' UseIIS, it first tries to create the directory without impersonation, then with the
		''' given user, domain and password. Returns False when UseIIS is False, when both attempts
		''' fail (a message is then shown), or on an exception, which is shown at Trace priority and
		''' logged.
		''' </summary>
		Friend Shared Function CreateVirtualDirectory(ByVal virtualDirectory As String, ByVal dirPath As String, ByVal domain As String, ByVal user As String, ByVal password As String) As Boolean
			Dim currentServerName As String = WebServerUtils.GetWebServerName
			Dim retVal As Boolean = False

			Try
                If IIS7ApplicationManager.ShouldUseIIS7() Then
                    Return IIS7ApplicationManager.CreateVirtualDir(virtualDirectory, dirPath, Require32bitPool())
                End If

                If WebServerUtils.UseIIS() Then

					Dim virtualDirectoryManager As VirtualDirectoryManager = New VirtualDirectoryManager()

					Dim webIISPath As String = VirtualDirectoryManager.GetIISPath(currentServerName, "1", virtualDirectory)
					Dim updateTextPast As String = "created"
					Dim updateTextPresent As String = "Created"
					Dim updateTextFuture As String = "create"
					Dim updateBackupMsg As String = ""
					' An existing metabase entry switches the wording to "update" for the failure
					' message below.
					If VirtualDirectoryManager.VirDirExists(webIISPath) Then
						updateTextPast = "updated"
						updateTextPresent = "Updated"
						updateTextFuture = "update"
						updateBackupMsg = "It will be overwritten and changed to " + dirPath + "."
					End If

					If (virtualDirectoryManager.CreateVirtualDirWithoutImpersonation(dirPath, _
																virtualDirectory, _
																True, _
																"", _
																VirtualDirectoryManager.Trinary.[True], _
																VirtualDirectoryManager.Trinary.[True], _
																VirtualDirectoryManager.Trinary.[False]) _
					) Then
						retVal = True

                    ElseIf (virtualDirectoryManager.CreateVirtualDir(dirPath, _
															virtualDirectory, _
															True, _
															"", _
															VirtualDirectoryManager.Trinary.[True], _
															VirtualDirectoryManager.Trinary.[True], _
															VirtualDirectoryManager.Trinary.[False], _
															user, _
															domain, _
															password, _
															True) _
                    ) Then
                        retVal = True
                    End If

                    If retVal Then Return retVal
                    StatusMessage.Show(StatusMessage.MessageLevel.InternalError, String.Format( _
                    "Could not create virtual directory ""http://{2}/{1}/"". " & _
                    "Make sure to " + updateTextFuture + " a virtual directory ""http://{2}/{1}"" that points to the physical directory ""{0}"".", _
                    dirPath, _
                    virtualDirectory, _
                    currentServerName), StatusMessage.MessagePriority.Normal, False)


				End If


			Catch ex As Exception
				StatusMessage.Show(StatusMessage.MessageLevel.InternalError, String.Format( _
					"Could not create virtual directory ""http://{2}/{1}/"". " & _
					"Make sure to create a virtual directory ""http://{2}/{1}/"" that points to the physical directory ""{0}""." + ex.Message, _
					dirPath, _
					virtualDirectory, _
					currentServerName), StatusMessage.MessagePriority.Trace, False)
				CommonUtils.LogException(ex, "Could not create virtual directory http://" + currentServerName + "/" + virtualDirectory + "/", "WizardUtils.VirtualDirectoryManager()", EventLogEntryType.Warning)
			End Try

			Return False

        End Function

        ''' <summary>
        ''' Creates the application's virtual directory, then a second one named after the
        ''' application when the names differ and the first call succeeded. Both use the application
        ''' directory and no credentials, so only the creation attempt without impersonation can use
        ''' credentials.
        ''' </summary>
        Friend Shared Function CreateVirtualDirectory() As Boolean
            Dim bothWorked As Boolean = True
            Dim thirdWorked As Boolean = True

            Dim virtualDirectoryUrl As String = ApplicationFunctions.GetApplicationVirtualDirectory()
            bothWorked = CreateVirtualDirectory(virtualDirectoryUrl, SharedUtils.GetApplicationDirectory(), "", "", "")

            Dim appName As String = ApplicationFunctions.GetApplicationName()
            thirdWorked = True
            If bothWorked AndAlso virtualDirectoryUrl <> appName Then
                thirdWorked = CreateVirtualDirectory(appName, SharedUtils.GetApplicationDirectory(), "", "", "")
            End If

            If Not bothWorked OrElse Not thirdWorked Then Return False
            Return True
        End Function
        ''' <summary>
        ''' Decision order: the cached value; then the RunUsingIIS setting, if one exists; then
        ''' False when the development server executable is installed; True when IIS is installed at
        ''' version 5 or later; otherwise False. e.g. with no setting, a development server found
        ''' and IIS 7 present, the result is False. The first decision is cached, and only SetIIS
        ''' changes it afterward.
        ''' </summary>
        Friend Shared Function UseIIS() As Boolean
            If IsNothing(_useIIS) AndAlso DesignerSettings.Current.HasSetting(DesignerSettings.ConfigurationKey.RunUsingIIS) Then
                _useIIS = DesignerSettings.Current.RunUsingIIS.ToString()
            End If
            If Not IsNothing(_useIIS) Then Return Boolean.Parse(_useIIS)

            If IsWebserverInstalled() Then
                _useIIS = Boolean.FalseString
            ElseIf IISInstalled() AndAlso IISVersionOK() Then
                _useIIS = Boolean.TrueString
            Else
                _useIIS = Boolean.FalseString
			End If

			Return Boolean.Parse(_useIIS)

		End Function
		''' <summary>
		''' Boolean string or Nothing, shared by UseIIS and SetIIS.
		''' </summary>
		Private Shared _useIIS As String = Nothing
		''' <summary>
		''' Overrides the cached choice without touching DesignerSettings, so it lasts only for this
		''' process.
		''' </summary>
		Friend Shared Sub SetIIS(useFlg As Boolean)
			If (useFlg) Then
				_useIIS = Boolean.TrueString
			Else
				_useIIS = Boolean.FalseString
			End If
		End Sub
		''' <summary>
		''' IIS mode reports the W3SVC service; otherwise it checks the recorded development server
		''' process id.
		''' </summary>
		Friend Shared Function WebServerRunning() As Boolean
			If UseIIS() Then
				Return IISRunning()
			Else
				Return IsWebserverRunning()
			End If

		End Function

		''' <summary>
		''' devServerRequired forces the development server even in IIS mode. The development server
		''' always serves the application directory.
		''' </summary>
		Friend Shared Function WebServerStart(Optional ByVal devServerRequired As Boolean = False) As Boolean
            If UseIIS() AndAlso Not devServerRequired Then
                Tracking.SaveTrack(myLocation, TrackItem.UserAction.Start, "IIS")
                Return IISStart()
            End If
            Tracking.SaveTrack(myLocation, TrackItem.UserAction.Start, "DevServer")
            Return Framework20WebServerStart(SharedUtils.GetApplicationDirectory())


        End Function

		''' <summary>
		''' Stops only the development server; IIS is never stopped here. Port and id are cleared
		''' before the kill, so WebServerExited sees -1 and returns at once. Returns False only when
		''' the process vanished between the running check and GetProcessById.
		''' </summary>
		Friend Shared Function WebServerStop() As Boolean
			If Not IsWebserverRunning() Then Return True

			Tracking.SaveTrack(myLocation, "Stop", "DevServer")

            MainForm.Instance.PortNumber = "-1"
            If MainForm.Instance.WebServerProcessId <> -1 Then
                Dim procId As Integer = MainForm.Instance.WebServerProcessId
                MainForm.Instance.WebServerProcessId = -1
                Try
                    Dim proc2 As Process = Process.GetProcessById(procId)
                    ' GetProcessById above throws when the process no longer exists, so the kill
                    ' runs only for a live process.
                    WebServerUtils.FrameworkWebserverStop(procId)
                Catch ex As Exception
                    Return False
                End Try
            End If

            Return True
        End Function

		''' <summary>
		''' Returns "" outside an ASP.NET request, where there is no HttpContext; otherwise the
		''' server variable's value, which can be Nothing for an unknown key.
		''' </summary>
		Friend Shared Function GetWebServerVariable(ByVal varKey As String) As String
			Dim _value As String = ""
			Dim context As System.Web.HttpContext = System.Web.HttpContext.Current
            If Not IsNothing(context) Then
                Dim req As System.Web.HttpRequest = context.Request
                If Not req Is Nothing Then
                    _value = req.ServerVariables(varKey)
                End If
            End If
			Return _value
		End Function

        ''' <summary>
        ''' Last resolved host name. Every GetWebServerName call with a URL prefix overwrites it;
        ''' without a prefix an earlier value is kept and returned.
        ''' </summary>
        Private Shared _hostName As String = Nothing
		Friend Shared Function GetWebServerName() As String
			'Get the hostname from application settings.
            Dim url As String = ApplicationFunctions.GetUrlPrefix()
            If Not IsNothing(url) Then
                _hostName = url.Substring(url.IndexOf("://") + 3)
                If _hostName.IndexOf(":") >= 0 Then
                    _hostName = _hostName.Substring(0, _hostName.IndexOf(":"))
                End If
            End If

			' Without a URL prefix or an earlier value, "localhost" is used when it resolves,
			' otherwise the machine's DNS host name.
			If IsNothing(_hostName) Then
				Try
					Dim ipEntry As IPHostEntry = Dns.GetHostEntry("localhost")

					If Not IsNothing(ipEntry) Then
						_hostName = "localhost"
					Else
						_hostName = Dns.GetHostName
					End If
				Catch ex As Exception
					_hostName = Dns.GetHostName
				End Try
			End If

            Return _hostName
        End Function

        Friend Shared Function GetWebServerPortNumber(Optional ByVal forDevServer As Boolean = False) As String
            ' In IIS mode this returns the URL's port or "80" without binding anything.
            ' GetFreePort also goes through this path unless it asks for a development server port.
            If UseIIS() AndAlso Not forDevServer Then
                Dim url As String = ApplicationFunctions.GetUrlPrefix()
                If Not IsNothing(url) Then
                    url = url.Substring(url.IndexOf("://") + 3)
                    If url.IndexOf(":") >= 0 Then
                        Return url.Substring(url.IndexOf(":") + 1)
                    End If
                End If
                Return "80"
            End If


            ' A running development server keeps its port. Otherwise MainForm's port, then the
            ' configured port, are tried before binding a fresh one. e.g. MainForm "80" with an
            ' empty configured port gives an OS-assigned port.
            If IsWebserverRunning() Then
                Return MainForm.Instance.PortNumber.ToString()
            End If

            Dim port As String = MainForm.Instance.PortNumber
            If IsNothing(port) OrElse _
            port.Trim() = "" OrElse _
            port = "-1" OrElse _
            port = "80" _
            Then
                port = DesignerSettings.Current.DevelopmentServerPort
            End If
            If Not IsNothing(port) AndAlso port <> "" AndAlso port <> "-1" Then
                Return port
            End If

            Dim ipAdr As IPAddress = IPAddress.Parse(HostInfo.GetIPAddress())
            Dim prt As Integer = 0
            Try
                Dim ipEndPoint As EndPoint = New IPEndPoint(ipAdr, 0)
                Dim s As Socket = New Socket(ipEndPoint.AddressFamily, SocketType.Stream, ProtocolType.Tcp)
                s.Bind(ipEndPoint)
                prt = CType(s.LocalEndPoint, IPEndPoint).Port
                s.Close()
                Return prt.ToString()
            Catch ex As Exception
            End Try
            ' Reached only when binding fails, so "8080" is returned without checking whether it
            ' is free.
            Return "8080"
        End Function

        ''' <summary>
        ''' Reads Version, Build and IntegratedBrowser from the browser's registry key and joins
        ''' them as "&lt;Version&gt;:Build &lt;Build&gt;:Integrated Browser
        ''' &lt;IntegratedBrowser&gt;". A missing key or value makes the member access throw, and
        ''' the Catch returns "Unknown".
        ''' </summary>
        Friend Shared Function GetBrowserInfo() As String
            Try
                Const subKeyName As String = "SOFTWARE\Microsoft\Internet Explorer"
                Dim inetKey As RegistryKey = Registry.LocalMachine.OpenSubKey(subKeyName, False)

                Dim version As String = inetKey.GetValue("Version").ToString()

                Dim build As String = inetKey.GetValue("Build").ToString()

                Dim integrated As String = inetKey.GetValue("IntegratedBrowser").ToString()

                Return (version & ":Build " & build & ":Integrated Browser " & integrated)
            Catch ex As Exception
                Return "Unknown"
            End Try

        End Function
    End Class
End Namespace
