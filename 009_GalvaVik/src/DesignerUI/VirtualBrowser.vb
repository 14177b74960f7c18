Namespace DesignerUI
    ''' <summary>
    ''' The live preview's browser: a WebControl (AxWebBrowser2) that can be thrown away and made
    ''' anew (RenewBrowser), as a shown page cannot be cleared. It raises BeforeNavigate, then
    ''' AfterNavigate when the URL changes and DocumentCompleted when the page has loaded.
    ''' </summary>
    Friend Class VirtualBrowser
        Inherits System.Windows.Forms.UserControl

        Friend AxWebBrowser2 As EO.WinForm.WebControl
        Private WithEvents _view As EO.WebBrowser.WebView

        Friend Event BeforeNavigate(ByVal sender As Object, ByVal e As EO.WebBrowser.BeforeNavigateEventArgs)
        Friend Event AfterNavigate(ByVal sender As Object, ByVal e As EventArgs)
        Friend Event DocumentCompleted(ByVal sender As Object, ByVal e As EventArgs)

        Friend Sub New()
            MyBase.New()
            Me.RenewBrowser()
        End Sub

        ''' <summary>
        ''' Replaces the browser control with a new, empty one.
        ''' </summary>
        Friend Sub RenewBrowser()
            If Me.AxWebBrowser2 IsNot Nothing Then
                Me._Stop()
                Me.Controls.Remove(Me.AxWebBrowser2)
                Me.AxWebBrowser2.Dispose()
            End If
            Me.AxWebBrowser2 = New EO.WinForm.WebControl()
            Me.AxWebBrowser2.Dock = System.Windows.Forms.DockStyle.Fill
            Me.AxWebBrowser2.Name = "AxWebBrowser2"
            Me.Controls.Add(Me.AxWebBrowser2)
            Me._view = Me.AxWebBrowser2.WebView
        End Sub

        ''' <summary>
        ''' Stops listening to the current page: nothing it still does reaches the preview.
        ''' </summary>
        Friend Sub _Stop()
            Me._view = Nothing
        End Sub

        Friend Sub Navigate(ByVal url As String)
            If Me._view Is Nothing Then Me._view = Me.AxWebBrowser2.WebView
            Me.AxWebBrowser2.WebView.LoadUrl(url)
        End Sub

        ''' <summary>
        ''' The address shown, or Nothing when there is none or it is no absolute URI.
        ''' </summary>
        Friend ReadOnly Property Url() As Uri
            Get
                Dim result As Uri = Nothing
                If Uri.TryCreate(Me.AxWebBrowser2.WebView.Url, UriKind.Absolute, result) Then Return result
                Return Nothing
            End Get
        End Property

        Friend Function GetAbsoluteUrl() As String
            Return Me.AxWebBrowser2.WebView.Url
        End Function

        ''' <summary>
        ''' The file path of a file address, the path part of any other; "" when nothing is shown.
        ''' </summary>
        Friend Function GetAbsolutePath() As String
            Dim u As Uri = Me.Url
            If u Is Nothing Then Return If(Me.AxWebBrowser2.WebView.Url, "")
            If u.IsFile Then Return u.LocalPath
            Return Uri.UnescapeDataString(u.AbsolutePath)
        End Function

        Private Sub _view_BeforeNavigate(ByVal sender As Object, ByVal e As EO.WebBrowser.BeforeNavigateEventArgs) Handles _view.BeforeNavigate
            RaiseEvent BeforeNavigate(Me, e)
        End Sub

        Private Sub _view_UrlChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _view.UrlChanged
            RaiseEvent AfterNavigate(Me, e)
        End Sub

        Private Sub _view_LoadCompleted(ByVal sender As Object, ByVal e As EventArgs) Handles _view.LoadCompleted
            RaiseEvent DocumentCompleted(Me, e)
        End Sub
    End Class
End Namespace
