' Hosts an ActiveX web browser control in a form that shows the page given through InitialUrl. The
' constructor shows a wait cursor and places a docked browser in pnlBrowser. Once the control's
' handle exists, the form loads a nopage.html page. The first activation of the form then
' navigates to InitialUrl, so InitialUrl must be set before the form is shown. A navigation error
' shows a message, cancels the navigation and sets DialogResult to Cancel, while DocumentComplete
' restores the default cursors.
Imports AxSHDocVw
Imports System.Resources
Imports GalvaVik.DesignerUI
Imports Microsoft.Win32
Imports GalvaVik.Designer

Namespace DesignerUI.Dialogs
Friend Class WebBrowserDialog
    Inherits Form

    Private webBrowser As AxSHDocVw.AxWebBrowser
    Private _initialUrl As String

    Friend Property InitialUrl() As String
        Get
            Return _initialUrl
        End Get
        Set(ByVal Value As String)
            _initialUrl = Value
        End Set
    End Property


    Friend Sub New()
        MyBase.New()
        Me.Cursor = Cursors.WaitCursor
        InitializeComponent()
        InitializeBrowser()
    End Sub

    Private Sub InitializeBrowser()
        Dim resources As ResourceManager = New ResourceManager(Me.GetType)

        webBrowser = New AxSHDocVw.AxWebBrowser
        webBrowser.Enabled = True

        webBrowser.Size = New Size(150, 150)

        webBrowser.Dock = DockStyle.Fill

        pnlBrowser.Controls.Add(webBrowser)

        AddHandler webBrowser.HandleCreated, AddressOf webBrowser_Created
        AddHandler webBrowser.NavigateError, AddressOf webBrowser_NavigateError
        AddHandler webBrowser.DocumentComplete, AddressOf webBrowser_DocumentComplete
    End Sub

    Private Sub webBrowser_Created(ByVal sender As Object, ByVal evArgs As EventArgs)
        webBrowser.AllowDrop = False
        webBrowser.RegisterAsDropTarget = False

        Dim nopageUrl As String = SharedUtils.GetCombinedPath("Main", "bin", "nopage.html")
        webBrowser.Navigate(nopageUrl)
        ' The handler is unhooked after its first run, so a recreated handle does not reload the
        ' placeholder page.
        RemoveHandler webBrowser.HandleCreated, AddressOf webBrowser_Created


        Me.Cursor = Cursors.Default
    End Sub

    Private Sub webBrowser_NavigateError(ByVal sender As Object, ByVal e As AxSHDocVw.DWebBrowserEvents2_NavigateErrorEvent)
        Dim nErrorCode As Integer = CInt(e.statusCode)
        Dim strError As String = WebBrowserError.ErrorCodeToString(nErrorCode)
        Dim strURL As String = CStr(e.uRL)
        ' Drops the query string from the URL shown to the user. The test IndexOf > 0 leaves a URL
        ' whose first character is '?' unchanged.
        If strURL.IndexOf("?") > 0 Then
            strURL = strURL.Substring(0, strURL.IndexOf("?"))
        End If

        MessageBox.Show("Unable to access " & strURL & ". " & strError & " Please check your Internet connection.", "Unable to Access Web Page", MessageBoxButtons.OK, MessageBoxIcon.Information)

        e.cancel = True
        Me.DialogResult = DialogResult.Cancel
    End Sub

    Private Sub webBrowser_DocumentComplete(ByVal sender As Object, ByVal e As AxSHDocVw.DWebBrowserEvents2_DocumentCompleteEvent)
        webBrowser.Cursor = Cursors.Default
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' This flag makes InitialUrl load only on the first activation, not every time the form
    ''' regains focus.
    ''' </summary>
    Private _initialUrlNavigated As Boolean = False
    Private Sub WebBrowserDialog_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        If Not _initialUrlNavigated Then
            webBrowser.Cursor = Cursors.WaitCursor
            webBrowser.Navigate(_initialUrl)
            _initialUrlNavigated = True
        End If
    End Sub
End Class
End Namespace
