' Describes one permission entry: a permission category type plus either a named role or the
' everyone entry; the class is MustInherit, so entries come from subclasses.
Option Strict On
Option Explicit On

Namespace Designer
Public Enum RoleType
    Role
    Everyone
End Enum

Public MustInherit Class PermissionRow

    Private _theDataRow As DataRow
    Private _rowCategory As System.Type
    Private _rowType As RoleType
    Private _rowName As String

    Sub New(ByVal theType As Type, ByVal theRoleType As RoleType, ByVal theRoleName As String)

        _rowCategory = theType
        _rowType = theRoleType
        _rowName = theRoleName
        _theDataRow = Nothing

    End Sub

    Public ReadOnly Property RoleName() As String
        Get
            Return _rowName
        End Get
    End Property

    Public ReadOnly Property PermissionCategory() As System.Type
        Get
            Return _rowCategory
        End Get
    End Property

    Public Function IsRole() As Boolean
        Return _rowType = RoleType.Role
    End Function

    Public Function IsEveryone() As Boolean
        Return _rowType = RoleType.Everyone
    End Function

    ''' <summary>
    ''' Two rows are equal when their categories are the same Type object and their role names
    ''' match. The Role or Everyone kind is not compared, so a Role row and an Everyone row with the
    ''' same name and category are equal.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Dim a As PermissionRow

        If TypeOf obj Is PermissionRow Then
            a = CType(obj, PermissionRow)

            Return (a.PermissionCategory Is _rowCategory) AndAlso _
                  (a.RoleName = _rowName)

        End If
        Return False
    End Function

End Class
End Namespace
