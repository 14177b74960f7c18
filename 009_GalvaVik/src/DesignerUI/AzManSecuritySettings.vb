Imports BaseClasses.Configuration
Imports AzRolesMan = AZROLESLib

Namespace DesignerUI
''' <summary>
''' The roles panel for Active Directory security with AzMan roles: the domains and audiences of
''' ActiveDirectorySecuritySettings, each domain listing the roles of the application's
''' Authorization Manager store (the role provider of the application's Web.config). The required
''' roles are coded "&lt;AM&gt;CORP\Managers;All Domains\NOT_ANONYMOUS&lt;/AM&gt;".
''' </summary>
Friend Class AzManSecuritySettings
    Inherits ActiveDirectorySecuritySettings

    ''' <summary>The store's roles, read once per panel; Nothing until then.</summary>
    Private _storeRoles As List(Of String)

    Friend Sub New()
        MyBase.New()
    End Sub

    Friend Sub New(ByVal horizontalSize As Integer, ByVal verticalSize As Integer)
        MyBase.New(horizontalSize, verticalSize)
    End Sub

    Protected Overrides ReadOnly Property RolesTag() As String
        Get
            Return SecurityConstants.AzManTagOpen
        End Get
    End Property

    Protected Overrides ReadOnly Property RolesEndTag() As String
        Get
            Return SecurityConstants.AzManTagClose
        End Get
    End Property

    ''' <summary>The store's roles whose names match searchString, at most pageSize, in any domain.</summary>
    Protected Overrides Function FindRoles(ByVal domain As String, ByVal searchString As String, ByVal pageSize As Integer) As List(Of String)
        If _storeRoles Is Nothing Then _storeRoles = ReadStoreRoles()
        Dim roles As New List(Of String)
        For Each role As String In _storeRoles
            If roles.Count >= pageSize Then Exit For
            If Designer.CommonUtils.RoleMatchesSearchCriteria(role, searchString) Then roles.Add(role)
        Next
        Return roles
    End Function

    ''' <summary>
    ''' The roles of the application that the default AzMan role provider names, in its policy
    ''' store; none, after a message, when the store cannot be opened.
    ''' </summary>
    Private Shared Function ReadStoreRoles() As List(Of String)
        Dim roles As New List(Of String)
        Dim roleManager As RoleManagerConfigStep.RoleManagerElement = RoleManagerConfigStep.GetRoleManagerFromWebConfig()
        If roleManager.providers Is Nothing Then Return roles
        For Each provider As RoleManagerConfigStep.MyRoleProvider In roleManager.providers
            If provider.name <> roleManager.defaultProvider Then Continue For
            For Each connString As RoleManagerConfigStep.RoleConnString In RoleManagerConfigStep.GetRolesConnectionStrings()
                If connString.name <> provider.connectionStringName OrElse connString.notAzManString Then Continue For
                Try
                    Dim store As AzRolesMan.IAzAuthorizationStore = New AzRolesMan.AzAuthorizationStoreClass
                    store.Initialize(0, connString.GetStringValue(), Nothing)
                    For Each application As AzRolesMan.IAzApplication In store.Applications
                        If application.Name <> provider.applicationName Then Continue For
                        For Each role As AzRolesMan.IAzRole In application.Roles
                            If Not roles.Contains(role.Name) Then roles.Add(role.Name)
                        Next
                    Next
                Catch ex As Exception
                    MessageBox.Show("It is not possible to list the roles because the policy store referenced by " & connString.name & " is unreachable.  " & ex.Message, _
                        "Unreachable Policy Store", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End Try
            Next
        Next
        roles.Sort(StringComparer.OrdinalIgnoreCase)
        Return roles
    End Function

End Class
End Namespace
