' Stand-in for the web browser the designer opens an application's pages in (Internet Explorer, IExplore.exe, the
' browser Windows records for .htm files). "iexplore <url>" opens a window titled with the address that loads the page
' and holds its text as it came (or the error the load gave), until it is closed; nothing is rendered.
Public Class Browser
    Inherits Form

    Private ReadOnly _page As New TextBox With {.Dock = DockStyle.Fill, .Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both}

    Public Sub New(ByVal url As String)
        Text = url
        Controls.Add(_page)
        If url Is Nothing Then Return
        Try
            Using client As New Net.WebClient()
                _page.Text = client.DownloadString(url)
            End Using
        Catch ex As Net.WebException
            _page.Text = ex.Message
        End Try
    End Sub

    Public Shared Sub Main(ByVal args As String())
        Application.Run(New Browser(If(args.Length > 0, args(0), Nothing)))
    End Sub
End Class
