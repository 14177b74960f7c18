' Holds constants naming security and role provider modes, Active Directory user-name attributes,
' paired open and close tag markers, display labels and a page size; the class has no logic or
' state.
Namespace Configuration
Public Class SecurityConstants
    Public Const ActiveDirectorySecurity As String = "ActiveDirectory"
    Public Const ASPMembershipSecurity As String = "ASPNetMembership"
    Public Const ProprietorySecurity As String = "ProprietorySecurity"
    Public Const WindowsSecurity As String = "WindowsSecurity"
    Public Const SharePoint As String = "SharePoint"
    Public Const None As String = "None"
    Public Const ProprietoryRoles As String = "ProprietoryRoles"
    ''' <summary>
    ''' Shares its value with ASPMembershipSecurity, so comparing a string against either constant
    ''' gives the same result.
    ''' </summary>
    Public Const ASPMembershipRoles As String = "ASPNetMembership"
    Public Const AzMan As String = "AzMan"
    Public Const WindowsUsersGroups As String = "WindowsUsersGroups"
    ''' <summary>
    ''' These are Active Directory attribute names: sAMAccountName is the short logon name, and
    ''' userPrincipalName is the name@domain form.
    ''' </summary>
    Public Const SimpleUserName As String = "sAMAccountName"
    Public Const CompleteUserName As String = "userPrincipalName"
    ''' <summary>
    ''' Each open tag has a matching close tag with the same text plus a slash.
    ''' </summary>
    Public Const WindowsUsersGroupsTagOpen As String = "<WUG>"
    Public Const WindowsUsersGroupsTagClose As String = "</WUG>"
    Public Const ProprietoryRolesTagOpen As String = "<PRoles>"
    Public Const ProprietoryRolesTagClose As String = "</PRoles>"
    Public Const AzManTagOpen As String = "<AM>"
    Public Const AzManTagClose As String = "</AM>"
    Public Const SharePointTagOpen As String = "<SP>"
    Public Const SharePointTagClose As String = "</SP>"
    Public Const AllDomains As String = "All Domains"
    Public Const AllSites As String = "All Sites"
    Public Const ADPageSize As Integer = 199
End Class
End Namespace
