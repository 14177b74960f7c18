' Runs the application installer end to end on temporary application folders. Each test writes a
' Web.config and sometimes extra files, queues one user action per dialog, and starts the host on
' an STA thread through RunInstaller. It then checks the rewritten Web.config and the copied
' files. Message box captions are collected so a test can assert which verification messages
' appeared and in what order. The MySQL connections are built from
' BaseClassesDatabaseTests.ConnectionString with the password set to wrong, and the steps type the
' right one.
Imports System.Data.Common
Imports System.Threading
Imports System.Windows.Forms

''' <summary>
''' The application installer (011) run as its user runs it, through ApplicationInstallerHost with
''' /Dir /Vdir /Framework (or /SP), for an application folder with a Web.config. The test plays the user in
''' the installer's dialogs (needs DISPLAY, and the MariaDB of GALVAVIK_TEST_MYSQL).
''' </summary>
<Collection("WinForms")>
Public Class InstallerTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit creates the class for each test, so every test gets its own _app folder, which Dispose
    ''' deletes with all its contents. _db parses the test connection string so its server, port,
    ''' database, uid and pwd can be reused.
    ''' </summary>
    Private ReadOnly _app As String = Path.Combine(Path.GetTempPath(), "installapp_" & Guid.NewGuid().ToString("N"))
    Private ReadOnly _db As New DbConnectionStringBuilder()

    Public Sub New()
        _db.ConnectionString = BaseClassesDatabaseTests.ConnectionString
        Directory.CreateDirectory(_app)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(_app, True)
    End Sub

    ''' <summary>
    ''' Both connections of a web.config that removes an inherited connection and names its site map provider are
    ''' edited and saved with OK; a second install opens the web.config the first wrote and saves it again.
    ''' </summary>
    <Fact>
    Public Sub InstallRewritesAppPathAndTheDialogTestsAndSavesTheMySqlConnection()
        ' The Web.config carries what the installer rewrites or must keep: a DefaultPageUrl under
        ' /Shop, a remove element, two connections and a named site map provider.
        File.WriteAllText(Path.Combine(_app, "Web.config"),
            "<?xml version=""1.0"" encoding=""utf-8""?><configuration>" &
            "<appSettings><add key=""ApplicationName"" value=""Shop"" /><add key=""DefaultPageUrl"" value=""/Shop/Default.aspx"" /></appSettings>" &
            "<connectionStrings><remove name=""LocalSqlServer"" />" & ShopConnectionWithWrongPassword("DatabaseShop1") & ShopConnectionWithWrongPassword("DatabaseShop2") & "</connectionStrings>" &
            "<system.web><compilation debug=""false"" /><siteMap defaultProvider=""Menu""><providers><add name=""Menu"" type=""System.Web.XmlSiteMapProvider"" siteMapFile=""Menu.sitemap"" /></providers></siteMap></system.web></configuration>")
        Dim captions As New List(Of String)
        ' Each queued action receives the form open at that moment and acts on it as the user
        ' would.
        Dim steps As New Queue(Of Action(Of Form))
        ' The user tests the first connection as found (wrong password), types the right password, tests again,
        ' types another password for the second connection and saves with OK.
        steps.Enqueue(Sub(f) Click(f, "btnTestConnection"))
        steps.Enqueue(Sub(f)
                          Field(f, "tbxPassword").Text = _db("pwd").ToString()
                          Click(f, "btnTestConnection")
                      End Sub)
        steps.Enqueue(Sub(f)
                          ' The second connection is selected before typing, so the password box
                          ' edits that connection and leaves the first as tested.
                          CType(Field(f, "lbxConnections"), ListBox).SelectedIndex = 1
                          Field(f, "tbxPassword").Text = "second"
                          Click(f, "btnOK")
                      End Sub)

        ' /Vdir=Store makes the installer rewrite DefaultPageUrl from /Shop to /Store, and the
        ' installer's return value is expected to be 0.
        Assert.Equal(0, RunInstaller(steps, captions, "/Dir=" & _app, "/Vdir=Store", "/Framework=v4_0"))

        ' Only the two test clicks produce message boxes: the failure for the wrong password, then
        ' success for the typed one.
        Assert.Equal({"Unable to verify connection", "Connection verified"}, captions.ToArray())
        Dim config As String = File.ReadAllText(Path.Combine(_app, "Web.config"))
        Assert.Contains("/Store/Default.aspx", config)
        Dim doc As New Xml.XmlDocument()
        doc.LoadXml(config)
        ' The passwords are read through DbConnectionStringBuilder, so only the pwd value matters,
        ' not how the saved string is formatted.
        Assert.Equal({_db("pwd").ToString(), "second"}, {SavedPassword(doc), SavedPassword(doc, "DatabaseShop2")})

        captions.Clear()
        ' The second run only presses OK, so no connection is tested and no caption appears. The
        ' passwords, the remove element and the site map file must survive a second load and save.
        Assert.Equal(0, RunInstaller(New Queue(Of Action(Of Form))(New Action(Of Form)() {Sub(f) Click(f, "btnOK")}), captions, "/Dir=" & _app, "/Vdir=Store", "/Framework=v4_0"))
        Assert.Empty(captions)
        doc.Load(Path.Combine(_app, "Web.config"))
        Assert.Equal({_db("pwd").ToString(), "second"}, {SavedPassword(doc), SavedPassword(doc, "DatabaseShop2")})
        Assert.NotNull(doc.SelectSingleNode("configuration/connectionStrings/remove[@name='LocalSqlServer']"))
        Assert.Equal("Menu.sitemap", doc.SelectSingleNode("configuration/system.web/siteMap/providers/add[@name='Menu']/@siteMapFile")?.Value)
    End Sub

    ''' <summary>
    ''' An Access connection with workgroup security and no database password is shown and saved as it was.
    ''' </summary>
    <Fact>
    Public Sub AccessWorkgroupConnectionIsSavedAsItWas()
        ' In this Jet connection, User Id and Password are workgroup credentials and System
        ' Database names the workgroup file. The asserts check that both come through the dialog
        ' unchanged.
        Dim access As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Path.Combine(_app, "Shop.mdb") & ";User Id=admin;Password=secret;Jet OLEDB:System Database=" & Path.Combine(_app, "Shop.mdw") & ";"
        File.WriteAllText(Path.Combine(_app, "Web.config"),
            "<configuration><appSettings><add key=""ApplicationName"" value=""Shop"" /></appSettings><connectionStrings>" &
            "<add name=""DatabaseShop1"" providerName=""System.Data.OleDb"" connectionString=""" & access & """ /></connectionStrings></configuration>")

        Assert.Equal(0, RunInstaller(New Queue(Of Action(Of Form))(New Action(Of Form)() {Sub(f) Click(f, "btnOK")}), New List(Of String), "/Dir=" & _app, "/Vdir=Store", "/Framework=v4_0"))

        Dim doc As New Xml.XmlDocument()
        doc.Load(Path.Combine(_app, "Web.config"))
        Dim saved As String = doc.SelectSingleNode("configuration/connectionStrings/add[@name='DatabaseShop1']/@connectionString").Value
        Assert.Contains("Jet OLEDB:System Database=" & Path.Combine(_app, "Shop.mdw"), saved)
        Assert.Contains("secret", saved)
    End Sub

    ''' <summary>
    ''' Builds an add element for the MySQL client provider, taking each part from _db except the
    ''' password, which is set to wrong.
    ''' </summary>
    Private Function ShopConnectionWithWrongPassword(ByVal name As String) As String
        Return "<add name=""" & name & """ providerName=""MySql.Data.MySqlClient"" connectionString=""Server=" & _db("server").ToString() &
            ";Port=" & _db("port").ToString() & ";Database=" & _db("database").ToString() & ";Uid=" & _db("uid").ToString() & ";Pwd=wrong"" />"
    End Function

    ''' <summary>
    ''' Returns the pwd value of the named connection in a loaded Web.config.
    ''' DbConnectionStringBuilder keys ignore case, so the Pwd key written in the connection string
    ''' is found as pwd. A connection that is absent throws.
    ''' </summary>
    Private Shared Function SavedPassword(ByVal webConfig As Xml.XmlDocument, Optional ByVal name As String = "DatabaseShop1") As String
        Dim saved As New DbConnectionStringBuilder() With {
            .ConnectionString = webConfig.SelectSingleNode("configuration/connectionStrings/add[@name='" & name & "']/@connectionString").Value}
        Return saved("pwd").ToString()
    End Function

    <Fact>
    Public Sub SharePointInstallTrimsWebConfigAndCopiesNewAssembliesThemesAndResources()
        ' The target folder is the application folder's path with _sp appended; it is deleted in
        ' Finally because Dispose removes only _app.
        Dim sp As String = _app & "_sp"
        File.WriteAllText(Path.Combine(_app, "Web.config"),
            "<configuration><appSettings><add key=""ApplicationName"" value=""Shop"" /><add key=""WebServer"" value=""http://localhost/Shop"" /></appSettings>" &
            "<connectionStrings>" & ShopConnectionWithWrongPassword("DatabaseShop1") & "</connectionStrings><system.web><siteMap defaultProvider=""Menu""><providers><add name=""Menu"" type=""MenuXmlSiteMapProvider"" /></providers></siteMap>" &
            "<roleManager enabled=""true"" /><authentication mode=""Forms"" /><customErrors mode=""On"" /><pages /></system.web></configuration>")
        ' Each file's content is its root plus its relative path, so a copy can be traced to its
        ' source. Old.dll exists in both folders, so the test can see whether the target's own
        ' copy is overwritten.
        For Each f As String In {"Bin/Shop.dll", "Bin/Microsoft.SharePoint.dll", "Bin/Old.dll", "App_Themes/Blue/Style.css", "App_Themes/Blue/core.css",
                                 "App_GlobalResources/Shop.resx", "App_GlobalResources/Shop.txt"}
            For Each root As String In If(f.EndsWith("Old.dll"), {_app, sp}, {_app})
                Dim target As String = Path.Combine(root, f)
                Directory.CreateDirectory(Path.GetDirectoryName(target))
                File.WriteAllText(target, root & f)
            Next
        Next
        ' The target starts with an empty App_Themes folder and a bare Web.config.
        Directory.CreateDirectory(Path.Combine(sp, "App_Themes"))
        File.WriteAllText(Path.Combine(sp, "Web.config"), "<configuration><appSettings /><system.web /></configuration>")
        Dim steps As New Queue(Of Action(Of Form))
        steps.Enqueue(Sub(f) Click(f, "btnOK")) ' the SharePoint paths dialog, filled from /Dir and /Vdir
        ' The connections dialog: the user types the right password and saves.
        steps.Enqueue(Sub(f)
                          Field(f, "tbxPassword").Text = _db("pwd").ToString()
                          Click(f, "btnOK")
                      End Sub)

        Try
            ' /SP=true opens the paths dialog first and then the connections dialog, in the order
            ' the steps were queued.
            Assert.Equal(0, RunInstaller(steps, New List(Of String), "/Dir=" & _app, "/Vdir=" & sp, "/SP=true"))

            Dim doc As New Xml.XmlDocument()
            doc.Load(Path.Combine(_app, "Web.config"))
            ' WebServer is kept, view state is enabled on pages, the typed password is saved, and
            ' the four listed system.web sections are removed from the application's own
            ' Web.config.
            Assert.Equal("http://localhost/Shop", doc.SelectSingleNode("configuration/appSettings/add[@key='WebServer']/@value").Value)
            Assert.Equal("true", doc.SelectSingleNode("configuration/system.web/pages/@enableViewState").Value)
            Assert.Equal(_db("pwd").ToString(), SavedPassword(doc))
            For Each removed As String In {"siteMap", "roleManager", "authentication", "customErrors"}
                Assert.Null(doc.SelectSingleNode("configuration/system.web/" & removed))
            Next
            ' In Bin only Shop.dll joins the target's Old.dll, which keeps its own content. Of the
            ' themes only Style.css is copied, and of the resources only Shop.resx.
            Assert.Equal({"Old.dll", "Shop.dll"}, Names(Path.Combine(sp, "Bin")))
            Assert.Equal(sp & "Bin/Old.dll", File.ReadAllText(Path.Combine(sp, "Bin", "Old.dll")))
            Assert.Equal({"Style.css"}, Names(Path.Combine(sp, "App_Themes", "Blue")))
            Assert.Equal({"Shop.resx"}, Names(Path.Combine(sp, "App_GlobalResources")))
        Finally
            Directory.Delete(sp, True)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the installer through its host with the parameters on a UI thread. Each step is the user's action
    ''' in the dialog open at that time; each message box shown is closed and its caption collected.
    ''' </summary>
    Private Shared Function RunInstaller(ByVal steps As Queue(Of Action(Of Form)), ByVal captions As List(Of String), ParamArray parameters() As String) As Integer
        ' result stays -1 until the installer's Main returns.
        Dim result As Integer = -1
        Dim ui As New Thread(
            Sub()
                ' The host's Main receives the installer assembly's path first, then the test's
                ' parameters.
                captions.AddRange(ModalDialogs.Drive(Of Form)(
                    Sub() result = ApplicationInstallerHost.InstallHost.Main({Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ApplicationInstaller.dll")}.Concat(parameters).ToArray()),
                    steps.ToArray()))
            End Sub)
        ' Windows Forms dialogs run on a single-threaded apartment thread; the test thread only
        ' waits for it.
        ui.SetApartmentState(ApartmentState.STA)
        ui.Start()
        ' The two-minute limit turns a dialog that no step closes into a failure instead of a
        ' hang. result is read only after Join has returned.
        Assert.True(ui.Join(TimeSpan.FromMinutes(2)), "the installer is still waiting for its user")
        Return result
    End Function

    Private Shared Function Names(ByVal folder As String) As String()
        ' Names are sorted so the comparison does not depend on the order the file system lists
        ' them in.
        Return Directory.GetFiles(folder).Select(Function(x) Path.GetFileName(x)).OrderBy(Function(x) x).ToArray()
    End Function

    Private Shared Function Field(ByVal f As Form, ByVal name As String) As Control
        ' Searches every nested control by Name and takes the first match; when none exists the
        ' indexing throws, so a renamed control fails the step.
        Return f.Controls.Find(name, True)(0)
    End Function

    Private Shared Sub Click(ByVal f As Form, ByVal name As String)
        CType(Field(f, name), Button).PerformClick()
    End Sub

End Class
