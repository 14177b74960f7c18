' Two data holders for a web-services connection. SiteGroupsInfo pairs a site URL with its group
' names, and SPWebServicesConnection keeps credentials, a default-credentials flag, the site URLs
' and the web application name. Initialized reports whether enough of these are set to connect.
Imports System.Net

Namespace Designer
    Friend Class SiteGroupsInfo
        Private _siteUrl As String = ""
        Private _groups As Generic.List(Of String)

        Public Property SiteUrl() As String
            Get
                Return _siteUrl
            End Get
            Set(ByVal Value As String)
                _siteUrl = Value
            End Set
        End Property

        Public Property Groups() As Generic.List(Of String)
            Get
                ' Created lazily so callers can add to Groups directly; assigning Nothing just
                ' makes the next read create a fresh empty list.
                If _groups Is Nothing Then _groups = New Generic.List(Of String)
                Return _groups
            End Get
            Set(ByVal Value As Generic.List(Of String))
                _groups = Value
            End Set
        End Property
    End Class

    Friend Class SPWebServicesConnection
        Private _credentials As NetworkCredential
        Private _defaultCredentials As Boolean = False
        Private _listOfSitesUrl As Generic.List(Of String)
        Private _webApp As String = ""

        Friend Property Credentials() As NetworkCredential
            Get
                Return _credentials
            End Get
            Set(ByVal Value As NetworkCredential)
                _credentials = Value
            End Set
        End Property

        Friend Property DefaultCredentials() As Boolean
            Get
                Return _defaultCredentials
            End Get
            Set(ByVal Value As Boolean)
                _defaultCredentials = Value
            End Set
        End Property

        Friend Property ListOfSitesUrl() As Generic.List(Of String)
            Get
                Return _listOfSitesUrl
            End Get
            Set(ByVal Value As Generic.List(Of String))
                _listOfSitesUrl = Value
            End Set
        End Property

        Friend Property WebApp() As String
            Get
                Return _webApp
            End Get
            Set(ByVal Value As String)
                _webApp = Value
            End Set
        End Property

        Friend Sub New()
            _credentials = New NetworkCredential()
            _listOfSitesUrl = New Generic.List(Of String)
        End Sub

        ''' <summary>
        ''' Stores the given references, so later changes to the caller's list or credential are
        ''' seen here.
        ''' </summary>
        Friend Sub New(ByVal cred As NetworkCredential, ByVal urls As Generic.List(Of String))
            _credentials = cred
            _listOfSitesUrl = urls
        End Sub

        ''' <summary>
        ''' Ready means at least one site URL, a non-empty user name unless default credentials are
        ''' used, and a non-empty web app. For example, one URL, DefaultCredentials True, a blank
        ''' user name and WebApp "x" give True.
        ''' </summary>
        Friend Function Initialized() As Boolean
            If ListOfSitesUrl.Count = 0 Then
                Return False
            End If
            If Not DefaultCredentials AndAlso Credentials.UserName = "" Then
                Return False
            End If
            If WebApp = "" Then
                Return False
            End If
            Return True
        End Function
    End Class
End Namespace
