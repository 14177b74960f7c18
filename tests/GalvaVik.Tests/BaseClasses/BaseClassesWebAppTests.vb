Imports System.Data
Imports BaseClasses.Configuration
Imports BaseClasses.Data
Imports MySql.Data.MySqlClient

''' <summary>
''' BaseClasses with its settings and connection in web.config, as a generated application has
''' them: each job runs in an application domain of its own whose configuration is that file.
''' </summary>
Partial Public Class BaseClassesDatabaseTests

    Public Class WebApp
        Inherits MarshalByRefObject

        ''' <summary>
        ''' The TestDb connection as the settings give it (B14), and a table that reads through it.
        ''' </summary>
        Public Function Connection() As String()
            Dim settings As ApplicationSettings = ApplicationSettings.Current
            Dim conn As DatabaseConnection = settings.GetConnections().Single(Function(c) c.ConnectionName = "TestDb")
            Return {settings.GetConnectionType("TestDb").ToString(), conn.TypeOfServer.ToString(), conn.DatabaseName, CStr(Business.OrdersTable.Instance.GetRecordListCount(Nothing, Nothing, Nothing, Nothing))}
        End Function

        ''' <summary>
        ''' A stored procedure's rows and its output parameter (B9).
        ''' </summary>
        Public Function CustomerOrders(ByVal customerId As Integer) As String()
            Dim total As New StoredProcedureParameter("total", Nothing, MySqlDbType.Decimal, ParameterDirection.Output, True)
            Dim proc As New StoredProcedure("TestDb", "CustomerOrders", {New StoredProcedureParameter("pCustomer", customerId, MySqlDbType.Int32, ParameterDirection.Input, True), total})
            If Not proc.RunQuery() Then Return {proc.ErrorMessage}
            Dim rows As IEnumerable(Of String) = proc.Records.Cast(Of RecordValue)().Select(Function(r) r.ColumnValues(0).Value.ToString() & ":" & CDec(r.ColumnValues(1).Value).ToString("0"))
            Return rows.Concat({CDec(CType(proc.OutputParameters(0), IDataParameter).Value).ToString("0")}).ToArray()
        End Function
    End Class

    ''' <summary>
    ''' Runs job in a new application domain whose configuration is a web.config with the
    ''' application's settings and the TestDb connection. MySql.Data 6.9 cannot read MariaDB's
    ''' utf8mb3 procedure metadata, so the connection takes procedure parameters as given.
    ''' </summary>
    Private Shared Function InWebApp(Of T)(ByVal job As Func(Of WebApp, T)) As T
        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "galvavik-webapp")
        IO.Directory.CreateDirectory(folder)
        Dim webConfig As String = IO.Path.Combine(folder, "web.config")
        IO.File.WriteAllText(webConfig, "<?xml version=""1.0""?><configuration><appSettings><add key=""ApplicationNamespace"" value=""GalvaVik.Tests"" /><add key=""ApplicationName"" value=""GalvaVik"" /></appSettings>" &
            "<connectionStrings><add name=""TestDb"" connectionString=""" & ConnectionString.TrimEnd(";"c) & ";Use Procedure Bodies=false;"" providerName=""MySql.Data.MySqlClient"" /></connectionStrings></configuration>")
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
        Assert.Equal({"MYSQLCLIENT", "MYSQL", "galvavik_test", "5"}, InWebApp(Function(app) app.Connection()))
    End Sub

    <Fact>
    Public Sub StoredProcedureRowsAndOutput()
        Using cn As New MySqlConnection(ConnectionString)
            cn.Open()
            For Each sql As String In {"DROP PROCEDURE IF EXISTS CustomerOrders",
                "CREATE PROCEDURE CustomerOrders(IN pCustomer INT, OUT total DECIMAL(10,2)) BEGIN SELECT OrderID, Amount FROM Orders WHERE CustomerID = pCustomer ORDER BY OrderID; SELECT SUM(Amount) INTO total FROM Orders WHERE CustomerID = pCustomer; END"}
                Using cmd As New MySqlCommand(sql, cn)
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
        Assert.Equal({"1:5", "4:40", "45"}, InWebApp(Function(app) app.CustomerOrders(1)))
    End Sub

End Class
