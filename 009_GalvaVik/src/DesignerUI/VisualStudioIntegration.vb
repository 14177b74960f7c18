' Opens the current application's solution, plus any queued .vb or .cs files, in Visual Studio
' from a background thread. Callers queue files with AddFileToOpen and then call
' LaunchVisualStudio. That thread first looks for a running devenv whose main window title starts
' with the application name; if one is found, its window is activated and each queued file is
' handed to the shell. Otherwise SetupStartInfo picks the devenv path from the registry, using the
' solution's Visual Studio version or else the framework version, builds a command line of the
' solution plus the queued files, and starts a new process. Warnings reach the user through Invoke
' on the main form.
Imports GalvaVik.Designer
Imports GalvaVik.Designer.ApplicationFunctions
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports System.Diagnostics

Namespace DesignerUI
''' <summary>
''' FilesToOpen and CurrentProcess are instance state, so files must be queued on the same instance
''' that is later launched.
''' </summary>
Friend Class VisualStudioIntegration
    
    '************************************************************************
    '   Constants and global variable declarations
    '************************************************************************
    Private HWND_TOPMOST As IntPtr
    Private HWND_NOTOPMOST As IntPtr
    Private SWP_NOSIZE As Integer
    
    Private Declare Function BringWindowToTop Lib "User32.dll" (ByVal hWnd As IntPtr) As Integer
    Private Declare Function SetActiveWindow Lib "User32.dll" (ByVal hWnd As IntPtr) As IntPtr
    ''' <summary>
    ''' With fAltTab True, Windows switches to the window as though the user had pressed Alt+Tab.
    ''' </summary>
    Private Declare Sub SwitchToThisWindow Lib "User32.dll" (ByVal hWnd As IntPtr, ByVal fAltTab As Boolean)
    
    Private Declare Function SetWindowPos Lib "User32.dll" ( _
        ByVal hWnd As IntPtr, _
        ByVal hWndInsertAfter As IntPtr, _
        ByVal x As Integer, _
        ByVal y As Integer, _
        ByVal xx As Integer, _
        ByVal cy As Integer, _
        ByVal wFlags As Integer) _
        As Integer
    
    ''' <summary>
    ''' Holds either the matched running devenv or the new process being started; OpenFile does
    ''' nothing while it is Nothing.
    ''' </summary>
    Private CurrentProcess As Process
    ''' <summary>
    ''' Queue of paths, already wrapped in quotes when they contain a space; nothing in this class
    ''' removes entries, so earlier files are passed again on later launches.
    ''' </summary>
    Private FilesToOpen As New ArrayList
    
    ''' <summary>
    ''' Queues only non-empty paths ending in .vb or .cs, in any letter case; for example C:\My
    ''' App\Form1.vb is stored wrapped in quotes so it stays one argument on devenv's command line,
    ''' while other extensions are dropped without notice.
    ''' </summary>
    Friend Sub AddFileToOpen(ByVal file As String)
        If Not IsNothing(file) AndAlso file.Length > 0 Then
            If file.ToLower.EndsWith(".vb") OrElse file.ToLower.EndsWith(".cs") Then
                If file.IndexOf(" ") >= 0 Then
                    FilesToOpen.Add("""" & file & """")
                Else
                    FilesToOpen.Add(file)
                End If
            End If
        End If
    End Sub
    
    ''' <summary>
    ''' Runs StartVisualStudio on a new thread so the UI is not held up by the process search or by
    ''' the wait of up to 10 seconds for a new instance; the thread name carries a log id suffix.
    ''' </summary>
    Friend Sub LaunchVisualStudio()
        Dim launchThread As New System.Threading.Thread(AddressOf StartVisualStudio)
        launchThread.Name = "StartVisualStudio" & CommonUtils.LogID(False)
        launchThread.Start()
    End Sub
    
    ''' <summary>
    ''' Runs on the launch thread, where any exception is turned into a warning dialog on the main
    ''' form instead of escaping the thread.
    ''' </summary>
    Private Sub StartVisualStudio()
        Try
            Dim appName As String = GetApplicationName()
            Dim setFocus As Boolean = False
            Dim currentProc As Process = Nothing
            Dim result As Boolean = True
            ' Only the first devenv whose window title starts with the application name is reused,
            ' so a solution that is already open is brought forward instead of starting a second
            ' instance.
            For Each currentProc In Process.GetProcessesByName("devenv")
                If currentProc.MainWindowTitle.StartsWith(appName) Then
                    SetActiveWindow(currentProc.MainWindowHandle)
                    SwitchToThisWindow(currentProc.MainWindowHandle, True)
                    setFocus = True
                    CurrentProcess = currentProc
                    Exit For
                End If
            Next
            
            ' When a running instance is reused, queued files are opened through the shell instead
            ' of being placed on a command line.
            If setFocus Then
                OpenFiles()
                Return
            End If
            
            ' A fresh Process is needed because SetupStartInfo fills in its StartInfo; a False
            ' return means no install path was found and the warning has already been shown.
            CurrentProcess = New Diagnostics.Process
            If Not SetupStartInfo(True) Then
                Return
            End If
            CurrentProcess.Start()
            ' Blocks this background thread for at most 10000 ms while the new instance becomes
            ' ready for input.
            result = CurrentProcess.WaitForInputIdle(10000)
        Catch exc As Exception
            ' Invoke moves the warning onto the main form's UI thread, because this code runs on
            ' the launch thread.
            Main.MainForm.Instance.Invoke(ShowWarningProp, "Cannot start Microsoft Visual Studio", exc.Message)
        End Try
    End Sub
    
    ''' <summary>
    ''' Prepares CurrentProcess.StartInfo for a direct, non-shell launch of devenv and returns False
    ''' when there is no process or no install path. The executable comes from GetVisualStudioPath,
    ''' and the arguments are the solution path (when UseProjectFile is True) followed by each
    ''' queued file.
    ''' </summary>
    Private Function SetupStartInfo(ByVal UseProjectFile As Boolean) As Boolean
        If IsNothing(CurrentProcess) OrElse IsNothing(CurrentProcess.StartInfo) Then
            Return False
        End If

        Dim v As Object
        Dim framework As DesignerSettings.WhichFrameworkVersion = AppInfoSettings.Current.GetFrameworkFromString
        Dim applicationName As String = GetApplicationName()
        Dim applicationDir As String = GetApplicationDirectory()
        
        CurrentProcess.StartInfo.UseShellExecute = False
        CurrentProcess.StartInfo.RedirectStandardOutput = False
        CurrentProcess.StartInfo.RedirectStandardError = False
        CurrentProcess.StartInfo.CreateNoWindow = True

        ' The solution's recorded version takes precedence; the framework decides the version only
        ' when that string is empty or not one of the known values.
        Dim vsVersion As String = VS2005SolutionFile.GetVSVersion()
        CurrentProcess.StartInfo.FileName = GetVisualStudioPath(framework, vsVersion)
        
        Dim validVerbs As New ArrayList(CurrentProcess.StartInfo.Verbs)
        If validVerbs.Contains("runas") Then
            CurrentProcess.StartInfo.Verb = "runas" '// needed if UAC is disabled
        Else
            CurrentProcess.StartInfo.Verb = "open"
        End If
        
        ' An empty path means no matching registry key or value was found. The message names the
        ' edition chosen by the same rules GetVisualStudioPath uses: "VS2010" reports 2010, and an
        ' unknown version with framework v3_5 reports 2008.
        If IsNothing(CurrentProcess.StartInfo.FileName) OrElse CurrentProcess.StartInfo.FileName.Trim.Length <= 0 Then
            Dim frameworkStr As String = ""
            If Not String.IsNullOrEmpty(vsVersion) Then
                Select Case vsVersion
                    Case "VS2013"
                        frameworkStr = "Microsoft Visual Studio 2013 does not seem to be installed.  Please install Microsoft Visual Studio 2013 before launching the application in Visual Studio."
                    Case "VS2012"
                        frameworkStr = "Microsoft Visual Studio 2012 does not seem to be installed.  Please install Microsoft Visual Studio 2012 before launching the application in Visual Studio."
                    Case "VS2010"
                        frameworkStr = "Microsoft Visual Studio 2010 does not seem to be installed.  Please install Microsoft Visual Studio 2010 before launching the application in Visual Studio."
                    Case "VS2008"
                        frameworkStr = "Microsoft Visual Studio 2008 does not seem to be installed.  Please install Microsoft Visual Studio 2008 before launching the application in Visual Studio."
                    Case "VS2005"
                        frameworkStr = "Microsoft Visual Studio 2005 does not seem to be installed.  Please install Microsoft Visual Studio 2005 before launching the application in Visual Studio."
                    Case Else
                        Select Case framework
                            Case DesignerSettings.WhichFrameworkVersion.v2_0
                                frameworkStr = "Microsoft Visual Studio 2005 does not seem to be installed.  Please install Microsoft Visual Studio 2005 before launching the application in Visual Studio."
                            Case DesignerSettings.WhichFrameworkVersion.v3_5
                                frameworkStr = "Microsoft Visual Studio 2008 does not seem to be installed.  Please install Microsoft Visual Studio 2008 before launching the application in Visual Studio."
                            Case DesignerSettings.WhichFrameworkVersion.v4_0
                                frameworkStr = "Microsoft Visual Studio 2010 does not seem to be installed.  Please install Microsoft Visual Studio 2010 before launching the application in Visual Studio."
                            Case DesignerSettings.WhichFrameworkVersion.v4_5
                                frameworkStr = "Microsoft Visual Studio 2012 does not seem to be installed.  Please install Microsoft Visual Studio 2012 before launching the application in Visual Studio."
                        End Select
                End Select
            Else
            Select Case framework
            Case DesignerSettings.WhichFrameworkVersion.v2_0
                    frameworkStr = "Microsoft Visual Studio 2005 does not seem to be installed.  Please install Microsoft Visual Studio 2005 before launching the application in Visual Studio."
            Case DesignerSettings.WhichFrameworkVersion.v3_5
                    frameworkStr = "Microsoft Visual Studio 2008 does not seem to be installed.  Please install Microsoft Visual Studio 2008 before launching the application in Visual Studio."
                Case DesignerSettings.WhichFrameworkVersion.v4_0
                    frameworkStr = "Microsoft Visual Studio 2010 does not seem to be installed.  Please install Microsoft Visual Studio 2010 before launching the application in Visual Studio."
                Case DesignerSettings.WhichFrameworkVersion.v4_5
                    frameworkStr = "Microsoft Visual Studio 2012 does not seem to be installed.  Please install Microsoft Visual Studio 2012 before launching the application in Visual Studio."
            End Select
            End If
            Main.MainForm.Instance.Invoke(ShowWarningProp, "Cannot locate Microsoft Visual Studio", frameworkStr)
            Return False
        End If

        CurrentProcess.StartInfo.Arguments = ""
        
        Dim projectFilename As String = ""
        ' For example, directory C:\Apps\My Shop and name MyShop give C:\Apps\My Shop\MyShop.sln,
        ' which is then quoted because it contains a space.
        If UseProjectFile Then projectFilename = System.IO.Path.Combine(applicationDir, applicationName & ".sln")
        If projectFilename.IndexOf(" ") >= 0 Then projectFilename = """" & projectFilename & """"
        ' With UseProjectFile False the string starts empty, and each queued file still adds a
        ' leading space.
        CurrentProcess.StartInfo.Arguments &= projectFilename
        
        ' Queued files were already quoted where needed, so each is appended after a single space,
        ' with the host's separator (a "\" escapes the next character in Mono's argument split).
        For Each v In FilesToOpen
            CurrentProcess.StartInfo.Arguments &= " " & CStr(v).Replace("\"c, System.IO.Path.DirectorySeparatorChar)
        Next
        Return True
    End Function
   
    ''' <summary>
    ''' Supplies a delegate to ShowWarningSub for Control.Invoke, which needs a Delegate object
    ''' rather than a bare method address.
    ''' </summary>
    Private ReadOnly Property ShowWarningProp() As ShowWarningDelegate
        Get
            Return AddressOf ShowWarningSub
        End Get
    End Property
    
    Private Delegate Sub ShowWarningDelegate(ByVal title As String, ByVal msg As String)
    ''' <summary>
    ''' Runs on the UI thread through Invoke and parents the dialog to the main form.
    ''' </summary>
    Private Sub ShowWarningSub(ByVal title As String, ByVal msg As String)
        MessageBox.Show(Main.MainForm.Instance, msg, title, MessageBoxButtons.OK, MessageBoxIcon.Warning)
    End Sub
    
    ''' <summary>
    ''' Opens each queued entry through the shell, one Process.Start per file, so each file goes to
    ''' whatever program is registered for its extension.
    ''' </summary>
    Private Sub OpenFiles()
        Dim v As Object
        For Each v In FilesToOpen
            OpenFile(CStr(v))
        Next
    End Sub
    
    Private Sub OpenFile(ByVal file As String)
        ' Acts only while CurrentProcess is set, that is, after StartVisualStudio has found or
        ' created a process.
        If Not IsNothing(CurrentProcess) AndAlso Not IsNothing(file) AndAlso file.Length > 0 Then
            System.Diagnostics.Process.Start(file)
        End If
    End Sub
    
    ''' <summary>
    ''' Reads the devenv path from HKEY_LOCAL_MACHINE under the Setup\VS key of the chosen version;
    ''' for example "VS2012", or framework v4_5 with no known version, selects 11.0. The 8.0 default
    ''' remains when neither matches. Returns Nothing when the key is missing or any error occurs,
    ''' which SetupStartInfo reports as not installed.
    ''' </summary>
    Private Function GetVisualStudioPath(ByVal framework As DesignerSettings.WhichFrameworkVersion, _
                                         ByVal vsVersion As String) As String
        Dim vsTrimmedRegKey As String
        Dim key As RegistryKey = Nothing
        Dim vsPath As String
        Try
            vsTrimmedRegKey = "SOFTWARE\Microsoft\VisualStudio\8.0\Setup\VS"
            If Not String.IsNullOrEmpty(vsVersion) Then
                Select Case vsVersion
                    Case "VS2013"
                        vsTrimmedRegKey = "Software\Microsoft\VisualStudio\12.0\Setup\VS"
                    Case "VS2012"
                        vsTrimmedRegKey = "SOFTWARE\Microsoft\VisualStudio\11.0\Setup\VS"
                    Case "VS2010"
                        vsTrimmedRegKey = "SOFTWARE\Microsoft\VisualStudio\10.0\Setup\VS"
                    Case "VS2008"
                        vsTrimmedRegKey = "SOFTWARE\Microsoft\VisualStudio\9.0\Setup\VS"
                    Case "VS2005"
                        vsTrimmedRegKey = "SOFTWARE\Microsoft\VisualStudio\8.0\Setup\VS"
                    Case Else
                        Select Case framework
                            Case DesignerSettings.WhichFrameworkVersion.v2_0
                                vsTrimmedRegKey = "SOFTWARE\Microsoft\VisualStudio\8.0\Setup\VS"
                            Case DesignerSettings.WhichFrameworkVersion.v3_5
                                vsTrimmedRegKey = "SOFTWARE\Microsoft\VisualStudio\9.0\Setup\VS"
                            Case DesignerSettings.WhichFrameworkVersion.v4_0
                                vsTrimmedRegKey = "SOFTWARE\Microsoft\VisualStudio\10.0\Setup\VS"
                            Case DesignerSettings.WhichFrameworkVersion.v4_5
                                vsTrimmedRegKey = "SOFTWARE\Microsoft\VisualStudio\11.0\Setup\VS"
                        End Select
                End Select
            Else
            Select Case framework
            Case DesignerSettings.WhichFrameworkVersion.v2_0
                vsTrimmedRegKey = "SOFTWARE\Microsoft\VisualStudio\8.0\Setup\VS"
                Case DesignerSettings.WhichFrameworkVersion.v3_5
                vsTrimmedRegKey = "SOFTWARE\Microsoft\VisualStudio\9.0\Setup\VS"
                Case DesignerSettings.WhichFrameworkVersion.v4_0
                    vsTrimmedRegKey = "SOFTWARE\Microsoft\VisualStudio\10.0\Setup\VS"
                Case DesignerSettings.WhichFrameworkVersion.v4_5
                    vsTrimmedRegKey = "SOFTWARE\Microsoft\VisualStudio\11.0\Setup\VS"
            End Select
            End If
            key = Registry.LocalMachine.OpenSubKey(vsTrimmedRegKey)
            If Not IsNothing(key) Then
                ' The EnvironmentPath value is used as the executable path; if the value is
                ' missing, ToString throws, and the empty Catch turns that into a Nothing result.
                vsPath = key.GetValue("EnvironmentPath").ToString
                Return vsPath
            End If
        Catch exc As Exception
        Finally
            ' The key is closed on both the success path and the failure path.
            If Not IsNothing(key) Then key.Close()
        End Try
        Return Nothing
    End Function
   
End Class
End Namespace
