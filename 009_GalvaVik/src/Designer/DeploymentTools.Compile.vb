' Builds the generated application and reports compiler problems through a status-message
' delegate. CompileApplication runs devenv.com on the solution or project file, optionally
' building the deployment installer first. CompileProjectUsingFramework calls vbc.exe or csc.exe
' directly for one project, and GetNextProjectToCompile picks projects in dependency order for
' that path. PreCompileFramework20Website runs aspnet_compiler for web sites. Every external
' process has its stderr drained on a worker thread by DrainStream while stdout is read on the
' calling thread. CheckForSPSearchDLL must run before a build and RemoveSearchDllIfNeeded after
' it, because they share the spSearchCheckRequired flag.
Imports System.IO
Imports GalvaVik.DesignerUI.PageBuilder
Imports System.Text
Imports GalvaVik.Designer.Cdf.Constants
Imports GalvaVik.Designer.Logging
Imports System.Windows.Forms
Imports System.Reflection
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.DesignerUI
Imports GalvaVik.DesignerUI.Main
Imports System.Web
Imports System.Configuration
Imports System.DirectoryServices
Imports System.Diagnostics
Imports System.Management

Namespace Designer
Partial Class DeploymentTools

    ''' <summary>
    ''' Returns the first project not yet in projDone whose project references all name an assembly
    ''' already in projDone. A caller builds a full order by calling it repeatedly and adding each
    ''' result to projDone. Example: A has no references and B references A; the first call returns
    ''' A, and once A is added the next call returns B. It returns Nothing when every project is
    ''' done, or when none is ready because a reference never matches a done project.
    ''' </summary>
    Friend Shared Function GetNextProjectToCompile(ByVal projList As List(Of VS2005ProjectFile), ByVal projDone As List(Of VS2005ProjectFile)) As VS2005ProjectFile
        For Each vsPr As VS2005ProjectFile In projList
            If Not projDone.Contains(vsPr) Then
                ' An empty reference list leaves bAllReferencesOK True, so a project with no
                ' references is ready at once.
                Dim listOfReferences As List(Of String) = vsPr.GetProjectReferences()
                Dim bAllReferencesOK As Boolean = True
                For Each projName As String In listOfReferences
                    If Not IsProjectInlist(projName, projDone) Then
                        bAllReferencesOK = False
                        Exit For
                    End If
                Next
                If bAllReferencesOK Then
                    Return vsPr
                End If
            End If
        Next
        Return Nothing
    End Function

    ' Reads a StreamReader to its end on a worker thread and appends the text to a StringBuilder.
    ' state is an Object() holding the StreamReader and the StringBuilder.
    Private Shared Sub DrainStream(ByVal state As Object)
        Try
            Dim pair As Object() = DirectCast(state, Object())
            ' A read failure is swallowed, so the builder keeps whatever was appended before the
            ' failure, possibly nothing, and the thread ends quietly.
            DirectCast(pair(1), StringBuilder).Append(DirectCast(pair(0), StreamReader).ReadToEnd())
        Catch ex As Exception
            ' Do nothing.
        End Try
    End Sub

    ''' <summary>
    ''' The match is an exact, case-sensitive comparison of a reference name against each project's
    ''' AssemblyName.
    ''' </summary>
    Private Shared Function IsProjectInlist(ByVal projName As String, ByVal projList As List(Of VS2005ProjectFile)) As Boolean
        For Each vsPr As VS2005ProjectFile In projList
            If vsPr.AssemblyName = projName Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Compiles one project with the framework compiler and returns an empty string on success. On
    ''' failure it returns the cleaned compiler output, an invalid-language message, or "Compile
    ''' Exception:" plus the exception text. reflList should hold the projects already built, since
    ''' each one becomes a /reference to its bin DLL.
    ''' </summary>
    Private Shared Function CompileProjectUsingFramework(ByVal projFile As VS2005ProjectFile, ByVal reflList As List(Of VS2005ProjectFile), ByVal isCompileMPsafe As Boolean) As String

        Dim rspFilesToCompile As String
        Dim szOut As String
        Dim szErr As String
        Dim projDir As String
        Dim options As String
        Dim lang As CodeLanguage
        Dim errCode As Integer

        CompileProjectUsingFramework = ""

        Try
            ' The temporary response file is rebuilt from scratch for every project, so deleting
            ' it first keeps references from a previous project out of this one.
            rspFilesToCompile = SharedUtils.GetApplicationPath("Temp", "FilesToCompile.rsp", "")
            If File.Exists(rspFilesToCompile) Then
                File.Delete(rspFilesToCompile)
            End If

            For Each reflProj As VS2005ProjectFile In reflList
                Dim textLine As String
                Dim assemblyName As String = reflProj.AssemblyName
                Dim aProjDir As String = System.IO.Path.GetDirectoryName(reflProj.ProjectFileName)
                ' Example: a referenced project file in C:\App\Lib with assembly Lib gives the
                ' line /reference:"C:\App\Lib\bin\Lib.dll" followed by CRLF. The quotes keep paths
                ' that contain spaces intact.
                textLine = "/reference:""" & aProjDir & "\bin\" & assemblyName & ".dll""" & Chr(13) & Chr(10)
                SharedUtils.WriteTextFile(rspFilesToCompile, textLine, True, True, "UTF8")
            Next

            Dim whichFramework As DesignerSettings.WhichFrameworkVersion = AppInfoSettings.Current.GetFrameworkFromString()
            lang = ApplicationFunctions.GetApplicationCodeLanguage()
            projDir = SharedUtils.GetApplicationPath("", "", "")

            Dim aspxDir As String = System.IO.Path.GetDirectoryName(projFile.ProjectFileName)

            Dim outputDir As String = aspxDir & "\bin"
            Dim rspFileName As String = aspxDir & "\CompileApplication.rsp"
            Dim prc As New Process

            prc.EnableRaisingEvents = False
            prc.StartInfo.UseShellExecute = False
            prc.StartInfo.RedirectStandardOutput = True
            prc.StartInfo.RedirectStandardError = True
            prc.StartInfo.CreateNoWindow = True
            prc.StartInfo.WorkingDirectory = aspxDir

            ' The command line passes two response files: the project's CompileApplication.rsp
            ' first, then the temporary one. The output DLL lands in the project's bin folder. {0}
            ' is filled with the assembly name below, so a project with assembly Lib writes
            ' bin\Lib.dll.
            options = "@""" & rspFileName & """ " & "/out:""" & outputDir & "\{0}.dll"" "
            ' /m:8 is added only when the caller asks for it and the language is VB. C# builds
            ' never get it.
            If isCompileMPsafe AndAlso lang = CodeLanguage.VB Then
                options = options & "/m:8 "
            End If
            options = String.Format(options, projFile.AssemblyName)

            Dim outputReport = New StringBuilder
            ' The builder returned by GetAllFilesIncludedSB is used, not the one passed in. It is
            ' called with the Compile item type and CRLF as separator, and its text is appended
            ' after the /reference lines.
            outputReport = projFile.GetAllFilesIncludedSB("Compile", vbCrLf, outputReport)
            SharedUtils.WriteTextFile(rspFilesToCompile, outputReport.ToString, True, True, "UTF8")

            ' Generate the complete options string.
            prc.StartInfo.Arguments = options & "@""" & rspFilesToCompile & """"

            Select Case lang
                Case CodeLanguage.VB
                    prc.StartInfo.FileName = CommonUtils.GetFrameworkDirectory(whichFramework, False) & "\vbc.exe"
                Case CodeLanguage.CSharp
                    prc.StartInfo.FileName = CommonUtils.GetFrameworkDirectory(whichFramework, False) & "\csc.exe"
                Case Else
                    ' This returns before any process starts, so the temporary response file
                    ' written above is still present.
                    Return "Error! Invalid compiler setting: " & lang
            End Select

            Try
                ' Any failure here is ignored, so cache flushing and collection can never stop the
                ' compile.
                CacheUtils.Flush()
                GC.Collect()
            Catch ex As Exception
                ' Do nothing.
            End Try

            BaseClasses.Utils.MiscUtils.LogApplicationEvent("GalvaVik Designer CompileProjectUsingFramework: " & prc.StartInfo.FileName & "  " & prc.StartInfo.Arguments & _
            "  started.", EventLogEntryType.Information, True)

            prc.Start()

            ' Get stdout & stderr.
            Dim sOut As StreamReader = prc.StandardOutput
            Dim sErr As StreamReader = prc.StandardError
            Dim sbout As New StringBuilder(1024)
            Dim sberr As New StringBuilder(1024)

            ' stderr is read on its own thread while stdout is read here. If the compiler fills
            ' one redirected pipe while this thread blocks on the other, both sides could wait
            ' forever.
            Dim errThread As New System.Threading.Thread(AddressOf DrainStream)
            errThread.Start(New Object() {sErr, sberr})
            Do While (Not prc.HasExited)
                ' ReadToEnd blocks until the compiler closes stdout, so this loop normally appends
                ' everything on its first pass. The extra reads after the join pick up any
                ' remainder.
                sbout.Append(sOut.ReadToEnd)
                prc.WaitForExit(50)
            Loop
            ' Joining before the ExitCode read and the stream closes makes sure the worker has
            ' finished appending to sberr.
            errThread.Join()

            sbout.Append(sOut.ReadToEnd)
            sberr.Append(sErr.ReadToEnd)

            szOut = sbout.ToString
            szErr = sberr.ToString
            errCode = prc.ExitCode

            'Close things
            sOut.Close()
            sErr.Close()
            prc.Close()

            If File.Exists(rspFilesToCompile) Then
                File.Delete(rspFilesToCompile)
            End If

            ' An exit code of 1 with nothing on stderr counts as success when stdout is empty or
            ' holds either of the two quoted phrases. Any other non-zero code is reported.
            If errCode = 1 AndAlso szErr.Length = 0 Then
                ' At times Visual Studio may not show any compile errors, but throw out error code 1.
                ' To workaround this problem, if out contains "The project is up to date", it skips reporting the error.
                If szOut.Length = 0 OrElse szOut.Contains("The project is up to date") OrElse szOut.Contains("Building satellite assemblies...") Then
                    errCode = 0
                End If
            End If

            If errCode <> 0 Then
                ' Only C# and VB have a trim marker. For any other language the messages are
                ' reported unchanged.
                Dim target As String = ""
                Select Case lang
                    Case CodeLanguage.CSharp
                        target = CSC_TARGET
                    Case CodeLanguage.VB
                        target = VBC_TARGET
                End Select
                If szOut.Length > 0 Then
                    TracingUtils.LogTracingMessage("Compile error: " & szOut, False, 1)
                    ' The raw text goes to the trace log, and only the trimmed text is returned to
                    ' the caller.
                    If target <> "" Then szOut = CleanCompileMessage(target, szOut)
                    CompileProjectUsingFramework = CompileProjectUsingFramework & szOut
                End If

                If szErr.Length > 0 Then
                    TracingUtils.LogTracingMessage("Compiler error: " & szErr, False, 1)
                    If target <> "" Then szErr = CleanCompileMessage(target, szErr)
                    CompileProjectUsingFramework = CompileProjectUsingFramework & szErr
                End If
            End If
        Catch ex As Exception
            CompileProjectUsingFramework = CompileProjectUsingFramework & "Compile Exception: " & ex.Message
        End Try
    End Function

    ' Check if DLL exists in the bin folder or not for sharepoint search
    Private Shared Sub CheckForSPSearchDLL()
        Try
            ' The SharePoint check applies only to SharePoint web applications. If
            ' AppInfoSettings.Current is Nothing, the method goes on to inspect the bin folder
            ' anyway.
            If (Not AppInfoSettings.Current Is Nothing) AndAlso AppInfoSettings.Current.GetAppType() <> SharedUtils.ApplicationProjectType.WebApplicationForSharePoint Then
                spSearchCheckRequired = False
                Exit Sub
            End If
            Dim targetDir As String = SharedUtils.GetApplicationPath("Bin", "", "")
            ' A missing bin folder means no search DLL exists yet, so any that a later build drops
            ' there must be removed.
            If targetDir Is Nothing OrElse Not Directory.Exists(targetDir) Then
                spSearchCheckRequired = True
                Exit Sub
            End If
            ' The flag ends True only when bin exists and holds no file matching
            ' Microsoft.SharePoint.Search*.*. Any exception leaves it False, so nothing is deleted
            ' later.
            Dim files() As String = Directory.GetFiles(targetDir, "Microsoft.SharePoint.Search*.*")
            If (Not files Is Nothing) AndAlso files.Length > 0 Then
                spSearchCheckRequired = False
            Else
                spSearchCheckRequired = True
            End If
        Catch ex As Exception
            spSearchCheckRequired = False
        End Try
    End Sub

    ' Delete microsoft.sharepoint.search*.* files
    Private Shared Sub RemoveSearchDllIfNeeded()
        Try
            ' This does nothing unless CheckForSPSearchDLL set the flag before the build. Search
            ' DLLs that were already in bin before the build are therefore never deleted.
            If Not spSearchCheckRequired Then Exit Sub
            If (Not AppInfoSettings.Current Is Nothing) AndAlso AppInfoSettings.Current.GetAppType() <> SharedUtils.ApplicationProjectType.WebApplicationForSharePoint Then
                spSearchCheckRequired = False
                Exit Sub
            End If
            Dim targetDir As String = SharedUtils.GetApplicationPath("Bin", "", "")
            If targetDir Is Nothing OrElse Not Directory.Exists(targetDir) Then
                spSearchCheckRequired = False
                Exit Sub
            End If
            Dim files() As String = Directory.GetFiles(targetDir, "Microsoft.SharePoint.Search*.*")
            If (Not files Is Nothing) AndAlso files.Length > 0 Then
                spSearchCheckRequired = False
                For Each file As String In files
                    ' Search DLLs found now appeared during the build, so each one is deleted.
                    PageUtils.DeleteFileConditionally(file, True, False)
                Next
            End If
        Catch ex As Exception
        Finally
            ' Finally clears the flag on every path, including exceptions, so a later call deletes
            ' nothing until the check runs again.
            spSearchCheckRequired = False
        End Try
    End Sub

    ''' <summary>
    ''' Builds the whole application with devenv.com in Release configuration and returns the
    ''' process exit code. It returns -1 when no Visual Studio folder is found, or when an exception
    ''' occurs before the exit code is read. Errors and hints go to messageDelegate, not to the
    ''' return value.
    ''' </summary>
    Friend Shared Function CompileApplication(ByVal genDocComments As Boolean, ByVal genDeploymentInstaller As Boolean, ByVal messageDelegate As StatusMessageEventHandler, Optional ByVal MPCompile As Boolean = False, Optional ByVal appDirPath As String = "") As Integer
        Dim lang As CodeLanguage
        Dim projDir As String
        Dim vsProjectFile As String
        Dim rootNamespace As String


        lang = ApplicationFunctions.GetApplicationCodeLanguage()
        projDir = SharedUtils.GetApplicationPath("", "", appDirPath)
        rootNamespace = ApplicationFunctions.GetApplicationNamespace()
        ' The project file path is the application name plus the language's project extension,
        ' under the application path for appDirPath.
        vsProjectFile = SharedUtils.GetApplicationPath("", ApplicationFunctions.GetApplicationName() & "." & CommonUtils.GetProjectFileExtension(lang), appDirPath)
        Dim v As Version
        rootNamespace = HttpUtility.HtmlDecode(rootNamespace)
        Dim appName As String = ApplicationFunctions.GetApplicationName()
        Dim options As String
        Dim errCode As Integer = -1

        Try

            Dim prc As New Diagnostics.Process


            prc.EnableRaisingEvents = False
            prc.StartInfo.UseShellExecute = False
            prc.StartInfo.RedirectStandardOutput = True
            prc.StartInfo.RedirectStandardError = True
            prc.StartInfo.CreateNoWindow = True

            Dim appTypeString As String = AppInfoSettings.Current.GetOptionString("ApplicationType", Nothing, "", DeviceSizeEnum.Large)
            Dim appType As SharedUtils.ApplicationProjectType = SharedUtils.GetAppTypeNum(appTypeString)

            Dim rspFilesToCompile As String = SharedUtils.GetApplicationPath("Temp", "FilesToCompile.rsp", appDirPath)
            Dim vsBuildFolder As String = Nothing
            Dim whichFramework As DesignerSettings.WhichFrameworkVersion = AppInfoSettings.Current.GetFrameworkFromString()

            Dim selVSVersion As String = VS2005SolutionFile.GetVSVersion()

            ' A Visual Studio version saved with the solution wins. Only when it is empty is the
            ' folder chosen from the framework version. Example: v4_5 with no saved version picks
            ' VS2012 if installed, else VS2013. An unrecognised version string or framework leaves
            ' vsBuildFolder Nothing.
            If Not String.IsNullOrEmpty(selVSVersion) Then
                Select Case selVSVersion
                    Case "VS2005"
                        vsBuildFolder = SharedUtils.GetVS2005Directory()
                    Case "VS2008"
                        vsBuildFolder = SharedUtils.GetVS2008Directory()
                    Case "VS2010"
                        vsBuildFolder = SharedUtils.GetVS2010Directory(0)
                    Case "VS2012"
                        vsBuildFolder = SharedUtils.GetVS2012Directory()
                    Case "VS2013"
                        vsBuildFolder = SharedUtils.GetVS2013Directory()
                End Select
            Else
                Select Case whichFramework
                    Case DesignerSettings.WhichFrameworkVersion.v2_0
                        vsBuildFolder = SharedUtils.GetVS2005Directory()
                    Case DesignerSettings.WhichFrameworkVersion.v3_5
                        vsBuildFolder = SharedUtils.GetVS2008Directory()
                    Case DesignerSettings.WhichFrameworkVersion.v4_0
                        vsBuildFolder = SharedUtils.GetVS2010Directory(0)
                    Case DesignerSettings.WhichFrameworkVersion.v4_5
                        If SharedUtils.IsVS2012Installed() Then
                            vsBuildFolder = SharedUtils.GetVS2012Directory()
                        Else
                            vsBuildFolder = SharedUtils.GetVS2013Directory()
                        End If
                End Select
            End If


            If IsNothing(vsBuildFolder) Then
                ShowMessage(messageDelegate, "Error! Visual Studio compiler not found.", StatusMessage.MessageLevel.InternalError, StatusMessage.MessagePriority.Normal)
                Return -1
            End If

            ' The change is process-wide and stays in effect after the method returns. devenv.com
            ' is named with its folder: Mono looks a bare name up on the PATH only.
            System.IO.Directory.SetCurrentDirectory(vsBuildFolder)

            CheckForSPSearchDLL()

            Dim vsSolutionFile As String = SharedUtils.GetApplicationPath("", ApplicationFunctions.GetApplicationName() & "." & NamingPolicy.GetFileExtension(NamingPolicy.GeneratedFileType.Solution, lang), appDirPath)
            ' devenv.com is given the solution when it exists, otherwise the project file, through
            ' the {0} in options.
            Dim solutionExists As Boolean = System.IO.File.Exists(vsSolutionFile)

            options = """{0}"" /build Release "

            ' With the installer option the application is built once here. Its output is read and
            ' discarded, and the solution and project paths are then switched to the Deployment
            ' files, so the second build below builds the installer.
            If genDeploymentInstaller Then
                prc.StartInfo.WorkingDirectory = vsBuildFolder
                prc.StartInfo.FileName = Path.Combine(vsBuildFolder, "devenv.com")
                prc.StartInfo.Arguments = String.Format(options, BaseClasses.Utils.MiscUtils.IIff(solutionExists, vsSolutionFile, vsProjectFile))

                BaseClasses.Utils.MiscUtils.LogApplicationEvent("GalvaVik Designer CompileApplication1: " & prc.StartInfo.FileName & "  " & prc.StartInfo.Arguments & _
                "  started.", EventLogEntryType.Information, True)

                prc.Start()

                Dim firstErrThread As New System.Threading.Thread(AddressOf DrainStream)
                ' stderr goes into a throwaway builder, and stdout is read to its end, purely so
                ' neither pipe fills and stalls devenv during the first build.
                firstErrThread.Start(New Object() {prc.StandardError, New StringBuilder()})
                prc.StandardOutput.ReadToEnd()
                Do While Not prc.HasExited
                    prc.WaitForExit(50)
                Loop
                firstErrThread.Join()

                vsSolutionFile = SharedUtils.GetApplicationPath("", ApplicationFunctions.GetApplicationName() & " Deployment.sln", appDirPath)
                vsProjectFile = SharedUtils.GetApplicationPath("", ApplicationFunctions.GetApplicationName() & " Deployment.vdproj", appDirPath)
                solutionExists = System.IO.File.Exists(vsSolutionFile)
            End If

            prc.StartInfo.WorkingDirectory = vsBuildFolder
            prc.StartInfo.FileName = Path.Combine(vsBuildFolder, "devenv.com")
            prc.StartInfo.Arguments = String.Format(options, BaseClasses.Utils.MiscUtils.IIff(solutionExists, vsSolutionFile, vsProjectFile))

            Try
                CacheUtils.Flush()
                GC.Collect()
            Catch ex As Exception
                ' Do nothing.
            End Try

            BaseClasses.Utils.MiscUtils.LogApplicationEvent("GalvaVik Designer CompileApplication2: " & prc.StartInfo.FileName & "  " & prc.StartInfo.Arguments & _
            "  started.", EventLogEntryType.Information, True)

            prc.Start()

            ' Get stdout & stderr.
            Dim sOut As StreamReader = prc.StandardOutput
            Dim sErr As StreamReader = prc.StandardError
            Dim sbout As New StringBuilder(1024)
            Dim sberr As New StringBuilder(1024)

            Dim errThread As New System.Threading.Thread(AddressOf DrainStream)
            errThread.Start(New Object() {sErr, sberr})
            Do While (Not prc.HasExited)
                sbout.Append(sOut.ReadToEnd)
                prc.WaitForExit(50)
            Loop
            errThread.Join()

            sbout.Append(sOut.ReadToEnd)
            sberr.Append(sErr.ReadToEnd)

            Dim szOut As String = sbout.ToString
            Dim szErr As String = sberr.ToString
            errCode = prc.ExitCode

            'Close things
            sOut.Close()
            sErr.Close()
            prc.Close()

            ' The temporary FilesToCompile.rsp under appDirPath is removed after every build,
            ' whether or not it was used.
            If System.IO.File.Exists(rspFilesToCompile) Then
                System.IO.File.Delete(rspFilesToCompile)
            End If

            ' Same exit-code-1 rule as in CompileProjectUsingFramework: an empty stderr plus an
            ' empty stdout, or one of the two phrases, counts as success.
            If errCode = 1 AndAlso szErr.Length = 0 Then
                ' At times Visual Studio may not show any compile errors, but throw out error code 1.
                ' To workaround this problem, if out contains "The project is up to date", it skips reporting the error.
                If szOut.Length = 0 OrElse szOut.Contains("The project is up to date") OrElse szOut.Contains("Building satellite assemblies...") Then
                    errCode = 0
                End If
            End If

            v = AppInfoSettings.Current.GetVersionAsVersion()
            Dim rv As Version = Reflection.Assembly.GetExecutingAssembly().GetName().Version
            rv = New Version(rv.Major, rv.Minor, rv.Build)

            ' Error reporting is skipped for applications saved by an older version, but the exit
            ' code is still returned unchanged.
            If Not (v < rv) Then
                ' Upgrade may cause #reference won't compile. No need to repost.
                If errCode <> 0 Then
                    Dim target As String = ""
                    Select Case lang
                        Case CodeLanguage.CSharp
                            target = CSC_TARGET
                        Case CodeLanguage.VB
                            target = VBC_TARGET
                    End Select
                    If szOut.Length > 0 Then
                        TracingUtils.LogTracingMessage("Compile error: " & szOut, False, 1)
                        If target <> "" Then szOut = CleanCompileMessage(target, szOut)
                        ' CRLFs become <br> plus spaces because the status display renders the
                        ' message as HTML.
                        ShowMessage(messageDelegate, szOut.Replace(vbCrLf, "<br>      "), StatusMessage.MessageLevel.InternalError, StatusMessage.MessagePriority.Normal)
                    End If

                    If szErr.Length > 0 Then
                        TracingUtils.LogTracingMessage("Compiler error: " & szErr, False, 1)
                        If target <> "" Then szErr = CleanCompileMessage(target, szErr)
                        ShowMessage(messageDelegate, szErr.Replace(vbCrLf, "<br>      "), StatusMessage.MessageLevel.InternalError, StatusMessage.MessagePriority.Normal)
                    End If
                    ' The hints check the text already trimmed by CleanCompileMessage, since szOut
                    ' and szErr were reassigned above.
                    ReportCompilerErrors(szOut, szErr, messageDelegate)
                End If
            End If
            ' This runs after every build that reaches this point, including failed ones, and
            ' pairs with the CheckForSPSearchDLL call made before the build.
            RemoveSearchDllIfNeeded()
            If genDeploymentInstaller Then
                ' Setup.exe and Setup.ini are resolved with an empty appDirPath, so the default
                ' application path is used here, not the appDirPath argument.
                Dim setupFile As String = SharedUtils.GetApplicationPath("", "Setup.exe", "")
                Dim setupIniFile As String = SharedUtils.GetApplicationPath("", "Setup.ini", "")

                If System.IO.File.Exists(setupFile) Then
                    System.IO.File.Delete(setupFile)
                End If

                If System.IO.File.Exists(setupIniFile) Then
                    System.IO.File.Delete(setupIniFile)
                End If
            End If
        Catch ex As Exception
            ShowMessage(messageDelegate, "Compile Exception: " & ex.Message, StatusMessage.MessageLevel.InternalError, StatusMessage.MessagePriority.Normal)
        End Try
        Return errCode
    End Function

    ''' <summary>
    ''' For web-site applications, adds references to the listed editor DLLs that are present in
    ''' bin. It updates both CompileApplication.rsp and the project file named by oldSolFile. It
    ''' returns the read-only warning text when a file may not be overwritten, and Nothing
    ''' otherwise.
    ''' </summary>
    Private Shared Function AddEditorReferenceToCompileApplicationRSP() As String
        Dim lang As CodeLanguage = ApplicationFunctions.GetApplicationCodeLanguage
        ' oldSolFile holds the path with the project file extension, and it is later loaded as a
        ' project.
        Dim oldSolFile As String = SharedUtils.GetApplicationPath("", ApplicationFunctions.GetApplicationName & "." & CommonUtils.GetProjectFileExtension(lang))
        If AppInfoSettings.Current.GetAppType() = SharedUtils.ApplicationProjectType.WebSite OrElse AppInfoSettings.Current.GetAppType() = SharedUtils.ApplicationProjectType.WebSite Then
            Dim framework As DesignerSettings.WhichFrameworkVersion = AppInfoSettings.Current.GetFrameworkFromString()
            Dim applicationPath As String = SharedUtils.GetApplicationPath("", "")
            Dim aspxDir As String = System.IO.Path.GetDirectoryName(oldSolFile)
            Dim outputDir As String = aspxDir & "\bin"
            Dim rspFileName As String = aspxDir & "\CompileApplication.rsp"
            Dim hasChanged As Boolean
            Dim newText As String = CommonUtils.ReadTextFile(rspFileName)

            Dim editors() As String
            editors = New String() {"CKEditor.NET", "CuteEditor", "CuteEditor.ImageEditor", "FredCK.FCKeditorV2", "NetSpell.SpellChecker"}
            hasChanged = False
            For Each editorName As String In editors
                If IO.File.Exists(applicationPath & "\bin\" & editorName & ".dll") Then
                    If Not newText.Contains("/reference:bin\" & editorName & ".dll") Then
                        ' Each new reference is inserted right after the AjaxControlToolkit
                        ' reference text. Example: CuteEditor present gives
                        ' "/reference:bin\AjaxControlToolkit.dll /reference:bin\CuteEditor.dll".
                        newText = newText.Replace("/reference:bin\AjaxControlToolkit.dll", "/reference:bin\AjaxControlToolkit.dll /reference:bin\" & editorName & ".dll")
                        hasChanged = True
                    End If
                End If
            Next
            If hasChanged Then
                ' A read-only file stops the method before anything is written. The project file
                ' step below is then skipped too.
                If (Not MainForm.Instance.CanOverwriteReadOnlyFiles) AndAlso (System.IO.File.GetAttributes(rspFileName) And IO.FileAttributes.ReadOnly) > 0 Then
                    Return PageUtils.GetTextForReadOnlyWarning(rspFileName, "saved", False)
                Else
                    SharedUtils.WriteTextFile(rspFileName, newText, False, True, "UTF8")
                    ' The cached copy is dropped after writing, so later reads see the new text.
                    CacheUtils.RemoveFile(rspFileName)
                End If
            End If

            newText = CommonUtils.ReadTextFile(oldSolFile)
            hasChanged = False
            Dim projFile As VS2005ProjectFile = VS2005SolutionFile.Instance.SelectProjectForFile(oldSolFile)
            For Each editorName As String In editors
                If IO.File.Exists(SharedUtils.GetApplicationPath("", "", "") & "\bin\" & editorName & ".dll") Then
                    ' Only a Reference Include entry whose name is immediately followed by a space
                    ' counts as already present. In that case AddBuildReference is not called.
                    If Not newText.Contains("Reference Include=""" & editorName & " ") Then
                        projFile.AddBuildReference(editorName, "", False, "", False)
                        hasChanged = True
                    End If
                End If
            Next
            If hasChanged Then
                If (Not MainForm.Instance.CanOverwriteReadOnlyFiles) AndAlso (System.IO.File.GetAttributes(oldSolFile) And IO.FileAttributes.ReadOnly) > 0 Then
                    Return PageUtils.GetTextForReadOnlyWarning(oldSolFile, "saved", False)
                Else
                    projFile.Save(True)
                    CacheUtils.RemoveFile(oldSolFile)
                End If
            End If

        End If
    End Function

    ''' <summary>
    ''' Shortens every line that contains target. It keeps the text up to nine characters past the
    ''' start of each match and cuts everything from there to the next CRLF. Example: with a match
    ''' at index 10 and the next CRLF at index 40, characters 19 to 39 are removed. The search is
    ''' case-insensitive and resumes after the kept part.
    ''' </summary>
    Private Shared Function CleanCompileMessage(ByVal target As String, ByVal msg As String) As String
        Dim startIndex As Int32 = 0
        Dim endIndex As Int32 = 0
        Dim iFind As Int32
        Do
            endIndex = 0
            iFind = msg.IndexOf(target, startIndex, StringComparison.InvariantCultureIgnoreCase)
            If iFind > -1 Then
                startIndex = iFind + 9
                endIndex = msg.IndexOf(vbCrLf, startIndex)
                ' The loop stops at the first match with no CRLF after it, or when no match
                ' remains. A last line without a trailing CRLF is therefore left whole.
                If endIndex > 0 Then
                    msg = msg.Substring(0, startIndex) & msg.Substring(endIndex)
                End If
            End If
        Loop While endIndex > 0
        Return msg
    End Function

    ''' <summary>
    ''' Adds a hint message for each recognised error pattern found in either stream. Several hints
    ''' can appear for one build, and none appear when no pattern matches.
    ''' </summary>
    Private Shared Sub ReportCompilerErrors(ByVal sOut As String, ByVal sErr As String, ByVal messageDelegate As StatusMessageEventHandler)
        ' The first hint covers three cases: a mention of the BaseClasses assembly, BC30002, and
        ' BC30466.
        If sOut.IndexOf("assembly '" & CommonUtils.GetbaseClassesName(""), StringComparison.InvariantCulture) > 0 OrElse sErr.IndexOf("assembly '" & CommonUtils.GetbaseClassesName(""), StringComparison.InvariantCulture) > 0 OrElse _
            sOut.IndexOf("BC30002", StringComparison.InvariantCulture) > 0 OrElse sErr.IndexOf("BC30002", StringComparison.InvariantCulture) > 0 OrElse _
            sOut.IndexOf("BC30466", StringComparison.InvariantCulture) > 0 OrElse sErr.IndexOf("BC30466", StringComparison.InvariantCulture) > 0 Then
            ShowMessage(messageDelegate, "These errors usually occurs due to a bug in Visual Studio .NET.  " & _
            "Visual Studio .NET maintains a cache of assemblies (DLLs) that sometimes becomes outdated and may contain references to old DLLs or DLLs that no longer exist. See the <a href=""http://www.galvavik.com/kb?q=BC30002"">GalvaVik Knowledge Base</a> for information on how to fix this.", StatusMessage.MessageLevel.InternalError, StatusMessage.MessagePriority.Normal)
        End If

        ' Output a specific message about error CS0246 if it appears in the compilation data.
        If sOut.IndexOf("CS0246", StringComparison.InvariantCulture) > 0 OrElse sErr.IndexOf("CS0246", StringComparison.InvariantCulture) > 0 Then
            ShowMessage(messageDelegate, "Error CS0246 usually occurs when you have mistyped or misspelled your application's namespace.  " & _
            "See the <a href=""http://www.galvavik.com/kb?q=CS0246"">GalvaVik Knowledge Base</a> for information on how to fix this.", StatusMessage.MessageLevel.InternalError, StatusMessage.MessagePriority.Normal)
        End If

        ' Output a specific message about error CS1518 if it appears in the compilation data.
        If sOut.IndexOf("CS1518", StringComparison.InvariantCulture) > 0 OrElse sErr.IndexOf("CS1518", StringComparison.InvariantCulture) > 0 Then
            ShowMessage(messageDelegate, "Error CS1518 usually occurs when you delete a table or record control from the page.  " & _
            "See the <a href=""http://www.galvavik.com/kb?q=CS1518"">GalvaVik Knowledge Base</a> for information on how to fix this.", StatusMessage.MessageLevel.InternalError, StatusMessage.MessagePriority.Normal)
        End If

        ' Output a specific message about error CS0009 if it appears in the compilation data.
        If sOut.IndexOf("CS0009", StringComparison.InvariantCulture) > 0 OrElse sErr.IndexOf("CS0009", StringComparison.InvariantCulture) > 0 Then
            ShowMessage(messageDelegate, "Error CS0009 usually occurs when you have added a third-party DLL to your application and have not properly added it to your compiler’s project file or references list.  " & _
            "See the <a href=""http://www.galvavik.com/kb?q=CS0009"">GalvaVik Knowledge Base</a> for information on how to fix this.", StatusMessage.MessageLevel.InternalError, StatusMessage.MessagePriority.Normal)
        End If


    End Sub

    ''' <summary>
    ''' Precompiles the web site with aspnet_compiler and returns its exit code. Output is shown
    ''' through messageDelegate only when the exit code is non-zero.
    ''' </summary>
    Friend Shared Function PreCompileFramework20Website(ByVal messageDelegate As StatusMessageEventHandler, Optional ByVal retryIfFail As Boolean = True) As Integer
        Dim prc As New Process()
        Dim args As String
        Dim aspnet_compilerLoc As String
        Dim output As StreamReader
        Dim errorOut As StreamReader
        Dim outputMessage As String
        Dim errorMessage As String
        Dim exitCode As Integer = -1

        ' The framework 2.0 compiler is the default. Only 4.0 and 4.5 switch to their own folders,
        ' so 3.5 also uses the 2.0 compiler.
        aspnet_compilerLoc = CommonUtils.GetFrameworkDirectory(DesignerSettings.WhichFrameworkVersion.v2_0, False) & "\aspnet_compiler.exe"
        If AppInfoSettings.Current.GetFrameworkFromString() = DesignerSettings.WhichFrameworkVersion.v4_0 Then
            aspnet_compilerLoc = CommonUtils.GetFrameworkDirectory(DesignerSettings.WhichFrameworkVersion.v4_0, False) & "\aspnet_compiler.exe"
        ElseIf AppInfoSettings.Current.GetFrameworkFromString() = DesignerSettings.WhichFrameworkVersion.v4_5 Then
            aspnet_compilerLoc = CommonUtils.GetFrameworkDirectory(DesignerSettings.WhichFrameworkVersion.v4_5, False) & "\aspnet_compiler.exe"
        End If

        prc.EnableRaisingEvents = False
        prc.StartInfo.UseShellExecute = False
        prc.StartInfo.RedirectStandardOutput = True
        prc.StartInfo.RedirectStandardError = True
        prc.StartInfo.CreateNoWindow = True
        prc.StartInfo.WorkingDirectory = CommonUtils.GetFrameworkDirectory(AppInfoSettings.Current.GetFrameworkFromString(), False)
        prc.StartInfo.FileName = aspnet_compilerLoc
        args = "-v """ & "/" & ApplicationFunctions.GetApplicationVirtualDirectory() & """"

        ' Under IIS with an existing virtual directory, the virtual path alone identifies the
        ' site. Otherwise -p adds the physical application directory.
        If WebServerUtils.UseIIS() AndAlso WebServerUtils.VirtualDirectoryExists() Then
            prc.StartInfo.Arguments = args
        Else
            prc.StartInfo.Arguments = args & " -p """ & SharedUtils.GetApplicationDirectory() & """"
        End If

        BaseClasses.Utils.MiscUtils.LogApplicationEvent("GalvaVik Designer PreCompileFramework20Website: " & prc.StartInfo.FileName & "  " & prc.StartInfo.Arguments & _
        "  started.", EventLogEntryType.Information, True)

        prc.Start()
        ' Get stdout & stderr.
        output = prc.StandardOutput
        errorOut = prc.StandardError
        Dim sbout As New StringBuilder(1024)
        Dim sberr As New StringBuilder(1024)

        ' Same draining pattern as the other builds: stderr on a worker thread and stdout here, so
        ' neither pipe can block the compiler.
        Dim errThread As New System.Threading.Thread(AddressOf DrainStream)
        errThread.Start(New Object() {errorOut, sberr})
        Do While (Not prc.HasExited)
            sbout.Append(output.ReadToEnd)
            prc.WaitForExit(50)
        Loop
        errThread.Join()

        sbout.Append(output.ReadToEnd)
        sberr.Append(errorOut.ReadToEnd)

        outputMessage = sbout.ToString
        errorMessage = sberr.ToString
        exitCode = prc.ExitCode

        'Close things
        output.Close()
        errorOut.Close()
        prc.Close()

        ' CS0433 in stdout triggers exactly one retry, since the retry passes False. The retry's
        ' exit code is returned, and this run's output, including its stderr, is never shown.
        If outputMessage.Length > 0 AndAlso retryIfFail AndAlso outputMessage.Contains("CS0433") Then
            Return PreCompileFramework20Website(messageDelegate, False)
        Else
            If outputMessage.Length > 0 AndAlso exitCode <> 0 Then
                TracingUtils.LogTracingMessage("Compile error: " & outputMessage, False, 1)
                ShowMessage(messageDelegate, outputMessage.Replace(vbCrLf, "<br>      "), StatusMessage.MessageLevel.InternalError, StatusMessage.MessagePriority.Normal)
            End If
        End If

        ' stderr is reported independently of stdout, whenever it is non-empty and the exit code
        ' is non-zero.
        If errorMessage.Length > 0 AndAlso exitCode <> 0 Then
            TracingUtils.LogTracingMessage("Compiler error: " & errorMessage, False, 1)
            ShowMessage(messageDelegate, errorMessage.Replace(vbCrLf, "<br>      "), StatusMessage.MessageLevel.InternalError, StatusMessage.MessagePriority.Normal)
        End If

        Return exitCode
    End Function

End Class
End Namespace
