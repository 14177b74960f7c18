' Removes the generated code of tables that are no longer linked, and runs a full build of the
' designer's application. UnlinkTables takes each table from
' ApplicationFunctions.GetUnlinkedTables and hands it to UnlinkTable. UnlinkTable renames or
' deletes that table's business layer, data access, controller and tbf files and drops its stored
' procedures; for WebApplicationForDotNet projects it also takes the files out of the project and
' saves it. Any generated file that could not be renamed or deleted goes into the shared
' ReadOnlyFiles list, which lasts beyond a single call. BuildApplication loads templates,
' generates data access code, generates pages, updates the project and compiles, in that order,
' checking BuildMenuHandler.StopBuild between phases. At the end it warns about everything
' ReadOnlyFiles holds by then, including paths an earlier UnlinkTable call added, and clears the
' list.
#Region " Imports "

Imports System.IO
Imports System.Reflection.Emit
Imports System.Security
Imports System.Web.UI
Imports System.Xml.Serialization
Imports GalvaVik.Design
Imports GalvaVik.Designer.BaseClasses
Imports GalvaVik.Universal
Imports GalvaVik.Designer.Projects
Imports GalvaVik.DesignerUI
Imports GalvaVik.Designer.CodeGenerator
Imports GalvaVik.Designer.MessageHandling
Imports GalvaVik.DesignerUI.PageBuilder
Imports GalvaVik.Designer.Controls
Imports GalvaVik.Designer.Logging
Imports GalvaVik.Designer.SharedSource
Imports GalvaVik.Designer.DataAccess
Imports GalvaVik.Designer.CodeGenerator.ClassTemplateConstants
Imports GalvaVik.Designer.CodeGenerator.Templates
Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.SharePoint
Imports GalvaVik.DesignerUI.WebForm.PageWizards

#End Region

Namespace Designer
    Partial Friend Class DeploymentTools

#Region " Member Variables "

        ''' <summary>
        ''' Status texts for the deployment steps; the first ends with a line break, while the other
        ''' two begin with a space.
        ''' </summary>
        Friend Const DEPLOYMENT_INSTALLER_MESSAGE As String = "Deployment installer created." + vbCrLf
        Friend Const DEPLOYMENT_INSTALLER_PROJECT_MESSAGE As String = " Deployment project created."
        Friend Const DEPLOYMENT_INSTALLER_MSI_MESSAGE As String = " Deployment installer created."

        Friend Const BUILD_COMPLETE As String = "Finished!"


        Friend Shared IsLoadingXSL As Boolean

        Private Shared myLocation As String = "DeploymentTools"

        Friend Shared isSharePoint2010 As Boolean = False

        Private Shared vbcLock As Object = New Object()

        ''' <summary>
        ''' Paths of generated files that could not be renamed or deleted. The list is shared and
        ''' UnlinkTable never clears it, so entries pile up across calls until BuildApplication
        ''' shows them in one warning and clears it. A caller that wants only its own entries must
        ''' remember the count before it starts, as UnlinkTable does.
        ''' </summary>
        Friend Shared ReadOnlyFiles As New List(Of String)
        Friend Shared CodeFilesBuilt As New List(Of String)
        Private Shared _MasterSize As Hashtable = Nothing

        Private Shared spSearchCheckRequired As Boolean = False

        ''' <summary>
        ''' Each begins with a backslash and ends with a space: appended to a folder path such as
        ''' C:\Fw, VBC_TARGET gives "C:\Fw\vbc.exe ".
        ''' </summary>
        Private Shared VBC_TARGET As String = "\vbc.exe "
        Private Shared CSC_TARGET As String = "\csc.exe "
        ''' <summary>
        ''' Hashtable of files that are referenced by other files and their path name. This is used to avoid rebuilding
        ''' files if they are built once in the run and to help Check for dependencies.
        ''' </summary>
        Public Shared MyFilesBuilt As New Hashtable()
        Private Shared _errorMsg As New Hashtable()

#End Region

#Region " Methods "

        ''' <summary>
        ''' Removes one table's generated artifacts in a fixed sequence: four business layer files,
        ''' three data access files, two controller files, the stored procedures, then the tbf file.
        ''' Each step runs only while result is still True, so the first failure skips every later
        ''' file and database step, while the project save at the end still runs. Returns True only
        ''' when every step succeeded and the project save, where done, succeeded too.
        ''' </summary>
        Friend Shared Function UnlinkTable(ByVal tableName As String, ByVal connectionName As String, ByVal messageDelegate As StatusMessageEventHandler) As Boolean

            Dim result As Boolean = True
            Dim message As String = ""
            Dim errorMsg As String = ""
            Dim codeFilePath As String = ""
            ' Remember where ReadOnlyFiles ended before this call; the failure report at the end
            ' lists only entries from this index onward.
            Dim readOnlyStart As Integer = ReadOnlyFiles.Count

            Dim appType As SharedUtils.ApplicationProjectType = AppInfoSettings.Current.GetAppType()
            Dim solutionFile As VS2005SolutionFile = Nothing
            ' The solution is loaded only for WebApplicationForDotNet projects. Every later use of
            ' solutionFile sits behind the same test, so for other project types it stays Nothing
            ' and is never touched.
            If appType = SharedUtils.ApplicationProjectType.WebApplicationForDotNet OrElse _
                appType = SharedUtils.ApplicationProjectType.WebApplicationForDotNet Then
                solutionFile = VS2005SolutionFile.Instance("")
            End If

            'For this excluded table, delete it out of the BL folder
            If result Then
                Try
                    ' The non-base class files go through RenameFileToOldConditionally, where a
                    ' Nothing return means the rename did not happen. The base class files further
                    ' down go through DeleteFileConditionally instead.
                    codeFilePath = CommonUtils.GetBusinessLayerPath("", NamingPolicy.GetTableAccessClassFileName(tableName, ApplicationFunctions.GetApplicationCodeLanguage))
                    If File.Exists(codeFilePath) Then
                        If PageUtils.RenameFileToOldConditionally(codeFilePath, False, False) Is Nothing Then
                            ReadOnlyFiles.Add(codeFilePath)
                            ' Throwing here only routes control into the Catch below, which marks
                            ' the call as failed and records the path that stopped it; the path is
                            ' already in ReadOnlyFiles for the final warning.
                            Throw New Exception()
                        End If
                    End If
                    If appType = SharedUtils.ApplicationProjectType.WebApplicationForDotNet OrElse _
                        appType = SharedUtils.ApplicationProjectType.WebApplicationForDotNet Then
                        ' The reference is removed even when the file was already absent on disk,
                        ' so a project entry left behind for a missing file is still cleaned up; a
                        ' file no project contains is skipped.
                        Dim project As VS2005ProjectFile = solutionFile.GetProjectContaining(codeFilePath)
                        If Not IsNothing(project) Then
                            project.RemoveFileReference(codeFilePath, False)
                        End If
                    End If
                Catch ex As Exception
                    ' Any exception in this step, including one from the project calls, lands
                    ' here; errorMsg names the path being handled at that moment, and later steps
                    ' are skipped because result is now False.
                    result = False
                    errorMsg = " because unable to delete the file " + codeFilePath
                End Try
            End If

            If result Then
                Try
                    ' Base class files are deleted and, once gone, also dropped from CacheUtils; a
                    ' False return means the delete was refused and is handled like a failed
                    ' rename above.
                    codeFilePath = CommonUtils.GetBusinessLayerPath("", NamingPolicy.GetTableAccessBaseClassFileName(tableName, ApplicationFunctions.GetApplicationCodeLanguage))
                    If File.Exists(codeFilePath) Then
                        If PageUtils.DeleteFileConditionally(codeFilePath, False, False) Then
                            CacheUtils.RemoveFile(codeFilePath)
                        Else
                            ReadOnlyFiles.Add(codeFilePath)
                            Throw New Exception()
                        End If
                    End If
                    If appType = SharedUtils.ApplicationProjectType.WebApplicationForDotNet OrElse _
                        appType = SharedUtils.ApplicationProjectType.WebApplicationForDotNet Then
                        Dim project As VS2005ProjectFile = solutionFile.GetProjectContaining(codeFilePath)
                        If Not IsNothing(project) Then
                            project.RemoveFileReference(codeFilePath, False)
                        End If
                    End If
                Catch ex As Exception
                    result = False
                    errorMsg = " because unable to delete the file " + codeFilePath
                End Try
            End If

            If result Then
                Try
                    ' Same rename-then-unreference pattern as the table access class, applied to
                    ' the record class.
                    codeFilePath = CommonUtils.GetBusinessLayerPath("", NamingPolicy.GetRecordClassFileName(tableName, ApplicationFunctions.GetApplicationCodeLanguage))
                    If File.Exists(codeFilePath) Then
                        If PageUtils.RenameFileToOldConditionally(codeFilePath, False, False) Is Nothing Then
                            ReadOnlyFiles.Add(codeFilePath)
                            Throw New Exception()
                        End If
                    End If
                    If appType = SharedUtils.ApplicationProjectType.WebApplicationForDotNet OrElse _
                        appType = SharedUtils.ApplicationProjectType.WebApplicationForDotNet Then
                        Dim project As VS2005ProjectFile = solutionFile.GetProjectContaining(codeFilePath)
                        If Not IsNothing(project) Then
                            project.RemoveFileReference(codeFilePath, False)
                        End If
                    End If
                Catch ex As Exception
                    result = False
                    errorMsg = " because unable to delete the file " + codeFilePath
                End Try
            End If

            If result Then
                Try
                    codeFilePath = CommonUtils.GetBusinessLayerPath("", NamingPolicy.GetRecordBaseClassFileName(tableName, ApplicationFunctions.GetApplicationCodeLanguage))
                    If File.Exists(codeFilePath) Then
                        If PageUtils.DeleteFileConditionally(codeFilePath, False, False) Then
                            CacheUtils.RemoveFile(codeFilePath)
                        Else
                            ReadOnlyFiles.Add(codeFilePath)
                            Throw New Exception()
                        End If
                    End If
                    If appType = SharedUtils.ApplicationProjectType.WebApplicationForDotNet OrElse _
                        appType = SharedUtils.ApplicationProjectType.WebApplicationForDotNet Then
                        Dim project As VS2005ProjectFile = solutionFile.GetProjectContaining(codeFilePath)
                        If Not IsNothing(project) Then
                            project.RemoveFileReference(codeFilePath, False)
                        End If
                    End If
                Catch ex As Exception
                    result = False
                    errorMsg = " because unable to delete the file " + codeFilePath
                End Try
            End If

            If result Then
                Try
                    ' The next three files live under the data access path rather than the
                    ' business layer path; all three are deleted, not renamed.
                    codeFilePath = CommonUtils.GetDataAccessPath("", NamingPolicy.GetTableSqlAccessClassFileName(tableName, ApplicationFunctions.GetApplicationCodeLanguage))
                    If File.Exists(codeFilePath) Then
                        If PageUtils.DeleteFileConditionally(codeFilePath, False, False) Then
                            CacheUtils.RemoveFile(codeFilePath)
                        Else
                            ReadOnlyFiles.Add(codeFilePath)
                            Throw New Exception()
                        End If
                    End If
                    If appType = SharedUtils.ApplicationProjectType.WebApplicationForDotNet OrElse _
                        appType = SharedUtils.ApplicationProjectType.WebApplicationForDotNet Then
                        Dim project As VS2005ProjectFile = solutionFile.GetProjectContaining(codeFilePath)
                        If Not IsNothing(project) Then
                            project.RemoveFileReference(codeFilePath, False)
                        End If
                    End If
                Catch ex As Exception
                    result = False
                    errorMsg = " because unable to delete the file " + codeFilePath
                End Try
            End If

            If result Then
                Try
                    codeFilePath = CommonUtils.GetDataAccessPath("", NamingPolicy.GetTableSqlAccessBaseClassFileName(tableName, ApplicationFunctions.GetApplicationCodeLanguage))
                    If File.Exists(codeFilePath) Then
                        If PageUtils.DeleteFileConditionally(codeFilePath, False, False) Then
                            CacheUtils.RemoveFile(codeFilePath)
                        Else
                            ReadOnlyFiles.Add(codeFilePath)
                            Throw New Exception()
                        End If
                    End If
                    If appType = SharedUtils.ApplicationProjectType.WebApplicationForDotNet OrElse _
                        appType = SharedUtils.ApplicationProjectType.WebApplicationForDotNet Then
                        Dim project As VS2005ProjectFile = solutionFile.GetProjectContaining(codeFilePath)
                        If Not IsNothing(project) Then
                            project.RemoveFileReference(codeFilePath, False)
                        End If
                    End If
                Catch ex As Exception
                    result = False
                    errorMsg = " because unable to delete the file " + codeFilePath
                End Try
            End If

            If result Then
                Try
                    codeFilePath = CommonUtils.GetDataAccessPath("", NamingPolicy.GetTableAccessDefinitionClassFileName(tableName, ApplicationFunctions.GetApplicationCodeLanguage))
                    If File.Exists(codeFilePath) Then
                        If PageUtils.DeleteFileConditionally(codeFilePath, False, False) Then
                            CacheUtils.RemoveFile(codeFilePath)
                        Else
                            ReadOnlyFiles.Add(codeFilePath)
                            Throw New Exception()
                        End If
                    End If
                    If appType = SharedUtils.ApplicationProjectType.WebApplicationForDotNet OrElse _
                        appType = SharedUtils.ApplicationProjectType.WebApplicationForDotNet Then
                        Dim project As VS2005ProjectFile = solutionFile.GetProjectContaining(codeFilePath)
                        If Not IsNothing(project) Then
                            project.RemoveFileReference(codeFilePath, False)
                        End If
                    End If
                Catch ex As Exception
                    result = False
                    errorMsg = " because unable to delete the file " + codeFilePath
                End Try
            End If

            If result Then
                Try
                    ' Controller files are found through GetPathForFolders with the "Controllers"
                    ' folder; if no such file exists the step still succeeds and only the project
                    ' reference is removed.
                    codeFilePath = CommonUtils.GetPathForFolders("Controllers", "", NamingPolicy.GetControllerClassFileName(tableName, ApplicationFunctions.GetApplicationCodeLanguage()), "")
                    If File.Exists(codeFilePath) Then
                        If PageUtils.DeleteFileConditionally(codeFilePath, False, False) Then
                            CacheUtils.RemoveFile(codeFilePath)
                        Else
                            ReadOnlyFiles.Add(codeFilePath)
                            Throw New Exception()
                        End If
                    End If
                    If appType = SharedUtils.ApplicationProjectType.WebApplicationForDotNet OrElse _
                        appType = SharedUtils.ApplicationProjectType.WebApplicationForDotNet Then
                        Dim project As VS2005ProjectFile = solutionFile.GetProjectContaining(codeFilePath)
                        If Not IsNothing(project) Then
                            project.RemoveFileReference(codeFilePath, False)
                        End If
                    End If
                Catch ex As Exception
                    result = False
                    errorMsg = " because unable to delete the file " + codeFilePath
                End Try
            End If

            If result Then
                Try
                    codeFilePath = CommonUtils.GetPathForFolders("Controllers", "", NamingPolicy.GetControllerBaseClassFileName(tableName, ApplicationFunctions.GetApplicationCodeLanguage()), "")
                    If File.Exists(codeFilePath) Then
                        If PageUtils.DeleteFileConditionally(codeFilePath, False, False) Then
                            CacheUtils.RemoveFile(codeFilePath)
                        Else
                            ReadOnlyFiles.Add(codeFilePath)
                            Throw New Exception()
                        End If
                    End If
                    If appType = SharedUtils.ApplicationProjectType.WebApplicationForDotNet OrElse _
                        appType = SharedUtils.ApplicationProjectType.WebApplicationForDotNet Then
                        Dim project As VS2005ProjectFile = solutionFile.GetProjectContaining(codeFilePath)
                        If Not IsNothing(project) Then
                            project.RemoveFileReference(codeFilePath, False)
                        End If
                    End If
                Catch ex As Exception
                    result = False
                    errorMsg = " because unable to delete the file " + codeFilePath
                End Try
            End If

            If result Then
                ' A new DatabaseConnectionList is built to find the table's connection by name. An
                ' unknown name, a connection that cannot hold stored procedures, or a read-only
                ' database skips the drop and leaves result True.
                Dim ConnectionCollection As New DatabaseConnectionList()
                Dim connection As BaseClasses.Configuration.DatabaseConnection = ConnectionCollection.Item(connectionName)
                If Not connection Is Nothing AndAlso SchemaLookup.CanCreateStoredProcedures(connection) AndAlso Not SchemaLookup.IsReadOnlyDatabase(connection) Then
                    'Drop stored procedure from the database

                    Dim tableDefinitionFile As String = ""
                    Dim xmlTableDefinition As SchemaManagement.XmlTableDefinition = Nothing
                    ' If the table's XML definition cannot be loaded, nothing is dropped and
                    ' result stays True; only a False from DropStoredProcedures fails the call.
                    ' Unlike the file steps, this block has no Try, so an exception here
                    ' propagates out of UnlinkTable instead of setting errorMsg.
                    If ApplicationFunctions.GetSourceXML(tableName, xmlTableDefinition, tableDefinitionFile) Then
                        result = CodeGenerator.StoredProcedureManager.DropStoredProcedures(xmlTableDefinition)
                    End If

                    If Not result Then
                        errorMsg = " because unable to drop database stored procedures"
                    End If
                End If
            End If

            'After unlinking the table, delete its tbf file too.
            If result Then
                Try
                    ' The tbf file is removed last, after the stored procedures, with the same
                    ' delete pattern as the data access files.
                    codeFilePath = CommonUtils.GetDataAccessPath("", TableNamingManager.GetTbfFileName(tableName))
                    If File.Exists(codeFilePath) Then
                        If PageUtils.DeleteFileConditionally(codeFilePath, False, False) Then
                            CacheUtils.RemoveFile(codeFilePath)
                        Else
                            ReadOnlyFiles.Add(codeFilePath)
                            Throw New Exception()
                        End If
                    End If
                    If appType = SharedUtils.ApplicationProjectType.WebApplicationForDotNet OrElse _
                        appType = SharedUtils.ApplicationProjectType.WebApplicationForDotNet Then
                        Dim project As VS2005ProjectFile = solutionFile.GetProjectContaining(codeFilePath)
                        If Not IsNothing(project) Then
                            project.RemoveFileReference(codeFilePath, False)
                        End If
                    End If
                Catch ex As Exception
                    result = False
                    errorMsg = " because unable to delete the file " + codeFilePath
                End Try
            End If

            If appType = SharedUtils.ApplicationProjectType.WebApplicationForDotNet OrElse _
               appType = SharedUtils.ApplicationProjectType.WebApplicationForDotNet Then
                ' The save runs whatever happened above, so reference removals from steps that
                ' succeeded are written even when a later step failed. A failed save sets result
                ' False without setting errorMsg, so for a table Orders the message reads "Unable
                ' to clean up excluded Orders table."
                If Not solutionFile.SaveAllProjectsChanged(DeploymentTools.ReadOnlyFiles) Then
                    result = False
                End If
            End If

            If result Then
                ' message starts empty, so for a table Orders the text is "Cleaned up excluded
                ' Orders table."
                message = "Cleaned up excluded " + tableName + " table." + message
                ShowMessage(messageDelegate, message, StatusMessage.MessageLevel.Information, StatusMessage.MessagePriority.Normal)
            Else
                ' ReadOnlyFiles is Shared and is not cleared here. The warning lists only the
                ' paths added during this call.
                message = "Unable to clean up excluded " + tableName + " table" + errorMsg + "."
                ShowMessage(messageDelegate, message, StatusMessage.MessageLevel.InternalError, StatusMessage.MessagePriority.Normal)
                ' Worked example: ReadOnlyFiles held 3 paths at the start and 5 now, so
                ' GetRange(3, 2) returns the two this call added. If the list was cleared
                ' meanwhile and holds 0, the clamps turn this into GetRange(0, 0), an empty list,
                ' instead of an out-of-range error.
                Dim newReadOnlyFiles As List(Of String) = ReadOnlyFiles.GetRange(Math.Min(readOnlyStart, ReadOnlyFiles.Count), Math.Max(0, ReadOnlyFiles.Count - readOnlyStart))
                If newReadOnlyFiles.Count > 0 Then
                    ' Uses the same wording BuildApplication uses for its own read-only warning at
                    ' the end of a build.
                    Dim sError As String = PageUtils.GetTextForReadOnlyWarningMultipleFiles(newReadOnlyFiles, "Rebuild your application (Build, Rebuild All)", "overwrite", -1)
                    ShowMessage(messageDelegate, sError, StatusMessage.MessageLevel.InternalError, StatusMessage.MessagePriority.Normal)
                End If
            End If

            Return (result)

        End Function

        ''' <summary>
        ''' Unlinks every table that ApplicationFunctions.GetUnlinkedTables reports, in list order,
        ''' and stops at the first table that fails, leaving any later tables unprocessed. The
        ''' unlinkedTables argument is only written to: each name is added before that table is
        ''' processed, so after a failure the list ends with the failing table. An empty table list
        ''' returns True.
        ''' </summary>
        Friend Shared Function UnlinkTables(ByVal unlinkedTables As IList, _
                    ByVal messageDelegate As StatusMessageEventHandler) As Boolean
            Dim tableList As List(Of XmlTableDefinition) = ApplicationFunctions.GetUnlinkedTables()

            Dim result As Boolean = True
            For index As Integer = 0 To tableList.Count - 1
                Dim table As XmlTableDefinition = tableList(index)
                Dim tableName As String = table.TableName
                unlinkedTables.Add(tableName)
                Dim connectionName As String = table.ConnectionName
                result = UnlinkTable(tableName, connectionName, messageDelegate)
                If Not result Then
                    Exit For
                End If
            Next

            Return result
        End Function

        ''' <summary>
        ''' Returns at once when the session already holds a flag other than "TRUE". Otherwise it
        ''' marks the session "TRUE" and adds one to TraceGenerations; once the count reaches 2, it
        ''' turns off DesignerSettings tracing, stores "FALSE" in the session and logs the change.
        ''' Example: no stored count gives 0 + 1 = 1, which is saved; the next call gives 1 + 1 = 2,
        ''' which switches tracing off.
        ''' </summary>
        Private Shared Sub ShutOffTracing()
            ' The flag is compared with "TRUE", the upper-cased form of "true"; a missing flag is
            ' treated the same as "TRUE".
            If Not IsNothing(SessionState.ItemAsString("DesignerTracingEnabled")) AndAlso _
            SessionState.ItemAsString("DesignerTracingEnabled") <> "true".ToUpper(System.Globalization.CultureInfo.InvariantCulture) Then Return
            SessionState.Item("DesignerTracingEnabled") = "true".ToUpper(System.Globalization.CultureInfo.InvariantCulture)
            Dim traceGenerations As String = DesignerSettings.Current.TraceGenerations
            Dim traceCount As Integer = 0
            ' Only Nothing counts as zero; Integer.Parse throws on a setting that is not a number.
            If Not IsNothing(traceGenerations) Then traceCount = Integer.Parse(traceGenerations)
            traceCount += 1
            If traceCount < 2 Then
                DesignerSettings.Current.TraceGenerations = traceCount.ToString()
            Else
                DesignerSettings.Current.TraceEnabled = False
                SessionState.Item("DesignerTracingEnabled") = "false".ToUpper(System.Globalization.CultureInfo.InvariantCulture)
                TracingUtils.LogTracingMessage("Tracing:Off", False, 1)
            End If
        End Sub

        ''' <summary>
        ''' Turns the regenerateAll switch into a cutoff date for the other overload. With
        ''' regenerateAll, the cutoff is DateTime.MaxValue and ShouldCompileApplication is set,
        ''' which forces the compile step even when usePreCompilation is False. Without it,
        ''' beforeTime keeps the DateTime default, DateTime.MinValue.
        ''' </summary>
        Friend Shared Function BuildApplication(ByVal regenerateAll As Boolean, Optional ByVal genDocComments As Boolean = False, Optional ByVal genDeploymentInstaller As Boolean = False, Optional ByVal usePreCompilation As Boolean = True, Optional ByVal messageDelegate As StatusMessageEventHandler = Nothing, Optional ByVal incrementDelegate As BuildStatusDialog.IncrementCounterDelegate = Nothing, Optional ByVal enableCancelButtonDelegate As BuildStatusDialog.EnableCancelButtonDelegate = Nothing, Optional ByVal buildCurrentPage As Boolean = False) As Boolean
            Dim beforeTime As System.DateTime = Nothing
            If regenerateAll Then
                beforeTime = System.DateTime.MaxValue ' All files are pre-9.1 timestamped
                BuildMenuHandler.ShouldCompileApplication = True
            End If
            Return BuildApplication(beforeTime, genDocComments, genDeploymentInstaller, usePreCompilation, messageDelegate, incrementDelegate, enableCancelButtonDelegate, buildCurrentPage)
        End Function

        ''' <summary>
        ''' Builds the application: loads the generation templates, generates the data access layer
        ''' of the deployable tables and the pages for files older than regenerateFilesOlderThan,
        ''' updates the project file, then compiles it (and the deployment installer when asked).
        ''' A cancel (BuildMenuHandler.StopBuild) ends the build after the step under way; the
        ''' result is False when it was cancelled or a step reported an error.
        ''' </summary>
        Friend Shared Function BuildApplication(ByVal regenerateFilesOlderThan As DateTime, ByVal genDocComments As Boolean, ByVal genDeploymentInstaller As Boolean, ByVal usePreCompilation As Boolean, ByVal messageDelegate As StatusMessageEventHandler, ByVal incrementDelegate As BuildStatusDialog.IncrementCounterDelegate, ByVal enableCancelButtonDelegate As BuildStatusDialog.EnableCancelButtonDelegate, ByVal buildCurrentPage As Boolean) As Boolean
            ' While the application's RegenerateAll option asks for it (unset until a build succeeds), every file is
            ' regenerated, as the pages are (BuildProcessor) and the stored procedures' regeneration does.
            If AppInfoSettings.Current.GetOptionBoolean("RegenerateAll", Nothing, True) Then regenerateFilesOlderThan = DateTime.MaxValue
            ' The cancel button is enabled only for the generation phases and is disabled again
            ' just before compiling.
            If Not IsNothing(enableCancelButtonDelegate) Then enableCancelButtonDelegate(True)
            ShowMessage(messageDelegate, "Building application " & ApplicationFunctions.GetApplicationName() & "...", StatusMessage.MessageLevel.Information, StatusMessage.MessagePriority.Normal)

            ' LoadXSL runs first with the same cutoff and buildCurrentPage flag. A cancel noticed
            ' after any phase returns False at once, which skips the read-only warning and
            ' ReadOnlyFiles.Clear at the end, so the collected paths carry over to the next build.
            LoadXSL(regenerateFilesOlderThan, messageDelegate, incrementDelegate, buildCurrentPage)
            If BuildMenuHandler.StopBuild Then Return False

            ' When only the current page is built, the data access layer of the deployable tables
            ' is not regenerated.
            If Not buildCurrentPage Then
                DataAccessGenerator.GenerateAll(ApplicationFunctions.GetDeployableTableNames(), regenerateFilesOlderThan, True, messageDelegate, incrementDelegate)
                If BuildMenuHandler.StopBuild Then Return False
            End If

            ' StartPagesDeploy is handed to StartCodeGen as a callback. UpdateProjectFile runs
            ' before the cancel check, so the project file is updated even when a cancel arrived
            ' during page generation.
            StartCodeGen(regenerateFilesOlderThan, AddressOf StartPagesDeploy, messageDelegate, incrementDelegate, buildCurrentPage)
            UpdateProjectFile(True)
            If BuildMenuHandler.StopBuild Then Return False

            ' The compile cannot be stopped half way.
            If Not IsNothing(enableCancelButtonDelegate) Then enableCancelButtonDelegate(False)
            ' errorCount stays 0 when the compile is skipped. A build without precompilation,
            ' without ShouldCompileApplication and without an installer therefore reports success
            ' after generation alone.
            Dim errorCount As Integer = 0
            If usePreCompilation OrElse BuildMenuHandler.ShouldCompileApplication OrElse genDeploymentInstaller Then
                errorCount = CompileApplication(genDocComments, genDeploymentInstaller, messageDelegate)
            End If
            ' Each installer step runs only when every earlier step left errorCount at 0. The
            ' framework deployment project comes before the MSI installer, and the MSI step also
            ' needs the GenerateMSIInstaller option, which defaults to False.
            If errorCount = 0 AndAlso genDeploymentInstaller Then
                errorCount = CompileFrameworkDeploymentProject(messageDelegate)
            End If
            ' The MSI deployment (GenerateMSIInstaller) then builds its setup project into the installer file.
            If errorCount = 0 AndAlso genDeploymentInstaller AndAlso AppInfoSettings.Current.GetOptionBoolean("GenerateMSIInstaller", Nothing, False) Then
                errorCount = CompileFrameworkInstaller(messageDelegate)
            End If
            ' The generated files the build left as they were, being read-only (Build > Source Control's Alert), as the
            ' stored procedures' regeneration shows them.
            If ReadOnlyFiles.Count > 0 Then
                ' The warning covers every path ReadOnlyFiles gathered since it was last cleared,
                ' including any added by UnlinkTable calls, and it is shown whatever errorCount
                ' is. Clearing afterwards keeps the next build from repeating it.
                ShowMessage(messageDelegate, PageUtils.GetTextForReadOnlyWarningMultipleFiles(ReadOnlyFiles, "Rebuild your application (Build, Rebuild All)", "overwrite", -1), StatusMessage.MessageLevel.Warning, StatusMessage.MessagePriority.Normal)
                ReadOnlyFiles.Clear()
            End If
            If errorCount = 0 Then
                ShowMessage(messageDelegate, "Build complete.", StatusMessage.MessageLevel.Success, StatusMessage.MessagePriority.Normal)
            End If
            ' True only when compiling and both installer steps, where they ran, finished with no
            ' errors; the success message above is shown only in that case.
            Return errorCount = 0
        End Function

#End Region

    End Class
End Namespace
