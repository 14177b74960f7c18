Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider

Namespace Business

    ''' <summary>
    ''' Customers (CustomerID key, Name, Latitude, Longitude), declared as generated code declares a table: the table
    ''' definition string read by XmlTableDefinition, a shared Instance, the record class by name.
    ''' </summary>
    Public Class CustomersTable
        Inherits PrimaryKeyTable

        Public Shared ReadOnly Instance As New CustomersTable()

        Public Const DefinitionString As String =
            "<XMLDefinition Type=""Generic""><Owner></Owner><TableName>Customers</TableName><TableCodeName>Customers</TableCodeName>" &
            "<TableAliasName>Customers_</TableAliasName><ConnectionName>TestDb</ConnectionName><AppShortName>Test</AppShortName><ApplicationId>1</ApplicationId><ConcurrencyMethod></ConcurrencyMethod>" &
            "<canCreateRecords>Y</canCreateRecords><canEditRecords>Y</canEditRecords><canDeleteRecords>Y</canDeleteRecords><canViewRecords>Y</canViewRecords>" &
            "<ColumnDefinition>" &
            "<Column ColumnNum=""0""><columnName>CustomerID</columnName><columnUIName>Customer</columnUIName><columnType>Number</columnType><columnDBType>int</columnDBType><columnPK>Y</columnPK><columnRequired>Y</columnRequired></Column>" &
            "<Column ColumnNum=""1""><columnName>Name</columnName><columnUIName>Name</columnUIName><columnType>String</columnType><columnDBType>nvarchar</columnDBType><columnLengthSet>50</columnLengthSet></Column>" &
            "<Column ColumnNum=""2""><columnName>Latitude</columnName><columnUIName>Latitude</columnUIName><columnType>Number</columnType><columnDBType>decimal</columnDBType></Column>" &
            "<Column ColumnNum=""3""><columnName>Longitude</columnName><columnUIName>Longitude</columnUIName><columnType>Number</columnType><columnDBType>decimal</columnDBType></Column>" &
            "</ColumnDefinition></XMLDefinition>"

        Protected Sub New()
            Me.TableDefinition = BaseClassesTables.Define(BaseClassesTables.Typed(DefinitionString, "MySQL"), GetType(CustomersTable))
            Me.RecordClassName = GetType(CustomersRecord).AssemblyQualifiedName
            Me.DataAdapter = New DynamicMySqlAdapter("TestDb")
            Me.TableDefinition.AdapterMetaData = Me.DataAdapter.AdapterMetaData
        End Sub
    End Class

    Public Class CustomersRecord
        Inherits PrimaryKeyRecord
        Public Sub New()
            MyBase.New(CustomersTable.Instance)
        End Sub
    End Class

    ''' <summary>
    ''' Orders (OrderID identity key, CustomerID foreign key shown as the customer's Name, Amount,
    ''' OrderDate, Note).
    ''' </summary>
    Public Class OrdersTable
        Inherits PrimaryKeyTable

        Public Shared ReadOnly Instance As New OrdersTable()

        Public Const DefinitionString As String =
            "<XMLDefinition Type=""Generic""><Owner></Owner><TableName>Orders</TableName><TableCodeName>Orders</TableCodeName>" &
            "<TableAliasName>Orders_</TableAliasName><ConnectionName>TestDb</ConnectionName><AppShortName>Test</AppShortName><ApplicationId>1</ApplicationId><ConcurrencyMethod></ConcurrencyMethod>" &
            "<canCreateRecords>Y</canCreateRecords><canEditRecords>Y</canEditRecords><canDeleteRecords>Y</canDeleteRecords><canViewRecords>Y</canViewRecords>" &
            "<ColumnDefinition>" &
            "<Column ColumnNum=""0""><columnName>OrderID</columnName><columnUIName>Order</columnUIName><columnType>Number</columnType><columnDBType>int</columnDBType><columnPK>Y</columnPK><columnIdentity>Y</columnIdentity><columnComputed>Y</columnComputed></Column>" &
            "<Column ColumnNum=""1""><columnName>CustomerID</columnName><columnUIName>Customer</columnUIName><columnType>Number</columnType><columnDBType>int</columnDBType>" &
            "<columnFKName>FK_Orders_Customers</columnFKName><columnFKTable>{0}</columnFKTable><columnFKColumn>CustomerID</columnFKColumn><columnFKColumnDisplay>Name</columnFKColumnDisplay><applyDFKA>Y</applyDFKA></Column>" &
            "<Column ColumnNum=""2""><columnName>Amount</columnName><columnUIName>Amount</columnUIName><columnType>Currency</columnType><columnDBType>decimal</columnDBType></Column>" &
            "<Column ColumnNum=""3""><columnName>OrderDate</columnName><columnUIName>Order Date</columnUIName><columnType>Date</columnType><columnDBType>datetime</columnDBType></Column>" &
            "<Column ColumnNum=""4""><columnName>Note</columnName><columnUIName>Note</columnUIName><columnType>String</columnType><columnDBType>nvarchar</columnDBType><columnLengthSet>200</columnLengthSet></Column>" &
            "</ColumnDefinition></XMLDefinition>"

        Protected Sub New()
            Dim customers As TableDefinition = CustomersTable.Instance.TableDefinition
            Me.TableDefinition = BaseClassesTables.Define(String.Format(BaseClassesTables.Typed(DefinitionString, "MySQL"), customers.TableClassName), GetType(OrdersTable))
            Me.RecordClassName = GetType(OrdersRecord).AssemblyQualifiedName
            Me.DataAdapter = New DynamicMySqlAdapter("TestDb")
            Me.TableDefinition.AdapterMetaData = Me.DataAdapter.AdapterMetaData
        End Sub
    End Class

    Public Class OrdersRecord
        Inherits PrimaryKeyRecord
        Public Sub New()
            MyBase.New(OrdersTable.Instance)
        End Sub
    End Class

End Namespace

Public Module BaseClassesTables

    ''' <summary>
    ''' Reads a table definition string into a TableDefinition for the table class t.
    ''' </summary>
    Public Function Define(ByVal xml As String, ByVal t As Type) As TableDefinition
        Dim td As New TableDefinition()
        td.TableClassName = t.AssemblyQualifiedName
        Dim def As New XmlTableDefinition(xml)
        def.InitializeTableDefinition(td)
        UseProgramSettings()
        Return td
    End Function

    ''' <summary>
    ''' Under Mono, System.Web's first use in a process that is no web application (by these
    ''' tests or others in the same run) puts its own configuration in place of the program's
    ''' (App.config), and the settings BaseClasses reads (ApplicationNamespace, ApplicationName)
    ''' vanish; this puts a configuration of the program's back.
    ''' </summary>
    Public Sub UseProgramSettings()
        Dim flags As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static
        Dim manager As Type = GetType(System.Configuration.ConfigurationManager)
        Dim clientSystem As Object = Activator.CreateInstance(manager.Assembly.GetType("System.Configuration.ClientConfigurationSystem"), True)
        manager.GetMethod("ChangeConfigurationSystem", flags).Invoke(Nothing, New Object() {clientSystem})
    End Sub

    Public ReadOnly Property Orders As TableDefinition
        Get
            Return Business.OrdersTable.Instance.TableDefinition
        End Get
    End Property

    ''' <summary>
    ''' The Orders definition as a database of the dialect describes it (its own column types),
    ''' with the dialect's adapter metadata, as a generated table of that database has it.
    ''' </summary>
    Public Function OrdersFor(ByVal dialect As String) As TableDefinition
        Dim metaData As AdapterMetaData = Adapter(dialect).AdapterMetaData
        Dim customers As TableDefinition = Define(Typed(Business.CustomersTable.DefinitionString, dialect), GetType(Business.CustomersTable))
        customers.AdapterMetaData = metaData
        Dim orders As TableDefinition = Define(String.Format(Typed(Business.OrdersTable.DefinitionString, dialect), customers.TableClassName), GetType(Business.OrdersTable))
        orders.AdapterMetaData = metaData
        Return orders
    End Function

    ''' <summary>
    ''' The definition string with the column types a database of the dialect reports.
    ''' </summary>
    Public Function Typed(ByVal xml As String, ByVal dialect As String) As String
        Dim types As String()
        Select Case dialect
            Case "Oracle" : types = {"NUMBER", "NUMBER", "DATE", "NVARCHAR2"}
            Case "MySQL" : types = {"int", "decimal", "datetime", "varchar"}
            Case Else : types = {"int", "decimal", "datetime", "nvarchar"}
        End Select
        Return xml.Replace(">int<", ">" & types(0) & "<").Replace(">decimal<", ">" & types(1) & "<").Replace(">datetime<", ">" & types(2) & "<").Replace(">nvarchar<", ">" & types(3) & "<")
    End Function

    ''' <summary>
    ''' Makes HttpContext.Current a request for url with a new session, as a web application has
    ''' it; the application's folder is the test folder.
    ''' </summary>
    Public Function StartRequest(ByVal url As String) As System.Web.HttpContext
        AppDomain.CurrentDomain.SetData(".appPath", AppDomain.CurrentDomain.BaseDirectory)
        AppDomain.CurrentDomain.SetData(".appVPath", "/")
        AppDomain.CurrentDomain.SetData(".hostingVirtualPath", "/")
        AppDomain.CurrentDomain.SetData(".hostingInstallDir", AppDomain.CurrentDomain.BaseDirectory)
        Dim uri As New Uri(url)
        Dim context As New System.Web.HttpContext(New System.Web.HttpRequest("", url, uri.Query.TrimStart("?"c)), New System.Web.HttpResponse(New IO.StringWriter()))
        System.Web.SessionState.SessionStateUtility.AddHttpSessionStateToContext(context, New System.Web.SessionState.HttpSessionStateContainer("s1", New System.Web.SessionState.SessionStateItemCollection(), New System.Web.HttpStaticObjectsCollection(), 20, True, System.Web.HttpCookieMode.UseCookies, System.Web.SessionState.SessionStateMode.InProc, False))
        System.Web.HttpContext.Current = context
        UseProgramSettings()
        Return context
    End Function

    Public Function Col(ByVal td As TableDefinition, ByVal name As String) As BaseColumn
        Return td.ColumnList.GetByInternalName(name)
    End Function

    Public Function Adapter(ByVal dialect As String) As BaseClasses.IRelationalDataAdapter
        Select Case dialect
            Case "SQLServer" : Return New DynamicSQLServerAdapter("TestDb")
            Case "MySQL" : Return New DynamicMySqlAdapter("TestDb")
            Case "Oracle" : Return New Oracle9DynamicSQLAdapter("TestDb")
            Case Else : Return New DynamicAccessAdapter("TestDb")
        End Select
    End Function

    ''' <summary>
    ''' The generation arguments an adapter of the dialect builds its SQL with.
    ''' </summary>
    Public Function GenArgs(ByVal dialect As String) As SqlGenerationArgs
        Dim args As New SqlGenerationArgs()
        args.Adapter = Adapter(dialect)
        args.Encoder = New SqlFragmentEncoder()
        Return args
    End Function

End Module

''' <summary>
''' The BaseClasses tests share the library's settings and the process configuration, so they
''' run one at a time and apart from the other tests.
''' </summary>
<CollectionDefinition("BaseClasses", DisableParallelization:=True)>
Public Class BaseClassesCollection
End Class
