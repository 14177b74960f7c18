Imports System.IO.Compression
Imports System.Xml.Linq
' File > New > Application with a SharePoint version checked on the type step, on the fixture's database.
<Collection("WinForms")>
Public Class SharePointApplicationTests

    ''' <summary>New Application with the SharePoint version checked (the type step's node), in a folder of the test output
    ''' folder, on the fixture's tables; fails the test with the wizard's log when the application's Web.config was not written.</summary>
    Private Shared Function Made(name As String, version As String) As String
        DesignerFixture.ApplicationFolder()
        Dim folder As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, name, DesignerFixture.AppName)
        If Directory.Exists(Path.GetDirectoryName(folder)) Then Directory.Delete(Path.GetDirectoryName(folder), True)
        Directory.CreateDirectory(Path.GetDirectoryName(folder))
        Dim log As String() = DesignerFixture.NewApplication(folder, DesignerFixture.Database(), Nothing, version, "Customers", "Products", "Orders")
        Assert.True(File.Exists(Path.Combine(folder, "Web.config")), String.Join(Environment.NewLine, log))
        Return folder
    End Function

    ' SharePoint 2010: Finish writes the application from the install's SP2010 project template (it failed on the missing
    ' template folder, leaving AppInfo.xml alone) in the page style the type step chose, Inherited2010, with the table
    ' pages' definitions. Rebuild All compiles it as the web application project it is (the template's project, which the
    ' Visual Studio stand-in builds): its pages' code-behind, controls and data access into Bin\GalvaVikApp.dll.
    <Fact>
    Public Sub NewSharePoint2010ApplicationIsWrittenBuiltAndDeployed()
        Dim folder As String = WrittenAndBuilt("sp2010-app", "SharePoint 2010", "Inherited2010")
        ' The Deployment Wizard's SharePoint choice, past Finish's licence check and the build limit: the build with the
        ' deployment installer compiles the application, the web deployment project copies it into the hive's layouts
        ' folder, DeployInSharePoint lays out the web application's files, and WSPBuilder packs them.
        Dim deployed As String() = DesignerInstall.Run(Function(session As DeploySession) session.DeployToFolder(folder))
        Dim shown As String = String.Join(Environment.NewLine, deployed)
        Dim package As String = Path.Combine(deployed.Last().Substring("folder ".Length), "deploy", DesignerFixture.AppName & ".wsp")
        Assert.True(deployed.Contains("build Finished. ") AndAlso File.Exists(package), shown)
        Using archive As IO.Compression.ZipArchive = IO.Compression.ZipFile.OpenRead(package)
            Dim entries As String() = archive.Entries.Select(Function(e) e.FullName).ToArray()
            Assert.True(entries.Contains("14/Template/Layouts/GalvaVikApp/Customers/Show-Customers-Table.aspx") AndAlso entries.Contains("80/Bin/GalvaVikApp.dll") AndAlso
                        entries.Contains("80/resources/GalvaVikApp/config/GalvaVikApp_Menu.config"), String.Join(Environment.NewLine, entries))
        End Using
        ' The package deployed to a SharePoint web application (its folder, with the web.config SharePoint gives it) as
        ' SharePoint deploys a solution (the hive's layouts under _layouts, the 80 folder's files in the web application's
        ' folder), and the feature activated there as 010's host does it: the site serves the table page with its rows.
        Dim site As String = Path.Combine(Path.GetDirectoryName(folder), "sharepoint-site")
        Directory.CreateDirectory(site)
        File.WriteAllText(Path.Combine(site, "web.config"),
            "<configuration><system.web><trust level=""WSS_Minimal"" /><compilation debug=""true"" /><httpModules /><httpHandlers /></system.web>" &
            "<system.webServer><modules /><handlers /></system.webServer></configuration>")
        Using archive As IO.Compression.ZipArchive = IO.Compression.ZipFile.OpenRead(package)
            For Each entry As IO.Compression.ZipArchiveEntry In archive.Entries
                Dim target As String = Nothing
                If entry.FullName.StartsWith("14/Template/Layouts/") Then target = Path.Combine(site, "_layouts", entry.FullName.Substring("14/Template/Layouts/".Length))
                If entry.FullName.StartsWith("80/") Then target = Path.Combine(site, entry.FullName.Substring("80/".Length))
                If target Is Nothing Then Continue For
                Directory.CreateDirectory(Path.GetDirectoryName(target))
                entry.ExtractToFile(target)
            Next
        End Using
        Assert.Equal(0, SPForDesignerHost.SPHost.Main({site, DesignerFixture.AppName & "_Deploy"}))
        Dim port As Integer = BaseClassesRestTests.FreePort()
        Dim server As Diagnostics.Process = Diagnostics.Process.Start(Path.Combine(DesignerInstall.Root(), "WebServer", "WebDev.WebServer.EXE"), "/port:" & port & " /path:""" & site & """")
        Try
            Dim page As String = Nothing
            DesignerSession.WaitFor(Function()
                                        page = BuildSession.Served("http://127.0.0.1:" & port & "/_layouts/GalvaVikApp/Customers/Show-Customers-Table.aspx")
                                        Return Not page.Contains("refused")
                                    End Function, 60)
            Assert.True(page.Contains("<td>Ann</td><td>Oslo</td>") AndAlso page.Contains("<td>Bergen</td>"), page)
        Finally
            server.Kill()
        End Try
    End Sub

    ' SharePoint 2007: written from the SP2007 template in the Inherited page style, and built as above.
    <Fact>
    Public Sub NewSharePoint2007ApplicationIsWrittenAndBuilt()
        WrittenAndBuilt("sp2007-app", "SharePoint 2007", "Inherited")
    End Sub

    ''' <summary>The application New Application made with the SharePoint version, checked as written in the page style and
    ''' built by Rebuild All.</summary>
    Private Shared Function WrittenAndBuilt(name As String, version As String, pageStyle As String) As String
        Dim folder As String = Made(name, version)
        Dim info As XElement = XElement.Load(Path.Combine(folder, "AppInfo.xml"))
        Dim shown As String = info.ToString()
        Assert.True(OptionValue(info, "Theme") = pageStyle AndAlso OptionValue(info, "SharePointType") = version, shown)
        Assert.True(File.Exists(Path.Combine(folder, "Customers", "Show-Customers-Table.xml")) AndAlso File.Exists(Path.Combine(folder, "App_Themes", pageStyle, "_Core.css")), shown)
        Dim built As String() = DesignerInstall.Run(Function(session As BuildSession) session.RebuildAll(folder, False))
        shown = String.Join(Environment.NewLine, built)
        Assert.True(built(0) = "Finished." AndAlso File.Exists(Path.Combine(folder, "Bin", DesignerFixture.AppName & ".dll")), shown)
        Return folder
    End Function

    Private Shared Function OptionValue(info As XElement, name As String) As String
        Return info.Descendants("option").First(Function(o) CStr(o.Attribute("name")) = name).Element("value").Value
    End Function

End Class
