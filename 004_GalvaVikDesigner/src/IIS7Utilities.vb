Imports Microsoft.Web.Administration

Public Class IIS7ApplicationManager

    Private Shared ServerManagerObj As ServerManager
    Private Shared siteCollectionObj As SiteCollection
    Private Const DEFAULT_SITE As String = "Default Web Site"
    Private Const DEFAULTSITE As String = "DefaultWebSite"
    Private Const APPPOOL_32BIT As String = "ASP.NET v4.0 32bit"
    Private Shared _iis7Init As Boolean = False


    ''' <summary>
    ''' True when the IIS 7 configuration can be opened.
    ''' </summary>
    Public Shared Function IsIIS7Loaded() As Boolean
        Try
            If Not _iis7Init Then
                init()
            End If
            Return Not IsNothing(siteCollectionObj)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The IIS 7 API is used where it loads and the IIS 6 metabase compatibility is not installed.
    ''' </summary>
    Public Shared Function ShouldUseIIS7() As Boolean
        Return IsIIS7Loaded() AndAlso Not IsIIS6CompatibilityInstalled()
    End Function

    Public Shared Function CreateVirtualDir(ByVal vdirname As String, ByVal physicalPath As String, ByVal require32bitPool As Boolean) As Boolean
        ' init runs outside the Try here, so a ServerManager construction failure on the first
        ' call reaches the caller instead of returning False.
        If Not _iis7Init Then
            init()
        End If
        CreateVirtualDir = False
        Try
            ' Step 1: Check if the virtual directory exists.
            Dim siteObj As Site = GetSiteObjectByName(DEFAULT_SITE)
            ' If neither site name exists, siteObj is Nothing and this line throws. The Catch
            ' turns that into False.
            Dim applicationCollectionObj As ApplicationCollection = siteObj.Applications
            ' Application paths carry a leading slash, so "designer" becomes "/designer".
            If Not vdirname.StartsWith("/") Then
                vdirname = "/" + vdirname
            End If

            Dim applicationObj As Application = Nothing
            Dim virtualDirAppObj As Application = applicationCollectionObj(vdirname)
            If Not IsNothing(virtualDirAppObj) Then
                Dim applicationPath As String = GetApplicationPath(virtualDirAppObj)
                ' This equals needs to be case-sensitive. Derived from the actual IIS7 location on the current machine...
                If physicalPath.Equals(applicationPath) Then
                    applicationObj = virtualDirAppObj
                Else
                    ' A same-named application at another path is dropped so the Add below can
                    ' recreate the name at the requested path. Both changes go out in one commit.
                    applicationCollectionObj.Remove(virtualDirAppObj)
                End If
            End If

            If (applicationObj Is Nothing) Then
                applicationObj = applicationCollectionObj.Add(vdirname, physicalpath)
                If (applicationObj Is Nothing) Then
                    Return False
                End If
            End If
            If require32bitPool Then
                applicationObj.ApplicationPoolName = APPPOOL_32BIT
            End If

            ServerManagerObj.CommitChanges()
            CreateVirtualDir = True
            ' Replaces the ServerManager after committing, so the next call starts from a fresh
            ' copy of the configuration instead of the committed one.
            init()
        Catch ex As Exception
            CreateVirtualDir = False
        End Try
    End Function

    Public Shared Function VirtualDirectoryExists(ByVal vdirname As String, ByVal physicalPath As String) As Boolean
        Try
            If Not _iis7Init Then
                init()
            End If

            If Not vdirname.StartsWith("/") Then
                vdirname = "/" + vdirname
            End If

            Dim siteObj As Site = GetSiteObjectByName(DEFAULT_SITE)
            Dim appObj As Application = GetApplicationFromSite(siteObj, vdirname)

            If (appObj Is Nothing) Then
                Return False
            End If

            Dim virDirObj As VirtualDirectory = GetVirDirFromApplication(appObj)

            If (virDirObj Is Nothing) Then
                Return False
            End If

            Dim dir As String = virDirObj.PhysicalPath
            ' Unlike the create path, this ignores case. "C:\Site" and "c:\site" match here, while
            ' CreateVirtualDir would replace the application.
            If Not dir.Equals(physicalPath, StringComparison.InvariantCultureIgnoreCase) Then
                Return False
            End If

            'The vdir exists, and has the right physical path
            Return True

        Catch ex As Exception
            VirtualDirectoryExists = False
        End Try

    End Function

    ''' <summary>
    ''' Removes the application of that name when it points at physicalPath (case ignored, as in
    ''' VirtualDirectoryExists). False when there is none or it points elsewhere.
    ''' </summary>
    Public Shared Function RemoveVirtualDir(ByVal vdirname As String, ByVal physicalPath As String) As Boolean
        Try
            If Not VirtualDirectoryExists(vdirname, physicalPath) Then
                Return False
            End If
            If Not vdirname.StartsWith("/") Then
                vdirname = "/" + vdirname
            End If
            Dim applicationCollectionObj As ApplicationCollection = GetSiteObjectByName(DEFAULT_SITE).Applications
            applicationCollectionObj.Remove(GetApplicationByVirtualDirectory(applicationCollectionObj, vdirname))
            ServerManagerObj.CommitChanges()
            init()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Shared Sub init()
        ' Set only after the ServerManager is created. If construction throws, the next call
        ' retries it.
        _iis7Init = False
        If ServerManagerObj IsNot Nothing Then
            ServerManagerObj.Dispose()
        End If
        ServerManagerObj = Nothing
        siteCollectionObj = Nothing

        Try
            ServerManagerObj = New ServerManager()
            siteCollectionObj = ServerManagerObj.Sites
            _iis7Init = True
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Shared Function GetSiteObjectByName(ByVal sitename As String) As Site
        If IsNothing(siteCollectionObj) Then
            Return Nothing
        End If

        Dim siteObj As Site = siteCollectionObj(sitename)
        If IsNothing(siteObj) Then
            ' Only the default site gets the fallback spelling without spaces.
            If sitename = DEFAULT_SITE Then
                siteObj = siteCollectionObj(DEFAULTSITE)
            End If
        End If

        GetSiteObjectByName = siteObj
    End Function

    '***
    '*	Function:   GetApplicationFromSite
    '*  Inputs:     The SiteObject from which we want to find the Application, and the which
    '*              we are searching for.  It *must* start with a '/'
    '*
    '*  Purpose: This function will find the Application from the given SiteObject whose name 
    '*           matches the given vdirname.  If that vdirname doesn't correspond to an Application in the
    '*           App Collection, then Nothing is returned.
    '***
    Private Shared Function GetApplicationFromSite(ByVal siteObj As Site, ByVal vdirname As String) As Application
        ' Get the collection of Applications from the Site.
        Dim applicationCollectionObj As ApplicationCollection = siteObj.Applications

        ' Now pull out the Application whose name == vdirname.
        GetApplicationFromSite = GetApplicationByVirtualDirectory(applicationCollectionObj, vdirname)
    End Function

    Private Shared Function GetApplicationByVirtualDirectory(ByVal applicationCollectionObj As ApplicationCollection, ByVal vdirname As String) As Application
        GetApplicationByVirtualDirectory = applicationCollectionObj(vdirname)
    End Function

    Private Shared Function GetApplicationPath(ByVal application As Application) As String
        Dim virDirObj As VirtualDirectory = GetVirDirFromApplication(application)
        GetApplicationPath = virDirObj.PhysicalPath
    End Function

    'Note: this function is a temporary, IIS7 compliance function
    Private Shared Function GetVirDirFromApplication(ByVal app As Application) As VirtualDirectory
        Dim col As VirtualDirectoryCollection = app.VirtualDirectories
        If (col Is Nothing OrElse col.Count < 1) Then
            Return Nothing
        End If

        ' The first virtual directory is taken as the application's own. With none, Nothing is
        ' returned and GetApplicationPath will throw.
        Return col.Item(0)
    End Function

    Private Shared Function AddApplicationToCollection(ByVal appCollectionObj As ApplicationCollection, ByVal vdirname As String, ByVal physicalpath As String) As Object
        Return appCollectionObj.Add(vdirname, physicalpath)
    End Function

    Public Shared Function IsIIS6CompatibilityInstalled() As Boolean
        Dim IIS6CompatComponents() As String = New String() {"Metabase", "WMICompatibility", "LegacyScripts", "LegacySnapin"}

        Dim rk As Microsoft.Win32.RegistryKey
        rk = My.Computer.Registry.LocalMachine.OpenSubKey("Software\Microsoft\InetStp\Components\")
        If rk Is Nothing Then
            Return False
        End If

        ' Every listed component must have a value under the key. One missing value makes the
        ' result False.
        Try
            For Each comp As String In IIS6CompatComponents
                If rk.GetValue(comp) Is Nothing Then
                    Return False
                End If
            Next

            Return True
        Finally
            rk.Close()
        End Try
    End Function
End Class
