' Stand-in for AxSHDocVw.AxWebBrowser (the Internet Explorer browser control) and its event types. No
' page is rendered: the control keeps the URL and the document it is given, reports them back
' (LocationURL, DocumentText), and raises DocumentComplete or NavigateError as the load succeeds or fails.
Imports System.IO
Imports System.Net

Namespace AxSHDocVw

    Public Class DWebBrowserEvents2_DocumentCompleteEvent
        Public pDisp As Object
        Public uRL As Object
        Public Sub New(ByVal pDisp As Object, ByVal uRL As Object)
            Me.pDisp = pDisp
            Me.uRL = uRL
        End Sub
    End Class

    Public Class DWebBrowserEvents2_NavigateErrorEvent
        Public pDisp As Object
        Public uRL As Object
        Public frame As Object
        Public statusCode As Object
        Public cancel As Boolean
        Public Sub New(ByVal pDisp As Object, ByVal uRL As Object, ByVal frame As Object, ByVal statusCode As Object, ByVal cancel As Boolean)
            Me.pDisp = pDisp
            Me.uRL = uRL
            Me.frame = frame
            Me.statusCode = statusCode
            Me.cancel = cancel
        End Sub
    End Class

    Public Delegate Sub DWebBrowserEvents2_DocumentCompleteEventHandler(ByVal sender As Object, ByVal e As DWebBrowserEvents2_DocumentCompleteEvent)
    Public Delegate Sub DWebBrowserEvents2_NavigateErrorEventHandler(ByVal sender As Object, ByVal e As DWebBrowserEvents2_NavigateErrorEvent)

    Public Class AxWebBrowser
        Inherits Control
        Implements SHDocVw.WebBrowser, System.ComponentModel.ISupportInitialize

        Private Const INET_E_INVALID_URL As Integer = &H800C0002
        Private Const INET_E_CANNOT_CONNECT As Integer = &H800C0004
        Private Const INET_E_RESOURCE_NOT_FOUND As Integer = &H800C0005
        Private Const INET_E_CONNECTION_TIMEOUT As Integer = &H800C000B

        Private ReadOnly _history As New Stack(Of String)
        Private _locationURL As String = ""
        Private _initializing As Boolean
        Private _pendingURL As String

        Public Event DocumentComplete As DWebBrowserEvents2_DocumentCompleteEventHandler
        Public Event NavigateError As DWebBrowserEvents2_NavigateErrorEventHandler

        Public Property OcxState As AxHost.State
        Public Property ContainingControl As ContainerControl
        Public Property RegisterAsDropTarget As Boolean = True
        ''' <summary>
        ''' Busy can be set from outside in this stub and is True only while Navigate runs, so a
        ''' NavigateError handler sees True and a DocumentComplete handler or later code sees False.
        ''' In the ActiveX control Busy is read-only and stays True while a download is in progress.
        ''' </summary>
        Public Property Busy As Boolean

        ''' <summary>The URL of the page last loaded.</summary>
        Public ReadOnly Property LocationURL As String Implements SHDocVw.WebBrowser.LocationURL
            Get
                Return _locationURL
            End Get
        End Property

        ''' <summary>The text of the page last loaded.</summary>
        Public Property DocumentText As String = ""

        Public Sub Navigate(ByVal URL As String, Optional ByVal Flags As Object = Nothing, Optional ByVal TargetFrameName As Object = Nothing,
                            Optional ByVal PostData As Object = Nothing, Optional ByVal Headers As Object = Nothing) Implements SHDocVw.WebBrowser.Navigate
            If _initializing Then
                ' Held until EndInit: the control is not ready while the form sets it up.
                _pendingURL = URL
                Return
            End If
            ' This stub loads the page on the calling thread and raises NavigateError and
            ' DocumentComplete before Navigate returns. The ActiveX control returns at once and
            ' raises those events later from the message loop.
            Busy = True
            Try
                Dim text As String = Nothing
                Dim statusCode As Integer = Load(URL, text)
                If statusCode <> 0 Then
                    Dim err As New DWebBrowserEvents2_NavigateErrorEvent(Me, URL, "", statusCode, False)
                    RaiseEvent NavigateError(Me, err)
                    ' A cancelled error ends the navigation; otherwise the error page stands as the document.
                    If err.cancel Then Return
                End If
                If _locationURL <> "" Then _history.Push(_locationURL)
                _locationURL = URL
                DocumentText = If(text, "")
            Finally
                Busy = False
            End Try
            RaiseEvent DocumentComplete(Me, New DWebBrowserEvents2_DocumentCompleteEvent(Me, URL))
        End Sub

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
            _initializing = True
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
            _initializing = False
            If _pendingURL IsNot Nothing Then
                Dim url As String = _pendingURL
                _pendingURL = Nothing
                Navigate(url)
            End If
        End Sub

        Public Sub GoBack()
            If _history.Count = 0 Then Throw New InvalidOperationException("There is no previous page to go back to.")
            Dim previous As String = _history.Pop()
            _locationURL = ""
            Navigate(previous)
        End Sub

        ''' <summary>Browser commands act on a rendered page, and this control renders none.</summary>
        Public Sub ExecWB(ByVal cmdID As SHDocVw.OLECMDID, ByVal cmdexecopt As SHDocVw.OLECMDEXECOPT, Optional ByRef pvaIn As Object = Nothing, Optional ByRef pvaOut As Object = Nothing)
            Throw New NotSupportedException("The browser stand-in renders no page, so it cannot carry out " & cmdID.ToString() & ".")
        End Sub

        ''' <summary>Reads the document at url into text; returns 0, or the error code the browser reports.</summary>
        Private Shared Function Load(ByVal url As String, ByRef text As String) As Integer
            If File.Exists(url) Then
                text = File.ReadAllText(url)
                Return 0
            End If
            Dim target As Uri = Nothing
            If Not Uri.TryCreate(url, UriKind.Absolute, target) Then Return INET_E_INVALID_URL
            If target.IsFile Then
                If Not File.Exists(target.LocalPath) Then Return INET_E_RESOURCE_NOT_FOUND
                text = File.ReadAllText(target.LocalPath)
                Return 0
            End If
            ' A scheme other than file, http or https counts here as a loaded, empty page. The
            ' ActiveX control hands such a URL to that scheme's protocol handler instead.
            If target.Scheme <> Uri.UriSchemeHttp AndAlso target.Scheme <> Uri.UriSchemeHttps Then Return 0
            Try
                Dim request As WebRequest = WebRequest.Create(target)
                request.Timeout = 15000
                Using response As WebResponse = request.GetResponse(), reader As New StreamReader(response.GetResponseStream())
                    text = reader.ReadToEnd()
                End Using
                Return 0
            Catch ex As WebException
                Dim httpResponse As HttpWebResponse = TryCast(ex.Response, HttpWebResponse)
                If httpResponse IsNot Nothing Then
                    Using reader As New StreamReader(httpResponse.GetResponseStream())
                        text = reader.ReadToEnd()
                    End Using
                    Return CInt(httpResponse.StatusCode)
                End If
                Return If(ex.Status = WebExceptionStatus.Timeout, INET_E_CONNECTION_TIMEOUT, INET_E_CANNOT_CONNECT)
            End Try
        End Function

    End Class

End Namespace
