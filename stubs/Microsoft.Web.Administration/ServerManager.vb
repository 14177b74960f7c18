' Stand-in for Microsoft.Web.Administration (ServerManager, Site, Application, VirtualDirectory and
' their collections). IIS does not run here: the sites and applications live in a local XML file,
'   <sites><site name="Default Web Site"><application path="/x">
'     <virtualDirectory path="/" physicalPath="..." /></application></site></sites>
' named by the environment variable GALVAVIK_IIS_CONFIG (default: GalvaVik\applicationHost.xml under
' the local application data folder). A missing file starts with an empty "Default Web Site".
Namespace Microsoft.Web.Administration

    Public Class ServerManager
        Implements IDisposable
        Private ReadOnly _configPath As String
        Private ReadOnly _sites As SiteCollection

        Public Sub New()
            _configPath = ConfigPath()
            Dim doc As XDocument
            If IO.File.Exists(_configPath) Then
                doc = XDocument.Load(_configPath)
            Else
                doc = New XDocument(New XElement("sites", New XElement("site", New XAttribute("name", "Default Web Site"))))
            End If
            _sites = New SiteCollection(doc)
        End Sub

        Private Shared Function ConfigPath() As String
            Dim path As String = Environment.GetEnvironmentVariable("GALVAVIK_IIS_CONFIG")
            If String.IsNullOrEmpty(path) Then
                path = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "GalvaVik", "applicationHost.xml")
            End If
            Return path
        End Function

        ''' <summary>Nothing is held open between calls: the file is read when made and written on CommitChanges.</summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

        Public ReadOnly Property Sites() As SiteCollection
            Get
                Return _sites
            End Get
        End Property

        ''' <summary>Writes the sites, applications and virtual directories back to the file.</summary>
        Public Sub CommitChanges()
            Dim folder As String = IO.Path.GetDirectoryName(_configPath)
            If folder <> "" Then IO.Directory.CreateDirectory(folder)
            _sites.Document.Save(_configPath)
        End Sub
    End Class

    Public Class SiteCollection
        Friend ReadOnly Document As XDocument

        Friend Sub New(ByVal doc As XDocument)
            Document = doc
        End Sub

        ''' <summary>The site of that name, or Nothing.</summary>
        Default Public ReadOnly Property Item(ByVal name As String) As Site
            Get
                Dim element As XElement = Document.Root.Elements("site").FirstOrDefault(Function(e) String.Equals(CStr(e.Attribute("name")), name, StringComparison.OrdinalIgnoreCase))
                Return If(element Is Nothing, Nothing, New Site(element))
            End Get
        End Property
    End Class

    Public Class Site
        Private ReadOnly _element As XElement

        Friend Sub New(ByVal element As XElement)
            _element = element
        End Sub

        Public ReadOnly Property Applications() As ApplicationCollection
            Get
                Return New ApplicationCollection(_element)
            End Get
        End Property
    End Class

    Public Class ApplicationCollection
        Private ReadOnly _site As XElement

        Friend Sub New(ByVal site As XElement)
            _site = site
        End Sub

        ''' <summary>The application at that path ("/name"), or Nothing.</summary>
        Default Public ReadOnly Property Item(ByVal path As String) As Application
            Get
                Dim element As XElement = _site.Elements("application").FirstOrDefault(Function(e) String.Equals(CStr(e.Attribute("path")), path, StringComparison.OrdinalIgnoreCase))
                Return If(element Is Nothing, Nothing, New Application(element))
            End Get
        End Property

        Public Function Add(ByVal path As String, ByVal physicalPath As String) As Application
            ' A duplicate path is refused at once with an InvalidOperationException in this stub,
            ' while the IIS library reports a duplicate collection entry with a COMException.
            If Item(path) IsNot Nothing Then
                Throw New InvalidOperationException("Cannot add duplicate collection entry of type 'application' with path '" & path & "'")
            End If
            Dim element As New XElement("application", New XAttribute("path", path), _
                New XElement("virtualDirectory", New XAttribute("path", "/"), New XAttribute("physicalPath", physicalPath)))
            _site.Add(element)
            Return New Application(element)
        End Function

        Public Sub Remove(ByVal element As Application)
            element.Element.Remove()
        End Sub
    End Class

    Public Class Application
        Friend ReadOnly Element As XElement

        Friend Sub New(ByVal element As XElement)
            Me.Element = element
        End Sub

        ''' <summary>
        ''' An application without an applicationPool attribute reads as DefaultAppPool in this
        ''' stub, while IIS reports the pool it inherits from the site's or the server's
        ''' applicationDefaults, which can be another pool.
        ''' </summary>
        Public Property ApplicationPoolName() As String
            Get
                Return If(CStr(Element.Attribute("applicationPool")), "DefaultAppPool")
            End Get
            Set(ByVal value As String)
                Element.SetAttributeValue("applicationPool", value)
            End Set
        End Property

        Public ReadOnly Property VirtualDirectories() As VirtualDirectoryCollection
            Get
                Return New VirtualDirectoryCollection(Element)
            End Get
        End Property
    End Class

    Public Class VirtualDirectoryCollection
        Private ReadOnly _items As List(Of XElement)

        Friend Sub New(ByVal application As XElement)
            _items = application.Elements("virtualDirectory").ToList()
        End Sub

        Public ReadOnly Property Count() As Integer
            Get
                Return _items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As VirtualDirectory
            Get
                Return New VirtualDirectory(_items(index))
            End Get
        End Property
    End Class

    Public Class VirtualDirectory
        Private ReadOnly _element As XElement

        Friend Sub New(ByVal element As XElement)
            _element = element
        End Sub

        Public Property PhysicalPath() As String
            Get
                Return CStr(_element.Attribute("physicalPath"))
            End Get
            Set(ByVal value As String)
                _element.SetAttributeValue("physicalPath", value)
            End Set
        End Property
    End Class

End Namespace
