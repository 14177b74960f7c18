' Runs external build tools as child processes to produce deployment output for the generated
' application. There are three kinds of build: MSBuild compiling a web deployment project, devenv
' building the solution and its installer, and MSBuild packaging a web application project into a
' zip. Each build sets up a hidden process with redirected output and logs the command line to the
' event log. It then drains standard output and standard error together until the process exits,
' and treats exit code 1 with no error text and recognized success output as 0. Failures are
' reported through the status message delegate, or thrown when there is none. The two compile
' paths rename the SharePoint master pages to .saved files for the duration of the build and move
' them back afterwards. Publishing relies on the VS2005SolutionFile singleton and resets it
' whenever it switches to a shared sibling folder.
Imports BaseClasses.Configuration
Imports BaseClasses.Utils
Imports GalvaVik.Designer.Logging
Imports GalvaVik.DesignerUI.PageBuilder
Imports System.IO

Namespace Designer
    Partial Friend Class DeploymentTools

#Region "The PublishFrameworkDeployment() function contains the commands used to compile your Framework Application."

        ''' <summary>
        ''' Builds the application deployment project.
        ''' </summary>
        ''' <returns>Process exit code: 0 if success, non-zero if error</returns>
        Friend Shared Function CompileFrameworkDeploymentProject(ByVal messageDelegate As StatusMessageEventHandler) As Integer
            Dim msg As String
            Dim exitCode As Integer = -1
            Dim CompileCommand As System.Diagnostics.Process = New System.Diagnostics.Process()
            ' The framework from the application settings is only the default; a recognized Visual
            ' Studio version read from the solution file overrides it below, and that choice
            ' decides which framework folder supplies msbuild.exe.
            Dim selFramework As DesignerSettings.WhichFrameworkVersion = AppInfoSettings.Current.GetFrameworkFromString()

            Dim vsVersion As String = VS2005SolutionFile.GetVSVersion()
            If Not String.IsNullOrEmpty(vsVersion) Then
                ' VS2012 and VS2013 map to 4.5, VS2010 to 4.0, VS2008 to 3.5 and VS2005 to 2.0;
                ' any other non-empty version string leaves the settings framework in place.
                Select Case vsVersion
                    Case "VS2012", "VS2013"
                        selFramework = DesignerSettings.WhichFrameworkVersion.v4_5
                    Case "VS2010"
                        selFramework = DesignerSettings.WhichFrameworkVersion.v4_0
                    Case "VS2008"
                        selFramework = DesignerSettings.WhichFrameworkVersion.v3_5
                    Case "VS2005"
                        selFramework = DesignerSettings.WhichFrameworkVersion.v2_0
                End Select
            End If

            'msbuild.exe is located in the framework folder
            Dim msbuild As String = Path.Combine(CommonUtils.GetFrameworkDirectory(selFramework, False), "msbuild.exe")

            ' The project file name is the deployment folder name plus .wdproj, and the full path
            ' is formed by appending that name directly to the deployment project folder string.
            Dim deploymentProjectName As String = CommonUtils.GetFramework20DeploymentFolderName() + ".wdproj"
            Dim deploymentProjectPath As String = CommonUtils.GetDeploymentProjectFolder() + deploymentProjectName

            CompileCommand.EnableRaisingEvents = False
            ' Shell execution must be off for the streams to be redirected; both streams are
            ' captured so msbuild's text can be shown when the build fails, and no console window
            ' appears.
            CompileCommand.StartInfo.UseShellExecute = False
            CompileCommand.StartInfo.RedirectStandardOutput = True
            CompileCommand.StartInfo.RedirectStandardError = True
            CompileCommand.StartInfo.CreateNoWindow = True
            CompileCommand.StartInfo.WorkingDirectory = CommonUtils.GetFrameworkDirectory(selFramework, False)
            CompileCommand.StartInfo.FileName = msbuild

            ' Compile deployment projects using the "Release" configuration.
            Dim deploymentConfiguration As String = "Release"
            ' The command takes the form "<path>.wdproj" /p:Configuration=Release, with the path
            ' wrapped in quote characters so spaces in it survive.
            CompileCommand.StartInfo.Arguments = Chr(34) & deploymentProjectPath & Chr(34) & " /p:Configuration=" + deploymentConfiguration

            ' MasterPages issue:
            ' We hide SharePointDefault/Basic/Full.Master files here (temporarilly move them to MasterPages_SharePoint folder under MasterPages),
            ' so that each copy build/rebuild does not create a new MasterPages_SharePoint.master file, because we
            ' don't need MasterPages_SharePoint.master in the deployment project.
            ' We move SharePointDefault/Basic/Full.Master file back after compiling.
            Dim sourceDefaultFile As String = SharedUtils.GetApplicationPath("Master Pages", "SharePointDefault.master", "")
            Dim destDefaultFile As String = SharedUtils.GetApplicationPath("Master Pages", "SharePointDefault.saved", "")
            If File.Exists(sourceDefaultFile) Then
                ' File.Move throws when the destination already exists, so a .saved file left from
                ' an earlier run is deleted before the page is renamed.
                If File.Exists(destDefaultFile) Then File.Delete(destDefaultFile)
                File.Move(sourceDefaultFile, destDefaultFile)
            End If

            Dim sourceBasicFile As String = SharedUtils.GetApplicationPath("Master Pages", "SharePointBasic.master", "")
            Dim destBasicFile As String = SharedUtils.GetApplicationPath("Master Pages", "SharePointBasic.saved", "")
            If File.Exists(sourceBasicFile) Then
                If File.Exists(destBasicFile) Then File.Delete(destBasicFile)
                File.Move(sourceBasicFile, destBasicFile)
            End If

            Dim sourceFullFile As String = SharedUtils.GetApplicationPath("Master Pages", "SharePointFull.master", "")
            Dim destFullFile As String = SharedUtils.GetApplicationPath("Master Pages", "SharePointFull.saved", "")
            If File.Exists(sourceFullFile) Then
                If File.Exists(destFullFile) Then File.Delete(destFullFile)
                File.Move(sourceFullFile, destFullFile)
            End If

            ' SharePointBlank.master gets the same hide-and-restore treatment as the three pages
            ' named in the comment above.
            Dim sourceBlankFile As String = SharedUtils.GetApplicationPath("Master Pages", "SharePointBlank.master", "")
            Dim destBlankFile As String = SharedUtils.GetApplicationPath("Master Pages", "SharePointBlank.saved", "")
            If File.Exists(sourceBlankFile) Then
                If File.Exists(destBlankFile) Then File.Delete(destBlankFile)
                File.Move(sourceBlankFile, destBlankFile)
            End If

            ' The exact command line is written to the application event log before the process
            ' starts.
            msg = "GalvaVik Designer CompileFrameworkDeploymentProject: " & CompileCommand.StartInfo.FileName & "  " & CompileCommand.StartInfo.Arguments & "  started."
            MiscUtils.LogApplicationEvent(msg, System.Diagnostics.EventLogEntryType.Information, True)

            ' If msbuild cannot be started, every page renamed above is moved back before the
            ' exception is rethrown, so a failed start leaves the Master Pages folder as it was.
            Try
                CompileCommand.Start()
            Catch
                RestoreSavedMasterPage(destDefaultFile, sourceDefaultFile)
                RestoreSavedMasterPage(destBasicFile, sourceBasicFile)
                RestoreSavedMasterPage(destFullFile, sourceFullFile)
                RestoreSavedMasterPage(destBlankFile, sourceBlankFile)
                Throw
            End Try
            ' The redirected readers can only be taken after Start, once the process is running.
            Dim CompileOutput As System.IO.StreamReader = CompileCommand.StandardOutput
            Dim CompileErrorOutput As System.IO.StreamReader = CompileCommand.StandardError
            Dim compileOutputSB As New System.Text.StringBuilder(1024)
            Dim compileErrorSB As New System.Text.StringBuilder(1024)

            ' Standard error is drained on a separate thread while this thread drains standard
            ' output; reading only one pipe could let the other fill its buffer and stall msbuild.
            Dim errorReader As New System.Threading.Thread(Sub() compileErrorSB.Append(CompileErrorOutput.ReadToEnd))
            errorReader.Start()
            ' ReadToEnd returns once the output pipe closes; WaitForExit(50) then gives the
            ' process up to 50 ms to finish before HasExited is checked again.
            While CompileCommand.HasExited = False
                compileOutputSB.Append(CompileOutput.ReadToEnd)
                CompileCommand.WaitForExit(50)
            End While
            ' After Join the error text is complete; the two final ReadToEnd calls append anything
            ' still buffered after exit.
            errorReader.Join()

            compileOutputSB.Append(CompileOutput.ReadToEnd)
            compileErrorSB.Append(CompileErrorOutput.ReadToEnd)

            Dim compileOutputMsg As String = compileOutputSB.ToString
            Dim compileErrorMsg As String = compileErrorSB.ToString
            ' The exit code is read before Close, which releases the process resources.
            exitCode = CompileCommand.ExitCode

            CompileOutput.Close()
            CompileErrorOutput.Close()

            CompileCommand.Close()

            ' Each .saved page is moved back to its .master name after the build, first deleting a
            ' .master file of that name if one exists by then; pages that were absent before the
            ' build have no .saved file and are skipped.
            If File.Exists(destDefaultFile) Then
                If File.Exists(sourceDefaultFile) Then
                    File.Delete(sourceDefaultFile)
                End If
                File.Move(destDefaultFile, sourceDefaultFile)
            End If

            If File.Exists(destBasicFile) Then
                If File.Exists(sourceBasicFile) Then
                    File.Delete(sourceBasicFile)
                End If
                File.Move(destBasicFile, sourceBasicFile)
            End If

            If File.Exists(destFullFile) Then
                If File.Exists(sourceFullFile) Then
                    File.Delete(sourceFullFile)
                End If
                File.Move(destFullFile, sourceFullFile)
            End If

            If File.Exists(destBlankFile) Then
                If File.Exists(sourceBlankFile) Then
                    File.Delete(sourceBlankFile)
                End If
                File.Move(destBlankFile, sourceBlankFile)
            End If

            ' msbuild does not return success error code as 0, we have to fix this
            If exitCode = 1 AndAlso compileErrorMsg.Length = 0 Then
                ' Only exit code 1 with nothing on standard error is reconsidered, and then empty
                ' output or either progress text counts as success. For example, code 1 with
                ' output containing "The project is up to date" becomes 0, while code 1 with any
                ' error text stays 1.
                If compileOutputMsg.Length = 0 OrElse compileOutputMsg.Contains("The project is up to date") OrElse compileOutputMsg.Contains("Building satellite assemblies...") Then
                    exitCode = 0
                End If
            End If

            ' Each stream is traced and shown through the delegate as an internal error only when
            ' the final code is non-zero and that stream has text; CR LF pairs become <br> plus
            ' spaces for the message display.
            If compileOutputMsg.Length > 0 AndAlso exitCode <> 0 Then
                TracingUtils.LogTracingMessage("Compile error: " & compileOutputMsg, False, 1)
                ShowMessage(messageDelegate, compileOutputMsg.Replace(Chr(13) & Chr(10), "<br>      "), StatusMessage.MessageLevel.InternalError, StatusMessage.MessagePriority.Normal)
            End If
            If compileErrorMsg.Length > 0 AndAlso exitCode <> 0 Then
                TracingUtils.LogTracingMessage("Compiler error: " & compileErrorMsg, False, 1)
                ShowMessage(messageDelegate, compileErrorMsg.Replace(Chr(13) & Chr(10), "<br>      "), StatusMessage.MessageLevel.InternalError, StatusMessage.MessagePriority.Normal)
            End If

            ' Non-SharePoint applications return the build result here, whether it succeeded or
            ' not.
            If AppInfoSettings.Current.GetAppType() <> SharedUtils.ApplicationProjectType.WebApplicationForSharePoint Then
                Return exitCode
            End If

            ' If application type is SharePoint, we create a WSP package here

            If exitCode <> 0 Then
                Return exitCode
            End If

            ' For SharePoint, work continues only after a successful compile: the CBF/TBF and
            ' mobile image files are removed from the deployment output before DeployInSharePoint
            ' and RunWSPBuilder run on the deployment project's directory.
            ProjectUtils.DeleteCBFandTBFfromDeployment()
            ProjectUtils.DeleteMobileImagesfromDeployment()

            DeployInSharePoint(System.IO.Path.GetDirectoryName(deploymentProjectPath), ApplicationFunctions.GetApplicationName())
            ' For SharePoint applications the caller receives RunWSPBuilder's return value in
            ' place of the compile result.
            exitCode = RunWSPBuilder(messageDelegate, System.IO.Path.GetDirectoryName(deploymentProjectPath))
            Return exitCode

        End Function

        ''' <summary>
        ''' Builds the solution through the private overload and keeps the installer project's
        ''' OutputProjectGuid entry in step with a token in the solution file. A non-writable
        ''' installer project is added to ReadOnlyFiles and reported as exit code 1 without any
        ''' build.
        ''' </summary>
        Friend Shared Function CompileFrameworkInstaller(ByVal messageDelegate As StatusMessageEventHandler) As Integer
            If Not PageUtils.IsWriteAllowed(ProjectUtils.GetDeploymentInstallerProjectPath(), False, False, "saved", False) Then
                ReadOnlyFiles.Add(ProjectUtils.GetDeploymentInstallerProjectPath())
                Return 1
            End If

            ' The pattern matches brace-delimited runs of word characters, digits and hyphens;
            ' every such token in the solution file is collected in document order.
            Dim regExp As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex("{[\w|\d|\-]*}")
            ' The solution path is the DefaultDeploymentFolder option, a backslash, the
            ' application name and .sln.
            Dim fileName As String = CStr(AppInfoSettings.Current.GetOptionValue("DefaultDeploymentFolder", Nothing, Cdf.Constants.DeviceSizeEnum.Large)) & "\" & ApplicationFunctions.GetApplicationName() & ".sln"
            Dim fileContent As String = CommonUtils.ReadTextFile(fileName)
            Dim matches As System.Text.RegularExpressions.MatchCollection = regExp.Matches(fileContent)

            ' The token at index 20 is captured before building, so the solution file must hold at
            ' least 21 tokens or Item throws. Substring(1, Length - 2) drops the braces, turning
            ' "{AB-12}" (7 characters) into "AB-12".
            Dim origGuid As String = matches.Item(20).ToString()
            origGuid = origGuid.Substring(1, origGuid.Length - 2)
            ' The first build passes False for throwErr, and the solution file is re-read for the
            ' same token only when that build returns 0.
            Dim exitCode As Integer = CompileFrameworkInstaller(messageDelegate, False)
            If exitCode = 0 Then
                fileContent = CommonUtils.ReadTextFile(fileName)
                matches = regExp.Matches(fileContent)
                Dim newGuid As String = matches.Item(20).ToString()
                newGuid = newGuid.Substring(1, newGuid.Length - 2)
                ' When the token changed, every occurrence of the text of the installer project's
                ' first OutputProjectGuid entry is replaced with the new value, and the file is
                ' written back as UTF-8. The solution is then built again with throwErr True, and
                ' that second result is returned.
                If newGuid <> origGuid Then
                    Dim fileContent2 As String = CommonUtils.ReadTextFile(ProjectUtils.GetDeploymentInstallerProjectPath())
                    ' In the VB string each \"" becomes \", which the regex reads as a literal
                    ' quote, so the pattern matches text like "OutputProjectGuid" = "8:{...}".
                    regExp = New System.Text.RegularExpressions.Regex("\""OutputProjectGuid\"" = \""8:{[\w|\d|\-]*}\""")
                    matches = regExp.Matches(fileContent2)
                    Dim newstring As String = """OutputProjectGuid"" = ""8:{" & newGuid & "}"""
                    fileContent2 = fileContent2.Replace(matches.Item(0).ToString(), newstring)
                    SharedUtils.WriteTextFile(ProjectUtils.GetDeploymentInstallerProjectPath(), fileContent2, False, True, "UTF8")
                    exitCode = CompileFrameworkInstaller(messageDelegate, True)
                End If
            End If
            Return exitCode

        End Function

        ''' <summary>
        ''' Builds the application Installer.
        ''' </summary>
        ''' <returns>Process exit code: 0 if success, non-zero if error</returns>
        Private Shared Function CompileFrameworkInstaller(ByVal messageDelegate As StatusMessageEventHandler, ByVal throwErr As Boolean) As Integer
            Dim msg As String
            Dim exitCode As Integer = -1
            Dim CompileCommand As System.Diagnostics.Process = New System.Diagnostics.Process()

            CompileCommand.EnableRaisingEvents = False
            CompileCommand.StartInfo.UseShellExecute = False
            CompileCommand.StartInfo.RedirectStandardOutput = True
            CompileCommand.StartInfo.RedirectStandardError = True
            CompileCommand.StartInfo.CreateNoWindow = True

            Dim selFramework As DesignerSettings.WhichFrameworkVersion = AppInfoSettings.Current.GetFrameworkFromString()

            ' A recognized Visual Studio version from the solution file picks that version's
            ' devenv.exe and working folder. Without one, the settings framework decides: 2.0
            ' gives VS2005, 3.5 gives VS2008, 4.0 gives VS2010, and 4.5 gives VS2012 when it is
            ' installed and otherwise VS2013.
            Dim vsVersion As String = VS2005SolutionFile.GetVSVersion()
            If Not String.IsNullOrEmpty(vsVersion) Then
                Select Case vsVersion
                    Case "VS2005"
                        CompileCommand.StartInfo.WorkingDirectory = SharedUtils.GetVS2005Directory()
                        CompileCommand.StartInfo.FileName = SharedUtils.GetVS2005Directory() & "devenv.exe"
                    Case "VS2008"
                        CompileCommand.StartInfo.WorkingDirectory = SharedUtils.GetVS2008Directory()
                        CompileCommand.StartInfo.FileName = SharedUtils.GetVS2008Directory() & "devenv.exe"
                    Case "VS2010"
                        CompileCommand.StartInfo.WorkingDirectory = SharedUtils.GetVS2010Directory(0)
                        CompileCommand.StartInfo.FileName = SharedUtils.GetVS2010Directory(0) & "devenv.exe"
                    Case "VS2012"
                        CompileCommand.StartInfo.WorkingDirectory = SharedUtils.GetVS2012Directory()
                        CompileCommand.StartInfo.FileName = SharedUtils.GetVS2012Directory() & "devenv.exe"
                    Case "VS2013"
                        CompileCommand.StartInfo.WorkingDirectory = SharedUtils.GetVS2013Directory()
                        CompileCommand.StartInfo.FileName = SharedUtils.GetVS2013Directory() & "devenv.exe"
                End Select
            Else
                Select Case selFramework
                    Case DesignerSettings.WhichFrameworkVersion.v2_0
                        CompileCommand.StartInfo.WorkingDirectory = SharedUtils.GetVS2005Directory()
                        CompileCommand.StartInfo.FileName = SharedUtils.GetVS2005Directory() & "devenv.exe"
                    Case DesignerSettings.WhichFrameworkVersion.v3_5
                        CompileCommand.StartInfo.WorkingDirectory = SharedUtils.GetVS2008Directory()
                        CompileCommand.StartInfo.FileName = SharedUtils.GetVS2008Directory() & "devenv.exe"
                    Case DesignerSettings.WhichFrameworkVersion.v4_0
                        CompileCommand.StartInfo.WorkingDirectory = SharedUtils.GetVS2010Directory(0)
                        CompileCommand.StartInfo.FileName = SharedUtils.GetVS2010Directory(0) & "devenv.exe"
                    Case DesignerSettings.WhichFrameworkVersion.v4_5
                        ' If VS 2012 is not installed, try VS 2013.
                        If SharedUtils.IsVS2012Installed() Then
                            CompileCommand.StartInfo.WorkingDirectory = SharedUtils.GetVS2012Directory()
                            CompileCommand.StartInfo.FileName = SharedUtils.GetVS2012Directory() & "devenv.exe"
                        Else
                            CompileCommand.StartInfo.WorkingDirectory = SharedUtils.GetVS2013Directory()
                            CompileCommand.StartInfo.FileName = SharedUtils.GetVS2013Directory() & "devenv.exe"
                        End If
                End Select
            End If

            ' Compile deployment projects using the "Release" configuration.
            Dim deploymentConfiguration As String = "Release"
            ' devenv writes its build log to logFile.txt in the default deployment folder; that
            ' file is read back below when devenv gives no console output.
            Dim outputLogfile As String = CStr(AppInfoSettings.Current.GetOptionValue("DefaultDeploymentFolder", Nothing, Cdf.Constants.DeviceSizeEnum.Large)) & "\logFile.txt"
            ' The command takes the form "<folder>\<app>.sln" /build "Release|Mixed Platforms"
            ' /out "<folder>\logFile.txt", with each part quoted so spaces and the pipe in the
            ' configuration pair are passed intact.
            CompileCommand.StartInfo.Arguments = Chr(34) & CStr(AppInfoSettings.Current.GetOptionValue("DefaultDeploymentFolder", Nothing, Cdf.Constants.DeviceSizeEnum.Large)) & "\" & ApplicationFunctions.GetApplicationName() & ".sln" & Chr(34) & " /build " & Chr(34) & deploymentConfiguration & "|Mixed Platforms" & Chr(34) & "  /out " & Chr(34) & outputLogfile & Chr(34)

            ' MasterPages issue:
            ' We hide SharePointDefault/Basic/Full.Master files here (temporarilly move them to MasterPages_SharePoint folder under MasterPages),
            ' so that each copy build/rebuild does not create a new MasterPages_SharePoint.master file, because we
            ' don't need MasterPages_SharePoint.master in the deployment project.
            ' We move SharePointDefault/Basic/Full.Master file back after compiling.
            Dim sourceDefaultFile As String = SharedUtils.GetApplicationPath("Master Pages", "SharePointDefault.master", "")
            Dim destDefaultFile As String = SharedUtils.GetApplicationPath("Master Pages", "SharePointDefault.saved", "")
            ' This is the same rename as in CompileFrameworkDeploymentProject: each of the four
            ' SharePoint pages that exists becomes a .saved file until the build ends.
            If File.Exists(sourceDefaultFile) Then
                If File.Exists(destDefaultFile) Then File.Delete(destDefaultFile)
                File.Move(sourceDefaultFile, destDefaultFile)
            End If

            Dim sourceBasicFile As String = SharedUtils.GetApplicationPath("Master Pages", "SharePointBasic.master", "")
            Dim destBasicFile As String = SharedUtils.GetApplicationPath("Master Pages", "SharePointBasic.saved", "")
            If File.Exists(sourceBasicFile) Then
                If File.Exists(destBasicFile) Then File.Delete(destBasicFile)
                File.Move(sourceBasicFile, destBasicFile)
            End If

            Dim sourceFullFile As String = SharedUtils.GetApplicationPath("Master Pages", "SharePointFull.master", "")
            Dim destFullFile As String = SharedUtils.GetApplicationPath("Master Pages", "SharePointFull.saved", "")
            If File.Exists(sourceFullFile) Then
                If File.Exists(destFullFile) Then File.Delete(destFullFile)
                File.Move(sourceFullFile, destFullFile)
            End If

            Dim sourceBlankFile As String = SharedUtils.GetApplicationPath("Master Pages", "SharePointBlank.master", "")
            Dim destBlankFile As String = SharedUtils.GetApplicationPath("Master Pages", "SharePointBlank.saved", "")
            If File.Exists(sourceBlankFile) Then
                If File.Exists(destBlankFile) Then File.Delete(destBlankFile)
                File.Move(sourceBlankFile, destBlankFile)
            End If

            msg = "GalvaVik Designer CompileFrameworkInstaller2: " & CompileCommand.StartInfo.FileName & "  " & CompileCommand.StartInfo.Arguments & "  started."
            MiscUtils.LogApplicationEvent(msg, System.Diagnostics.EventLogEntryType.Information, True)

            If selFramework = DesignerSettings.WhichFrameworkVersion.v4_0 Then
                Try
                    ' we need to delete the temp. ASP.Net files for the deployment project to avoid
                    ' build errors (randomly). The location is similar to the following:
                    'C:\Windows\Microsoft.NET\Framework\v4.0.30319\Temporary ASP.NET Files\<application name>\60d2b240
                    Dim msbuildFolder As String = CommonUtils.GetFrameworkDirectory(selFramework, False)
                    Dim folderName As String = "\Temporary ASP.NET Files\"
                    Dim appName As String = ApplicationFunctions.GetApplicationName()
                    ' For example, framework folder ...\v4.0.30319 and application Shop give
                    ' ...\v4.0.30319\Temporary ASP.NET Files\Shop. The whole tree is deleted, and
                    ' any exception is swallowed so the build still starts.
                    Dim deleteFolder As String = msbuildFolder & folderName & appName

                    If Directory.Exists(deleteFolder) Then
                        Directory.Delete(deleteFolder, True)
                    End If
                Catch ex As Exception
                    ' do nothing for now
                End Try
            End If

            CompileCommand.Start()
            Dim CompileOutput As System.IO.StreamReader = CompileCommand.StandardOutput
            Dim CompileErrorOutput As System.IO.StreamReader = CompileCommand.StandardError
            Dim compileOutputSB As New System.Text.StringBuilder(1024)
            Dim compileErrorSB As New System.Text.StringBuilder(1024)

            ' Both pipes are drained at the same time, as in CompileFrameworkDeploymentProject, so
            ' devenv cannot block on a full output buffer.
            Dim errorReader As New System.Threading.Thread(Sub() compileErrorSB.Append(CompileErrorOutput.ReadToEnd))
            errorReader.Start()
            While CompileCommand.HasExited = False
                compileOutputSB.Append(CompileOutput.ReadToEnd)
                CompileCommand.WaitForExit(50)
            End While
            errorReader.Join()

            compileOutputSB.Append(CompileOutput.ReadToEnd)
            compileErrorSB.Append(CompileErrorOutput.ReadToEnd)

            Dim compileOutputMsg As String = compileOutputSB.ToString
            Dim compileErrorMsg As String = compileErrorSB.ToString
            exitCode = CompileCommand.ExitCode

            CompileOutput.Close()
            CompileErrorOutput.Close()

            CompileCommand.Close()

            ' The saved master pages are restored exactly as after the deployment project compile.
            If File.Exists(destDefaultFile) Then
                If File.Exists(sourceDefaultFile) Then
                    File.Delete(sourceDefaultFile)
                End If
                File.Move(destDefaultFile, sourceDefaultFile)
            End If

            If File.Exists(destBasicFile) Then
                If File.Exists(sourceBasicFile) Then
                    File.Delete(sourceBasicFile)
                End If
                File.Move(destBasicFile, sourceBasicFile)
            End If

            If File.Exists(destFullFile) Then
                If File.Exists(sourceFullFile) Then
                    File.Delete(sourceFullFile)
                End If
                File.Move(destFullFile, sourceFullFile)
            End If

            If File.Exists(destBlankFile) Then
                If File.Exists(sourceBlankFile) Then
                    File.Delete(sourceBlankFile)
                End If
                File.Move(destBlankFile, sourceBlankFile)
            End If

            ' msbuild does not return success error code as 0, we have to fix this
            If exitCode = 1 AndAlso compileErrorMsg.Length = 0 Then
                ' With exit code 1 and no error text, empty console output hands the decision to
                ' the log file. The text parseLogFile returns becomes the output, and only an
                ' empty result counts as success; a non-empty result is then reported below as the
                ' failure text.
                If compileOutputMsg.Length = 0 Then
                    compileOutputMsg = parseLogFile(outputLogfile)
                    If compileOutputMsg.Length = 0 Then
                        exitCode = 0
                    End If
                ElseIf compileOutputMsg.Contains("The project is up to date") OrElse compileOutputMsg.Contains("Building satellite assemblies...") Then
                    exitCode = 0
                End If

            End If


            ' Reporting matches the deployment compile: each non-empty stream is traced and shown
            ' as an internal error only when the final code is non-zero.
            If compileOutputMsg.Length > 0 AndAlso exitCode <> 0 Then
                TracingUtils.LogTracingMessage("Compile error: " & compileOutputMsg, False, 1)
                ShowMessage(messageDelegate, compileOutputMsg.Replace(Chr(13) & Chr(10), "<br>      "), StatusMessage.MessageLevel.InternalError, StatusMessage.MessagePriority.Normal)
            End If
            If compileErrorMsg.Length > 0 AndAlso exitCode <> 0 Then
                TracingUtils.LogTracingMessage("Compiler error: " & compileErrorMsg, False, 1)
                ShowMessage(messageDelegate, compileErrorMsg.Replace(Chr(13) & Chr(10), "<br>      "), StatusMessage.MessageLevel.InternalError, StatusMessage.MessagePriority.Normal)
            End If
            Return exitCode

        End Function

        ''' <summary>
        ''' Builds solution using different types.
        ''' </summary>
        ''' <param name="throwErr">If true, throws exception, in case of compile error</param>
        ''' <param name="appExtendedName">text that added to the name of application. It is used to access the location of sln file, deployment folder</param>
        ''' <returns>Process exit code: 0 if success, non-zero if error</returns>
        Friend Shared Function PublishFrameworkDeployment(ByVal messageDelegate As StatusMessageEventHandler, ByVal throwErr As Boolean, Optional ByVal appExtendedName As String = "") As Integer
            Dim msg As String
            Dim exitCode As Integer = -1
            Dim selFramework As DesignerSettings.WhichFrameworkVersion = AppInfoSettings.Current.GetFrameworkFromString()
            Dim vsVersion As String = VS2005SolutionFile.GetVSVersion()
            Dim errMessage As String = ""

            ' When the solution names a Visual Studio version, only VS2012 and VS2013 are
            ' accepted, and both force framework 4.5; an empty version keeps the settings
            ' framework and continues.
            If Not String.IsNullOrEmpty(vsVersion) Then
                Select Case vsVersion
                    Case "VS2012", "VS2013"
                        selFramework = DesignerSettings.WhichFrameworkVersion.v4_5
                    Case Else
                        errMessage = "Publishing a deployment package is only supported for Visual Studio 2012 or higher"
                        ' Every refusal in this method follows the same rule: with no message
                        ' delegate the text is thrown as an exception, otherwise it is shown at
                        ' Information level and -1 is returned.
                        If MiscUtils.IsNull(messageDelegate) Then
                            Throw New System.Exception(errMessage)
                        Else
                            ShowMessage(messageDelegate, errMessage, StatusMessage.MessageLevel.Information, StatusMessage.MessagePriority.Normal)
                            Return exitCode
                        End If
                End Select
            End If

            ' Only WebApplicationForDotNet continues past this Select; SharePoint, Web Site and
            ' any other project type end inside it.
            Select Case ApplicationFunctions.GetApplicationType()
                ' Web application projects leave the Select and go on to packaging.
                Case SharedUtils.ApplicationProjectType.WebApplicationForDotNet

                Case SharedUtils.ApplicationProjectType.WebApplicationForSharePoint
                    errMessage = "Sharepoint project types are not yet supported in Visual Studio 2012."
                    If MiscUtils.IsNull(messageDelegate) Then
                        Throw New System.Exception(errMessage)
                    Else
                        ShowMessage(messageDelegate, errMessage, StatusMessage.MessageLevel.Information, StatusMessage.MessagePriority.Normal)
                        Return exitCode
                    End If

                Case SharedUtils.ApplicationProjectType.WebSite
                    ' A Restful Web Site build whose appExtendedName contains "Client" returns 0
                    ' at once, before the deployment folder is created or any message is shown.
                    If ApplicationSettings.Current.RestfulEnabled AndAlso appExtendedName.Contains("Client") Then
                        ' For Restful apps we do not yet support Publish in Client web app.
                        Return 0
                    End If
                    ' A Web Site build still gets the default deployment folder created if it is
                    ' missing, then ends with instructions to publish from Visual Studio; the
                    ' Restful text names both the Client and Server projects.
                    Dim DefFolder As String = AppInfoSettings.Current.GetOptionString(Cdf.Constants.DefaultDeploymentFolder)
                    If Not System.IO.Directory.Exists(DefFolder) Then
                        System.IO.Directory.CreateDirectory(DefFolder)
                    End If

                    If (ApplicationSettings.Current.RestfulEnabled) Then
                        errMessage = "Publishing data has been added to the App_Data folder in generated Client and Server applications."
                        errMessage = errMessage & " The deployment folder for these applications has not been created yet because"
                        errMessage = errMessage & " Web Site projects can only be published from Visual Studio 2012 or higher."
                        errMessage = errMessage & vbCrLf & vbCrLf
                        errMessage = errMessage & "Now you must open your Client and Server projects using the Visual Studio"
                        errMessage = errMessage & " and then click Publish Web Site from the Build menu of Visual Studio for each project."
                        errMessage = errMessage & " Complete the steps of the Publishing Wizard to create the deployment folder."
                    Else
                        errMessage = "Publishing data has been added to your application in the App_Data folder."
                        errMessage = errMessage & " The deployment folder has not been created yet because"
                        errMessage = errMessage & " Web Site projects can only be published from Visual Studio 2012 or higher."
                        errMessage = errMessage & vbCrLf & vbCrLf
                        errMessage = errMessage & "Now you must open your project using the"
                        errMessage = errMessage & " Visual Studio button in the GalvaVik Designer"
                        errMessage = errMessage & " toolbar and then click Publish Web Site from the Build menu of Visual Studio."
                        errMessage = errMessage & " Complete the steps of the Publishing Wizard to create the deployment folder."
                    End If
                    If MiscUtils.IsNull(messageDelegate) Then
                        Throw New System.Exception(errMessage)
                    Else
                        ShowMessage(messageDelegate, errMessage, StatusMessage.MessageLevel.Information, StatusMessage.MessagePriority.Normal)
                        Return exitCode
                    End If

                Case Else
                    errMessage = "Unknown project type can not be deployed."
                    If MiscUtils.IsNull(messageDelegate) Then
                        Throw New System.Exception(errMessage)
                    Else
                        ShowMessage(messageDelegate, errMessage, StatusMessage.MessageLevel.Information, StatusMessage.MessagePriority.Normal)
                        Return exitCode
                    End If
            End Select

            Dim VS2012Dir As String = CommonUtils.GetFrameworkDirectory(selFramework, False)
            ' applicationFolder only feeds the error messages below; it switches to the shared
            ' folder when appExtendedName is given.
            Dim applicationFolder As String = SharedUtils.GetApplicationDirectory()

            Dim mainAppDir As String = String.Empty
            ' The shared folder is a sibling of the application folder. For example,
            ' "C:\Apps\Shop" with app name "Shop" and appExtendedName "ShopClient" becomes
            ' "C:\Apps\ShopClient". Only the last occurrence of the app name in the path is
            ' removed.
            If Not String.IsNullOrEmpty(appExtendedName) Then
                'Destroy the Singleton Instance, The SharedContent Properties already set.
                VS2005SolutionFile.ResetInstance()

                'Identify the application, project, or deployment project to build and optionally deploy.
                Dim appDirPath As String = SharedUtils.GetApplicationDirectory()
                ' If the application name does not occur in the path, LastIndexOf gives -1 and the
                ' directory is used unchanged. For example, "C:\Apps\Other" plus "ShopClient"
                ' gives "C:\Apps\OtherShopClient".
                Dim appNameIndex As Integer = appDirPath.LastIndexOf(ApplicationFunctions.GetApplicationName())
                mainAppDir = If(appNameIndex >= 0, appDirPath.Remove(appNameIndex, ApplicationFunctions.GetApplicationName().Length), appDirPath)
                Dim sharedDirName As String = mainAppDir + appExtendedName
                mainAppDir = sharedDirName
                applicationFolder = sharedDirName

                ' The singleton is reset and then requested for the shared folder before the
                ' parameterless Instance below supplies ProjectFiles.
                Dim ApplicationSharedSln As VS2005SolutionFile = VS2005SolutionFile.Instance(sharedDirName)
            End If

            Dim projects As List(Of VS2005ProjectFile) = VS2005SolutionFile.Instance().ProjectFiles

            ' Each early exit taken after a shared folder was selected resets the singleton again
            ' before reporting.
            If MiscUtils.IsNull(projects) Then
                If Not String.IsNullOrEmpty(appExtendedName) Then
                    VS2005SolutionFile.ResetInstance()
                End If

                errMessage = "No project files found in " & applicationFolder
                If MiscUtils.IsNull(messageDelegate) Then
                    Throw New System.Exception(errMessage)
                Else
                    ShowMessage(messageDelegate, errMessage, StatusMessage.MessageLevel.Information, StatusMessage.MessagePriority.Normal)
                    Return exitCode
                End If
            End If

            Dim projectNamePath As String = ""
            ' The first project whose file name contains neither "Data" nor "Business"
            ' (case-sensitive) is packaged. For example, ShopData.vbproj, ShopBusiness.vbproj and
            ' Shop.vbproj in that order give Shop.vbproj.
            For Each pf As VS2005ProjectFile In projects
                If Not pf.ProjectFileName.Contains("Data") AndAlso Not pf.ProjectFileName.Contains("Business") Then
                    projectNamePath = pf.ProjectFileName
                    Exit For
                End If
            Next
            If String.IsNullOrEmpty(projectNamePath) Then
                If Not String.IsNullOrEmpty(appExtendedName) Then
                    VS2005SolutionFile.ResetInstance()
                End If

                errMessage = "No project file found in " & applicationFolder
                If MiscUtils.IsNull(messageDelegate) Then
                    Throw New System.Exception(errMessage)
                Else
                    ShowMessage(messageDelegate, errMessage, StatusMessage.MessageLevel.Information, StatusMessage.MessagePriority.Normal)
                    Return exitCode
                End If
            End If

            If Not String.IsNullOrEmpty(appExtendedName) Then
                'Destroy the Singleton Instance, Incase build and Deploy is required for Main Project.
                VS2005SolutionFile.ResetInstance()
            End If

            ' Restful apps package into a subfolder named after appExtendedName, other apps use
            ' the application name. With folder D:\Deploy, a Restful build for ShopServer gives
            ' D:\Deploy\ShopServer\ShopServer.zip, otherwise D:\Deploy\Shop.zip.
            Dim deploymentDirPath As String = AppInfoSettings.Current.GetOptionString(Cdf.Constants.DefaultDeploymentFolder)
            Dim deploymentProjectName As String = ""
            If ApplicationSettings.Current.RestfulEnabled Then
                deploymentProjectName = appExtendedName
                deploymentDirPath = deploymentDirPath & "\" & deploymentProjectName
            Else
                deploymentProjectName = ApplicationFunctions.GetApplicationName()
            End If

            Dim PublishCommand As System.Diagnostics.Process = New System.Diagnostics.Process()
            PublishCommand.EnableRaisingEvents = False
            PublishCommand.StartInfo.UseShellExecute = False
            PublishCommand.StartInfo.RedirectStandardOutput = True
            PublishCommand.StartInfo.RedirectStandardError = True
            PublishCommand.StartInfo.CreateNoWindow = True
            Dim VS2012DirPath As String = CommonUtils.GetFrameworkDirectory(selFramework, False)
            PublishCommand.StartInfo.WorkingDirectory = VS2012DirPath
            ' MSBuild.exe comes from the framework folder for selFramework, which is 4.5 whenever
            ' the solution names VS2012 or VS2013; a missing executable is handled by the same
            ' throw-or-show rule.
            PublishCommand.StartInfo.FileName = CommonUtils.GetFrameworkDirectory(selFramework, False) & "\MSBuild.exe"

            If Not IO.File.Exists(PublishCommand.StartInfo.FileName) Then
                errMessage = "MSBUILD not found in " & VS2012DirPath
                If MiscUtils.IsNull(messageDelegate) Then
                    Throw New System.Exception(errMessage)
                Else
                    ShowMessage(messageDelegate, errMessage, StatusMessage.MessageLevel.Information, StatusMessage.MessagePriority.Normal)
                    Return exitCode
                End If
            End If

            Dim prjConfiguration As String = "Release"
            ' The arguments read "<project>" /T:Package
            ' /P:Configuration=Release;PackageLocation="<dir>\<name>.zip", so both properties
            ' travel in one /P switch separated by a semicolon.
            Dim prjArguments As String = Chr(34) & projectNamePath & Chr(34) & " /T:Package /P:Configuration=" & prjConfiguration

            prjArguments &= ";PackageLocation=" & Chr(34) & deploymentDirPath & "\" & deploymentProjectName & ".zip" & Chr(34)

            PublishCommand.StartInfo.Arguments = prjArguments

            msg = "GalvaVik Designer PublishFrameworkDeployment: " & PublishCommand.StartInfo.FileName & "  " & PublishCommand.StartInfo.Arguments & "  started."
            MiscUtils.LogApplicationEvent(msg, System.Diagnostics.EventLogEntryType.Information, True)

            PublishCommand.Start()
            Dim PublishOutput As System.IO.StreamReader = PublishCommand.StandardOutput
            Dim PublishErrorOutput As System.IO.StreamReader = PublishCommand.StandardError
            Dim PublishOutputSB As New System.Text.StringBuilder(1024)
            Dim PublishErrorSB As New System.Text.StringBuilder(1024)
            ' As in the compile methods, standard error is drained on its own thread while this
            ' thread drains standard output.
            Dim errorReader As New System.Threading.Thread(Sub() PublishErrorSB.Append(PublishErrorOutput.ReadToEnd))
            errorReader.Start()
            While PublishCommand.HasExited = False
                PublishOutputSB.Append(PublishOutput.ReadToEnd)
                PublishCommand.WaitForExit(50)
            End While
            errorReader.Join()
            PublishOutputSB.Append(PublishOutput.ReadToEnd)
            PublishErrorSB.Append(PublishErrorOutput.ReadToEnd)
            Dim PublishOutputMsg As String = PublishOutputSB.ToString
            Dim PublishErrorMsg As String = PublishErrorSB.ToString
            exitCode = PublishCommand.ExitCode

            PublishOutput.Close()
            PublishErrorOutput.Close()

            PublishCommand.Close()

            ' DeleteUnusedFolders runs whether or not packaging succeeded. It receives the shared
            ' sibling folder, or an empty string when appExtendedName was not given.
            DeleteUnusedFolders(mainAppDir)

            ' msbuild does not return success error code as 0, we have to fix this
            If exitCode = 1 AndAlso PublishErrorMsg.Length = 0 Then
                ' Exit code 1 with no error text counts as success when the output is empty or
                ' contains "Build succeeded"; for example, code 1 with a "Build succeeded" summary
                ' returns 0.
                If PublishOutputMsg.Length = 0 OrElse PublishOutputMsg.Contains("Build succeeded") Then
                    exitCode = 0
                End If
            End If

            ' Standard output is checked before standard error, and either branch throws or
            ' returns. When both streams have text on failure, only the output text is reported;
            ' it is thrown through PublishFrameworkErrorException when there is no delegate.
            If PublishOutputMsg.Length > 0 AndAlso exitCode <> 0 Then
                errMessage = "Compile error: " & PublishOutputMsg
                TracingUtils.LogTracingMessage(errMessage, False, 1)
                Dim shownMsg As String = errMessage.Replace(Chr(13) & Chr(10), "<br>      ")
                If MiscUtils.IsNull(messageDelegate) Then
                    PublishFrameworkErrorException(errMessage)
                Else
                    ShowMessage(messageDelegate, shownMsg, StatusMessage.MessageLevel.Information, StatusMessage.MessagePriority.Normal)
                    Return exitCode
                End If
            End If

            If PublishErrorMsg.Length > 0 AndAlso exitCode <> 0 Then
                errMessage = "Compiler error: " & PublishErrorMsg
                TracingUtils.LogTracingMessage(errMessage, False, 1)
                Dim shownMsg As String = errMessage.Replace(Chr(13) & Chr(10), "<br>      ")
                If MiscUtils.IsNull(messageDelegate) Then
                    PublishFrameworkErrorException(errMessage)
                Else
                    ShowMessage(messageDelegate, shownMsg, StatusMessage.MessageLevel.Information, StatusMessage.MessagePriority.Normal)
                    Return exitCode
                End If
            End If

            ' This is reached on success, or with a non-zero code when both streams were empty.
            Return exitCode
        End Function

        ''' <summary>
        ''' Always throws. A message over 1000 characters is first written to the designer's cleared
        ''' output area, which is then shown, and the exception carries only a short pointer to that
        ''' window.
        ''' </summary>
        Private Shared Sub PublishFrameworkErrorException(msg As String)
            If msg.Length > 1000 Then
                Dim main As DesignerUI.Main.MainForm = DesignerUI.Main.MainForm.Instance()
                main.statusManager.AutoShowMessageWindow = True
                main.objOutputArea.Clear()
                main.objOutputArea.AppendText(msg)
                ' Show the OutputArea window.
                main.objOutputAreaDockingManager.ShowContent(main.objOutputAreaContent)
                msg = "Compiler error: Your errors are listed in the Output window."
            End If

            Throw New System.Exception(msg)
        End Sub

        ''' <summary>
        ''' Moves a saved master page back to its original name, replacing any file already there,
        ''' and does nothing when no saved file exists. It is used when the compile process fails to
        ''' start.
        ''' </summary>
        Private Shared Sub RestoreSavedMasterPage(ByVal savedFile As String, ByVal masterFile As String)
            If File.Exists(savedFile) Then
                If File.Exists(masterFile) Then File.Delete(masterFile)
                File.Move(savedFile, masterFile)
            End If
        End Sub

#End Region

    End Class

End Namespace
