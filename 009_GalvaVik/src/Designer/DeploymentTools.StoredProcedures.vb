' Regenerates data access classes and, when the project enables it, generates and deploys database
' stored procedures for the linked tables, reporting progress through an optional message
' delegate. The shared function runs a fixed pipeline: license limits, connection lookup,
' connection and permission checks, timestamp collection, a first data access pass, stored
' procedure generation and compilation, then a second data access pass. A failing stage reports a
' message and returns False, and a Finally block flushes caches and refreshes the main form's tree
' whatever the outcome. The shared ReadOnlyFiles collection is cleared at the start and reported
' as a warning before the success exit and the stored procedure failure exit. A shared MasterSize
' hashtable property is also exposed.
Imports System.IO
Imports System.Xml
Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.Designer.CodeGenerator
Imports BaseClasses.IO
Imports BaseClasses.Utils
Imports GalvaVik.Tools
Imports GalvaVik.DesignerUI
Imports GalvaVik.DesignerUI.Main
Imports GalvaVik.DesignerUI.PageBuilder

Namespace Designer
    Partial Friend Class DeploymentTools

#Region "Build using xml def files"

        ''' <summary>
        ''' Returns True only when every stage completes, and any early Return False still runs the
        ''' Finally block. Both delegates may be Nothing; they are only handed on to ShowMessage,
        ''' DataAccessGenerator and StoredProcedureManager.
        ''' </summary>
        Friend Shared Function RegenerateStoredProcedures(Optional ByVal messageDelegate As StatusMessageEventHandler = Nothing, Optional ByVal incrementDelegate As BuildStatusDialog.IncrementCounterDelegate = Nothing) As Boolean
            ' Starts at MinValue so that MiscUtils.Max at the timestamp step yields the newest
            ' .tbf write time. It becomes MaxValue when the RegenerateAll option is on, and is
            ' passed to both GenerateAll calls.
            Dim tableLastModified As DateTime = DateTime.MinValue
            Dim storedProcedureGenerationEnabled As Boolean
            Try
                ' Drops the cached "primary" table definition loader so the linked table lists
                ' read below are rebuilt; any failure here is ignored and the build goes on.
                CacheUtils.RemoveTableDefinitionLoader("primary")
            Catch ex As Exception
            End Try

            Try
                ' Tests the build about to run, not the last one: with BuildNum at 9, the limit is
                ' checked against 10.
                If Not LicenseFeatures.IsWithinLimit(LicenseFeatures.LimitType.Builds, Tools.ActivationClient.BuildNum + 1) Then
                    Dim message As String = LicenseFeatures.LimitMessage(LicenseFeatures.LimitType.Builds, Tools.ActivationClient.BuildNum + 1)
                    ShowMessage(messageDelegate, message, StatusMessage.MessageLevel.InternalError, StatusMessage.MessagePriority.High)
                    Return False
                End If

                If LicenseFeatures.DoesLimitApply(LicenseFeatures.LimitType.Tables) Then
                    Dim tableCountLimit As Integer = LicenseFeatures.GetCurrentLimitValue(LicenseFeatures.LimitType.Tables)
                    ' A limit value of zero or less skips the table count check. With a limit of
                    ' 10 and 12 linked tables, IsWithinLimit receives 12 and the build is refused.
                    If tableCountLimit > 0 Then
                        Dim list As List(Of XmlTableDefinition) = ApplicationFunctions.GetLinkedTables(True, True)
                        If Not LicenseFeatures.IsWithinLimit(LicenseFeatures.LimitType.Tables, list.Count) Then
                            Dim messageLimit As String = LicenseFeatures.LimitMessage(LicenseFeatures.LimitType.Tables, list.Count)
                            ShowMessage(messageDelegate, messageLimit, StatusMessage.MessageLevel.InternalError, StatusMessage.MessagePriority.High)
                            Return False
                        End If
                    End If
                End If

                ' Emptied here so that the read-only warnings shown later list only files
                ' collected during this run.
                If ReadOnlyFiles.Count > 0 Then
                    ReadOnlyFiles.Clear()
                End If

                ShowMessage(messageDelegate, "Stored procedures generation started.", StatusMessage.MessageLevel.Information, StatusMessage.MessagePriority.Normal)

                Dim linkedTables As List(Of XmlTableDefinition) = ApplicationFunctions.GetLinkedTables(True, True)

                Dim tableDefinitonList As IEnumerator = linkedTables.GetEnumerator
                Dim xTableDef As XmlTableDefinition

                Dim connectionName As String = ""
                Dim prevConnectionName As String = ""
                Dim filterErrorCount As Integer = 0
                Dim connectionList As New DatabaseConnectionList
                ' Each table's connection name is compared only with the previous table's name, so
                ' a run of tables sharing one connection is looked up once. A Nothing name is
                ' treated as the empty string. The first name missing from the connection list
                ' stops the loop with a single counted error.
                For k As Integer = 0 To linkedTables.Count - 1
                    xTableDef = linkedTables(k)
                    connectionName = xTableDef.ConnectionName
                    If IsNothing(connectionName) Then
                        connectionName = ""
                    End If
                    If connectionName <> prevConnectionName Then
                        If IsNothing(connectionList.Item(connectionName)) Then
                            ShowMessage(messageDelegate, "Unable to find " & connectionName & " connection in " & _
                              SharedUtils.GetApplicationPath("", "Web.config", "") & ".", StatusMessage.MessageLevel.InternalError, StatusMessage.MessagePriority.Normal)
                            filterErrorCount += 1
                            Exit For
                        End If
                        prevConnectionName = connectionName
                    End If
                Next

                ' The abort check for counted errors sits inside this branch, so when stored
                ' procedure generation is off a missing connection found above does not stop the
                ' build.
                storedProcedureGenerationEnabled = ApplicationFunctions.IsStoredProcedureGenerationEnabled()
                If storedProcedureGenerationEnabled Then
                    ' verify db connections and user permissions
                    Dim connections As ArrayList = connectionList.GetArrayList()
                    connectionList = Nothing
                    ' Only connections whose ShouldGenerateStoreProcedures agrees with the project
                    ' setting are verified. The first connection or permission failure stops the
                    ' loop, so later connections are left unchecked.
                    For Each connection As BaseClasses.Configuration.DatabaseConnection In connections
                        If connection.ShouldGenerateStoreProcedures(ApplicationFunctions.ShouldGenerateStoredProcedures) Then
                            Dim failureMessage As String = ""
                            If Not SchemaLookup.VerifyConnection(connection, failureMessage, True, False) Then
                                ShowMessage(messageDelegate, failureMessage, StatusMessage.MessageLevel.InternalError, StatusMessage.MessagePriority.Normal)
                                filterErrorCount += 1
                                Exit For
                            End If

                            If Not SchemaLookup.VerifyUserPermission(connection, failureMessage) Then
                                ShowMessage(messageDelegate, failureMessage, StatusMessage.MessageLevel.InternalError, StatusMessage.MessagePriority.High)
                                filterErrorCount += 1
                                Exit For
                            End If
                        End If
                    Next
                    connections.Clear()
                    connections = Nothing

                    ' Cancel the build action if filter has errors.
                    If filterErrorCount > 0 Then
                        ShowMessage(messageDelegate, "Stored procedures generation has been aborted because of " & filterErrorCount & " missing or unreachable database connections.", StatusMessage.MessageLevel.InternalError, StatusMessage.MessagePriority.High)
                        Return False
                    End If
                End If

                ' Get a list of files to consider when checking modification time stamp.
                If tableLastModified <> DateTime.MaxValue Then
                    Dim comparator As New FileSystemInfoComparators.LastWriteTimeComparator(False, Nothing)
                    Dim tbfFileInfos As FileInfo() = ApplicationFunctions.GetTbfFileInfos()
                    ' Each .tbf file path goes through SharedUtils.UpdateDateIfInFuture before the
                    ' list is sorted.
                    For Each f As FileInfo In tbfFileInfos
                        SharedUtils.UpdateDateIfInFuture(f.FullName)
                    Next
                    If Not IsNothing(tbfFileInfos) AndAlso tbfFileInfos.Length > 0 Then
                        ' After sorting with the comparator, element 0 is taken as the latest
                        ' write time, and Max keeps whichever of it and tableLastModified is
                        ' later.
                        Array.Sort(tbfFileInfos, comparator)
                        Dim latestModifiedTime As DateTime = tbfFileInfos(0).LastWriteTime
                        tableLastModified = MiscUtils.Max(tableLastModified, latestModifiedTime)
                    End If
                End If

                ' The RegenerateAll option overrides the collected file time with MaxValue for
                ' both GenerateAll passes.
                If CType(AppInfoSettings.Current.GetOptionValue("RegenerateAll", Nothing, Cdf.Constants.DeviceSizeEnum.Large), Boolean) Then
                    tableLastModified = DateTime.MaxValue
                End If

                ' Generate DB.cs file for all deployable tables.
                Dim tableNames() As String = ApplicationFunctions.GetDeployableTableNames()
                Dim deployableTableNames() As String = ApplicationFunctions.GetDeployableTableNames(True)
                Dim moveCount As Integer
                Dim toBeAddedTables As IList
                toBeAddedTables = New ArrayList
                ' UnlinkTables receives a fresh empty list; if it fails, the build ends before any
                ' data access class is generated.
                If Not UnlinkTables(toBeAddedTables, messageDelegate) Then
                    Return False
                End If
                ' GenerateAll's return value is treated as a count of rebuilt classes: zero or
                ' less only produces a trace message. StopBuild is checked straight after, so a
                ' cancel requested during generation runs the cleanup and returns False.
                moveCount = DataAccessGenerator.GenerateAll(tableNames, tableLastModified, True, messageDelegate, incrementDelegate)
                If BuildMenuHandler.StopBuild Then
                    BuildMenuHandler.ProcessCancelCleanup()
                    Return False
                End If

                If moveCount <= 0 Then
                    ShowMessage(messageDelegate, "There are no data access classes that require re-build.", StatusMessage.MessageLevel.Information, StatusMessage.MessagePriority.Trace)
                End If

                ' Now, generate stored procedure files and database server if
                ' enabled in project settings.
                Dim toBeDeployedTables As List(Of XmlTableDefinition) = ApplicationFunctions.GetStoredProcedureDeployableTables()
                Dim sqlDirty As Integer = 0

                Dim tableDefinitions As ArrayList
                ' When generation is disabled, tableDefinitions stays Nothing, so the test below
                ' skips the whole stored procedure stage; an empty deployable list skips it too.
                If storedProcedureGenerationEnabled Then
                    tableDefinitions = New ArrayList(toBeDeployedTables)
                End If
                If Not IsNothing(tableDefinitions) AndAlso tableDefinitions.Count > 0 Then

                    Try
                        ' Copy utility files and load utility batch file
                        ' to project's StoredProcedures directory.
                        Dim dirPath As String = SharedUtils.GetApplicationPath("StoredProcedures", Nothing, "")
                        ' The loader executable and interop DLL are copied from the designer's
                        ' DeploymentFiles folder only when missing from the project's
                        ' StoredProcedures folder, so existing copies are kept as they are.
                        Dim exePath As String = SharedUtils.GetApplicationPath("StoredProcedures", "LoadStoredProcedures.exe", "")
                        Dim dllPath As String = SharedUtils.GetApplicationPath("StoredProcedures", "Interop.SQLDMO.dll", "")
                        If Not Directory.Exists(dirPath) Then
                            Directory.CreateDirectory(dirPath)
                        End If
                        If Not File.Exists(exePath) Then
                            Dim batchFilePath As String = SharedUtils.GetDesignerPath("CodeGenerator\StoredProcedures\DeploymentFiles", "LoadStoredProcedures.exe")
                            File.Copy(batchFilePath, exePath, False)
                        End If
                        If Not File.Exists(dllPath) Then
                            Dim utilityCOMDllPath As String = SharedUtils.GetDesignerPath("CodeGenerator\StoredProcedures\DeploymentFiles", "Interop.SQLDMO.dll")
                            File.Copy(utilityCOMDllPath, dllPath, False)
                        End If
                    Catch ex As Exception
                        ShowMessage(messageDelegate, "Unable to create the utility files for stored procedure deployment.", StatusMessage.MessageLevel.Warning, StatusMessage.MessagePriority.Normal)
                        ' Allow this error so that regular data access files can be generated.
                    End Try

                    ' Both names point at DeployDB.log in the application folder: the exception
                    ' text is written to it and the user message refers to it.
                    Dim errorLog As String = SharedUtils.GetApplicationPath("", "DeployDB.log", "")
                    Dim compileErrorLog As String = SharedUtils.GetApplicationPath("", "DeployDB.log", "")

                    Dim numStoredProcedures As Integer = 0
                    Try
                        numStoredProcedures = tableDefinitions.Count
                        ' The three manager calls run in order: write the SQL files, write the
                        ' batch file that loads them, then compile them into the database. An
                        ' exception from any of them ends the build with False.
                        Dim storedProcedureManager As New StoredProcedureManager(tableDefinitions, messageDelegate, incrementDelegate)
                        storedProcedureManager.GenerateSQLFiles(True)
                        storedProcedureManager.WriteBatchFileToLoadStoredProcedures()
                        storedProcedureManager.CompileToDatabase(True)
                    Catch ex As Exception
                        SharedUtils.WriteTextFile(compileErrorLog, ex.Message, False, True, "UTF8")
                        ShowMessage(messageDelegate, "Unable to create database stored procedures. See " & errorLog & _
                                    " for details. This problem may be caused by (1) insufficient permission to create stored procedures for the given database user name and password that you are using; or (2) schema changes that may have been made in the database, but not in the application.  If the schema changes are not synchronized, you can scan for schema changes and accept all changes and then try to build again.", StatusMessage.MessageLevel.InternalError, StatusMessage.MessagePriority.Normal)
                        ' This path returns before the common read-only warning further down, so
                        ' the files collected so far are reported and cleared here instead.
                        If ReadOnlyFiles.Count > 0 Then
                            Dim readonlyText As String = PageUtils.GetTextForReadOnlyWarningMultipleFiles(ReadOnlyFiles, "Rebuild your application (Build, Rebuild All)", "overwrite", -1)
                            StatusMessage.Show(StatusMessage.MessageLevel.Information, readonlyText, StatusMessage.MessagePriority.Normal, True)
                            ReadOnlyFiles.Clear()
                        End If
                        Return False
                    End Try

                    'Tackle when only stored procedures get deleted for a project with a Deploy DB and Regen stored procedure flag.
                    moveCount = DataAccessGenerator.GenerateAll(tableNames, tableLastModified, True, messageDelegate, incrementDelegate)
                    ' Same cancel check and empty-result message as after the first pass, with the
                    ' same table names and timestamp.
                    If BuildMenuHandler.StopBuild Then
                        BuildMenuHandler.ProcessCancelCleanup()
                        Return False
                    End If

                    If moveCount <= 0 Then
                        ShowMessage(messageDelegate, "There are no data access classes that require re-build.", StatusMessage.MessageLevel.Information, StatusMessage.MessagePriority.Trace)
                    End If
                End If

                ' Reached on the success path, whether or not the stored procedure stage ran; the
                ' list is cleared once shown.
                If ReadOnlyFiles.Count > 0 Then
                    Dim readonlyText As String = PageUtils.GetTextForReadOnlyWarningMultipleFiles(ReadOnlyFiles, "Rebuild your application (Build, Rebuild All)", "overwrite", -1)
                    StatusMessage.Show(StatusMessage.MessageLevel.Information, readonlyText, StatusMessage.MessagePriority.Normal, True)
                    ReadOnlyFiles.Clear()
                End If
                ShowMessage(messageDelegate, DeploymentTools.BUILD_COMPLETE, StatusMessage.MessageLevel.Success, StatusMessage.MessagePriority.High)

                ' Tracing is switched off only on success; the failure paths return without this
                ' call.
                ShutOffTracing()

                Return True
            Catch e1 As System.Threading.ThreadAbortException
                ' A thread abort returns False with no message and no log entry; the Finally block
                ' still runs.
                Return False
            Catch e2 As Exception
                ' Any other exception is shown to the user and logged through
                ' CommonUtils.LogException at Information level together with the application
                ' name.
                ShowMessage(messageDelegate, "Exception while generating stored procedures: " & e2.Message, StatusMessage.MessageLevel.InternalError, StatusMessage.MessagePriority.Normal)
                CommonUtils.LogException(e2, String.Format("Build failed for application '{0}'.", ApplicationFunctions.GetApplicationName()), "DeploymentTools.BuildApplication", System.Diagnostics.EventLogEntryType.Information)
                Return False
            Finally
                ' Failures in cache flushing, collection or the tree refresh are swallowed so they
                ' cannot replace the function's result.
                Try
                    CacheUtils.Flush()
                    GC.Collect()
                    ' Invoke runs RefreshTree on the thread that owns the main form, as Windows
                    ' Forms controls require.
                    MainForm.Instance.Invoke(MainForm.Instance.RefreshTree)
                Catch ex As Exception
                End Try
                ' Sits outside the inner Try, so an exception from this call is not swallowed and
                ' leaves the function.
                ApplicationFunctions.TestForBuildReset()
            End Try
        End Function

#End Region

#Region "Common parts to fileOld and new versions"

        ''' <summary>
        ''' Shared accessor over the _MasterSize field: every caller reads and replaces the same
        ''' Hashtable reference, and the setter stores the given reference without copying it.
        ''' </summary>
        Public Shared Property MasterSize As Hashtable
            Get
                Return _MasterSize
            End Get
            Set(ByVal value As Hashtable)
                _MasterSize = value
            End Set
        End Property

#End Region
    End Class
End Namespace
