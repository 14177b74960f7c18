' File > New > Application through the wizard's steps to Finish writes the application (DesignerFixture makes it),
' and File > Open of its folder opens it, again after File > Close.
<Collection("WinForms")>
Public Class DesignerNewApplicationTests

    <Fact>
    Public Sub NewApplicationWritesTheApplicationAndOpenOpensIt()
        Dim folder As String = DesignerFixture.ApplicationFolder()
        Assert.True(File.Exists(Path.Combine(folder, "AppInfo.xml")))
        Dim config As String = File.ReadAllText(Path.Combine(folder, "Web.config"))
        Assert.Contains("theme=""Riesling""", config)
        Assert.Contains("Database=" & New MySql.Data.MySqlClient.MySqlConnectionStringBuilder(DesignerFixture.Database()).Database, config)
        Assert.True(File.Exists(Path.Combine(folder, "App_Code", "Data Access Layer", "Orders.xml")))
        ' The library's messages, which the application's BaseClasses reads from App_GlobalResources.
        Assert.Equal(File.ReadAllText(Path.Combine(DesignerInstall.Root(), "BaseClasses", "Bin", "BaseClasses.resx")),
                     File.ReadAllText(Path.Combine(folder, "App_GlobalResources", "BaseClasses.resx")))
        ' The menu's items carry their tables' menu names.
        Dim ns As Xml.Linq.XNamespace = "http://www.galvavik.com/designer"
        Dim menu As IEnumerable(Of String) = Xml.Linq.XDocument.Load(Path.Combine(folder, "Menu Panels", "Menu.xml")).Descendants(ns + "Attribute").
            Where(Function(a) a.Element(ns + "Name").Value = "Button-Text").Select(Function(a) a.Element(ns + "Value").Value.Trim())
        Assert.Equal({"Customers", "Orders", "Products"}, menu.Distinct().OrderBy(Function(t) t))
        Dim result As String() = DesignerInstall.Run(Function(session As ReopenSession) session.OpenCloseOpen(folder))
        Assert.True(result(0) = "open, closed, open", String.Join(Environment.NewLine, result))
        Assert.Contains("Presentation Layer (Pages)/Master Pages/Blank.master", result)
        Assert.Contains(result, Function(node) node.StartsWith("Presentation Layer (Pages)/Orders/Show-Orders-Table."))
        ' The only box: the edition's build limit refuses the live preview's build (the licence stays in force).
        Assert.All(result.Where(Function(line) line.Contains(": ")), Sub(box) Assert.StartsWith("Trial Edition build limit reached", box))
    End Sub

    ' A creation that fails says why: here the install's template of the application (a web site in C#, of the Visual
    ' Studio version of either framework the designer may be set to) is missing.
    <Fact>
    Public Sub NewApplicationThatFailsShowsWhy()
        DesignerFixture.ApplicationFolder()
        Dim templates As String() = {"VS2008", "VS2012"}.Select(Function(vs) Path.Combine(DesignerInstall.Root(), "ProjectTemplates", vs, "WS", "cs")).ToArray()
        Dim folder As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "designer-failed-app", DesignerFixture.AppName)
        If Directory.Exists(folder) Then Directory.Delete(folder, True)
        Dim domain As AppDomain = Nothing
        Dim log As String()
        For Each template As String In templates
            Directory.Move(template, template & "-hidden")
        Next
        Try
            log = DesignerInstall.Create(Of NewApplicationSession)(domain).Make(folder, DesignerFixture.Database(), "Customers")
        Finally
            For Each template As String In templates
                Directory.Move(template & "-hidden", template)
            Next
            If domain IsNot Nothing Then DesignerInstall.Unload(domain)
        End Try
        Assert.True(log.Any(Function(line) line.StartsWith("message Application Wizard:") AndAlso line.Contains("The template application directory [")),
                    String.Join(Environment.NewLine, log))
    End Sub

End Class

''' <summary>File > Open of the folder, File > Close, File > Open again.</summary>
Public Class ReopenSession
    Inherits DesignerSession

    ''' <summary>"open, closed, open" as it went, then the message boxes shown and Application Explorer's nodes.</summary>
    Public Function OpenCloseOpen(folder As String) As String()
        Start()
        Dim steps As New List(Of String) From {If(OpenApplication(folder), "open", "not open")}
        GalvaVik.DesignerUI.FileMenuHandler.CloseApplication(False)
        steps.Add(If(String.IsNullOrEmpty(GalvaVik.Designer.ApplicationFunctions.GetApplicationName()), "closed", "not closed"))
        steps.Add(If(OpenApplication(folder), "open", "not open"))
        Return {String.Join(", ", steps)}.Concat(Messages).Concat(ExplorerNodes()).ToArray()
    End Function

End Class
