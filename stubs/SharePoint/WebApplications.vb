' Stand-in for Microsoft.SharePoint.Administration (SPFarm, SPWebService, SPWebApplication, SPIisSettings):
' a farm of web applications, each served from a folder that holds its web.config.
Imports System.Collections.ObjectModel
Imports System.IO
Imports Microsoft.SharePoint

Namespace Microsoft.SharePoint.Administration

    Public Enum SPUrlZone
        [Default]
    End Enum

    Public Class SPIisSettings
        Public Sub New(ByVal path As String)
            Me.Path = New DirectoryInfo(path)
        End Sub
        ''' <summary>The folder the zone is served from.</summary>
        Public ReadOnly Property Path As DirectoryInfo
    End Class

    Public Class SPFarm
        Private Shared _local As SPFarm

        Public Shared ReadOnly Property Local As SPFarm
            Get
                If _local Is Nothing Then _local = New SPFarm()
                Return _local
            End Get
        End Property

        Public ReadOnly Property Services As New SPServiceCollection()
    End Class

    Public Class SPServiceCollection
        Inherits Collection(Of Object)

        Public Function GetValue(Of T)() As T
            For Each service As Object In Me
                If TypeOf service Is T Then Return DirectCast(service, T)
            Next
            Return Nothing
        End Function
    End Class

    Public Class SPWebApplicationCollection
        Inherits Collection(Of SPWebApplication)

        Default Public Overloads ReadOnly Property Item(ByVal id As Guid) As SPWebApplication
            Get
                For Each webApp As SPWebApplication In Me
                    If webApp.Id = id Then Return webApp
                Next
                Return Nothing
            End Get
        End Property
    End Class

    Public Class SPWebApplication
        Private _stored As New List(Of SPWebConfigModification)

        ''' <summary>A web application of the service, served from folder in the default zone.</summary>
        Public Sub New(ByVal service As SPWebService, ByVal folder As String)
            Id = Guid.NewGuid()
            WebService = service
            IisSettings.Add(SPUrlZone.Default, New SPIisSettings(folder))
            Sites = New SPSiteCollection(Me)
            service.WebApplications.Add(Me)
        End Sub

        Public ReadOnly Property Id As Guid
        Public ReadOnly Property WebService As SPWebService
        Public ReadOnly Property IisSettings As New Dictionary(Of SPUrlZone, SPIisSettings)
        Public ReadOnly Property Sites As SPSiteCollection
        Public ReadOnly Property Features As New SPFeatureCollection()
        Public ReadOnly Property WebConfigModifications As New Collection(Of SPWebConfigModification)

        ''' <summary>The modifications stored by the last Update: the ones ApplyWebConfigModifications writes.</summary>
        Friend ReadOnly Property StoredModifications As List(Of SPWebConfigModification)
            Get
                Return _stored
            End Get
        End Property

        Public Sub Update()
            _stored = New List(Of SPWebConfigModification)(WebConfigModifications)
        End Sub

        ''' <summary>The web application that holds a site collection at the URL's scheme, host and port.</summary>
        Public Shared Function Lookup(ByVal requestUri As Uri) As SPWebApplication
            For Each webApp As SPWebApplication In SPWebService.ContentService.WebApplications
                For Each site As SPSite In webApp.Sites
                    If Uri.Compare(New Uri(site.Url), requestUri, UriComponents.SchemeAndServer, UriFormat.Unescaped, StringComparison.OrdinalIgnoreCase) = 0 Then
                        Return webApp
                    End If
                Next
            Next
            Return Nothing
        End Function
    End Class

    Public Class SPWebService
        ''' <summary>The farm's content service, which holds its web applications.</summary>
        Public Shared ReadOnly Property ContentService As SPWebService
            Get
                Dim service As SPWebService = SPFarm.Local.Services.GetValue(Of SPWebService)()
                If service Is Nothing Then
                    service = New SPWebService()
                    SPFarm.Local.Services.Add(service)
                End If
                Return service
            End Get
        End Property

        Public ReadOnly Property WebApplications As New SPWebApplicationCollection()

        ''' <summary>
        ''' Writes the stored modifications of every web application into the web.config of each of its
        ''' zone folders, in Sequence order, by XPath.
        ''' </summary>
        Public Sub ApplyWebConfigModifications()
            For Each webApp As SPWebApplication In WebApplications
                Dim mods = webApp.StoredModifications.OrderBy(Function(m) m.Sequence).ToList()
                If mods.Count = 0 Then Continue For
                For Each zone As SPIisSettings In webApp.IisSettings.Values
                    Dim configPath As String = Path.Combine(zone.Path.FullName, "web.config")
                    Dim doc As New Xml.XmlDocument()
                    doc.PreserveWhitespace = True
                    doc.Load(configPath)
                    For Each modification As SPWebConfigModification In mods
                        modification.ApplyTo(doc)
                    Next
                    doc.Save(configPath)
                Next
            Next
        End Sub
    End Class

End Namespace
