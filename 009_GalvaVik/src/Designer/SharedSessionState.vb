Namespace Designer
    ''' <summary>
    ''' Keys of the application values kept in SessionState (set by ApplicationFunctions and
    ''' AppWizardUtils when an application is opened or created).
    ''' </summary>
    Friend NotInheritable Class SharedSessionState
        Friend Const APP_VIRTUAL_DIRECTORY As String = "AppVirtualDirectory"
        Friend Const APP_NAMESPACE As String = "AppNamespace"
    End Class
End Namespace
