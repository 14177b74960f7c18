' Opens web pages for the designer. Browse first hands the URL to the shell; if that throws, it
' starts the browser named by the registry's .htm association directly, with the URL as an
' argument. GetDefaultBrowserCommand reads that command once and caches it in a shared field.
' RunTroubleShootingWizard checks that the application's framework is installed, starts the
' built-in web server when IIS is not used, and browses to the troubleshooting page under the
' application directory.
Imports System.IO
Imports GalvaVik.Designer.ApplicationFunctions
Imports GalvaVik.Designer
Imports Microsoft.Win32
Imports System.Diagnostics

Namespace DesignerUI
Friend Class WebBrowserUtils
    ''' <summary>
    ''' Nothing means the command has not been looked up yet; once set, the value (including the
    ''' IExplore.exe fallback) is reused for the life of the process.
    ''' </summary>
    Private Shared _defaultBrowserCommand As String = Nothing
    ''' <summary>
    ''' Follows HKLM\Software\Classes\.htm to its class name (htmlfile when the default value is
    ''' missing) and reads that class's shell\open\command; any missing key or error leaves
    ''' IExplore.exe.
    ''' </summary>
    Private Shared Function GetDefaultBrowserCommand() As String
        If Not IsNothing(_defaultBrowserCommand) Then
            Return _defaultBrowserCommand
        End If

        Dim myLocalMachine As RegistryKey = Registry.LocalMachine
        Dim fileName As String

        Try
            fileName = "IExplore.exe"
            Using rootKey As RegistryKey = myLocalMachine.OpenSubKey("Software\Classes\.htm")
            If Not IsNothing(rootKey) Then
                Dim regString As String = CStr(rootKey.GetValue("", "htmlfile"))

                Using browserKey As RegistryKey = myLocalMachine.OpenSubKey("Software\Classes\" & regString)
                If Not IsNothing(browserKey) Then
                    Using commandKey As RegistryKey = browserKey.OpenSubKey("shell\open\command")
                    If Not IsNothing(commandKey) Then
                        fileName = CStr(commandKey.GetValue("", "IExplore.exe"))
                    End If
                    End Using
                End If
                End Using
            End If
            End Using
        Catch exc As Exception
            fileName = "IExplore.exe"
        End Try

        ' make sure to remove quotes...some systems seem to have them...other don't...
        fileName = fileName.Replace("""", "")
        _defaultBrowserCommand = fileName
        Return _defaultBrowserCommand
    End Function
    
    Friend Shared Sub Browse(ByVal url As String)
        Try
            System.Diagnostics.Process.Start(url)
        Catch ex1 As Exception
            Try
            Dim browserpath As String = GetDefaultBrowserCommand()
            Dim BrowserArgs As String
            
            ' Splits the command at the first ".exe " in any letter case: "C:\B\b.exe -url %1"
            ' gives the path C:\B\b.exe and the args " -url %1". Without a match, the whole string
            ' is the path and there are no args.
            Dim BrowserSlots As Integer = BaseClasses.Utils.StringUtils.InvariantLCase(browserpath).IndexOf(".exe ")
            If BrowserSlots >= 0 Then
                BrowserArgs = browserpath.Substring(BrowserSlots + 4)
                browserpath = browserpath.Substring(0, BrowserSlots + 4)
            Else
                BrowserArgs = ""
            End If
            
            Dim BrowserWorkingFile As FileInfo = Nothing
            Dim BrowserWorkingDir As String = ""
            ' The working directory is set to the browser's own folder only when the path names an
            ' existing file; otherwise it stays empty.
            If System.IO.File.Exists(browserpath) Then
                BrowserWorkingFile = New FileInfo(browserpath)
                BrowserWorkingDir = BrowserWorkingFile.DirectoryName
            End If
            
            ' Quotes inside the URL are stripped so that the added pair keeps it one argument; a
            ' %1 placeholder is replaced by it, and otherwise the URL is appended after a space.
            Dim quotedUrl As String = """" & Replace(url, """", "") & """"
            If BrowserArgs.IndexOf("%1") <> -1 Then
                BrowserArgs = BrowserArgs.Replace("%1", quotedUrl)
            Else
                BrowserArgs = BrowserArgs & " " & quotedUrl
            End If
            
            Dim p As Process = New Process
            p.StartInfo.RedirectStandardOutput = False
            ' Starts the executable directly with the built argument string; the Process object is
            ' released at once because nothing waits on the browser.
            p.StartInfo.UseShellExecute = False
            p.StartInfo.WindowStyle = ProcessWindowStyle.Normal
            p.StartInfo.WorkingDirectory = BrowserWorkingDir
            p.StartInfo.FileName = browserpath
            p.StartInfo.Arguments = BrowserArgs
            p.Start()
            p.Dispose()
            Catch ex2 As Exception
                ' Both exception messages are included so the user sees why the shell launch and
                ' the direct launch each failed.
                Dim msg As String = _
                    "Error navigating to " & url & ".  Please try navigating to this URL by hand using your web browser.  " _
                    & "The errors were: " & ControlChars.CrLf & ControlChars.CrLf _
                    & ex1.Message & ControlChars.CrLf & ControlChars.CrLf _
                    & ex2.Message
                MessageBox.Show(msg, "Browser Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        End Try
    End Sub
    
    ''' <summary>
    ''' Stops with a warning when the framework is missing; a v4_0 application on a machine that has
    ''' 4.5 is told to switch frameworks in the wizard instead of installing 4.0.
    ''' </summary>
    Friend Shared Sub RunTroubleShootingWizard()
        Dim fx As DesignerSettings.WhichFrameworkVersion = AppInfoSettings.Current.GetFrameworkFromString

        If Not CommonUtils.IsFrameworkInstalled(fx) Then 
            Dim msg As String
            If fx = DesignerSettings.WhichFrameworkVersion.v4_0 AndAlso _
                    CommonUtils.IsFramework45Installed() Then
                msg &= "Before you can test this application, you must run the Application Wizard to change the application to the .NET Framework 4.5"
            Else
                ' For example, v3_5 appears in the message as "v3.5".
                msg = "You need to install .NET Framework " & fx.ToString().Replace("_", ".") & " before you can test the application."
            End If
            Dim caption As String = ".NET Framework Not Installed"
            MessageBox.Show(msg, caption, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        ' The built-in server is started only when IIS is not in use and the server is not already
        ' running.
        If Not WebServerUtils.UseIIS AndAlso Not  WebServerUtils.IsWebserverRunning Then
            WebServerUtils.WebServerStart(False)
        End If
        
        Dim address As String = GetApplicationDirectory & "\Troubleshooting\default.html"
        Dim url As String = GetPageUrl(address, False)
        
        ' Nothing is browsed when GetPageUrl yields Nothing or an empty string.
        If Not IsNothing(url) AndAlso url.Length > 0 Then
            WebBrowserUtils.Browse(url)
        End If
    End Sub
    
End Class
End Namespace
