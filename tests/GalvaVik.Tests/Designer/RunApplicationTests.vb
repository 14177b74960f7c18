Imports System.Diagnostics
Imports GalvaVik.DesignerUI.Main

' The application's pages through the web-server stand-in, from the Build menu, on a copy of the fixture's
' application (the open copies the page style's Troubleshooting folder into it).
<Collection("WinForms")>
Public Class RunApplicationTests

    ' Build > Troubleshooting Wizard (localhost) starts the web server and browses the troubleshooting page it serves.
    <Fact>
    Public Sub TroubleshootingWizardBrowsesTheTroubleshootingPageTheWebServerServes()
        Dim folder As String = DesignerFixture.CopyApplication(Path.Combine(Path.GetTempPath(), "i36run", DesignerFixture.AppName))
        Dim result As String() = Nothing
        Dim browsed As String() = HelpMenuTests.BrowsedBy(Sub() result = DesignerInstall.Run(Function(session As RunSession) session.Troubleshoot(folder)))
        Assert.True(browsed.Length = 1 AndAlso browsed(0).EndsWith("/Troubleshooting/default.html"), String.Join(Environment.NewLine, browsed.Concat(result)))
        Assert.True(result(0) = "served", String.Join(Environment.NewLine, result))
    End Sub

    ' Tools > Launch Visual Studio starts the Visual Studio stand-in the registry records, on the application, with
    ' the built page chosen in Application Explorer: its code file and its controls file, where the build wrote it.
    <Fact>
    Public Sub LaunchVisualStudioStartsTheIdeOnTheApplication()
        Dim folder As String = DesignerFixture.CopyApplication(Path.Combine(Path.GetTempPath(), "i36run", DesignerFixture.AppName))
        Assert.Equal("Finished.", DesignerInstall.Run(Function(session As BuildSession) session.RebuildAll(folder, False))(0))
        Dim result As String() = DesignerInstall.Run(Function(session As RunSession) session.LaunchVisualStudio(folder, "Customers", "Show-Customers-Table"))
        Assert.True(result(0).Contains("devenv.exe") AndAlso result(0).Contains(folder), String.Join(Environment.NewLine, result))
        Assert.True(result(0).Contains(" " & Path.Combine(folder, "App_Code", "Customers", "Show-Customers-Table.Controls.cs")), String.Join(Environment.NewLine, result))
    End Sub

    ' Build > Run Application builds first (the run option "build before running"), which the edition's build
    ' limit refuses; past it, the build Run starts writes the pages and data-access classes of the application's tables
    ' and then runs the application on the web-server stand-in: the designer sees the server running, the address it
    ' browses (the application's default.aspx) is on that server, the application's root (its default.aspx) serves the
    ' start page (Shared/Default.aspx while none is set: the application's name), a table page it serves shows the rows
    ' the test put in the table, and stopping the server ends it.
    <Fact>
    Public Sub RunApplicationServesTheTablePagesUntilTheServerIsStopped()
        Dim folder As String = DesignerFixture.CopyApplication(Path.Combine(Path.GetTempPath(), "i42run", DesignerFixture.AppName))
        BuildApplicationTests.WithCustomer(
            Sub(name)
                Dim result As String() = Nothing
                Dim browsed As String() = HelpMenuTests.BrowsedBy(Sub() result = DesignerInstall.Run(Function(session As RunSession) session.Run(folder, "Customers/Show-Customers-Table.aspx")))
                Dim shown As String = String.Join(Environment.NewLine, browsed.Concat(result))
                Assert.True(result(0) IsNot Nothing AndAlso result(0).StartsWith("Trial Edition build limit reached: This edition of GalvaVik Designer is limited to 0 builds"), shown)
                Assert.True(browsed.Length = 1 AndAlso browsed(0) = result(1) & "default.aspx", shown)
                Assert.True(result(2) = "running" AndAlso result(3).Contains("<td>" & name & "</td><td>Narvik</td>") AndAlso result(5) = "stopped", shown)
                Assert.True(result(4).Contains("<h1>" & DesignerFixture.AppName & "</h1>"), shown)
            End Sub)
    End Sub

End Class

''' <summary>Opens the application and runs its pages on the web-server stand-in.</summary>
Public Class RunSession
    Inherits DesignerSession

    ''' <summary>The command line of the IDE started on the application with the page chosen (the IDE is then closed), and the message boxes.</summary>
    Public Function LaunchVisualStudio(folder As String, pageFolder As String, page As String) As String()
        Start()
        OpenApplication(folder)
        SelectPage(pageFolder, page)
        MainForm.Instance.miCustomize_LaunchVisualStudio.PerformClick()
        Dim ide As Process = Nothing
        Dim commandLine As String = ""
        WaitFor(Function()
                    For Each p As Process In Process.GetProcesses()
                        Try
                            commandLine = File.ReadAllText("/proc/" & p.Id & "/cmdline").Replace(ChrW(0), " ")
                        Catch ex As IOException
                            Continue For
                        End Try
                        If commandLine.Contains("devenv.exe") AndAlso commandLine.Contains(folder) Then ide = p : Return True
                    Next
                    Return False
                End Function, 30)
        If ide IsNot Nothing Then ide.Kill()
        Return {If(ide Is Nothing, "no IDE", commandLine)}.Concat(Messages).ToArray()
    End Function

    ''' <summary>
    ''' Build > Run Application, then, past the build limit, the build it starts in the status dialog, which runs the
    ''' application when it has built it: the build limit's message, the application's address on the server, whether
    ''' the designer sees the server running, the page as the server serves it, what the application's root (its
    ''' default.aspx) serves, whether the server has ended once stopped, then the build's last message and errors and
    ''' the other messages.
    ''' </summary>
    Public Function Run(folder As String, page As String) As String()
        Start()
        OpenApplication(folder)
        ' (The open shows the build limit's message too: it builds the page it shows.)
        Dim opened As Integer = Messages.Length
        MainForm.Instance.miBuild_RunApplication.PerformClick()
        Dim refused As String = Messages.Skip(opened).FirstOrDefault()
        ' The status dialog with the arguments Run's build (BuildMenuHandler.BuildApplication) gives it.
        Dim dialog As GalvaVik.Designer.BuildStatusDialog = Build(New GalvaVik.Designer.BuildStatusDialog(False, False, False, True, Nothing, GalvaVik.Designer.DesignerSettings.Current.UsePreCompilation, Nothing, False))
        Dim running As Boolean = GalvaVik.Designer.WebServerUtils.WebServerRunning()
        Dim server As Integer = MainForm.Instance.WebServerProcessId
        Dim root As String = GalvaVik.Designer.ApplicationFunctions.GetUrl("")
        Dim answer As String = BuildSession.Served(root & page)
        Dim served As String = BuildSession.Served(root)
        GalvaVik.Designer.WebServerUtils.WebServerStop()
        Dim stopped As Boolean = WaitFor(Function()
                                             Try
                                                 Return Process.GetProcessById(server).HasExited
                                             Catch ex As ArgumentException
                                                 Return True
                                             End Try
                                         End Function, 10)
        Return {refused, root, If(running, "running", "not running"), answer, served, If(stopped, "stopped", "not stopped"), dialog.lblProgressMessage.Text}.Concat(dialog._errors.Cast(Of String)()).Concat(Messages.Skip(opened + 1)).ToArray()
    End Function

    ''' <summary>Whether the address browsed was served (then the page or error), and the message boxes shown.</summary>
    Public Function Troubleshoot(folder As String) As String()
        Start()
        OpenApplication(folder)
        MainForm.Instance.miBuild_RunTroubleShootingWizard.PerformClick()
        Dim browsed As String = Environment.GetEnvironmentVariable("GALVAVIK_TEST_BROWSED")
        WaitFor(Function() File.Exists(browsed), 30)
        Dim page As String
        Try
            Using client As New Net.WebClient()
                page = "served" & vbLf & client.DownloadString(File.ReadAllLines(browsed)(0))
            End Using
        Catch ex As Exception
            page = ex.ToString()
        Finally
            GalvaVik.Designer.WebServerUtils.WebServerStop()
        End Try
        Return page.Split(vbLf(0)).Concat(Messages).ToArray()
    End Function

End Class
