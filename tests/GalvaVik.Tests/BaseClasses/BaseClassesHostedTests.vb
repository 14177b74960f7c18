Imports System.Web
Imports System.Web.Hosting

''' <summary>
''' The library's messages in a web application hosted by Mono's ASP.NET (B21): a handler of the
''' application asks RU for an error message, which comes from the application's
''' App_GlobalResources/BaseClasses.resx with its named placeholder filled in; a record read by
''' a key that is not there (B2) fails with the library's message.
''' </summary>
Partial Public Class BaseClassesDatabaseTests

    Public Class MessageHandler
        Implements IHttpHandler

        Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
            Get
                Return False
            End Get
        End Property

        Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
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

    <Fact>
    Public Sub ErrorMessageFromGlobalResources()
        Dim folder As String = Path.Combine(Path.GetTempPath(), "galvavik-hosted")
        Directory.CreateDirectory(Path.Combine(folder, "bin"))
        Directory.CreateDirectory(Path.Combine(folder, "App_GlobalResources"))
        For Each dll As String In {"GalvaVik.Tests.dll", "BaseClasses.dll", "Newtonsoft.Json.dll", "MySql.Data.dll"}
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, dll), Path.Combine(folder, "bin", dll), True)
        Next
        File.WriteAllText(Path.Combine(folder, "web.config"), "<?xml version=""1.0""?><configuration><system.web><httpHandlers><add verb=""*"" path=""message.axd"" type=""" & GetType(MessageHandler).AssemblyQualifiedName & """ /></httpHandlers></system.web>" &
            "<connectionStrings><add name=""TestDb"" connectionString=""" & ConnectionString & """ providerName=""MySql.Data.MySqlClient"" /></connectionStrings></configuration>")
        File.WriteAllText(Path.Combine(folder, "App_GlobalResources", "BaseClasses.resx"), "<?xml version=""1.0"" encoding=""utf-8""?><root>" &
            "<resheader name=""resmimetype""><value>text/microsoft-resx</value></resheader><resheader name=""version""><value>2.0</value></resheader>" &
            "<resheader name=""reader""><value>" & GetType(Resources.ResXResourceReader).AssemblyQualifiedName & "</value></resheader>" &
            "<resheader name=""writer""><value>" & GetType(Resources.ResXResourceWriter).AssemblyQualifiedName & "</value></resheader>" &
            "<data name=""Err:MissingConnectionString""><value>The connection {ConnectionName} is missing.</value></data>" &
            "<data name=""Err:GetRecord""><value>No record {ID}.</value></data></root>")
        Dim site As Host = CType(ApplicationHost.CreateApplicationHost(GetType(Host), "/", folder), Host)
        Try
            Assert.Equal("The connection Sales is missing.", site.Get("message.axd", "name=Sales"))
            Assert.Matches("^Exception: No record <key>.*99", site.Get("message.axd", "order=99"))
        Finally
            AppDomain.Unload(site.Domain())
        End Try
    End Sub

End Class
