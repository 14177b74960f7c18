Imports MySql.Data.MySqlClient

' An application New Application made with the type step's RESTful API (.NET 4.5) is written, builds, and its
' pages read and save their records through the application's own controllers.
<Collection("WinForms")>
Public Class RestfulApiTests

    ' The application's own controller of Customers (its "yours to change" class, written before the build as its user
    ' would) notes each request it answers, and keeps the body of the page's request for the list of records.
    Private Const Controller As String = "namespace GalvaVikApp.Business
{
    public class CustomersController : BaseCustomersController
    {
        protected override System.Net.Http.HttpResponseMessage Respond(string method, System.Net.Http.HttpRequestMessage request)
        {
            System.IO.File.AppendAllText(System.Web.Hosting.HostingEnvironment.MapPath(""~/Temp/requests.txt""), method + ""\n"");
            if (method == ""PostGetRecordList"")
            {
                System.IO.File.WriteAllText(System.Web.Hosting.HostingEnvironment.MapPath(""~/Temp/list.json""), request.Content.ReadAsStringAsync().Result);
            }
            return base.Respond(method, request);
        }
    }
}"

    <Fact>
    Public Sub RestfulApplicationIsBuiltAndServedThroughItsControllers()
        Dim folder As String = DesignerFixture.CopyApplication(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "build-apps", "webapi", DesignerFixture.AppName), DesignerFixture.WebApiApplicationFolder())
        WithCustomerName(
            Sub(name, sql)
                WriteController(folder)
                Dim result As String() = DesignerInstall.Run(Function(session As RestfulSession) session.BuildServeAndAsk(folder, "",
                    "Customers/Add-Customers.aspx|" & name & "|Tromso|", "Customers/Edit-Customers.aspx?Customers=2|Bob|" & name & "|"))
                Dim shown As String = String.Join(Environment.NewLine, result)
                Assert.True(result(0) = "Finished.", shown)
                For Each written As String In {Path.Combine("App_Code", "Controllers", "BaseCustomersController.cs"), Path.Combine("App_Code", "App_Start", "WebApiConfig.cs"), Path.Combine("Bin", "Newtonsoft.Json.dll"), Path.Combine("Bin", "System.Web.Http.dll")}
                    Assert.True(File.Exists(Path.Combine(folder, written)), written & ": " & shown)
                Next
                ' The server's first request was the site's root, which told BaseClasses where the API is (its RestfulHost).
                ' The Add page saved the customer and went on to the table page, which lists it with the others.
                Assert.True(CStr(sql("SELECT City FROM Customers WHERE Name = @name")) = "Tromso" AndAlso result(result.Length - 4).StartsWith("/Customers/Show-Customers-Table.aspx") AndAlso
                            result(result.Length - 4).Contains("<td>" & name & "</td><td>Tromso</td>") AndAlso result(result.Length - 4).Contains("<td>Ann</td><td>Oslo</td>"), shown)
                ' The Edit page showed customer 2 and saved the changed city.
                Assert.True(result(result.Length - 3).Contains("value=""Bergen""") AndAlso CStr(sql("SELECT City FROM Customers WHERE CustomerID = 2")) = name, shown)
                ' All of it through the application's own controller.
                Dim requests As String() = File.ReadAllLines(Path.Combine(folder, "Temp", "requests.txt"))
                Assert.True(requests.Contains("PostGetRecordList") AndAlso requests.Contains("PostEditRecord"), String.Join(" ", requests) & Environment.NewLine & shown)
                ' The page's request for records, asked again: the answer BaseClasses reads (JSON text of a JSON list of
                ' records with their column values, and the total).
                Dim records As Newtonsoft.Json.Linq.JArray = Newtonsoft.Json.Linq.JArray.Parse(CStr(Newtonsoft.Json.JsonConvert.DeserializeObject(result(result.Length - 1))))
                Assert.True(records.Any(Function(r) r.ToString().Contains(name)) AndAlso records.Last.ToString().Contains("totalRows"), result(result.Length - 1))
            End Sub)
    End Sub

    ''' <summary>The application's own controller of Customers (Controller) written into the application.</summary>
    Private Shared Sub WriteController(folder As String)
        Directory.CreateDirectory(Path.Combine(folder, "App_Code", "Controllers"))
        File.WriteAllText(Path.Combine(folder, "App_Code", "Controllers", "CustomersController.cs"), Controller)
    End Sub

    ''' <summary>Runs work with a new customer name and a query on the fixture's database (its @name that name); the
    ''' customer and order notes of that name are deleted afterwards, and customer 2 is in Bergen again.</summary>
    Private Shared Sub WithCustomerName(work As Action(Of String, Func(Of String, Object)))
        Dim name As String = "Rest" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Using cn As New MySqlConnection(DesignerFixture.Database())
            cn.Open()
            Dim sql As Func(Of String, Object) = Function(text)
                                                     Dim command As New MySqlCommand(text, cn)
                                                     command.Parameters.AddWithValue("@name", name)
                                                     Return command.ExecuteScalar()
                                                 End Function
            Try
                work(name, sql)
            Finally
                sql("DELETE FROM Customers WHERE Name = @name")
                sql("DELETE FROM OrderNotes WHERE Note = @name")
                sql("UPDATE Customers SET City = 'Bergen' WHERE CustomerID = 2")
            End Try
        End Using
    End Sub

    ' On New Application the application step's RESTful box can be checked only with the type step's RESTful API
    ' node: disabled and unchecked without it, checked with it, and disabled and unchecked again once it is unchecked.
    <Fact>
    Public Sub ApplicationStepRestfulBoxFollowsTheTypeStep()
        DesignerFixture.ApplicationFolder()
        Dim domain As AppDomain = Nothing
        Dim walker As NewApplicationSession = DesignerInstall.Create(Of NewApplicationSession)(domain)
        walker.BoxWalk = True
        Dim log As String()
        Try
            log = walker.Make(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "build-apps", "restful-box", DesignerFixture.AppName), DesignerFixture.Database(), "Customers")
        Finally
            DesignerInstall.Unload(domain)
        End Try
        Assert.True(log.Where(Function(line) line.StartsWith("RESTful box ")).SequenceEqual({"RESTful box False False", "RESTful box True True", "RESTful box False False"}), String.Join(Environment.NewLine, log))
    End Sub

    ' Tools > Application Wizard on that application with the application step's RESTful box unchecked, OrderNotes
    ' added in the same run, finishes with no error and leaves it without its RESTful API: no controllers, WebApiConfig,
    ' module or Web API assemblies, RestfulEnabled False. Rebuild All finishes; its pages list, add and edit the rows
    ' through BaseClasses directly, and OrderNotes' page lists its rows. The type step's node checked in the wizard again
    ' gives the RESTful application back: built, its pages read and save through its own controller.
    <Fact>
    Public Sub ApplicationWizardTurnsTheRestfulApiOffAndOnAgain()
        Dim folder As String = DesignerFixture.CopyApplication(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "build-apps", "webapi-off", DesignerFixture.AppName), DesignerFixture.WebApiApplicationFolder())
        Dim webApi As String() = {Path.Combine("App_Code", "Controllers"), Path.Combine("App_Code", "App_Start"), Path.Combine("Bin", "System.Web.Http.dll"), Path.Combine("Bin", "System.Web.Http.WebHost.dll"), Path.Combine("Bin", "System.Net.Http.Formatting.dll")}
        Dim present As Func(Of String, Boolean) = Function(f) File.Exists(Path.Combine(folder, f)) OrElse Directory.Exists(Path.Combine(folder, f))
        WithCustomerName(
            Sub(name, sql)
                sql("INSERT INTO OrderNotes (OrderID, Note) VALUES (1, @name)")
                Dim off As String() = DesignerInstall.Run(Function(session As ApplicationWizardSession) session.AddTableAndFinish(folder, DesignerFixture.Database(), {"OrderNotes"}, False))
                Dim built As String() = DesignerInstall.Run(Function(session As RestfulSession) session.BuildServeAndAsk(folder,
                    "Customers/Add-Customers.aspx|" & name & "|Tromso|", "Customers/Edit-Customers.aspx?Customers=2|Bob|" & name & "|", "OrderNotes/Show-OrderNotes-Table.aspx"))
                Dim shown As String = String.Join(Environment.NewLine, off.Concat(built))
                Assert.True(off.Contains("RESTful box True True") AndAlso Not off.Any(Function(line) line.Contains("Failed") OrElse line.Contains("Exception")), shown)
                Assert.True(ToolsDialogsTests.AppSetting(folder, "RestfulEnabled") = "False" AndAlso Not File.ReadAllText(Path.Combine(folder, "Web.config")).Contains("WebApiConfig") AndAlso
                            Not webApi.Any(present), shown)
                ' Built and served through BaseClasses: the added customer listed, customer 2 edited, OrderNotes' row listed.
                Assert.True(built(0) = "Finished." AndAlso built(built.Length - 1) = "(no request for records)", shown)
                Assert.True(CStr(sql("SELECT City FROM Customers WHERE Name = @name")) = "Tromso" AndAlso built(built.Length - 5).Contains("<td>" & name & "</td><td>Tromso</td>") AndAlso
                            CStr(sql("SELECT City FROM Customers WHERE CustomerID = 2")) = name AndAlso built(built.Length - 2).Contains("<td>" & name & "</td>"), shown)
                ' On again, with the application's own controller of Customers.
                Dim again As String() = DesignerInstall.Run(Function(session As ApplicationWizardSession) session.AddTableAndFinish(folder, DesignerFixture.Database(), Nothing, True))
                WriteController(folder)
                Dim rebuilt As String() = DesignerInstall.Run(Function(session As RestfulSession) session.BuildServeAndAsk(folder, "Customers/Edit-Customers.aspx?Customers=2|Bob|Bergen|"))
                shown = String.Join(Environment.NewLine, again.Concat(rebuilt))
                Assert.True(again.Contains("RESTful box True True") AndAlso rebuilt(0) = "Finished." AndAlso ToolsDialogsTests.AppSetting(folder, "RestfulEnabled") = "True" AndAlso
                            webApi.All(present) AndAlso File.ReadAllText(Path.Combine(folder, "Web.config")).Contains("WebApiConfig"), shown)
                Dim requests As String() = File.ReadAllLines(Path.Combine(folder, "Temp", "requests.txt"))
                Assert.True(requests.Contains("PostGetRecordList") AndAlso requests.Contains("PostEditRecord") AndAlso CStr(sql("SELECT City FROM Customers WHERE CustomerID = 2")) = "Bergen", String.Join(" ", requests) & Environment.NewLine & shown)
            End Sub)
    End Sub

    ' Tools > Application Wizard on that application, Next through its steps and Finish, keeps its RESTful API
    ' (on .NET 4.5, with its files), and it still builds.
    <Fact>
    Public Sub ApplicationWizardKeepsTheApplicationRestful()
        Dim folder As String = DesignerFixture.CopyApplication(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "build-apps", "webapi-edit", DesignerFixture.AppName), DesignerFixture.WebApiApplicationFolder())
        Dim edited As String() = DesignerInstall.Run(Function(session As ApplicationWizardSession) session.NextAndFinish(folder))
        Dim built As String() = DesignerInstall.Run(Function(session As BuildSession) session.RebuildAll(folder, False))
        Dim shown As String = String.Join(Environment.NewLine, edited.Concat(built))
        Dim info As New Xml.XmlDocument()
        info.Load(Path.Combine(folder, "AppInfo.xml"))
        Assert.True(ToolsDialogsTests.AppSetting(folder, "RestfulEnabled") = "True" AndAlso info.SelectSingleNode("/*/option[@name='FrameworkVersion']/value").InnerText.Trim() = "v4_5", shown)
        Assert.True(built(0) = "Finished." AndAlso File.Exists(Path.Combine(folder, "App_Code", "App_Start", "WebApiConfig.cs")) AndAlso
                    File.Exists(Path.Combine(folder, "Bin", "Newtonsoft.Json.dll")) AndAlso File.Exists(Path.Combine(folder, "Customers", "Show-Customers-Table.aspx")), shown)
    End Sub

End Class

''' <summary>Rebuild All and the forms saved on the web server (BuildSession.RebuildAllAndSave; a page with no values
''' is read only), then the body the page posted for its list of records posted again to the controller.</summary>
Public Class RestfulSession
    Inherits BuildSession

    Public Function BuildServeAndAsk(folder As String, ParamArray forms As String()) As String()
        Dim result As New List(Of String)(RebuildAll(folder, False))
        OnWebServer(Sub()
                        result.AddRange(forms.SelectMany(Function(form) If(form.Contains("|"), Saved(form), {BuildSession.Served("http://localhost:" & GalvaVik.DesignerUI.Main.MainForm.Instance.PortNumber & "/" & form)})))
                        Dim body As String = Path.Combine(folder, "Temp", "list.json")
                        result.Add(If(File.Exists(body), Served("http://localhost:" & GalvaVik.DesignerUI.Main.MainForm.Instance.PortNumber & "/Controllers/Customers/PostGetRecordList", File.ReadAllText(body)), "(no request for records)"))
                    End Sub)
        Return result.ToArray()
    End Function

    ''' <summary>What the web server answers to the text posted to the address (its error page too).</summary>
    Private Shared Function Served(address As String, posted As String) As String
        Using client As New Net.WebClient()
            Try
                Return client.UploadString(address, posted)
            Catch ex As Net.WebException When ex.Response IsNot Nothing
                Return New StreamReader(ex.Response.GetResponseStream()).ReadToEnd()
            End Try
        End Using
    End Function

End Class
