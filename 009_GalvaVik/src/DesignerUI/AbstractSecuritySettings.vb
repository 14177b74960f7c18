Imports GalvaVik.Designer.SchemaManagement

Namespace DesignerUI
''' <summary>
''' The roles panel of the security dialogs and steps: each kind of role store (SharePoint, Active
''' Directory, AzMan) lists its roles, ticks the required ones and reads them back from the UI.
''' The hosts hand it the user-role and role tables it reads them from.
''' </summary>
Friend MustInherit Class AbstractSecuritySettings
    Inherits UserControl

    Friend MustOverride Property SetCheckBoxes() As Boolean
    Friend MustOverride Property Changed() As Boolean
    Friend MustOverride Property RoleTableDBConnection() As BaseClasses.Configuration.DatabaseConnection
    Friend MustOverride Function GetMyUntaggedRoles(ByVal taggedRoles As String) As String
    Friend MustOverride Function GetCustomRoleDisplayName(ByVal role As String) As String
    Friend MustOverride Sub InitializeRadioButtons()
    Friend MustOverride Sub InitializeRolesList(ByVal pageSize As Integer, ByVal searchString As String, Optional ByVal selectedOnly As Boolean = False, Optional ByVal ForceInitialize As Boolean = True)
    Friend MustOverride Function GetRequiredRolesFromUI() As String
    Friend MustOverride Sub InitializeRequiredRoles(ByVal requiredR As String)

    Friend Property UserRoleTableDefn() As XmlTableDefinition
    ''' <summary>Nothing when the application has no role table.</summary>
    Friend Property RoleTableDefn() As XmlTableDefinition
    Friend Property UserTableDefn() As XmlTableDefinition

    Friend Sub SetTableDefn(ByVal userRoleTableDefn As XmlTableDefinition, ByVal roleTableDefn As XmlTableDefinition)
        Me.UserRoleTableDefn = userRoleTableDefn
        Me.RoleTableDefn = roleTableDefn
    End Sub

End Class
End Namespace
