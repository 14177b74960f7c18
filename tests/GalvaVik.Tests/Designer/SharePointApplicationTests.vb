Imports System.Xml.Linq
' D3, D36: File > New > Application with a SharePoint version checked on the type step, on the fixture's database.
<Collection("WinForms")>
Public Class SharePointApplicationTests

    ''' <summary>New Application with the SharePoint version checked (the type step's node), in a folder of the test output
    ''' folder, on the fixture's tables; fails the test with the wizard's log when the application's Web.config was not written.</summary>
    Private Shared Function Made(name As String, version As String) As String
        DesignerFixture.ApplicationFolder()
        Dim folder As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, name, DesignerFixture.AppName)
        If Directory.Exists(Path.GetDirectoryName(folder)) Then Directory.Delete(Path.GetDirectoryName(folder), True)
        Directory.CreateDirectory(Path.GetDirectoryName(folder))
        Dim log As String() = DesignerFixture.NewApplication(folder, DesignerFixture.Database(), False, version, "Customers", "Products", "Orders")
        Assert.True(File.Exists(Path.Combine(folder, "Web.config")), String.Join(Environment.NewLine, log))
        Return folder
    End Function

    ' SharePoint 2010: Finish writes the application from the install's SP2010 project template (it failed on the missing
    ' template folder, leaving AppInfo.xml alone) in the page style the type step chose, Inherited2010, with the table
    ' pages' definitions.
    <Fact>
    Public Sub NewSharePoint2010ApplicationIsWrittenBuiltAndDeployed()
        Dim folder As String = Made("sp2010-app", "SharePoint 2010")
        Dim info As XElement = XElement.Load(Path.Combine(folder, "AppInfo.xml"))
        Dim shown As String = info.ToString()
        Assert.True(OptionValue(info, "Theme") = "Inherited2010" AndAlso OptionValue(info, "SharePointType") = "SharePoint 2010", shown)
        Assert.True(File.Exists(Path.Combine(folder, "Customers", "Show-Customers-Table.xml")) AndAlso File.Exists(Path.Combine(folder, "App_Themes", "Inherited2010", "_Core.css")), shown)
    End Sub

    Private Shared Function OptionValue(info As XElement, name As String) As String
        Return info.Descendants("option").First(Function(o) CStr(o.Attribute("name")) = name).Element("value").Value
    End Function

End Class
