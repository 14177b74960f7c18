' Checks the SQL text that the BaseClasses builders produce for the SQL Server, MySQL, Oracle and
' Access dialects by comparing strings. Each theory row takes its generation arguments from
' GenArgs and a dialect-typed Orders definition from OrdersFor. The same selection, filter,
' ordering and grouping then go through the builders' Resolve and ToSql, and RDbAdapterUtils
' assembles the count, insert, update and delete statements. One TableJoinList is shared by these
' calls, and the customer join it gains is what the FROM clause is later built from.
' NoteAndAmountFilter feeds both the count query and the delete, so each dialect shows the same
' filter twice.
Imports System.Data
Imports BaseClasses.Configuration
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider

''' <summary>
''' The SQL each dialect builds, through the library's own builders
''' with each adapter's generation arguments; no database is reached.
''' </summary>
<Collection("BaseClasses")>
Public Class BaseClassesSqlTests

    ''' <summary>
    ''' The filter takes the table definition so its columns carry that dialect's quoting and alias;
    ''' the expected SQL lists the Amount test first and upper-cases the text to 'RUSH'.
    ''' </summary>
    Private Shared Function NoteAndAmountFilter(ByVal orders As TableDefinition) As BaseFilter
        Dim where As New WhereClause()
        where.iAND(Col(orders, "Note"), BaseFilter.ComparisonOperator.Contains, "rush")
        where.iAND(Col(orders, "Amount"), BaseFilter.ComparisonOperator.Greater_Than, "10")
        Return where.GetFilter()
    End Function

    ''' <summary>
    ''' A page read: the foreign key shown by the customer's name through a left outer join, a sum,
    ''' the filter (free text on the note, a number compared), distinct columns and their count, the
    ''' order by the shown name, the case-insensitive grouping.
    ''' </summary>
    <Theory>
    <InlineData("SQLServer", " SELECT COUNT(*) FROM ( SELECT DISTINCT [Orders_].[OrderID], [Orders_].[CustomerID], [CustomerID].[Name], SUM([Orders_].[Amount]) FROM [Orders] [Orders_] LEFT OUTER JOIN [Customers] [CustomerID] ON ([Orders_].[CustomerID] = [CustomerID].[CustomerID]) WHERE (([Orders_].[Amount] > 10) AND (UPPER([Orders_].[Note]) LIKE ('%' + N'RUSH' + '%'))) ) T ", "[CustomerID].[Name] Desc", "UPPER([Orders_].[Note])")>
    <InlineData("MySQL", " SELECT COUNT(*) FROM ( SELECT DISTINCT `Orders_`.`OrderID`, `Orders_`.`CustomerID`, `CustomerID`.`Name`, SUM(`Orders_`.`Amount`) FROM `Orders` `Orders_` LEFT OUTER JOIN `Customers` `CustomerID` ON (`Orders_`.`CustomerID` = `CustomerID`.`CustomerID`) WHERE ((`Orders_`.`Amount` > 10) AND (UPPER(`Orders_`.`Note`) LIKE CONCAT('%',  'RUSH',  '%'))) ) T ", "`CustomerID`.`Name` Desc", "UPPER(`Orders_`.`Note`)")>
    <InlineData("Oracle", " SELECT COUNT(*) FROM ( SELECT DISTINCT ""Orders_"".""OrderID"", ""Orders_"".""CustomerID"", ""CustomerID"".""Name"", SUM(""Orders_"".""Amount"") FROM ""Orders"" ""Orders_"" LEFT OUTER JOIN ""Customers"" ""CustomerID"" ON (""Orders_"".""CustomerID"" = ""CustomerID"".""CustomerID"") WHERE ((""Orders_"".""Amount"" > 10) AND (UPPER(""Orders_"".""Note"") LIKE ('%' || 'RUSH' || '%'))) ) T ", """CustomerID"".""Name"" Desc", "UPPER(""Orders_"".""Note"")")>
    <InlineData("Access", " SELECT COUNT(*) FROM ( SELECT DISTINCT [Orders_].[OrderID], [Orders_].[CustomerID], [CustomerID].[Name], SUM([Orders_].[Amount]) FROM ([Orders] [Orders_] LEFT OUTER JOIN [Customers] [CustomerID] ON ([Orders_].[CustomerID] = [CustomerID].[CustomerID])) WHERE (([Orders_].[Amount] > 10) AND (UCASE([Orders_].[Note]) LIKE ('%' & 'RUSH' & '%'))) ) T ", "[CustomerID].[Name] Desc", "UCASE([Orders_].[Note])")>
    Public Sub PageReadSql(ByVal dialect As String, ByVal countSql As String, ByVal orderSql As String, ByVal groupSql As String)
        Dim g As SqlGenerationArgs = GenArgs(dialect)
        Dim orders As TableDefinition = OrdersFor(dialect)
        Dim joins As New TableJoinList()
        ' This is distinct with foreign keys expanded, so resolving adds the customer's Name after
        ' CustomerID: three columns are asked for and four items come out.
        Dim selection As New SqlBuilderColumnSelection(True, True)
        selection.AddColumn(Col(orders, "OrderID"))
        selection.AddColumn(Col(orders, "CustomerID"))
        selection.AddColumn(Col(orders, "Amount"), SqlBuilderColumnOperation.OperationType.Sum)
        ' Only the returned builder is used from here on; the joins list now holds the Customers
        ' join, aliased by the foreign-key column name.
        Dim resolved As SqlBuilderColumnSelection = CType(selection.Resolve(g, joins), SqlBuilderColumnSelection)
        Dim selectSql As String = resolved.ToSql(g, joins)
        Dim whereSql As String = NoteAndAmountFilter(orders).ToSql(g, joins).Expression
        Dim order As New OrderBy(True, False)
        ' The ordering is asked on the foreign key, but after Resolve it names the customer's Name
        ' through the join alias, for example [CustomerID].[Name] Desc.
        order.Add(Col(orders, "CustomerID"), OrderByItem.OrderDir.Desc)
        ' With these arguments, the text column is wrapped in the dialect's upper-case function:
        ' UCASE for Access and UPPER elsewhere.
        Dim group As New GroupBy(False, True)
        group.AddColumn(Col(orders, "Note"))
        ' This must run after the selection is resolved, since it reads the joins list; Access
        ' nests the join in parentheses, so the adapter type is passed.
        Dim fromSql As String = RDbAdapterUtils.GenerateJoinedFromClause(RDbAdapterUtils.EncodeFromClause(g, orders), joins, g.Adapter.AdapterMetaData.AdapterType)

        ' The select is wrapped in a derived table named T, and its rows are counted.
        Assert.Equal(countSql, RDbAdapterUtils.EncodeCountQuery(resolved.IsDistinct, selectSql, fromSql, whereSql, "T", g.Adapter.AdapterMetaData.AdapterType))
        Assert.Equal(orderSql, CType(order.Resolve(g, joins), OrderBy).ToSql(g, joins))
        Assert.Equal(groupSql, group.ToSql(g, joins))
        ' The Sum on Amount is what makes this true.
        Assert.True(resolved.IsHasStatisticsOperations())
        Assert.Equal(4, resolved.Items.Length)
    End Sub

    ''' <summary>
    ''' Insert and update take the values as parameters, the update only the changed writable
    ''' columns and the key; delete takes the filter (copied through its XML form) without aliases.
    ''' Access is left out: Mono has no OLE DB provider to make its commands.
    ''' </summary>
    <Theory>
    <InlineData("SQLServer", DatabaseConnection.ConnectionType.SQLCLIENT, "INSERT INTO [Orders] ([OrderID],[CustomerID],[Amount],[OrderDate],[Note])  VALUES(@p_OrderID,@p_CustomerID,@p_Amount,@p_OrderDate,@p_Note) ", "UPDATE [Orders] SET [CustomerID] = @p_CustomerID, [Amount] = @p_Amount, [Note] = @p_Note  WHERE [OrderID] = @pk_OrderID", "DELETE FROM [Orders] WHERE (([Amount] > 10) AND (UPPER([Note]) LIKE ('%' + 'RUSH' + '%')))")>
    <InlineData("MySQL", DatabaseConnection.ConnectionType.MYSQLCLIENT, "INSERT INTO `Orders` (`OrderID`,`CustomerID`,`Amount`,`OrderDate`,`Note`)  VALUES(?p_OrderID,?p_CustomerID,?p_Amount,?p_OrderDate,?p_Note) ", "UPDATE `Orders` SET `CustomerID` = ?p_CustomerID, `Amount` = ?p_Amount, `Note` = ?p_Note  WHERE `OrderID` = ?pk_OrderID", "DELETE FROM `Orders` WHERE ((`Amount` > 10) AND (UPPER(`Note`) LIKE CONCAT('%',  'RUSH',  '%')))")>
    <InlineData("Oracle", DatabaseConnection.ConnectionType.ORACLECLIENT, "INSERT INTO ""Orders"" (""OrderID"",""CustomerID"",""Amount"",""OrderDate"",""Note"")  VALUES(:p_OrderID,:p_CustomerID,:p_Amount,:p_OrderDate,:p_Note) ", "UPDATE ""Orders"" SET ""CustomerID"" = :p_CustomerID, ""Amount"" = :p_Amount, ""Note"" = :p_Note  WHERE ""OrderID"" = :pk_OrderID", "DELETE FROM ""Orders"" WHERE ((""Amount"" > 10) AND (UPPER(""Note"") LIKE ('%' || 'RUSH' || '%')))")>
    Public Sub InsertUpdateDeleteSql(ByVal dialect As String, ByVal connectionType As DatabaseConnection.ConnectionType, ByVal insertSql As String, ByVal updateSql As String, ByVal deleteSql As String)
        ' This puts the program's configuration back before SqlProvider makes a connection, since
        ' the library reads its settings from it.
        UseProgramSettings()
        Dim g As SqlGenerationArgs = GenArgs(dialect)
        Dim orders As TableDefinition = OrdersFor(dialect)
        ' The connection is only used to make commands; its type decides the parameter marker (@,
        ' ? or :).
        Dim conn As IDbConnection = SqlProvider.GetConnection(connectionType, "")
        ' Values line up with the five columns by position; OrderID and OrderDate have none.
        Dim values As New RecordValue(New ColumnValue() {Nothing, New ColumnValue(7), New ColumnValue(12.5D), Nothing, New ColumnValue("rush")}, Nothing)
        Dim changed As Boolean() = {False, True, True, False, True}

        Dim insert As IDbCommand = SqlProvider.GetCommand(Nothing, conn)
        Dim hasIdentity As Boolean
        ' Although only three columns are marked changed, the expected INSERT names all five with
        ' a parameter each; hasIdentity comes back True because OrderID is an identity column.
        RDbAdapterUtils.EncodeSQLInsert(insert, conn, orders, values, changed, g, hasIdentity)
        Assert.Equal(insertSql, insert.CommandText)
        Assert.True(hasIdentity)
        ' Parameter 1 belongs to CustomerID, which was given 7.
        Assert.Equal(7, CInt(CType(insert.Parameters(1), IDataParameter).Value))

        Dim id As New KeyValue()
        id.AddElement(Col(orders, "OrderID"), New ColumnValue(5))
        Dim update As IDbCommand = SqlProvider.GetCommand(Nothing, conn)
        ' SET holds only the three changed columns, and OrderID appears only in WHERE with a pk_
        ' prefix, giving 3 + 1 = 4 parameters.
        RDbAdapterUtils.EncodeSQLUpdate(update, conn, orders, id, values, changed, g)
        Assert.Equal(updateSql, update.CommandText)
        Assert.Equal(4, update.Parameters.Count)

        ' Delete encodes bare column names without the table alias, and on SQL Server a plain
        ' 'RUSH' rather than the count query's N'RUSH'.
        Assert.Equal(deleteSql, RDbAdapterUtils.EncodeDeleteQuery(orders, NoteAndAmountFilter(orders), g))
    End Sub

    ''' <summary>
    ''' The minimum date goes to SQL Server as the earliest date its datetime holds.
    ''' </summary>
    <Fact>
    Public Sub MinimumDateForSqlServer()
        ' Date.MinValue comes out as a CONVERT with style 21 rather than as a bare literal.
        Assert.Equal("CONVERT(DateTime, '1753-01-01 00:00:00.000', 21)", RDbAdapterUtils.Encode(Date.MinValue, AdapterMetaData.SQLAdapterType.SQLServer))
    End Sub

End Class
