Imports System.Threading
Imports System.Net
Imports System.Net.Mail
Imports System.Text
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Web

Namespace Utils

    '''<summary>
    '''Builds and sends mail messages.
    '''There is also possibility to include images from URL as EmbededImages. This feature will work only when the web server is reachable from the mail server.
    '''</summary>
    Public Class MailSender
        Inherits MailMessage

        ''' <summary>
        ''' Sent with image fetches in GetStreamFromURL, and only to hosts that pass IsSameOrigin.
        ''' </summary>
        Public Property SessionCookie() As System.Net.Cookie = Nothing

        Public Property EmailServer As SmtpClient


        ''' <summary>
        ''' Read only inside SetContentFromUrl, so set it before that call.
        ''' </summary>
        Private _AreImagesEmbedded As Boolean = False

        ''' <summary>
        ''' Read only inside SetContentFromUrl, so set it before that call.
        ''' </summary>
        Private _RemoveJS As Boolean = False

        Public Sub New()
            ' The parameterless SmtpClient takes host, port and delivery settings from the
            ' application configuration.
            EmailServer = New SmtpClient()
            'if we are using a Windows local c:\inetpub mail dropdirectory so that we can send email
            'without having a full MS exchange server (for development only), set up things appropriately
            If (EmailServer.Host = "localhost") Then
                EmailServer.DeliveryMethod = SmtpDeliveryMethod.PickupDirectoryFromIis
            End If
            ' When set, every message built here gets this address as Bcc.
            If Not IsNothing(emailErrorSupport) Then
                Me.Bcc.Add(emailErrorSupport)
            End If
            ' UTF-8 keeps non-ASCII text in both the body and the subject intact.
            Me.BodyEncoding = System.Text.Encoding.UTF8
            Me.SubjectEncoding = System.Text.Encoding.UTF8
        End Sub

        Public Overridable Sub AddFrom(ByVal fromAddress As String)
            Me.From = New MailAddress(fromAddress)
        End Sub

        Public Overridable Sub AddTo(ByVal toAddress As String)
            ' Addresses are comma-separated. An empty or malformed part, such as after a trailing
            ' comma, makes MailAddress throw, and earlier parts stay added.
            For Each adres As String In toAddress.Split(","c)
                Me.[To].Add(New MailAddress(adres))
            Next
        End Sub

        Public Overridable Sub AddCC(ByVal ccAddress As String)
            For Each adres As String In ccAddress.Split(","c)
                Me.CC.Add(New MailAddress(adres))
            Next
        End Sub

        Public Overridable Sub AddBCC(ByVal bccAddress As String)
            For Each adres As String In bccAddress.Split(","c)
                Me.Bcc.Add(New MailAddress(adres))
            Next
        End Sub

        Public Overridable Sub AddAttachment(ByVal attachmentFileName As String)
            Me.Attachments.Add(New Attachment(attachmentFileName))
        End Sub

        Public Overridable Sub SetSubject(ByVal [subject] As String)
            Me.Subject = [subject]
        End Sub

        Public Overridable Sub SetContent(ByVal content As String)
            Me.Body = content
        End Sub

        Public Overridable Sub SetIsHtmlContent(ByVal isHtmlContent As Boolean)
            Me.IsBodyHtml = isHtmlContent
        End Sub

        ''' <summary>
        ''' If set this flag to true, all IMG html inside content will be replaced by contentID for attached images.
        ''' </summary>
        Public Property AreImagesEmbedded() As Boolean
            Get
                Return _AreImagesEmbedded
            End Get
            Set(ByVal value As Boolean)
                _AreImagesEmbedded = value
            End Set
        End Property

        ''' <summary>
        ''' If set this flag to true, all javascipt inside content will be removed.
        ''' </summary>
        Public Property RemoveJS() As Boolean
            Get
                Return _RemoveJS
            End Get
            Set(ByVal value As Boolean)
                _RemoveJS = value
            End Set
        End Property

        ''' <summary>
        ''' Strips inline event handlers, script elements and double-quoted javascript: values from
        ''' the HTML.
        ''' </summary>
        Private Function RemoveJavascript(ByVal html As String) As String
            ' The first alternative removes quoted on... attributes preceded by whitespace. The
            ' second removes a whole script element.
            Dim pattern As String = "(\s)on[\w]+[\s]*=[\s]*((""[^""]*"")|('[^']*'))|(<script.*?>.*?</script>)"
            Dim noJs As String

            'Remove extra spaces (easier to locate tags)
            html = System.Text.RegularExpressions.Regex.Replace(html, "\s+", " ")

            'Remove all scripts (XSS!)
            noJs = System.Text.RegularExpressions.Regex.Replace(html, pattern, "", RegexOptions.Multiline Or RegexOptions.IgnoreCase)

            'Remove src javascript
            pattern = """[\s]*javascript[\s]*:[\s]*[^""]*"""
            ' The whole quoted value is replaced by an empty "" pair, e.g. "javascript:go()"
            ' becomes "".
            noJs = System.Text.RegularExpressions.Regex.Replace(noJs, pattern, """""")

            Return noJs
        End Function

        ''' <summary>
        ''' 1. Removes the ViewState and Form Action attributes from the page
        ''' 2. If set IsImagesEmbedded to true, adds all HTML images,
        '''    to attach collection and replaces any Images which are pointing to an
        '''    external source, with embedded images
        ''' 3. Adds Text only (stripped HTML tags) and HTML version of content to SMTP message
        ''' </summary>
        ''' <param name="content"></param>
        ''' <param name="contentUrl"></param>
        Public Overridable Sub SetContentFromUrl(ByVal content As String, ByVal contentUrl As String)
            ' Order matters. Page state and scripts are removed before URLs are rewritten, and
            ' URLs are made absolute before the plain-text copy and embedding. Image fetches need
            ' absolute URLs.
            Dim htmlView As System.Net.Mail.AlternateView = Nothing
            Dim textView As System.Net.Mail.AlternateView = Nothing

            If Not (IsNothing(contentUrl) OrElse contentUrl = "") Then
                ' Stored for IsSameOrigin, which decides whether image requests carry the session
                ' cookie.
                Me.contentUrl = contentUrl
                content = RemoveViewState(content)

                content = RemoveFormAction(content)

                If RemoveJS Then
                    content = RemoveJavascript(content)
                End If

                Dim updateContent As String
                updateContent = UpdateRelativeToFullUrls(content, contentUrl)

                Dim plainTextContent As String = StringUtils.ConvertHTMLToPlainText(updateContent)

                'Create alternative views
                Try
                    ' A failure here only drops the plain-text alternative; the HTML view is still
                    ' added.
                    textView = AlternateView.CreateAlternateViewFromString(plainTextContent, Nothing, "text/plain")
                Catch ex As Exception
                    'Ignore any problems - just means no plain text alternative
                End Try

                If _AreImagesEmbedded Then
                    ' page must already be set, as SetContentURL does; otherwise this throws
                    ' NullReferenceException.
                    htmlView = EmbedImages(updateContent, page.Server)
                Else
                    htmlView = AlternateView.CreateAlternateViewFromString(updateContent, Nothing, "text/html")
                End If

                ' Quoted-printable keeps mostly-ASCII HTML readable and lines short.
                If Not htmlView Is Nothing Then htmlView.TransferEncoding = Net.Mime.TransferEncoding.QuotedPrintable
                If Not textView Is Nothing Then textView.TransferEncoding = Net.Mime.TransferEncoding.QuotedPrintable
                ' The text view goes first because multipart/alternative prefers the last part, so
                ' clients that can show HTML pick the HTML view.
                If Not textView Is Nothing Then AlternateViews.Add(textView)
                If Not htmlView Is Nothing Then AlternateViews.Add(htmlView)
            Else
                ' Without a URL the content goes in unchanged as plain text, with no cleanup.
                textView = AlternateView.CreateAlternateViewFromString(content, Nothing, "text/plain")
                AlternateViews.Add(textView)
            End If


        End Sub

        Public Overridable Sub CleanFrom()
            Me.From = Nothing
        End Sub

        Public Overridable Sub CleanTo()
            Me.[To].Clear()
        End Sub

        Public Overridable Sub CleanCC()
            Me.CC.Clear()
        End Sub

        Public Overridable Sub CleanBCC()
            Me.Bcc.Clear()
        End Sub

        Public Overridable Sub CleanAttachments()
            Me.Attachments.Clear()
        End Sub

        Public Overridable Sub CleanAlternateViews()
            Me.AlternateViews.Clear()
        End Sub

        ''' <summary>
        ''' Checks the minimum fields, then sends. Any failure, including these checks, is only
        ''' logged; the caller never sees an exception.
        ''' </summary>
        Public Overridable Sub SendMessage()
            Try
                If Me.From Is Nothing Then
                    Throw New InvalidOperationException("You need to set up (from).")
                End If
                If Me.To.Count + Me.CC.Count + Me.Bcc.Count < 1 Then
                    Throw New InvalidOperationException("You need to set up (to) and/or (cc) and/or (bcc).")
                End If
                If Me.Subject.Length < 1 Then
                    Throw New InvalidOperationException("You need to set up (subject).")
                End If
                ' An empty Body is accepted when at least one alternate view exists, as after
                ' SetContentFromUrl.
                If Len(Me.Body) + Me.AlternateViews.Count < 1 Then
                    Throw New InvalidOperationException("You need to set up (content).")
                End If

                Me.EmailServer.Send(Me)
            Catch ex As Exception
                MiscUtils.LogApplicationEvent(ex.Message, EventLogEntryType.Error, False)
                Return
            End Try
        End Sub

        ''' <summary>
        ''' Removes the ACTION tag from the FORM in the HTML page because otherwise, the mail clients gets confused and mark the message as Phishing.
        ''' </summary>
        ''' <param name="htmlPage"></param>
        Public Overridable Function RemoveFormAction(ByVal htmlPage As String) As String
            ' In VB, Nothing = "" is True, so Nothing is returned as it came.
            If htmlPage = "" Then
                Return htmlPage
            End If

            ' Remove ACTION = "" from HTML page
            ' First, try to locate the ACTION attribute in the <form> tag
            ' example:
            '	  <form name="aspnetForm" method="post" action="tester.aspx" id="aspnetForm">
            ' look for this tag
            Dim match As Match = System.Text.RegularExpressions.Regex.Match(htmlPage, "action[ \t\n]*=[ \t\n]*['""][^'""]+['""]", RegexOptions.IgnoreCase)
            If match.Success Then
                ' remove the entire Action
                htmlPage = htmlPage.Remove(match.Index, match.Length)
            End If
            Return htmlPage
        End Function

        ''' <summary>
        ''' Removes the VIEWSTATE from the HTML page because otherwise, the mail clients gets confused and mark the message as Phishing.
        ''' </summary>
        ''' <param name="htmlPage"></param>
        Public Overridable Function RemoveViewState(ByVal htmlPage As String) As String
            ' Remove VIEWWSTATE from HTML page
            ' First, try to locate the VIEWSTATE in a <input> field
            ' example:
            ' <input type="hidden" name="__VIEWSTATE" value="dDwtMTUyNzI1NTc2Mjs7Pviz+nB06z0z.5s.Rnxuo/ZCN9Y=" />
            ' look for this tag
            Dim match As Match = System.Text.RegularExpressions.Regex.Match(htmlPage, "<input.*name[ \t\n]*=[ \t\n]*['""]__VIEWSTATE['""].*/>", RegexOptions.IgnoreCase)
            If match.Success Then
                ' inside this tag, look for the VALUE field which contains the viewstate
                ' basically, find =", then everything up to the next "
                Dim vsValue As Match = System.Text.RegularExpressions.Regex.Match(match.Value, "value[ \t\n]*=[ \t\n]*['""][^'""]+['""]", RegexOptions.IgnoreCase)
                If vsValue.Success Then
                    ' We found it.  Now remove the VALUE field from the tag.
                    htmlPage = htmlPage.Remove(match.Index, match.Length)
                    htmlPage = htmlPage.Insert(match.Index, match.Value.Remove(vsValue.Index, vsValue.Length))
                End If
            End If
            Return htmlPage
        End Function

        ''' <summary>
        ''' Replaces all img src tags with embedded image links (cid:)
        ''' </summary>
        ''' <param name="content"></param>
        ''' <param name="Server"></param>
        Public Overridable Function EmbedImages(ByVal content As String, ByVal Server As HttpServerUtility) As System.Net.Mail.AlternateView

            ' The first pass rewrites src in img tags, image inputs and anchors to "cid:" plus the
            ' original URL, and collects those URLs. The second pass fetches each URL and swaps it
            ' for a generated content ID.
            Dim avHtml As System.Net.Mail.AlternateView = Nothing

            ' List and match IMG tags
            Dim linkedResourceIds As New ArrayList
            UpdateSrcTag("<img[^>]*", content, linkedResourceIds)
            'Match the <input ... type=image ...>
            UpdateSrcTag("<input[^>]*type[ \t\r]*=[ \t\r]*['""]image['""][^>]*", content, linkedResourceIds)
            'Match the <a ...> tags
            UpdateSrcTag("<a[^>]*", content, linkedResourceIds)

            Dim ListOfEmbededImages As New ArrayList


            Dim imagePath As String = ""
            For i As Integer = 0 To linkedResourceIds.Count - 1
                Try
                    imagePath = linkedResourceIds.Item(i).ToString

                    Dim urlPart As String = imagePath

                    'read image stream
                    Dim fs As System.IO.Stream = GetStreamFromURL(imagePath)
                    Dim lr As New LinkedResource(fs)
                    ' Reading ContentId generates one when none is set. Replace changes every
                    ' occurrence of that URL text in the content, not just the src.
                    content = content.Replace(urlPart, lr.ContentId)
                    lr.ContentId = lr.ContentId

                    ListOfEmbededImages.Add(lr)
                Catch ex As Exception
                    Dim err = ex.Message
                    content = content.Replace("cid:" & imagePath, imagePath)
                    MiscUtils.LogApplicationEvent(err + vbCrLf + "for url: " & imagePath, EventLogEntryType.Error, False)
                End Try
            Next

            ' The view is built from the fully replaced content, so each cid: reference matches a
            ' linked resource added below.
            avHtml = AlternateView.CreateAlternateViewFromString(content, Nothing, "text/html")
            For Each lr As LinkedResource In ListOfEmbededImages
                avHtml.LinkedResources.Add(lr)
            Next

            Return avHtml
        End Function


        ''' <summary>
        ''' Searches the pattern for a "src=" in it, then grabs the contents of that string
        ''' If the string contains an "?", it is assumed to be a URL call, and the first part
        ''' of that string is retrieved as if it was the IMG file location.
        ''' </summary>
        ''' <param name="pattern">Actual html tag to be replaced for new id, img or input e.g.</param>
        ''' <param name="content">Content of alternative view.</param>
        ''' <param name="IDs">Returns collections of srocinal URL references.</param>
        Private Sub UpdateSrcTag(ByVal pattern As String, ByRef content As String, ByRef IDs As ArrayList)
            Dim bufferBegin As Integer
            Dim lenToNextQuestionMark As Integer
            Dim lenToCurrentQuestionMark As Integer
            Dim len As Integer
            Dim match As Match
            Dim total As Integer = 0
            ' match all image tags
            match = System.Text.RegularExpressions.Regex.Match(content, pattern, RegexOptions.IgnoreCase)
            len = 0
            total = 0 'keeps track of our cumulative len
            While (match.Success)
                ' len is the number of characters inserted into earlier tags. Example: one earlier
                ' src rewrite inserted "cid:", so this tag starts 4 characters later.
                bufferBegin = match.Index + len
                Dim found As String = match.Value

                ' Find every instance of SRC= (images, etc)
                Dim matchSrc As Match
                Dim r As New Regex("(src[ \t\r]*=[ \t\r]*['""])([^'""]+)(['""])", RegexOptions.IgnoreCase)
                matchSrc = r.Match(found)
                ' total does the same within the current tag. Each rewrite adds the 4 characters
                ' of "cid:", shifting later src matches in found.
                total = 0  'keeps track of our cumulative len
                Dim src As String
                While (matchSrc.Success)

                    ' get the string value - if this is a call to a page with variables, 
                    ' save everything beyond the questionmark 

                    src = matchSrc.Groups.Item(2).Value
                    lenToCurrentQuestionMark = src.IndexOf("?", StringComparison.InvariantCultureIgnoreCase)
                    lenToNextQuestionMark = 4
                    'for our use, let's change the len so that the "?" is last
                    If (lenToCurrentQuestionMark > 0) Then
                        lenToNextQuestionMark = lenToNextQuestionMark - (matchSrc.Groups.Item(2).Length - src.Length)
                    End If
                    found = found.Remove(matchSrc.Index + total, matchSrc.Length)
                    found = found.Insert(matchSrc.Index + total, matchSrc.Groups.Item(1).Value + "cid:" + src + matchSrc.Groups.Item(3).Value)
                    ' The original URL is collected without "cid:", once per src, repeats
                    ' included.
                    IDs.Add(matchSrc.Groups.Item(2).Value)
                    total = total + lenToNextQuestionMark
                    matchSrc = matchSrc.NextMatch
                End While

                ' Make the replacements
                ' Now go through the <img> tag, 
                len = len + total
                content = content.Remove(bufferBegin, match.Length)
                content = content.Insert(bufferBegin, found)
                match = match.NextMatch
            End While
        End Sub

        ''' <summary>
        ''' Returns the whole response body as a MemoryStream, or Nothing on any failure. The copy
        ''' lets the response be closed in Finally.
        ''' </summary>
        Private Function GetStreamFromURL(ByVal myURL As String) As System.IO.Stream
            Dim strm As System.IO.Stream = Nothing
            Dim webresp As HttpWebResponse = Nothing
            Try

                'We have to decode myURL, otherwise will be HmtlEncodede two times
                myURL = System.Web.HttpUtility.HtmlDecode(myURL)
                Dim wreq As HttpWebRequest = CType(WebRequest.Create(myURL), HttpWebRequest)
                ' The session cookie and the process's network credentials go only to hosts
                ' matching contentUrl, RootUrl or BaseUrl.
                If IsSameOrigin(wreq.RequestUri) Then
                    If (Not (Me.SessionCookie Is Nothing)) Then
                        wreq.CookieContainer = New CookieContainer()
                        wreq.CookieContainer.Add(Me.SessionCookie)
                    End If
                    wreq.Credentials = CredentialCache.DefaultNetworkCredentials
                End If
                webresp = CType(wreq.GetResponse, HttpWebResponse)
                Dim stream As System.IO.Stream = webresp.GetResponseStream
                Dim fileSize As Integer = CInt(webresp.ContentLength)

                'Create a new Binary Reader from the stream
                Dim reader As New System.IO.BinaryReader(stream)
                Dim bytes() As Byte
                If fileSize >= 0 Then
                    bytes = reader.ReadBytes(fileSize)
                Else
                    Dim buffer As New MemoryStream()
                    stream.CopyTo(buffer)
                    bytes = buffer.ToArray()
                End If

                strm = New MemoryStream(bytes)

            Catch ex As Exception
                Dim err = ex.Message
            Finally
                If Not IsNothing(webresp) Then
                    webresp.Close()
                End If
            End Try

            Return strm

        End Function

        Private Function IsSameOrigin(ByVal requestUri As System.Uri) As Boolean
            For Each candidate As String In New String() {Me.contentUrl, Me.RootUrl, Me.BaseUrl}
                Dim known As System.Uri = Nothing
                If Not String.IsNullOrEmpty(candidate) AndAlso System.Uri.TryCreate(candidate, UriKind.Absolute, known) Then
                    If System.Uri.Compare(known, requestUri, UriComponents.SchemeAndServer, UriFormat.Unescaped, StringComparison.OrdinalIgnoreCase) = 0 Then
                        Return True
                    End If
                End If
            Next
            Return False
        End Function

        Private _baseUrl As String
        Public Property BaseUrl() As String
            Get
                Return _baseUrl
            End Get
            Set(ByVal value As String)
                _baseUrl = value
            End Set
        End Property

        Private _rootUrl As String
        Friend Property RootUrl() As String
            Get
                Return _rootUrl
            End Get
            Set(ByVal value As String)
                _rootUrl = value
            End Set
        End Property

        Private _contentUrl As String = Nothing
        ''' <summary>
        ''' Set by SetContentFromUrl and SetContentURL; read by IsSameOrigin and
        ''' SendMessageInThread.
        ''' </summary>
        Friend Property contentUrl() As String
            Get
                Return _contentUrl
            End Get
            Set(ByVal value As String)
                _contentUrl = value
            End Set
        End Property

        Private _page As System.Web.UI.Page = Nothing
        Friend Property page() As System.Web.UI.Page
            Get
                Return _page
            End Get
            Set(ByVal value As System.Web.UI.Page)
                _page = value
            End Set
        End Property

        ''' <summary>
        ''' Updates all relative URLs in the HTML page to the full URL path and returns the new HTML page as a string.
        ''' </summary>
        ''' <param name="content">The content of the web page.</param>
        ''' <param name="contentUrl">the URL (typically Request.URL.ToString()) to get the page.</param>
        ''' <returns>The new content, with all relative URLs converted to full server URLs.</returns>
        Public Overridable Function UpdateRelativeToFullUrls(ByVal content As String, ByVal contentUrl As String) As String

            ' Match indexes refer to content as it was when each pass began. This sum of length
            ' growth maps them onto the edited string.
            Dim additionalCharsAddedToCurrent As Integer = 0
            Try
                Dim matches As Match
                '' first do href =
                matches = System.Text.RegularExpressions.Regex.Match(content, "(href[ ]*=[ \t\r\n]*['""])([^'""]+)(['""])", RegexOptions.IgnoreCase)
                ' Values starting with "http" or "file:" (any case) are left untouched. Anything
                ' else is resolved against contentUrl.
                While (matches.Success)
                    Dim oldUrl As String = matches.Groups(2).ToString()
                    If ((Not oldUrl.StartsWith("http", System.StringComparison.InvariantCultureIgnoreCase)) AndAlso (Not oldUrl.StartsWith("file:", System.StringComparison.InvariantCultureIgnoreCase))) Then

                        Dim prefix As String = matches.Groups(1).ToString()
                        Dim postfix As String = matches.Groups(3).ToString()

                        content = content.Remove(matches.Index + additionalCharsAddedToCurrent, matches.Length)
                        ' get a full path from this page to this relative path
                        Dim queryPart As String = ""
                        ' InStr is 1-based, so qstIndex - 1 is the 0-based "?" position. Example:
                        ' "a.aspx?id=3" gives InStr 7, queryPart "?id=3" and oldUrl "a.aspx".
                        Dim qstIndex As Integer = InStr(oldUrl, "?")
                        If qstIndex > 0 Then queryPart = oldUrl.Substring(qstIndex - 1)
                        If qstIndex > 0 Then oldUrl = oldUrl.Substring(0, qstIndex - 1)

                        Dim newUrl As String = GetFullPathFromRelativePathForMail(contentUrl, oldUrl)
                        Dim additionalChars As Integer = newUrl.Length - oldUrl.Length ' have to calc after convert

                        content = content.Insert(matches.Index + additionalCharsAddedToCurrent, prefix & newUrl & queryPart & postfix)

                        additionalCharsAddedToCurrent += additionalChars
                    End If
                    matches = matches.NextMatch
                End While

                ' next src= 
                matches = System.Text.RegularExpressions.Regex.Match(content, "(src[ ]*=[ \t\r\n]*['""])([^'""]+)(['""])", RegexOptions.IgnoreCase)
                ' Reset because this pass matches the already updated content afresh.
                additionalCharsAddedToCurrent = 0
                While (matches.Success)
                    Dim oldUrl As String = matches.Groups(2).ToString()
                    If ((Not oldUrl.StartsWith("http", System.StringComparison.InvariantCultureIgnoreCase)) AndAlso (Not oldUrl.StartsWith("file:", System.StringComparison.InvariantCultureIgnoreCase))) Then

                        Dim prefix As String = matches.Groups(1).ToString()
                        Dim postfix As String = matches.Groups(3).ToString()

                        content = content.Remove(matches.Index + additionalCharsAddedToCurrent, matches.Length)
                        ' get a full path from this page to this relative path
                        Dim queryPart As String = ""
                        Dim qstIndex As Integer = InStr(oldUrl, "?")
                        If qstIndex > 0 Then queryPart = oldUrl.Substring(qstIndex - 1)
                        If qstIndex > 0 Then oldUrl = oldUrl.Substring(0, qstIndex - 1)

                        Dim newUrl As String = GetFullPathFromRelativePathForMail(contentUrl, oldUrl)
                        Dim additionalChars As Integer = newUrl.Length - oldUrl.Length ' have to calc after convert

                        content = content.Insert(matches.Index + additionalCharsAddedToCurrent, prefix & newUrl & queryPart & postfix)

                        additionalCharsAddedToCurrent += additionalChars
                    End If
                    matches = matches.NextMatch
                End While

                ' next url(xxxx)
                matches = System.Text.RegularExpressions.Regex.Match(content, "(url\(['""]?)([^\)'""]*)(['""]?\))", RegexOptions.IgnoreCase)
                additionalCharsAddedToCurrent = 0
                While (matches.Success)
                    Dim oldUrl As String = matches.Groups(2).ToString()
                    If ((Not oldUrl.StartsWith("http", System.StringComparison.InvariantCultureIgnoreCase)) AndAlso (Not oldUrl.StartsWith("file:", System.StringComparison.InvariantCultureIgnoreCase))) Then

                        Dim prefix As String = matches.Groups(1).ToString()
                        Dim postfix As String = matches.Groups(3).ToString()

                        content = content.Remove(matches.Index + additionalCharsAddedToCurrent, matches.Length)
                        ' get a full path from this page to this relative path
                        Dim queryPart As String = ""
                        Dim qstIndex As Integer = InStr(oldUrl, "?")
                        If qstIndex > 0 Then queryPart = oldUrl.Substring(qstIndex - 1)
                        If qstIndex > 0 Then oldUrl = oldUrl.Substring(0, qstIndex - 1)

                        Dim newUrl As String = GetFullPathFromRelativePathForMail(contentUrl, oldUrl)
                        Dim additionalChars As Integer = newUrl.Length - oldUrl.Length ' have to calc after convert

                        content = content.Insert(matches.Index + additionalCharsAddedToCurrent, prefix & newUrl & queryPart & postfix)

                        additionalCharsAddedToCurrent += additionalChars
                    End If
                    matches = matches.NextMatch
                End While

            Catch ex As Exception
                Dim err = ex.Message
            End Try

            Return content
        End Function

        ''' <summary>
        ''' Builds the full URL of a local URL, relative to the page URL (without its query) or to BaseUrl when it is set.
        ''' </summary>
        Public Function GetFullPathFromRelativePathForMail(ByVal pageUrl As String, ByVal localUrl As String) As String
            Dim fullUri As System.Uri
            ' UriBuilder runs outside the Try, so an unparsable pageUrl throws to the caller.
            Dim builder As New System.UriBuilder(pageUrl)
            builder.Query = ""
            pageUrl = builder.ToString()
            Try
                ' This succeeds only for absolute URLs; a relative one throws and is resolved in
                ' the Catch.
                fullUri = New System.Uri(localUrl)
            Catch ex As Exception
                If Not (IsNothing(BaseUrl) OrElse BaseUrl = "") Then
                    pageUrl = BaseUrl
                End If
                fullUri = New System.Uri(New System.Uri(pageUrl), localUrl)
            End Try
            Return fullUri.AbsoluteUri
        End Function

        Private Shared emailErrorSupport As String = Nothing

    End Class

    ''' <summary>
    ''' Loads the page named by contentUrl, builds the mail from it, and sends it on a separate
    ''' thread.
    ''' </summary>
    Public Class MailSenderInThread
        Inherits MailSender

        ''' <summary>
        ''' threadTimeout is passed to ThreadWithTimeout.Run for the sending thread.
        ''' executeUrlTimeout is passed to NetUtils.ExecuteUrl for the page fetch. Both are in
        ''' milliseconds.
        ''' </summary>
        Private Const threadTimeout As Integer = 3000
        Friend Const executeUrlTimeout As Integer = 30000

        ''' <summary>
        ''' Must be called before SendMessage, since the send thread reads page and contentUrl.
        ''' </summary>
        Public Sub SetContentURL(ByVal contentUrl As String, ByVal page As System.Web.UI.Page)
            Me.page = page
            Dim siteRoot As String
            Dim localPath As String = page.Request.Url.AbsolutePath
            Dim pathParts() As String = localPath.Split("/"c)
            If pathParts.Length >= 2 Then
                localPath = pathParts(pathParts.Length - 2) & "/" & pathParts(pathParts.Length - 1)
            End If
            siteRoot = ""
            If pathParts.Length >= 1 Then
                ' The search runs on the lowercased escaped URI, and the cut is applied to
                ' the original URI.
                siteRoot = page.Request.Url.AbsoluteUri.ToString().Substring(0, InStr(StringUtils.InvariantLCase(page.Request.Url.AbsoluteUri.ToString()), StringUtils.InvariantLCase(localPath)) - 1)
            Else
                siteRoot = page.Request.Url.AbsoluteUri.ToString()
            End If
            RootUrl = siteRoot
            If contentUrl.StartsWith("http") Then
                Me.contentUrl = contentUrl
            Else
                Me.contentUrl = siteRoot & contentUrl
            End If
        End Sub

        Friend Function GetBasePath(ByVal fullUrl As String) As String
            Dim parts() As String = fullUrl.Split("/"c)
            Dim count As Integer = parts.Length
            Dim basePath As String = Nothing
            For i As Integer = 0 To count - 2
                If Not IsNothing(basePath) AndAlso basePath.Length > 0 Then
                    basePath &= "/"
                End If
                basePath &= parts(i)
            Next
            Return basePath & "/"
        End Function

        ''' <summary>
        ''' Instructs the system to send the mail message out on its queue.
        ''' </summary>
        Public Overrides Sub SendMessage()
            Dim ts As ThreadStart = AddressOf Me.SendMessageInThread
            Dim MyThreadWithTimeout As New ThreadWithTimeout()

            MyThreadWithTimeout.Run(ts, threadTimeout, System.Threading.ThreadPriority.Normal)
        End Sub

        ''' <summary>
        ''' Fetches the page with the current session ID as a cookie, then builds the mail from it.
        ''' The same cookie is reused for same-origin image fetches.
        ''' </summary>
        Private Sub SendMessageInThread()
            If Not contentUrl Is Nothing Then
                Dim objCookie As Net.Cookie = Nothing
                If (page.Session.SessionID IsNot Nothing) Then
                    objCookie = New Net.Cookie("ASP.NET_sessionID", page.Session.SessionID)
                    objCookie.Domain = "microsoft.com"
                End If
                Try
                    Dim content As String = NetUtils.ExecuteUrl(contentUrl, True, executeUrlTimeout, "", Nothing, Me.BodyEncoding, objCookie)

                    Me.SessionCookie = objCookie
                    MyBase.SetContentFromUrl(content, contentUrl)
                Catch ex As Exception
                    Dim err = ex.Message + vbCrLf + "for url: " & contentUrl
                    MiscUtils.LogApplicationEvent(err, EventLogEntryType.Error, False)
                    ' On failure the error text becomes the body, so the message is still sent and
                    ' carries the reason.
                    MyBase.SetContent(err)
                End Try
            End If
            ' Always sends, even when contentUrl is Nothing; the body must then come from
            ' SetContent.
            MyBase.SendMessage()
        End Sub
    End Class
End Namespace
