' Finds resource and table-definition files, decides which generated page file (if any) needs
' rebuilding, applies culture settings, and reads, fetches and saves table definitions. The build
' check walks the component table in order and loads each component definition. It keeps that
' definition's generate path, panel name and file extensions in shared fields, which the path
' helpers read afterwards, so those fields always describe the definition loaded last.
' TestForBuildRequired remembers the file it found and that file's timestamp between calls, and
' TestForBuildReset clears both. UpdateCultureInfo validates both cultures before changing
' session, resource and web.config settings, and GetCultureSettingsChanged reads the flag it sets
' last.
Imports GalvaVik.DesignerUI.PageBuilder.PageUtils
Imports GalvaVik.Designer.FileGeneration
Imports GalvaVik.Designer.WSDL
Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.Designer.Globalization
Imports GalvaVik.DesignerUI.StreamlineLogicFlows
Imports nc = BaseClasses.Utils.NotificationCenter
Imports System.Management
Imports System.IO
Namespace Designer
    Partial Friend Class ApplicationFunctions

        'This is set when the project is first opened.
        '=============================================

        Friend Shared Function GetResxFileInfos() As System.IO.FileInfo()
            ' Matches resource files in the application's Bin folder whose names start with the
            ' application name followed by a dot, such as culture-specific resx files.
            Dim appPath As String = GetApplicationPath("Bin", "")
            Dim strPattern As String = GetApplicationName() & ".*.resx"
            Dim dirInfoApp As DirectoryInfo = New DirectoryInfo(appPath)
            Dim arrayFileInfo As FileInfo() = BaseClasses.Utils.FileUtils.FindFiles(dirInfoApp, strPattern, False)
            Return arrayFileInfo
        End Function

        Friend Shared Function GetTbfFileInfos() As System.IO.FileInfo()
            ' Every .xml file in the data access folder is returned; the pattern does not filter
            ' by name, so any XML file placed there is included.
            Dim appPath As String = GetDataAccessPath()
            Dim strPattern As String = "*.xml"
            Dim dirInfoApp As DirectoryInfo = New DirectoryInfo(appPath)
            Dim arrayFileInfo As FileInfo() = BaseClasses.Utils.FileUtils.FindFiles(dirInfoApp, strPattern, False)
            Return arrayFileInfo
        End Function

        Friend Shared Function GetSetLanguagePageCdfPath() As String
            ' Builds the same path that UpdateMenuForSetLanguagePage builds from its appPath
            ' argument, here rooted at the application directory.
            GetSetLanguagePageCdfPath = GetApplicationDirectory() & "\Language\SetLanguagePage.xml"
        End Function

        'This will be called at the beginning of srcMan.scanProject 
        'and also if the Cdf is changed or if automapping is forced.
        Friend Shared Function TestForBuildRequired(Optional ByVal scanFlg As Boolean = False) As Boolean
            ' With scanFlg, the remembered file is dropped so the scan below starts again from the
            ' first component. Otherwise a remembered file is checked first. If it still exists,
            ' the call returns True without rescanning only when its current timestamp is earlier
            ' than the recorded one. If it is missing and no timestamp was recorded, the call
            ' returns True while its cbf file exists. Every other case clears it and falls through
            ' to a full rescan.
            If scanFlg Then
                'Assume a scan is required and needs to be 
                'done from the first thing in the project.
                _buildRequiredForFile = Nothing
            ElseIf Not IsNothing(_buildRequiredForFile) Then
                'A specific File was identified that needs to be built.
                '======================================================

                Dim noDate As DateTime = New DateTime

                If File.Exists(_buildRequiredForFile) Then
                    If Not IsNothing(_fileRequiredForBuildUpdated) Then
                        ' A default DateTime means no timestamp was recorded, because the file did
                        ' not exist when it was found. Example: recorded 10:00 and file now 10:05,
                        ' so the condition holds and the file is forgotten; a current time of
                        ' 09:55 keeps it and returns True.
                        If (_fileRequiredForBuildUpdated = noDate OrElse _
                            _fileRequiredForBuildUpdated <= UpdateDateIfInFuture(_buildRequiredForFile)) Then
                            _buildRequiredForFile = Nothing
                        Else
                            Return True
                        End If
                    Else
                        _buildRequiredForFile = Nothing
                    End If
                Else
                    'If the build file is gone but the corresponding cbf file is still there, return True.
                    If IsNothing(_fileRequiredForBuildUpdated) OrElse _fileRequiredForBuildUpdated = noDate Then
                        ' A generated file that is gone still counts as pending while its cbf file
                        ' exists, so the build is reported without a rescan.
                        Dim cbfFilePath As String = FileManager.GetCBFFilePath(_buildRequiredForFile)
                        If File.Exists(cbfFilePath) Then
                            Return True
                        Else
                            _buildRequiredForFile = Nothing
                        End If
                    Else
                        _buildRequiredForFile = Nothing
                    End If
                End If
            End If

            ' The default DateTime marks "no timestamp yet". It stays that way when the found file
            ' does not exist, which is the case the missing-file branch above recognises on the
            ' next call.
            _fileRequiredForBuildUpdated = New DateTime

            'Find the first page that requires building.
            _buildRequiredForFile = FindPageToBuild()

            ' No component needs a build; _buildRequiredForFile stays Nothing, so the next call
            ' rescans.
            If IsNothing(_buildRequiredForFile) Then
                Return False
            End If

            ' The recorded timestamp lets the next call tell whether this file has been written
            ' since.
            If File.Exists(_buildRequiredForFile) Then
                _fileRequiredForBuildUpdated = UpdateDateIfInFuture(_buildRequiredForFile)
            End If

            Return True
        End Function

        ''' <summary>
        ''' Clears both remembered values, so the next TestForBuildRequired skips the
        ''' remembered-file check and scans from the first component.
        ''' </summary>
        Friend Shared Sub TestForBuildReset()
            'A specific File was identified that needs to be built.
            '======================================================
            _buildRequiredForFile = Nothing
            _fileRequiredForBuildUpdated = Nothing
        End Sub

        Private Shared Function FindPageToBuild() As String
            Dim dtable As DataTable = Nothing

            dtable = ComponentTable.BuildComponentTable()

            Dim drow As DataRow

            'Now build the Web Pages.
            Dim pagesRows() As DataRow

            ' An empty component table means there is nothing to build.
            If dtable.Rows.Count <> 0 Then
                pagesRows = dtable.Select()
            Else
                Return Nothing
            End If

            ' Cached before the loop because the file-name helpers read _AppCodeLanguage instead
            ' of taking it as an argument.
            _AppCodeLanguage = GetApplicationCodeLanguage()

            ' Rows are checked in table order and the first path returned wins; folder rows and
            ' rows with an empty CDF path are skipped.
            For Each drow In pagesRows
                If CStr(drow.Item("Type")) = "(folder)" Then
                    'Do nothing.
                Else
                    Dim cdfPath As String = CStr(drow.Item("CDFPath"))

                    If cdfPath.Length <> 0 Then
                        Dim filePath As String = FirstPageOrComponentToBuild(cdfPath)

                        If Not filePath Is Nothing Then
                            Return filePath
                        End If
                    End If
                End If
            Next
            Return Nothing
        End Function

        Private Shared Function FirstPageOrComponentToBuild(ByVal cdfPath As String) As String
            ' Fills the shared fields that GetCodeInFrontFilePath, GetSafeCodeBehindFilePath and
            ' GetCodeBehindControlsFile read, so it must run before FirstPanelFileToBuild.
            ' _generatePath is a full application path, while _generateDirectory keeps the raw
            ' setting for the framework 2.0 and later controls path.
            Dim cdf As GalvaVik.Designer.Cdf.ComponentDefinition = CodeGenerator.ComponentDefinitionCache.GetComponentDefinition(cdfPath)
            _generatePath = GetApplicationPath(cdf.GetSelfAttribute("GenerateDirectory", Nothing), "")
            _getPanelName = cdf.GetSelfAttribute("Name", Nothing)

            _generateDirectory = cdf.GetSelfAttribute("GenerateDirectory", Nothing)

            Dim preCodeBuilder As GalvaVik.Designer.CodeGenerator.ImlComponent = CType(GalvaVik.Designer.CodeGenerator.ImlComponentCache.GetImlComponent(cdf, False), GalvaVik.Designer.CodeGenerator.ImlComponent)

            ' These are extension keys from the IML component; they are turned into real
            ' extensions later, together with _AppCodeLanguage.
            _frontExtension = preCodeBuilder.GetCodeInFrontFileExtn
            _safeExtension = preCodeBuilder.GetSafeCodeBehindFileExtn
            _genExtension = preCodeBuilder.GetGenCodeBehindFileExtn

            ' A missing option defaults to DateTime.MinValue, which lets every definition through
            ' the check below.
            Dim regenerateFilesOlderThan As DateTime = AppInfoSettings.Current.GetOptionDate("RegenerateFilesOlderThan", Nothing, DateTime.MinValue)

            Dim yearEnd As DateTime = UpdateDateIfInFuture(cdfPath)

            ' A zero or negative span never has a positive Milliseconds part, so the condition
            ' holds only when the CDF timestamp is later than the option. The CDF's own timestamp
            ' then becomes the threshold, so generated files older than their definition count as
            ' stale. Example: CDF at 10:00 and code-in-front at 09:30, so the code-in-front path
            ' is returned.
            If yearEnd.Subtract(regenerateFilesOlderThan).Milliseconds > 0 OrElse yearEnd > regenerateFilesOlderThan Then
                'Waring.  This method may return the Safe or Generated files path or any of the formatters.
                Return FirstPanelFileToBuild(yearEnd)
            End If

            Return Nothing
        End Function


        ''' <summary>
        ''' Checks the code-in-front file, then the safe code-behind file, then the controls file,
        ''' and returns the first that needs regenerating. The first two are returned when missing
        ''' or older than the threshold. The controls file is returned only when it exists and is
        ''' older, so a missing one never triggers a build.
        ''' </summary>
        Private Shared Function FirstPanelFileToBuild(ByVal regenerateFilesOlderThan As DateTime) As String
            Dim cifPath As String = GetCodeInFrontFilePath()
            If Not File.Exists(cifPath) OrElse UpdateDateIfInFuture(cifPath) < regenerateFilesOlderThan Then Return cifPath
            Dim cbPath As String = GetSafeCodeBehindFilePath()
            If Not File.Exists(cbPath) OrElse UpdateDateIfInFuture(cbPath) < regenerateFilesOlderThan Then Return cbPath
            ' For framework versions not matched in GetCodeBehindControlsFile this path is empty,
            ' File.Exists is False, and nothing is returned for it.
            Dim cpPath As String = GetCodeBehindControlsFile()
            If File.Exists(cpPath) AndAlso UpdateDateIfInFuture(cpPath) < regenerateFilesOlderThan Then Return cpPath

            Return Nothing
        End Function


        Private Shared Function GetCodeInFrontFilePath() As String
            ' Combines _generatePath, already a full application path, with the panel's file name.
            Return GetApplicationPath(_generatePath, GetCodeInFrontFileName())
        End Function

        Private Shared Function GetSafeCodeBehindFilePath() As String
            Return GetApplicationPath(_generatePath, GetSafeCodeBehindFileName())
        End Function

        Private Shared Function GetCodeBehindControlsFile() As String
            ' Stays empty for framework versions not matched below.
            Dim localCpPath As String = ""
            Dim aspVersion As DesignerSettings.WhichFrameworkVersion = AppInfoSettings.Current.GetFrameworkFromString()
            Select Case aspVersion
                Case DesignerSettings.WhichFrameworkVersion.v1_1
                    ' Framework 1.1 puts the controls file beside the other generated files under
                    ' _generatePath.
                    localCpPath = GetApplicationPath(_generatePath, GetCodeBehindControlsFileName())
                Case DesignerSettings.WhichFrameworkVersion.v2_0, _
                     DesignerSettings.WhichFrameworkVersion.v3_5, _
                     DesignerSettings.WhichFrameworkVersion.v3_5, _
                     DesignerSettings.WhichFrameworkVersion.v4_0
                    Dim strAppType As String = AppInfoSettings.Current.GetOptionString("ApplicationType", Nothing, "")
                    Dim applicationProjectType As GalvaVik.Designer.SharedUtils.ApplicationProjectType = SharedUtils.GetAppTypeNum(strAppType)
                    Dim subPath As String = ""
                    ' Web site projects keep this file under App_Code; for a generate directory of
                    ' Pages, the folder becomes App_Code\Pages.
                    If applicationProjectType = SharedUtils.ApplicationProjectType.WebSite Then
                        subPath = "App_Code\"
                    End If
                    localCpPath = GetApplicationPath(subPath + _generateDirectory, GetCodeBehindControlsFileName())
                Case Else
                    'Do nothing.
            End Select

            Return localCpPath
        End Function

        Private Shared Function GetCodeInFrontFileName() As String
            ' NamingPolicy maps the extension key and the code language to the actual extension,
            ' and the name is the panel name plus that extension.
            Dim strFileExtension As String = NamingPolicy.GetFileExtension(_frontExtension, _AppCodeLanguage)
            Return _getPanelName & "." & strFileExtension
        End Function

        Private Shared Function GetSafeCodeBehindFileName() As String
            Dim strFileExtension As String = NamingPolicy.GetFileExtension(_safeExtension, _AppCodeLanguage)
            Return _getPanelName & "." & strFileExtension
        End Function

        'VB only.
        Private Shared Function GetCodeBehindControlsFileName() As String
            ' Produces the panel name, then .Controls., then the code file extension for the
            ' current language, without going through NamingPolicy like the other two names.
            Return _getPanelName & ".Controls." & CommonUtils.GetCodeFileExtension(_AppCodeLanguage)
        End Function

        Friend Shared Function IsCultureAvailable(ByVal cultureName As String, ByVal framework As DesignerSettings.WhichFrameworkVersion) As Boolean
            ' Framework 2.0, 3.5 and 4.0 accept any culture name; the list below is consulted only
            ' for other versions, such as 1.1.
            If framework.Equals(DesignerSettings.WhichFrameworkVersion.v4_0) OrElse _
                framework.Equals(DesignerSettings.WhichFrameworkVersion.v3_5) OrElse _
              framework.Equals(DesignerSettings.WhichFrameworkVersion.v3_5) OrElse _
              framework.Equals(DesignerSettings.WhichFrameworkVersion.v2_0) Then
                'these cultures were added in .net framework 3.5 service packk 1
                'we will check if it is still available in .net 4.0
                Return True
            End If

            'List of unavailable cultures in .net framework 2.0            
            Select Case cultureName
                ' Names that appear twice do not change the result, because the first matching
                ' Case returns False.
                Case "az-Cyrl-AZ", "az-Latn-AZ", "bs-Latn-BA", _
                     "cy-GB", "dv-MV", "dv", "en-029", _
                     "hr-BA", "ky-KG", "mi-NZ", _
                     "mt-MT", "ns-ZA", "quz-BO", _
                     "quz-EC", "quz-PE", "se-FI", _
                     "se-NO", "se-SE", "sma-NO", _
                     "sma-SE", "smj-NO", "smj-SE", _
                     "smn-FI", "sms-FI", "sr-Cyrl-BA", _
                     "sr-Cyrl-CS", "sr-Latn-BA", "sr-Latn-CS", _
                     "tn-ZA", "uz-Cyrl-UZ", "uz-Latn-UZ", _
                     "xh-ZA", "zu-ZA", "az-Cyrl-AZ", _
                     "az-Latn-AZ", "bs-Latn-BA", "cy-GB", _
                     "dv-MV", "dv", "en-029", _
                     "hr-BA", "ky-KG", "mi-NZ", _
                     "mt-MT", "ns-ZA", "quz-BO", _
                     "quz-EC", "quz-PE", "se-FI", _
                     "se-NO", "se-SE", "sma-NO", _
                     "sma-SE", "smj-NO", "smj-SE", _
                     "smn-FI", "sms-FI", "sr-Cyrl-BA", _
                     "sr-Cyrl-CS", "sr-Latn-BA", "sr-Latn-CS", _
                     "tn-ZA", "uz-Cyrl-UZ", "uz-Latn-UZ", _
                     "xh-ZA", "zu-ZA"
                    'this does not checks for language that are implemented in .net 2.0
                    'will needs to check if one of these language is supported in .net 1.1 pages, 
                    'if yes, return false 
                    Return False
                Case Else
                    ' Any name not in the list, including unknown or empty strings, is reported as
                    ' available.
                    Return True
            End Select
        End Function

        Friend Shared Sub UpdateCultureInfo(ByVal appCulture As String, ByVal appUICulture As String, _
            ByVal multiLingual As Boolean, ByVal selectedLanguages As ArrayList, ByVal resourceManager As ResxManager)
            'Update the Sessionstate with the new cultureinfo for the designer
            'Update the webconfig with the new cultureinfo for the generated web app

            Dim rObjCulture As ResourceObj = New ResourceObj(appCulture, False)
            ' Both cultures are checked before anything is changed, so an invalid name throws
            ' without touching the session, resources or web.config.
            If IsNothing(rObjCulture.Culture) Then
                Throw New Exception(appCulture & " is not a valid Culture")
            End If

            Dim rObjUICulture As ResourceObj = New ResourceObj(appUICulture, False)
            If IsNothing(rObjUICulture.Culture) Then
                Throw New Exception(appUICulture & " is not a valid Culture")
            End If

            Dim webconfig As New WebConfigSettings
            ' A failure to write the session is ignored. Failures while updating cultures or
            ' web.config reach the caller. Steps that already ran stay applied.
            Try
                ' Stores the culture object's normalized name, not the raw argument string.
                SessionState.Item("DesignerCulture") = rObjCulture.Culture.Name
                SessionState.Item("DesignerUICulture") = rObjUICulture.Culture.Name
            Catch ex As Exception
                'An exception will get thrown if cookies have been blocked.
            End Try

            ' Runs before web.config is written, so a failure here leaves web.config unchanged.
            G10NRoutines.SetMultipleCutlures(rObjCulture, rObjUICulture, selectedLanguages, resourceManager)

            ' Both globalization attributes are set before the single Save below.
            webconfig.SetSystemSetting("globalization", "culture", rObjCulture.Culture.Name)
            webconfig.SetSystemSetting("globalization", "uiCulture", rObjUICulture.Culture.Name)
            webconfig.Save()
            Try
                ' The flag is set last, so GetCultureSettingsChanged reports True only after
                ' web.config was saved.
                SessionState.Item("CULTURE_SETTINGS_CHANGED") = True
            Catch ex As Exception
                'An exception will get thrown if cookies have been blocked.
            End Try
        End Sub

        Friend Shared Function GetCultureSettingsChanged() As Boolean
            Return SessionState.ItemAsBoolean("CULTURE_SETTINGS_CHANGED")
        End Function

        Friend Shared Function GetSourceXML(ByVal tablename As String, ByRef definition As XmlTableDefinition, ByRef version As String) As Boolean
            ' On a miss, both ByRef outputs are cleared, so callers never see values left over
            ' from earlier.
            Dim tabledef As XmlTableDefinition = GetTableData(tablename, False)
            If IsNothing(tabledef) Then
                definition = Nothing
                version = ""
                Return False
            Else
                definition = tabledef
                version = tabledef.Version
                Return True
            End If
        End Function

        Friend Shared Function GetSourceXMLFromDisk(ByVal tablename As String, ByRef definition As String) As Boolean
            ' Reads the table-definition file straight from the data access folder, without any
            ' loaded definition; content that is empty or only whitespace counts as not found.
            Dim xmlString As String = CommonUtils.ReadTextFile(CommonUtils.GetDataAccessPath("", TableNamingManager.GetTbfFileName(tablename)))

            If xmlString.Trim.Length < 1 Then
                definition = ""
                Return False
            Else
                definition = xmlString
                Return True
            End If
        End Function

        Friend Shared Function GetTableDefinition(ByVal tableName As String, ByVal connectionName As String, Optional ByVal skipExtendedSchemaScanning As Boolean = False) As XmlTableDefinition
            ' An empty connection name always goes to the schema manager. A table already linked
            ' under this connection comes from the stored definition instead of the database.
            If connectionName <> "" AndAlso DesignerUI.TableProperties.TabUtils.IsTableAlreadyLinked(tableName, connectionName) Then
                Return GetTableData(tableName, False)
            Else
                ' Only the connection name is passed here, with no connection object.
                Return SchemaManager.GetTableSchema(tableName, connectionName, Nothing, skipExtendedSchemaScanning)
            End If
        End Function

        Friend Shared Function GetTableDefinition(ByVal tableName As String, ByVal connection As BaseClasses.Configuration.DatabaseConnection, Optional ByVal skipExtendedSchemaScanning As Boolean = False) As XmlTableDefinition
            If connection.ConnectionName <> "" AndAlso _
                DesignerUI.TableProperties.TabUtils.IsTableAlreadyLinked(tableName, connection.ConnectionName) Then
                Return GetTableData(tableName, False)
            Else
                ' Unlinked tables are read through the connection object itself, not by name
                ' alone.
                Return GetTableDefinitionForNonLinkedTable(tableName, connection, skipExtendedSchemaScanning)
            End If
        End Function

        Friend Shared Function GetTableDefinitionForNonLinkedTable(ByVal tableName As String, _
                ByVal connection As BaseClasses.Configuration.DatabaseConnection, _
                Optional ByVal skipExtendedSchemaScanning As Boolean = False) As XmlTableDefinition
            ' A Nothing table name or connection yields Nothing without reaching the schema
            ' manager.
            If IsNothing(tableName) OrElse IsNothing(connection) Then
                Return Nothing
            Else
                Return SchemaManager.GetTableSchema(tableName, connection.ConnectionName, connection, skipExtendedSchemaScanning)
            End If
        End Function

        Friend Shared Sub SaveTableDefinition(ByVal definition As XmlTableDefinition)
            Try
                ' The file name comes from the table name, not from definition.FilePath as in
                ' SaveSourceXML. Any error is swallowed, so callers get no sign of failure.
                Dim filepath As String = CommonUtils.GetDataAccessPath("", TableNamingManager.GetTbfFileName(definition.TableName))
                definition.SaveXML(filepath)
            Catch
            End Try
        End Sub

        Friend Shared Function SaveSourceXML(ByVal definition As XmlTableDefinition) As Boolean
            Dim success As Boolean = True
            Try
                ' Returns SaveXML's own result, or False when it throws.
                success = definition.SaveXML(definition.FilePath)
            Catch
                success = False
            End Try
            Return success
        End Function

        Friend Shared Function GetDeployableTableNames() As String()
            ' Delegates to the Boolean overload with False.
            Return GetDeployableTableNames(False)
        End Function

        Friend Shared Function GetUnlinkedTableNames() As String()
            Dim tableList As List(Of XmlTableDefinition) = GetUnlinkedTables()
            Dim listTables As New ArrayList()
            Dim table As XmlTableDefinition
            ' Names keep the order returned by GetUnlinkedTables; an empty list yields an empty
            ' String array.
            For i As Integer = 0 To tableList.Count - 1
                table = CType(tableList.Item(i), XmlTableDefinition)
                listTables.Add(table.TableName)
            Next
            Return CType(listTables.ToArray(GetType(System.String)), String())
        End Function

        'Used for 6.7 to 6.8 upgrade and for Color and Menu Style settings.
        Friend Shared Sub UpdateMenuForSetLanguagePage(ByVal appPath As String)
            Dim setLPCdfPath As String = appPath & "\Language\SetLanguagePage.xml"
            Dim isMenuPresent As Boolean = False
            ' Only the Large device size's menu style decides, and the comparison is
            ' case-insensitive through InvariantUCase.
            Dim strMenuStyle As String = DesignerUI.PageBuilder.PageUtils.GetMenuStyle(Cdf.Constants.DeviceSizeEnum.Large)

            If BaseClasses.Utils.StringUtils.InvariantUCase(strMenuStyle).Equals("VERTICAL") Then
                isMenuPresent = True
            End If

            If System.IO.File.Exists(setLPCdfPath) Then
                Dim xmlText As String = CommonUtils.ReadTextFile(setLPCdfPath)
                ' Swapping in either direction can be repeated: when the file already holds the
                ' wanted name, Replace finds nothing and the text stays the same.
                If isMenuPresent Then
                    xmlText = xmlText.Replace("<Name>Menu</Name>", "<Name>MenuV</Name>")
                Else
                    'This can happen in UpdateColorScheme when converting a color scheme to
                    'the default without the vertical menu.
                    xmlText = xmlText.Replace("<Name>MenuV</Name>", "<Name>Menu</Name>")
                End If

                'UPDATE MASTER PAGE-related SETTINGS
                '(copied from pageutils.vb)
                Dim strMasterPageTemplate As String = ""

                ' A missing DefaultMasterPage option gives an empty string, so the placeholder is
                ' replaced with nothing.
                If Not AppInfoSettings.Current.GetOptionString("DefaultMasterPage", Nothing, "") Is Nothing Then
                    strMasterPageTemplate = AppInfoSettings.Current.GetOptionString("DefaultMasterPage", Nothing, "")
                End If
                ' Placeholders are replaced only while present; once the result is written, later
                ' calls find none and leave these values as they are.
                xmlText = xmlText.Replace("{MasterPageTemplate}", strMasterPageTemplate)

                Dim strContentPlaceHolderID As String = ""
                strContentPlaceHolderID = "PageContent"
                ' Falls back to PageContent when the option is missing or blank.
                Dim strCpid As String = AppInfoSettings.Current.GetOptionString("ContentPlaceHolderID", "NewPageOptions/MasterPages", "")
                If Not IsNothing(strCpid) AndAlso strCpid.Trim <> "" Then
                    strContentPlaceHolderID = AppInfoSettings.Current.GetOptionString("ContentPlaceHolderID", "NewPageOptions/MasterPages", "")
                End If
                xmlText = xmlText.Replace("{ContentPlaceHolderID}", strContentPlaceHolderID)
                'End of update to master page settings.

                If Not DesignerUI.PageBuilder.PageUtils.AreFileAndStringIdentical(setLPCdfPath, xmlText) Then
                    ' The file is written only when its text changed and writing is allowed, so an
                    ' unchanged file keeps its timestamp; FirstPageOrComponentToBuild compares CDF
                    ' timestamps against generated files.
                    If DesignerUI.PageBuilder.PageUtils.IsWriteAllowed(setLPCdfPath) Then
                        SharedUtils.WriteTextFile(setLPCdfPath, xmlText)
                    End If
                End If
            End If

        End Sub

    End Class

End Namespace
