Imports System.IO
Imports System.Exception
Imports System.Runtime.InteropServices

Imports BaseClasses
Imports BaseClasses.Utils
Imports BaseClasses.Data
Imports BaseClasses.Utils.StringUtils

Imports GalvaVik.Designer
Imports GalvaVik.DesignerUI.Main

Namespace DesignerUI

    ''' <summary>
    ''' Runs up to three steps in order: code language conversion, framework migration and solution
    ''' file version migration. Each step compares its target with AppInfoSettings.Current and is
    ''' skipped when they are equal.
    ''' </summary>
    Friend Class CodeChangeThread

        ' This class was created so that the duplicated code for changing code language and changing framework version that was placed
        ' in AppWizard could be moved out
        Friend Sub New(ByVal newLangCode As System.Management.CodeLanguage, _
                       ByVal newFramework As DesignerSettings.WhichFrameworkVersion, _
                       ByVal theme As String, _
                       ByVal schemaMgr As SchemaManagement.SchemaManager, _
                       ByVal predefinedMgr As PredefinedPageManger, _
                       ByVal tablesToProcessList As ArrayList, _
                       ByVal updateAppInfoForEditMode As AppWizard.UpdateAppInfoForEditModeDelegate, _
                       ByVal finalWork As AppWizard.FinalWorkDelegate, _
                       ByVal buildDlg As BuildStatusDialog, _
                       ByVal run As Boolean, _
                       Optional ByVal appWiz As AppWizard = Nothing, _
                       Optional ByVal vsForSolutionFile As String = "")

            _newLangCode = newLangCode
            _newFramework = newFramework
            _theme = theme
            _schemaMgr = schemaMgr
            _predefinedMgr = predefinedMgr
            _tablesToProcessList = tablesToProcessList
            _updateAppInfoForEditMode = updateAppInfoForEditMode
            _finalWork = finalWork
            _buildDlg = buildDlg
            _run = run
            _appWiz = appWiz
            _vsForSolutionFile = vsForSolutionFile
        End Sub

        ''' <summary>
        ''' Each comparison reads AppInfoSettings.Current at the moment it runs. A language change
        ''' therefore cannot suppress the later framework or solution checks.
        ''' </summary>
        Friend Sub Start()
            Try
                If _newLangCode <> AppInfoSettings.Current.GetCodeLanguageFromString Then
                    ' user selected different code language, so convert code
                    ' Keep track of number of files before conversion for comparison later.
                    Dim numFilesBefore As Integer = FileUtils.FindFiles(New DirectoryInfo(SharedUtils.GetApplicationDirectory()), "*.html", True).Length

                    ' close project
                    If AppInfoSettings.Current.GetAppType <> SharedUtils.ApplicationProjectType.WebSite Then
                        ' Only non-Web project types have their solution closed before the files
                        ' are rewritten.
                        VS2005SolutionFile.CloseSolution(False)
                    End If

                    _buildDlg.ShowStatusMessage(New StatusMessageEventArgs("Preparing to migrate application...", StatusMessage.MessageLevel.Information, StatusMessage.MessagePriority.Normal))

                    DeploymentTools.ConvertApplicationCodeLanguage(_newLangCode, _buildDlg)

                    ' ToFlush is set through the StateManager type, not the instance. It is set
                    ' only when both the main form and its current state manager exist.
                    If Not MainForm.Instance Is Nothing Then
                        If Not MainForm.Instance.CurrentStateManager Is Nothing Then
                            ' set StateManager.ToFlush to true so the state manager is flushed the next time a page is viewed
                            StateManager.ToFlush = True
                        End If
                    End If

                    ' set code language to the new code language
                    If _appWiz Is Nothing Then
                        ' With no wizard, the current application settings are updated. Otherwise
                        ' only the wizard's AISettings receive the new language.
                        AppInfoSettings.Current.SetOptionValue("CodeLanguage", _newLangCode, Nothing, Designer.Cdf.Constants.DeviceSizeEnum.Large)
                    Else
                        _appWiz.AISettings.SetOptionValue("CodeLanguage", _newLangCode, Nothing, Designer.Cdf.Constants.DeviceSizeEnum.Large)
                    End If

                    ' update Web.sitemap - it will not change the Web.sitemap if there is no SetLanguage page in that app
                    ApplicationFunctions.UpdateMenuForSetLanguagePage(SharedUtils.GetApplicationDirectory())
                End If

                If _newFramework <> AppInfoSettings.Current.GetFrameworkFromString Then
                    ' user selected different framework, so migrate to new framework
                    ' Keep track of number of files before conversion for comparison later.
                    Dim numFilesBefore As Integer = FileUtils.FindFiles(New DirectoryInfo(SharedUtils.GetApplicationDirectory()), "*.html", True).Length

                    _buildDlg.ShowStatusMessage(New StatusMessageEventArgs("Preparing to migrate application...", StatusMessage.MessageLevel.Information, StatusMessage.MessagePriority.Normal))

                    Dim appDir As String = SharedUtils.GetApplicationDirectory()
                    Dim messageHandler As StatusMessageEventHandler = AddressOf StatusMessageHandler
                    Dim migUtils As MigrationUtils
                    ' Reuses the main form's MigrationUtils when there is one. Otherwise a new one
                    ' is rooted at the application directory.
                    migUtils = MainForm.Instance.CurrentMigrationUtils

                    If IsNothing(migUtils) Then
                        migUtils = New MigrationUtils(appDir, Nothing)
                    End If

                    ' Routes migration progress through StatusMessageHandler, which replaces any
                    ' handler already set on a reused instance.
                    migUtils.MessageHandler = messageHandler

                    ' keep track of whether the read only files (through TestMode) could potentially be overwritten
                    Dim couldOverwriteReadOnlyFiles As Boolean = MainForm.Instance.CanOverwriteReadOnlyFiles

                    ' first try through test mode for frameworks
                    MigrationUtils.TestMode = Not couldOverwriteReadOnlyFiles
                    ' empty out list of read only files
                    MigrationUtils.ReadOnlyFiles.Clear()
                    migUtils.MigrateFramework(_newFramework)

                    ' TestMode is True only when the main form could not overwrite read-only
                    ' files. In that case the first pass only gathered ReadOnlyFiles, and a
                    ' second, real pass follows. When overwriting was already allowed, the single
                    ' pass above was the real one and no prompt appears.
                    If MigrationUtils.TestMode = True Then
                        MigrationUtils.TestMode = False

                        If MigrationUtils.ReadOnlyFiles.Count = 0 Then
                            'no read only files now since previous changes created files
                            migUtils.MigrateFramework(_newFramework)
                        Else
                            'remove duplicates first
                            PageBuilder.PageUtils.EliminateDuplicatesAndSort(MigrationUtils.ReadOnlyFiles)
                            'get the warning text for the read only files
                            Dim messages As String() = PageBuilder.PageUtils.GetTextForReadOnlyWarningMultipleFilesOverwriteOption("overwrite")

                            ' Three button captions are passed to the overwrite box. Its
                            ' DialogResult selects the branch below.
                            Dim choices As String() = {"Overwrite", "", "Cancel"}
                            Dim btnsForOverwrite As New ButtonsForOverwriteMessageBox(choices)
                            Dim res As DialogResult
                            Dim overwriteDlg As New OverwriteMessageBox(messages(0), _
                                                                        messages(1), _
                                                                        MigrationUtils.ReadOnlyFiles, "Overwrite?", btnsForOverwrite)

                            res = overwriteDlg.ShowDialog()
                            overwriteDlg.Dispose()
                            ' Only Cancel and Yes are handled. Any other result skips the second
                            ' migration and continues to the sitemap update without throwing.
                            Select Case res
                                Case DialogResult.Cancel
                                    MigrationUtils.ReadOnlyFiles.Clear()
                                    ' This message is reused for framework and solution-file
                                    ' cancels because the catch block matches on this exact text.
                                    ' ReadOnlyFiles is shared, so it is cleared before leaving.
                                    Throw New Exception("Unable to change application code language.")
                                Case DialogResult.Yes
                                    migUtils.MigrateFramework(_newFramework)
                            End Select
                        End If
                    End If

                    ' update Web.sitemap to include SetLanguage page or not
                    ApplicationFunctions.UpdateMenuForSetLanguagePage(SharedUtils.GetApplicationDirectory())
                End If

                ' User selected a different visual studio for solution file version
                If _vsForSolutionFile <> AppInfoSettings.Current.GetVSForSolutionFileSetting() Then
                    ' Only migrate this setting if the framework matches the application's framework
                    If _newFramework = AppInfoSettings.Current.GetFrameworkFromString Then
                        ' Runs only when the requested framework equals the current setting. A
                        ' framework change made in the same run therefore leaves the solution file
                        ' version untouched.
                        _buildDlg.ShowStatusMessage(New StatusMessageEventArgs("Preparing to migrate application...", StatusMessage.MessageLevel.Information, StatusMessage.MessagePriority.Normal))

                        Dim appDir As String = SharedUtils.GetApplicationDirectory()
                        Dim messageHandler As StatusMessageEventHandler = AddressOf StatusMessageHandler
                        Dim migUtils As MigrationUtils
                        migUtils = MainForm.Instance.CurrentMigrationUtils

                        If IsNothing(migUtils) Then
                            migUtils = New MigrationUtils(appDir, Nothing)
                        End If

                        migUtils.MessageHandler = messageHandler

                        ' keep track of whether the read only files (through TestMode) could potentially be overwritten
                        Dim couldOverwriteReadOnlyFiles As Boolean = MainForm.Instance.CanOverwriteReadOnlyFiles

                        ' first try through test mode
                        MigrationUtils.TestMode = Not couldOverwriteReadOnlyFiles
                        ' empty out list of read only files
                        MigrationUtils.ReadOnlyFiles.Clear()
                        migUtils.MigrateSolutionFile(_vsForSolutionFile)

                        ' Uses the same two-pass pattern as the framework migration. The first
                        ' pass only collects read-only files when overwriting is not already
                        ' allowed.
                        If MigrationUtils.TestMode = True Then
                            MigrationUtils.TestMode = False

                            If MigrationUtils.ReadOnlyFiles.Count = 0 Then
                                'no read only files now since previous changes created files
                                migUtils.MigrateSolutionFile(_vsForSolutionFile)
                            Else
                                'remove duplicates first
                                PageBuilder.PageUtils.EliminateDuplicatesAndSort(MigrationUtils.ReadOnlyFiles)
                                'get the warning text for the read only files
                                Dim messages As String() = PageBuilder.PageUtils.GetTextForReadOnlyWarningMultipleFilesOverwriteOption("overwrite")

                                Dim choices As String() = {"Overwrite", "", "Cancel"}
                                Dim btnsForOverwrite As New ButtonsForOverwriteMessageBox(choices)
                                Dim res As DialogResult
                                Dim overwriteDlg As New OverwriteMessageBox(messages(0), _
                                                                            messages(1), _
                                                                            MigrationUtils.ReadOnlyFiles, "Overwrite?", btnsForOverwrite)

                                res = overwriteDlg.ShowDialog()
                                overwriteDlg.Dispose()
                                ' Only Cancel and Yes are handled here as well. Other results
                                ' leave the solution file unmigrated without an error.
                                Select Case res
                                    Case DialogResult.Cancel
                                        MigrationUtils.ReadOnlyFiles.Clear()
                                        Throw New Exception("Unable to change application code language.")
                                    Case DialogResult.Yes
                                        migUtils.MigrateSolutionFile(_vsForSolutionFile)
                                End Select
                            End If
                        End If
                    End If
                End If

            Catch ex As Exception
                ' Only the cancel exception is rethrown, and it is recognised by its exact message
                ' text. Any other exception ends Start without reaching the caller. The text here
                ' must stay identical to the two Throw statements.
                If ex.Message = "Unable to change application code language." Then
                    Throw ex
                End If
            End Try

        End Sub

        Private Sub StatusMessageHandler(ByVal sender As Object, ByVal e As StatusMessageEventArgs)
            ' Status messages reach the build dialog only while _processingDone is False.
            If Not _processingDone Then
                _buildDlg.ShowStatusMessage(e)
            End If
        End Sub

#Region "Member Variables"
        Private _processingDone As Boolean = False
        Private _newLangCode As System.Management.CodeLanguage
        Private _newFramework As DesignerSettings.WhichFrameworkVersion
        Private _theme As String
        Private _schemaMgr As SchemaManagement.SchemaManager
        Private _predefinedMgr As PredefinedPageManger
        Private _tablesToProcessList As ArrayList
        Private _run As Boolean
        Private _finalWork As AppWizard.FinalWorkDelegate
        Private _showErrorMsg As AppWizard.ShowErrorMsgDelegate
        Private _updateAppInfoForEditMode As AppWizard.UpdateAppInfoForEditModeDelegate
        Private _buildDlg As BuildStatusDialog
        Private _appWiz As AppWizard
        Private _vsForSolutionFile As String

#End Region

    End Class

End Namespace
