' These tests deploy the MyApp_Deploy feature into a fresh temporary site folder. The constructor
' writes a minimal web.config and a resources/MyApp tree holding a menu config, global resources
' and a theme, and Dispose deletes the whole folder. Activation is driven through SPHost.Main,
' SPHost.Activate or FinishDesignerDeployment.FeatureActivated. The tests then re-read web.config
' with WebConfig and check which files were copied. Failing steps must not stop the remaining
' steps. They are collected and reported in one exception that points to a log file.
Imports System.Xml

''' <summary>
''' The SharePoint feature (010) activated on a web application, with SPForDesignerHost doing
''' SharePoint's part.
''' </summary>
Public Class SharePointTests
    Implements IDisposable

    ''' <summary>
    ''' Each test gets a new instance and therefore its own folder, so tests never see each other's
    ''' files.
    ''' </summary>
    Private ReadOnly _site As String = Path.Combine(Path.GetTempPath(), "spsite_" & Guid.NewGuid().ToString("N"))
    Private ReadOnly _res As String

    Public Sub New()
        ' The feature's source files live under resources plus the feature's application name,
        ' MyApp.
        _res = Path.Combine(_site, "resources", "MyApp")
        Directory.CreateDirectory(Path.Combine(_res, "config"))
        Directory.CreateDirectory(Path.Combine(_res, "App_GlobalResources"))
        Directory.CreateDirectory(Path.Combine(_res, "App_Themes", "Blue"))
        ' The baseline has trust WSS_Minimal and empty module and handler sections, so any entry
        ' found later was written by activation.
        File.WriteAllText(Path.Combine(_site, "web.config"),
            "<configuration><appSettings /><system.web><trust level=""WSS_Minimal"" /><httpModules /><httpHandlers /></system.web>" &
            "<system.webServer><modules /><handlers /></system.webServer></configuration>")
        File.WriteAllText(Path.Combine(_res, "config", "MyApp_Menu.config"),
            "<configuration><appSettings><add key=""MenuFile"" value=""MyApp.menu"" /></appSettings></configuration>")
        ' WssCore.resx and, below, _Core.css are placed beside the real files to check that
        ' activation skips them when copying.
        File.WriteAllText(Path.Combine(_res, "App_GlobalResources", "MyApp.resx"), "<root/>")
        File.WriteAllText(Path.Combine(_res, "App_GlobalResources", "WssCore.resx"), "<root/>")
        File.WriteAllText(Path.Combine(_res, "App_Themes", "Blue", "Style.css"), "a{}")
        File.WriteAllText(Path.Combine(_res, "App_Themes", "Blue", "_Core.css"), "b{}")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Deletion is recursive, so it also removes everything activation copied into the site.
        Directory.Delete(_site, True)
    End Sub

    ''' <summary>
    ''' The file is loaded fresh on each call, so assertions see what is on disk after activation.
    ''' </summary>
    Private Function WebConfig() As XmlDocument
        Dim doc As New XmlDocument()
        doc.Load(Path.Combine(_site, "web.config"))
        Return doc
    End Function

    <Fact>
    Public Sub FeatureActivatedWritesMenuConfigIntoWebConfigAndCopiesResourcesAndThemes()
        ' Main receives the site folder and feature name, and it must return 0 on success.
        Assert.Equal(0, SPForDesignerHost.SPHost.Main({_site, "MyApp_Deploy"}))

        Dim doc As XmlDocument = WebConfig()
        Assert.Equal("MyApp.menu", doc.SelectSingleNode("configuration/appSettings/add[@key='MenuFile']/@value").Value)
        Assert.Equal("WSS_Medium", doc.SelectSingleNode("configuration/system.web/trust/@level").Value)
        Assert.NotNull(doc.SelectSingleNode("configuration/system.web/httpModules/add[@name='Session']"))
        Assert.NotNull(doc.SelectSingleNode("configuration/system.web/httpHandlers/add[@path='ChartImg.axd']"))
        Assert.NotNull(doc.SelectSingleNode("configuration/system.webServer/handlers/add[@name='ChartImageHandler']"))
        Assert.True(File.Exists(Path.Combine(_site, "App_GlobalResources", "MyApp.resx")))
        Assert.False(File.Exists(Path.Combine(_site, "App_GlobalResources", "WssCore.resx")))
        Assert.True(File.Exists(Path.Combine(_site, "App_Themes", "Blue", "Style.css")))
        Assert.False(File.Exists(Path.Combine(_site, "App_Themes", "Blue", "_Core.css")))
    End Sub

    <Fact>
    Public Sub FeatureOnTheWebServiceDeploysToTheWebApplicationThatHasIt()
        ' Two web applications are registered under the shared ContentService, but only webApp has
        ' the feature. The other folder must stay empty.
        Dim service = Microsoft.SharePoint.Administration.SPWebService.ContentService
        Dim otherFolder As String = _site & "_other"
        Directory.CreateDirectory(otherFolder)
        Dim other As New Microsoft.SharePoint.Administration.SPWebApplication(service, otherFolder)
        Dim webApp As New Microsoft.SharePoint.Administration.SPWebApplication(service, _site)
        Dim feature As New Microsoft.SharePoint.SPFeature(New Microsoft.SharePoint.SPFeatureDefinition("MyApp_Deploy"), service)
        webApp.Features.Add(feature)
        Try
            Call New SPForDesigner.FinishDesignerDeployment().FeatureActivated(New Microsoft.SharePoint.SPFeatureReceiverProperties(feature))
        Finally
            ' Removal runs in Finally because ContentService is shared and its registrations would
            ' otherwise leak into later tests.
            service.WebApplications.Remove(other)
            service.WebApplications.Remove(webApp)
        End Try

        Assert.NotNull(WebConfig().SelectSingleNode("configuration/appSettings/add[@key='MenuFile']"))
        Assert.Empty(Directory.GetFileSystemEntries(otherFolder))
        Directory.Delete(otherFolder)
    End Sub

    <Fact>
    Public Sub MissingMenuConfigLeavesWebConfigAsItWasAndStillCopiesFiles()
        File.Delete(Path.Combine(_res, "config", "MyApp_Menu.config"))
        ' The whole text is compared, so with no menu config the file must not be rewritten at
        ' all, not even reformatted.
        Dim before As String = File.ReadAllText(Path.Combine(_site, "web.config"))

        SPForDesignerHost.SPHost.Activate(_site, "MyApp_Deploy")

        Assert.Equal(before, File.ReadAllText(Path.Combine(_site, "web.config")))
        Assert.True(File.Exists(Path.Combine(_site, "App_Themes", "Blue", "Style.css")))
    End Sub

    <Fact>
    Public Sub FailedStepsFailTheActivationAndAreLoggedAfterTheOtherStepsRan()
        ' A web.config without system.webServer cannot take the module and handler entries.
        File.WriteAllText(Path.Combine(_site, "web.config"),
            "<configuration><appSettings /><system.web><trust level=""WSS_Minimal"" /><httpModules /><httpHandlers /></system.web></configuration>")
        Directory.Delete(Path.Combine(_res, "App_Themes"), True)

        ' ThrowsAny accepts any exception type, because only the message's log pointer is checked.
        Dim ex As Exception = Assert.ThrowsAny(Of Exception)(Sub() SPForDesignerHost.SPHost.Activate(_site, "MyApp_Deploy"))

        Dim marker As String = "Please see the log file at "
        Assert.Contains(marker, ex.Message)
        ' The log path is whatever text follows the marker in the message.
        Dim log As String = File.ReadAllText(ex.Message.Substring(ex.Message.IndexOf(marker) + marker.Length))
        Assert.Contains("update web.config failed", log)
        Assert.Contains("copy .theme files failed", log)
        ' The menu key is absent, so the failed web.config update wrote none of its entries. The
        ' resources step still ran.
        Assert.Null(WebConfig().SelectSingleNode("configuration/appSettings/add"))
        Assert.True(File.Exists(Path.Combine(_site, "App_GlobalResources", "MyApp.resx")))
    End Sub

End Class
