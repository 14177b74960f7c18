Imports GalvaVik.Designer
Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.DesignerUI.Main

Namespace DesignerUI
    ''' <summary>
    ''' Wizard step that starts the application build in the background, using settings read from
    ''' the AppWizard.
    ''' </summary>
    Friend Class AppBuilderThread
        Inherits BaseAppWizardThread
        Friend Sub New(ByVal appWizard As AppWizard, ByVal wizardStep As FinishStep)
            _AppWizard = appWizard
            _WizardStep = wizardStep
        End Sub

        Friend Overrides Sub Start()
            Dim designerForm As MainForm = MainForm.Instance
            'set status window to autoshow, so that when build triggers class generation, the generation errors will be displayed.
            designerForm.statusManager.AutoShowMessageWindow = True
            ' The build-in-progress flag is set before the base Start is called.
            ContextManager.SetBuildInProgress()
            MyBase.Start()
        End Sub

        ''' <summary>
        ''' Reads the build settings from the wizard. A caught exception sets _Status to False.
        ''' </summary>
        Protected Overrides Sub Process()
            'Look for required data from the AppWizard
            Dim bEditApplication As Boolean = (Me.AppWizard.Mode = AppWizard.EditMode.EditAppliction)
            ' AppName supplies the application namespace, while AppNameSpace supplies the entity
            ' namespace.
            Dim sApplicationNameSpace As String = AppWizard.AppName
            Dim sEntityNameSpace As String = AppWizard.AppNameSpace
            Dim sDirectoryName As String = AppWizard.DirectoryName
            Dim sFormatting As String = AppWizard.Formatting
            'Not used anywhere
            Dim messages As String = AppWizard.Messages
            Dim schemaMgr As SchemaManager
            Dim predefinedMgr As PredefinedPageManger
            Dim predefinedPageScanner As PreDefinedPageScanner
            Dim objTableDefinitions As List(Of XmlTableDefinition) = AppWizard.GetSelectedTableDefinitions

            'Get the Schema and the PredefinedPage Manager information
            schemaMgr = AppWizard.SchemaMgr
            predefinedMgr = AppWizard.PredefinedMgr
            predefinedPageScanner = Nothing

            Try
            Catch ex As Exception
                _Status = False
            End Try
        End Sub
    End Class
End Namespace
