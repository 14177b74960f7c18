' Declares two permission contracts: IPermission enumerates PermissionRow entries for a model and
' sets operation permissions, and IElementPermission reads and writes per-element security state
' and permission strings.
Option Strict On
Option Explicit On

Namespace Designer
Public Interface IPermission
    Inherits IEnumerable(Of PermissionRow)

    Function GetModelName() As String
    Function GetModelType() As Definition.TABLETYPES

    ''' <summary>
    ''' The everyone form takes a Helpers.PermissionPermission value, while the role form takes the
    ''' permission as a string.
    ''' </summary>
    Sub SetOperationPermissionForEveryone(ByVal theOperation As String, ByVal p As Helpers.PermissionPermission)
    Sub SetOperationPermissionForRole(ByVal theOperation As String, ByVal theRole As String, ByVal p As String)

End Interface

Public Interface IElementPermission

    Function GetElementSecurityState(ByVal theElement As String) As String
    Function GetPermissionsForElement(ByVal theElement As String) As String
    Sub SetElementSecurityState(ByVal theElement As String, ByVal theStatus As String)
    Sub SetPermissionsForElement(ByVal theElement As String, ByVal thePermissions As String)


End Interface
End Namespace
