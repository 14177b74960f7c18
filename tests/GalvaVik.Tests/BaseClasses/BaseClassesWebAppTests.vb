Imports System.Data
Imports System.Web.UI
Imports BaseClasses.Configuration
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports BaseClasses.Web
Imports BaseClasses.Web.UI
Imports BaseClasses.Web.UI.ViewState
Imports MySql.Data.MySqlClient
Imports Provider = BaseClasses.Data.SqlProvider.SqlProvider

''' <summary>
''' BaseClasses with its settings and connection in web.config, as a generated application has
''' them, and its pages serving requests: each job runs in an application domain of its own whose
''' configuration is that file.
''' </summary>
Partial Public Class BaseClassesDatabaseTests

    Public Class WebApp
        Inherits MarshalByRefObject

        ''' <summary>
        ''' The TestDb connection as the settings give it, and a table that reads through it;
        ''' the SQL CE connection TestCe typed by the settings and by its open connection, whose
        ''' commands and data adapter write and read its rows.
        ''' </summary>
        Public Function Connection() As String()
            Dim settings As ApplicationSettings = ApplicationSettings.Current
            Dim conn As DatabaseConnection = settings.GetConnections().Single(Function(c) c.ConnectionName = "TestDb")
            Dim ce As IDbConnection = Provider.GetConnectionByName("TestCe")
            ce.Open()
            Provider.GetCommand("CREATE TABLE Customers (CustomerID int, Name nvarchar(50)); INSERT INTO Customers VALUES (1, 'Ann'), (2, 'Bob')", ce).ExecuteNonQuery()
            Dim rows As New DataSet()
            Provider.FillDataAdapter(Provider.GetDataAdapter(Provider.GetCommand("SELECT Name FROM Customers ORDER BY CustomerID", ce), ce), rows, 0, 10, "Customers")
            ce.Close()
            Return {settings.GetConnectionType("TestDb").ToString(), conn.TypeOfServer.ToString(), conn.DatabaseName, CStr(Business.OrdersTable.Instance.GetRecordListCount(Nothing, Nothing, Nothing, Nothing)),
                    settings.GetConnectionType("TestCe").ToString(), Provider.GetConnectionType(ce).ToString(), String.Join(",", rows.Tables(0).Rows.Cast(Of DataRow)().Select(Function(r) CStr(r(0))))}
        End Function

        ''' <summary>
        ''' A stored procedure's rows and its output parameter.
        ''' </summary>
        Public Function CustomerOrders(ByVal customerId As Integer) As String()
            Dim total As New StoredProcedureParameter("total", Nothing, MySqlDbType.Decimal, ParameterDirection.Output, True)
            Dim proc As New StoredProcedure("TestDb", "CustomerOrders", {New StoredProcedureParameter("pCustomer", customerId, MySqlDbType.Int32, ParameterDirection.Input, True), total})
            If Not proc.RunQuery() Then Return {proc.ErrorMessage}
            Dim rows As IEnumerable(Of String) = proc.Records.Cast(Of RecordValue)().Select(Function(r) r.ColumnValues(0).Value.ToString() & ":" & CDec(r.ColumnValues(1).Value).ToString("0"))
            Return rows.Concat({CDec(CType(proc.OutputParameters(0), IDataParameter).Value).ToString("0")}).ToArray()
        End Function

        ''' <summary>
        ''' Two requests of one session through the page plumbing: the first page keeps its
        ''' view state in the session and in the cache and links to the second with a parameter
        ''' encrypted for the session; the second reads it back, and the history holds both pages
        ''' once however often a page logs itself.
        ''' </summary>
        Public Function PagePlumbing() As String()
            Dim history As New SessionNavigationHistory()
            Dim crypto As New Crypto()
            Dim results As New List(Of String)
            Dim link As String = Nothing
            Serve("http://localhost/Orders.aspx", Sub(page)
                                                      history.LogRequest(page)
                                                      Dim state As New Pair("Order", 5)
                                                      Dim inSession As Pair = CType(ViewStateUtils.LoadViewStateFromSession(page, ViewStateUtils.SaveViewStateToSession(state, page)), Pair)
                                                      Dim inCache As Pair = CType(ViewStateUtils.LoadViewStateFromCache(page, ViewStateUtils.SaveViewStateToCache(state, page)), Pair)
                                                      results.AddRange({CStr(inSession.First) & CStr(inSession.Second), CStr(inCache.First) & CStr(inCache.Second)})
                                                      link = NetUtils.AddUrlParam("http://localhost/Edit.aspx", "Order", crypto.Encrypt("5", True, True))
                                                  End Sub)
            Serve(link, Sub(page)
                            history.LogRequest(page)
                            history.LogRequest(page)
                            results.Add(crypto.Decrypt(NetUtils.GetUrlParam(page, "Order", False), True))
                        End Sub)
            results.AddRange({history.GetPreviousRequest()._Url.AbsolutePath, CStr(history.GetRequestHistory().Length)})
            Return results.ToArray()
        End Function

        Private Shared Sub Serve(ByVal url As String, ByVal onLoad As Action(Of BasePage))
            Dim page As New AppPage()
            page.Loaded = onLoad
            page.ProcessRequest(StartRequest(url))
            If page.Failure IsNot Nothing Then Throw page.Failure
        End Sub
    End Class

    ''' <summary>
    ''' A page of the application, built on the library's BasePage; on load it runs what the test
    ''' hands it.
    ''' </summary>
    Public Class AppPage
        Inherits BasePage
        Public Loaded As Action(Of BasePage)
        Public Failure As Exception

        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
            MyBase.OnLoad(e)
            Try
                Loaded(Me)
            Catch ex As Exception
                Failure = ex
            End Try
        End Sub
    End Class

    ''' <summary>
    ''' Runs job in a new application domain whose configuration is a web.config with the
    ''' application's settings, the TestDb connection and a SQL CE file's. MySql.Data 6.9 cannot read
    ''' MariaDB's utf8mb3 procedure metadata, so the connection takes procedure parameters as given.
    ''' </summary>
    Private Shared Function InWebApp(Of T)(ByVal job As Func(Of WebApp, T)) As T
        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "galvavik-webapp")
        IO.Directory.CreateDirectory(folder)
        IO.File.Delete(IO.Path.Combine(folder, "Test.sdf"))
        Dim webConfig As String = IO.Path.Combine(folder, "web.config")
        IO.File.WriteAllText(webConfig, "<?xml version=""1.0""?><configuration><appSettings><add key=""ApplicationNamespace"" value=""GalvaVik.Tests"" /><add key=""ApplicationName"" value=""GalvaVik"" /></appSettings>" &
            "<connectionStrings><add name=""TestDb"" connectionString=""" & ConnectionString.TrimEnd(";"c) & ";Use Procedure Bodies=false;"" providerName=""MySql.Data.MySqlClient"" />" &
            "<add name=""TestCe"" connectionString=""Data Source=" & IO.Path.Combine(folder, "Test.sdf") & """ providerName=""System.Data.SqlServerCe"" /></connectionStrings></configuration>")
        Dim setup As AppDomainSetup = AppDomain.CurrentDomain.SetupInformation
        setup.ConfigurationFile = webConfig
        Dim domain As AppDomain = AppDomain.CreateDomain("webapp", Nothing, setup)
        Try
            Return job(CType(domain.CreateInstanceAndUnwrap(GetType(WebApp).Assembly.FullName, GetType(WebApp).FullName), WebApp))
        Finally
            AppDomain.Unload(domain)
        End Try
    End Function

    <Fact>
    Public Sub MySqlConnectionFromWebConfig()
        Assert.Equal({"MYSQLCLIENT", "MYSQL", New MySqlConnectionStringBuilder(ConnectionString).Database, "5", "SQLCECLIENT", "SQLCECLIENT", "Ann,Bob"}, InWebApp(Function(app) app.Connection()))
    End Sub

    <Fact>
    Public Sub StoredProcedureRowsAndOutput()
        Execute("DROP PROCEDURE IF EXISTS CustomerOrders",
            "CREATE PROCEDURE CustomerOrders(IN pCustomer INT, OUT total DECIMAL(10,2)) BEGIN SELECT OrderID, Amount FROM Orders WHERE CustomerID = pCustomer ORDER BY OrderID; SELECT SUM(Amount) INTO total FROM Orders WHERE CustomerID = pCustomer; END")
        Assert.Equal({"1:5", "4:40", "45"}, InWebApp(Function(app) app.CustomerOrders(1)))
    End Sub

    <Fact>
    Public Sub PageViewStateLinkAndHistory()
        Assert.Equal({"Order5", "Order5", "5", "/Orders.aspx", "2"}, InWebApp(Function(app) app.PagePlumbing()))
    End Sub

End Class
