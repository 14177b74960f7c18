' Creates the empty page permissions table used by the grid sort and copies one of its rows into
' another. The table has eight named columns and is keyed on FolderName.
Option Strict On
Namespace DesignerUI
Friend Class PageSecurityUtils
    Friend Shared Function GetInitializedPageSecurityDataTable() As DataTable
        Dim PageNav As DataTable = New DataTable("Pages")
        PageNav.Columns.Add(New DataColumn("Select", GetType(Boolean)))
        ' As the primary key, FolderName lets Rows.Find look rows up by folder name, and adding a
        ' row with a repeated folder name fails.
        Dim FolderNameColumn As DataColumn = New DataColumn("FolderName", GetType(String))
        PageNav.Columns.Add(FolderNameColumn)
        PageNav.Columns.Add(New DataColumn("PageName", GetType(String)))
        PageNav.Columns.Add(New DataColumn("Permissions", GetType(String)))
        PageNav.Columns.Add(New DataColumn("PermissionsChanged", GetType(Boolean)))
        PageNav.Columns.Add(New DataColumn("PermissionsCode", GetType(String)))
        PageNav.Columns.Add(New DataColumn("InitialPermissions", GetType(String)))
        PageNav.Columns.Add(New DataColumn("PagePath", GetType(String)))
        Dim PrimaryKeyCol(0) As DataColumn
        PrimaryKeyCol(0) = FolderNameColumn
        PageNav.PrimaryKey = PrimaryKeyCol
        Return PageNav
    End Function
    ''' <summary>
    ''' Both rows need all eight named columns. destRow is only filled, so the caller must add it to
    ''' its table.
    ''' </summary>
    Friend Shared Function CopyPageSecurityDataTableRow(ByVal sourceRow As DataRow, ByRef destRow As DataRow) As Object
        destRow("Select") = sourceRow("Select")
        destRow("PageName") = sourceRow("PageName")
        destRow("FolderName") = sourceRow("FolderName")
        destRow("Permissions") = sourceRow("Permissions")
        destRow("PermissionsCode") = sourceRow("PermissionsCode")
        destRow("PermissionsChanged") = sourceRow("PermissionsChanged")
        destRow("InitialPermissions") = sourceRow("InitialPermissions")
        destRow("PagePath") = sourceRow("PagePath")
    End Function

End Class
End Namespace
