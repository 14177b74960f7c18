' Holds the state of a panel for managing roles across web applications. It keeps three scope
' captions, the loaded application's name, a Hashtable of roles, selected role names and their
' count, search text and progress, display flags, and database access objects. rolesAppData is
' Shared by every panel, while rolesTable belongs to each one.
Option Strict On
Option Infer On
Option Explicit On

Namespace DesignerUI
Partial Friend Class RoleManagementPanel

#Region "Constants =============================================="
    Friend Const AllWebAppRolesDisplay As String = "All Web Applications"
    Friend Const CurrentWebAppRolesDisplay As String = "Current Web Application Specific"
    Friend Const OtherWebAppRolesDisplay As String = "Other Web Application"

#End Region

#Region "Member Variables =============================================="

    Friend loadedApp As Boolean
    Friend webAppName As String
    ''' <summary>
    ''' Kept apart from selectedRoleNames, so it can differ from that list's Count unless both are
    ''' updated together.
    ''' </summary>
    Friend numSelected As Integer
    Friend rolesTable As Hashtable


    Friend showAllWebApp As Boolean


    Friend searchText As String
    Friend selectedRoleNames As List(Of String)

    Friend searchInProgress As Boolean

    ''' <summary>
    ''' Starts with a space so it can follow a role name: "Admins" becomes "Admins (not found)".
    ''' </summary>
    Friend Const deletedRoleString As String = " (not found)"

    Friend marqueeMode As Boolean

    Friend Shared rolesAppData As Hashtable

    Friend firstLoginSecondLineAppUser As Integer
    Friend firstLoginSecondLineLdapUser As Integer

    Friend adoConnection As GalvaVik.Designer.DataAccess.ADOConnectAce
    Friend accessDBWrapper As GalvaVik.Designer.AccessDatabaseWrapper
    Friend directoryACEConnection As BaseClasses.Configuration.DatabaseConnection

#End Region

#Region "Properties =============================================="
#Region "Functions =============================================="


#End Region
#End Region

#Region "Code Gen =============================================="

#End Region

#Region "Public Properties =============================================="


#End Region

#Region "Methods =============================================="


#End Region

End Class
End Namespace
