' Finishes the application wizard. It either creates a new application or applies the wizard's
' changes to the open one, and then starts page generation for the chosen tables. The constructor
' only stores the wizard's choices and callbacks. Start then runs everything else in a fixed
' order: the settings swap for a new app, detection of a type or SharePoint version change,
' creation (new apps) or conversion and code, framework or Visual Studio change (edits), the
' theme, the edit-mode options, the layout folder, and finally ProcessAddTables. The work itself
' is handed to AppInfoThread, CodeChangeThread and TableSelectionThread objects, and main-form
' delegates run through MainForm.Instance.Invoke.
Imports System.IO
Imports System.Management
Imports GalvaVik.Designer.AppInfoSettings
Imports GalvaVik.Designer.DesignerSettings
Imports GalvaVik.Designer.UserPrefs
Imports GalvaVik.Designer.StatusMessage
Imports GalvaVik.Designer.SharedUtils
Imports GalvaVik.Designer
Imports SharePointType = GalvaVik.Designer.SharedUtils.SharePointType

Namespace DesignerUI
Friend Class FinishProcessor
#Region "Members"
    ''' <summary>
    ''' True for a new application; it chooses creation over edit in Start and gates the validation
    ''' in ProcessAppCreation.
    ''' </summary>
    Private _creatingNewApp As Boolean
    Private _appWiz As AppWizard

    Private _appName As String
    Private _appNameSpace As String
    Private _applicationType As String
    ''' <summary>
    ''' Starts as an empty string, and the constructor replaces it only with a non-empty value, so
    ''' it is never Nothing; empty means no SharePoint version was chosen.
    ''' </summary>
    Private _spType As String = ""
    Private _directoryName As String
    Private _virtualDirectoryName As String
    Private _newCodeLang As CodeLanguage
    Private _newFramework As WhichFrameworkVersion
    Private _formatting As String
    Private _messages As String
    Private _isRightToLeftLanguage As Boolean
    Private _compiler As WhichCompilerValue
    ''' <summary>
    ''' Can be overwritten in Start with the application's saved GenerateStoredProcedures option
    ''' (default True) when an edit changes the application type.
    ''' </summary>
    Private _generateStoredProcedures As Boolean
    Private _generateEntityFramework As Boolean
    Private _multiLingual As Boolean
    Private _selectedLanguages As ArrayList
    Private _theme As String

    ''' <summary>
    ''' Not set by the constructor; Start copies both managers from the wizard just before the
    ''' theme, conversion and table steps that pass them on.
    ''' </summary>
    Private _schemaMgr As SchemaManagement.SchemaManager
    Private _predefinedMgr As PredefinedPageManger
    ''' <summary>
    ''' Start clears this list when an edit changes the application type, so the page thread then
    ''' receives an empty list.
    ''' </summary>
    Private _tablesToProcessList As ArrayList
    ''' <summary>
    ''' Holds the constructor's pagesPerTableToCreate table, which is passed as is to
    ''' TableSelectionThread.
    ''' </summary>
    Private _panelTemplatesPerPage As Hashtable

    ''' <summary>
    ''' Ends the wizard; the cancel, validation and failed-thread exits of ProcessAppCreation all
    ''' call it with the same arguments.
    ''' </summary>
    Private _finalWork As AppWizard.FinalWorkDelegate
    Private _showErrorMsg As AppWizard.ShowErrorMsgDelegate
    Private _updateAppInfoForEditMode As AppWizard.UpdateAppInfoForEditModeDelegate
    ''' <summary>
    ''' ProcessThemeChange runs this on the main form's thread, with the build dialog as its only
    ''' argument.
    ''' </summary>
    Private _processThemeChange As PageStyleStep.ProcessThemeChangeDelegate

    Private _run As Boolean
    Private _buildDlg As BuildStatusDialog
    Private _vsForSolutionFile As String


#End Region

#Region "Private Methods"
    ''' <summary>
    ''' Starts page generation with the current managers, so it must run after Start has copied
    ''' _schemaMgr and _predefinedMgr from the wizard. An error while building or starting the
    ''' thread is shown through WizardUtils.ShowError with the exception text and is not rethrown.
    ''' </summary>
    Friend Sub ProcessAddTables()
        Try
            ' The fifth argument is passed as Nothing.
            Dim pageThread As New TableSelectionThread(_creatingNewApp, _schemaMgr, _predefinedMgr, _tablesToProcessList, Nothing, _
                                                       _panelTemplatesPerPage, _finalWork, _buildDlg, _showErrorMsg, _appWiz, _run)
            pageThread.Start()
        Catch ex As Exception
            WizardUtils.ShowError(Nothing, "Application Wizard", "There was an error creating the application. The error was " & ex.Message)
        End Try
    End Sub
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Only copies arguments into fields; nothing is validated or started until Start runs.
    ''' </summary>
    Friend Sub New(ByVal creatingNewApp As Boolean, ByVal appWiz As AppWizard, _
                   ByVal newCodeLang As CodeLanguage, ByVal newFramework As WhichFrameworkVersion, _
                   ByVal appName As String, ByVal appNameSpace As String, ByVal appType As String, ByVal directoryName As String, ByVal virtualDirectoryName As String, _
                   ByVal formatting As String, ByVal messages As String, ByVal isRightToLeftLanguage As Boolean, ByVal compiler As WhichCompilerValue, _
                   ByVal generateStoredProcedures As Boolean, _
                   ByVal generateEntityFramework As Boolean, _
                   ByVal multiLingual As Boolean, _
                   ByVal selectedLanguages As ArrayList, ByVal theme As String, _
                   ByVal tablesToProcessList As ArrayList, ByVal pageTemplatesToCreate As PanelTemplate(), ByVal pagesPerTableToCreate As Hashtable, _
                   ByVal processThemeChange As PageStyleStep.ProcessThemeChangeDelegate, _
                   ByVal finalWork As AppWizard.FinalWorkDelegate, _
                   ByVal showErrorMsg As AppWizard.ShowErrorMsgDelegate, _
                   ByVal updateAppInfoForEditMode As AppWizard.UpdateAppInfoForEditModeDelegate, _
                   ByVal buildDlg As BuildStatusDialog, _
                   ByVal run As Boolean, _
                   ByVal vsForSolutionFile As String, _
                   Optional ByVal spType As String = "")

        _creatingNewApp = creatingNewApp
        _appWiz = appWiz

        _newCodeLang = newCodeLang
        _newFramework = newFramework
        _appName = appName
        _appNameSpace = appNameSpace
        _applicationType = appType
        If Not String.IsNullOrEmpty(spType) Then
            _spType = spType
        End If
        _directoryName = directoryName
        _virtualDirectoryName = virtualDirectoryName
        _formatting = formatting
        _messages = messages
        _isRightToLeftLanguage = isRightToLeftLanguage
        _compiler = compiler
        _generateStoredProcedures = generateStoredProcedures
        _generateEntityFramework = generateEntityFramework
        _multiLingual = multiLingual
        _selectedLanguages = selectedLanguages

        _tablesToProcessList = tablesToProcessList
        _panelTemplatesPerPage = pagesPerTableToCreate

        _theme = theme

        _finalWork = finalWork
        _showErrorMsg = showErrorMsg
        _updateAppInfoForEditMode = updateAppInfoForEditMode
        _processThemeChange = processThemeChange
        _buildDlg = buildDlg
        _run = run
        _vsForSolutionFile = vsForSolutionFile
    End Sub


#End Region

#Region "Main Method"
    Friend Sub Start()
        Dim frmMain As Main.MainForm = Main.MainForm.Instance
        ' A new application's settings, which the wizard kept aside until now, become the current ones.
        If _creatingNewApp Then AppInfoSettings.ReplaceWith(_appWiz.AISettings)
        ' True only when editing and either the project type changes or, for a SharePoint
        ' application, the SharePoint version changes; a new application is never converted.
        Dim convert As Boolean = False
        Dim oldType As ApplicationProjectType = AppInfoSettings.Current.GetAppType()
        Dim newType As ApplicationProjectType = GetAppTypeNum(_applicationType)
        Dim oldSpType As SharePointType = AppInfoSettings.Current.GetSPType()
        ' Defaults to SP2007, so a SharePoint application edited with no version chosen compares
        ' against SP2007. For example, an SP2007 application with an empty _spType gives no
        ' conversion, while an _spType naming SP2010 sets convert.
        Dim newSPType As SharePointType = SharePointType.SP2007

        If Not _creatingNewApp Then
            If oldType <> newType Then
                convert = True
                ' A type change discards the table selection and reloads the stored-procedure
                ' option from the application, so the conversion is not combined with new pages
                ' for those tables.
                _tablesToProcessList.Clear()
                _generateStoredProcedures = AppInfoSettings.Current.GetOptionBoolean("GenerateStoredProcedures", Nothing, True)
            ElseIf oldType = ApplicationProjectType.WebApplicationForSharePoint Then
                If Not String.IsNullOrEmpty(_spType) Then
                    newSPType = GetSPTypeNum(_spType)
                End If
                If oldSpType <> newSPType Then
                    convert = True
                End If
            End If
        End If

        ' Stops IntelliSense loading and resets the message window before any creation or
        ' conversion work begins.
        frmMain.DotNetProjectResolver.StopIntellisenseLoading()
        frmMain.statusManager.AutoShowMessageWindow = True
        frmMain.ClearMessage()
        Dim saved As Boolean = False
        If _creatingNewApp Then
            ' For a new app, nothing below runs unless creation succeeded.
            saved = ProcessAppCreation()
        End If
        If Not _creatingNewApp OrElse saved Then
            ' Both managers are taken here, after creation and before the theme step, the code
            ' change threads and ProcessAddTables that use them.
            _schemaMgr = _appWiz.SchemaMgr
            _predefinedMgr = _appWiz.PredefinedMgr
            ' A False result comes only from the code-language exception, and it abandons the rest
            ' of Start, including table generation.
            If ProcessThemeChange() = False Then
                Return
            End If
            ' The designer settings take the wizard's type, and its SharePoint version when one
            ' was chosen, before any conversion runs.
            DesignerSettings.Current.ApplicationType = GetAppTypeNum(_applicationType)
            If Not String.IsNullOrEmpty(_spType) Then
                DesignerSettings.Current.SharePointType = GetSPTypeNum(_spType)
            End If
            If Not _creatingNewApp Then
                Try
                    If convert Then
                        ' The converter is chosen by the old type: a web site can become a .NET or
                        ' SharePoint web application, a .NET web application a SharePoint one, and
                        ' a SharePoint 2007 application a 2010 one. Any other pair makes no
                        ' converter call.
                        Select Case (oldType)
                            Case ApplicationProjectType.WebSite
                                If newType = ApplicationProjectType.WebApplicationForDotNet Then
                                    ConvertApplications.ConvertWStoWAP()
                                ElseIf newType = ApplicationProjectType.WebApplicationForSharePoint Then
                                    ConvertApplications.ConvertWSToWAPSP()
                                    ' Going from a web site to SharePoint 2010 takes two calls:
                                    ' the conversion to a SharePoint web application, then the
                                    ' 2007-to-2010 conversion.
                                    If Not String.IsNullOrEmpty(_spType) AndAlso GetSPTypeNum(_spType) = SharePointType.SP2010 Then
                                        ConvertApplications.ConvertWAPSP2007ToWAPSP2010()
                                    End If
                                End If
                            Case ApplicationProjectType.WebApplicationForDotNet
                                If newType = ApplicationProjectType.WebApplicationForSharePoint Then
                                    If Not String.IsNullOrEmpty(_spType) Then
                                        Select Case (GetSPTypeNum(_spType))
                                            Case SharePointType.SP2007
                                                ConvertApplications.ConvertWAPToWAPSP()
                                            Case SharePointType.SP2010
                                                ConvertApplications.ConvertWAPToWAPSP2010()
                                            ' Any other SharePoint version makes no conversion.
                                            Case Else
                                        End Select
                                    Else
                                        ' With no version chosen, the SharePoint 2007 conversion
                                        ' is used.
                                        ConvertApplications.ConvertWAPToWAPSP()
                                    End If
                                End If
                            Case ApplicationProjectType.WebApplicationForSharePoint
                                If oldSpType = SharePointType.SP2007 AndAlso newSPType = SharePointType.SP2010 Then
                                    ConvertApplications.ConvertWAPSP2007ToWAPSP2010()
                                End If
                        End Select

                        ' The type is read back from the current settings rather than taken from
                        ' newType; web sites skip the project file update.
                        Dim appType As ApplicationProjectType = AppInfoSettings.Current.GetAppType()
                        If appType <> ApplicationProjectType.WebSite Then
                            'Update VS Project File with correct Image References
                            Dim vsSolutionFile As VS2005SolutionFile = VS2005SolutionFile.Instance
                            Dim vsProjectFile As VS2005ProjectFile = vsSolutionFile.MainProject
                            vsProjectFile.UpdateImageReferences()
                        End If

                    Else
                        ' Without a type conversion, the code language, framework and Visual
                        ' Studio version changes are applied instead.
                        ProcessAppInfoAndCodeChange()
                    End If
                Catch ex As Exception
                    ' Only these two messages stop Start here, after closing the status dialog on
                    ' the main form's thread. Any other exception is swallowed, and the edit goes
                    ' on to ProcessAppInfoForEditMode and table generation.
                    If ex.Message = "Unable to change application code language." Then
                        Main.MainForm.Instance.Invoke(Main.MainForm.Instance.RaiseCloseStatusDialogEvent, Nothing)
                        Exit Sub
                    ElseIf ex.Message.Equals(ConvertApplications.WebSiteConversionErrorMsg) AndAlso Not String.IsNullOrEmpty(ex.Message) Then
                        Main.MainForm.Instance.Invoke(Main.MainForm.Instance.RaiseCloseStatusDialogEvent, Nothing)
                        Exit Sub
                    End If
                    'Do nothing for now.
                End Try
                ' Runs on every edit that was not stopped, whether or not a conversion happened,
                ' so the step options are written after the type and code have changed.
                ProcessAppInfoForEditMode()
            End If
            ' The folder chosen in "Create pages in" (the application folder: none) places the pages made now.
            AppInfoSettings.Current.SetOptionValue("LayoutFileLocation", If(_appWiz.Step6.cmbCreatePagesIn.SelectedIndex > 0, _appWiz.Step6.cmbCreatePagesIn.Text, ""), Nothing, Cdf.Constants.DeviceSizeEnum.Large)
            ' Reached by every edit that was not stopped and by every successful creation.
            ProcessAddTables()
        End If

        ' Only after a successful creation are the new project's image references updated, as the
        ' edit path does after a conversion; web sites again skip this.
        If saved Then
            Dim appType As ApplicationProjectType = AppInfoSettings.Current.GetAppType()
            If appType <> ApplicationProjectType.WebSite Then
                'Update VS Project File with correct Image References
                Dim vsSolutionFile As VS2005SolutionFile = VS2005SolutionFile.Instance
                Dim vsProjectFile As VS2005ProjectFile = vsSolutionFile.MainProject
                vsProjectFile.UpdateImageReferences()
            End If
        End If


    End Sub
#End Region

#Region "Private Methods"
    ''' <summary>
    ''' Returns True once the creation thread has finished. Returns False when the user cancels or
    ''' validation fails, and _finalWork has then already been called.
    ''' </summary>
    Private Function ProcessAppCreation() As Boolean
        ' Validation messages are gathered so that all problems appear together in one dialog
        ' instead of stopping at the first.
        Dim errorMessages As New ArrayList(10)
        Dim validateMsg As String = ""
        Dim success As Boolean

        If _creatingNewApp Then
            ' Each framework check only warns: accepting continues without that framework, and
            ' declining ends the wizard through _finalWork. On this path _predefinedMgr is still
            ' Nothing, because Start copies it from the wizard only after creation returns.
            If _newFramework = WhichFrameworkVersion.v4_5 AndAlso Not CommonUtils.IsFramework45Installed() Then
                If Not WizardUtils.ShowConfirm(Nothing, ".NET Framework 4.5 Not Installed", "You will not be able to compile and run the application because the .NET Framework 4.5 is not installed.  Would you like to continue?") Then
                    _appWiz.Cursor = Cursors.Default
                    _finalWork(_predefinedMgr, 1, False, False, False, False, Nothing, Nothing)
                    Return False
                End If
            End If
            If _newFramework = WhichFrameworkVersion.v4_0 AndAlso Not CommonUtils.IsFramework40Installed() Then
                If Not WizardUtils.ShowConfirm(Nothing, ".NET Framework 4.0 Not Installed", "You will not be able to compile and run the application because the .NET Framework 4.0 is not installed.  Would you like to continue?") Then
                    _appWiz.Cursor = Cursors.Default
                    _finalWork(_predefinedMgr, 1, False, False, False, False, Nothing, Nothing)
                    Return False
                End If
            End If
            If _newFramework = WhichFrameworkVersion.v3_5 AndAlso Not CommonUtils.IsFramework35Installed() Then
                If Not WizardUtils.ShowConfirm(Nothing, ".NET Framework 3.5 Not Installed", "You will not be able to compile and run the application because the .NET Framework 3.5 is not installed.  Would you like to continue?") Then
                    _appWiz.Cursor = Cursors.Default
                    _finalWork(_predefinedMgr, 1, False, False, False, False, Nothing, Nothing)
                    Return False
                End If
            End If
            If _creatingNewApp Then
                validateMsg = AppWizardUtils.ValidateAppName(_appWiz.Step6.txtAppName.Text)
                If validateMsg <> "" Then
                    errorMessages.Add(validateMsg)
                End If
                validateMsg = AppWizardUtils.ValidateDirectory(_appWiz.Step6.txtAppDirectory.Text, False)
                If validateMsg <> "" Then
                    errorMessages.Add(validateMsg)
                    'This next test actually gets run here and not in the step 4 code since the tests for all the monkies, nums, etc. are here 
                ElseIf errorMessages.Count = 0 AndAlso Directory.Exists(_appWiz.Step6.txtAppDirectory.Text) AndAlso Directory.GetDirectories(_appWiz.Step6.txtAppDirectory.Text).Length > 0 Then
                    validateMsg = _appWiz.Step6.DirectoryName & " already exists.  Do you wish to overwrite the contents of this folder?"
                    ' A folder that already holds a designer application is refused outright.
                    ' Otherwise a declined overwrite is recorded as an error using the question
                    ' text, and an accepted one deletes the folder recursively.
                    If AppWizardUtils.IsDesignerApp(_appWiz.Step6.txtAppDirectory.Text, _appWiz.Step6.AppName) Then
                        Dim errMsg As String = "The application folder " & _appWiz.Step6.txtAppDirectory.Text & " contains an GalvaVik Designer application.  Open the application to edit it or choose a different folder to create a new application."
                        errorMessages.Add(errMsg)
                    ElseIf Not WizardUtils.ShowConfirm(_appWiz.Parent, "Application Wizard", validateMsg) Then
                        errorMessages.Add(validateMsg)
                        _appWiz.Cursor = Cursors.Default
                    Else
                        Try
                            Directory.Delete(_appWiz.Step6.txtAppDirectory.Text, True)
                        Catch e As Exception
                            ' A failed delete becomes a validation error instead of an exception,
                            ' so creation stops with the other messages.
                            errorMessages.Add("Failed to overwrite the folder " & _appWiz.Step6.txtAppDirectory.Text)
                        End Try
                    End If
                End If
                validateMsg = AppWizardUtils.ValidateNameSpace(_appWiz.Step6.txtAppNamespace.Text)
                If validateMsg <> "" Then
                    errorMessages.Add(validateMsg)
                End If
            End If
            ' For example, an invalid name and an invalid virtual directory give two messages, and
            ' the folder question is skipped because the count is already 1 when it is reached.
            validateMsg = AppWizardUtils.ValidateVirtualDirectory(_appWiz.Step6.txtAppVirtualDirectory.Text)
            If validateMsg <> "" Then
                errorMessages.Add(validateMsg)
            End If
            If errorMessages.Count > 0 Then
                WizardUtils.ShowErrors(_appWiz.Step6.Wizard.Parent, "Application Wizard", errorMessages)
                _appWiz.Cursor = Cursors.Default
                _finalWork(_predefinedMgr, 1, False, False, False, False, Nothing, Nothing)
                Return False
            End If
        End If

        success = False

        Try
            Logging.TracingUtils.LogTracingMessage("Application Wizard:" & _appWiz.Step6.Name & ": Code Language = " & _appWiz.Step6.AppCodeLang.ToString, False, 1)
            Logging.TracingUtils.LogTracingMessage("Application Wizard:" & _appWiz.Step6.Name & ": Started Processing Thread", False, 1)

            Dim autoevent As New Threading.AutoResetEvent(False)
            ' The application step's RESTful choice, which the creation's RESTful files follow, as the edit path records it.
            BaseClasses.Configuration.ApplicationSettings.Current.RestfulEnabled = _appWiz.Step6.UseRestfulAPI
            ' Edit mode False makes the thread create the application from the values stored by
            ' the constructor.
            Dim appInfoThread As New AppInfoThread(_appWiz, _appWiz.Step6, False, _appName, _appNameSpace, _directoryName, _applicationType, _spType, _virtualDirectoryName, _newCodeLang, _theme, _formatting, _messages, _isRightToLeftLanguage, _newFramework, _compiler, _generateStoredProcedures, _generateEntityFramework, _multiLingual, _selectedLanguages, _buildDlg, _vsForSolutionFile)
            appInfoThread.Start()
            ' The creation runs on the main form's thread; the theme and the tables wait for it.
            appInfoThread.WorkThread.Join()
            ' A failed creation ends the wizard through _finalWork, just as a cancel does.
            If Not appInfoThread.Status Then
                _appWiz.Cursor = Cursors.Default
                _finalWork(_predefinedMgr, 1, False, False, False, False, Nothing, Nothing)
                Return False
            End If
            ' Once the application exists, the RESTful choice is passed on as the text True or
            ' False.
            ApplicationFunctions.SetRestfulEnabled(_appWiz.Step6.UseRestfulAPI.ToString())


        Catch ex As Exception
            ' An exception here returns False without calling _finalWork, and Start then skips the
            ' theme, table and image steps.
            Return False
        End Try


        Return True
    End Function

    ''' <summary>
    ''' The options of the steps written to the application being edited, on the edit path of the application's
    ''' creation (AppInfoThread in edit mode: culture, text direction, RESTful files, framework and generation
    ''' options), after any change of type, code language or framework; then the RESTful choice in its Web.config.
    ''' </summary>
    Private Sub ProcessAppInfoForEditMode()
        ' Set before the thread starts, so the edit-mode run sees the current RESTful choice.
        BaseClasses.Configuration.ApplicationSettings.Current.RestfulEnabled = _appWiz.Step6.UseRestfulAPI
        Dim appInfoThread As New AppInfoThread(_appWiz, _appWiz.Step6, True, _appName, _appNameSpace, _directoryName, _applicationType, _spType, _virtualDirectoryName, _newCodeLang, _theme, _formatting, _messages, _isRightToLeftLanguage, _newFramework, _compiler, _generateStoredProcedures, _generateEntityFramework, _multiLingual, _selectedLanguages, _buildDlg, _vsForSolutionFile)
        appInfoThread.Start()
        ' Waiting here keeps ProcessAddTables from starting before the step options are written.
        appInfoThread.WorkThread.Join()
        ApplicationFunctions.SetRestfulEnabled(_appWiz.Step6.UseRestfulAPI.ToString())
    End Sub

    ' Perform any suqsequent app info and code change.
    Private Sub ProcessAppInfoAndCodeChange()
        ' After each step the two flags go to _updateAppInfoForEditMode as (language changed,
        ' framework changed).
        Dim appLanguagePrev As Boolean = False
        Dim appFrameworkPrev As Boolean = False
        ' Two elements, indexes 0 and 1, because Visual Basic array bounds are inclusive.
        Dim param(1) As Object
        Dim autoEvent As Threading.AutoResetEvent

        ' Check if the code lang has changed. If so go through the code change process (next thing).
        If _newCodeLang <> AppInfoSettings.Current.GetCodeLanguageFromString() Then
            appLanguagePrev = True : appFrameworkPrev = False
            GoldParser.GoldAPI2.Reset()
            Try

                ' Process the change in the code language.
                Dim codeChangeThread As CodeChangeThread = New CodeChangeThread(_newCodeLang, AppInfoSettings.Current.GetFrameworkFromString(), _theme, _schemaMgr, _
                     _predefinedMgr, _tablesToProcessList, _updateAppInfoForEditMode, _finalWork, _buildDlg, _run, _appWiz, _vsForSolutionFile)
                codeChangeThread.Start()

                autoEvent = New Threading.AutoResetEvent(False)
            Catch ex As Exception
                ' This message is rethrown to Start, which closes the status dialog and stops.
                ' Other failures fall through, and the update delegate is still called with (True,
                ' False).
                If ex.Message = "Unable to change application code language." Then
                    appLanguagePrev = False
                    Throw ex
                Else
                    'do nothing
                End If
            End Try
            param(0) = appLanguagePrev
            param(1) = appFrameworkPrev
            ' Control.Invoke runs the delegate on the main form's thread and waits for it to
            ' finish.
            Main.MainForm.Instance.Invoke(_updateAppInfoForEditMode, param)
        End If

        ' Check if framework has changed. If so, go through the code change process again.
        ' NOTE: Any change in language above will take care of changing any application and page level classes.
        ' Any change here the code change process above will not touch the class files.
        If _newFramework <> AppInfoSettings.Current.GetFrameworkFromString() Then
            appFrameworkPrev = True : appLanguagePrev = False

            ' Process the change in the framework.
            Dim codeChangeThread As CodeChangeThread = New CodeChangeThread(AppInfoSettings.Current.GetCodeLanguageFromString(), _newFramework, _theme, _schemaMgr, _
                 _predefinedMgr, _tablesToProcessList, _updateAppInfoForEditMode, _finalWork, _buildDlg, _run, _appWiz, _vsForSolutionFile)
            codeChangeThread.Start()

            autoEvent = New Threading.AutoResetEvent(False)

            param(0) = appLanguagePrev
            param(1) = appFrameworkPrev
            Main.MainForm.Instance.Invoke(_updateAppInfoForEditMode, param)
        End If

        ' A Visual Studio version change starts another code change thread only when the stored
        ' framework equals the chosen one, and the delegate is then called with (False, False).
        If _vsForSolutionFile <> AppInfoSettings.Current.GetVSForSolutionFileSetting() Then
            If (_newFramework = AppInfoSettings.Current.GetFrameworkFromString()) Then
                appFrameworkPrev = False : appLanguagePrev = False

                ' Process the change in the framework.
                Dim codeChangeThread As CodeChangeThread = New CodeChangeThread(AppInfoSettings.Current.GetCodeLanguageFromString(), _newFramework, _theme, _schemaMgr, _
                     _predefinedMgr, _tablesToProcessList, _updateAppInfoForEditMode, _finalWork, _buildDlg, _run, _appWiz, _vsForSolutionFile)
                codeChangeThread.Start()

                autoEvent = New Threading.AutoResetEvent(False)

                param(0) = appLanguagePrev
                param(1) = appFrameworkPrev
                Main.MainForm.Instance.Invoke(_updateAppInfoForEditMode, param)
            End If
        End If

        ' This closing call with both flags False is made on every path through the method that
        ' does not throw.
        appFrameworkPrev = False : appLanguagePrev = False
        param(0) = appLanguagePrev
        param(1) = appFrameworkPrev
        Main.MainForm.Instance.Invoke(_updateAppInfoForEditMode, param)
    End Sub

    ''' <summary>
    ''' Returns False only for the code-language exception, after closing the status dialog. Any
    ''' other exception is ignored and True is returned, so Start goes on.
    ''' </summary>
    Private Function ProcessThemeChange() As Boolean
        ' The theme step runs when this stylesheet is missing or the saved Theme option differs
        ' from the chosen theme; an unchanged theme whose stylesheet is present is skipped.
        Dim stylesheetFilePath As String = Path.Combine(GetApplicationCurrentStyleDirectory(_theme, False), "BaseStyles.css")
        Try
            If Not File.Exists(stylesheetFilePath) OrElse AppInfoSettings.Current.GetOptionString("Theme", Nothing) <> _theme Then
                Dim param(0) As Object
                param(0) = _buildDlg
                Main.MainForm.Instance.Invoke(_processThemeChange, param)
            End If
        Catch ex As Exception
            If ex.Message = "Unable to change application code language." Then
                Main.MainForm.Instance.Invoke(Main.MainForm.Instance.RaiseCloseStatusDialogEvent, Nothing)
                Return False
            Else
                'do nothing
            End If
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Takes the delegate ByRef but only reads it; with no handler attached, the message is
    ''' dropped.
    ''' </summary>
    Private Shared Sub ShowMessage(ByRef messageDelegate As StatusMessageEventHandler, ByVal message As String, _
                                   ByVal level As MessageLevel, ByVal priority As MessagePriority)
        If Not (messageDelegate Is Nothing) Then
            messageDelegate(Nothing, New StatusMessageEventArgs(message, level, priority))
        End If
    End Sub
#End Region
End Class
End Namespace
