Imports GalvaVik.Designer
Imports BaseClasses.Configuration

Namespace DesignerUI
    ''' <summary>
    ''' The application's security setup as its web.config states it: secType is the
    ''' authentication type ("ProprietorySecurity", "ActiveDirectory", "SharePoint", "None") and
    ''' roleType the role management ("ProprietoryRoles", "WindowsUsersGroups", "AzMan",
    ''' "SharePoint", "None"). A missing setting reads as the database default, as the security
    ''' dialogs take it.
    ''' </summary>
    Friend Class RoleBasedSecurityType

        Friend Shared ReadOnly Property secType() As String
            Get
                Return ReadSetting(ApplicationSettings.ConfigurationKey.AuthenticationType, "ProprietorySecurity")
            End Get
        End Property

        Friend Shared ReadOnly Property roleType() As String
            Get
                Return ReadSetting(ApplicationSettings.ConfigurationKey.RoleManagement, "ProprietoryRoles")
            End Get
        End Property

        Private Shared Function ReadSetting(ByVal key As ApplicationSettings.ConfigurationKey, ByVal defaultValue As String) As String
            Dim item As AppSettingsItem = New WebConfigSettings(False).GetAppSetting(key)
            If item Is Nothing OrElse String.IsNullOrEmpty(item.Value) Then Return defaultValue
            Return item.Value
        End Function
    End Class
End Namespace
