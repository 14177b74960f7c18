' The designer's install folder as its build lays it out (009_GalvaVik/src/bin/<Configuration>: Main\bin and the folders
' beside it), copied once per run into designer-install in the test output folder (replacing the previous run's, so runs
' from other checkouts don't share it) with this test assembly beside GalvaVik.exe. Each test domain's base
' is that Main\bin, where SharedUtils.GetCodePath finds the install root as it does for the program.
Friend Module DesignerInstall

    Private _root As String

    Private Sub CopyTree(source As String, target As String)
        Directory.CreateDirectory(target)
        For Each f As String In Directory.GetFiles(source)
            File.Copy(f, Path.Combine(target, Path.GetFileName(f)))
        Next
        For Each d As String In Directory.GetDirectories(source)
            CopyTree(d, Path.Combine(target, Path.GetFileName(d)))
        Next
    End Sub

    Friend Function Root() As String
        SyncLock GetType(DesignerInstall)
            If _root Is Nothing Then RootCopy()
        End SyncLock
        Return _root
    End Function

    Private Sub RootCopy()
        Dim here As String = AppDomain.CurrentDomain.BaseDirectory.TrimEnd(Path.DirectorySeparatorChar)
        Dim config As String = Path.GetFileName(Path.GetDirectoryName(here))
        Dim source As String = Path.Combine(RepoRoot(), "009_GalvaVik", "src", "bin", config)
        Dim target As String = Path.Combine(here, "designer-install")
        If Directory.Exists(target) Then Directory.Delete(target, True)
        CopyTree(source, target)
        File.Copy(GetType(DesignerInstall).Assembly.Location, Path.Combine(target, "Main", "bin", "GalvaVik.Tests.dll"))
        _root = target
        FrameworkInstallRoot(Path.Combine(target, "Microsoft.NET", "Framework"))
        VisualStudioInstallDir(Path.Combine(RepoRoot(), "stubs", "VisualStudio", "devenv", "bin", config, "net48"))
        ' Each framework version's folder has its MSBuild, which builds the Web Deployment Projects add-in's projects.
        For Each version As String In Directory.GetDirectories(Path.Combine(target, "Microsoft.NET", "Framework"))
            File.Copy(Path.Combine(RepoRoot(), "stubs", "VisualStudio", "msbuild", "bin", config, "net48", "msbuild.exe"), Path.Combine(version, "msbuild.exe"))
        Next
        WebDeploymentProjects(Path.Combine(target, "Program Files"))
        ' WSPBuilder Extensions installs in its Program Files folder, where the SharePoint deployment finds it.
        Dim wspBuilder As String = Path.Combine(target, "Program Files", "WSPTools", "WSPBuilderExtensions")
        Directory.CreateDirectory(wspBuilder)
        File.Copy(Path.Combine(RepoRoot(), "stubs", "WSPBuilder", "bin", config, "net48", "WSPBuilder.exe"), Path.Combine(wspBuilder, "WSPBuilder.exe"))
        ' Mono's ASP.NET compiles Visual Basic pages with vbnc, and the designer sets files read-only or writable with
        ' Windows' attrib, both found on the PATH.
        For Each tool As String In {Path.Combine("MonoBasic", "vbnc"), Path.Combine("Windows", "attrib")}
            Environment.SetEnvironmentVariable("PATH", Path.Combine(RepoRoot(), "stubs", tool, "bin", config, "net48") & Path.PathSeparator & Environment.GetEnvironmentVariable("PATH"))
        Next
        ' Windows records the browser that opens .htm files (the designer browses with it).
        Using key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("Software\Classes\.htm")
            key.SetValue("", "htmlfile")
        End Using
        Using key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("Software\Classes\htmlfile\shell\open\command")
            key.SetValue("", Path.Combine(RepoRoot(), "stubs", "InternetExplorer", "iexplore", "bin", config, "net48", "iexplore.exe") & " %1")
        End Using
    End Sub

    ' An installed Visual Studio records its IDE folder (InstallDir, devenv.com) and the IDE (Setup\VS, EnvironmentPath)
    ' per version; here its stand-in, for the versions the designer maps its frameworks to (2008-2012).
    Private Sub VisualStudioInstallDir(folder As String)
        For Each version As String In {"9.0", "10.0", "11.0"}
            Using key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("Software\Microsoft\VisualStudio\" & version)
                key.SetValue("InstallDir", folder & Path.DirectorySeparatorChar)
                key.CreateSubKey("Setup\VS").SetValue("EnvironmentPath", Path.Combine(folder, "devenv.exe"))
            End Using
        Next
    End Sub

    ' Windows records its Program Files folder, where the Web Deployment Projects add-in of Visual Studio 2008 has its
    ' MSBuild folder (the deployment wizard's prerequisite); here the add-in's folder for the Visual Studio stand-in.
    Private Sub WebDeploymentProjects(programFiles As String)
        Directory.CreateDirectory(Path.Combine(programFiles, "MSBuild", "Microsoft", "WebDeployment", "v9.0"))
        Using key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("Software\Microsoft\Windows\CurrentVersion")
            key.SetValue("ProgramFilesDir", programFiles)
        End Using
    End Sub

    ' Windows records the .NET Framework's install root in the registry, with a folder per version under it, and
    ' its setup keys.
    Private Sub FrameworkInstallRoot(folder As String)
        For Each version As String In {"v2.0.50727", "v3.5", "v4.0.30319"}
            Directory.CreateDirectory(Path.Combine(folder, version))
        Next
        Using key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("Software\Microsoft\.NetFramework")
            key.SetValue("InstallRoot", folder & Path.DirectorySeparatorChar)
        End Using
        ' and its setup records the versions installed.
        For Each version As String() In {({"v2.0.50727", "2.0.50727.4927"}), ({"v3.5", "3.5.30729.4926"})}
            Using key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("Software\Microsoft\NET Framework Setup\NDP\" & version(0))
                key.SetValue("Version", version(1))
            End Using
        Next
        ' The setup key of the installed .NET Framework 4.8 (Mono's profile), which Windows' installer records.
        Using key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("SOFTWARE\Microsoft\NET Framework Setup\NDP\v4\Full")
            key.SetValue("Version", "4.8.03761")
            key.SetValue("Install", 1)
            key.SetValue("Release", 528040)
        End Using
    End Sub

    ' An instance of T made in a new AppDomain based on the install's Main\bin; unload the domain when done.
    Friend Function Create(Of T As MarshalByRefObject)(ByRef domain As AppDomain) As T
        Dim bin As String = Path.Combine(Root(), "Main", "bin")
        domain = AppDomain.CreateDomain(GetType(T).Name, Nothing, New AppDomainSetup With {.ApplicationBase = bin})
        Return CType(domain.CreateInstanceFromAndUnwrap(Path.Combine(bin, "GalvaVik.Tests.dll"), GetType(T).FullName), T)
    End Function

    ' What the body returns from a T made in a new install domain, which is unloaded afterwards.
    Friend Function Run(Of T As MarshalByRefObject, TResult)(body As Func(Of T, TResult)) As TResult
        Dim domain As AppDomain = Nothing
        Dim instance As T = Create(Of T)(domain)
        Try
            Return body(instance)
        Finally
            Unload(domain)
        End Try
    End Function

    ' Unloads a domain made by Create once the designer's main window in it is closed as the program's end closes it:
    ' its Dispose stops the IntelliSense loader's calls into the window (a file watcher's Invoke left waiting for the
    ' window's thread, which no longer pumps, kept Mono's unload from ending).
    Friend Sub Unload(domain As AppDomain)
        domain.DoCallBack(AddressOf CloseMainWindow)
        AppDomain.Unload(domain)
    End Sub

    Private Sub CloseMainWindow()
        If GalvaVik.DesignerUI.Main.MainForm.Instance Is Nothing Then Return
        ' The development server the session started ends with it, as the program's exit (closing the application) ends it.
        GalvaVik.Designer.WebServerUtils.WebServerStop()
        DesignerWindow.Pump(0.5)
        GalvaVik.DesignerUI.Main.MainForm.Instance.Dispose()
        DesignerWindow.Pump(0.5)
    End Sub

End Module
