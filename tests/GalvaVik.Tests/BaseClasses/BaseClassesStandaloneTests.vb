Imports System.Globalization
Imports System.Threading
Imports BaseClasses.Configuration
Imports BaseClasses.Data
Imports BaseClasses.Utils

''' <summary>
''' BaseClasses tests that need no database or web request: a filter's and a selection's XML form,
''' free-text search, table metadata, typed parse and format, connection strings,
''' the Crypto round trip.
''' </summary>
<Collection("BaseClasses")>
Public Class BaseClassesStandaloneTests

    ''' <summary>
    ''' A where clause saved as XML and read back builds the same SQL and the same XML.
    ''' </summary>
    <Fact>
    Public Sub FilterXmlRoundTrip()
        UseProgramSettings()
        Dim g As BaseClasses.Data.SqlProvider.SqlGenerationArgs = GenArgs("MySQL")
        Dim where As New WhereClause()
        where.iAND(Col(Orders, "Note"), BaseFilter.ComparisonOperator.Contains, "rush")
        where.iOR(Col(Orders, "Amount"), BaseFilter.ComparisonOperator.Greater_Than_Or_Equal, "10")
        Dim filter As BaseFilter = where.GetFilter()
        Dim xml As String = filter.SerializeToXml("F").OuterXml

        Dim back As BaseFilter = BaseFilter.DeSerializeFromXml(xml)

        Assert.IsType(Of CompoundFilter)(back)
        Assert.Equal(xml, back.SerializeToXml("F").OuterXml)
        Assert.Equal(filter.ToSql(g, New TableJoinList()).Expression, back.ToSql(g, New TableJoinList()).Expression)
        Assert.Contains("'RUSH'", back.ToSql(g, New TableJoinList()).Expression)
    End Sub

    <Fact>
    Public Sub SelectionXmlRoundTrip()
        UseProgramSettings()
        Dim selection As New SqlBuilderColumnSelection(True, True)
        selection.AddColumn(Col(Orders, "Note"))
        selection.AddColumn(Col(Orders, "Amount"), SqlBuilderColumnOperation.OperationType.Max)

        Dim back As BaseSqlBuilder = BaseSqlBuilder.DeSerializeFromXml(selection.SerializeToXml("S").OuterXml)

        Dim read As SqlBuilderColumnSelection = Assert.IsType(Of SqlBuilderColumnSelection)(back)
        Assert.True(read.IsDistinct)
        Assert.True(read.ExpandForeignKeyColums)
        Assert.Equal(2, read.Items.Length)
        Assert.Same(Col(Orders, "Amount"), read.Items(1).Column)
        Assert.Equal(SqlBuilderColumnOperation.OperationType.Max, read.Items(1).Operation)
    End Sub

    ''' <summary>
    ''' Free-text search: terms are ANDed, "-" excludes, quotes keep a phrase, OR joins.
    ''' </summary>
    <Fact>
    Public Sub FreeTextSearchParsing()
        Dim ft As New FullTextExpression()
        Assert.Equal("(FORMSOF(INFLECTIONAL, red) AND FORMSOF(INFLECTIONAL, car))", ft.ToFullTextExpression("red car"))
        Assert.Equal("(((FORMSOF(INFLECTIONAL, rush) AND NOT FORMSOF(INFLECTIONAL, cancelled)) AND ""next day"") OR ""urgent*"")",
                     ft.ToFullTextExpression("rush -cancelled ""next day"" or urgent*"))
        Assert.Equal("rush", ft.GetFirstNonExcludedTerm("-cancelled rush"))
        Assert.Equal(String.Empty, ft.ToFullTextExpression(""))
    End Sub

    ''' <summary>
    ''' A hyphen inside a word divides it and excludes nothing.
    ''' </summary>
    <Fact>
    Public Sub FreeTextSearchHyphenatedWord()
        Assert.Equal("(FORMSOF(INFLECTIONAL, well) AND FORMSOF(INFLECTIONAL, known))", New FullTextExpression().ToFullTextExpression("well-known"))
    End Sub

    ''' <summary>
    ''' Table metadata as the definition gives it: the key, the foreign key with the table
    ''' and column it shows, the column rules, the rights, the table's SQL name and its class.
    ''' </summary>
    <Fact>
    Public Sub TableMetadata()
        UseProgramSettings()
        Assert.True(Orders.IsPrimaryKeyElement(Col(Orders, "OrderID")))
        Assert.False(Orders.IsPrimaryKeyElement(Col(Orders, "CustomerID")))
        Dim fk As ForeignKey = Orders.GetForeignKey(Col(Orders, "CustomerID"))
        Assert.Same(Business.CustomersTable.Instance.TableDefinition, fk.PrimaryKeyTableDefinition)
        Assert.Equal({"Name"}, fk.GetPrimaryKeyDisplayColumns().Select(Function(c) c.InternalName).ToArray())
        Assert.True(Col(Orders, "OrderID").IsIdentity)
        Assert.False(Col(Orders, "Note").IsRequired)
        Assert.True(Orders.IsAllowsRecordDeletion)
        Assert.Equal("`Orders`", Orders.ToSQLIdentifier(GenArgs("MySQL")))
        Assert.IsType(Of Business.OrdersTable)(Orders.CreateBaseTable())
    End Sub

    <Fact>
    Public Sub TypedParseAndFormat()
        Dim culture As CultureInfo = Thread.CurrentThread.CurrentCulture
        Thread.CurrentThread.CurrentCulture = New CultureInfo("en-US")
        Try
            Dim amount As BaseColumn = Col(Orders, "Amount")
            Dim money As ColumnValue = amount.ParseValue("$1,234.50", Nothing)
            Assert.Equal(1234.5, CDbl(money.Value))
            Assert.Equal("$1,234.50", amount.ToDisplayString(money))

            Dim orderDate As BaseColumn = Col(Orders, "OrderDate")
            Dim day As ColumnValue = orderDate.ParseValue("3/14/2026", Nothing)
            Assert.Equal(New DateTime(2026, 3, 14), CDate(day.Value))
            Assert.Equal("2026.03.14", orderDate.FormatValue(day, "yyyy.MM.dd"))

            Assert.ThrowsAny(Of Exception)(Function() Col(Orders, "CustomerID").ParseValue("abc", Nothing))
        Finally
            Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    ''' <summary>
    ''' A nine-digit zip code typed as it is shown (12345-6789) is read as a valid zip code.
    ''' </summary>
    <Fact>
    Public Sub ZipCodeInItsShownForm()
        Dim zip As New UsaZipCodeColumn(1, "Zip", "Zip", Orders, 10, Nothing, StringColumn.StringOperators.None, "Zip")
        Dim value As ColumnValue = zip.ParseValue("12345-6789", Nothing)
        Assert.True(zip.IsValidValue(value))
        Assert.Equal("12345-6789", zip.FormatValue(value, Nothing))
    End Sub

    ''' <summary>
    ''' A nine-digit zip code goes to a text column as its nine digits, without the divider.
    ''' </summary>
    <Fact>
    Public Sub ZipCodeStoredWithoutTheDivider()
        Dim zip As New UsaZipCodeColumn(1, "Zip", "Zip", Orders, 9, Nothing, StringColumn.StringOperators.None, "Zip")
        zip.DbDataSystemType = TypeCode.String
        Assert.Equal("123456789", zip.ToDatabaseValue(zip.ParseValue("12345-6789", Nothing)))
    End Sub

    ''' <summary>
    ''' Connection strings of each provider are read into server type, server, database and user.
    ''' </summary>
    <Fact>
    Public Sub ConnectionStringParsing()
        Dim mysql As DatabaseConnection = DatabaseConnection.Parse("a", "Server=127.0.0.1;Port=3306;Database=shop;Uid=u;Pwd=p;", "MySql.Data.MySqlClient")
        Assert.Equal(DatabaseConnection.ServerType.MYSQL, mysql.TypeOfServer)
        Assert.Equal(DatabaseConnection.ConnectionType.MYSQLCLIENT, mysql.TypeOfConnection)
        Assert.Equal("127.0.0.1", mysql.DatabaseServer)
        Assert.Equal("shop", mysql.DatabaseName)
        Assert.Equal("3306", mysql.Port)
        Assert.Equal("u", mysql.UserName)
        Assert.Equal("p", mysql.Password)

        Dim sqlServer As DatabaseConnection = DatabaseConnection.Parse("b", "Data Source=srv\SQLEXPRESS;Initial Catalog=Shop;Integrated Security=True", "System.Data.SqlClient")
        Assert.Equal(DatabaseConnection.ServerType.MS_SQL_SERVER, sqlServer.TypeOfServer)
        Assert.Equal("srv\SQLEXPRESS", sqlServer.DatabaseServer)
        Assert.Equal("Shop", sqlServer.DatabaseName)
        Assert.True(sqlServer.IntegratedSecurity)

        Dim access As DatabaseConnection = DatabaseConnection.Parse("c", "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=C:\db\shop.mdb")
        Assert.Equal(DatabaseConnection.ServerType.MS_ACCESS, access.TypeOfServer)
        Assert.Equal(DatabaseConnection.ConnectionType.OLEDB, access.TypeOfConnection)

        Dim oracle As DatabaseConnection = DatabaseConnection.Parse("d", "Data Source=ORCL;User Id=scott;Password=tiger;", "System.Data.OracleClient")
        Assert.Equal(DatabaseConnection.ServerType.ORACLE, oracle.TypeOfServer)
        Assert.Equal("scott", oracle.UserName)
    End Sub

    ''' <summary>
    ''' A last row without a line break is read like the rows before it.
    ''' </summary>
    <Fact>
    Public Sub DelimitedLastRowWithoutLineBreak()
        Dim rows As Collections.ArrayList = New DelimitedDecoder(DelimitedDecoder.SEPARATOR_COMMA).Decode("a,b" & vbCrLf & "c,d", -1, 0)
        Assert.Equal(2, rows.Count)
        Assert.Equal("d", CType(rows(1), Collections.ArrayList)(1))
    End Sub

    ''' <summary>
    ''' A principal set for the thread that runs the method stays off the caller's thread.
    ''' </summary>
    <Fact>
    Public Sub ThreadWithTimeoutLeavesTheCallersPrincipal()
        Dim caller As System.Security.Principal.IPrincipal = Thread.CurrentPrincipal
        Dim runner As New ThreadWithTimeout()
        runner.SetPrincipalOnThread(New System.Security.Principal.GenericPrincipal(New System.Security.Principal.GenericIdentity("worker"), Nothing))
        Dim seen As String = Nothing
        Dim done As New ManualResetEvent(False)
        runner.Run(Sub()
                       seen = Thread.CurrentPrincipal.Identity.Name
                       done.Set()
                   End Sub, 30)
        Assert.True(done.WaitOne(TimeSpan.FromSeconds(30)))
        Assert.Equal("worker", seen)
        Assert.Same(caller, Thread.CurrentPrincipal)
    End Sub

    ''' <summary>
    ''' With no mobile default page in the settings, the mobile default page is the default page.
    ''' </summary>
    <Fact>
    Public Sub MobileDefaultPageFallsBackToTheDefaultPage()
        UseProgramSettings()
        Dim settings As ApplicationSettings = ApplicationSettings.Current
        Assert.NotNull(settings.MobileDefaultPageUrl)
        Assert.Equal(settings.DefaultPageUrl, settings.MobileDefaultPageUrl)
    End Sub

    ''' <summary>
    ''' A password that holds "=" is read whole.
    ''' </summary>
    <Fact>
    Public Sub ConnectionStringPasswordWithEquals()
        Dim conn As DatabaseConnection = DatabaseConnection.Parse("e", "Server=127.0.0.1;Database=shop;Uid=u;Pwd=a=b;", "MySql.Data.MySqlClient")
        Assert.Equal("a=b", conn.Password)
    End Sub

    ''' <summary>
    ''' Encrypted text reads back with the same key and provider; another key does not give it.
    ''' </summary>
    <Theory>
    <InlineData(Crypto.Providers.DES)>
    <InlineData(Crypto.Providers.TripleDES)>
    <InlineData(Crypto.Providers.Rijndael)>
    Public Sub CryptoRoundTrip(ByVal provider As Crypto.Providers)
        Dim crypto As New Crypto(provider)
        Dim secret As String = crypto.Encrypt("Order=5&Name=Zoë", "key-1", True)
        Assert.DoesNotContain("Order", secret)
        Assert.Equal("Order=5&Name=Zoë", crypto.Decrypt(secret, "key-1", True))
        Dim other As String = Nothing
        Try
            other = crypto.Decrypt(secret, "key-2", True)
        Catch ex As System.Security.Cryptography.CryptographicException
        End Try
        Assert.NotEqual("Order=5&Name=Zoë", other)
    End Sub

End Class
