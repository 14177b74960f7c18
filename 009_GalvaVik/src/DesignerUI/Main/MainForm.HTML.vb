Imports System.Configuration
Imports System.Xml
Imports System.Web
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Net
Imports GalvaVik.Designer
Imports GalvaVik.Designer.CodeGenerator
Imports GalvaVik.DesignerUI
Imports BaseClasses.Utils

Namespace DesignerUI.Main

#Region " MainForm "

    Partial Friend Class MainForm
        Inherits System.Windows.Forms.Form

#Region " Data Members "

#End Region

#Region " Proxy Reading Functions "

        ''' <summary>
        ''' Returns the "UserNameForProxyServer" entry under appSettings in Designer.config. It
        ''' returns an empty string when the file, the section or the entry is missing, when the
        ''' value is empty, or when reading fails. The file is read and parsed again on every call.
        ''' </summary>
        Private Shared Function GetUserName() As String
            Dim userNameForProxyServer As String = ""

            Dim configpath As String = ""
            configpath = SharedUtils.GetDesignerPath("", "Designer.config")

            If Not File.Exists(configpath) Then
                Return userNameForProxyServer
            End If

            Try
                Dim userNameForProxyServerKey As String = ""
                userNameForProxyServerKey = "UserNameForProxyServer"

                Dim appSetName = "add"
                Dim keyName = "key"
                Dim valueName = "value"

                Dim mystr As String
                mystr = CacheUtils.GetFile(configpath)

                Dim xmlDoc As New XmlDocument
                xmlDoc.LoadXml(mystr)

                Dim appNode As XmlNode

                appNode = GetAppSettingsNode(xmlDoc)

                If IsNothing(appNode) Then
                    Return userNameForProxyServer
                End If

                Dim lists As XmlNodeList = appNode.ChildNodes
                Dim foundNode As XmlNode = Nothing
                Dim i As XmlNode
                For Each i In lists

                    Dim att As XmlAttribute
                    If i.Attributes Is Nothing Then Continue For
                    For Each att In i.Attributes
                        ' Attribute names and keys compare case-insensitively. The loop does not
                        ' stop at a match, so when the key appears more than once the last entry
                        ' wins.
                        If (StringUtils.InvariantUCase(att.Name).Equals(StringUtils.InvariantUCase(keyName)) AndAlso StringUtils.InvariantUCase(att.InnerText).Equals(StringUtils.InvariantUCase(userNameForProxyServerKey))) Then
                            foundNode = i
                        End If
                    Next
                Next

                If Not IsNothing(foundNode) Then
                    Dim att As XmlAttribute
                    For Each att In foundNode.Attributes
                        ' An empty value attribute is skipped, so the result keeps its default
                        ' instead of being set from it.
                        If StringUtils.InvariantUCase(att.Name).Equals(StringUtils.InvariantUCase(valueName)) AndAlso Not StringUtils.InvariantUCase(att.InnerText).Equals(StringUtils.InvariantUCase("")) Then

                            userNameForProxyServer = att.InnerText

                        End If

                    Next
                End If
            Catch ex As Exception
                ' Any exception, including malformed XML, gives the same empty string as a missing
                ' entry.
                userNameForProxyServer = ""
            End Try

            Return userNameForProxyServer
        End Function

        ''' <summary>
        ''' Same lookup as GetUserName, for "PasswordForProxyServer". Missing, empty or unreadable
        ''' values all give an empty string.
        ''' </summary>
        Private Shared Function GetPassWord() As String
            Dim passwordForProxyServer As String = ""

            Dim configpath As String = ""
            configpath = SharedUtils.GetDesignerPath("", "Designer.config")

            If Not File.Exists(configpath) Then
                Return passwordForProxyServer
            End If

            Try
                Dim passwordForProxyServerKey As String = ""
                passwordForProxyServerKey = "PasswordForProxyServer"

                Dim appSetName = "add"
                Dim keyName = "key"
                Dim valueName = "value"

                Dim mystr As String
                mystr = CacheUtils.GetFile(configpath)

                Dim xmlDoc As New XmlDocument
                xmlDoc.LoadXml(mystr)

                Dim appNode As XmlNode

                appNode = GetAppSettingsNode(xmlDoc)

                If IsNothing(appNode) Then
                    Return passwordForProxyServer
                End If

                Dim lists As XmlNodeList = appNode.ChildNodes
                Dim foundNode As XmlNode = Nothing
                Dim i As XmlNode
                For Each i In lists

                    Dim att As XmlAttribute
                    If i.Attributes Is Nothing Then Continue For
                    For Each att In i.Attributes
                        If (StringUtils.InvariantUCase(att.Name).Equals(StringUtils.InvariantUCase(keyName)) AndAlso StringUtils.InvariantUCase(att.InnerText).Equals(StringUtils.InvariantUCase(passwordForProxyServerKey))) Then
                            foundNode = i
                        End If
                    Next
                Next

                If Not IsNothing(foundNode) Then
                    Dim att As XmlAttribute
                    For Each att In foundNode.Attributes
                        If StringUtils.InvariantUCase(att.Name).Equals(StringUtils.InvariantUCase(valueName)) AndAlso Not StringUtils.InvariantUCase(att.InnerText).Equals(StringUtils.InvariantUCase("")) Then

                            passwordForProxyServer = att.InnerText

                        End If

                    Next
                End If
            Catch ex As Exception
                passwordForProxyServer = ""
            End Try

            Return passwordForProxyServer
        End Function

        ''' <summary>
        ''' The function reads the proxy domain from the configuration file. If the key is not
        ''' found, it returns an empty string. The file name is a fixed value and cannot be changed.
        ''' </summary>
        Private Shared Function GetDomain() As String
            ' The last matching entry wins, and an empty value or any read error gives an empty
            ' string.
            Dim domainForProxyServer As String = ""

            Dim configpath As String = ""
            configpath = SharedUtils.GetDesignerPath("", "Designer.config")

            If Not File.Exists(configpath) Then
                Return domainForProxyServer
            End If

            Try
                Dim domainForProxyServerKey As String = ""
                domainForProxyServerKey = "DomainForProxyServer"

                Dim appSetName = "add"
                Dim keyName = "key"
                Dim valueName = "value"

                Dim mystr As String
                mystr = CacheUtils.GetFile(configpath)

                Dim xmlDoc As New XmlDocument
                xmlDoc.LoadXml(mystr)

                Dim appNode As XmlNode

                appNode = GetAppSettingsNode(xmlDoc)

                If IsNothing(appNode) Then
                    Return domainForProxyServer
                End If

                Dim lists As XmlNodeList = appNode.ChildNodes
                Dim foundNode As XmlNode = Nothing
                Dim i As XmlNode
                For Each i In lists

                    Dim att As XmlAttribute
                    If i.Attributes Is Nothing Then Continue For
                    For Each att In i.Attributes
                        If (StringUtils.InvariantUCase(att.Name).Equals(StringUtils.InvariantUCase(keyName)) AndAlso StringUtils.InvariantUCase(att.InnerText).Equals(StringUtils.InvariantUCase(domainForProxyServerKey))) Then
                            foundNode = i
                        End If
                    Next
                Next

                If Not IsNothing(foundNode) Then
                    Dim att As XmlAttribute
                    For Each att In foundNode.Attributes
                        If StringUtils.InvariantUCase(att.Name).Equals(StringUtils.InvariantUCase(valueName)) AndAlso Not StringUtils.InvariantUCase(att.InnerText).Equals(StringUtils.InvariantUCase("")) Then

                            domainForProxyServer = att.InnerText

                        End If

                    Next
                End If
            Catch ex As Exception
                domainForProxyServer = ""
            End Try

            Return domainForProxyServer
        End Function

        ''' <summary>
        ''' Returns the "RequestTimeOut" entry as an Integer. It returns 10000000 when the file, the
        ''' section or the entry is missing, or when the value is empty. The value is passed
        ''' unchanged to NetUtils.TestUrl and ExecuteUrl.
        ''' </summary>
        Friend Shared Function GetRequestTimeOut() As Integer
            Dim requestTimeOut As Int32 = 10000000

            'Building the absolute path 
            Dim configpath As String = ""
            configpath = SharedUtils.GetDesignerPath("", "Designer.config")

            If Not File.Exists(configpath) Then
                Return requestTimeOut
            End If

            Try
                'initialisations
                Dim requestTimeOutKey As String = ""
                requestTimeOutKey = "RequestTimeOut"

                Dim appSetName = "add"
                Dim keyName = "key"
                Dim valueName = "value"

                'Get a resource here
                Dim mystr As String
                mystr = CacheUtils.GetFile(configpath)

                'Now populate xmlDoc with the xml string resource here
                Dim xmlDoc As New XmlDocument
                xmlDoc.LoadXml(mystr)

                'The following function gets the "appsettings" node from the file
                Dim appNode As XmlNode

                appNode = GetAppSettingsNode(xmlDoc)

                If IsNothing(appNode) Then
                    Return requestTimeOut
                End If

                'Start populating the key/value pairs beneath the parent node
                Dim lists As XmlNodeList = appNode.ChildNodes
                Dim foundNode As XmlNode = Nothing
                Dim i As XmlNode
                For Each i In lists

                    Dim att As XmlAttribute
                    If i.Attributes Is Nothing Then Continue For
                    For Each att In i.Attributes
                        If (StringUtils.InvariantUCase(att.Name).Equals(StringUtils.InvariantUCase(keyName)) AndAlso StringUtils.InvariantUCase(att.InnerText).Equals(StringUtils.InvariantUCase(requestTimeOutKey))) Then
                            foundNode = i
                        End If
                    Next
                Next

                If Not IsNothing(foundNode) Then
                    Dim att As XmlAttribute
                    For Each att In foundNode.Attributes
                        If StringUtils.InvariantUCase(att.Name).Equals(StringUtils.InvariantUCase(valueName)) AndAlso Not StringUtils.InvariantUCase(att.InnerText).Equals(StringUtils.InvariantUCase("")) Then
                            ' CInt throws on non-numeric text or on a number outside the Int32
                            ' range, and the Catch below turns that into the default. Decimal text
                            ' is rounded half to even, so "2500.5" becomes 2500.
                            requestTimeOut = CInt(att.InnerText)
                            Return requestTimeOut
                        End If
                    Next
                End If
            Catch ex As Exception
                requestTimeOut = 10000000
            End Try

            Return requestTimeOut
        End Function

        ' Once user changes the credential from Yes to No and vice versa, you have to run the designer again.
        Friend Shared Property UseDefaultCredentialsForProxy() As Boolean
            Get
                Return _useDefaultCredentialsForProxy
            End Get
            Set(ByVal value As Boolean)
                _useDefaultCredentialsForProxy = value
            End Set
        End Property

        ''' <summary>
        ''' Set to True after the first successful probe through the system proxy. From then on
        ''' FindOutIfDefaultCredentialNeeded reuses the recorded choice instead of probing twice.
        ''' Both flags are Shared, so the choice lasts for the whole process.
        ''' </summary>
        Friend Shared Property IsCredentialCheckFlagInitialized() As Boolean
            Get
                Return _isCredentialCheckFlagInitialized
            End Get
            Set(ByVal value As Boolean)
                _isCredentialCheckFlagInitialized = value
            End Set
        End Property

        ''' <summary>
        ''' Probes URL through webProxyObj and records in UseDefaultCredentialsForProxy whether the
        ''' credentials already set on the proxy are needed. The proxy object is changed in place:
        ''' its Credentials are cleared whenever the no-credentials path is taken.
        ''' </summary>
        Private Shared Sub FindOutIfDefaultCredentialNeeded(ByRef isOnline As Boolean, ByVal URL As String, ByVal redirect As Boolean, ByVal requestTimeOut As Integer, ByVal userAgent As String, ByRef webProxyObj As WebProxy)
            If (IsCredentialCheckFlagInitialized AndAlso UseDefaultCredentialsForProxy) Then
                isOnline = NetUtils.TestUrl(URL, redirect, requestTimeOut, userAgent, webProxyObj)
            ElseIf Not IsCredentialCheckFlagInitialized Then
                ' First call: try with the current credentials, and if that fails, clear them and
                ' retry once.
                isOnline = NetUtils.TestUrl(URL, redirect, requestTimeOut, userAgent, webProxyObj)
                If Not isOnline Then
                    webProxyObj.Credentials = Nothing
                    isOnline = NetUtils.TestUrl(URL, redirect, requestTimeOut, userAgent, webProxyObj)
                    ' The choice is recorded only when a probe succeeds. After an offline start,
                    ' the next check probes again with the credentials first.
                    UseDefaultCredentialsForProxy = False
                Else
                    UseDefaultCredentialsForProxy = True
                End If
                IsCredentialCheckFlagInitialized = isOnline
            Else
                ' Cleared again on each call because CheckForInternetAvailability assigns
                ' DefaultCredentials to the system proxy on every run.
                webProxyObj.Credentials = Nothing
                isOnline = NetUtils.TestUrl(URL, redirect, requestTimeOut, userAgent, webProxyObj)
            End If
        End Sub

        ''' <summary>
        ''' The function enables or disables document generation on the Designer. The default is false on all platforms
        ''' </summary>
        Friend Shared Function enableDocumentGeneration() As Boolean
            ' Only a value equal to "TRUE", ignoring case, enables generation. Any other non-empty
            ' value disables it, and an empty value, a missing entry or a read error keeps False.
            Dim isEnabled As Boolean = False

            'Building the absolute path 
            Dim configpath As String = ""
            configpath = SharedUtils.GetDesignerPath("", "Designer.config")

            'Check if document generation needs to be overridden in Designer.config 
            If Not File.Exists(configpath) Then
                Return isEnabled
            End If

            Try
                'initialisations
                Dim isEnabledKey As String = ""
                isEnabledKey = "EnableDocumentGeneration"

                Dim appSetName = "add"
                Dim keyName = "key"
                Dim valueName = "value"

                'Get a resource here
                Dim mystr As String
                mystr = CacheUtils.GetFile(configpath)

                'Now populate xmlDoc with the xml string resource here
                Dim xmlDoc As New XmlDocument
                xmlDoc.LoadXml(mystr)

                'The following function gets the "appsettings" node from the file
                Dim appNode As XmlNode

                appNode = GetAppSettingsNode(xmlDoc)

                If IsNothing(appNode) Then
                    Return isEnabled
                End If

                'Start populating the key/value pairs beneath the parent node
                Dim lists As XmlNodeList = appNode.ChildNodes
                Dim foundNode As XmlNode = Nothing
                Dim i As XmlNode
                For Each i In lists

                    Dim att As XmlAttribute
                    If i.Attributes Is Nothing Then Continue For
                    For Each att In i.Attributes
                        If (StringUtils.InvariantUCase(att.Name).Equals(StringUtils.InvariantUCase(keyName)) AndAlso StringUtils.InvariantUCase(att.InnerText).Equals(StringUtils.InvariantUCase(isEnabledKey))) Then
                            foundNode = i
                        End If
                    Next
                Next

                If Not IsNothing(foundNode) Then
                    Dim att As XmlAttribute
                    For Each att In foundNode.Attributes
                        If StringUtils.InvariantUCase(att.Name).Equals(StringUtils.InvariantUCase(valueName)) AndAlso Not StringUtils.InvariantUCase(att.InnerText).Equals(StringUtils.InvariantUCase("")) Then
                            If StringUtils.InvariantUCase(att.InnerText).Equals(StringUtils.InvariantUCase("TRUE")) Then
                                isEnabled = True
                            Else
                                isEnabled = False
                            End If
                        End If
                    Next
                End If
            Catch ex As Exception
                isEnabled = False
            End Try

            Return isEnabled
        End Function

        Private Shared Function useCustomProxyCredentials() As Boolean
            ' Same rule as enableDocumentGeneration, for "UseCustomProxySettings": only "TRUE",
            ' ignoring case, returns True.
            Dim useCustomProxyCredential As Boolean = False

            'Building the absolute path 
            Dim configpath As String = ""
            configpath = SharedUtils.GetDesignerPath("", "Designer.config")

            'Check if custom proxy settings are specified in Designer.config 
            If Not File.Exists(configpath) Then
                Return useCustomProxyCredential
            End If

            Try
                'initialisations
                Dim useCustomProxyCredentialsKey As String = ""
                useCustomProxyCredentialsKey = "UseCustomProxySettings"

                Dim appSetName = "add"
                Dim keyName = "key"
                Dim valueName = "value"

                'Get a resource here
                Dim mystr As String
                mystr = CacheUtils.GetFile(configpath)

                'Now populate xmlDoc with the xml string resource here
                Dim xmlDoc As New XmlDocument
                xmlDoc.LoadXml(mystr)

                'The following function gets the "appsettings" node from the file
                Dim appNode As XmlNode

                appNode = GetAppSettingsNode(xmlDoc)

                If IsNothing(appNode) Then
                    Return useCustomProxyCredential
                End If

                'Start populating the key/value pairs beneath the parent node
                Dim lists As XmlNodeList = appNode.ChildNodes
                Dim foundNode As XmlNode = Nothing
                Dim i As XmlNode
                For Each i In lists

                    Dim att As XmlAttribute
                    If i.Attributes Is Nothing Then Continue For
                    For Each att In i.Attributes
                        If (StringUtils.InvariantUCase(att.Name).Equals(StringUtils.InvariantUCase(keyName)) AndAlso StringUtils.InvariantUCase(att.InnerText).Equals(StringUtils.InvariantUCase(useCustomProxyCredentialsKey))) Then
                            foundNode = i
                        End If
                    Next
                Next

                If Not IsNothing(foundNode) Then
                    Dim att As XmlAttribute
                    For Each att In foundNode.Attributes
                        If StringUtils.InvariantUCase(att.Name).Equals(StringUtils.InvariantUCase(valueName)) AndAlso Not StringUtils.InvariantUCase(att.InnerText).Equals(StringUtils.InvariantUCase("")) Then
                            If StringUtils.InvariantUCase(att.InnerText).Equals(StringUtils.InvariantUCase("TRUE")) Then
                                useCustomProxyCredential = True
                            Else
                                useCustomProxyCredential = False
                            End If
                        End If
                    Next
                End If
            Catch ex As Exception
                useCustomProxyCredential = False
            End Try

            Return useCustomProxyCredential
        End Function

        Private Shared Function GetCustomProxyObject() As WebProxy
            Dim proxyObject As New WebProxy
            ' New Uri throws if GetURI returns an empty or relative address.
            ' CheckForInternetAvailability catches that and continues without a proxy.
            proxyObject.Address = New Uri(GetURI())

            Return proxyObject
        End Function

        Private Shared Function GetCustomProxyCredentials() As NetworkCredential
            Dim proxyCredential As New NetworkCredential
            Dim domainString As String

            ' Each of these calls reads and parses Designer.config again.
            proxyCredential.UserName = MainForm.GetUserName
            proxyCredential.Password = MainForm.GetPassWord

            domainString = ""
            domainString = MainForm.GetDomain
            'If the user specifies a domain, we will set it on the credential.
            'If the user does not specify a domain, the credential keeps its default.
            If (domainString <> "") Then
                proxyCredential.Domain = domainString
            End If

            Return proxyCredential
        End Function

#End Region

#Region " Properties "

        Friend ReadOnly Property IsInternetAvailable() As Boolean
            Get
                Return _isInternetAvailable
            End Get
        End Property

        Friend ReadOnly Property UseProxy() As Boolean
            Get
                Return _useProxy

            End Get
        End Property

        Friend ReadOnly Property ProxyObj() As WebProxy
            Get
                Return _proxyObj
            End Get
        End Property

        Friend ReadOnly Property RequestTimeOutValue() As Integer
            Get
                Return _requestTimeOutValue
            End Get
        End Property

#End Region

#Region " Methods "

        Private Sub PageXSLCompileTransfrom()
            PageCreator.Initialize()
        End Sub

        Private Sub ASPXSLCompileTransfrom()
            ASPGenerator.InitializeASPTemplates()
        End Sub

        Private Sub MenuXSLCompileTransform()
            MenuTransform.Initialize()
        End Sub

        Private Sub CheckForInternetAvailability()
            ' Called before any setting is read, so the reads below see the file as it stands
            ' after this call.
            CreateProxySettingsInDesignerConfig()
            Dim useCustomCredential As Boolean
            'At every invocation of the designer, we will check for internet availability
            Dim requestTimeOut As Integer
            Dim URL As String = "http://www.connectivity-check.example/"

            'Initialisations
            useCustomCredential = False
            Try
                If useCustomProxyCredentials() Then
                    _proxyObj = GetCustomProxyObject()
                    _proxyObj.Credentials = GetCustomProxyCredentials()
                    useCustomCredential = True
                Else
                    ' If the system proxy is not a WebProxy, the cast throws and the Catch treats
                    ' it as no proxy.
                    _proxyObj = CType(GlobalProxySelection.Select, WebProxy)
                    _proxyObj.Credentials = CredentialCache.DefaultCredentials
                End If
                ' A proxy counts as in use only when it has an address. A WebProxy without one
                ' leaves _useProxy False, and probes go out with no proxy.
                If Not IsNothing(_proxyObj) Then
                    If Not IsNothing(_proxyObj.Address) Then
                        _useProxy = True
                    Else
                        _useProxy = False
                    End If
                Else
                    _useProxy = False
                End If
            Catch ex As Exception
                ' Any failure while building the proxy, including an invalid custom address, falls
                ' back to a direct connection. _proxyObj then keeps whatever it held before this
                ' call.
                _useProxy = False
            End Try

            ' Read even when proxy setup failed, and stored so it can be read back through
            ' RequestTimeOutValue.
            requestTimeOut = GetRequestTimeOut()
            _requestTimeOutValue = requestTimeOut

            If Not UseProxy Then
                'We will log all exceptions using the TestURL function
                _isInternetAvailable = NetUtils.TestUrl(URL, True, requestTimeOut, userAgent, Nothing)
            Else
                ' Based on the design decision we have to find out if default credential needs to be used or not.
                If Not useCustomCredential Then
                    ' Custom credentials from the file go straight to the probe. Only the system
                    ' proxy goes through credential detection.
                    FindOutIfDefaultCredentialNeeded(_isInternetAvailable, URL, True, requestTimeOut, userAgent, _proxyObj)
                Else
                    ' We will log all exceptions using the TestURL. Here we are using custom Crediential which we read from file.
                    _isInternetAvailable = NetUtils.TestUrl(URL, True, requestTimeOut, userAgent, _proxyObj)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Takes care of incrementing the counter after each unsuccessful connection 
        ''' attempt by the browser IE.NAvigate. If we fail to connect to the internet 3 times in 
        ''' a row, then we will check for the internet availability
        ''' </summary>
        Private Shared Sub FailedToConnect()
            ' The counter is not reset here. Once it reaches 3, every further failure runs the
            ' full availability check again until a successful fetch sets it back to 0.
            Instance._connectionAttempCounter += 1
            If Instance._connectionAttempCounter >= 3 Then
                Instance._isInternetAvailable = False
                Instance.CheckForInternetAvailability()
            End If
        End Sub

        ''' <summary>
        ''' If IE.NAvigate navigates successfully to the online page, then we set 
        ''' the counter to zero (0). If the counter goes to 3 already, we will nullify this. 
        ''' </summary>
        Private Shared Sub ConnectedOnlineSuccessfully()
            Instance._isInternetAvailable = True
            Instance._connectionAttempCounter = 0
        End Sub

        ''' <summary>
        ''' Return true if we succeed in navigating or false if we fail to navigate. The control 
        ''' of deciding what happens after a falure is done by the calling method
        ''' </summary>
        Friend Shared Function DoNavigate(ByVal browser As AxSHDocVw.AxWebBrowser, ByVal URL As String, ByVal isOnline As Boolean, ByVal useProxyServer As Boolean, ByVal webProxyObj As WebProxy, ByVal timeOutValue As Integer) As Boolean

            ' Anything not starting with "http", ignoring case (so "https" matches as well), is
            ' navigated directly. Local file paths take this route. It is reported as success
            ' without touching the failure counter.
            If Not StringUtils.InvariantUCase(URL).StartsWith(StringUtils.InvariantUCase("HTTP")) Then
                browser.Navigate(URL)
                Return True
            End If

            Dim isMicrosoftURL As Boolean = False
            ' Case-sensitive match. Only URLs that match get the rewrites marked for the Microsoft
            ' site below.
            If URL.IndexOf("microsoft.com/") >= 0 Then
                isMicrosoftURL = True
            End If

            If isMicrosoftURL Then
                'If the URL contains default.asp?url=/library, then remove this since it
                'breaks reading msdn.microsoft.com.
                URL = URL.Replace("default.asp?url=/library/", "")
                ' The page that is returned should be IE6 compatible.
                If StringUtils.InvariantUCase(URL).IndexOf(StringUtils.InvariantUCase("?frame=false")) < 0 Then
                    Dim hashPos As Integer = URL.IndexOf("#")
                    Dim fragment As String = ""
                    If hashPos >= 0 Then
                        fragment = URL.Substring(hashPos)
                        URL = URL.Substring(0, hashPos)
                    End If
                    If URL.IndexOf("?") >= 0 Then
                        URL += "&frame=false" + fragment
                    Else
                        URL += "?frame=false" + fragment
                    End If
                End If
            End If

            Dim status As String
            Dim isParsed As Boolean = False
            status = ""
            ' isOnline is ByVal, so clearing it in the Catch affects only this call. The shared
            ' availability state changes through ConnectedOnlineSuccessfully and FailedToConnect.
            If (isOnline) Then
                'before navigating the web browser to an online page, check for its existence
                'if the page exists then navigate to the page, if not then 'Execute URL' 
                'method throws an exception belonging to the System.Net Namespce, most 
                'probably 'System.Net.WebException'
                Try
                    If Not useProxyServer Then
                        status = ExecuteUrl(URL, True, timeOutValue, userAgent, Nothing)
                    Else
                        status = ExecuteUrl(URL, True, timeOutValue, userAgent, webProxyObj)
                    End If
                Catch e As Exception
                    status = ""
                    isOnline = False
                    'If there is an exception, we will treat the page as not present and switch
                    'to offline page.
                Finally
                    ' Runs on every online attempt. An empty response without an exception still
                    ' counts as a success and resets the counter, even though the offline page is
                    ' shown below.
                    If isOnline Then
                        ConnectedOnlineSuccessfully()
                    Else
                        FailedToConnect()
                    End If
                End Try
                If isOnline AndAlso status <> "" Then

                    Dim html As String = ""
                    html = status

                    ' Disable the page's redirect script by commenting out its "location =" assignments.
                    If isMicrosoftURL Then
                        html = html.Replace("location =", "// location =")
                    End If

                    ' Navigating to the page and using the response in WriteToIEDoc makes the sizing
                    ' wrong. Instead, calculate the base directory here and add it as the base 
                    ' directive in the html response. This makes the sizing/drawing work properly.
                    Dim webroot As String
                    Dim href As String
                    webroot = URL
                    Dim hashIndex As Integer = webroot.IndexOf("#")
                    If hashIndex >= 0 Then
                        webroot = webroot.Substring(0, hashIndex)
                    End If
                    Dim index As Integer = webroot.LastIndexOf("/")
                    href = ""
                    If index >= 0 Then
                        webroot = webroot.Substring(0, index + 1)
                        Dim ind As Integer = URL.IndexOf("#")

                        If ind > 0 Then
                            href = URL.Substring(index + 1, ind - index - 1)
                        Else
                            href = URL.Substring(index + 1)
                        End If

                    End If

                    ' The regex catches the base tag regardless of the ordering of the
                    ' <base href="..." /> or <base ... href="..." />. Some pages can come back with the
                    ' href in front of any other decorations like target="_blank" or with the target at the
                    ' beginning of that element.
                    Dim myRegEx As New Regex("")
                    ' Here in the replace for the <head> tag, we will change that to <head><base href="..."> tag since
                    ' the regex below relies on the "<base ... href=.." > tag in place.
                    html = html.Replace("<head>", "<head><base href=""" + webroot + """>")
                    ' The base tag inserted above is not self-closing, so this pattern leaves it
                    ' alone and rewrites only the page's own self-closing base tags to webroot.
                    ' The pattern needs href directly after "base", and a value made only of word
                    ' characters, ":", "/", "." and "-". The "<head>" replacement above is exact
                    ' and case-sensitive, so "<HEAD>" or a head tag with attributes gets no base
                    ' tag.
                    html = Regex.Replace(html, "<base\s*href\s*=\s*(\""|\')(\w|\:|/|\.|\-)*(\""|\')\s*/>", "<base href=""" + webroot + """/>")

                    'now that the base path is defined, configure the other html links in the HTML 
                    'page to open in a new window when clicked
                    html = Regex.Replace(html, "<a(?=\s)(?![^>]*\b(?i:target)\s*=)", "<a target=_blank")
                    ' Lower and upper case are handled separately because the match is
                    ' case-sensitive, so mixed-case tags are left unchanged.
                    html = Regex.Replace(html, "<A(?=\s)(?![^>]*\b(?i:target)\s*=)", "<A target=_blank")
                    ' Must run after the target insertion because it searches for the already
                    ' rewritten prefix. With the base tag in place, a bare "#anchor" would resolve
                    ' against webroot instead of the page. The page name is therefore put in
                    ' front, so href="#top" becomes href="page.htm#top".
                    html = html.Replace("<a target=_blank href=""#", "<a target=_blank href=""" + href + "#")
                    html = html.Replace("<A target=_blank href=""#", "<A target=_blank href=""" + href + "#")

                    ' Specific to the Microsoft site.

                    If isMicrosoftURL Then
                        ' Changes are necessary for site specific items.  These are page specific and every time the page changes, we may
                        ' need to get this code or parsing mechanism changed.
                        ' This is site specific and hard to handle the scenario simply by string mainupliation or by parsing.

                        ' Removing some text from the links to avoid extended A tags. This "After" text or "Before" text in different tags are removed.

                        html = html.Replace(">MSDN Home<", "><")
                        ' Each replacement is exact and case-sensitive, so any change in the
                        ' page's wording leaves that text in place.
                        html = html.Replace(">MSDN Library<", "><")
                        html = html.Replace(">.NET Development<", "><")
                        html = html.Replace(">.NET Framework SDK<", "><")
                        html = html.Replace(">.NET Framework<", "><")
                        html = html.Replace(">Reference<", "><")
                        html = html.Replace(">Class Library<", "><")
                        html = html.Replace(">Control Class<", "><")
                        html = html.Replace(">Events<", "><")
                        html = html.Replace(">Methods<", "><")
                        html = html.Replace(">WebControl Class<", "><")
                        html = html.Replace(">Button Class<", "><")
                        html = html.Replace(">Properties<", "><")
                        html = html.Replace("&nbsp;>&nbsp;", "")
                        html = html.Replace("eyebrow", "")

                        ' Removing the extra table and padding and heigh.
                        html = html.Replace("CELLPADDING='15'", "CELLPADDING='0'")
                        html = html.Replace("CELLPADDING='4'", "CELLPADDING='0'")
                        html = html.Replace("HEIGHT='24'", "HEIGHT='0'")

                        ' Removing a table tag at the beginning of the 'Page further' links.  Having this table tag messes up the computer screen.
                        html = html.Replace("<TABLE BORDER=", "<!-- <TABLE BORDER=")
                        ' Together with the line above, this opens an HTML comment at each "<TABLE
                        ' BORDER=" and closes one at each "<TABLE STYLE", hiding everything
                        ' between them. It relies on the two appearing in that order.
                        html = html.Replace("<TABLE STYLE", "--> <TABLE STYLE")

                        ' Removing the javascript code that is adding the print function.
                        html = html.Replace("jQuery(document).ready(function() { window.print(); });", "")

                    End If

                    ' Now removing the show/hide icon from the top when online.
                    Dim onlineShowHide As String
                    ' Must match the page's script character for character, including the empty
                    ' string arguments, or nothing is removed.
                    onlineShowHide = "addButton(""show"",BTN_TEXT,""Show"","""",""""," & _
                        """"","""",0,0,"""","""","""");"

                    If html.Contains(onlineShowHide) Then
                        html = html.Replace(onlineShowHide, "")
                    End If

                    WriteToIEDoc(browser, html)
                    isParsed = True
                Else
                    ' Online, but the fetch failed or returned nothing, so fall back to the
                    ' offline page.
                    URL = GetOfflinePageURL()
                End If
            Else
                'No internet connection, so show the offline page
                'this page however will have an external link to the online page
                URL = GetOfflinePageURL()
            End If

            ' Reached for the offline page and for any page not written directly. Returns True as
            ' soon as Navigate does not throw, whether or not the page later loads.
            If Not isParsed Then
                Try
                    browser.Navigate(URL)
                    isParsed = True
                Catch e As Exception
                    isParsed = False
                End Try
            End If

            Return isParsed
        End Function

        Private Shared Function GetOfflinePageURL() As String
            Dim onlineBaseURL As String = ""
            Dim folder As String = codeTelescopeHTMLfolder
            Dim designerPath As String = SharedUtils.GetDesignerPath("", "")
            ' The folder constant supplies both separators, giving the designer path followed by
            ' "\DesignerUI\CodeTelescope\Html\Offline.htm". Being a file path, it is navigated as
            ' is by the browser.
            Dim offlineURL As String = designerPath + folder + "Offline.htm"
            onlineBaseURL = offlineURL
            Return onlineBaseURL
        End Function

#End Region

    End Class

#End Region

End Namespace
