' Names three schema actions numbered 0 to 2, and shares a database tab, a list of schema changes
' and the current table name.
Namespace DesignerUI
Friend Class AAAAI

    Friend Enum DBSchemaActions
        SearchSchemaChanges = 0
        RefreshAllSchemaChanges = 1
        RefreshSelectedSchemaChanges = 2
    End Enum

    Friend Shared databaseTab As AAAY
    Friend Shared schemaChanges As ArrayList
    Friend Shared currentTableName As String
End Class

End Namespace
