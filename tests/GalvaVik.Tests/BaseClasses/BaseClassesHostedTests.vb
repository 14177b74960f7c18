Imports System.Web
Imports System.Web.Hosting
Imports BaseClasses.Configuration
Imports BaseClasses.Data
Imports BaseClasses.Utils

''' <summary>
''' The library's messages in a web application hosted by Mono's ASP.NET, whose BaseClasses.dll
''' and App_GlobalResources/BaseClasses.resx come from the designer's install (BaseClasses/Bin), as
''' a generated application's do: a handler of the application asks RU for an error message, which
''' comes with its named placeholder filled in, and every message RU names is there; a record read
''' by a key that is not there fails with the library's message. A REST client reads
''' records from the Web API of a hosted application.
''' </summary>
Partial Public Class BaseClassesDatabaseTests

    ''' <summary>
    ''' A handler of the hosted application, made anew for each request.
    ''' </summary>
    Public MustInherit Class Handler
        Implements IHttpHandler

        Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
            Get
                Return False
            End Get
        End Property

        Public MustOverride Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
    End Class

    Public Class MessageHandler
        Inherits Handler

        Public Overrides Sub ProcessRequest(ByVal context As HttpContext)
            If context.Request.QueryString("missing") IsNot Nothing Then
                context.Response.Write(String.Join(",", BaseClasses.Resources.RU.ValidatePredefinedResources()))
                Return
            End If
            If context.Request.QueryString("order") Is Nothing Then
                context.Response.Write(BaseClasses.Resources.RU.GetErrMsg_MissingConnectionString(context.Request.QueryString("name")))
                Return
            End If
            Try
                Business.OrdersTable.Instance.GetRecordData(context.Request.QueryString("order"), False)
            Catch ex As Exception
                context.Response.Write(ex.GetType().Name & ": " & ex.Message)
            End Try
        End Sub
    End Class

    Public Class Host
        Inherits MarshalByRefObject

        Public Function [Get](ByVal page As String, ByVal query As String) As String
            Dim text As New IO.StringWriter()
            HttpRuntime.ProcessRequest(New SimpleWorkerRequest(page, query, text))
            Return text.ToString()
        End Function

        Public Function Domain() As AppDomain
            Return AppDomain.CurrentDomain
        End Function
    End Class

    ''' <summary>
    ''' The application's Web API for the records a REST client asks for (PostGetRecordList): the
    ''' posted query read back with the library's MiscUtils, run by the table's adapter in a
    ''' transaction, and the records with the total written as JSON text of the list's JSON.
    ''' </summary>
    Public Class RecordListController
        Inherits Handler

        Public Overrides Sub ProcessRequest(ByVal context As HttpContext)
            Dim requested, working, distinct As SqlBuilderColumnSelection
            Dim join, filter As BaseFilter
            Dim groupBy As GroupBy
            Dim orderBy As OrderBy
            Dim startIndex, pageSize, total As Integer
            Dim isVirtual, isGetColumnValues, disableStoredProcedure As Boolean
            Dim request As New Net.Http.HttpRequestMessage() With {.Content = New Net.Http.StreamContent(context.Request.InputStream)}
            MiscUtils.ParseData(MiscUtils.ParseRequest(request), requested, working, distinct, join, filter, groupBy, orderBy, startIndex, pageSize, total, isVirtual, isGetColumnValues, disableStoredProcedure)
            Dim table As Business.OrdersTable = Business.OrdersTable.Instance
            Dim transaction As SqlProvider.SqlTransaction = SqlProvider.SqlTransaction.GetOrCreateTransaction()
            Dim list As Collections.ArrayList = table.DataAdapter.GetRecordValues(table.TableDefinition, requested, working, distinct, join, filter, groupBy, orderBy, startIndex, pageSize, total, isVirtual)
            transaction.Release()
            list.Add(New KeyValuePair(Of String, String)("totalRows", total.ToString()))
            context.Response.Write(Newtonsoft.Json.JsonConvert.SerializeObject(Newtonsoft.Json.JsonConvert.SerializeObject(list)))
        End Sub
    End Class

    ''' <summary>
    ''' A web application in a temporary folder: bin with the test and library assemblies (the
    ''' library and its messages from the designer's install), a web.config with the handlers given
    ''' and the TestDb connection.
    ''' </summary>
    Private Shared Function HostedFolder(ByVal name As String, ByVal handlers As String) As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), name)
        Directory.CreateDirectory(Path.Combine(folder, "bin"))
        Directory.CreateDirectory(Path.Combine(folder, "App_GlobalResources"))
        For Each dll As String In {"GalvaVik.Tests.dll", "Newtonsoft.Json.dll", "MySql.Data.dll"}
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, dll), Path.Combine(folder, "bin", dll), True)
        Next
        Dim install As String = Path.Combine(DesignerInstall.Root(), "BaseClasses", "Bin")
        File.Copy(Path.Combine(install, "BaseClasses.dll"), Path.Combine(folder, "bin", "BaseClasses.dll"), True)
        File.Copy(Path.Combine(install, "BaseClasses.resx"), Path.Combine(folder, "App_GlobalResources", "BaseClasses.resx"), True)
        File.WriteAllText(Path.Combine(folder, "web.config"), "<?xml version=""1.0""?><configuration><appSettings><add key=""ApplicationNamespace"" value=""GalvaVik.Tests"" /><add key=""ApplicationName"" value=""GalvaVik"" /></appSettings><system.web><httpHandlers>" & handlers & "</httpHandlers></system.web>" &
            "<connectionStrings><add name=""TestDb"" connectionString=""" & ConnectionString & """ providerName=""MySql.Data.MySqlClient"" /></connectionStrings></configuration>")
        Return folder
    End Function

    <Fact>
    Public Sub ErrorMessageFromGlobalResources()
        Dim folder As String = HostedFolder("galvavik-hosted", "<add verb=""*"" path=""message.axd"" type=""" & GetType(MessageHandler).AssemblyQualifiedName & """ />")
        Dim site As Host = CType(ApplicationHost.CreateApplicationHost(GetType(Host), "/", folder), Host)
        Try
            Assert.Equal("The connection string Sales is missing from the configuration.", site.Get("message.axd", "name=Sales"))
            Assert.Equal("", site.Get("message.axd", "missing=1"))
            Assert.Matches("^Exception: Record <key>.*99.* was not found\.$", site.Get("message.axd", "order=99"))
        Finally
            AppDomain.Unload(site.Domain())
        End Try
    End Sub

    ''' <summary>
    ''' In REST mode a table reads a page of records and one record by its key, with their values,
    ''' from the Web API of the application the development server (the designer's WebServer) hosts.
    ''' </summary>
    <Fact>
    Public Sub RecordsFromTheWebApi()
        Dim folder As String = HostedFolder("galvavik-webapi", "<add verb=""POST"" path=""*/PostGetRecordList"" type=""" & GetType(RecordListController).AssemblyQualifiedName & """ />")
        Dim port As Integer = BaseClassesRestTests.FreePort()
        Dim server As Diagnostics.Process = Diagnostics.Process.Start(Path.Combine(DesignerInstall.Root(), "WebServer", "WebDev.WebServer.EXE"), "/port:" & port & " /path:""" & folder & """")
        Dim settings As ApplicationSettings = ApplicationSettings.Current
        Dim saved As Object() = {settings.RestfulHost, settings.RestfulEnabled}
        Try
            settings.RestfulHost = "http://127.0.0.1:" & port & "/"
            settings.RestfulEnabled = True
            Dim where As New WhereClause()
            where.iAND(Col(Orders, "Note"), BaseFilter.ComparisonOperator.Contains, "rush")
            Dim order As New OrderBy(False, False)
            order.Add(Col(Orders, "Amount"), OrderByItem.OrderDir.Desc)
            Dim total As Integer
            Dim page As Collections.ArrayList = Nothing
            ' The server takes requests once its listener is up.
            For tries As Integer = 1 To 60
                Try
                    page = Business.OrdersTable.Instance.GetRecordList(where.GetFilter(), order, 0, 2, total)
                    Exit For
                Catch ex As Exception When tries < 60 AndAlso ex.Message.Contains("refused")
                    Threading.Thread.Sleep(500)
                End Try
            Next
            Dim second As PrimaryKeyRecord = Business.OrdersTable.Instance.GetRecordData(Key(2), False)

            Dim values As Func(Of PrimaryKeyRecord, String) = Function(r) String.Join("|", {"OrderID", "CustomerID", "Amount", "OrderDate", "Note"}.Select(Function(c) Convert.ToString(r.GetValue(Col(Orders, c)).Value, System.Globalization.CultureInfo.InvariantCulture)))
            Assert.Equal(3, total)
            Assert.Equal({"4|1|40|01/04/2026 00:00:00|RUSH again", "2|2|20|01/02/2026 00:00:00|rush order"}, page.Cast(Of PrimaryKeyRecord)().Select(values).ToArray())
            Assert.Equal("2|2|20|01/02/2026 00:00:00|rush order", values(second))
        Finally
            settings.RestfulHost = CStr(saved(0))
            settings.RestfulEnabled = CBool(saved(1))
            server.Kill()
            server.WaitForExit()
        End Try
    End Sub

End Class
