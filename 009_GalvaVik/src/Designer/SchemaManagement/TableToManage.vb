Namespace Designer.SchemaManagement

    ''' <summary>
    ''' A table handed to the schema manager: its unique name, the connection it lives on, what is
    ''' to be done with it (link, unlink, relink, or Automatic: whatever the scan finds) and whether
    ''' the linked table is to be marked in use.
    ''' </summary>
    Friend Class TableToManage

        Private _TableName As String
        Private _Connection As BaseClasses.Configuration.DatabaseConnection
        Private _Action As TableSchemaManager.MigrationAction
        Private _InUse As Boolean

        Friend Sub New(ByVal tableName As String, ByVal connection As BaseClasses.Configuration.DatabaseConnection, ByVal action As TableSchemaManager.MigrationAction, ByVal inUse As Boolean)
            _TableName = tableName
            _Connection = connection
            _Action = action
            _InUse = inUse
        End Sub

        Friend Sub New(ByVal tableName As String, ByVal connection As BaseClasses.Configuration.DatabaseConnection, ByVal inUse As Boolean)
            Me.New(tableName, connection, TableSchemaManager.MigrationAction.Automatic, inUse)
        End Sub

        ''' <summary>Connection given by name: looked up in the application's connection list.</summary>
        Friend Sub New(ByVal tableName As String, ByVal connectionName As String, ByVal action As TableSchemaManager.MigrationAction, ByVal inUse As Boolean)
            Me.New(tableName, New DatabaseConnectionList().Item(connectionName), action, inUse)
        End Sub

        Friend ReadOnly Property TableName() As String
            Get
                Return _TableName
            End Get
        End Property

        Friend ReadOnly Property Connection() As BaseClasses.Configuration.DatabaseConnection
            Get
                Return _Connection
            End Get
        End Property

        ''' <summary>The action asked for; the schema manager sets the one it took.</summary>
        Friend Property Action() As TableSchemaManager.MigrationAction
            Get
                Return _Action
            End Get
            Set(ByVal value As TableSchemaManager.MigrationAction)
                _Action = value
            End Set
        End Property

        Friend ReadOnly Property InUse() As Boolean
            Get
                Return _InUse
            End Get
        End Property

        Public Overrides Function GetHashCode() As Integer
            Return (_TableName.ToUpperInvariant() & "<>" & ConnectionKey()).GetHashCode()
        End Function

        Private Function ConnectionKey() As String
            If _Connection Is Nothing Then Return ""
            Return _Connection.ConnectionName & "<>" & _Connection.DatabaseServer & "<>" & _Connection.DatabaseName
        End Function

    End Class

End Namespace
