' Migrates an application generated by an older Designer release so that the current Designer can
' open it. The constructor loads the application's AppInfo settings, converting pre-5.2 settings
' when normal loading fails, picks the shared code folders for the project type and registers the
' instance with the main form. IsMigrationRequired decides from the folder layout and the stored
' version whether any work is needed. MigrateApplication then checks the license and runs a fixed,
' ascending chain of version steps; Migrate_1_5 and Migrate_1_6_3 each compare the stored version
' with their own threshold before editing Web.config or generated source text in place. The
' application path, the read-only file list and the test flag are Shared, so every instance sees
' the same values.
#Region "Option Statements"

Option Explicit On
Option Strict On

#End Region

#Region "Imports statements"

Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Text.RegularExpressions
Imports System.Windows.Forms
Imports System.Xml
Imports GalvaVik.UI
Imports GalvaVik.DesignerUI
Imports GalvaVik.Designer
Imports BaseClasses
Imports BaseClasses.Utils
Imports System.Web
Imports System.Web.SessionState
Imports CustomDataGridView
Imports System.Management
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Resources
Imports GalvaVik.DesignerUI.Main
Imports GalvaVik.Runtime
Imports System.IO
Imports GalvaVik.DesignerControls

#End Region

#Region "MigrationUtils class"

Namespace Designer

    Partial Friend Class MigrationUtils

#Region "Member Variables"

        ''' <summary>
        ''' The file-name constants begin with a backslash so they can be appended straight onto a
        ''' folder path without a separator.
        ''' </summary>
        Friend Const MigrateCustomCodeFile As String = "\MigrationCustomCode.txt"
        Friend Const MigrationNotesFile As String = "\MigrationNotes.txt"
        Friend Const MigrationReadOnlyFiles As String = "\MigrationFiles.txt"
        Friend Const MigrationCancelled As String = "Migration is cancelled by user"

        Private _messageDelegate As StatusMessageEventHandler = Nothing
        ''' <summary>
        ''' Assigning Nothing to a Boolean gives False, so this flag starts cleared. Reset and the
        ''' migration run set it to False again before resources are processed.
        ''' </summary>
        Private _ResourcesUpdated As Boolean = Nothing
        Private _appSettings As AppInfoSettings = Nothing
        ''' <summary>
        ''' Holds the version recorded in the application's settings. IsMigrationRequired fills it
        ''' in, and so does the pre-5.2 fallback. Every version comparison in the migration steps
        ''' reads this field, so it must be set before MigrateApplication runs.
        ''' </summary>
        Private _appVersion As Version = Nothing
        Private _ThemeUpdated As Boolean = Nothing
        ''' <summary>
        ''' The extension stays ".vb" unless the constructor finds that the application's code
        ''' language is C#, in which case it becomes ".cs".
        ''' </summary>
        Private codeLang As String = ".vb"
        Private cl As System.Management.CodeLanguage = System.Management.CodeLanguage.VB
        Private dataSharedFolder As String = ""
        Private businessSharedFolder As String = ""
        Private appCodeSharedFolder As String = ""
        Private sharedFolder As String = ""
        ''' <summary>
        ''' The Designer's own version is the target that applications are migrated to.
        ''' IsMigrationRequired compares against only its major, minor and build parts.
        ''' </summary>
        Private doMigrate As Version = SharedUtils.GetVersion()
        Private Const styleTagsHtml As String = "<link rel=""stylesheet"" rev=""stylesheet"" type=""text/css"" href=""../Styles/BaseStyles.css""/>" & vbCrLf & "    <link rel=""stylesheet"" rev=""stylesheet"" type=""text/css"" href=""../Styles/Styles.css""/>"
        Private Const OptionConversionFile As String = "AppinfoConversions52.xml"
        Friend Const Migration6_0_File As String = "Migration60.xml"
        ''' <summary>
        ''' Collects control names already taken during migration. Reset replaces it with a new
        ''' empty list, so names from an earlier run are not carried over.
        ''' </summary>
        Private _AlreadyUsedControlNames As New ArrayList()
        Private Const BackUpExtension As String = "back"
        Private Const beginGenTable As String = "<GEN:Table"
        Private Const endGenTable As String = "</GEN:Table>"
        Friend Const Backup2005Extension As String = "Backup2005"
        Private Const ImlNameSpace As String = "GEN"
        Private _ResxFilesChanged As Boolean = False
        ''' <summary>
        ''' Each pattern is compiled once when the instance is built. Apart from RE5, which runs in
        ''' multiline mode to match a whole "Sub UpdateData(" line, and RE6, which captures the word
        ''' just before "Access" followed by a space or dot, most are plain literal searches for a
        ''' member or type name.
        ''' </summary>
        Private REDataAccess As New Regex("\\DataAccess\\", RegexOptions.Compiled)
        Private RE1 As New Regex("[PV]_", RegexOptions.Compiled)
        Private RE2 As New Regex("GalvaVik.Base", RegexOptions.Compiled)
        Private RE3 As New Regex("GalvaVikEvent", RegexOptions.Compiled)
        Private RE4 As New Regex("FindControlInPage", RegexOptions.Compiled)
        Private RE5 As New Regex("^.*Sub\sUpdateData\(.*$", RegexOptions.Multiline Or RegexOptions.Compiled)
        Private RE6 As New Regex("(\w+)Access[ \.]", RegexOptions.Compiled)
        Private RE7 As New Regex("GetList\(", RegexOptions.Compiled)
        Private RE8 As New Regex("MyBase\.UpdateData\(\w+\)", RegexOptions.Compiled)
        Private RE9 As New Regex("Handles\s+MyBase.SavedData", RegexOptions.Compiled)
        Private RE10 As New Regex("EnforceAccessRequirements\(", RegexOptions.Compiled)
        Private RE11 As New Regex("EnforceAccessProtocol\(", RegexOptions.Compiled)
        Private RE12 As New Regex("ExportRecordData\(", RegexOptions.Compiled)
        Private RE13 As New Regex("DeleteRecord\(", RegexOptions.Compiled)
        Private RE14 As New Regex("GetSelectedRecordComponent\(", RegexOptions.Compiled)
        Private RE15 As New Regex("ResetFilters\(", RegexOptions.Compiled)
        Private RE16 As New Regex("ExportFieldValue\(", RegexOptions.Compiled)
        Private RE17 As New Regex("GetCount\(", RegexOptions.Compiled)
        Private RE18 As New Regex("DrillDown\(", RegexOptions.Compiled)
        Private RE19 As New Regex("GetStatistics\(", RegexOptions.Compiled)
        Private RE20 As New Regex("Export\(", RegexOptions.Compiled)
        Private RE21 As New Regex("DeleteRecords\(", RegexOptions.Compiled)
        Private RE22 As New Regex("SavingData\(", RegexOptions.Compiled)
        Private RE23 As New Regex("SavedData\(", RegexOptions.Compiled)
        Private RE24 As New Regex("LoadingData\(", RegexOptions.Compiled)
        Private RE25 As New Regex("LoadedData\(", RegexOptions.Compiled)
        Private RE26 As New Regex("RecordAdded\(", RegexOptions.Compiled)
        Private RE27 As New Regex("RecordDeleted\(", RegexOptions.Compiled)
        Private RE28 As New Regex("PageIndexChanging\(", RegexOptions.Compiled)
        Private RE29 As New Regex("PageIndexChanged\(", RegexOptions.Compiled)
        Private RE30 As New Regex("PageSizeChanging\(", RegexOptions.Compiled)
        Private RE31 As New Regex("PageSizeChanged\(", RegexOptions.Compiled)
        Private RE32 As New Regex("TableAccessWithPrimaryKey", RegexOptions.Compiled)
        Private RE33 As New Regex("PhysicalKeylessTableAccess", RegexOptions.Compiled)
        Private RE34 As New Regex("VirtualTableAccess", RegexOptions.Compiled)
        Private RE35 As New Regex("RecordWithPrimaryKey", RegexOptions.Compiled)
        Private RE36 As New Regex("PhysicalKeylessRecord", RegexOptions.Compiled)
        Private RE37 As New Regex("VirtualKeylessRecord", RegexOptions.Compiled)
        Private RE38 As New Regex("BaseClasses.Data.TableAccess", RegexOptions.Compiled)
        Private DataAccessClassNames As Hashtable = Nothing

        ''' <summary>
        ''' Shared across all instances and runs. In test mode it collects the read-only files found
        ''' and the theme files copied, and only Reset clears it.
        ''' </summary>
        Friend Shared ReadOnlyFiles As New List(Of String)
        Friend Shared TestMode As Boolean = False
        ''' <summary>
        ''' Shared rather than per instance. The constructor sets it and Reset reads it, so creating
        ''' a second instance for another application changes the path that the first one uses.
        ''' </summary>
        Private shared _appPath As String = Nothing

#End Region

#Region "Properties"

        Friend Property MessageHandler() As StatusMessageEventHandler
            Get
                Return _messageDelegate
            End Get
            Set(ByVal value As StatusMessageEventHandler)
                _messageDelegate = value
            End Set
        End Property

        ''' <summary>
        ''' Prepares for another migration of the application whose path was last given to the
        ''' constructor. It clears the per-run state, copies Source\AppInfo.xml over the root copy,
        ''' reloads the settings with the same pre-5.2 fallback the constructor uses, and installs
        ''' the result as the current settings.
        ''' </summary>
        Friend Sub Reset()
            ReadOnlyFiles.Clear()
            _AlreadyUsedControlNames = New ArrayList()
            _ResourcesUpdated = False
            _ThemeUpdated = False
            Dim appInfoFile As String = SharedUtils.GetApplicationPath(String.Empty, "AppInfo.xml")
            Dim sourcefile As String = SharedUtils.GetApplicationPath("Source", "AppInfo.xml")
            If File.Exists(sourcefile) Then
                ' Copying the Source copy first means settings are always loaded from the root
                ' file, even for older layouts that kept AppInfo.xml only under Source.
                CopyFile(sourcefile, appInfoFile, True)
            End If
            Try
                _appSettings = AppInfoSettings.GetApplicationSettings(_appPath, MainForm.Instance.CanOverwriteReadOnlyFiles)
            Catch ex As Exception
                Dim appVersion As Version = ApplicationFunctions.GetApplicationVersionPre52(_appPath)
                ' The fallback applies only when an older version can actually be read and it is
                ' below 5.2.0. For example, 5.1.3 is converted, while 5.2.0 or no readable version
                ' rethrows the original load failure.
                If IsNothing(appVersion) OrElse appVersion.CompareTo(New Version(5, 2, 0)) >= 0 Then
                    Throw ex
                Else
                    ' IS version is earlier than 5.2.0, migrate appinfo files
                    _appSettings = MigrateAppinfo_5_2_0()
                    _appSettings.PropertyTablePathSet(appInfoFile)
                    _appSettings.SetOptionValue("Directory", _appPath)
                    Dim appShortName As String = _appSettings.GetOptionString("Short_Name")
                    SessionState.Item("AppShortName") = appShortName

                    _appVersion = _appSettings.GetVersionAsVersion()

                    ' Need to move my.config to appinfo.xml
                    Dim configFile As String = SharedUtils.GetApplicationPath(String.Empty, appShortName & ".config")
                    If File.Exists(configFile) Then
                        MoveMyAppConfigToAppInfoXML()
                    End If
                End If
            End Try
            ' Whatever path was taken above, the loaded or converted settings become
            ' AppInfoSettings.Current, which the migration steps read through the shared instance.
            AppInfoSettings.ReplaceWith(_appSettings)
        End Sub

        Friend ReadOnly Property AlreadyUsedControlNames() As ArrayList
            Get
                Return _AlreadyUsedControlNames
            End Get
        End Property

        ''' <summary>
        ''' Fails at once if the folder does not exist. Loading order matters here: the session
        ''' state is cleared and the application directory stored before any settings are read,
        ''' because the path helpers and the settings loader work from that session entry.
        ''' </summary>
        Friend Sub New(ByVal appPath As String, ByVal messageDelegate As StatusMessageEventHandler)
            Dim parentFolder As String
            Dim sourceAppInfoFile As String
            Dim appInfoFile As String
            Dim appShortName As String
            If Not Directory.Exists(appPath) Then
                Dim message As String = "There is no application at " & appPath
                Throw New Exception(message)
            End If
            ' Leading and trailing backslashes are stripped; C:\Apps\MyApp gives the parent C:\Apps.
            appPath = appPath.Trim("\".ToCharArray())
            parentFolder = Path.GetDirectoryName(appPath)
            _appPath = appPath
            ' Clearing the session first keeps values from a previously opened application out of
            ' the path lookups that follow.
            ApplicationFunctions.ClearApplicationSessionState()
            SessionState.Item("AppDirectory") = appPath
            appInfoFile = SharedUtils.GetApplicationPath(String.Empty, "AppInfo.xml")
            sourceAppInfoFile = SharedUtils.GetApplicationPath("Source", "AppInfo.xml")
            If File.Exists(sourceAppInfoFile) Then
                CopyFile(sourceAppInfoFile, appInfoFile, True)
            End If
            Try
                _appSettings = AppInfoSettings.GetApplicationSettings(appPath, MainForm.Instance.CanOverwriteReadOnlyFiles)
            Catch ex As Exception
                Dim appVersion As Version = ApplicationFunctions.GetApplicationVersionPre52(appPath)
                ' A missing version or one at or above 5.2.0 means the load failure is real, so it
                ' is rethrown unchanged. Only older applications go on to have their AppInfo files
                ' converted.
                If IsNothing(appVersion) OrElse appVersion.CompareTo(New Version(5, 2, 0)) >= 0 Then
                    Throw ex
                End If
                ' IS version is earlier than 5.2.0, migrate appinfo files
                _appSettings = MigrateAppinfo_5_2_0()
                _appSettings.PropertyTablePathSet(appInfoFile)
                _appSettings.SetOptionValue("Directory", appPath)
                appShortName = _appSettings.GetOptionString("Short_Name")
                SessionState.Item("AppShortName") = appShortName
                _appVersion = _appSettings.GetVersionAsVersion()

                ' Need to move my.config to appinfo.xml
                Dim configFile As String = SharedUtils.GetApplicationPath(String.Empty, appShortName & ".config")
                If File.Exists(configFile) Then
                    MoveMyAppConfigToAppInfoXML()
                End If
            End Try
            ' The code language decides the source extension for the rest of the run. Any value
            ' other than C# leaves the default ".vb".
            cl = _appSettings.GetCodeLanguageFromString()
            If cl = System.Management.CodeLanguage.CSharp Then
                codeLang = ".cs"
            End If
            ' A Web Site project keeps shared code under App_Code, while other project types keep
            ' it at the root. For an application at D:\Work\Shop, the data-access folder is
            ' D:\Work\Shop\App_Code\Data Access Layer\Shared\ for a Web Site and D:\Work\Shop\Data
            ' Access Layer\Shared\ otherwise.
            If AppInfoSettings.Current.GetAppType() = SharedUtils.ApplicationProjectType.WebSite Then
                sharedFolder = _appPath & "\Shared\"
                appCodeSharedFolder = _appPath & "\App_Code\Shared\"
                dataSharedFolder = _appPath & "\App_Code\Data Access Layer\Shared\"
                businessSharedFolder = _appPath & "\App_Code\Business Layer\Shared\"
            Else
                sharedFolder = _appPath & "\Shared\"
                appCodeSharedFolder = _appPath & "\Shared\"
                dataSharedFolder = _appPath & "\Data Access Layer\Shared\"
                businessSharedFolder = _appPath & "\Business Layer\Shared\"
            End If
            AppInfoSettings.ReplaceWith(_appSettings)
            ' The short name is read again from the installed settings and stored in session, so
            ' it is set on both the normal path and the pre-5.2 fallback path.
            appShortName = AppInfoSettings.Current.GetOptionString("Short_Name")
            SessionState.Item("AppShortName") = appShortName
            _messageDelegate = messageDelegate
            ' Registers this instance with the main form so other parts of the Designer can reach
            ' the active migration.
            MainForm.Instance.CurrentMigrationUtils = Me
        End Sub

        ''' <summary>
        ''' Returns the page and control files whose component definition version is not greater
        ''' than the given version, which means equal versions are included. For example, with
        ''' 10.0.0 a definition at 10.0.0 is listed and one at 10.0.1 is skipped. Definitions of
        ''' type "page" map to ".aspx" and all others to ".ascx". Any definition that fails to load
        ''' is skipped silently.
        ''' </summary>
        Friend Shared Function GetCbfOlderThan(ByVal ver As Version) As String()
            Dim names As New ArrayList
            GetCbfFileNames(names)
            Dim cdf As Cdf.ComponentDefinition
            Dim cbfFiles As New List(Of String)
            For Each possibleCbfName As String In names
                If File.Exists(possibleCbfName) Then
                    Try
                        cdf = New Cdf.ComponentDefinition(possibleCbfName)
                        If Not IsNothing(cdf) Then
                            If cdf.GetVersion > ver Then
                                Continue For
                            End If
                            If cdf.GetSelfAttribute("Type").ToLowerInvariant = "page" Then
                                ' Replace changes every ".xml" in the path, not only the extension
                                ' at the end.
                                cbfFiles.Add(possibleCbfName.Replace(".xml", ".aspx"))
                            Else
                                cbfFiles.Add(possibleCbfName.Replace(".xml", ".ascx"))
                            End If
                        End If
                    Catch ex As Exception
                        Continue For
                    End Try
                End If
            Next
            Return cbfFiles.ToArray
        End Function

        ''' <summary>
        ''' In test mode it records every read-only file except ".scc" files and reports whether the
        ''' shared list has any entries. Otherwise it clears the read-only attribute on each file
        ''' instead of recording it. When the function reaches its end without returning True, it
        ''' returns False by default.
        ''' </summary>
        Private Function HasReadOnlyFiles() As Boolean
            Dim appDirectory As New DirectoryInfo(_appPath)
            Dim foundFiles() As FileInfo
            ' Searches the whole application tree recursively, so read-only files in every
            ' subfolder are handled.
            foundFiles = BaseClasses.Utils.FileUtils.FindFiles(appDirectory, "*", True)
            If foundFiles.Length > 0 Then
                For Each foundFile As FileInfo In foundFiles
                    If foundFile.IsReadOnly Then
                        If TestMode Then
                            If foundFile.Extension <> ".scc" Then
                                ReadOnlyFiles.Add(foundFile.FullName)
                            End If
                        Else
                            BaseClasses.Utils.FileUtils.SetFileReadOnly(foundFile.FullName, False)
                        End If
                    End If
                Next
                If ReadOnlyFiles.Count > 0 Then
                    Return True
                End If
            End If
        End Function

        ''' <summary>
        ''' The checks run from the cheapest layout test to the version test, and the first match
        ''' returns True. The first check also has a side effect: it replaces the root Web.config
        ''' with the one found under Source.
        ''' </summary>
        Friend Function IsMigrationRequired() As Boolean
            Try
                ' if Web.config exists in the Source folder, then this is probably a Visual Studio Web site project created using a previous version of Designer.
                ' Web.config files do not exist in source according to Microsoft file layout documentation but may exist in older Designer-generated application because of 
                ' how older Designer virtual applications are pointed to the Source subfolder.

                Dim expectedSourceWebConfig As String = Path.Combine(Path.Combine(_appPath, "Source"), "Web.config")
                Dim expectedWebConfig As String = Path.Combine(_appPath, "Web.config")
                If File.Exists(expectedSourceWebConfig) Then
                    If File.Exists(expectedWebConfig) Then
                        ' The root copy is deleted before the Source copy is written over it, so
                        ' the root ends up with the Source content even if the existing file was
                        ' protected.
                        DeleteFile(expectedWebConfig, True)
                    End If
                    CopyFile(expectedSourceWebConfig, expectedWebConfig, True)
                    Return True
                End If

                ' if Source directory exists, this is probably a Designer-generated web application
                Dim expectedSourceDir As String = Path.Combine(_appPath, "Source")
                Dim expectedSourceAppinfo As String = Path.Combine(expectedSourceDir, "AppInfo.xml")
                If Directory.Exists(expectedSourceDir) AndAlso File.Exists(expectedSourceAppinfo) Then
                    return True
                End If

                ' if OtherPages folder exists, this is probably a pre-1.5 application that should be migrated.
                Dim expectedOtherPagesDirectory As String = Path.Combine(_appPath, "OtherPages")
                If Directory.Exists(expectedOtherPagesDirectory) Then
                    Return True
                End If

                ' The layout checks above may already have returned True. For the rest, the stored
                ' version is refreshed here, and later migration steps rely on the value read at
                ' this point.
                _appVersion = _appSettings.GetVersionAsVersion()

                ' The revision is dropped so that builds of the same release compare as equal. For
                ' example, a Designer at 11.1.0.1234 is compared as 11.1.0, and an application at
                ' 11.1.0 needs no migration.
                Dim currentVersion As Version = New Version(doMigrate.Major, doMigrate.Minor, doMigrate.Build)

                If _appVersion < currentVersion Then
                    Return True
                End If

                Dim ns As String = AppInfoSettings.Current.GetOptionString("Namespace")
                ' A missing namespace option also forces migration, even when the version is
                ' current.
                If IsNothing(ns) Or IsNothing(_appVersion) Then
                    Return True
                End If

                Return False
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>
        ''' Returns False without touching any file when the Migration feature is not licensed.
        ''' Otherwise the result is that of the full migration.
        ''' </summary>
        Friend Function MigrateApplication() As Boolean
            If Not LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.Migration) Then
                Return False
            End If
            Return MigrateApplicationLicensed()
        End Function

        ''' <summary>What MigrateApplication does once Migration is licensed.</summary>
        Friend Function MigrateApplicationLicensed() As Boolean
            ' In test mode with overwriting allowed, nothing is changed and success is reported at
            ' once.
            If TestMode AndAlso MainForm.Instance.CanOverwriteReadOnlyFiles Then
                Return True
            End If

            ShowMigrationMessage("Application migration started...")
            ' Works as a progress marker. It is raised before each step, and the catch block
            ' reports its value as the error code, so a failure code of 6, for example, means the
            ' connection-string step failed. The steps from Migrate_10_1_0 to Migrate_11_1_0 all
            ' share code 50.
            Dim lastMigrateCount As Integer = 0
            Dim currentVersion As String = SharedUtils.GetVersionMajorMinorBuild

            Dim appDirectory As DirectoryInfo
            Dim foundFiles() As FileInfo
            Dim sccFile As FileInfo
            Dim scriptFolder As String
            Dim myTempVersion, versionToMoveCompilerCodeGenerator As Version
            Dim compiler As String
            Dim FrameworkVersion As String
            Try
                ShowMigrationMessage("Making application files writable...")

                ' In test mode, finding read-only files stops the migration with False and leaves
                ' them listed in ReadOnlyFiles. In normal mode they have just been made writable.
                If HasReadOnlyFiles() Then
                    Return False
                End If

                lastMigrateCount = 1

                ' Find all files that end with ".scc"
                appDirectory = New DirectoryInfo(_appPath)
                ' Source-control ".scc" files are made writable and then deleted, wherever they
                ' are in the application tree.
                foundFiles = BaseClasses.Utils.FileUtils.FindFiles(appDirectory, "*.scc", True)
                If foundFiles.Length > 0 Then
                    For Each sccFile In foundFiles
                        BaseClasses.Utils.FileUtils.SetFileReadOnly(sccFile.FullName, False)
                        File.Delete(sccFile.FullName)
                    Next
                End If

                lastMigrateCount = 2

                ' Test mode ends here, after the file-attribute work and before any content is
                ' changed.
                If TestMode Then
                    Return True
                End If

                scriptFolder = _appPath & "\Troubleshooting"

                ' Delete the troubleshooting wizard from migrated applications
                If Directory.Exists(scriptFolder) Then
                    ShowMigrationMessage("Deleting troubleshooting wizard folder...")
                    DeleteDirectory(scriptFolder, True)
                End If

                lastMigrateCount = 3

                myTempVersion = New Version(3, 2, 0)

                ' Applications older than 3.2.0 had no framework or compiler options. For example,
                ' an application at 3.1.5 gets framework 1.1 and the DEVENV compiler written into
                ' its settings.
                If _appVersion < myTempVersion Then
                    FrameworkVersion = DesignerSettings.GetFrameworkString(DesignerSettings.WhichFrameworkVersion.v1_1)
                    compiler = DesignerSettings.GetCompilerString(DesignerSettings.WhichCompilerValue.DEVENV)
                    AppInfoSettings.Current.SetOptionValue("FrameworkVersion", FrameworkVersion)
                    AppInfoSettings.Current.SetOptionValue("CompilerValue", compiler)
                End If

                lastMigrateCount = 4
                versionToMoveCompilerCodeGenerator = New Version(7, 0, 0)
                ' Applications below 7.0.0 are marked as Web Site projects. The same 7.0.0
                ' threshold is used again below to decide whether theme files are copied.
                If _appVersion < versionToMoveCompilerCodeGenerator Then
                    AppInfoSettings.Current.SetOptionValue("ApplicationType", "Web Site")
                End If

                lastMigrateCount = 5
                ' Web.config is backed up before the connection-string step and the version steps
                ' that edit it.
                BackupWebConfig()

                lastMigrateCount = 6
                MigrateConnectionStringForBefore_6_2_0()

                lastMigrateCount = 7
                ' The naming manager is restarted before table names are migrated to unique names.
                TableNamingManager.Restart()
                MigrateTableNameToTableUniqueName_10_0_0()
                lastMigrateCount = 8
                _ResourcesUpdated = False
                ' MigrateAll runs for every application regardless of version, before the ordered
                ' version steps.
                MigrateAll()
                lastMigrateCount = 9
                ' The version steps must stay in ascending order, because later steps can depend
                ' on changes made by earlier ones. Each is called unconditionally here and decides
                ' for itself whether it applies.
                Migrate_1_5()
                lastMigrateCount = 10
                Migrate_1_6_3()
                lastMigrateCount = 11
                Migrate_1_6_5()
                lastMigrateCount = 12
                Migrate_1_6_6()
                lastMigrateCount = 13
                Migrate_2_0_1()
                lastMigrateCount = 14
                Migrate_2_1_0()
                lastMigrateCount = 15
                Migrate_2_1_3()
                lastMigrateCount = 16
                Migrate_3_0()
                lastMigrateCount = 17
                Migrate_3_2()
                lastMigrateCount = 18
                Migrate_4_0_0()
                lastMigrateCount = 19
                Migrate_4_0_2()
                lastMigrateCount = 20
                Migrate_4_0_3()
                lastMigrateCount = 21
                Migrate_4_0_4()
                lastMigrateCount = 22
                Migrate_4_1_0()
                lastMigrateCount = 23
                Migrate_4_2_0()
                lastMigrateCount = 24
                MigrateAppWizardOptionsForBefore_9_0_0()
                MigrateAppWizardOptionsForBefore_11_0_0()
                lastMigrateCount = 25
                Migrate_4_2_1()
                lastMigrateCount = 26
                Migrate_4_3_0()
                lastMigrateCount = 27
                Migrate_5_0_0()
                lastMigrateCount = 28
                Migrate_5_1_0()
                lastMigrateCount = 29
                Migrate_5_2_0()
                lastMigrateCount = 30
                Migrate_5_2_1()
                lastMigrateCount = 31
                Migrate_6_0_0()
                lastMigrateCount = 32
                Migrate_6_1_0()
                lastMigrateCount = 33
                Migrate_6_2_0()
                lastMigrateCount = 34
                Migrate_7_0_0()
                lastMigrateCount = 35
                Migrate_7_0_1()
                lastMigrateCount = 36
                Migrate_7_0_2()
                lastMigrateCount = 37
                Migrate_7_1_0()
                lastMigrateCount = 38
                Migrate_7_1_1()
                lastMigrateCount = 39
                Migrate_8_0_0()
                lastMigrateCount = 40
                Migrate_8_0_1()
                lastMigrateCount = 41
                Migrate_8_0_2()
                lastMigrateCount = 42
                Migrate_9_0_0()
                lastMigrateCount = 43
                Migrate_9_0_1()
                lastMigrateCount = 44
                Migrate_9_1_0()
                lastMigrateCount = 45
                Migrate_9_1_1()
                lastMigrateCount = 46
                Migrate_10_0_0()
                lastMigrateCount = 47
                Migrate_10_0_1()
                lastMigrateCount = 48
                Migrate_10_0_2()
                lastMigrateCount = 49
                Migrate_10_0_3()
                lastMigrateCount = 50
                Migrate_10_1_0()
                Migrate_10_2_0()
                Migrate_10_2_1()
                Migrate_11_0_0()
                Migrate_11_0_1()
                Migrate_11_1_0()
                lastMigrateCount = 51
                ' After all version steps, the component definition versions, resource files,
                ' display names and option values are brought up to date, and then the base class
                ' reference.
                MigrateCBFVersion()
                lastMigrateCount = 52
                MigrarteResourceFiles()
                lastMigrateCount = 53
                MigrateAppInfoDisplayNameDescription()
                UpdateAppOptionsValue()
                lastMigrateCount = 54

                MigrateBaseClassesReference()
                lastMigrateCount = 55
                ' Test mode can stop here too, before the option migration, the forced
                ' regeneration and the theme work.
                If TestMode Then
                    Return True
                End If
                lastMigrateCount = 56
                MigrateOptions_10_0_0()

                lastMigrateCount = 57

                ' Sets the flag that makes the Designer regenerate every file, so the generated
                ' output matches the migrated definitions.
                AppInfoSettings.Current.SetOptionValue("RegenerateAll", "True")

                ReplaceThemeFile()

                ' <start> IS 6.0 Migration
                If _appVersion < versionToMoveCompilerCodeGenerator Then
                    Dim theme As String = CType(AppInfoSettings.Current.GetOptionValue("Theme"), String)
                    ' Theme files are copied only for applications below 7.0.0. Any files that
                    ' were copied are added to the shared read-only list.
                    Dim copiedThemeFiles As List(Of String) = AppWizardUtils.CopyThemeFiles(_appPath, theme, True, True, False, False, Nothing, False, MigrationUtils.TestMode) 
                    If Not copiedThemeFiles Is Nothing AndAlso copiedThemeFiles.Count > 0 Then
                        ReadOnlyFiles.AddRange(copiedThemeFiles)
                    End If

                End If
                lastMigrateCount = 58
                ' <End> IS 6.0 Migration

                DesignAndPreviewPage.IsDirty = True
            Catch ex As Exception
                ' Shows the progress marker together with the exception message, then rethrows the
                ' exception, so the caller still sees the failure.
                StatusMessage.Show(StatusMessage.MessageLevel.InternalError, "Error code: " + lastMigrateCount.ToString + ".  There was a problem migrating file: " + ex.Message)
                Throw ex
            End Try
            Return True
        End Function

#End Region

#Region "Migrate All Projects"

        ' This method will migrate files that need to be updated for all versions of IS
        '<MIGRATION>11.1.0
        Private Sub MigrateAll()

            ' Runs on every migration, whatever the stored version. It uses the root Web.config,
            ' which must exist, because it is read without checking.
            Dim webConfigFile As String = SharedUtils.GetApplicationPath(String.Empty, "Web.config")

            Dim webConfigContent As String = CommonUtils.ReadTextFile(webConfigFile)

            ' If a 404 or 500 error redirect still points to
            ' OtherPages/Internal_Server_Error.aspx, the page is created from the ".html" copy,
            ' but only when the ".aspx" page is missing and the ".html" file exists.
            If (webConfigContent.IndexOf("<error statusCode=""404"" redirect=""OtherPages/Internal_Server_Error.aspx"" />", System.StringComparison.InvariantCulture) >= 0) Or _
            (webConfigContent.IndexOf("<error statusCode=""500"" redirect=""OtherPages/Internal_Server_Error.aspx"" />", System.StringComparison.InvariantCulture) >= 0) Then
                ' copy the InternalServerError page
                Dim serverErrorAspxFile As String = SharedUtils.GetApplicationPath("OtherPages", "Internal_Server_Error.aspx")
                Dim serverErrorHtmlFile As String = SharedUtils.GetApplicationPath("OtherPages", "Internal_Server_Error.html")
                If (Not File.Exists(serverErrorAspxFile)) And File.Exists(serverErrorHtmlFile) Then
                    CopyFile(serverErrorHtmlFile, serverErrorAspxFile, True)
                End If
            End If

            ' make sure the new compilation batch files are in the app folder 
            '<VersionChecked>9.0.2</VersionChecked> 
            Dim batchFileContainer As String = ApplicationFunctions.GetApplicationProjectTemplatePath() & "\CompileApplication.bat"
            Dim batchFile As String = SharedUtils.GetApplicationPath(String.Empty, "CompileApplication.bat")
            If File.Exists(batchFileContainer) Then
                ' The compile batch file is always overwritten from the project template whenever
                ' the template has one, so edits made to it in the application are lost.
                CopyFile(batchFileContainer, batchFile, True)
                ShowMovedFileMessage(batchFileContainer, batchFile)
            End If

            Dim responseFileContainer As String = ApplicationFunctions.GetApplicationProjectTemplatePath() & "\CompileApplication.rsp"
            Dim responseFile As String = SharedUtils.GetApplicationPath(String.Empty, "CompileApplication.rsp")
            ' The response file is copied only when the application has none, so a customised one
            ' is kept. Outside test mode its read-only flag is cleared either way.
            If Not File.Exists(responseFile) Then
                CopyFile(responseFileContainer, responseFile, True)
                ShowMovedFileMessage(responseFileContainer, responseFile)
            End If
            If Not TestMode Then
                BaseClasses.Utils.FileUtils.SetFileReadOnly(responseFile, False)
            End If

            Dim minimumVersionForCodeLanguage As Version
            minimumVersionForCodeLanguage = New Version(2, 0, 0)
            ' Applications older than 2.0.0 had no code-language option, so both the application
            ' settings and the Designer settings are set to VB.
            If _appVersion < minimumVersionForCodeLanguage Then
                ' Code language wasn't in appinfo version prior to 2.0.0.  Set the app language to VB for all those applications
                AppInfoSettings.Current.SetOptionValue("CodeLanguage", DesignerSettings.GetCodeLanguageString(System.Management.CodeLanguage.VB))
                DesignerSettings.Current.CodeLanguage = System.Management.CodeLanguage.VB
            End If
        End Sub


#Region "Version 1.5.0"
        Private Sub Migrate_1_5()
            Dim migrateVersion As New Version(1, 5)

            ' The two-part version 1.5 has an undefined build of -1, so an application stored as
            ' 1.5.0 compares greater and is not updated here. Versions below 1.5, such as 1.4.9,
            ' are updated.
            If _appVersion <= migrateVersion Then
                Dim webConfigFile As String = SharedUtils.GetApplicationPath(String.Empty, "Web.config")
                Dim webConfigContent As String = CommonUtils.ReadTextFile(webConfigFile)
                Dim impersonationText As String = "    <!--  IDENTITY" & vbCrLf & _
                        "          Set Impersonate=""true"" to enable IIS to run this application under the credentials of the current user." & vbCrLf & _
                        "    -->" & vbCrLf & _
                        "    <identity impersonate=""true""/>" & vbCrLf

                ' Impersonation is added only when Web.config has no identity element at all and
                ' contains the exact Windows authentication tag. The identity block is inserted
                ' right after that tag, following a blank line.
                If webConfigContent.IndexOf("identity impersonate=", System.StringComparison.InvariantCulture) < 0 Then

                    ' See if our string exists in the original file
                    Dim originalAuthenticationText As String = "<authentication mode=""Windows"" />"

                    ' Do string replace and write out the new file content
                    If webConfigContent.IndexOf(originalAuthenticationText, System.StringComparison.InvariantCulture) >= 0 Then
                        webConfigContent = webConfigContent.Replace(originalAuthenticationText, originalAuthenticationText & vbCrLf & vbCrLf & impersonationText)
                        WriteFile(webConfigFile, webConfigContent, False)
                        ShowMigrationMessage("Added impersonation settings in " + webConfigFile)
                    End If
                End If
            End If
        End Sub
#End Region

#Region "Version 1.6.3"
        '<MigrationApply Version="1.6.3" />
        Private Sub Migrate_1_6_3()
            Dim migrateVersion As New Version(1, 6, 3)

            ' Applies to applications at or below 1.6.3. It rewrites one call in the sign-in
            ' control's code file to the newer method that removes the current request from
            ' navigation history.
            If _appVersion <= migrateVersion Then
                ' Update SignIn_Control.ascx
                Dim controlFile As String = SharedUtils.GetApplicationPath("OtherComponents", "SignIn_Control.safe.ascx.vb")
                Try
                    Dim content As String = CommonUtils.ReadTextFile(controlFile)
                    ' The search text includes the surrounding line breaks and the exact
                    ' indentation, so a line that has been re-indented or edited is left
                    ' unchanged.
                    Dim searchText As String = vbCrLf & "        CType(Me.Page, BasePage).GetSessionNavigationHistory().RemoveRequests(1)" & vbCrLf
                    Dim replaceText As String = vbCrLf & "        CType(Me.Page, BasePage).RemoveCurrentRequestFromSessionNavigationHistory()" & vbCrLf

                    If content.IndexOf(searchText, System.StringComparison.InvariantCulture) >= 0 Then
                        content = content.Replace(searchText, replaceText)
                        WriteFile(controlFile, content, False)
                        ShowMigrationMessage("Changed the file " + controlFile)
                    End If
                Catch ex As ArgumentException
                    ' An argument error whose message ends in "does not exist" is treated as a
                    ' missing control file and ignored. Any other argument error is raised again
                    ' as a new ArgumentException that keeps only the message.
                    If Not ex.Message.EndsWith("does not exist", System.StringComparison.InvariantCulture) Then
                        Throw New ArgumentException(ex.Message)
                    End If
                End Try
            End If

        End Sub

#End Region


#End Region

    End Class

#End Region

End Namespace
