' Works out where data-access code templates live and where generated data-access, business-layer
' and controller files go, builds a timestamp header for generated code, and decides table by
' table which generated files to rebuild. GenerateAll is the driver: it reads a saved
' "RegenerateFilesOlderThan" date and the application settings, then for each table compares
' output file write times against the requested threshold and the table definition file. It hands
' each needed file to one DataAccessBuilder that is created only when the first file for that
' table must actually be written. DesignerUI.BuildMenuHandler.StopBuild is polled between steps so
' a cancel ends the run early. The project file is updated only after every table has been
' processed.
Imports GalvaVik.DataAccess2
Imports System.IO
Imports System.Management
Imports System.Data.Common
Imports System.Text
Imports GalvaVik.IMLGenerator
Imports GalvaVik.Designer
Imports BaseClasses.Utils

Namespace Designer

    Friend Class DataAccessGenerator

        ''' <summary>
        ''' Joins the solution directory, the fixed Templates subpath and the Visual Studio version
        ''' reported by ProjectUtils into the folder holding the DataAccess templates. The result
        ''' ends in a backslash, so a template file name can be appended directly.
        ''' </summary>
        Friend Shared Function GetTempalteDir() As String
            Dim projDir As String = GetSolutionDir()
            Return projDir & "Designer\CodeGenerator\Templates\" & ProjectUtils.GetVisualStudioVersion.ToString & "\DataAccess\"
        End Function

        ''' <summary>
        ''' Uses the application's own code extension. The overload below takes the extension from
        ''' the caller. Both resolve through GetTemplateDirForRest.
        ''' </summary>
        Friend Shared Function GetTempalteDirForRestful() As String
            Return GetTemplateDirForRest(ApplicationFunctions.GetApplicationCodeExtension())
        End Function

        Friend Shared Function GetTempalteDirForRestful(ByVal appCodeExtenstion As String) As String
            Return GetTemplateDirForRest(appCodeExtenstion)
        End Function
        ''' <summary>
        ''' Builds the path as solution dir, then Designer\CodeGenerator\Templates\, then the Visual
        ''' Studio version, then Restful\, then the extension and a closing backslash. With
        ''' extension X it ends in "...\Restful\X\".
        ''' </summary>
        Private Shared Function GetTemplateDirForRest(ByVal appCodeExtenstion As String)
            Dim projDir As String = GetSolutionDir()
            Return projDir & "Designer\CodeGenerator\Templates\" & ProjectUtils.GetVisualStudioVersion.ToString & "\Restful\" & appCodeExtenstion & "\"
        End Function
        ''' <summary>
        ''' Returns SharedUtils.GetCodePath with exactly one trailing backslash added when missing.
        ''' Every other path builder here relies on that backslash when it concatenates subfolders.
        ''' </summary>
        Friend Shared Function GetSolutionDir() As String
            Dim projDir As String = SharedUtils.GetCodePath
            If Not projDir.EndsWith("\") Then projDir = projDir & "\"
            Return projDir
        End Function

        ''' <summary>
        ''' Each of these three helpers asks CommonUtils for the folder and appends a backslash
        ''' unconditionally, so callers can add a bare file name.
        ''' </summary>
        Friend Shared Function GetDataAccessDir() As String
            Return CommonUtils.GetDataAccessPath("", "") & "\"
        End Function

        Friend Shared Function GetBusinessLayerDir() As String
            Return CommonUtils.GetBusinessLayerPath("", "") & "\"
        End Function

        Friend Shared Function GetControllersDir() As String
            Return CommonUtils.GetPathForFolders("Controllers", "", "", "") & "\"
        End Function

        'Generates the various comments to be inserted in the beginning of each method
        Friend Shared Function GetTimeStampComment(ByVal codeLang As System.Management.CodeLanguage) As String
            ' The prefix is chosen per language, so every line of the banner is a valid comment in
            ' the generated file's language.
            Dim commentPrefix As String = CodeGenUtils.GetCommentPrefix(codeLang)

            ' The three-line banner (rule, "Generated on" line, rule) fits in about 128 characters
            ' with typical prefixes. StringBuilder grows if it needs more.
            Dim builder As StringBuilder = New StringBuilder(128)
            builder.Append(commentPrefix)
            builder.Append("***************************************************")
            builder.Append(vbCrLf)

            builder.Append(commentPrefix)
            builder.Append("Generated on ")
            ' Uses the current culture's default date-time format, so the text differs between
            ' machines with different regional settings.
            builder.Append(DateTime.Now.ToString)
            builder.Append(vbCrLf)

            builder.Append(commentPrefix)
            builder.Append("***************************************************")
            builder.Append(vbCrLf)

            Return builder.ToString
        End Function

        'Generates the DataAccess layer for all the tables in this project.
        'Returns the number of files generated.
        Friend Shared Function GenerateAll(ByVal tableNames() As String, ByVal regenerateFilesOlderThan As DateTime, ByVal shouldGenerate As Boolean, ByVal messageDelegate As StatusMessageEventHandler, ByVal incrementDelegate As BuildStatusDialog.IncrementCounterDelegate) As Integer

            ' added check to skip stuff if the isx version level has gone down
            Dim restfulEnabled As Boolean = False
            ' A Date.MinValue threshold means nothing is regenerated. It returns 0 before any
            ' table is visited and without updating the project file.
            If (regenerateFilesOlderThan = Date.MinValue) Then Return 0
            ' Date.MaxValue marks a full rebuild and skips the saved-date check. For any other
            ' threshold, a saved date newer than the threshold ends the run with 0 unless RESTful
            ' support is enabled.
            If (regenerateFilesOlderThan <> Date.MaxValue) Then
                Dim savedDate As DateTime = GalvaVik.Designer.AppInfoSettings.Current.GetOptionDate("RegenerateFilesOlderThan", Nothing, Date.MinValue)
                If (savedDate > regenerateFilesOlderThan) Then
                    If BaseClasses.Configuration.ApplicationSettings.Current.RestfulEnabled Then
                        restfulEnabled = True
                    Else
                        Return 0
                    End If

                End If
            End If

            Dim tableName As String = ""
            Dim filesGenerated As Integer = 0
            ' The language is read once and reused for every file name built in the loop.
            Dim codeLang As CodeLanguage = ApplicationFunctions.GetApplicationCodeLanguage
            ' When this option is set, both branches below skip each table with Continue For, so
            ' no data-access file is counted or written.
            Dim generated As Boolean = AppInfoSettings.Current.GetOptionValue("GenerateEntityFramework", Nothing, Cdf.Constants.DeviceSizeEnum.Medium)
            For Each tableName In tableNames

                ' This first cancel check returns without calling ProcessCancelCleanup. The later
                ' checks run the cleanup before returning.
                If DesignerUI.BuildMenuHandler.StopBuild Then
                    Return filesGenerated
                End If

                ' Reset for each table so each table gets at most one builder. It is created
                ' lazily, and only when shouldGenerate is true, so a count-only run never
                ' constructs one.
                Dim dataAccessBuilder As DataAccessBuilder = Nothing

                ' Path of the table's definition file. The per-table checks below use it as the
                ' reference when deciding whether base and generated files are out of date.
                Dim tableDefinitionFilePath As String = CommonUtils.GetDataAccessPath("", TableNamingManager.GetTbfFileName(tableName))

                ' Full rebuild branch: counts the files that will be new, calls Build once for the
                ' whole table, then moves to the next table.
                If regenerateFilesOlderThan = Date.MaxValue Then
                    If DesignerUI.BuildMenuHandler.StopBuild Then
                        DesignerUI.BuildMenuHandler.ProcessCancelCleanup()
                        Return filesGenerated
                    End If

                    If (generated = True) Then
                        Continue For ' if we a generated dataaccess we dont need other files
                    End If
                    ' Each of the three files that does not exist yet adds 1 to the count before
                    ' the build runs.
                    If (restfulEnabled = False) Then
                        Dim tableSafeAccessName As String = NamingPolicy.GetTableSqlAccessClassName(tableName, Nothing, False)
                        Dim tableSafeAccnessFileNamePath As String = GetDataAccessDir() & NamingPolicy.GetTableSqlAccessClassFileName(tableName, codeLang)
                        Dim newRecordName As String = NamingPolicy.GetRecordClassName(tableName)
                        Dim newRecordFileNamePath As String = GetBusinessLayerDir() & NamingPolicy.GetRecordClassFileName(tableName, codeLang)
                        Dim newTableAccessName As String = NamingPolicy.GetTableAccessClassName(tableName)
                        Dim newTableAccessFileName As String = GetBusinessLayerDir() & NamingPolicy.GetTableAccessClassFileName(tableName, codeLang)
                        If Not File.Exists(tableSafeAccnessFileNamePath) Then filesGenerated = filesGenerated + 1
                        If Not File.Exists(newRecordFileNamePath) Then filesGenerated = filesGenerated + 1
                        If Not File.Exists(newTableAccessFileName) Then filesGenerated = filesGenerated + 1

                    End If
                    ' A missing controller file adds 1 more when RESTful support is enabled in the
                    ' application settings.
                    If BaseClasses.Configuration.ApplicationSettings.Current.RestfulEnabled Then
                        Dim controllerName As String = NamingPolicy.GetControllerClassName(tableName)
                        Dim controllerFileNamePath As String = GetControllersDir() & NamingPolicy.GetControllerClassFileName(tableName, codeLang)
                        If Not File.Exists(controllerFileNamePath) Then filesGenerated = filesGenerated + 1
                    End If

                    If dataAccessBuilder Is Nothing Then
                        dataAccessBuilder = New DataAccessBuilder(tableName, messageDelegate, incrementDelegate)
                    End If
                    If shouldGenerate Then
                        dataAccessBuilder.Build()
                    End If
                    ' Adds a fixed 4 per table on top of the missing-file count. Example: with
                    ' RESTful off and none of the three files present, one table adds 3 + 4 = 7.
                    filesGenerated = filesGenerated + 4
                    Continue For
                End If

                If DesignerUI.BuildMenuHandler.StopBuild Then
                    DesignerUI.BuildMenuHandler.ProcessCancelCleanup()
                    Return filesGenerated
                End If

                If (generated = True) Then
                    Continue For
                End If

                ' Incremental branch: from here on, each generated file is decided separately and
                ' adds 1 to the count when due, whether or not shouldGenerate actually writes it.
                Dim tableDefinitionFileName As String = NamingPolicy.GetTableAccessDefinitionClassName(tableName)
                Dim tableDefinitionFilePathName As String = GetDataAccessDir() & NamingPolicy.GetTableAccessDefinitionClassFileName(tableName, codeLang)
                Dim generateTableDefinitionFile = False
                Dim savedDate As DateTime
                Dim embeddedSavedDate As DateTime
                Dim paths As IList

                savedDate = GalvaVik.Designer.AppInfoSettings.Current.GetOptionDate("RegenerateFilesOlderThan", Nothing, Date.MinValue)
                ' Regenerates when the threshold is later than both the file's last write time and
                ' the saved date. Example: if the file was written one day before the threshold
                ' and the saved date is Date.MinValue, the larger of the two is that write time,
                ' the threshold is later, and the file is regenerated.
                generateTableDefinitionFile = regenerateFilesOlderThan > MiscUtils.Max(FileUtils.GetLastWriteTime(tableDefinitionFilePathName, Date.MinValue), savedDate)
                If Not generateTableDefinitionFile Then
                    paths = New ArrayList
                    paths.Add(tableDefinitionFilePath)
                    ' Otherwise the file is still regenerated when CommonRoutines.IsAnyPathOlder
                    ' reports it against the table definition file.
                    generateTableDefinitionFile = CommonRoutines.IsAnyPathOlder(tableDefinitionFilePathName, paths)
                End If
                ' The embedded definition is an XML file named after the table in the data-access
                ' folder. Its own date check does not trigger a write here; it is folded into the
                ' record-base decision further down.
                Dim embeddedDefinitionFilePathName As String = GetDataAccessDir() & tableName & ".xml"
                Dim generateEmbeddedDefinitionFile As Object = False
                embeddedSavedDate = GalvaVik.Designer.AppInfoSettings.Current.GetOptionDate("RegenerateFilesOlderThan", Nothing, Date.MinValue)
                generateEmbeddedDefinitionFile = (regenerateFilesOlderThan > MiscUtils.Max(FileUtils.GetLastWriteTime(embeddedDefinitionFilePathName, Date.MinValue), embeddedSavedDate))


                If generateTableDefinitionFile Then
                    If shouldGenerate Then
                        If dataAccessBuilder Is Nothing Then
                            dataAccessBuilder = New DataAccessBuilder(tableName, messageDelegate, incrementDelegate)
                        End If
                        ' A stale table-access definition is handled by GenerateEmbeddedDefinition
                        ' on the builder.
                        dataAccessBuilder.GenerateEmbeddedDefinition()
                    End If
                    filesGenerated = filesGenerated + 1
                End If

                If DesignerUI.BuildMenuHandler.StopBuild Then
                    DesignerUI.BuildMenuHandler.ProcessCancelCleanup()
                    Return filesGenerated
                End If

                ' The "safe" files (SQL access, table access, record, controller) are decided only
                ' by CommonRoutines.IsAnyPathOlder applied to the file's own path. They have no
                ' threshold comparison.
                Dim tableSqlAccessName As String = NamingPolicy.GetTableSqlAccessClassName(tableName, Nothing, False)
                Dim tableSqlAccessFileName As String = GetDataAccessDir() & NamingPolicy.GetTableSqlAccessClassFileName(tableName, codeLang)
                Dim generateSqlAccessFile As Boolean = False
                paths = New ArrayList()
                paths.Add(tableSqlAccessFileName)
                generateSqlAccessFile = CommonRoutines.IsAnyPathOlder(tableSqlAccessFileName, paths)
                If generateSqlAccessFile Then
                    If shouldGenerate Then
                        If dataAccessBuilder Is Nothing Then
                            dataAccessBuilder = New DataAccessBuilder(tableName, messageDelegate, incrementDelegate)
                        End If
                        dataAccessBuilder.createSqlAccessSafe()
                    End If
                    filesGenerated = filesGenerated + 1
                End If

                If DesignerUI.BuildMenuHandler.StopBuild Then
                    DesignerUI.BuildMenuHandler.ProcessCancelCleanup()
                    Return filesGenerated
                End If

                ' The base SQL-access file uses the same two-step test as the definition file:
                ' threshold against max(write time, saved date), then age relative to the table
                ' definition file.
                Dim tableSqlAccessBaseName As String = NamingPolicy.GetTableSqlAccessBaseClassName(tableName)
                Dim tableSqlAccessBaseFileName As String = GetDataAccessDir() & NamingPolicy.GetTableSqlAccessBaseClassFileName(tableName, codeLang)
                Dim generateSqlAccessBaseFile As Boolean = False
                generateSqlAccessBaseFile = regenerateFilesOlderThan > MiscUtils.Max(FileUtils.GetLastWriteTime(tableSqlAccessBaseFileName, Date.MinValue), savedDate)
                If Not generateSqlAccessBaseFile Then
                    paths = New ArrayList()
                    paths.Add(tableDefinitionFilePath)
                    generateSqlAccessBaseFile = CommonRoutines.IsAnyPathOlder(tableSqlAccessBaseFileName, paths)
                End If
                If generateSqlAccessBaseFile Then
                    If shouldGenerate Then
                        If dataAccessBuilder Is Nothing Then
                            dataAccessBuilder = New DataAccessBuilder(tableName, messageDelegate, incrementDelegate)
                        End If
                        dataAccessBuilder.createSqlAccessGen()
                    End If
                    filesGenerated = filesGenerated + 1
                End If

                Dim tableAccessName As String = NamingPolicy.GetTableAccessClassName(tableName)
                Dim tableAccessFileName As String = GetBusinessLayerDir() & NamingPolicy.GetTableAccessClassFileName(tableName, codeLang)
                Dim generateTableAccessFile As Boolean = False
                paths = New ArrayList()
                paths.Add(tableAccessFileName)
                generateTableAccessFile = CommonRoutines.IsAnyPathOlder(tableAccessFileName, paths)
                If generateTableAccessFile Then
                    If shouldGenerate Then
                        If dataAccessBuilder Is Nothing Then
                            dataAccessBuilder = New DataAccessBuilder(tableName, messageDelegate, incrementDelegate)
                        End If
                        dataAccessBuilder.createTableSafe()
                    End If
                    filesGenerated = filesGenerated + 1
                End If

                If DesignerUI.BuildMenuHandler.StopBuild Then
                    DesignerUI.BuildMenuHandler.ProcessCancelCleanup()
                    Return filesGenerated
                End If

                Dim tableAccessBaseName As String = NamingPolicy.GetTableAccessBaseClassName(tableName)
                Dim tableAccessBaseFileName As String = GetBusinessLayerDir() & NamingPolicy.GetTableAccessBaseClassFileName(tableName, codeLang)
                Dim generateTableAccessBaseFile As Boolean = False
                ' The same two-step test as the SQL-access base, applied to the business-layer
                ' base class.
                generateTableAccessBaseFile = regenerateFilesOlderThan > MiscUtils.Max(FileUtils.GetLastWriteTime(tableAccessBaseFileName, Date.MinValue), savedDate)
                If Not generateTableAccessBaseFile Then
                    paths = New ArrayList()
                    paths.Add(tableDefinitionFilePath)
                    generateTableAccessBaseFile = CommonRoutines.IsAnyPathOlder(tableAccessBaseFileName, paths)
                End If
                If generateTableAccessBaseFile Then
                    If shouldGenerate Then
                        If dataAccessBuilder Is Nothing Then
                            dataAccessBuilder = New DataAccessBuilder(tableName, messageDelegate, incrementDelegate)
                        End If
                        dataAccessBuilder.createTableGen()
                    End If
                    filesGenerated = filesGenerated + 1
                End If

                Dim recordName As String = NamingPolicy.GetRecordClassName(tableName)
                Dim recordFileNamePath As String = GetBusinessLayerDir() & NamingPolicy.GetRecordClassFileName(tableName, codeLang)
                Dim generateRecFile As Boolean = False
                paths = New ArrayList()
                paths.Add(recordFileNamePath)
                generateRecFile = CommonRoutines.IsAnyPathOlder(recordFileNamePath, paths)
                If generateRecFile Then
                    If shouldGenerate Then
                        If dataAccessBuilder Is Nothing Then
                            dataAccessBuilder = New DataAccessBuilder(tableName, messageDelegate, incrementDelegate)
                        End If
                        dataAccessBuilder.createRecordSafe()
                    End If
                    filesGenerated = filesGenerated + 1
                End If

                Dim recordBaseName As String = NamingPolicy.GetRecordBaseClassName(tableName)
                Dim recordBaseFileNamePath As String = GetBusinessLayerDir() & NamingPolicy.GetRecordBaseClassFileName(tableName, codeLang)
                Dim generateRecordBaseFile As Boolean = False
                ' Unlike the other base files, this compares the threshold with the write time
                ' alone, without the saved date. The table definition fallback below still
                ' applies.
                generateRecordBaseFile = regenerateFilesOlderThan > FileUtils.GetLastWriteTime(recordBaseFileNamePath, Date.MinValue)
                If Not generateRecordBaseFile Then
                    paths = New ArrayList()
                    paths.Add(tableDefinitionFilePath)
                    generateRecordBaseFile = CommonRoutines.IsAnyPathOlder(recordBaseFileNamePath, paths)
                End If
                ' createRecordGen also runs when the embedded XML definition is due, so a stale
                ' XML file alone triggers a record-base rebuild and adds 1 to the count.
                If generateRecordBaseFile Or generateEmbeddedDefinitionFile Then
                    If shouldGenerate Then
                        If dataAccessBuilder Is Nothing Then
                            dataAccessBuilder = New DataAccessBuilder(tableName, messageDelegate, incrementDelegate)
                        End If
                        dataAccessBuilder.createRecordGen()
                    End If
                    filesGenerated = filesGenerated + 1
                End If
                ' Controllers are considered only when RESTful support is enabled in the
                ' application settings at this point, regardless of the local restfulEnabled flag.
                If BaseClasses.Configuration.ApplicationSettings.Current.RestfulEnabled Then

                    Dim controllerName As String = NamingPolicy.GetControllerClassName(tableName)
                    Dim controllerFileNamePath As String = GetControllersDir() & NamingPolicy.GetControllerClassFileName(tableName, codeLang)
                    Dim generateControllerFile As Boolean = False
                    paths = New ArrayList()
                    paths.Add(controllerFileNamePath)
                    generateControllerFile = CommonRoutines.IsAnyPathOlder(controllerFileNamePath, paths)
                    If generateControllerFile Then
                        If shouldGenerate Then
                            If dataAccessBuilder Is Nothing Then
                                dataAccessBuilder = New DataAccessBuilder(tableName, messageDelegate, incrementDelegate)
                            End If
                            dataAccessBuilder.CreateControllerSafe()
                        End If
                        filesGenerated = filesGenerated + 1
                    End If

                    Dim controllerBaseName As String = NamingPolicy.GetControllerBaseClassName(tableName)
                    Dim controllerBaseFileNamePath As String = GetControllersDir() & NamingPolicy.GetControllerBaseClassFileName(tableName, codeLang)
                    Dim generateControllerBaseFile As Boolean = False
                    ' The controller base compares the threshold with the write time alone, like
                    ' the record base, then falls back to the table definition check.
                    generateControllerBaseFile = regenerateFilesOlderThan > FileUtils.GetLastWriteTime(controllerBaseFileNamePath, Date.MinValue)
                    If Not generateControllerBaseFile Then
                        paths = New ArrayList()
                        paths.Add(tableDefinitionFilePath)
                        generateControllerBaseFile = CommonRoutines.IsAnyPathOlder(controllerBaseFileNamePath, paths)
                    End If
                    If generateControllerBaseFile Then
                        If shouldGenerate Then
                            If dataAccessBuilder Is Nothing Then
                                dataAccessBuilder = New DataAccessBuilder(tableName, messageDelegate, incrementDelegate)
                            End If
                            dataAccessBuilder.CreateControllerGen()
                        End If
                        filesGenerated = filesGenerated + 1
                    End If
                End If

            Next
            ' Reached only when the loop finishes. Every cancel path above returns before this, so
            ' a cancelled run leaves the project file unchanged.
            DeploymentTools.UpdateProjectFile(False)
            Return filesGenerated


        End Function


    End Class
End Namespace
