' The constructor stores every wizard value in a read-only field. Process, running on this worker
' thread, packs those values with an AutoResetEvent and the wizard's settings into an argument
' array. It then blocks in Control.Invoke while the main form's thread runs the update, and blocks
' again until the event is set. Status becomes True only when both waits end without an exception;
' otherwise the innermost exception message is shown and Status is False.
Imports GalvaVik.Designer
Imports GalvaVik.DesignerUI.Main

Namespace DesignerUI
    ''' <summary>
    ''' Writes the application the wizard describes (folder, project, settings, theme, languages)
    ''' through AppWizardUtils.UpdateApplication. The update runs on the main form's thread while
    ''' this thread waits for it to signal done; Status tells whether it got through.
    ''' </summary>
    Friend Class AppInfoThread
        Inherits BaseAppWizardThread

        ''' <summary>
        ''' Fixed at construction, so Process passes exactly the values the thread was created with.
        ''' </summary>
        Private ReadOnly _isEditMode As Boolean
        Private ReadOnly _appName As String
        Private ReadOnly _appNameSpace As String
        Private ReadOnly _directoryName As String
        Private ReadOnly _applicationType As String
        Private ReadOnly _spType As String
        Private ReadOnly _virtualDirectoryName As String
        Private ReadOnly _codeLang As System.Management.CodeLanguage
        Private ReadOnly _theme As String
        Private ReadOnly _formatting As String
        Private ReadOnly _messages As String
        Private ReadOnly _isRightToLeftLanguage As Boolean
        Private ReadOnly _framework As DesignerSettings.WhichFrameworkVersion
        Private ReadOnly _compiler As DesignerSettings.WhichCompilerValue
        Private ReadOnly _generateStoredProcedures As Boolean
        Private ReadOnly _generateEntityFramework As Boolean
        Private ReadOnly _multiLingual As Boolean
        Private ReadOnly _selectedLanguages As ArrayList
        Private ReadOnly _vsForSolutionFile As String

        Friend Sub New(ByVal appWizard As AppWizard, ByVal wizardStep As BaseAppWizardStep, ByVal isEditMode As Boolean, _
                       ByVal appName As String, ByVal appNameSpace As String, ByVal directoryName As String, _
                       ByVal applicationType As String, ByVal spType As String, ByVal virtualDirectoryName As String, _
                       ByVal codeLang As System.Management.CodeLanguage, ByVal theme As String, ByVal formatting As String, _
                       ByVal messages As String, ByVal isRightToLeftLanguage As Boolean, _
                       ByVal framework As DesignerSettings.WhichFrameworkVersion, ByVal compiler As DesignerSettings.WhichCompilerValue, _
                       ByVal generateStoredProcedures As Boolean, ByVal generateEntityFramework As Boolean, _
                       ByVal multiLingual As Boolean, ByVal selectedLanguages As ArrayList, _
                       ByVal buildDlg As BuildStatusDialog, ByVal vsForSolutionFile As String)
            _AppWizard = appWizard
            _WizardStep = wizardStep
            _isEditMode = isEditMode
            _appName = appName
            _appNameSpace = appNameSpace
            _directoryName = directoryName
            _applicationType = applicationType
            _spType = spType
            _virtualDirectoryName = virtualDirectoryName
            _codeLang = codeLang
            _theme = theme
            _formatting = formatting
            _messages = messages
            _isRightToLeftLanguage = isRightToLeftLanguage
            _framework = framework
            _compiler = compiler
            _generateStoredProcedures = generateStoredProcedures
            _generateEntityFramework = generateEntityFramework
            _multiLingual = multiLingual
            _selectedLanguages = selectedLanguages
            _vsForSolutionFile = vsForSolutionFile
            Name = "AppInfoThread"
        End Sub

        Protected Overrides Sub Process()
            Try
                ' The event starts unsignalled, and WaitOne has no timeout, so this thread waits
                ' until something calls Set on it.
                Dim done As New Threading.AutoResetEvent(False)
                ' The array is passed by position, so its order must match UpdateApplication's
                ' parameters. _spType and _vsForSolutionFile sit after AISettings here, not where
                ' the constructor takes them.
                Dim args As Object() = New Object() {_isEditMode, _appName, _appNameSpace, _directoryName, _applicationType, _
                    _virtualDirectoryName, _codeLang, _theme, _formatting, _messages, _isRightToLeftLanguage, _framework, _compiler, _
                    _generateStoredProcedures, _generateEntityFramework, _multiLingual, _selectedLanguages, done, _
                    AppWizard.AISettings, _spType, _vsForSolutionFile}
                ' Control.Invoke runs the update on the main form's thread and returns only when
                ' the update does; any exception it throws is raised again here and reaches the
                ' Catch.
                MainForm.Instance.Invoke(GalvaVik.Designer.AppWizardUtils.UpdateApplication, args)
                done.WaitOne()
                ' Reached only after the invoked call returns and done has been signalled.
                _Status = True
            Catch ex As Exception
                _Status = False
                ' GetBaseException gives the innermost exception, whose message is the one shown.
                WizardUtils.ShowErrors(Nothing, "Application Wizard", New ArrayList(New String() {ex.GetBaseException().Message}))
            End Try
        End Sub
    End Class
End Namespace
