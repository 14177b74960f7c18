Imports BaseClasses.Configuration
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider
Imports MySql.Data.MySqlClient

''' <summary>
''' BaseClasses tests against the MariaDB that .ci/run starts (connection string in
''' GALVAVIK_TEST_MYSQL): the tables of BaseClassesTables, made and filled here.
''' </summary>
<Collection("BaseClasses")>
Public Class BaseClassesDatabaseTests
    Implements IDisposable

    Friend Shared ReadOnly ConnectionString As String =
        If(Environment.GetEnvironmentVariable("GALVAVIK_TEST_MYSQL"), "Server=127.0.0.1;Port=3306;Database=galvavik_test;Uid=galvavik;Pwd=galvavik;")

    Private ReadOnly _Transaction As SqlTransaction

    Public Sub New()
        Execute("DROP TABLE IF EXISTS Orders", "DROP TABLE IF EXISTS Customers",
                "CREATE TABLE Customers (CustomerID int NOT NULL PRIMARY KEY, Name varchar(50), Latitude decimal(9,6), Longitude decimal(9,6))",
                "CREATE TABLE Orders (OrderID int NOT NULL AUTO_INCREMENT PRIMARY KEY, CustomerID int, Amount decimal(10,2), OrderDate datetime, Note varchar(200), FOREIGN KEY (CustomerID) REFERENCES Customers(CustomerID))",
                "INSERT INTO Customers VALUES (1, 'Ann', 60, 10), (2, 'Bob', 60.05, 10.05), (3, 'Cid', 61, 11)",
                "INSERT INTO Orders (CustomerID, Amount, OrderDate, Note) VALUES (1, 5, '2026-01-01', 'rush'), (2, 20, '2026-01-02', 'rush order'), (3, 30, '2026-01-03', 'slow'), (1, 40, '2026-01-04', 'RUSH again'), (2, 50, '2026-01-05', NULL)")
        UseProgramSettings()
        _Transaction = SqlTransaction.GetOrCreateTransaction()
        Dim conn As DatabaseConnection = DatabaseConnection.Parse("TestDb", ConnectionString, "MySql.Data.MySqlClient")
        If Not _Transaction.NameStringTable.ContainsKey("TestDb") Then _Transaction.NameStringTable.Add("TestDb", conn)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _Transaction.RollBack()
        _Transaction.Release(True)
    End Sub

    <Fact>
    Public Sub PageOfRecords()
        Dim where As New WhereClause()
        where.iAND(Col(Orders, "Note"), BaseFilter.ComparisonOperator.Contains, "rush")
        Dim order As New OrderBy(False, False)
        order.Add(Col(Orders, "Amount"), OrderByItem.OrderDir.Desc)
        Dim total As Integer
        Dim page As System.Collections.ArrayList = Business.OrdersTable.Instance.GetRecordList(where.GetFilter(), order, 0, 2, total)
        Assert.Equal(3, total)
        Assert.Equal(2, page.Count)
        Dim first As Business.OrdersRecord = CType(page(0), Business.OrdersRecord)
        Assert.Equal(40D, CDec(first.GetValue(Col(Orders, "Amount")).Value))
    End Sub

    ''' <summary>
    ''' Runs the statements in order on one connection of their own.
    ''' </summary>
    Private Shared Sub Execute(ByVal ParamArray statements() As String)
        ExecuteOn(ConnectionString, statements)
    End Sub

    ''' <summary>
    ''' Runs the statements in order on one connection of their own to the server (and database) the string names.
    ''' </summary>
    Friend Shared Sub ExecuteOn(ByVal connection As String, ByVal ParamArray statements() As String)
        Using cn As New MySqlConnection(connection)
            cn.Open()
            For Each sql As String In statements
                Using cmd As New MySqlCommand(sql, cn)
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
    End Sub

    Private Shared Function Scalar(ByVal sql As String) As Object
        Using cn As New MySqlConnection(ConnectionString)
            cn.Open()
            Using cmd As New MySqlCommand(sql, cn)
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    Private Shared Function Key(ByVal orderId As Integer) As KeyValue
        Dim id As New KeyValue()
        id.AddElement(Col(Orders, "OrderID"), New ColumnValue(orderId))
        Return id
    End Function

    ''' <summary>
    ''' One record by key; a new record inserted, one updated, one deleted by key and the rest by
    ''' a filter, all committed with the request transaction.
    ''' </summary>
    <Fact>
    Public Sub ReadInsertUpdateDelete()
        Dim table As Business.OrdersTable = Business.OrdersTable.Instance
        Dim second As Business.OrdersRecord = CType(table.GetRecordData(Key(2), False), Business.OrdersRecord)
        Assert.Equal("rush order", second.GetValue(Col(Orders, "Note")).Value)

        Dim added As Business.OrdersRecord = CType(table.CreateRecord(Nothing), Business.OrdersRecord)
        added.SetString("3", Col(Orders, "CustomerID"))
        added.SetString("60", Col(Orders, "Amount"))
        added.SetString("new", Col(Orders, "Note"))
        added.Save()

        Dim changed As Business.OrdersRecord = CType(table.GetRecordData(Key(3), True), Business.OrdersRecord)
        changed.SetString("fast", Col(Orders, "Note"))
        changed.Save()

        table.DeleteRecordData(Key(1))
        Dim where As New WhereClause()
        where.iAND(Col(Orders, "Amount"), BaseFilter.ComparisonOperator.Greater_Than_Or_Equal, "40")
        where.iAND(Col(Orders, "Note"), BaseFilter.ComparisonOperator.Not_Equals, "new")
        table.DeleteRecordList(where.GetFilter())
        _Transaction.Commit()

        Assert.Equal(1L, CLng(Scalar("SELECT COUNT(*) FROM Orders WHERE Note = 'new' AND Amount = 60 AND CustomerID = 3")))
        Assert.Equal("fast", CStr(Scalar("SELECT Note FROM Orders WHERE OrderID = 3")))
        Assert.Equal("2,3,5,6", CStr(Scalar("SELECT GROUP_CONCAT(OrderID ORDER BY OrderID) FROM Orders")))
    End Sub

    ''' <summary>
    ''' A page read with the foreign key shown by the customer's name (a join), ordered by that
    ''' name, and the count of the rows it pages through.
    ''' </summary>
    <Fact>
    Public Sub JoinedPageAndCount()
        Dim table As Business.OrdersTable = Business.OrdersTable.Instance
        Dim selection As New SqlBuilderColumnSelection(True, False)
        selection.AddColumn(Col(Orders, "OrderID"))
        selection.AddColumn(Col(Orders, "CustomerID"))
        Dim order As New OrderBy(True, False)
        order.Add(Col(Orders, "CustomerID"), OrderByItem.OrderDir.Desc)
        Dim where As New WhereClause()
        where.iAND(Col(Orders, "Amount"), BaseFilter.ComparisonOperator.Greater_Than, "10")
        Dim total As Integer
        Dim page As System.Collections.ArrayList = table.GetRecordList(selection, CType(selection.Clone(), SqlBuilderColumnSelection), CType(selection.Clone(), SqlBuilderColumnSelection), Nothing, where.GetFilter(), Nothing, order, 0, 3, total)
        Assert.Equal(4, total)
        Assert.Equal(4L, table.GetRecordListCount(Nothing, where.GetFilter(), Nothing, Nothing))
        ' Cid (3), then Bob (2) twice: ordered by the shown name, descending.
        Assert.Equal({3, 2, 2}, page.Cast(Of Business.OrdersRecord)().Select(Function(r) CInt(r.GetValue(Col(Orders, "CustomerID")).Value)).ToArray())
    End Sub

    ''' <summary>
    ''' A rolled back transaction leaves the table as it was; a key that is not there is an error.
    ''' </summary>
    <Fact>
    Public Sub RollbackAndMissingRecord()
        Dim table As Business.OrdersTable = Business.OrdersTable.Instance
        Dim changed As Business.OrdersRecord = CType(table.GetRecordData(Key(3), True), Business.OrdersRecord)
        changed.SetString("changed", Col(Orders, "Note"))
        changed.Save()
        table.DeleteRecordData(Key(4))
        _Transaction.RollBack()

        Assert.Equal("slow", CStr(Scalar("SELECT Note FROM Orders WHERE OrderID = 3")))
        Assert.Equal(5L, CLng(Scalar("SELECT COUNT(*) FROM Orders")))
        Assert.ThrowsAny(Of Exception)(Function() table.GetRecordData(Key(99), False))
    End Sub

    ''' <summary>
    ''' A user control's RollBackTransaction undoes the pending change, so a later commit leaves
    ''' the row as it was.
    ''' </summary>
    <Fact>
    Public Sub UserControlRollBack()
        Dim changed As Business.OrdersRecord = CType(Business.OrdersTable.Instance.GetRecordData(Key(3), True), Business.OrdersRecord)
        changed.SetString("changed", Col(Orders, "Note"))
        changed.Save()
        Call New BaseClasses.Web.UI.BaseUserControl().RollBackTransaction(Nothing)
        _Transaction.Commit()

        Assert.Equal("slow", CStr(Scalar("SELECT Note FROM Orders WHERE OrderID = 3")))
    End Sub

    ''' <summary>
    ''' A dependent save: a new order of a new customer takes the customer's key and is
    ''' saved when the customer is.
    ''' </summary>
    <Fact>
    Public Sub DependentSave()
        Dim customers As TableDefinition = Business.CustomersTable.Instance.TableDefinition
        Dim customer As Business.CustomersRecord = CType(Business.CustomersTable.Instance.CreateRecord(Nothing), Business.CustomersRecord)
        customer.SetString("4", Col(customers, "CustomerID"))
        customer.SetString("Dee", Col(customers, "Name"))
        Dim order As Business.OrdersRecord = CType(Business.OrdersTable.Instance.CreateRecord(Nothing), Business.OrdersRecord)
        order.SetString("70", Col(Orders, "Amount"))
        Dim dependencies As RecordDependencyManager = _Transaction.GetRecordDependencyManager()
        dependencies.CreateUpdateForeignKeyValueDependency(order, Orders.GetForeignKey(Col(Orders, "CustomerID")), customer, False)
        dependencies.CreateSaveOtherRecordFirstDependency(order, customer, False)
        customer.Save()
        _Transaction.Commit()
        Assert.Equal("Dee", CStr(Scalar("SELECT c.Name FROM Orders o JOIN Customers c ON c.CustomerID = o.CustomerID WHERE o.Amount = 70")))
    End Sub

    ''' <summary>
    ''' The sum of a column over a filter, and the distinct values of a column for a lookup.
    ''' </summary>
    <Fact>
    Public Sub StatisticsAndDistinctValues()
        Dim table As Business.OrdersTable = Business.OrdersTable.Instance
        Dim sum As New SqlBuilderColumnSelection(False, False)
        sum.AddColumn(Col(Orders, "Amount"), SqlBuilderColumnOperation.OperationType.Sum)
        Dim where As New WhereClause()
        where.iAND(Col(Orders, "CustomerID"), BaseFilter.ComparisonOperator.EqualsTo, "2")
        Assert.Equal(70D, CDec(table.GetColumnStatistics(sum, where.GetFilter(), Nothing, 0, 100)))

        Dim customers As New SqlBuilderColumnSelection(False, True)
        customers.AddColumn(Col(Orders, "CustomerID"))
        Dim order As New OrderBy(False, False)
        order.Add(Col(Orders, "CustomerID"), OrderByItem.OrderDir.Asc)
        Assert.Equal({"1", "2", "3"}, table.GetColumnValues(customers, Nothing, order, 0, 100))
        ' Expanded to the customer's name: the keys, ordered by the name.
        Dim expanded As New SqlBuilderColumnSelection(True, True)
        expanded.AddColumn(Col(Orders, "CustomerID"))
        Dim byName As New OrderBy(True, False)
        byName.Add(Col(Orders, "CustomerID"), OrderByItem.OrderDir.Desc)
        Assert.Equal({"3", "2", "1"}, table.GetColumnValues(expanded, Nothing, byName, 0, 100))
    End Sub

    ''' <summary>
    ''' The aggregate data source a chart reads: the amounts summed per customer, as the
    ''' customer's name (joined) and the total column.
    ''' </summary>
    <Fact>
    Public Sub AggregateDataSource()
        Dim table As Business.OrdersTable = Business.OrdersTable.Instance
        Dim source As New DataSource("AmountByCustomer", table)
        Dim customers As Business.CustomersTable = Business.CustomersTable.Instance
        source.AddJoin(Col(Orders, "CustomerID"), table, Col(customers.TableDefinition, "CustomerID"), customers)
        source.AddSelectItem(New SelectItem(Col(customers.TableDefinition, "Name"), customers, False, "Customer"))
        source.AddSelectItem(New SelectItem(SelectItem.Operation.SUM, New SelectItem(Col(Orders, "Amount"), table, False), "Total"))
        source.AddAggregateOrderBy("Customer", OrderByItem.OrderDir.Asc)
        source.LoadData(True)
        If source.ErrorMessage <> "" Then Throw New Exception(source.ErrorMessage)
        Assert.Equal({"Ann", "Bob", "Cid"}, source.GetStringColumn("Customer"))
        Assert.Equal({45D, 70D, 30D}, source.GetDecimalColumn("Total"))
    End Sub

    ''' <summary>
    ''' Export to delimited text: the column titles, then one line per record of the filter, with
    ''' the foreign key's shown name next to it and a NULL as an empty value.
    ''' </summary>
    <Fact>
    Public Sub ExportToDelimitedText()
        Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
        Try
            Dim where As New WhereClause()
            where.iAND(Col(Orders, "CustomerID"), BaseFilter.ComparisonOperator.EqualsTo, "2")
            Dim text As String = Business.OrdersTable.Instance.ExportRecordData(where.GetFilter())
            Dim lines As String() = text.Split(New String() {vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries)
            Assert.Equal(3, lines.Length)
            Assert.Equal("""Order"",""Customer"",""Name"",""Amount"",""Order Date"",""Note""", lines(0))
            Assert.Equal({"2,2,Bob,20.00,2026-01-02 00:00:00,rush order", "5,2,Bob,50.00,2026-01-05 00:00:00,"}, lines.Skip(1).OrderBy(Function(l) l).ToArray())
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    Private Shared Function OrderIds(ByVal filter As BaseFilter) As Integer()
        Dim order As New OrderBy(False, False)
        order.Add(Col(Orders, "OrderID"), OrderByItem.OrderDir.Asc)
        Return Business.OrdersTable.Instance.GetRecordList(filter, order, 0, 10).Cast(Of Business.OrdersRecord)().Select(Function(r) CInt(r.GetValue(Col(Orders, "OrderID")).Value)).ToArray()
    End Function

    ''' <summary>
    ''' Free-text search over the note and the customer shown for the foreign key, in any case;
    ''' with a comparison in a where clause that is saved as XML and read back.
    ''' </summary>
    <Fact>
    Public Sub SearchAndFilterFromXml()
        Dim search As New SearchFilter(False, False, False, {Col(Orders, "Note"), Col(Orders, "CustomerID")}, {"AGAIN", "bob"})
        Assert.Equal({2, 4, 5}, OrderIds(search))
        Dim where As New WhereClause()
        where.iAND(search)
        where.iAND(Col(Orders, "Amount"), BaseFilter.ComparisonOperator.Greater_Than_Or_Equal, "30")
        Assert.Equal({4, 5}, OrderIds(BaseFilter.DeSerializeFromXml(where.GetFilter().SerializeToXml("F").OuterXml)))
    End Sub

    ''' <summary>
    ''' The customers within 10 km of a point, the farthest first.
    ''' </summary>
    <Fact>
    Public Sub GeoFilterAndOrder()
        Dim customers As TableDefinition = Business.CustomersTable.Instance.TableDefinition
        Dim near As New GeoFilter(Col(customers, "Latitude"), Col(customers, "Longitude"), 60, 10, 10)
        Dim farthestFirst As New GeoOrderBy(Col(customers, "Latitude"), Col(customers, "Longitude"), 60, 10, OrderByItem.OrderDir.Desc)
        Dim found As System.Collections.ArrayList = Business.CustomersTable.Instance.GetRecordList(near, farthestFirst, 0, 10)
        Assert.Equal({"Bob", "Ann"}, found.Cast(Of Business.CustomersRecord)().Select(Function(r) CStr(r.GetValue(Col(customers, "Name")).Value)).ToArray())
    End Sub

    ''' <summary>
    ''' A one-row read by key fails when the server does not answer; it gives the order, and an
    ''' empty list for a key that is not there.
    ''' </summary>
    <Fact>
    Public Sub OneRowByKeyAndUnreachableServer()
        Dim table As Business.OrdersTable = Business.OrdersTable.Instance
        Dim saved As Object = _Transaction.NameStringTable("TestDb")
        _Transaction.NameStringTable("TestDb") = DatabaseConnection.Parse("TestDb", ConnectionString.Replace("Port=3306", "Port=1"), "MySql.Data.MySqlClient")
        Try
            Assert.StartsWith("Unable to connect to database.", Assert.ThrowsAny(Of Exception)(Function() table.GetRecordList(Key(2), Nothing, Nothing, CType(Nothing, GroupBy), CType(Nothing, OrderBy), 0, 1)).Message)
        Finally
            _Transaction.NameStringTable("TestDb") = saved
        End Try
        Assert.Equal(1, table.GetRecordList(Key(2), Nothing, Nothing, CType(Nothing, GroupBy), CType(Nothing, OrderBy), 0, 1).Count)
        Assert.Equal(0, table.GetRecordList(Key(99), Nothing, Nothing, CType(Nothing, GroupBy), CType(Nothing, OrderBy), 0, 1).Count)
    End Sub

    ''' <summary>
    ''' A server that does not answer fails the read; a second customer with a key already
    ''' taken is refused.
    ''' </summary>
    <Fact>
    Public Sub DuplicateKeyAndUnreachableServer()
        Dim saved As Object = _Transaction.NameStringTable("TestDb")
        _Transaction.NameStringTable("TestDb") = DatabaseConnection.Parse("TestDb", ConnectionString.Replace("Port=3306", "Port=1"), "MySql.Data.MySqlClient")
        Try
            Assert.StartsWith("Unable to connect to database.", Assert.ThrowsAny(Of Exception)(Function() Business.OrdersTable.Instance.GetRecordList(Nothing, Nothing, 0, 10)).Message)
        Finally
            _Transaction.NameStringTable("TestDb") = saved
        End Try

        Dim customers As TableDefinition = Business.CustomersTable.Instance.TableDefinition
        Dim twin As Business.CustomersRecord = CType(Business.CustomersTable.Instance.CreateRecord(Nothing), Business.CustomersRecord)
        twin.SetString("1", Col(customers, "CustomerID"))
        twin.SetString("Twin", Col(customers, "Name"))
        Dim duplicate As Exception = Record.Exception(Sub()
                                                          twin.Save()
                                                          _Transaction.Commit()
                                                      End Sub)
        Assert.Contains("Duplicate", duplicate.Message)
    End Sub

    ''' <summary>
    ''' Makes the users table (ann with the Admin role, bob with Sales) and its roles table.
    ''' </summary>
    Private Shared Sub CreateUsers()
        Execute("DROP TABLE IF EXISTS UserRoles", "DROP TABLE IF EXISTS Users",
                "CREATE TABLE Users (UserID int NOT NULL PRIMARY KEY, UserName varchar(50), Password varchar(50), Email varchar(50))",
                "CREATE TABLE UserRoles (UserID int NOT NULL, Role varchar(50) NOT NULL, PRIMARY KEY (UserID, Role))",
                "INSERT INTO Users VALUES (1, 'ann', 'secret', 'ann@example.com'), (2, 'bob', 'pw', 'bob@example.com')",
                "INSERT INTO UserRoles VALUES (1, 'Admin'), (2, 'Sales')")
    End Sub

    ''' <summary>
    ''' Sign-in against the users table in a request with a session: a wrong password
    ''' fails and signs out, the right one signs in with the user's roles, a role check passes for
    ''' a role the user has and fails for another, sign-out leaves nobody signed in; each step is
    ''' reported to the handler.
    ''' </summary>
    <Fact>
    Public Sub SignInRolesAndSignOut()
        CreateUsers()
        StartRequest("http://localhost/default.aspx")
        Dim settings As ApplicationSettings = ApplicationSettings.Current
        Dim identityTable As Reflection.FieldInfo = GetType(ApplicationSettings).GetField("_UserIdentityTable", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Dim saved As Object() = {settings.AuthenticationType, settings.RoleManagement, settings.CurrentRoleManagement, identityTable.GetValue(settings)}
        Try
            settings.AuthenticationType = "ProprietorySecurity"
            settings.RoleManagement = "ProprietoryRoles"
            settings.CurrentRoleManagement = New BaseClasses.Utils.ProprietoryRoles()
            identityTable.SetValue(settings, GetType(Business.UsersTable).AssemblyQualifiedName)
            Dim steps As New List(Of String)
            Dim security As New BaseClasses.Utils.RoleBasedSecurity()
            security.InitializeDelegate(Sub(e) steps.Add(e.EventType.ToString()))
            Dim message As String = Nothing

            Assert.False(security.SetLoginInfo("ann", "wrong", message))
            Assert.Equal("", security.GetUserStatus())
            Assert.True(security.SetLoginInfo("ann", "secret", message))
            Assert.Equal("ann", security.GetUserStatus())
            Assert.Equal(BaseClasses.Utils.SecurityControls.ValidationResults.Validated_inRole, security.ValidateCurrentUser("Admin"))
            Assert.Equal(BaseClasses.Utils.SecurityControls.ValidationResults.Validated_not_inRole, security.ValidateCurrentUser("Sales"))
            Assert.True(security.Logout(Nothing))
            Assert.Equal("", security.GetUserStatus())
            Assert.Equal(BaseClasses.Utils.SecurityControls.ValidationResults.NotValidated, security.ValidateCurrentUser("Admin"))
            Assert.Equal({"LoggingIn", "LoggingOut", "LoggedOut", "LoggingIn", "LoggedIn", "LoggingOut", "LoggedOut"}, steps.ToArray())
        Finally
            settings.AuthenticationType = CStr(saved(0))
            settings.RoleManagement = CStr(saved(1))
            settings.CurrentRoleManagement = CType(saved(2), BaseClasses.IRolesManagement)
            identityTable.SetValue(settings, saved(3))
            Web.HttpContext.Current = Nothing
        End Try
    End Sub

End Class
