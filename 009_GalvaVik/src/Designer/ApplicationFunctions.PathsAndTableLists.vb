' Converts between a page's code-behind file path and its companion ".Controls" class file path,
' and builds filtered lists of the table definition XML files kept in the application's data
' access folder. The path functions take the file extensions from the application's code language,
' and they add or remove an "\App_Code" folder only for a web application project that is not on
' framework 1.1. The virtual, deployable, stored procedure and linked table lists all start from
' GetTableDefinitionsFromFileSystem, which returns the cached set or reads every XML definition in
' that folder. They then narrow the set by in-use flag, by the "TO_BE_UNLINKED" status, by virtual
' type, by connection, or by stored procedure permission. Stored procedure decisions need an
' application option, a license feature and a per-connection check, all reached through the
' ShouldGenerateStoredProcedures delegate.
Imports System
Imports System.Collections.Generic
Imports System.Data.OleDb
Imports System.IO

Imports GalvaVik.Controls
Imports GalvaVik.Designer
Imports GalvaVik.Designer.UIControls
Imports GalvaVik.Metadata
Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.Designer.SchemaManagement.Common
Imports GalvaVik.Designer.DataGenerators

Imports GalvaVik.DesignerUI
Imports GalvaVik.DesignerUI.Dialogs
Imports GalvaVik.DesignerUI.Main

Imports BaseClasses.Data
Imports XmlTableDefinition = GalvaVik.Designer.SchemaManagement.XmlTableDefinition
Imports Khendys.Controls
Imports ZensaVex.CSharpUtilities

Namespace Designer
    Partial Friend Class ApplicationFunctions

        ''' <summary>
        ''' Reverses GetClassFilePath. For a VB web application,
        ''' "C:\App\App_Code\Orders\Edit.Controls.vb" loses "\App_Code" to give
        ''' "C:\App\Orders\Edit.Controls.vb". It then loses ".Controls.vb" to give
        ''' "C:\App\Orders\Edit", and gets ".aspx.vb" appended. The result is "" when the path has
        ''' no App_Code segment or no ".Controls" extension.
        ''' </summary>
        Friend Shared Function GetCodeBehindPathFromClassPath(ByVal classPath As String) As String
            If (IsNothing(classPath) OrElse classPath = "") Then
                Return ""
            End If
            Dim appCodeFolder As String
            Dim startIndex As Integer
            Dim projectDir As String
            Dim nAppType As SharedUtils.ApplicationProjectType
            ' The application type is read for the Large device size, so a per-device setting for
            ' other sizes does not affect path mapping.
            Dim appType As String = AppInfoSettings.Current.GetOptionString("ApplicationType", Nothing, "", Cdf.Constants.DeviceSizeEnum.Large)

            nAppType = SharedUtils.GetAppTypeNum(appType)
            projectDir = SharedUtils.GetApplicationDirectory()
            ' Only a web application project on a framework other than 1.1 keeps generated classes
            ' under App_Code. Every other project keeps them beside the pages.
            If (nAppType = SharedUtils.ApplicationProjectType.WebApplicationForDotNet AndAlso Not ApplicationFunctions.IsFrameWork11()) Then
                appCodeFolder = "\App_Code"
            Else
                appCodeFolder = ""
            End If
            Dim codeBehind As String = ""
            ' Both sides are upper-cased, so the App_Code match ignores case. When appCodeFolder
            ' is empty, IndexOf returns 0 and the Remove below deletes nothing, so the path passes
            ' through unchanged.
            startIndex = BaseClasses.Utils.StringUtils.InvariantUCase(classPath).IndexOf(BaseClasses.Utils.StringUtils.InvariantUCase(appCodeFolder), StringComparison.InvariantCulture)
            If (startIndex >= 0) Then
                codeBehind = classPath.Remove(startIndex, BaseClasses.Utils.StringUtils.InvariantUCase(appCodeFolder).Length)
                Dim ext As String
                Dim controlsExt As String = ""
                ext = ""
                Select Case GetApplicationCodeLanguage()
                    Case Management.CodeLanguage.CSharp
                        ext = ".aspx.cs"
                        controlsExt = ".Controls.cs"
                    Case Management.CodeLanguage.VB
                        ext = ".aspx.vb"
                        controlsExt = ".Controls.vb"
                End Select
                ' This search is case-sensitive and finds the first occurrence of the controls
                ' extension. If the code language matches neither case, controlsExt stays empty,
                ' the index is 0, and the path comes back without a page extension.
                Dim controlsIndex As Integer = codeBehind.IndexOf(controlsExt, StringComparison.InvariantCulture)
                If (controlsIndex >= 0) Then
                    codeBehind = codeBehind.Remove(controlsIndex, controlsExt.Length)
                    codeBehind = codeBehind & ext
                Else
                    'no controls file in the page.  don't do anything.  the controls file is not always necessary
                    codeBehind = ""
                End If
            Else
                codeBehind = ""
            End If
            Return codeBehind
        End Function

        ''' <summary>
        ''' GetTableDefinitionsFromFileSystem and GetTableData fall back to the same CommonUtils
        ''' call when the Source AppInfo.xml is absent.
        ''' </summary>
        Friend Shared Function GetDataAccessPath() As String
            Return CommonUtils.GetDataAccessPath("", "")
        End Function

        Friend Shared Function GetBussinessLayerPath() As String
            Return CommonUtils.GetBusinessLayerPath("", "")
        End Function

        Friend Shared Function GetControllersPath() As String
            Return CommonUtils.GetPathForFolders("Controllers", "", "", "")
        End Function

        ''' <summary>
        ''' Maps a code-behind path to its class file, then maps it back. It reads the component's
        ''' XML definition to decide between a page (.aspx) and a user control (.ascx). For example,
        ''' "C:\App\Orders\Edit.aspx.vb" becomes "C:\App\App_Code\Orders\Edit.Controls.vb", then
        ''' "C:\App\Orders\Edit.aspx.vb". That path becomes "Edit.ascx.vb" if
        ''' "C:\App\Orders\Edit.xml" has a Type other than "Page".
        ''' </summary>
        Friend Shared Function GetPageClassFilePath(ByVal codeBehindFilePath As String) As String
            If (IsNothing(codeBehindFilePath) OrElse codeBehindFilePath = "") Then
                Return ""
            End If
            Dim classPath As String
            Dim cbClassPath As String
            Dim tmpPath As String
            Dim cbdef As Cdf.ComponentDefinition
            Dim cbext As String = ""
            Dim classext As String = ""
            tmpPath = ""

            classPath = ApplicationFunctions.GetClassFilePath(codeBehindFilePath)
            If classPath = "" Then
                Return ""
            End If
            tmpPath = classPath


            Select Case ApplicationFunctions.GetApplicationCodeLanguage()
                Case Management.CodeLanguage.CSharp
                    cbext = ".Controls.cs"
                    classext = ".aspx.cs"
                Case Management.CodeLanguage.VB
                    cbext = ".Controls.vb"
                    classext = ".aspx.vb"
            End Select
            tmpPath = BaseClasses.Utils.StringUtils.InvariantReplace(tmpPath, cbext, classext)
            ' "\App_Code" is removed here whatever the application type, unlike
            ' GetCodeBehindPathFromClassPath, which removes it only for web application projects.
            tmpPath = BaseClasses.Utils.StringUtils.InvariantReplace(tmpPath, "\App_Code", "")

            ' The component definition sits next to the page, with the code-behind extension
            ' swapped for ".xml". Either language's extension is replaced, so the result does not
            ' depend on which replacement above applied.
            cbClassPath = BaseClasses.Utils.StringUtils.InvariantReplace(BaseClasses.Utils.StringUtils.InvariantReplace(tmpPath, ".aspx.cs", ".xml"), ".aspx.vb", ".xml")
            ' The variable is reused to hold the string returned by CacheUtils.GetFile, and
            ' FromStrXml then parses that string as XML.
            cbClassPath = CacheUtils.GetFile(cbClassPath)
            cbdef = New Cdf.ComponentDefinition()
            cbdef.FromStrXml(cbClassPath)

            Dim type As String = cbdef.GetSelfAttribute("Type", Nothing)
            ' Any Type value other than "Page" turns the ".aspx" part of the path into ".ascx".
            If type <> "Page" Then
                tmpPath = BaseClasses.Utils.StringUtils.InvariantReplace(tmpPath, ".aspx", ".ascx")
            End If
            Return tmpPath
        End Function

        ''' <summary>
        ''' Returns a path that already ends in ".Controls.cs" or ".Controls.vb" (in any case)
        ''' unchanged. Otherwise it inserts the App_Code folder right after the project directory
        ''' and swaps the page, control or master extension for the ".Controls" one. The path must
        ''' begin with the application directory, because the insert position is that directory's
        ''' length.
        ''' </summary>
        Friend Shared Function GetClassFilePath(ByVal codeBehindFilePath As String) As String
            If (IsNothing(codeBehindFilePath) OrElse codeBehindFilePath = "") Then
                Return ""
            End If

            If BaseClasses.Utils.StringUtils.InvariantUCase(codeBehindFilePath).EndsWith(BaseClasses.Utils.StringUtils.InvariantUCase(".Controls.cs")) _
            OrElse BaseClasses.Utils.StringUtils.InvariantUCase(codeBehindFilePath).EndsWith(BaseClasses.Utils.StringUtils.InvariantUCase(".Controls.vb")) Then
                Return codeBehindFilePath
            End If

            Dim appCodeFolder As String
            Dim projectDir As String
            Dim nAppType As SharedUtils.ApplicationProjectType
            Dim appType As String = AppInfoSettings.Current.GetOptionString("ApplicationType", Nothing, "", Cdf.Constants.DeviceSizeEnum.Large)

            nAppType = SharedUtils.GetAppTypeNum(appType)

            projectDir = SharedUtils.GetApplicationDirectory()
            If (nAppType = SharedUtils.ApplicationProjectType.WebApplicationForDotNet AndAlso Not ApplicationFunctions.IsFrameWork11()) Then
                appCodeFolder = "\App_Code"
            Else
                appCodeFolder = ""
            End If

            ' With projectDir "C:\App", inserting at index 6 turns "C:\App\Orders\Edit.aspx.vb"
            ' into "C:\App\App_Code\Orders\Edit.aspx.vb".
            Dim classPath As String = codeBehindFilePath.Insert(projectDir.Length, appCodeFolder)
            Dim pageName As String
            Dim classext As String
            Dim aspxExt As String
            Dim ascxExt As String
            Dim masterExt As String
            Dim appName As String
            Dim tmpPath As String = BaseClasses.Utils.StringUtils.InvariantUCase(classPath)
            aspxExt = ""
            ascxExt = ""
            masterExt = ""
            appName = ""
            classext = ""
            ' For "Edit.aspx.vb" this gives "Edit.aspx", so appName becomes "Edit.aspx.vb". That
            ' name is already gone by the final replacement, which therefore only affects plain
            ' files such as "Global.vb".
            pageName = System.IO.Path.GetFileNameWithoutExtension(codeBehindFilePath)
            Select Case ApplicationFunctions.GetApplicationCodeLanguage()
                Case Management.CodeLanguage.CSharp
                    aspxExt = ".aspx.cs"
                    ascxExt = ".ascx.cs"
                    masterExt = ".master.cs"
                    appName = pageName + ".cs"
                    classext = ".Controls.cs"
                Case Management.CodeLanguage.VB
                    aspxExt = ".aspx.vb"
                    ascxExt = ".ascx.vb"
                    masterExt = ".master.vb"
                    appName = pageName + ".vb"
                    classext = ".Controls.vb"
            End Select
            ' The replacements run in this order: page, user control, master page, then the bare
            ' "<name>.vb" file. "Edit.aspx.vb" becomes "Edit.Controls.vb", and "Global.vb" becomes
            ' "Global.Controls.vb".
            classPath = BaseClasses.Utils.StringUtils.InvariantReplace(BaseClasses.Utils.StringUtils.InvariantReplace(BaseClasses.Utils.StringUtils.InvariantReplace(BaseClasses.Utils.StringUtils.InvariantReplace(classPath, aspxExt, classext), ascxExt, classext), masterExt, classext), appName, pageName + classext)

            Return classPath
        End Function

        ''' <summary>
        ''' Returns True when generation is enabled and at least one configured connection passes
        ''' ShouldGenerateStoreProcedures with this class's delegate. The scan stops at the first
        ''' connection that passes and skips Nothing entries.
        ''' </summary>
        Friend Shared Function CanApplicationHaveStoredProcedures() As Boolean
            Dim canHaveSP As Boolean = False
            If ApplicationFunctions.IsStoredProcedureGenerationEnabled() Then
                Dim i As Integer
                Dim connections As DatabaseConnectionList = New DatabaseConnectionList()
                Dim connectionList As ArrayList = connections.GetArrayList()
                i = 0
                Dim found As Boolean = False
                While i <= connectionList.Count - 1 And Not found
                    Dim con As BaseClasses.Configuration.DatabaseConnection = CType(connectionList(i), BaseClasses.Configuration.DatabaseConnection)
                    If Not IsNothing(con) Then
                        If con.ShouldGenerateStoreProcedures(ApplicationFunctions.ShouldGenerateStoredProcedures) Then
                            canHaveSP = True
                            found = True
                        End If
                    End If
                    i = i + 1
                End While
            Else
                canHaveSP = False
            End If
            Return canHaveSP
        End Function

        ''' <summary>
        ''' Both the GenerateStoredProcedures application option (Large device size) and the
        ''' StoredProcedure license feature must be on. If either is off, no table or connection
        ''' gets stored procedures.
        ''' </summary>
        Friend Shared Function IsStoredProcedureGenerationEnabled() As Boolean
            Dim bIsOptionEnabled As Boolean = CType(AppInfoSettings.Current.GetOptionValue("GenerateStoredProcedures", Nothing, Cdf.Constants.DeviceSizeEnum.Large), Boolean)
            Dim canHaveSp As Boolean = LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.StoredProcedure)
            Return (bIsOptionEnabled And canHaveSp)
        End Function

        ''' <summary>
        ''' Creates the delegate on first access and stores it in the shared field. Later calls
        ''' return that stored delegate, so every connection check uses the same callback.
        ''' </summary>
        Friend Shared ReadOnly Property ShouldGenerateStoredProcedures() As BaseClasses.Configuration.DatabaseConnection.ShouldGenerateStoreProceduresDelegate
            Get
                If IsNothing(_ShouldGenerateStoredProceduresMethod) Then
                    _ShouldGenerateStoredProceduresMethod = AddressOf ShouldGenerateStoredProceduresMethod
                End If
                Return _ShouldGenerateStoredProceduresMethod
            End Get
        End Property

        ''' <summary>
        ''' Callback for DatabaseConnection.ShouldGenerateStoreProcedures. It rechecks the option
        ''' and license, then accepts only MS_SQL_SERVER connections. It also needs the database to
        ''' be writable and to allow stored procedures to be created. Every other server type
        ''' returns False.
        ''' </summary>
        Private Shared Function ShouldGenerateStoredProceduresMethod(ByVal con As BaseClasses.Configuration.DatabaseConnection) As Boolean

            Dim bIsOptionEnabled As Boolean = IsStoredProcedureGenerationEnabled()
            Dim bAbleToGenerate As Boolean = False
            If bIsOptionEnabled Then
                Select Case con.TypeOfServer
                    Case BaseClasses.Configuration.DatabaseConnection.ServerType.MS_SQL_SERVER,
                         BaseClasses.Configuration.DatabaseConnection.ServerType.MS_SQL_SERVER,
                         BaseClasses.Configuration.DatabaseConnection.ServerType.MS_SQL_SERVER
                        ' The read-only check runs first, so the stored procedure permission
                        ' lookup happens only for writable databases.
                        If Not SchemaLookup.IsReadOnlyDatabase(con) Then
                            If (SchemaLookup.CanCreateStoredProcedures(con)) Then
                                bAbleToGenerate = True
                            End If
                        End If
                    Case Else
                        'Don't generate for all other databases
                End Select
            End If
            If Not bIsOptionEnabled OrElse Not bAbleToGenerate Then
                Return False
            End If
            Return True
        End Function

        ''' <summary>
        ''' An empty or Nothing table name counts as editable. A view or virtual table does not, and
        ''' neither does a table whose currently linked definition has no primary key column. For
        ''' example, a plain table "Orders" keyed on OrderID returns True, while a view returns
        ''' False whatever its keys.
        ''' </summary>
        Friend Shared Function CurrentTableIsEditable(ByVal currentTableName As String) As Boolean
            If (currentTableName Is Nothing) Or (currentTableName = "") Then
                Return True
            End If
            ' GetTableData returns Nothing when the table has no definition file, and the view and
            ' virtual check is then skipped.
            Dim tableData As XmlTableDefinition = GetTableData(currentTableName, False)
            If tableData IsNot Nothing AndAlso (tableData.Type.ToString() = "VIRTUAL" Or tableData.Type.ToString() = "VIEW") Then
                Return False
            End If
            ' The primary key test uses the schema manager's linked definition rather than the
            ' file read above, so it applies even when no definition file exists.
            Dim linkedDef As XmlTableDefinition = Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(currentTableName)
            If linkedDef.GetPrimaryColumns().Count = 0 Then
                Return False
            End If
            Return True
        End Function

        ''' <summary>
        ''' This function scans a folder, finds the css and assumes the last changed one (or the first
        ''' if the file timestamps are identical) is the default theme
        ''' </summary>
        Friend Shared Function InferThemeFromStyleSheets(ByVal appStylePath As String) As String
            ' Holds the ".css" file with the latest LastWriteTime seen so far. When times are
            ' equal, the file met first stays, because only a strictly later time replaces it. The
            ' EndsWith test is case-sensitive, so ".CSS" files are not considered.
            Dim oLeastRecentFile As FileInfo = Nothing
            Dim oDirInfo As DirectoryInfo = New DirectoryInfo(appStylePath)
            oLeastRecentFile = Nothing
            For Each oFile As FileInfo In oDirInfo.GetFiles
                If oFile.Name.EndsWith(".css") Then
                    If oLeastRecentFile Is Nothing Then
                        oLeastRecentFile = oFile
                    ElseIf oFile.LastWriteTime > oLeastRecentFile.LastWriteTime Then
                        oLeastRecentFile = oFile
                    End If
                End If
            Next
            ' A folder with no matching style sheet gives the default theme name.
            If oLeastRecentFile Is Nothing Then
                Return SharedUtils.GetDefaultThemeName()
            End If
            ' Expects names of the form Style<theme>.css: the first five characters are skipped
            ' and the text up to the first dot is kept. For "StyleBlue.css", startPos 5 and endPos
            ' 9 give "Blue".
            Dim startPos As Integer = "Style".Length
            Dim endPos As Integer = oLeastRecentFile.Name.IndexOf(".", StringComparison.InvariantCulture)
            Dim theme As String = oLeastRecentFile.Name.Substring(startPos, endPos - startPos)
            Return theme
        End Function


        ''' <summary>
        ''' Gets the set of table definitions from the file system instead of doing an expensive
        ''' generic network CacheMgr call.
        ''' </summary>
        Friend Shared Function GetTableDefinitionsFromFileSystem(Optional ByVal useCached As Boolean = True) As Dictionary(Of String, XmlTableDefinition)
            ' When table definition caching is enabled and useCached is True, the cached
            ' dictionary is returned and the folder is not scanned.
            If (CacheUtils.EnabledTableDefCaching And useCached) Then
                Return CacheUtils.CachedTableDefinitions
            End If

            Dim dtDefinitions As New Dictionary(Of String, XmlTableDefinition)
            'By Param Name it is a App_Code path.  If not path is given, it is a App_Data path
            Dim appInfoPath As String = SharedUtils.GetApplicationPath("Source", "AppInfo.xml", "")
            Dim dataAccessPath As String
            ' If AppInfo.xml exists under Source, definitions are read from Source\DataAccess.
            ' Otherwise the CommonUtils data access path is used, the same rule GetTableData
            ' follows.
            If File.Exists(appInfoPath) Then
                dataAccessPath = SharedUtils.GetApplicationPath("Source", "DataAccess", "")
            Else
                dataAccessPath = CommonUtils.GetDataAccessPath("", "")
            End If
            ' A blank path, a missing folder and a folder with no usable definitions all return
            ' Nothing, never an empty dictionary. Callers must check for Nothing.
            If dataAccessPath Is Nothing OrElse dataAccessPath.Trim = "" Then
                Return Nothing
            End If
            Dim dinfo As DirectoryInfo = New DirectoryInfo(dataAccessPath)
            Dim folderName As String = dinfo.Name
            Dim invalidFileList As List(Of String) = New List(Of String)
            If (dinfo.Exists) Then
                ' Only XML files directly in the folder are read. Subfolders are not searched.
                Dim files() As FileInfo = dinfo.GetFiles("*.xml")

                ' One connection list is built and shared by every definition loaded in this pass.
                Dim dbList As DatabaseConnectionList = New DatabaseConnectionList()
                For Each curFile As FileInfo In files
                    Dim tableName As String = curFile.Name.ToLower(System.Globalization.CultureInfo.InvariantCulture).Replace(".xml", "")
                    Dim tdef As XmlTableDefinition = New XmlTableDefinition(curFile, dbList)
                    Dim warningMessage As String = ""
                    If tdef Is Nothing Then Continue For

                    Dim connectionName As String = ""
                    Dim loadedTableName As String = ""
                    ' A ConnectionName that throws is treated as empty, so the file is reported as
                    ' invalid and not added.
                    Try
                        connectionName = tdef.ConnectionName
                    Catch e As Exception
                        'Proceed if connection name isn't actually loaded from file system
                    End Try
                    If (connectionName = "") Then
                        warningMessage = curFile.FullName & " is invalid.  Please delete this file from Windows Explorer."
                        If (Not invalidFileList.Contains(warningMessage)) Then
                            invalidFileList.Add(warningMessage)
                        End If
                    Else
                        ' If TableName cannot be read, the message depends on whether the
                        ' connection is still known. A missing connection produces a web.config
                        ' warning; otherwise the file itself is reported as invalid. Either way
                        ' the file is skipped, and the Contains check means many files sharing one
                        ' missing connection produce a single warning.
                        Try
                            loadedTableName = tdef.TableName
                        Catch ex As Exception
                            If (Not TableNamingManager.ConnectionNameExist(connectionName)) Then
                                warningMessage = "Connection name, " & connectionName & " is missing in web.config.  Please restore the connection string back."
                                If (Not invalidFileList.Contains(warningMessage)) Then
                                    invalidFileList.Add(warningMessage)
                                End If
                                Continue For
                            Else
                                warningMessage = curFile.FullName & " is invalid.  Please delete this file from Windows Explorer."
                                If (Not invalidFileList.Contains(warningMessage)) Then
                                    invalidFileList.Add(warningMessage)
                                End If
                                Continue For
                            End If
                        End Try
                        Try
                            ' Entries are keyed by file name, extension included. A failure at
                            ' this stage is shown at once as an internal error, unlike the
                            ' warnings, which are collected and shown together below.
                            If tdef.ConnectionName <> "" AndAlso tdef.TableName <> "" _
                            Then
                                dtDefinitions.Add(curFile.Name, tdef)
                            End If
                        Catch ex As Exception
                            'File is either system generated SCHEMA_MIGRATIONS table, or a corrupted one.
                            StatusMessage.Show(StatusMessage.MessageLevel.InternalError, "Could not read " & curFile.FullName & ".  This file may be corrupted." &
                                               "  Please restore this file from a backup copy or delete the file and re-link the database table to create a new file.",
                                               StatusMessage.MessagePriority.High, False)
                        End Try
                    End If
                Next

                ' All warnings are sent in one call through BeginInvoke, which queues the main
                ' form's AddStatusMessage on its UI thread without waiting. This lets the scan run
                ' off that thread.
                Dim statusMessageList As List(Of StatusMessageEventArgs) = New List(Of StatusMessageEventArgs)
                For Each warningMessage As String In invalidFileList
                    Dim sm As StatusMessageEventArgs = New StatusMessageEventArgs(warningMessage & vbCrLf, _
                                                                                    StatusMessage.MessageLevel.Warning, _
                                                                                    StatusMessage.MessagePriority.High)
                    statusMessageList.Add(sm)
                Next
                If (statusMessageList.Count > 0) Then
                    MainForm.Instance.BeginInvoke(MainForm.Instance.AddStatusMessage, New Object() {statusMessageList.ToArray})
                End If
                If (dtDefinitions.Count > 0) Then
                    Return dtDefinitions
                End If
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Keeps only the definitions flagged InUse. It returns Nothing when
        ''' GetTableDefinitionsFromFileSystem does, and an empty list when none are in use.
        ''' </summary>
        Friend Shared Function GetInUsedTableDefinitionsFromFileSystem(Optional ByVal useCached As Boolean = True) As List(Of XmlTableDefinition)
            Dim dtDefinitions As Dictionary(Of String, XmlTableDefinition) = ApplicationFunctions.GetTableDefinitionsFromFileSystem(useCached)
            If (dtDefinitions Is Nothing) Then
                Return Nothing
            End If
            Dim defInUse As List(Of XmlTableDefinition) = New List(Of XmlTableDefinition)

            For Each kvp As KeyValuePair(Of String, XmlTableDefinition) In dtDefinitions
                If (kvp.Value.InUse) Then
                    defInUse.Add(kvp.Value)
                End If
            Next
            Return defInUse
        End Function

        ''' <summary>
        ''' Loads one table's definition straight from its file, bypassing the cache, and without a
        ''' connection list. The file name comes from TableNamingManager.GetTbfFileName. It returns
        ''' Nothing when the file does not exist, which CurrentTableIsEditable relies on.
        ''' </summary>
        Friend Shared Function GetTableData(ByVal tablename As String, ByVal mutable As Boolean) As XmlTableDefinition
            'By Param Name it is a App_Code path.  If not path is given, it is a App_Data path
            Dim appInfoPath As String = SharedUtils.GetApplicationPath("Source", "AppInfo.xml", "")
            Dim dataAccessPath As String
            If File.Exists(appInfoPath) Then
                dataAccessPath = SharedUtils.GetApplicationPath("Source", "DataAccess", "")
            Else
                dataAccessPath = CommonUtils.GetDataAccessPath("", "")
            End If
            Dim dinfo As DirectoryInfo = New DirectoryInfo(dataAccessPath)
            Dim folderName As String = dinfo.Name
            Dim tbfFile As String = System.IO.Path.Combine(dataAccessPath, TableNamingManager.GetTbfFileName(tablename))

            If File.Exists(tbfFile) Then
                Dim tdef As XmlTableDefinition = New XmlTableDefinition(New FileInfo(tbfFile), Nothing)
                Return tdef
            End If
            Return Nothing
        End Function


        ''' <summary>
        ''' Retrieves the baseclass table definition for the tablename on a given connection
        ''' </summary>
        ''' <param name="tableName">tableName of the table</param>
        ''' <param name="con">connection of the table </param>
        ''' <returns>base class tabledefinition</returns>
        Friend Shared Function GetBaseClassTableDefinition(ByVal tableName As String, ByVal con As BaseClasses.Configuration.DatabaseConnection) As TableDefinition
            ' A table linked on the connection is loaded by name. An unlinked table has its
            ' definition built from the schema, serialized with the short name "TempName", and
            ' turned into a TableDefinition. An empty name, a Nothing connection or any exception
            ' along the way gives Nothing.
            Dim btd As TableDefinition = Nothing
            Try
                If tableName <> "" AndAlso Not IsNothing(con) Then
                    Dim tLoader As TableDefinitionLoader = New TableDefinitionLoader()
                    If IsTableLinked(tableName, con) Then
                        btd = tLoader.GetTableDefinition(tableName)
                    Else
                        Dim xmlstring As String
                        Dim activeDef As Definition = ApplicationFunctions.GetTableDefinitionForNonLinkedTable(tableName, con, False).aw
                        activeDef.SetAppShortName("TempName")
                        xmlstring = activeDef.GetXml()
                        btd = tLoader.CreateTableDefinitionForUnlinkedTable(xmlstring, False, True)
                    End If
                End If
            Catch ex As Exception

            End Try
            Return btd
        End Function

        ''' <summary>
        ''' Retrieves the codeName of the column on a given connection
        ''' </summary>
        ''' <param name="tableDef">table definition</param>
        ''' <param name = "columnName">column name</param>
        ''' <returns>codeName of the column as string</returns>
        Friend Shared Function GetColumnCodeName(ByVal tableDef As TableDefinition, ByVal columnName As String) As String
            ' The column is matched by any of its names, and its code identifier comes from
            ' NamingPolicy. A Nothing definition gives "".
            If Not IsNothing(tableDef) Then
                Dim appCodeId As BaseColumn = tableDef.ColumnList.GetByAnyName(columnName)
                Return NamingPolicy.GetColumnIdentifier(appCodeId)
            End If
            Return ""
        End Function


        ''' <summary>
        ''' Retrieves the codeName of the column on a given connection
        ''' </summary>
        ''' <param name="tableName">name of the table</param>
        ''' <param name = "columnName">column name</param>
        ''' <param name="con">connection of the table </param>
        ''' <returns>codeName of the column as string</returns>
        Friend Shared Function GetColumnCodeName(ByVal tableName As String, ByVal columnName As String, ByVal con As BaseClasses.Configuration.DatabaseConnection) As String
            ' All three arguments must be present. A table whose definition cannot be loaded
            ' reaches the overload above as Nothing and gives "".
            If tableName <> "" AndAlso columnName <> "" AndAlso Not IsNothing(con) Then
                Dim tLoader As TableDefinitionLoader = New TableDefinitionLoader()
                Dim baseTableDef As TableDefinition = GetBaseClassTableDefinition(tableName, con)
                Return GetColumnCodeName(baseTableDef, columnName)
            End If
            Return ""
        End Function


        ''' <summary>
        ''' Gets the list of virtual tables, for versions late than 9.0, it returns an empty list
        ''' </summary>
        Friend Shared Function GetVirtualTableList(ByVal ignoreUnlinked As Boolean) As List(Of XmlTableDefinition)
            ' Applications whose original version is 9.0.0 or later get an empty list, never
            ' Nothing. Older ones are filtered from the possibly cached definitions.
            Dim virtualTableList As New List(Of XmlTableDefinition)
            If (AppInfoSettings.Current.GetOriginalVersionAsVersion >= New Version(9, 0, 0)) Then
                Return virtualTableList
            End If
            Dim tbfFileList = GetTableDefinitionsFromFileSystem()
            If Not tbfFileList Is Nothing Then
                ' ToArray takes a snapshot of the values, so the loop works on a copy rather than
                ' enumerating the dictionary itself.
                For Each tbf As XmlTableDefinition In tbfFileList.Values.ToArray()
                    If tbf.GetTableType() = Definition.TABLETYPES.VIRTUAL.ToString() Then
                        If ignoreUnlinked Then
                            ' With ignoreUnlinked set, virtual tables whose status is
                            ' "TO_BE_UNLINKED" are left out.
                            If tbf.Status <> "TO_BE_UNLINKED" Then
                                virtualTableList.Add(tbf)
                            End If
                        Else
                            virtualTableList.Add(tbf)
                        End If
                    End If
                Next
            End If
            Return virtualTableList
        End Function

        ''' <summary>
        ''' Gets the list of virtual tables, for versions late than 9.0, it returns an empty list.  
        ''' Returns a list that uses the specified connection name.
        ''' </summary>
        Friend Shared Function GetVirtualTableList(ByVal connectionName As String, ByVal ignoreUnlinked As Boolean) As List(Of XmlTableDefinition)
            Dim virtualTableList As New List(Of XmlTableDefinition)
            If (AppInfoSettings.Current.GetOriginalVersionAsVersion >= New Version(9, 0, 0)) Then
                Return virtualTableList
            End If
            Dim tbfFileList = GetTableDefinitionsFromFileSystem()
            If Not tbfFileList Is Nothing Then
                For Each tbf As XmlTableDefinition In tbfFileList.Values.ToArray()
                    ' Same filter as the overload above, with the additional condition that the
                    ' connection name read from the definition equals connectionName.
                    If tbf.GetTableType() = Definition.TABLETYPES.VIRTUAL.ToString() AndAlso tbf.aw.GetConnectionName = connectionName Then
                        If ignoreUnlinked Then
                            If tbf.Status <> "TO_BE_UNLINKED" Then
                                virtualTableList.Add(tbf)
                            End If
                        Else
                            virtualTableList.Add(tbf)
                        End If
                    End If
                Next
            End If
            Return virtualTableList
        End Function

        ''' <summary>
        ''' A deployable table is in use and has a Status that is Nothing. VB string equality treats
        ''' an empty string the same way, so an empty Status also qualifies. Returns an empty list
        ''' when there are no definitions.
        ''' </summary>
        Friend Shared Function GetDeployableTables() As List(Of XmlTableDefinition)
            Dim defList As List(Of XmlTableDefinition) = GetInUsedTableDefinitionsFromFileSystem()
            Dim deployableTableList As List(Of XmlTableDefinition) = New List(Of XmlTableDefinition)
            If Not defList Is Nothing Then
                For Each tbl As XmlTableDefinition In defList
                    If tbl.Status <> "TO_BE_UNLINKED" And tbl.Status = Nothing Then
                        deployableTableList.Add(tbl)
                    End If
                Next
            End If
            Return deployableTableList
        End Function

        ''' <summary>
        ''' Returns the names of deployable tables that have at least one column. Virtual tables are
        ''' left out when bExcludeVirtualTables is True. Returns an empty array when no table
        ''' qualifies.
        ''' </summary>
        Friend Shared Function GetDeployableTableNames(ByVal bExcludeVirtualTables As Boolean) As String()
            Dim i As Integer = 0
            Dim deployableTables As List(Of XmlTableDefinition) = GetDeployableTables()
            Dim tableNames As ArrayList = New ArrayList()
            i = 0
            ' loop through all of the tables in the DB
            While (i <= deployableTables.Count - 1)
                ' get the current table
                Dim currentTable As XmlTableDefinition = deployableTables.Item(i)
                ' get the table name
                Dim tableName As String = currentTable.TableName
                ' Add to the list, if the table is not empty and is not vituarl
                If (currentTable.GetColumns.Length > 0) Then
                    If (Not bExcludeVirtualTables OrElse Not currentTable.Type = Definition.TABLETYPES.VIRTUAL) Then
                        tableNames.Add(tableName)
                    End If
                End If
                ' move on to the next table
                i = i + 1
            End While
            ' create a string array of the table names
            If (Not IsNothing(tableNames)) Then
                Return CType(tableNames.ToArray(GetType(String)), String())
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Returns Nothing, not an empty list, when stored procedure generation is disabled, so
        ''' callers must check. Otherwise it keeps deployable, non-virtual tables with columns whose
        ''' connection passes the stored procedure check.
        ''' </summary>
        Friend Shared Function GetStoredProcedureDeployableTables() As List(Of XmlTableDefinition)
            If Not IsStoredProcedureGenerationEnabled() Then
                Return Nothing
            End If
            Dim deployableTables As List(Of XmlTableDefinition) = GetDeployableTables()
            Dim SPDeployableTables As List(Of XmlTableDefinition) = New List(Of XmlTableDefinition)
            Dim i As Integer = 0
            ' Caches each connection's result by connection name, so the database checks behind
            ' the delegate run once per connection. With three tables on one connection, the first
            ' table evaluates the check and the other two reuse the stored result.
            Dim connectionToStoresprocPermission As Hashtable = New Hashtable()
            ' loop through all of the tables in the DB
            While (i <= deployableTables.Count - 1)
                ' get the current table
                Dim currentTable As XmlTableDefinition = deployableTables.Item(i)
                ' get the table name
                Dim tableName As String = currentTable.TableName
                ' Add to the list, if the table is not empty and is not vituarl
                If (currentTable.GetColumns.Length > 0) Then
                    If (currentTable.Type <> Definition.TABLETYPES.VIRTUAL) Then
                        If (connectionToStoresprocPermission.ContainsKey(currentTable.Connection.ConnectionName) = True) Then
                            If (CBool(connectionToStoresprocPermission(currentTable.Connection.ConnectionName)) = True) Then
                                SPDeployableTables.Add(currentTable)
                            End If
                        Else
                            Dim canAddSp As Boolean = currentTable.Connection.ShouldGenerateStoreProcedures(ApplicationFunctions.ShouldGenerateStoredProcedures)
                            If (canAddSp = True) Then
                                SPDeployableTables.Add(currentTable)
                            End If
                            connectionToStoresprocPermission.Add(currentTable.Connection.ConnectionName, canAddSp)
                        End If
                    End If
                End If
                ' move on to the next table
                i = i + 1
            End While
            Return SPDeployableTables
        End Function

        ''' <summary>
        ''' With inUsed True, it lists in-use definitions; otherwise it lists all definitions. With
        ''' isExcludeUnlinkedTables True, tables whose status is "TO_BE_UNLINKED" are dropped. It
        ''' always returns a list, empty when no definitions load.
        ''' </summary>
        Friend Shared Function GetLinkedTables(Optional ByVal isExcludeUnlinkedTables As Boolean = True, Optional inUsed As Boolean = True) As List(Of XmlTableDefinition)
            Dim listTable As List(Of XmlTableDefinition) = New List(Of XmlTableDefinition)
            Dim definitions As List(Of XmlTableDefinition)
            If inUsed Then
                definitions = GetInUsedTableDefinitionsFromFileSystem()
            Else
                definitions = New List(Of XmlTableDefinition)()
                Dim dtDefinitions As Dictionary(Of String, XmlTableDefinition) = ApplicationFunctions.GetTableDefinitionsFromFileSystem()
                If (Not dtDefinitions Is Nothing) Then
                    ' The dictionary's values are copied into the new list, so the list does not
                    ' share storage with a possibly cached dictionary.
                    definitions.AddRange(dtDefinitions.Values.ToArray())
                End If
            End If
            If Not (definitions Is Nothing) Then
                For Each tbl As XmlTableDefinition In definitions
                    If (isExcludeUnlinkedTables) Then
                        If (tbl.Status <> "TO_BE_UNLINKED") Then
                            listTable.Add(tbl)
                        End If
                    Else
                        listTable.Add(tbl)
                    End If
                Next
            End If
            Return listTable
        End Function
    End Class
End Namespace
