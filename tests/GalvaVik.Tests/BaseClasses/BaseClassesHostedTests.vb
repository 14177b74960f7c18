Imports System.Web
Imports System.Web.Hosting

''' <summary>
''' The library's messages in a web application hosted by Mono's ASP.NET (B21), whose BaseClasses.dll
''' and App_GlobalResources/BaseClasses.resx come from the designer's install (BaseClasses/Bin), as
''' a generated application's do: a handler of the application asks RU for an error message, which
''' comes with its named placeholder filled in, and every message RU names is there; a record read
''' by a key that is not there (B2) fails with the library's message.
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

    <Fact>
    Public Sub ErrorMessageFromGlobalResources()
        Dim folder As String = Path.Combine(Path.GetTempPath(), "galvavik-hosted")
        Directory.CreateDirectory(Path.Combine(folder, "bin"))
        Directory.CreateDirectory(Path.Combine(folder, "App_GlobalResources"))
        For Each dll As String In {"GalvaVik.Tests.dll", "Newtonsoft.Json.dll", "MySql.Data.dll"}
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, dll), Path.Combine(folder, "bin", dll), True)
        Next
        Dim install As String = Path.Combine(DesignerInstall.Root(), "BaseClasses", "Bin")
        File.Copy(Path.Combine(install, "BaseClasses.dll"), Path.Combine(folder, "bin", "BaseClasses.dll"), True)
        File.Copy(Path.Combine(install, "BaseClasses.resx"), Path.Combine(folder, "App_GlobalResources", "BaseClasses.resx"), True)
        File.WriteAllText(Path.Combine(folder, "web.config"), "<?xml version=""1.0""?><configuration><system.web><httpHandlers><add verb=""*"" path=""message.axd"" type=""" & GetType(MessageHandler).AssemblyQualifiedName & """ /></httpHandlers></system.web>" &
            "<connectionStrings><add name=""TestDb"" connectionString=""" & ConnectionString & """ providerName=""MySql.Data.MySqlClient"" /></connectionStrings></configuration>")
        Dim site As Host = CType(ApplicationHost.CreateApplicationHost(GetType(Host), "/", folder), Host)
        Try
            Assert.Equal("The connection string Sales is missing from the configuration.", site.Get("message.axd", "name=Sales"))
            Assert.Equal("", site.Get("message.axd", "missing=1"))
            Assert.Matches("^Exception: Record <key>.*99.* was not found\.$", site.Get("message.axd", "order=99"))
        Finally
            AppDomain.Unload(site.Domain())
        End Try
    End Sub

End Class
