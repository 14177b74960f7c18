' Part of the stand-ins for Visual Studio's ASP.NET Development Server and devenv: an application domain for an ASP.NET
' application folder, set up as System.Web.Hosting.ApplicationHost sets one up, with an instance of T made in it.
' ApplicationHost itself loads T by assembly name from the application's bin, where these programs do not lie.
Imports System.Reflection
Imports System.Web.Hosting

Public Module AspNetDomain

    Public Function Create(Of T As MarshalByRefObject)(ByVal vpath As String, ByVal physical As String) As T
        Dim id As String = "WebDev" & DateTime.Now.Ticks.ToString("x")
        Dim config As String = Path.Combine(physical, "web.config")
        For Each name As String In {"Web.config", "Web.Config"}
            If File.Exists(Path.Combine(physical, name)) Then config = Path.Combine(physical, name)
        Next
        Dim dynamicBase As String = Path.Combine(Path.GetTempPath(), Environment.UserName & "-temp-aspnet-" & id)
        Dim setup As New AppDomainSetup With {.ApplicationBase = physical, .ConfigurationFile = config, .PrivateBinPath = "bin",
            .PrivateBinPathProbe = "*", .ApplicationName = id, .DynamicBase = dynamicBase, .CachePath = dynamicBase, .DisallowCodeDownload = True}
        Directory.CreateDirectory(setup.DynamicBase)
        Dim domain As AppDomain = AppDomain.CreateDomain(id, Nothing, setup)
        If Not physical.EndsWith(Path.DirectorySeparatorChar) Then physical &= Path.DirectorySeparatorChar
        domain.SetData(".appDomain", "*")
        domain.SetData(".appPath", physical)
        domain.SetData(".appVPath", vpath)
        domain.SetData(".appId", id)
        domain.SetData(".domainId", id)
        domain.SetData(".hostingVirtualPath", vpath)
        domain.SetData(".hostingInstallDir", Path.GetDirectoryName(GetType(Object).Assembly.Location))
        domain.SetData("DataDirectory", Path.Combine(physical, "App_Data"))
        domain.SetData(".:!MonoAspNetHostedApp!:.", "yes")
        Dim setHosting As MethodInfo = GetType(ApplicationHost).GetMethod("SetHostingEnvironment", BindingFlags.NonPublic Or BindingFlags.Static)
        domain.DoCallBack(CType([Delegate].CreateDelegate(GetType(CrossAppDomainDelegate), setHosting), CrossAppDomainDelegate))
        Return CType(domain.CreateInstanceFromAndUnwrap(GetType(T).Assembly.Location, GetType(T).FullName), T)
    End Function

End Module
