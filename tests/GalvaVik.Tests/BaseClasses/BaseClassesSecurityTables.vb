' Declares a users table and a user-roles table the way generated code does, over the TestDb
' connection with a MySQL adapter. Each table is a shared singleton whose constructor builds its
' definition from the XML string, names its record class and attaches the adapter's metadata to
' that definition. The records reach their columns through that singleton by internal column name.
' A user's roles come from a query on the roles table filtered by the user's id.
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider

Namespace Business

    ''' <summary>
    ''' The users table (UserID key, UserName, Password, Email) as generated code declares a users
    ''' table; its roles are in UserRoles.
    ''' </summary>
    Public Class UsersTable
        Inherits PrimaryKeyTable
        Implements IUserIdentityTable

        ''' <summary>
        ''' Shared so there is one definition per table; each record's constructor passes this
        ''' instance to its base.
        ''' </summary>
        Public Shared ReadOnly Instance As New UsersTable()

        ''' <summary>
        ''' The Email column has columnType Email, which the save-validation test relies on to
        ''' refuse a value that is not an address, even though the varchar column itself would take
        ''' it.
        ''' </summary>
        Public Const DefinitionString As String =
            "<XMLDefinition Type=""User""><Owner></Owner><TableName>Users</TableName><TableCodeName>Users</TableCodeName>" &
            "<TableAliasName>Users_</TableAliasName><ConnectionName>TestDb</ConnectionName><AppShortName>Test</AppShortName><ApplicationId>1</ApplicationId><ConcurrencyMethod></ConcurrencyMethod>" &
            "<canCreateRecords>Y</canCreateRecords><canEditRecords>Y</canEditRecords><canDeleteRecords>Y</canDeleteRecords><canViewRecords>Y</canViewRecords>" &
            "<ColumnDefinition>" &
            "<Column ColumnNum=""0""><columnName>UserID</columnName><columnUIName>User</columnUIName><columnType>Number</columnType><columnDBType>int</columnDBType><columnPK>Y</columnPK></Column>" &
            "<Column ColumnNum=""1""><columnName>UserName</columnName><columnUIName>User Name</columnUIName><columnType>String</columnType><columnDBType>varchar</columnDBType><columnLengthSet>50</columnLengthSet></Column>" &
            "<Column ColumnNum=""2""><columnName>Password</columnName><columnUIName>Password</columnUIName><columnType>Password</columnType><columnDBType>varchar</columnDBType><columnLengthSet>50</columnLengthSet></Column>" &
            "<Column ColumnNum=""3""><columnName>Email</columnName><columnUIName>Email</columnUIName><columnType>Email</columnType><columnDBType>varchar</columnDBType><columnLengthSet>50</columnLengthSet></Column>" &
            "</ColumnDefinition></XMLDefinition>"

        Protected Sub New()
            ' The definition has to exist before the adapter's metadata is attached to it below.
            Me.TableDefinition = BaseClassesTables.Define(DefinitionString, GetType(UsersTable))
            Me.RecordClassName = GetType(UsersRecord).AssemblyQualifiedName
            ' The connection name matches the ConnectionName in the XML and the TestDb connection
            ' string that the hosted application's web.config declares.
            Me.DataAdapter = New DynamicMySqlAdapter("TestDb")
            Me.TableDefinition.AdapterMetaData = Me.DataAdapter.AdapterMetaData
        End Sub

        ''' <summary>
        ''' Every column property looks up its column by internal name, so each string must match a
        ''' columnName in DefinitionString.
        ''' </summary>
        Public ReadOnly Property UserIdColumn As BaseColumn Implements IUserTable.UserIdColumn
            Get
                Return Me.TableDefinition.ColumnList.GetByInternalName("UserID")
            End Get
        End Property

        Public ReadOnly Property UserNameColumn As BaseColumn Implements IUserIdentityTable.UserNameColumn
            Get
                Return Me.TableDefinition.ColumnList.GetByInternalName("UserName")
            End Get
        End Property

        Public ReadOnly Property UserPasswordColumn As BaseColumn Implements IUserIdentityTable.UserPasswordColumn
            Get
                Return Me.TableDefinition.ColumnList.GetByInternalName("Password")
            End Get
        End Property

        Public ReadOnly Property UserEmailColumn As BaseColumn Implements IUserIdentityTable.UserEmailColumn
            Get
                Return Me.TableDefinition.ColumnList.GetByInternalName("Email")
            End Get
        End Property

        ''' <summary>
        ''' Gives the library the roles table through its shared singleton.
        ''' </summary>
        Public Function GetUserRoleTable() As IUserRoleTable Implements IUserIdentityTable.GetUserRoleTable
            Return UserRolesTable.Instance
        End Function
    End Class

    Public Class UsersRecord
        Inherits PrimaryKeyRecord
        Implements IUserIdentityRecord

        Public Sub New()
            MyBase.New(UsersTable.Instance)
        End Sub

        Public Function GetUserId() As String Implements IUserRecord.GetUserId
            ' Reads through the shared table's column, so the column object is the one from this
            ' table's definition.
            Return Me.GetString(UsersTable.Instance.UserIdColumn)
        End Function

        Public Function GetUserName() As String Implements IUserIdentityRecord.GetUserName
            Return Me.GetString(UsersTable.Instance.UserNameColumn)
        End Function

        Public Function GetUserPassword() As String Implements IUserIdentityRecord.GetUserPassword
            Return Me.GetString(UsersTable.Instance.UserPasswordColumn)
        End Function

        Public Function GetUserEmail() As String Implements IUserIdentityRecord.GetUserEmail
            Return Me.GetString(UsersTable.Instance.UserEmailColumn)
        End Function

        ''' <summary>
        ''' The roles of the user, read from the roles table by the user's id.
        ''' </summary>
        Public Function GetUserRoles() As String() Implements IUserIdentityRecord.GetUserRoles
            Dim roles As UserRolesTable = UserRolesTable.Instance
            ' Selects the role rows whose UserID equals this user's id, passed as text.
            Dim filter As New ColumnValueFilter(roles.UserIdColumn, Me.GetUserId(), BaseFilter.ComparisonOperator.EqualsTo, False)
            Dim list As New List(Of String)
            ' Reads from row 0 with a page size of 100, so a user with more roles gets only the
            ' first 100. The second argument passes no ordering.
            For Each role As UserRolesRecord In roles.GetRecordList(filter, Nothing, 0, 100)
                list.Add(role.GetUserRole())
            Next
            ' A user with no roles gets an empty array, not Nothing.
            Return list.ToArray()
        End Function
    End Class

    ''' <summary>
    ''' The roles table (UserID, Role) as generated code declares one.
    ''' </summary>
    Public Class UserRolesTable
        Inherits PrimaryKeyTable
        Implements IUserRoleTable

        Public Shared ReadOnly Instance As New UserRolesTable()

        ''' <summary>
        ''' Both columns are marked as key, so a row is identified by user and role together, and
        ''' one user can have several role rows.
        ''' </summary>
        Public Const DefinitionString As String =
            "<XMLDefinition Type=""Generic""><Owner></Owner><TableName>UserRoles</TableName><TableCodeName>UserRoles</TableCodeName>" &
            "<TableAliasName>UserRoles_</TableAliasName><ConnectionName>TestDb</ConnectionName><AppShortName>Test</AppShortName><ApplicationId>1</ApplicationId><ConcurrencyMethod></ConcurrencyMethod>" &
            "<canCreateRecords>Y</canCreateRecords><canEditRecords>Y</canEditRecords><canDeleteRecords>Y</canDeleteRecords><canViewRecords>Y</canViewRecords>" &
            "<ColumnDefinition>" &
            "<Column ColumnNum=""0""><columnName>UserID</columnName><columnUIName>User</columnUIName><columnType>Number</columnType><columnDBType>int</columnDBType><columnPK>Y</columnPK></Column>" &
            "<Column ColumnNum=""1""><columnName>Role</columnName><columnUIName>Role</columnUIName><columnType>String</columnType><columnDBType>varchar</columnDBType><columnLengthSet>50</columnLengthSet><columnPK>Y</columnPK></Column>" &
            "</ColumnDefinition></XMLDefinition>"

        Protected Sub New()
            Me.TableDefinition = BaseClassesTables.Define(DefinitionString, GetType(UserRolesTable))
            Me.RecordClassName = GetType(UserRolesRecord).AssemblyQualifiedName
            ' Uses the same connection as the users table, so both tables read the same database.
            Me.DataAdapter = New DynamicMySqlAdapter("TestDb")
            Me.TableDefinition.AdapterMetaData = Me.DataAdapter.AdapterMetaData
        End Sub

        Public ReadOnly Property UserIdColumn As BaseColumn Implements IUserTable.UserIdColumn
            Get
                Return Me.TableDefinition.ColumnList.GetByInternalName("UserID")
            End Get
        End Property

        ''' <summary>
        ''' The Role column, which GetUserRole reads for each record.
        ''' </summary>
        Public ReadOnly Property UserRoleColumn As BaseColumn Implements IUserRoleTable.UserRoleColumn
            Get
                Return Me.TableDefinition.ColumnList.GetByInternalName("Role")
            End Get
        End Property
    End Class

    Public Class UserRolesRecord
        Inherits PrimaryKeyRecord
        Implements IUserRoleRecord

        Public Sub New()
            ' Binds each new record to the roles table's singleton definition.
            MyBase.New(UserRolesTable.Instance)
        End Sub

        Public Function GetUserId() As String Implements IUserRecord.GetUserId
            Return Me.GetString(UserRolesTable.Instance.UserIdColumn)
        End Function

        Public Function GetUserRole() As String Implements IUserRoleRecord.GetUserRole
            ' GetUserRoles on a user collects this value from each matching row.
            Return Me.GetString(UserRolesTable.Instance.UserRoleColumn)
        End Function
    End Class

End Namespace
