' Holds the designer's SharePoint database connections and one web-services connection, and
' persists them in one settings string. The constructor reads
' DesignerSettings.Current.SharePointServerAndDatabases, passes it through
' LicenseManager.DoDecrypt and parses it with ASPXParser. Each spdb element becomes an
' SPConnection in the list, and every spws element writes into the single shared
' SPWebServicesConnection. Save rebuilds the same markup from current state, passes it through
' DoCrypto and writes it back. The selection helpers tidy the Selected flags as they read them:
' the first flagged connection wins and later flags are cleared, or the last connection is flagged
' when none is. UpdateConnection depends on SelectConnection running before
' GetSelectedSPConnectionIndex.
Namespace Designer

    Friend Class SPConnectionsList

#Region "declaration"

        ''' <summary>
        ''' Attribute names read from and written to each spdb element; the constructor and Save
        ''' must use the same names.
        ''' </summary>
        Const _name As String = "name"
        Const _connectionString As String = "connectionString"
        Const _websName As String = "websName"
        Const _groupsName As String = "groupsName"
        Const _selected As String = "selected"
        Const _providerName As String = "providerName"
        Const _webAppName As String = "webAppName"

        ''' <summary>
        ''' Attribute names of the spws element; _tagDB and _tagWS are compared with tag names
        ''' lowered with the invariant culture.
        ''' </summary>
        Const _uName As String = "userName"
        Const _pass As String = "password"
        Const _domain As String = "domain"
        Const _urls As String = "urls"
        Const _defaultCred As String = "defaultCred"
        Const _webApp As String = "webApp"
        Const _tagDB As String = "spdb"
        Const _tagWS As String = "spws"

        ''' <summary>
        ''' Connections in the order they were read or added; Save writes them in this order, and
        ''' the index from GetSelectedSPConnectionIndex points into this list.
        ''' </summary>
        Private _SPConnectionsList As List(Of SPConnection)
        ''' <summary>
        ''' One object shared by all spws elements, so a later spws overwrites credentials and
        ''' webApp and appends more URLs to the same list.
        ''' </summary>
        Private _WebServices As SPWebServicesConnection

        Friend Property ConnectionsList() As List(Of SPConnection)
            Get
                Return _SPConnectionsList
            End Get
            Set(ByVal value As List(Of SPConnection))
                _SPConnectionsList = value
            End Set
        End Property

        Friend Property WebServices() As SPWebServicesConnection
            Get
                Return _WebServices
            End Get
            Set(ByVal value As SPWebServicesConnection)
                _WebServices = value
            End Set
        End Property

#End Region

        ''' <summary>
        ''' Both members are created before anything is read, so they are non-Nothing even when the
        ''' setting is blank or reading fails.
        ''' </summary>
        Friend Sub New()
            _WebServices = New SPWebServicesConnection()
            _SPConnectionsList = New List(Of SPConnection)()
            Dim stream As String
            Dim parsed As Boolean

            ' Any exception during decrypting, parsing or reading is swallowed, and connections
            ' already added before the failure stay in the list.
            Try
                stream = DesignerSettings.Current.SharePointServerAndDatabases
                ' A Nothing or whitespace-only setting means nothing is stored, and both members
                ' stay empty.
                If Not stream Is Nothing AndAlso stream.Trim() <> "" Then
                    stream = GalvaVik.Tools.LicenseManager.DoDecrypt(stream)
                    Dim aspxParser As Parser.ASPXParser = New Parser.ASPXParser()
                    aspxParser.Parse(stream)
                    Dim root As Parser.Document = aspxParser.GetRoot()
                    If Not root Is Nothing AndAlso Not root.ChildTags Is Nothing AndAlso root.ChildTags.Count > 0 Then
                        For Each tg As Parser.Tag In root.ChildTags
                            ' Only elements are read, and their names are matched
                            ' case-insensitively against spdb and spws.
                            If tg.TagType = Parser.TagType.Element Then
                                ' Save writes each value encoded, so a quote in it cannot end the attribute.
                                For Each a As Parser.Attribute In tg.Attributes
                                    ' Values are decoded in place on the parsed attributes, so
                                    ' each read of tg.Attributes below sees plain text, for
                                    ' example "&quot;" becomes a quote.
                                    a.Value = Net.WebUtility.HtmlDecode(a.Value)
                                Next
                                'SPDB
                                If Not tg.Name Is Nothing AndAlso tg.Name.Trim <> "" AndAlso tg.Name.ToLower(System.Globalization.CultureInfo.InvariantCulture) = _tagDB Then
                                    ' A connection is added for every spdb element even without
                                    ' attributes; a missing attribute leaves SPConnection's own
                                    ' default.
                                    Dim spconn As New SPConnection
                                    If Not tg.Attributes(_name) Is Nothing Then
                                        spconn.ConnStringName = tg.Attributes(_name).Value
                                    End If
                                    If Not tg.Attributes(_webAppName) Is Nothing Then
                                        spconn.WebAppName = tg.Attributes(_webAppName).Value
                                    End If
                                    If Not tg.Attributes(_connectionString) Is Nothing Then
                                        spconn.ConnectionString = tg.Attributes(_connectionString).Value
                                    End If
                                    ' websName, groupsName and providerName are copied only when
                                    ' non-blank, so a blank keeps the default, while name,
                                    ' webAppName and connectionString are copied even when empty.
                                    If Not tg.Attributes(_websName) Is Nothing AndAlso Not tg.Attributes(_websName).Value Is Nothing AndAlso tg.Attributes(_websName).Value.Trim <> "" Then
                                        spconn.WebsTableName = tg.Attributes(_websName).Value
                                    End If
                                    If Not tg.Attributes(_groupsName) Is Nothing AndAlso Not tg.Attributes(_groupsName).Value Is Nothing AndAlso tg.Attributes(_groupsName).Value.Trim <> "" Then
                                        spconn.GroupsTableName = tg.Attributes(_groupsName).Value
                                    End If
                                    If Not tg.Attributes(_providerName) Is Nothing AndAlso Not tg.Attributes(_providerName).Value Is Nothing AndAlso tg.Attributes(_providerName).Value.Trim <> "" Then
                                        spconn.Providername = tg.Attributes(_providerName).Value
                                    End If
                                    If Not tg.Attributes(_selected) Is Nothing AndAlso Not tg.Attributes(_selected).Value Is Nothing AndAlso tg.Attributes(_selected).Value.Trim <> "" Then
                                        Dim bSelected As Boolean = False
                                        ' Boolean.TryParse accepts "True" or "true" as Save writes
                                        ' them; something like "yes" fails to parse and gives
                                        ' False, while an absent attribute leaves the default.
                                        parsed = Boolean.TryParse(tg.Attributes(_selected).Value, bSelected)
                                        If parsed Then
                                            spconn.Selected = bSelected
                                        Else
                                            spconn.Selected = False
                                        End If
                                    End If
                                    _SPConnectionsList.Add(spconn)
                                ElseIf Not tg.Name Is Nothing AndAlso tg.Name.Trim <> "" AndAlso tg.Name.ToLower(System.Globalization.CultureInfo.InvariantCulture) = _tagWS Then
                                    'sp web services
                                    Dim bIsDefault As Boolean = False
                                    ' A blank userName, password or domain, which is what Save
                                    ' writes when DefaultCredentials is on, switches to the
                                    ' process's default network credentials and sets bIsDefault.
                                    If Not tg.Attributes(_uName) Is Nothing Then
                                        Dim un As String = tg.Attributes(_uName).Value
                                        If (Not un Is Nothing AndAlso un.Trim() = "") And Not bIsDefault Then
                                            _WebServices.Credentials = Net.CredentialCache.DefaultNetworkCredentials
                                            _WebServices.DefaultCredentials = True
                                            bIsDefault = True
                                        Else
                                            _WebServices.Credentials.UserName = un
                                        End If
                                    End If
                                    If Not tg.Attributes(_pass) Is Nothing Then
                                        Dim pas As String = tg.Attributes(_pass).Value
                                        If (Not pas Is Nothing AndAlso pas.Trim() = "") And Not bIsDefault Then
                                            _WebServices.Credentials = Net.CredentialCache.DefaultNetworkCredentials
                                            _WebServices.DefaultCredentials = True
                                            bIsDefault = True
                                        Else
                                            _WebServices.Credentials.Password = pas
                                        End If
                                    End If
                                    If Not tg.Attributes(_domain) Is Nothing Then
                                        Dim dom As String = tg.Attributes(_domain).Value
                                        If (Not dom Is Nothing AndAlso dom.Trim() = "") And Not bIsDefault Then
                                            _WebServices.Credentials = Net.CredentialCache.DefaultNetworkCredentials
                                            _WebServices.DefaultCredentials = True
                                            bIsDefault = True
                                        Else
                                            _WebServices.Credentials.Domain = dom
                                        End If
                                    End If
                                    If Not tg.Attributes(_urls) Is Nothing Then
                                        Dim urlsStr As String = tg.Attributes(_urls).Value
                                        If Not urlsStr Is Nothing AndAlso urlsStr.Trim() <> "" Then
                                            Dim delimiter As Char() = New Char(0) {";"c}
                                            ' Splits on ';' and drops empty entries, so "a;;b;"
                                            ' yields "a" and "b", which are appended to
                                            ' ListOfSitesUrl without clearing it.
                                            Dim urlsArray() As String = urlsStr.Split(delimiter, StringSplitOptions.RemoveEmptyEntries)
                                            If Not urlsArray Is Nothing AndAlso urlsArray.Length > 0 Then
                                                For Each st As String In urlsArray
                                                    _WebServices.ListOfSitesUrl.Add(st)
                                                Next
                                            End If
                                        End If
                                    End If
                                    ' webApp is only taken when non-blank, so a blank attribute
                                    ' keeps the earlier value.
                                    If Not tg.Attributes(_webApp) Is Nothing AndAlso Not tg.Attributes(_webApp).Value Is Nothing AndAlso tg.Attributes(_webApp).Value.Trim <> "" Then
                                        _WebServices.WebApp = tg.Attributes(_webApp).Value
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If
            Catch ex As Exception
                'do nothing
            End Try
        End Sub

        ''' <summary>
        ''' Rebuilds the whole setting from the current list and web-services object and replaces
        ''' the stored value; every free-text value is HTML-encoded, and the constructor decodes it
        ''' again.
        ''' </summary>
        Friend Sub Save()
            Dim ss As String = ""
            Dim sselected As String
            If Not _SPConnectionsList Is Nothing AndAlso _SPConnectionsList.Count > 0 Then
                For Each spconn As SPConnection In _SPConnectionsList
                    ' Written as Boolean.TrueString or FalseString ("True" or "False"), which
                    ' Boolean.TryParse in the constructor reads back.
                    sselected = Boolean.FalseString
                    If spconn.Selected Then
                        sselected = Boolean.TrueString
                    End If
                    ss = ss & "<spdb name=""" & Net.WebUtility.HtmlEncode(spconn.ConnStringName) & """" & " connectionString=""" & Net.WebUtility.HtmlEncode(spconn.ConnectionString) & """" & " providerName=""" & Net.WebUtility.HtmlEncode(spconn.Providername) & """" & " websName=""" & Net.WebUtility.HtmlEncode(spconn.WebsTableName) & """" &
                    " groupsName=""" & Net.WebUtility.HtmlEncode(spconn.GroupsTableName) & """" & " webAppName=""" & Net.WebUtility.HtmlEncode(spconn.WebAppName) & """" & " selected=""" & sselected & """" & " />"
                Next
            End If
            If Not _WebServices Is Nothing Then
                Dim sdefault As String = Boolean.FalseString
                Dim us As String = ""
                ' URLs are joined with ';' and the trailing one is cut off, for example "a" and
                ' "b" give "a;b;" and then "a;b", which the constructor splits back into the same
                ' list.
                If Not _WebServices.ListOfSitesUrl Is Nothing AndAlso _WebServices.ListOfSitesUrl.Count > 0 Then
                    For Each uri As String In _WebServices.ListOfSitesUrl
                        us = us & uri & ";"
                    Next
                    If us <> "" Then
                        us = us.Substring(0, us.Length - 1)
                    End If
                End If
                Dim un As String = ""
                ' With default credentials, userName, password and domain are written empty, and
                ' that empty userName is how the constructor recognises default credentials.
                If _WebServices.DefaultCredentials Then
                    ss = ss & "<spws" & " userName=""" & un & """" & " password=""" & un & """" & " domain=""" & un & """" & " webApp=""" & Net.WebUtility.HtmlEncode(_WebServices.WebApp) & """" & " urls=""" & Net.WebUtility.HtmlEncode(us) & """" & " />"
                Else
                    ss = ss & "<spws" & " userName=""" & Net.WebUtility.HtmlEncode(_WebServices.Credentials.UserName) & """" & " password=""" & Net.WebUtility.HtmlEncode(_WebServices.Credentials.Password) & """" & " domain=""" & Net.WebUtility.HtmlEncode(_WebServices.Credentials.Domain) & """" & " webApp=""" & Net.WebUtility.HtmlEncode(_WebServices.WebApp) & """" & " urls=""" & Net.WebUtility.HtmlEncode(us) & """" & " />"
                End If
            End If
            ' An empty result is stored as-is without DoCrypto; the constructor treats a blank
            ' setting as nothing stored.
            If ss <> "" Then
                ss = GalvaVik.Tools.LicenseManager.DoCrypto(ss)
            End If
            DesignerSettings.Current.SharePointServerAndDatabases = ss
        End Sub

        ''' <summary>
        ''' Collects the database connections whose DatabaseServer equals serverName, ignoring case
        ''' through ToLowerInvariant; returns Nothing, not an empty list, when the list is empty or
        ''' nothing matches.
        ''' </summary>
        Friend Function GetSPConnectionsByServerName(ByVal serverName As String) As List(Of BaseClasses.Configuration.DatabaseConnection)
            If Not _SPConnectionsList Is Nothing AndAlso _SPConnectionsList.Count > 0 Then
                Dim retList As New List(Of BaseClasses.Configuration.DatabaseConnection)
                Dim dbc As BaseClasses.Configuration.DatabaseConnection
                For Each spconn As SPConnection In _SPConnectionsList
                    dbc = spconn.GetDatabaseConnection()
                    If Not dbc Is Nothing AndAlso Not dbc.DatabaseServer Is Nothing AndAlso dbc.DatabaseServer.ToLowerInvariant() = serverName.ToLowerInvariant() Then
                        retList.Add(dbc)
                    End If
                Next
                If retList.Count > 0 Then
                    Return retList
                End If
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Walks the list and clears Selected on every connection after the first flagged one, so
        ''' flags F,T,T return the second and clear the third. With no flag, F,F sets and returns
        ''' the last. An empty list gives Nothing.
        ''' </summary>
        Friend Function GetSelectedSPConnection() As SPConnection
            If Not _SPConnectionsList Is Nothing AndAlso _SPConnectionsList.Count > 0 Then
                Dim selSpconn As SPConnection = Nothing
                Dim spconnTmp As SPConnection = Nothing
                For Each spconn As SPConnection In _SPConnectionsList
                    spconnTmp = spconn
                    ' This test comes before the Selected check, so the first flagged connection
                    ' is kept: selSpconn is still Nothing on its own pass.
                    If Not selSpconn Is Nothing Then
                        spconnTmp.Selected = False
                    End If
                    If spconnTmp.Selected Then
                        selSpconn = spconnTmp
                    End If
                Next
                If selSpconn Is Nothing Then
                    spconnTmp.Selected = True
                    Return spconnTmp
                Else
                    Return selSpconn
                End If
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Returns every connection whose WebAppName equals the selected one's, including the
        ''' selected one itself, and has the same flag side effects as GetSelectedSPConnection.
        ''' </summary>
        Friend Function GetSelectedSPConnections() As List(Of SPConnection)
            Dim ls As New List(Of SPConnection)
            Dim selConnection As SPConnection = GetSelectedSPConnection()
            For Each spconn As SPConnection In Me.ConnectionsList
                If spconn.WebAppName = selConnection.WebAppName Then
                    ls.Add(spconn)
                End If
            Next
            Return ls
        End Function

        ''' <summary>
        ''' Valid when there is at least one site URL and either default credentials or a non-empty
        ''' domain, user name and password; with VB's = operator, a Nothing string also equals "".
        ''' </summary>
        Friend Function ValidateSelecteWSConnection() As Boolean
            If _WebServices.ListOfSitesUrl Is Nothing OrElse _WebServices.ListOfSitesUrl.Count = 0 Then
                Return False
            End If
            If Not _WebServices.DefaultCredentials Then
                If _WebServices.Credentials.Domain = "" OrElse _WebServices.Credentials.UserName = "" OrElse _WebServices.Credentials.Password = "" Then
                    Return False
                End If
            End If
            Return True
        End Function

        ''' <summary>
        ''' Goes through GetSelectedSPConnection, so it may change flags. It requires non-blank
        ''' groups and webs table names and a database connection that has both a server and a
        ''' database name.
        ''' </summary>
        Friend Function ValidateSelectedConnection() As Boolean
            Dim spc As SPConnection = GetSelectedSPConnection()
            If spc Is Nothing Then
                Return False
            End If
            If spc.GroupsTableName Is Nothing OrElse spc.GroupsTableName.Trim() = "" OrElse spc.WebsTableName Is Nothing OrElse spc.WebsTableName.Trim() = "" Then
                Return False
            End If
            Dim dc As BaseClasses.Configuration.DatabaseConnection = spc.GetDatabaseConnection()
            If dc Is Nothing OrElse dc.DatabaseServer Is Nothing OrElse dc.DatabaseName Is Nothing Then
                Return False
            End If
            Return True
        End Function

        ''' <summary>
        ''' Follows the same rules as GetSelectedSPConnection but returns a position: the first
        ''' flagged index, with later flags cleared, or Count - 1 after flagging the last. A Nothing
        ''' or empty list returns 0.
        ''' </summary>
        Friend Function GetSelectedSPConnectionIndex() As Integer
            Dim selIndex As Integer = -1
            Dim ind As Object = 0
            If Not _SPConnectionsList Is Nothing AndAlso _SPConnectionsList.Count > 0 Then
                Dim spconnTmp As SPConnection = Nothing
                For Each spconn As SPConnection In _SPConnectionsList
                    spconnTmp = spconn
                    If selIndex >= 0 Then
                        spconnTmp.Selected = False
                    End If
                    If spconnTmp.Selected Then
                        selIndex = CInt(ind)
                    End If
                    ind += 1
                Next
                If selIndex < 0 Then
                    spconnTmp.Selected = True
                    Return _SPConnectionsList.Count - 1
                Else
                    Return selIndex
                End If
            Else
                Return 0 'default
            End If
        End Function

        ''' <summary>
        ''' Replaces the shared web-services object with the given one, with no checks, and always
        ''' returns True.
        ''' </summary>
        Friend Function UpdateConnection(ByVal spc As SPWebServicesConnection) As Boolean
            _WebServices = spc
            Return True
        End Function

        ''' <summary>
        ''' Returns True when an existing connection equal to spc was updated, and False when spc
        ''' was appended as a new entry.
        ''' </summary>
        Friend Function UpdateConnection(ByVal spc As SPConnection) As Boolean
            If _SPConnectionsList Is Nothing Then
                _SPConnectionsList = New List(Of SPConnection)
            End If
            ' Set first so that spc carries the flag when it is appended; if the list was not
            ' empty, SelectConnection has already cleared every other flag, leaving spc the only
            ' selected one.
            spc.Selected = True
            Dim ret As Boolean = SelectConnection(spc)
            If Not ret Then
                _SPConnectionsList.Add(spc)
                Return False
            End If
            ' SelectConnection flagged every match, so this index is the first match, and the
            ' later ones were unflagged; Update copies spc into that entry.
            Dim index As Integer = GetSelectedSPConnectionIndex()
            _SPConnectionsList(index).Update(spc)
            Return True
        End Function

        ''' <summary>
        ''' Flags every connection that EqualsTo spc and unflags all others; returns whether any
        ''' matched, and leaves flags untouched when the list is empty.
        ''' </summary>
        Friend Function SelectConnection(ByVal spc As SPConnection) As Boolean
            If _SPConnectionsList Is Nothing OrElse _SPConnectionsList.Count = 0 Then
                Return False
            End If
            Dim ret As Boolean = False
            For Each spconn As SPConnection In _SPConnectionsList
                If spconn.EqualsTo(spc) Then
                    spconn.Selected = True
                    ret = True
                Else
                    spconn.Selected = False
                End If
            Next
            Return ret
        End Function

        Friend Function SelectConnection(ByVal serverName As String, ByVal dbName As String) As Boolean
            If _SPConnectionsList Is Nothing OrElse _SPConnectionsList.Count = 0 Then
                Return False
            End If
            Dim ret As Boolean = False
            Dim dbc As BaseClasses.Configuration.DatabaseConnection
            For Each spconn As SPConnection In _SPConnectionsList
                dbc = spconn.GetDatabaseConnection()
                ' Server and database names are matched ignoring case; a connection without a
                ' database connection, server or database name is unflagged.
                If Not dbc Is Nothing AndAlso Not dbc.DatabaseServer Is Nothing AndAlso Not dbc.DatabaseName Is Nothing AndAlso dbc.DatabaseServer.ToLowerInvariant() = serverName.ToLowerInvariant() AndAlso dbc.DatabaseName.ToLowerInvariant() = dbName.ToLowerInvariant() Then
                    spconn.Selected = True
                    ret = True
                Else
                    spconn.Selected = False
                End If

            Next
            Return ret
        End Function

    End Class

End Namespace
