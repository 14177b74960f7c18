' Gives the designer one shared entry point for converting between the forms of a table's name:
' its own name, its unique name, its definition file name and path, its code, folder, menu and QS
' names, and its display texts. Nearly every member forwards to the shared myTableNamingPolicy and
' does not check it for Nothing, so Restart must run before any other call. Several getters first
' pass the name through GetTableUniqueName(String), which looks up the linked definition in the
' schema manager; the others forward the string untouched and need a unique name already. The
' tree-node methods build a schema-qualified name from a designer tree node and its connection,
' then ask the policy for the unique name.
Imports BaseClasses.Data

Namespace Designer
Friend Class TableNamingManager
    Inherits BaseTableNamingManager

#Region "Restart Table Naming Policy"
    Friend Shared Sub Restart()
        ' The policy object is created only once and reused after that, so a later Restart just
        ' resets the existing instance through Restart(Nothing).
        If myTableNamingPolicy Is Nothing Then
            myTableNamingPolicy = New TableNamingPolicy
        End If
        myTableNamingPolicy.Restart(Nothing)
    End Sub
#End Region

#Region "Add new Table"
    Friend Shared Sub Add(ByVal tdf As SchemaManagement.XmlTableDefinition, ByVal filename As String)
        ' CType throws InvalidCastException unless the shared policy is a TableNamingPolicy, which
        ' is the type Restart creates; the same holds for every cast below.
        CType(myTableNamingPolicy, TableNamingPolicy).Add(tdf, filename)
    End Sub
#End Region

#Region "Get TbfFileName from TableName"
    Private Shared Function GetTbfFileNameByNamingPolicy(ByVal tableName As String) As String
        Return myTableNamingPolicy.GetTbfFileNameFromTableUniqueName(tableName)
    End Function
#End Region

#Region "Methods for Getting one representation from another"

    ''' <summary>The definition file of a table given by its own name (as definitions name it) or by its unique name
    ''' (connection%schema.table), which the file list keeps by its connection, schema and table.</summary>
    Friend Overloads Shared Function GetTbfFileName(ByVal tableUniqueName As String) As String
        If IsTableUniqueName(tableUniqueName) Then Return myTableNamingPolicy.GetTbfFileNameFromTableUniqueName(tableUniqueName)
        Return myTableNamingPolicy.GetTbfFileName(tableUniqueName)
    End Function

    Friend Overloads Shared Function GetTbfFileName(ByVal server As String, ByVal database As String, ByVal schema As String, ByVal table As String) As String
        Return myTableNamingPolicy.GetTbfFileName(server, database, schema, table)
    End Function

    Friend Overloads Shared Function GetTbfFilePath(ByVal server As String, ByVal database As String, ByVal schema As String, ByVal table As String) As String
        Return myTableNamingPolicy.GetTbfFilePath(server, database, schema, table)
    End Function

    Friend Overloads Shared Function GetTableUniqueNameFromTableCodeName(ByVal tableCodeName As String) As String
        Return myTableNamingPolicy.GetTableUniqueNameFromTableCodeName(tableCodeName)
    End Function

    Friend Overloads Shared Function GetTableUniqueNameFromFileName(ByVal filename As String) As String
        Return myTableNamingPolicy.GetTableUniqueNameFromFileName(filename)
    End Function

    Friend Overloads Shared Function GetTableUniqueName(ByVal connectionName As String, ByVal schema As String, ByVal table As String) As String
        Return myTableNamingPolicy.GetTableUniqueName(connectionName, schema, table)
    End Function

    Friend Overloads Shared Function GetTableUniqueName(ByVal server As String, ByVal database As String, ByVal schema As String, ByVal table As String) As String
        Return myTableNamingPolicy.GetTableUniqueName(server, database, schema, table)
    End Function

    ''' <summary>The unique name (connection%schema.table) of a table definition, whose file holds the table's own name.</summary>
    Friend Overloads Shared Function GetTableUniqueName(ByVal tableDef As SchemaManagement.XmlTableDefinition) As String
        ' A definition whose TableName is already a unique name is returned as it is. Otherwise
        ' Owner serves as the schema, so connection C, owner dbo and table Orders are handed to
        ' the policy as (C, dbo, Orders).
        If IsTableUniqueName(tableDef.TableName) Then Return tableDef.TableName
        Return GetTableUniqueName(tableDef.ConnectionName, tableDef.Owner, tableDef.TableName)
    End Function

    ''' <summary>The unique name of a table given by its unique name or by its own name (as pages and definitions name
    ''' it: that of its linked definition); a name of no linked table is returned as it is.</summary>
    Friend Overloads Shared Function GetTableUniqueName(ByVal tableName As String) As String
        ' An empty name returns at once, with no schema lookup. A unique name also passes through
        ' unchanged, so applying this method to its own result changes nothing.
        If tableName = "" OrElse IsTableUniqueName(tableName) Then Return tableName
        Dim tableDef As SchemaManagement.XmlTableDefinition = SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
        ' With no linked definition the plain name goes on unchanged, so the callers below can
        ' still hand the policy a name that is not unique.
        If tableDef Is Nothing Then Return tableName
        Return GetTableUniqueName(tableDef)
    End Function

    Friend Overloads Shared Function GetTableCodeNameFromTableUniqueName(ByVal tableUniqueName As String) As String
        ' Normalizing first lets callers pass either a linked table's own name or its unique name.
        ' The QS path, folder, menu and field lookups do the same, while
        ' GetTbfFileNameFromTableUniqueName and the connection, server, database, schema and table
        ' getters forward the string as given.
        Return myTableNamingPolicy.GetTableCodeNameFromTableUniqueName(GetTableUniqueName(tableUniqueName))
    End Function

    Friend Shared Function GetQSPathFromTableUniqueName(ByVal tableUniqueName As String) As String
        Return myTableNamingPolicy.GetQSPathFromTableUniqueName(GetTableUniqueName(tableUniqueName))
    End Function

    Friend Overloads Shared Function GetFolderNameFromTableUniqueName(ByVal tableUniqueName As String) As String
        Return myTableNamingPolicy.GetFolderNameFromTableUniqueName(GetTableUniqueName(tableUniqueName))
    End Function

    Friend Overloads Shared Function GetMenuNameFromTableUniqueName(ByVal tableUniqueName As String) As String
        Return myTableNamingPolicy.GetMenuNameFromTableUniqueName(GetTableUniqueName(tableUniqueName))
    End Function

    Friend Overloads Shared Function GetTbfFileNameFromTableUniqueName(ByVal tableUniqueName As String) As String
        Return myTableNamingPolicy.GetTbfFileNameFromTableUniqueName(tableUniqueName)
    End Function

    Friend Overloads Shared Function GetConnectionNameFromTableUniqueName(ByVal tableUniqueName As String) As String
        Return myTableNamingPolicy.GetConnectionNameFromTableUniqueName(tableUniqueName)
    End Function

    Friend Overloads Shared Function GetServerNameFromTableUniqueName(ByVal tableUniqueName As String) As String
        Return myTableNamingPolicy.GetServerNameFromTableUniqueName(tableUniqueName)
    End Function

    Friend Overloads Shared Function GetServerTypeFromTableUniqueName(ByVal tableUniqueName As String) As BaseClasses.Configuration.DatabaseConnection.ServerType
        Return myTableNamingPolicy.GetServerTypeFromTableUniqueName(tableUniqueName)
    End Function

    Public Overloads Shared Function GetDatabaseAndServerDisplayText(ByVal server As String, ByVal database As String) As String
        Return myTableNamingPolicy.GetDatabaseAndServerDisplayText(server, database)
    End Function

    Friend Overloads Shared Function GetDatabaseNameFromTableUniqueName(ByVal tableUniqueName As String) As String
        Return myTableNamingPolicy.GetDatabaseNameFromTableUniqueName(tableUniqueName)
    End Function

    Friend Overloads Shared Function GetSchemaNameFromTableUniqueName(ByVal tableUniqueName As String) As String
        Return myTableNamingPolicy.GetSchemaNameFromTableUniqueName(tableUniqueName)
    End Function

    Friend Overloads Shared Function IsTableUniqueName(ByVal name As String) As Boolean
        Return myTableNamingPolicy.IsTableUniqueName(name)
    End Function

    Friend Overloads Shared Function GetTableNameFromTableUniqueName(ByVal tableUniqueName As String) As String
        Return myTableNamingPolicy.GetTableNameFromTableUniqueName(tableUniqueName)
    End Function

    Friend Overloads Shared Function GetSchemaAndTableDisplayText(ByVal tableUniqueName As String, Optional ByVal omitSchemaNameIfPossible As Boolean = False) As String
        Return myTableNamingPolicy.GetSchemaAndTableDisplayText(tableUniqueName, omitSchemaNameIfPossible)
    End Function

    Friend Shared Function GetSchemaAndTablesDisplayText(ByVal connectionName As String, ByVal tableDef As List(Of SchemaManagement.XmlTableDefinition), Optional ByVal omitSchemaNameIfPossible As Boolean = False) As BaseClasses.Data.NameAndDisplay()
        ' An empty list gives a zero-length array, and the loop does not run.
        ' The result keeps each definition's own name, which its callers find it by.
        Dim tables(tableDef.Count - 1) As String
        For i As Integer = 0 To tableDef.Count - 1
            tables(i) = GetTableUniqueName(tableDef(i))
        Next
        ' The policy's result is read by the same index i as tableDef, so it must line up with
        ' tables entry for entry; an entry left as Nothing stays Nothing.
        Dim result As BaseClasses.Data.NameAndDisplay() = myTableNamingPolicy.GetSchemaAndTablesDisplayText(connectionName, tables, omitSchemaNameIfPossible)
        For i As Integer = 0 To tableDef.Count - 1
            ' Only the name is replaced and the policy's display text is kept. A definition named
            ' Orders gets NameAndDisplay("Orders", text the policy made from its unique name).
            If result(i) IsNot Nothing Then result(i) = New BaseClasses.Data.NameAndDisplay(tableDef(i).TableName, result(i).DisplayText)
        Next
        Return result
    End Function

    Friend Overloads Shared Function GetDatabaseAndTableDisplayText(ByVal tableUniqueName As String, ByVal tableToMans As GalvaVik.Designer.SchemaManagement.TableToManage()) As String
        Return CType(myTableNamingPolicy, TableNamingPolicy).GetDatabaseAndTableDisplayText(tableUniqueName, tableToMans)
    End Function

    Friend Overloads Shared Function GetDatabaseAndTableDisplayText(ByVal tableUniqueName As String) As String
        Return myTableNamingPolicy.GetDatabaseAndTableDisplayText(tableUniqueName)
    End Function

    Friend Shared Function TbfCreated(ByVal tableUniqueName As String) As Boolean
        Return myTableNamingPolicy.TbfCreated(tableUniqueName)
    End Function

    Friend Overloads Shared Function GetFieldDisplayText(ByVal tableUniqueName As String, ByVal field As String) As String
        ' The field is looked up under the normalized unique name, so a plain linked-table name
        ' works here too.
        Return myTableNamingPolicy.GetFieldDisplayText(GetTableUniqueName(tableUniqueName), field)
    End Function

    Friend Shared Function GetFieldsDisplayText(ByVal tableUniqueName As String, ByVal field As String()) As BaseClasses.Data.NameAndDisplay()
        Return myTableNamingPolicy.GetFieldsDisplayText(GetTableUniqueName(tableUniqueName), field)
    End Function

    Friend Overloads Shared Function GetConnectionName(ByVal serverName As String, ByVal databaseName As String, ByVal type As BaseClasses.Configuration.DatabaseConnection.ServerType) As String
        ' GetConnectionName, AddConnection and ConnectionNameExist are reached only through the
        ' TableNamingPolicy cast, as are Add and the two-argument GetDatabaseAndTableDisplayText.
        Return CType(myTableNamingPolicy, TableNamingPolicy).GetConnectionName(serverName, databaseName, type)
    End Function

    Friend Shared Sub AddConnection(ByVal serverName As String, ByVal databaseName As String, ByVal type As BaseClasses.Configuration.DatabaseConnection.ServerType)
        CType(myTableNamingPolicy, TableNamingPolicy).AddConnection(serverName, databaseName, type)
    End Sub

    Friend Shared Function ConnectionNameExist(ByVal connectionName As String) As Boolean
        Return CType(myTableNamingPolicy, TableNamingPolicy).ConnectionNameExist(connectionName)
    End Function

    Friend Shared Function GetSchemaAndTableName(ByVal tableNode As DesignerUI.DesignerTreeNode) As String
        If tableNode.NodeType = DesignerUI.DesignerTreeNode.TreeNodeType.DatabaseField Then
            ' A field node is resolved through its parent, so the name comes from the table, view
            ' or query node that holds the field.
            Return GetSchemaAndTableName(CType(tableNode.Parent, DesignerUI.DesignerTreeNode))
        ElseIf tableNode.NodeType = DesignerUI.DesignerTreeNode.TreeNodeType.DatabaseTable OrElse _
            tableNode.NodeType = DesignerUI.DesignerTreeNode.TreeNodeType.DatabaseView OrElse _
            tableNode.NodeType = DesignerUI.DesignerTreeNode.TreeNodeType.DatabaseQuery Then

            Dim conn As BaseClasses.Configuration.DatabaseConnection
            Dim ConnList As New DatabaseConnectionList
            ' The node's Tag holds the connection name used as the key into
            ' DatabaseConnectionList, and a new list is built on each call.
            conn = ConnList.Item(tableNode.Tag.ToString)

            ' Removes the tree's status markers and trims the trailing space: "Orders (added)"
            ' becomes "Orders " after the replace and then "Orders" after TrimEnd.
            Dim tableName As String = tableNode.Text.Replace("(added)", "").Replace("(deleted)", "").TrimEnd()
            If conn.TypeOfServer = BaseClasses.Configuration.DatabaseConnection.ServerType.MS_ACCESS Then
                ' Access names are prefixed with the database name, so database Sales and table
                ' Orders give "Sales.Orders".
                tableName = conn.DatabaseName & "." & tableName
            ElseIf conn.TypeOfServer = BaseClasses.Configuration.DatabaseConnection.ServerType.MS_SQL_SERVER OrElse _
                conn.TypeOfServer = BaseClasses.Configuration.DatabaseConnection.ServerType.MS_SQL_SERVER_CE Then

                ' For SQL Server and SQL Server CE, tables and views whose node text has no dot
                ' get the dbo schema: "Orders" becomes "dbo.Orders". Queries, and names already
                ' holding a schema such as "sales.Orders", stay as they are.
                If tableNode.NodeType <> DesignerUI.DesignerTreeNode.TreeNodeType.DatabaseQuery AndAlso _
                    Not tableNode.Text.Contains(".") Then
                    tableName = "dbo." & tableName
                End If
            End If
            Return tableName
        Else
            ' Any other node type returns its text unchanged, markers included.
            Return tableNode.Text
        End If
    End Function

    Friend Shared Function GetTableUniqueNameFromTreeNode(ByVal node As DesignerUI.DesignerTreeNode) As String
        Dim schemaAndTableName As String
        If node.NodeType = DesignerUI.DesignerTreeNode.TreeNodeType.DatabaseField Then
            schemaAndTableName = GetSchemaAndTableName(CType(node.Parent, DesignerUI.DesignerTreeNode))
        Else
            schemaAndTableName = GetSchemaAndTableName(node)
        End If
        ' The schema argument is empty and the combined name, such as "dbo.Orders", goes in as the
        ' table, so the schema travels inside the table part. The connection comes from the node's
        ' own Tag, even for a field node.
        Return GetTableUniqueName(node.Tag.ToString(), "", schemaAndTableName)
    End Function

    Friend Shared Sub SetFolderName(ByVal tableUniqueName As String, ByVal folder As String)
        ' The setters forward the name without normalizing it, unlike the matching getters, so
        ' they must be given the unique name the policy stores.
        myTableNamingPolicy.SetFolderName(tableUniqueName, folder)
    End Sub

    Friend Shared Sub SetMenuName(ByVal tableUniqueName As String, ByVal menu As String)
        myTableNamingPolicy.SetMenuName(tableUniqueName, menu)
    End Sub

    Friend Shared Sub SetQSPath(ByVal tableUniqueName As String, ByVal menu As String)
        ' The parameter named menu carries the QS path here.
        myTableNamingPolicy.SetQSPath(tableUniqueName, menu)
    End Sub

    Friend Shared Function GetTableUniqueNameFromQSFileName(ByVal qsFileName As String) As String()
        ' The result is an array, so one QS file name can map to several unique names.
        Return myTableNamingPolicy.GetTableUniqueNameFromQSFileName(qsFileName)
    End Function

    Friend Shared Function GetTableUniqueNameForMigration_10_0_0(ByVal tablename As String) As String
        Return myTableNamingPolicy.GetDataTableValue("TableName", tablename)
    End Function

#End Region

End Class
End Namespace
