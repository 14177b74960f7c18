' A settings panel that collects SharePoint site URLs and credentials, then queries the SharePoint
' site-data web service for each site's groups. The URL list is edited through a dialog, with the
' shared UrlToEdit field carrying text in and out, and ValidateServer keeps every entry on one
' server. ValidateSettings builds credentials from the form, clears and refills the group table
' through AddGroupsForUrl, and gathers per-URL problems in errorMessage for one message box.
' InitializeWSGroups loads saved connections into the form, and UpdateSpConnections then
' SaveSpConnections write the form back.
Imports System.Windows.Forms
Imports System.Xml
Imports System.Net
Imports System.Globalization
Imports GalvaVik.Parser

Namespace Designer
Class SPWebServicesGroup
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Relative path appended to the server root by GetWebWebServiceUrlFromUrl.
    ''' </summary>
    Private Const _websWebService As String = "_vti_bin/webs.asmx"
    Private Const _userAndGroupsWebService As String = "_vti_bin/UserGroup.asmx"
    ''' <summary>
    ''' Relative path of the site-data service, appended to a site URL when building both endpoints
    ''' used by AddGroupsForUrl.
    ''' </summary>
    Private Const _siteDataWebService As String = "_vti_bin/sitedata.asmx"
    ''' <summary>
    ''' Set only by ValidateSettings, so AddGroupsForUrl uses the credentials chosen at the last
    ''' validation.
    ''' </summary>
    Private _credentials As NetworkCredential
    ''' <summary>
    ''' Shared buffer between this control and the AddEditUrl dialog: the URL to edit goes in before
    ''' ShowDialog, and the entered text is read back after OK, then reset to empty.
    ''' </summary>
    Friend Shared UrlToEdit As String = ""

    ''' <summary>
    ''' Exposes the live table, keyed by site id, with SiteGroupsInfo values, filled by the last
    ''' ValidateSettings call.
    ''' </summary>
    Public ReadOnly Property SiteGroupsTable() As Hashtable
        Get
            Return Me._siteGroupsTable
        End Get
    End Property

    ''' <summary>
    ''' Returns at once when the list already has entries, so repeated calls do not duplicate URLs.
    ''' The form is filled only when the connection's WebServices part reports Initialized.
    ''' </summary>
    Friend Sub InitializeWSGroups()
        Dim url As String
        If Me.cbxUrls.Items.Count > 0 Then
            Exit Sub
        End If
        If Me.spConnections Is Nothing OrElse Me.spConnections.WebServices Is Nothing OrElse Me.spConnections.WebServices.Initialized = False Then
            Me.spConnections = New SPConnectionsList
        End If

        If Not (Me.spConnections.WebServices Is Nothing OrElse Me.spConnections.WebServices.Initialized = False) Then
            For Each url In Me.spConnections.WebServices.ListOfSitesUrl
                Me.cbxUrls.Items.Add(url)
            Next
            If Me.spConnections.WebServices.DefaultCredentials Then
                Me.rbthDefaultAuth.Checked = True
            Else
                Me.rbtnAuthGroup.Checked = True
                Me.tbxDomain.Text = Me.spConnections.WebServices.Credentials.Domain
                Me.tbxUserName.Text = Me.spConnections.WebServices.Credentials.UserName
                Me.tbxPassword.Text = Me.spConnections.WebServices.Credentials.Password
            End If
            Me.tbxSPServer.Text = Me.spConnections.WebServices.WebApp
        End If
    End Sub

    ''' <summary>
    ''' Persists whatever UpdateSpConnections last handed to the connection list; does nothing
    ''' before InitializeWSGroups has created it.
    ''' </summary>
    Friend Sub SaveSpConnections()
        If Me.spConnections IsNot Nothing Then
            Me.spConnections.Save()
        End If
    End Sub

    ''' <summary>
    ''' Adds the groups of the site behind url to the table, keyed by site id, so several URLs that
    ''' resolve to the same site merge into one entry. maxItems caps that entry's group count, not
    ''' the total across URLs. Returns False only after logging a problem; hitting the cap still
    ''' returns True.
    ''' </summary>
    Private Function AddGroupsForUrl(ByVal url As String, ByVal maxItems As Integer, ByVal filter As String) As Boolean

        If url Is Nothing OrElse url.Trim = "" Then
            Return False
        End If
        If _credentials Is Nothing Then
            LogAnErrorForUrl(url, "Enter user name, password and domain.")
            Return False
        End If
        Try
            Dim itemCount As Integer = 0
            Dim webServicesUrl As String
            Dim siteId As String = ""
            Dim siteUrl As String = ""

            Dim sData As New SiteData.SiteData
            sData.Credentials = CType(_credentials, ICredentials)
            ' The first endpoint is derived from the URL's folder, because the site's real root is
            ' not yet known.
            webServicesUrl = GetSiteDataWebServicesUrlFromurl(url)
            If webServicesUrl = "" Then
                LogAnErrorForUrl(url, "Can not retrieve sites from this url. Try different url or use SharePoint database connection.")
                Return False
            End If
            'The following function does not require permissions on the site. 
            'It will return back both site id and site url for current and all subsites from it.
            sData.Url = webServicesUrl
            sData.GetSiteUrl(url, siteUrl, siteId)
            If siteUrl Is Nothing OrElse siteUrl = "" Then
                LogAnErrorForUrl(url, "Can not retrieve sites from this url. Try different url or use SharePoint database connection.")
                Return False
            End If
            ' Normalises the returned site URL so the service path can be appended after exactly
            ' one slash.
            siteUrl = siteUrl.Replace("\", "/")
            If siteUrl.EndsWith("/") Then
                siteUrl = siteUrl.Substring(0, siteUrl.Length() - 1)
            End If
            sData.Url = siteUrl + "/" + _siteDataWebService
            siteUrl = GetSiteNameFromUrl(siteUrl)

            Dim siteInfo As Global.SiteData._sSiteMetadata
            Dim siteDatasets() As Global.SiteData._sWebWithTime
            Dim groupXMLData As String
            Dim allGroupsInSite As String
            Dim allUsersInSite() As String

            'The following line requires READ permissions on the site.
            sData.GetSite(siteInfo, siteDatasets, groupXMLData, allGroupsInSite, allUsersInSite)
            If Not allGroupsInSite Is Nothing AndAlso allGroupsInSite.Trim() <> "" Then
                Dim sGroupList As List(Of String) = ParseGroups(allGroupsInSite, filter)
                If Not sGroupList Is Nothing AndAlso sGroupList.Count > 0 Then
                    ' Counting starts from the groups already stored. E.g. maxItems 5, 3 stored, 4
                    ' new names: two unseen names are added, then the check returns True at 5.
                    ' Names already present are skipped without counting.
                    If Me._siteGroupsTable.ContainsKey(siteId) Then
                        Dim s As SiteGroupsInfo = CType(Me._siteGroupsTable.Item(siteId), SiteGroupsInfo)
                        itemCount += s.Groups.Count
                        s.SiteUrl = siteUrl
                        For Each g As String In sGroupList
                            If itemCount >= maxItems Then
                                Return True
                            End If
                            If Not s.Groups.Contains(g) Then
                                s.Groups.Add(g)
                                itemCount += 1
                            End If
                        Next
                        Me._siteGroupsTable.Item(siteId) = s
                    Else
                        ' itemCount is still 0 here, so this returns before adding anything only
                        ' when maxItems is zero or negative.
                        If itemCount >= maxItems Then
                            Return True
                        End If
                        Dim nsg As New SiteGroupsInfo
                        nsg.SiteUrl = siteUrl
                        ' E.g. maxItems 5 and 7 parsed names: only the first 5 are copied. With 3
                        ' names, the parsed list itself becomes the entry's group list.
                        If itemCount + sGroupList.Count >= maxItems Then
                            For Each s As String In sGroupList
                                If itemCount >= maxItems Then
                                    Exit For
                                End If
                                nsg.Groups.Add(s)
                                itemCount += 1
                            Next
                        Else
                            nsg.Groups = sGroupList
                            itemCount += sGroupList.Count
                        End If
                        Me._siteGroupsTable.Add(siteId, nsg)
                    End If
                End If
            End If
        Catch ex As Exception
            LogAnErrorForUrl(url, ex.Message)
            Return False
        End Try

        Return True
    End Function
    ''' <summary>
    ''' Reads the group XML with the project's ASPX parser rather than XmlDocument. Only "group"
    ''' tags directly under a top-level open "groups" tag count, with tag names matched
    ''' case-insensitively. Each Name must pass RoleMatchesSearchCriteria with filter. Returns an
    ''' empty list, never Nothing, when nothing matches.
    ''' </summary>
    Private Function ParseGroups(ByVal groups As String, Optional ByVal filter As String = "") As List(Of String)
        Dim outList As New List(Of String)
        Dim groupParser As New ASPXParser
        groupParser.Parse(groups)
        Dim root As Document = groupParser.GetRoot()
        If Not root Is Nothing AndAlso Not root.ChildTags Is Nothing AndAlso root.ChildTags.Count > 0 Then
            For Each t As Tag In root.ChildTags
                If t.TagType = TagType.OPEN AndAlso t.Name IsNot Nothing AndAlso Not t.Name.Trim = "" AndAlso t.Name.ToLower(CultureInfo.InvariantCulture) = "groups" Then
                    For Each gt As Tag In t.ChildTags
                        If gt.Name IsNot Nothing AndAlso Not gt.Name.Trim = "" AndAlso gt.Name.ToLower(CultureInfo.InvariantCulture) = "group" AndAlso Not gt.Attributes("Name") Is Nothing AndAlso Not gt.Attributes("Name").Value Is Nothing AndAlso CommonUtils.RoleMatchesSearchCriteria(gt.Attributes("Name").Value, filter) Then
                            outList.Add(gt.Attributes("Name").Value)
                        End If
                    Next
                End If
            Next
        End If
        Return outList
    End Function

    ''' <summary>
    ''' Returns True when no problem was logged; otherwise shows every accumulated problem in one
    ''' box.
    ''' </summary>
    Friend Function ReportErrors() As Boolean
        If Me.errorMessage = "" Then
            Return True
        Else
            MessageBox.Show(errorMessage, "Invalid URLs", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End If

    End Function
    ''' <summary>
    ''' Appends rather than replaces, so one report can list failures for several URLs.
    ''' ValidateSettings resets the text at its start.
    ''' </summary>
    Private Sub LogAnErrorForUrl(ByVal url As String, ByVal errMsg As String)
        Me.errorMessage = Me.errorMessage & "URL: " & url & vbCrLf & "Problem: " & errMsg & vbCrLf
    End Sub

    ''' <summary>
    ''' Depth-first walk adding each distinct server-relative path from "Url" attributes, in
    ''' document order. Empty names, meaning the path could not be derived, are skipped.
    ''' </summary>
    Private Sub GetAllSitesFromNode(ByVal xNode As XmlNode, ByRef sites As List(Of String))
        If Not xNode.Attributes("Url") Is Nothing Then
            Dim url As String = xNode.Attributes("Url").Value
            Dim siteName As String = GetSiteNameFromUrl(url)
            If siteName <> "" AndAlso Not sites.Contains(siteName) Then
                sites.Add(siteName)
            End If
        End If
        If xNode.HasChildNodes Then
            For Each x As XmlNode In xNode.ChildNodes
                GetAllSitesFromNode(x, sites)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Same depth-first pattern as GetAllSitesFromNode, collecting distinct non-blank "Name"
    ''' attribute values.
    ''' </summary>
    Private Sub GetAllGroupsFromNode(ByVal node As XmlNode, ByRef gList As List(Of String))
        If node.Attributes("Name") IsNot Nothing Then
            Dim groupName As String = node.Attributes("Name").Value
            If Not groupName Is Nothing AndAlso groupName.Trim <> "" Then
                If Not gList.Contains(groupName) Then
                    gList.Add(groupName)
                End If

            End If
        End If
        If node.HasChildNodes Then
            For Each n As XmlNode In node.ChildNodes
                GetAllGroupsFromNode(n, gList)
            Next
        End If
    End Sub
    Private Function GetSiteDataWebServicesUrlFromurl(ByVal url As String) As String
        Try
            url = url.Replace("\", "/")
            If url Is Nothing OrElse url.Trim = "" Then
                Return ""
            End If
            Dim protocol As String = "http://"
            If url.IndexOf("https://", StringComparison.InvariantCultureIgnoreCase) >= 0 Then protocol = "https://"

            Dim posProtocol As Integer = url.IndexOf(protocol, StringComparison.InvariantCultureIgnoreCase)
            If posProtocol < 0 Then
                Return ""
            End If
            Dim pos As Integer = url.LastIndexOf("/")
            Dim wUrl As String
            If pos > (posProtocol + protocol.Length) Then
                wUrl = url.Substring(0, pos)
            Else
                wUrl = url
            End If
            If wUrl.EndsWith("/") = False Then
                wUrl = wUrl + "/"
            End If
            wUrl = wUrl + _siteDataWebService
            Return wUrl
        Catch ex As Exception
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Cuts the URL back to its scheme and host (see GetServerUrlFromUrl) and appends the webs
    ''' service path, returning "" when no server part can be found.
    ''' </summary>
    Private Function GetWebWebServiceUrlFromUrl(ByVal url As String) As String
        Try
            url.Replace("\", "/")
            If url Is Nothing OrElse url.Trim = "" Then
                Return ""
            End If
            Dim server As String = GetServerUrlFromUrl(url)
            If server = "" Then
                Return ""
            End If
            Dim wUrl As String = url.Substring(0, url.IndexOf(server, StringComparison.InvariantCultureIgnoreCase) + server.Length)

            If wUrl.EndsWith("/") = False Then
                wUrl = wUrl + "/"
            End If
            wUrl = wUrl + _websWebService
            Return wUrl
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Missing credential fields are all named in one message before anything is contacted. The
    ''' function-name variable records whether any URL failed, only to decide whether to show the
    ''' collected errors. The result depends only on whether at least one group was collected, so
    ''' partial failures can still return True.
    ''' </summary>
    Friend Function ValidateSettings(ByVal maxItems As Integer, ByVal filter As String) As Boolean
        Me.errorMessage = ""
        If Me.cbxUrls.Items.Count = 0 Then
            MessageBox.Show("Please select at least one SharePoint site.", "Invalid Configuration", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End If
        If Me.rbtnAuthGroup.Checked Then
            If Me.tbxUserName.Text = "" Then
                Me.errorMessage = "- User name" & vbCrLf
            End If
            If Me.tbxPassword.Text = "" Then
                Me.errorMessage = Me.errorMessage & "- Password" & vbCrLf
            End If
            If Me.tbxDomain.Text = "" Then
                Me.errorMessage = Me.errorMessage & "- Domain" & vbCrLf
            End If
            If Me.errorMessage <> "" Then
                MessageBox.Show(Me.errorMessage, "Invalid Credentials", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End If
        End If
        If Me.rbtnAuthGroup.Checked Then
            ' Explicit credentials come from the text boxes; otherwise the process's default
            ' network credentials are used.
            Me._credentials = New NetworkCredential(Me.tbxUserName.Text, Me.tbxPassword.Text, Me.tbxDomain.Text)
        Else
            Me._credentials = CredentialCache.DefaultNetworkCredentials()
        End If
        Me.errorMessage = ""

        ValidateSettings = True
        Me._siteGroupsTable.Clear()
        For Each url As String In Me.cbxUrls.Items
            If AddGroupsForUrl(url, maxItems, filter) = False Then
                ValidateSettings = False
            End If
        Next
        If ValidateSettings = False Then
            ReportErrors()
        End If
        If Me._siteGroupsTable.Count > 0 Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Snapshots the current form into a new connection, with URLs de-duplicated in list order.
    ''' spConnections must already exist, i.e. InitializeWSGroups has run. The credential text boxes
    ''' are stored only when explicit authentication is chosen.
    ''' </summary>
    Friend Sub UpdateSpConnections()
        Dim newConnection As New SPWebServicesConnection
        If Me.rbthDefaultAuth.Checked Then
            newConnection.DefaultCredentials = True
        Else
            newConnection.DefaultCredentials = False
            Dim c As System.Net.NetworkCredential = New System.Net.NetworkCredential
            c.Password = Me.tbxPassword.Text
            c.Domain = Me.tbxDomain.Text
            c.UserName = Me.tbxUserName.Text
            newConnection.Credentials = c
        End If
        newConnection.WebApp = Me.tbxSPServer.Text
        For Each s As String In Me.cbxUrls.Items
            If Not newConnection.ListOfSitesUrl.Contains(s) Then
                newConnection.ListOfSitesUrl.Add(s)
            End If
        Next
        spConnections.UpdateConnection(newConnection)
    End Sub

    Private Function GetServerUrlFromUrl(ByVal url As String) As String
        Try
            url = url.Replace("\", "/")
            If url Is Nothing OrElse url.Trim = "" Then
                Return ""
            End If
            Dim protocol As String = "http://"
            If url.IndexOf("https://", StringComparison.InvariantCultureIgnoreCase) >= 0 Then protocol = "https://"
            Dim posProtocol As Integer = url.IndexOf(protocol, StringComparison.InvariantCultureIgnoreCase)
            If posProtocol < 0 Then
                Return ""
            End If
            Dim pos As Integer = url.IndexOf("/", url.IndexOf(protocol, StringComparison.InvariantCultureIgnoreCase) + protocol.Length)
            If pos < 0 Then
                pos = url.Length
            End If
            Dim server As String = url.Substring(0, pos)
            Return server
        Catch ex As Exception
            Return ""
        End Try
    End Function
    Private Function GetSiteNameFromUrl(ByVal url As String) As String
        Try
            url = url.Replace("\", "/")
            If url Is Nothing OrElse url.Trim = "" Then
                Return ""
            End If
            Dim server As String = GetServerUrlFromUrl(url)
            If server = "" Then
                Return ""
            End If
            Dim posServer As Integer = url.IndexOf(server, StringComparison.InvariantCultureIgnoreCase)
            If posServer < 0 Then
                Return ""
            End If
            Dim siteName As String = url.Substring(url.IndexOf(server, StringComparison.InvariantCultureIgnoreCase) + server.Length)
            If siteName.StartsWith("/") = False Then
                siteName = "/" + siteName
            End If
            Return siteName
        Catch ex As Exception
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Keeps every listed URL tied to one configured server. An empty server box is filled from the
    ''' URL, or enabled for manual entry when none can be derived. A different server triggers a
    ''' Yes/No prompt before replacing it. It always returns True, so the URL is added either way.
    ''' </summary>
    Private Function ValidateServer(ByVal url As String) As Boolean
        Dim server As String = GetServerUrlFromUrl(url)
        If Me.tbxSPServer.Text = "" Then
            If server = "" Then
                Me.tbxSPServer.Enabled = True
            Else
                Me.tbxSPServer.Text = server
            End If
            Return True
        End If
        If Not server = Me.tbxSPServer.Text Then
            Me.tbxSPServer.Enabled = True
            Dim dr As DialogResult = MessageBox.Show("Security may be configured for only one SharePoint server and web application at a time." & vbCrLf & "Do you wish to change the configured SharePoint server from  " & Me.tbxSPServer.Text & " to " & server & " ?", "New Server URLs", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            If dr = DialogResult.Yes Then
                Me.tbxSPServer.Text = server
            End If
        End If
        Return True
    End Function


    Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        ' Cleared first so the dialog opens blank in add mode.
        SPWebServicesGroup.UrlToEdit = ""
        Dim ae As New AddEditUrl
        Dim dr As DialogResult = ae.ShowDialog()
        If dr = Windows.Forms.DialogResult.OK Then
            ' One dialog entry may hold several URLs, one per line. Each is checked against the
            ' configured server and added trimmed.
            Dim urls As String() = Me.ParseUrlsToEdit(SPWebServicesGroup.UrlToEdit)
            If Not urls Is Nothing AndAlso urls.Length > 0 Then
                For Each url As String In urls
                    If ValidateServer(url) Then
                        Me.cbxUrls.Items.Add(url.Trim)
                    End If
                Next
            End If
            SPWebServicesGroup.UrlToEdit = ""
        End If
    End Sub

    ''' <summary>
    ''' With vbCr listed before vbCrLf, a CR LF pair splits into two breaks with an empty piece
    ''' between. RemoveEmptyEntries discards it, along with blank lines.
    ''' </summary>
    Private Function ParseUrlsToEdit(ByVal url As String) As String()
        Dim separators As String() = {vbCr, vbLf, vbCrLf}
        Return url.Split(separators, StringSplitOptions.RemoveEmptyEntries)
    End Function
    ''' <summary>
    ''' Edits only the first selected URL. Its index is captured before the dialog so the edited
    ''' text replaces the same position. Cancel simply clears the shared buffer.
    ''' </summary>
    Private Sub btnEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEdit.Click
        Dim ae As AddEditUrl
        If Me.cbxUrls.Items.Count = 0 Then
            Dim m As String = "Add URL to edit."
            MessageBox.Show(m, "Invalid Selection", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        If Me.cbxUrls.SelectedItems.Count = 0 Then
            Dim m As String = "Select URL to edit."
            MessageBox.Show(m, "Invalid Selection", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        Dim index As Integer = Me.cbxUrls.SelectedIndices(0)
        SPWebServicesGroup.UrlToEdit = CType(Me.cbxUrls.SelectedItems(0), String)
        ae = New AddEditUrl
        Dim dr As DialogResult = ae.ShowDialog()
        If dr = Windows.Forms.DialogResult.OK Then
            If Not SPWebServicesGroup.UrlToEdit Is Nothing AndAlso Me.ValidateServer(SPWebServicesGroup.UrlToEdit) Then
                Me.cbxUrls.Items.Item(index) = SPWebServicesGroup.UrlToEdit
            End If
            SPWebServicesGroup.UrlToEdit = ""
        ElseIf dr = Windows.Forms.DialogResult.Cancel Then
            SPWebServicesGroup.UrlToEdit = ""
        End If
    End Sub
    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        If Me.cbxUrls.Items.Count = 0 Then
            Dim m As String = "Nothing to Delete."
            MessageBox.Show(m, "Invalid Selection", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        If Me.cbxUrls.SelectedItems.Count = 0 Then
            Dim m As String = "Select URL to delete."
            MessageBox.Show(m, "Invalid Selection", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        ' SelectedIndices is ascending and shrinks as items go, so removal runs from the highest
        ' selected index down. Lower indices still point at the same items. The loop count is
        ' fixed from the original selection size.
        Dim indexes As ListBox.SelectedIndexCollection = Me.cbxUrls.SelectedIndices
        Dim current As Integer = indexes.Count() - 1
        For counter As Integer = 0 To indexes.Count - 1
            Me.cbxUrls.Items.RemoveAt(indexes.Item(current))
            current -= 1
        Next
    End Sub

    ''' <summary>
    ''' Shared by ValidateSettings, LogAnErrorForUrl and ReportErrors. An empty string means no
    ''' problem recorded.
    ''' </summary>
    Dim errorMessage As String = "" 'added to capture error messages thrown when one fo the account fields are empty.
    ''' <summary>
    ''' Created by InitializeWSGroups; UpdateSpConnections and SaveSpConnections depend on it.
    ''' </summary>
    Private spConnections As SPConnectionsList
    ''' <summary>
    ''' Key is the site id returned by GetSiteUrl; value is a SiteGroupsInfo holding the site path
    ''' and its group names.
    ''' </summary>
    Private _siteGroupsTable As Hashtable

    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call.
        Me._siteGroupsTable = New Hashtable
        ' Starts in explicit-credential mode, so the user name, password and domain boxes are
        ' enabled.
        Me.rbtnAuthGroup.Checked = True
        Me.rbthDefaultAuth.Checked = False
    End Sub

    ''' <summary>
    ''' The two auth radio buttons are unchecked by hand, so exclusivity does not rely on their
    ''' container.
    ''' </summary>
    Private Sub rbthDefaultAuth_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbthDefaultAuth.CheckedChanged
        If Me.rbthDefaultAuth.Checked Then
            Me.rbtnAuthGroup.Checked = False
        End If
    End Sub


    ''' <summary>
    ''' Credential text boxes are editable only in explicit-credential mode. Their text is kept when
    ''' disabled, and UpdateSpConnections ignores it then.
    ''' </summary>
    Private Sub rbtnAuthGroup_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtnAuthGroup.CheckedChanged
        If Me.rbtnAuthGroup.Checked Then
            Me.rbthDefaultAuth.Checked = False
            Me.tbxDomain.Enabled = True
            Me.tbxPassword.Enabled = True
            Me.tbxUserName.Enabled = True
        Else
            Me.tbxUserName.Enabled = False
            Me.tbxPassword.Enabled = False
            Me.tbxDomain.Enabled = False
        End If
    End Sub
End Class
End Namespace
