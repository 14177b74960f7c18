Imports System.Data.Common
Imports System.Threading
Imports System.Windows.Forms

''' <summary>
''' Job H2: the application installer (011) run as its user runs it, through ApplicationInstallerHost with
''' /Dir /Vdir /Framework, for an application folder with a Web.config holding a MySQL connection. The test
''' plays the user in the database connections dialog (needs DISPLAY and the MariaDB of GALVAVIK_TEST_MYSQL).
''' </summary>
Public Class InstallerTests
    Implements IDisposable

    Private ReadOnly _app As String = Path.Combine(Path.GetTempPath(), "installapp_" & Guid.NewGuid().ToString("N"))
    Private ReadOnly _db As New DbConnectionStringBuilder()

    Public Sub New()
        _db.ConnectionString = If(Environment.GetEnvironmentVariable("GALVAVIK_TEST_MYSQL"),
            "Server=127.0.0.1;Port=3306;Database=galvavik_test;Uid=galvavik;Pwd=galvavik;")
        Directory.CreateDirectory(_app)
        File.WriteAllText(Path.Combine(_app, "Web.config"),
            "<?xml version=""1.0"" encoding=""utf-8""?><configuration>" &
            "<appSettings><add key=""ApplicationName"" value=""Shop"" /><add key=""DefaultPageUrl"" value=""/Shop/Default.aspx"" /></appSettings>" &
            "<connectionStrings><add name=""DatabaseShop1"" providerName=""MySql.Data.MySqlClient"" connectionString=""Server=" & _db("server").ToString() & ";Port=" & _db("port").ToString() & ";Database=" & _db("database").ToString() & ";Uid=" & _db("uid").ToString() & ";Pwd=wrong"" /></connectionStrings>" &
            "<system.web><compilation debug=""false"" /></system.web></configuration>")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(_app, True)
    End Sub

    <Fact>
    Public Sub InstallRewritesAppPathAndTheDialogTestsAndSavesTheMySqlConnection()
        Dim captions As New List(Of String)
        Dim steps As New Queue(Of Action(Of Form))
        ' The user tests the connection as found (wrong password), types the right password, tests again and
        ' saves with OK.
        steps.Enqueue(Sub(f) Click(f, "btnTestConnection"))
        steps.Enqueue(Sub(f)
                          Field(f, "tbxPassword").Text = _db("pwd").ToString()
                          Click(f, "btnTestConnection")
                      End Sub)
        steps.Enqueue(Sub(f) Click(f, "btnOK"))

        Dim result As Integer = -1
        Dim ui As New Thread(
            Sub()
                Dim busy As Boolean = False
                Dim timer As New System.Windows.Forms.Timer() With {.Interval = 200}
                AddHandler timer.Tick,
                    Sub()
                        Dim forms As Form() = Application.OpenForms.Cast(Of Form)().ToArray()
                        Dim box As Form = forms.FirstOrDefault(Function(f) f.GetType().Name.Contains("MessageBox"))
                        If box IsNot Nothing Then
                            captions.Add(box.Text)
                            box.Close()
                        ElseIf Not busy AndAlso steps.Count > 0 Then
                            Dim dialog As Form = forms.FirstOrDefault(Function(f) f.GetType().Name = "DatabaseConnectionsDialog")
                            If dialog IsNot Nothing Then
                                ' Run outside the tick: Mono's timer does not tick again while its handler runs.
                                busy = True
                                Dim [step] As Action(Of Form) = steps.Dequeue()
                                dialog.BeginInvoke(New MethodInvoker(Sub()
                                                                         [step](dialog)
                                                                         busy = False
                                                                     End Sub))
                            End If
                        End If
                    End Sub
                timer.Start()
                result = ApplicationInstallerHost.InstallHost.Main({Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ApplicationInstaller.dll"), "/Dir=" & _app, "/Vdir=Store", "/Framework=v4_0"})
                timer.Stop()
            End Sub)
        ui.SetApartmentState(ApartmentState.STA)
        ui.Start()
        Assert.True(ui.Join(TimeSpan.FromMinutes(2)), "the installer is still waiting for its user")

        Assert.Equal(0, result)
        Assert.Equal({"Unable to verify connection", "Connection verified"}, captions.ToArray())
        Dim config As String = File.ReadAllText(Path.Combine(_app, "Web.config"))
        Assert.Contains("/Store/Default.aspx", config)
        Dim doc As New Xml.XmlDocument()
        doc.LoadXml(config)
        Dim saved As New DbConnectionStringBuilder() With {
            .ConnectionString = doc.SelectSingleNode("configuration/connectionStrings/add[@name='DatabaseShop1']/@connectionString").Value}
        Assert.Equal(_db("pwd").ToString(), saved("pwd").ToString())
    End Sub

    Private Shared Function Field(ByVal f As Form, ByVal name As String) As Control
        Return f.Controls.Find(name, True)(0)
    End Function

    Private Shared Sub Click(ByVal f As Form, ByVal name As String)
        CType(Field(f, name), Button).PerformClick()
    End Sub

End Class
