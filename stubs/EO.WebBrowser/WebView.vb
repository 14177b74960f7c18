' Stand-in for EO.WebBrowser.WebView and BeforeNavigateEventArgs, and for EO.WinForm.WebControl that shows
' a WebView on a form. No page is rendered: the view keeps the URL and the HTML it loads, reports
' them back (Url, GetHtml), and raises BeforeNavigate, UrlChanged and LoadCompleted around each load.
Imports System.IO
Imports System.Net
Imports System.Windows.Forms

Namespace EO.WebBrowser

    Public Class BeforeNavigateEventArgs
        Inherits EventArgs
        Public Sub New(ByVal newUrl As String)
            Me.NewUrl = newUrl
        End Sub
        Public ReadOnly Property NewUrl As String
        ''' <summary>Set by a handler to stop the navigation.</summary>
        Public Property Cancel As Boolean
    End Class

    Public Delegate Sub BeforeNavigateHandler(ByVal sender As Object, ByVal e As BeforeNavigateEventArgs)

    Public Class WebView
        Private _html As String = ""

        Public Event BeforeNavigate As BeforeNavigateHandler
        Public Event UrlChanged As EventHandler
        Public Event LoadCompleted As EventHandler

        Public Property Url As String = ""
        Public Property ZoomFactor As Double = 1.0

        ''' <summary>The zoom level under its other name: the same value as ZoomFactor.</summary>
        Public Property Zoom As Double
            Get
                Return ZoomFactor
            End Get
            Set(ByVal value As Double)
                ZoomFactor = value
            End Set
        End Property

        Public Function GetHtml() As String
            Return _html
        End Function

        ''' <summary>Loads the page at url (a file or an http address); a server's error page is kept as the page, an unreachable one leaves it empty.</summary>
        Public Sub LoadUrl(ByVal url As String)
            Dim e As New BeforeNavigateEventArgs(url)
            RaiseEvent BeforeNavigate(Me, e)
            If e.Cancel Then Return
            Me.Url = url
            RaiseEvent UrlChanged(Me, EventArgs.Empty)
            _html = Download(url)
            RaiseEvent LoadCompleted(Me, EventArgs.Empty)
        End Sub

        Private Shared Function Download(ByVal url As String) As String
            If File.Exists(url) Then Return File.ReadAllText(url)
            Try
                Using client As New WebClient()
                    Return client.DownloadString(url)
                End Using
            Catch ex As WebException
                ' A page that could not be reached shows empty, as a browser shows no page.
                If ex.Response Is Nothing Then Return ""
                Using reader As New StreamReader(ex.Response.GetResponseStream())
                    Return reader.ReadToEnd()
                End Using
            End Try
        End Function
    End Class

End Namespace

Namespace EO.WinForm

    ''' <summary>The control that shows a WebView on a form.</summary>
    Public Class WebControl
        Inherits Control
        Public Property WebView As New EO.WebBrowser.WebView()
    End Class

End Namespace
