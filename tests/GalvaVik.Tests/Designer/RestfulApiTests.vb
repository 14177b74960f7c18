' D3, D4: an application New Application made with the type step's RESTful API (.NET 4.5): its pages read and save
' their records through the application's own controllers.
<Collection("WinForms")>
Public Class RestfulApiTests

    <Fact>
    Public Sub RestfulApplicationIsWrittenAndBuilds()
        Dim folder As String = DesignerFixture.CopyApplication(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "build-apps", "webapi", DesignerFixture.AppName), DesignerFixture.WebApiApplicationFolder())
        Dim result As String() = DesignerInstall.Run(Function(session As BuildSession) session.RebuildAll(folder, False))
        Dim shown As String = String.Join(Environment.NewLine, result.Concat(Directory.GetFiles(folder, "*", SearchOption.AllDirectories)))
        Assert.True(result(0) = "Finished.", shown)
        Assert.True(File.Exists(Path.Combine(folder, "App_Code", "Controllers", "BaseCustomersController.cs")), shown)
        Assert.True(File.Exists(Path.Combine(folder, "App_Code", "App_Start", "WebApiConfig.cs")), shown)
        Assert.True(File.Exists(Path.Combine(folder, "Bin", "Newtonsoft.Json.dll")), shown)
    End Sub

End Class
