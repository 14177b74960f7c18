' Does the installer host's part for the application installer (011), as InstallUtil does it on Windows: loads
' the assembly, hands the command line to each Installer class marked RunInstaller(True) as its Context
' parameters, and calls Install, then Commit (Rollback when Install fails). Mono's installutil calls Install
' with no Context and takes no /Name=Value parameters, so /Dir, /Vdir, /Framework and /SP never reach it.
' Usage: ApplicationInstallerHost <ApplicationInstaller.dll> /Dir=<application folder> /Vdir=<virtual directory> /Framework=<version> [/SP=true]
Imports System.Collections
Imports System.ComponentModel
Imports System.Configuration.Install
Imports System.Reflection

Public Module InstallHost

    <STAThread()>
    Public Function Main(ByVal args() As String) As Integer
        If args.Length < 1 Then
            Console.Error.WriteLine("Usage: ApplicationInstallerHost <assembly> [/Name=Value ...]")
            Return 2
        End If
        Try
            Install(args(0), args.Skip(1).ToArray())
            Console.WriteLine("The install of " & args(0) & " has completed.")
            Return 0
        Catch ex As Exception
            Console.Error.WriteLine(ex.Message)
            Return 1
        End Try
    End Function

    ''' <summary>Runs every installer of the assembly with "/Name=Value" (or "-Name=Value") parameters.</summary>
    Public Sub Install(ByVal assemblyPath As String, ByVal parameters() As String)
        Dim context As New InstallContext()
        For Each parameter As String In parameters
            Dim pair() As String = parameter.TrimStart("/"c, "-"c).Split(New Char() {"="c}, 2)
            context.Parameters(pair(0)) = If(pair.Length > 1, pair(1), "true")
        Next

        ' Mono's System.Web reads an application's web.config through a mapped configuration only in a
        ' hosted application domain with an application path (on Windows it always does).
        AppDomain.CurrentDomain.SetData(".:!MonoAspNetHostedApp!:.", "yes")
        AppDomain.CurrentDomain.SetData(".appPath", IO.Path.GetFullPath(If(context.Parameters("Dir"), ".")))

        For Each t As Type In Assembly.LoadFrom(IO.Path.GetFullPath(assemblyPath)).GetTypes()
            Dim run As RunInstallerAttribute = CType(Attribute.GetCustomAttribute(t, GetType(RunInstallerAttribute)), RunInstallerAttribute)
            If t.IsSubclassOf(GetType(Installer)) AndAlso run IsNot Nothing AndAlso run.RunInstaller Then
                Dim installer As Installer = CType(Activator.CreateInstance(t), Installer)
                installer.Context = context
                Dim state As New Hashtable()
                Try
                    installer.Install(state)
                Catch
                    installer.Rollback(state)
                    Throw
                End Try
                installer.Commit(state)
            End If
        Next
    End Sub

End Module
