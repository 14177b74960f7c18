Imports System.IO
Imports System.Threading
Imports Microsoft.Win32
Imports System.Environment
Imports GalvaVik.Designer
Imports System.Reflection


Namespace DesignerUI.Main
''' <summary>
''' Startup checks in two groups: one that throws on the first failure and one that only warns, each
''' invoked by the caller.
''' </summary>
Class SystemCheck

    Private Shared myLocation As String = "SystemCheck"
    ' Make sure you update the version here everytime we change to a new version.
    ' Format is <Major>.<Minor>.<Build>.<Revision>
    Private Shared XheoVersionRequired As New Version("4.0.2000.4314")

    ' Set max number of temp files. Anything more than this starts to cause compile errors.
    Private Shared maxTempsize As Integer = 50000

    ''' <summary>
    ''' Each failing check throws an Exception whose Message is meant for the user. Returning
    ''' normally means every check passed.
    ''' </summary>
    Friend Shared Sub RunExitOnFailChecks()
        ' These checks  always cause the program to exit if they aren't successful
        ' Add new exit-on-fail checks below this line

        Dim msg As String = ""

        GalvaVik.Tools.LicenseManager.VerifyLicenseFile()

        '
        ' In Windows 7, new users are placed into a privileged group by default.  This means the 
        ' parent process gets permission denied when it tries to spawn the introduction page and 
        ' other utility programs.
        '
        Dim pathToDesignerConfigFile As String = SharedUtils.GetDesignerPath("", "Designer.config")

        ' The write-access test is skipped entirely when the config file does not exist.
        If System.IO.File.Exists(pathToDesignerConfigFile) Then
            Try
                ' Since the source files were probably read-only, need to copy to dest and set to RW
                System.IO.File.SetAttributes(pathToDesignerConfigFile, System.IO.FileAttributes.Normal)
            Catch ex As Exception
                ' Clearing the attributes to Normal removes ReadOnly. Failing to do so is treated
                ' as lacking write access to the config file.
                msg = "Insufficient privileges to run GalvaVik Designer.  If your Windows login account is not the same as the one used to install GalvaVik Designer, you may not have sufficient privileges.  Please make sure you are logged in as a user with read/write access to " & pathToDesignerConfigFile _
                    & "." & vbCrLf & vbCrLf & "The system error message is:" & vbCrLf & ex.Message
                ' The inner exception often holds the underlying OS reason, so it is appended.
                If Not IsNothing(ex.InnerException) Then
                    msg += vbCrLf & ex.InnerException.Message
                End If

                Throw New Exception(msg)
            End Try
        End If

        Dim tempPath As String = GetEnvironmentVariable("temp")
        Dim filesInTempCount As Long = SharedUtils.GetFileCount(tempPath)
        ' The test is strictly greater than, so exactly 50000 files still passes. This leaves a
        ' margin below the 65535-file limit quoted in the message.
        If filesInTempCount > maxTempsize Then
            msg = "Microsoft Windows has a limitation of 65535 files in the temporary folder, and already you have over " & filesInTempCount & " files.  Microsoft .NET compilation creates a number of temporary files and exceeding the limit will result in problems with your application." & vbCrLf & vbCrLf & "You must clean the temporary folder located at: " & tempPath

            Dim dialogResult1 As System.Windows.Forms.DialogResult = _
                MessageBox.Show(msg, "Temp folder check", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

            ' Override the msg to something more cryptic
            msg = "GalvaVik Designer cannot run because of temporary file conflicts."

            ' The detailed text was already shown in the dialog above, so the thrown message is
            ' kept short.
            Throw New Exception(msg)
        End If


        ' Attempt to create a temp file here, where we will place binaries, to see if we have write
        ' permissions
        Dim myTempFile As String = System.IO.Path.GetTempFileName
        ' Both ways out of this block leave the method, through Exit Sub or Throw, so this must
        ' stay the last check.
        Try

            ' Now see if you have permissions to write to the temp file
            SharedUtils.WriteTextFile(myTempFile, "Testing permissions", False, True, "UTF8")

            File.Delete(myTempFile)

            ' Finally still runs after Exit Sub, so the file is deleted a second time. File.Delete
            ' does not throw when the file is already gone.
            Exit Sub

        Catch ex As Exception
            msg = "Unable to initialize GalvaVik Designer.  Insufficient privileges for creating temporary files.  If your Windows login account is not the same as the one used to install GalvaVik Designer, you may not have sufficient privileges.  Please make sure you are logged in as a user with write access to " & System.IO.Path.GetTempPath() _
                & "." & vbCrLf & vbCrLf & "The system error message is:" & vbCrLf & ex.Message
            If Not IsNothing(ex.InnerException) Then
                msg += vbCrLf & ex.InnerException.Message
            End If

            Throw New Exception(msg)

        Finally
            File.Delete(myTempFile)
        End Try

        ' Add new exit-on-fail checks above this line
    End Sub

    ''' <summary>
    ''' A failed check here only shows a dialog, and the next check still runs.
    ''' </summary>
    Friend Shared Sub RunWarnOnFailChecks()
        ' These checks  continue running even if they fail
        ' Add non-terminal checks below this line

        Dim msg As String = ""
        ' When the licensing assembly is not loaded, GetXheoVersion returns an empty string. The
        ' Version constructor throws on that, which skips every check below.
        Dim xheoVersionRunning As New Version(GetXheoVersion())

        'current version does not meet xheo minimum requirements
        If xheoVersionRunning < XheoVersionRequired Then

            msg = "An incorrect version of the Xheo .dll has been loaded for this program.  This program requires version: " & XheoVersionRequired.ToString() & ", but it is using version: " & xheoVersionRunning.ToString() & ". If you have problems with license activation, please see the Online help at http://www.galvavik.com/products/OnlineHelp.aspx in section IX. Reference, Troubleshooting."

            Dim dialogResult1 As System.Windows.Forms.DialogResult = _
                MessageBox.Show(msg, "Xheo .dll Check", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If

        '.NET update level check
        Dim frameworkInstalled As Boolean
        Dim frameworkSP1Installed As Boolean
        frameworkInstalled = GalvaVik.Designer.CommonUtils.IsFramework35Installed()
        frameworkSP1Installed = GalvaVik.Designer.CommonUtils.IsFramework35SP1Installed()

        ' Both must be true. For example, 3.5 without SP1 still shows the warning.
        If frameworkInstalled = True And frameworkSP1Installed = True Then
            'Do nothing if everything is OK
        Else
            msg = "GalvaVik Designer requires Microsoft .NET Framework 3.5 SP1 (Service Pack 1)" & vbCrLf & vbCrLf
            msg = msg & "GalvaVik Designer has detected this is not installed on your machine. We recommend "
            msg = msg & "you close GalvaVik Designer now and install the .NET Framework and service pack.  " & vbCrLf & vbCrLf
            msg = msg & "You may download .NET Framework 3.5 SP1 from the Microsoft Download Center.  (Search for ""download .NET Framework 3.5 SP1"" on the Internet.)" & vbCrLf & vbCrLf
            msg = msg & "If you choose to continue, the Application Wizard may hang when attempting to build an application,  "
            msg = msg & "and you will have to manually terminate the GalvaVik Designer process."

            Dim dialogResult2 As System.Windows.Forms.DialogResult = _
                MessageBox.Show(msg, ".NET Framework Check", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If

        'Check Registry for Fips Algorithm Policy Setting
        '===========================================================
        Dim LmSoftOnPath As String = "System\CurrentControlSet\Control\Lsa\FIPSAlgorithmPolicy"
        Dim CuSoftOnPath As String = "System\CurrentControlSet\Control\Lsa\FIPSAlgorithmPolicy"
        Dim Key As String = "Enabled"
        Dim regKey As RegistryKey
        Dim regKeyValue As String = ""

        ' Any registry access error is swallowed so that the remaining warning checks still run.
        Try
            ' The key is opened read-only. A missing key returns Nothing and no warning is shown.
            regKey = Registry.LocalMachine.OpenSubKey(CuSoftOnPath, False)
            If Not IsNothing(regKey) Then
                ' A missing value converts to Nothing and is skipped. A DWORD such as 1 becomes
                ' "1" and warns, because any value other than "0" warns.
                regKeyValue = CStr(regKey.GetValue(Key))
                If Not IsNothing(regKeyValue) Then
                    If Not regKeyValue.Equals("0") Then
                        msg = "The Fips Algorithm Policy Registry Setting on this machine may " & _
                        "conflict with activation of GalvaVik Designer. " & _
                        "We have experienced problems with activation when FipsAlgorithmPolicy is turned ON. " & _
                        "Please set the value to 0 to turn it OFF. " & vbCrLf & vbCrLf
                        ' RegistryKey.ToString gives the full key name including the hive, so the
                        ' user can find it.
                        msg += "You will find the key setting in the registry at : " & regKey.ToString()
                        MessageBox.Show(msg, "Fips Algorithm Policy Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End If
                End If
            End If
        Catch ex As Exception
            ' ignore exceptions
        End Try

        ' by default, if .NET 4.5 is installed, check for IIS Express presence
        If (GalvaVik.Designer.CommonUtils.IsFramework45Installed()) Then
            If (Not WebServerUtils.IISExpressInstalled(False)) Then
                msg = _
                    "We recommend using Microsoft IIS Express " & vbCrLf & _
                    "to run .NET 4.5 applications during development.  " & vbCrLf & _
                    "Install Microsoft IIS Express now?"
                Dim reply As System.Windows.Forms.DialogResult = _
                    MessageBox.Show(msg, "IIS Express Installation Check", MessageBoxButtons.YesNo, MessageBoxIcon.Warning)
                If (reply = Windows.Forms.DialogResult.Yes) Then
                    Dim errors As String = ""          ' used to log various errors we run into trying to install IIS Express
                    Dim msiPath As String = SharedUtils.GetCombinedPath("WebServer", "", "iisexpress.msi")
                    Dim iisInstallProcess As System.Diagnostics.Process = Nothing
                    If (File.Exists(msiPath)) Then
                        ' With the .NET Framework default UseShellExecute = True, starting an .msi
                        ' path launches its associated installer.
                        iisInstallProcess = New Diagnostics.Process
                        iisInstallProcess.StartInfo.FileName = msiPath
                        iisInstallProcess.Start()
                        ' This blocks until the installer closes. ExitCode below can only be read
                        ' after the process has exited.
                        iisInstallProcess.WaitForExit()

                    Else
                        errors &= "The IIS Express installer was not found. " & vbCrLf
                    End If
                    ' The return value is not used here.
                    WebServerUtils.IISExpressInstalled(True)        ' immediately check for IIS Express now, re-checking the registry
                    Try
                        If (Not IsNothing(iisInstallProcess)) Then
                            Dim exitCode As Integer = iisInstallProcess.ExitCode
                            ' Zero means success. Only positive codes are reported.
                            If (exitCode > 0) Then
                                errors &= "IIS Express installation exited with code " & exitCode & "." & vbCrLf
                            End If
                            iisInstallProcess.Dispose()
                        End If
                    Catch ex As Exception
                        ' ignore exceptions because we have no idea why this is throwing in Windows 8 Beta
                    End Try
                    ' Errors collect both the missing-installer case and the exit-code case, and
                    ' one dialog shows whatever was gathered.
                    If (errors.Length > 0) Then
                        msg = errors & "To try installation again, use the Microsoft web site at http://www.microsoft.com/en-us/download/details.aspx?id=1038"
                        MessageBox.Show(msg, "IIS Express Installation Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End If

                Else
                    msg = "To install IIS Express, use the Microsoft web site at http://www.microsoft.com/en-us/download/details.aspx?id=1038"
                    MessageBox.Show(msg, "IIS Express Installation Reminder", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
            End If
        End If

        ' Add non-terminal checks above this line

    End Sub

    ''' <summary>
    ''' Returns the FileVersion of the first already-loaded assembly whose path contains the DLL
    ''' name, or an empty string when none does. This does not load the assembly itself.
    ''' </summary>
    Private Shared Function GetXheoVersion() As String
        ' Can't use reflection here, because this function might be invoked before 
        ' license activation.
        Dim AppDomain1 As AppDomain = System.Threading.Thread.GetDomain
        For Each CurrentAssembly As System.Reflection.Assembly In AppDomain1.GetAssemblies
            ' String.Contains is an ordinal, case-sensitive match, so the file name must match in
            ' case.
            If CurrentAssembly.Location.Contains("DeployLX.Licensing.v5.dll") Then
                Dim fileVersionInfo As FileVersionInfo = FileVersionInfo.GetVersionInfo(CurrentAssembly.Location)
                Return fileVersionInfo.FileVersion
            End If
        Next
        Return ""
    End Function

End Class
End Namespace
