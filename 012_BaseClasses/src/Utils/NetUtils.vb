#Region "Imports statements"

Option Strict On
Imports Microsoft.VisualBasic
Imports System
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.DirectoryServices
Imports System.Drawing
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Newtonsoft.Json.Linq

#End Region

#Region "Utils Class"

Namespace Utils
	''' <summary>
	''' Additional utility routines for page request/response.
	''' </summary>
	''' 
	Public Module NetUtils
		''' <summary>
		''' Look for a page at a url, trying up to maxAttempts times.
		''' Returns true as soon as the page responds, false otherwise.
		''' </summary>
		''' <param name="fullUrl">The full qualified URL to use for error checking.</param>
		''' <param name="maxAttempts">The number of attempts; must be positive.</param>
		''' <param name="delayMillis">The delay between attempts in milliseconds.</param>
		''' <returns></returns>
		Public Function TestUrl(ByVal fullUrl As String, ByVal maxAttempts As Integer, ByVal delayMillis As Integer) As Boolean
			Dim i As Integer

			' Checked before any request, so a zero or negative count throws instead of returning
			' False.
			If (maxAttempts < 1) Then
				Throw New ArgumentOutOfRangeException(Nothing, Resources.RU.GetErrMsg(Resources.RU.ErrRes.MustBePositive).Replace("{Parameter}", "maxattempts").Replace("{Value}", maxAttempts.ToString()))
			End If

			For i = 1 To maxAttempts
				If (TestUrl(fullUrl) = True) Then
					Return True
				End If
				' The delay also follows the last failed attempt, so 3 attempts at 500 ms spend
				' about 1.5 s sleeping before returning False.
				If (delayMillis > 0) Then
					Thread.Sleep(delayMillis)
				End If
			Next
			Return False
		End Function

		''' <summary>
		''' Look for a page at a url.  
		''' Returns true if the page responds with OK or a redirect, false otherwise.
		''' </summary>
		''' <param name="fullUrl">The full qualified URL to use for error checking.</param>
		''' <param name="bAllowAutoRedirect">Whether redirects are followed.</param>
		''' <param name="iTimeout">The request timeout in milliseconds.</param>
		''' <param name="userAgent">The user agent to send, if any.</param>
		''' <param name="proxyObj">The proxy to use, if any.</param>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function TestUrl(ByVal fullUrl As String, ByVal bAllowAutoRedirect As Boolean, ByVal iTimeout As Integer, Optional ByVal userAgent As String = "", Optional ByVal proxyObj As System.Net.WebProxy = Nothing) As Boolean
			Dim objRequest As System.Net.HttpWebRequest
			Dim objResponse As System.Net.HttpWebResponse = Nothing

			Try
				objRequest = CType(System.Net.WebRequest.Create(fullUrl), System.Net.HttpWebRequest)
				objRequest.AllowAutoRedirect = bAllowAutoRedirect
				' The shorter overloads pass -1, which means no timeout.
				objRequest.Timeout = iTimeout
				' Sends the process's Windows credentials when the server challenges for them.
				objRequest.Credentials = System.Net.CredentialCache.DefaultNetworkCredentials
				If (userAgent <> "") Then
					objRequest.UserAgent = userAgent
				End If

				If (Not IsNothing(proxyObj)) Then
					objRequest.Proxy = CType(proxyObj, System.Net.IWebProxy)
				End If

				Try
					' GetResponse throws WebException for 4xx and 5xx statuses, so those end in
					' the handler below rather than in Case Else.
					objResponse = CType(objRequest.GetResponse(), System.Net.HttpWebResponse)

					Select Case objResponse.StatusCode

						Case System.Net.HttpStatusCode.OK
							Return True
						' 301 and 302 arrive only when bAllowAutoRedirect is False, and they count
						' as the page existing.
						Case System.Net.HttpStatusCode.MovedPermanently, System.Net.HttpStatusCode.Found
							Return True
						Case Else
							Return False

					End Select
				Catch e As System.Net.WebException
					Return False
				Finally
					' Closing releases the connection. After a WebException objResponse is still
					' Nothing, so nothing is closed.
					If (Not IsNothing(objResponse)) Then
						objResponse.Close()
					End If
				End Try

			Catch ex As Exception
				' Covers failures before a response exists, such as a malformed URL, or a scheme
				' that does not yield an HttpWebRequest so the cast fails.
				Return False
			End Try

		End Function

		''' <summary>
		''' Look for a page at a url.  
		''' Returns true if the page responds with OK or a redirect, false otherwise.
		''' </summary>
		''' <param name="fullUrl">The full qualified URL to use for error checking.</param>
		''' <param name="bAllowAutoRedirect">Whether redirects are followed.</param>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function TestUrl(ByVal fullUrl As String, ByVal bAllowAutoRedirect As Boolean) As Boolean
			Return TestUrl(fullUrl, bAllowAutoRedirect, -1, "", Nothing)
		End Function

		''' <summary>
		''' Look for a page at a url.  
		''' Returns true if the page responds with OK or a redirect, false otherwise.
		''' </summary>
		''' <param name="fullUrl">The full qualified URL to use for error checking.</param>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function TestUrl(ByVal fullUrl As String) As Boolean
			Return TestUrl(fullUrl, True)
		End Function

		''' <summary>
		''' Go to the page at a url and returns the contents.  
		''' This method will either return string or throw an exception.
		''' </summary>
		''' <param name="fullUrl">The full qualified URL to use for error checking.</param>
		''' <param name="bAllowAutoRedirect">Whether redirects are followed.</param>
		''' <param name="iTimeout">The request timeout in milliseconds.</param>
		''' <param name="userAgent">The user agent to send, if any.</param>
		''' <param name="proxyObj">The proxy to use, if any.</param>
		''' <param name="responseEncoding">The encoding used to read the response.</param>
		''' <param name="sessionCookie">The session cookie to send; receives the session cookie of the response.</param>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function ExecuteUrl(ByVal fullUrl As String, ByVal bAllowAutoRedirect As Boolean, ByVal iTimeout As Integer, Optional ByVal userAgent As String = "", Optional ByVal proxyObj As System.Net.WebProxy = Nothing, Optional ByVal responseEncoding As System.Text.Encoding = Nothing, Optional ByRef sessionCookie As System.Net.Cookie = Nothing) As String

			Dim objRequest As System.Net.HttpWebRequest = Nothing
			Dim objResponse As System.Net.HttpWebResponse = Nothing

			Try
				objRequest = CType(System.Net.WebRequest.Create(fullUrl), System.Net.HttpWebRequest)
				objRequest.Credentials = System.Net.CredentialCache.DefaultNetworkCredentials
				objRequest.AllowAutoRedirect = bAllowAutoRedirect
				objRequest.Timeout = iTimeout
				If (userAgent <> "") Then
					objRequest.UserAgent = userAgent
				End If

				If (Not IsNothing(proxyObj)) Then
					objRequest.Proxy = CType(proxyObj, System.Net.IWebProxy)
				End If

				If (Not sessionCookie Is Nothing) Then
					' A fresh container per call, so only the given cookie is sent.
					objRequest.CookieContainer = New System.Net.CookieContainer
					objRequest.CookieContainer.Add(sessionCookie)
				End If

				Try
					objResponse = CType(objRequest.GetResponse(), System.Net.HttpWebResponse)
					' Response cookies are filled only because a CookieContainer was set above,
					' and that happens only when a sessionCookie was passed in. The ByRef cookie
					' is replaced only when the response carries ASP.NET_sessionID.
					If (Not objResponse.Cookies Is Nothing AndAlso Not objResponse.Cookies("ASP.NET_sessionID") Is Nothing) Then
						sessionCookie = objResponse.Cookies("ASP.NET_sessionID")
					End If

					Select Case objResponse.StatusCode
						Case System.Net.HttpStatusCode.OK
							Dim s As System.IO.Stream = objResponse.GetResponseStream()
							Dim sr As System.IO.StreamReader
							Dim sz As String

							If (responseEncoding Is Nothing) Then
								' The charset the server declares is not consulted. Pass
								' responseEncoding when the page is not in the machine's ANSI code
								' page.
								responseEncoding = System.Text.Encoding.Default
							End If

							sr = New System.IO.StreamReader(s, responseEncoding)
							sz = sr.ReadToEnd()
							Return sz
						Case System.Net.HttpStatusCode.MovedPermanently, System.Net.HttpStatusCode.Found
							' Reached only when redirects are not followed; when they are
							' followed, the final page's status is seen instead.
							Throw New Exception(String.Format("Unable to read response content.  URL has moved. StatusCode={0}.", objResponse.StatusCode))
						Case System.Net.HttpStatusCode.NotFound
							Throw New Exception(String.Format("Unable to read response content. URL not found. StatusCode={0}.", objResponse.StatusCode))
						Case Else
							Throw New Exception(String.Format("Unable to read response content. StatusCode={0}.", objResponse.StatusCode))

					End Select
				Catch e As System.Net.WebException
					' GetResponse throws WebException for 4xx and 5xx statuses. It is wrapped here
					' and wrapped again by the outer handler, so its message carries the prefix
					' twice.
					Throw New Exception("Unable to execute URL. " + e.Message, e)
				Finally
					If (Not IsNothing(objResponse)) Then
						objResponse.Close()
					End If
				End Try
			Catch ex As Exception
				' Every failure, including the status exceptions above, leaves as a plain
				' Exception wrapping the original.
				Throw New Exception("Unable to execute URL. " + ex.Message, ex)
			End Try

		End Function

		''' <summary>
		''' Go to the page at a url and returns the contents.  
		''' This method will either return string or throw an exception.
		''' </summary>
		''' <param name="fullUrl">The full qualified URL to use for error checking.</param>
		''' <param name="bAllowAutoRedirect">Whether redirects are followed.</param>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function ExecuteUrl(ByVal fullUrl As String, ByVal bAllowAutoRedirect As Boolean) As String
			Return ExecuteUrl(fullUrl, bAllowAutoRedirect, -1)
		End Function

		''' <summary>
		''' Go to the page at a url and returns the contents.  
		''' This method will either return string or throw an exception.
		''' </summary>
		''' <param name="fullUrl">The full qualified URL to use for error checking.</param>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function ExecuteUrl(ByVal fullUrl As String) As String
			Return ExecuteUrl(fullUrl, True)
		End Function

		''' <summary>
		''' Use UrlEncoding and add a parameter
		''' </summary>
		''' <param name="url"></param>
		''' <param name="paramName"></param>
		''' <param name="paramValue"></param>
		''' <returns>new url</returns>
		Public Function AddUrlParam(url As String, paramName As String, paramValue As String) As String
			Return AddUrlParam(url, paramName, paramValue, True, True)
		End Function

		''' <summary>
		''' Add a url parameter to a url.  The url may or may not already have other url parameters.
		''' </summary>
		''' <param name="url"></param>
		''' <param name="paramName"></param>
		''' <param name="paramValue"></param>
		''' <returns>New url.</returns>
		''' <remarks>
		''' Uses the normal url parameter collection rules.
		''' Parameters will have a name and may or may not have a value.
		''' Parameters will be separated by the '&amp;' character.
		''' </remarks>
		Public Function AddUrlParam(url As String, paramName As String, paramValue As String, _
		ByVal bEncodeParamName As Boolean, ByVal bEncodeParamValue As Boolean) As String
			' UrlEncode writes spaces as "+", so "a b" becomes "a+b".
			If (bEncodeParamName = True) Then
				paramName = HttpUtility.UrlEncode(paramName)
			End If
			If (bEncodeParamValue = True) Then
				paramValue = HttpUtility.UrlEncode(paramValue)
			End If

			' Append a query if one isn't present; otherwise add the parameter delimiter
			' unless the url already ends with one.
			If (url.IndexOf("?", StringComparison.InvariantCulture) < 0) Then
				' "page.aspx" with a=1 gives "page.aspx?a=1", and "page.aspx?" gives the same.
				' "page.aspx?x=2" gives "page.aspx?x=2&a=1". Existing names are not checked, so
				' adding a name twice appends a second occurrence.
				url = url & "?" & paramName & "=" & paramValue
			ElseIf (url.EndsWith("?", StringComparison.InvariantCulture) = True) OrElse _
				url.EndsWith("&", StringComparison.InvariantCulture) Then
				url = url & paramName & "=" & paramValue
			Else
				url = url & "&" & paramName & "=" & paramValue
			End If

			Return url
		End Function

		''' <summary>
		''' Remove a url parameter from a url.
		''' </summary>
		''' <param name="url"></param>
		''' <param name="paramName"></param>
		''' <param name="count">
		''' Zero or less to affect all matches.  Non-zero positive number to only affect the
		''' first or last 'count' matching parameter occurrences.
		''' </param>
		''' <param name="bRemoveFromRight">
		''' If count is non-zero positive number then true to remove these from the right of the parameter 
		'''    list, false to remove from the left.
		''' </param>
		''' <param name="bMatchEncodedName">Match on encoded version of parameter name.</param>
		''' <param name="bMatchDecodedName">Match on decoded version of parameter name.</param>
		''' <returns>The original url if the parameter was not found; otherwise, the new url.</returns>
		''' <remarks></remarks>
		Public Function RemoveUrlParam(ByVal url As String, ByVal paramName As String, ByVal count As Integer, _
			ByVal bRemoveFromRight As Boolean, ByVal bMatchEncodedName As Boolean, ByVal bMatchDecodedName As Boolean) As String
			Dim paramNameLC As String
			Dim paramNameEncodedLC As String
			Dim paramNameDecodedLC As String

			Dim paramArrayList As ArrayList
			Dim newParamList As String
			Dim newUrl As String
			Dim paramCount As Integer

			Dim urlParams As String
			' Everything after the first "?" is the parameter list. With no "?", or nothing after
			' it, the url is returned unchanged.
			If (url.IndexOf("?", StringComparison.InvariantCulture) >= 0) Then
				urlParams = url.Substring(1 + url.IndexOf("?", StringComparison.InvariantCulture))
			Else
				urlParams = ""
			End If

			If (urlParams.Length < 1) Then
				Return url
			End If

			' Names are compared case-insensitively. The plain name always matches; the encoded
			' and decoded forms match only when their flags are set, so "my name" also matches
			' "my+name" when bMatchEncodedName is True.
			paramNameLC = paramName.ToLower(Globalization.CultureInfo.InvariantCulture)
			paramNameEncodedLC = HttpUtility.UrlEncode(paramName).ToLower(Globalization.CultureInfo.InvariantCulture)
			paramNameDecodedLC = HttpUtility.UrlDecode(paramName).ToLower(Globalization.CultureInfo.InvariantCulture)

			Dim urlParamsArray As String() = urlParams.Split("&".ToCharArray())
			paramArrayList = New ArrayList(urlParamsArray)
			If (bRemoveFromRight = False) Then
				paramArrayList.Reverse()
			End If
			' Always remove from the right; the list was reversed above when removing from the left.
			Dim currentElementIndex As Integer
			currentElementIndex = paramArrayList.Count - 1
			paramCount = 0
			' Walking downward means RemoveAt only shifts entries already visited. For
			' "p.aspx?a=1&b=2&a=3", name a and count 1, removing from the right gives
			' "p.aspx?a=1&b=2" and from the left gives "p.aspx?b=2&a=3".
			For currentElementIndex = paramArrayList.Count - 1 To 0 Step -1
				' A count of zero or less never stops the loop, so every match is removed.
				If (count > 0 AndAlso paramCount >= count) Then
					Exit For
				End If

				Dim paramMember As String = CType(paramArrayList(currentElementIndex), String)
				Dim paramMemberNameLower As String
				' A token without "=" is a bare name and is compared whole.
				If (paramMember.IndexOf("=", StringComparison.InvariantCulture) >= 0) Then
					paramMemberNameLower = paramMember.Substring(0, paramMember.IndexOf("=", StringComparison.InvariantCulture)).ToLower(Globalization.CultureInfo.InvariantCulture)
				Else
					paramMemberNameLower = paramMember.ToLower(Globalization.CultureInfo.InvariantCulture)
				End If

				If (paramMemberNameLower = paramNameLC OrElse _
					(bMatchEncodedName = True AndAlso paramMemberNameLower = paramNameEncodedLC) OrElse _
					(bMatchDecodedName = True AndAlso paramMemberNameLower = paramNameDecodedLC)) Then

					paramArrayList.RemoveAt(currentElementIndex)
					paramCount = paramCount + 1
				End If

			Next

			' When nothing matched, the url is returned as given, not rebuilt.
			If (paramCount < 1) Then
				Return url
			End If

			' Undoes the earlier reversal so the kept parameters stay in their original order.
			If (bRemoveFromRight = False) Then
				paramArrayList.Reverse()
			End If

			' When every parameter was removed, the "?" is dropped as well, so "p.aspx?a=1"
			' becomes "p.aspx".
			If (paramArrayList.Count > 0) Then
				newParamList = "?" & Join(paramArrayList.ToArray(), "&")
			Else
				newParamList = ""
			End If

			newUrl = url.Substring(0, url.IndexOf("?", StringComparison.InvariantCulture)) & newParamList

			Return newUrl
		End Function

		''' <summary>
		''' Get a url parameter from the current request.  
		''' </summary>
		''' <param name="requester">The BaseClasses.Control making the request.</param>
		''' <param name="paramName">Name of parameter.</param>
		''' <param name="bShowAlertIfEmpty"></param>
		''' <returns>Value of parameter or null if not found.</returns>
		''' <remarks></remarks>
		Public Function GetUrlParam(requester As Control, paramName As String, bShowAlertIfEmpty As Boolean) As String
			' Spaces in the name are looked up as underscores. A missing parameter gives Nothing,
			' which Len treats as empty.
			Dim paramValue As String = requester.Page.Request.QueryString(paramName.Replace(" ", "_"))
			If (bShowAlertIfEmpty = True) AndAlso _
				(Len(paramValue) < 1) Then

				MiscUtils.RegisterJScriptAlert(requester, "InvalidUrlParam:" & paramName, Resources.RU.GetWrnMsg_MissingUrlParam(paramName))
			End If

			Return paramValue
		End Function

		''' <summary>
		''' Get a url parameter from the current request.  
		''' </summary>
		''' <param name="requester">The BaseClasses.Control making the request.</param>
		''' <param name="paramName">Name of parameter.</param>
		''' <param name="bShowAlertIfEmpty"></param>
		''' <param name="bShowAlertIfNonNumeric"></param>
		''' <param name="bShowAlertIfNonInteger"></param>
		''' <returns>Value of parameter or null if not found.</returns>
		''' <remarks></remarks>
		Public Function GetUrlParam(requester As Control, paramName As String, bShowAlertIfEmpty As Boolean, _
			bShowAlertIfNonNumeric As Boolean, bShowAlertIfNonInteger As Boolean) As String

			Dim paramValue As String = requester.Page.Request.QueryString(paramName.Replace(" ", "_"))
			' Only the first failing check raises an alert, so an empty value never also gets the
			' numeric one.
			If (bShowAlertIfEmpty = True) AndAlso _
				(Len(paramValue) < 1) Then
				MiscUtils.RegisterJScriptAlert(requester, "InvalidUrlParam:" & paramName, Resources.RU.GetWrnMsg_MissingUrlParam(paramName))
			ElseIf (bShowAlertIfNonNumeric = True) AndAlso _
				IsNumeric(paramValue) = False Then
				MiscUtils.RegisterJScriptAlert(requester, "InvalidUrlParam:" & paramName, Resources.RU.GetWrnMsg_MissingUrlParam_Num(paramName))
			ElseIf (bShowAlertIfNonInteger = True) AndAlso _
				IsNumeric(paramValue) = False Then
				MiscUtils.RegisterJScriptAlert(requester, "InvalidUrlParam:" & paramName, Resources.RU.GetWrnMsg_MissingUrlParam_Int(paramName))
			End If

			Return paramValue
		End Function

		''' <summary>
		''' Removes any response content and redirects the client to the url.
		''' </summary>
		''' <param name="url"></param>
		''' <param name="response"></param>
		''' <param name="preventResponseCaching"></param>
		Public Sub RedirectClientLocation(url As String, response As HttpResponse, preventResponseCaching As Boolean)
			' ClearContent drops buffered body output but keeps the headers.
			response.ClearContent()

			If preventResponseCaching Then
				SetResponseUncacheable(response)
			End If

			' Response.Redirect with one argument ends the response by throwing
			' ThreadAbortException, so the caller's code after this call does not run.
			response.Redirect(url)
		End Sub

		''' <summary>
		''' Removes any response content and writes a replace client script.
		''' The url is encoded as a JavaScript string inside the script.
		''' </summary>
		''' <param name="url"></param>
		''' <param name="response"></param>
		''' <param name="preventResponseCaching"></param>
		Public Sub ReplaceClientLocation(url As String, response As HttpResponse, preventResponseCaching As Boolean)
			response.ClearContent()

			If preventResponseCaching Then
				SetResponseUncacheable(response)
			End If

			response.Write("<html>")
			' location.replace swaps the current history entry, so Back does not return to this
			' page. The url is escaped as a JavaScript string literal inside single quotes.
			response.Write("<body onload=""javascript:location.replace('" & HttpUtility.JavaScriptStringEncode(url) & "')"">")
			response.Write("</body>")
			response.Write("</html>")
			' Ends the request here, so nothing the page renders afterwards is sent.
			response.[End]()
		End Sub

		''' <summary>
		''' Set's the caching for a response so that the browser will never cache the content
		''' </summary>
		''' <param name="response">The response.</param>
		Public Sub SetResponseUncacheable(response As HttpResponse)
			' A zero max-age and an expiry at tick zero make any stored copy already stale.
			' NoCache then sends Cache-Control: no-cache, and SetNoServerCaching keeps the
			' response out of the server output cache.
			response.Cache.SetMaxAge(New TimeSpan(0))
			response.Cache.SetExpires(New DateTime(0))
			response.Cache.SetNoServerCaching()
			response.Cache.SetCacheability(System.Web.HttpCacheability.NoCache)
		End Sub

		''' <summary>
		''' Set's the caching for a response so that the browser can cache the content
		''' </summary>
		''' <param name="response">The response.</param>
		Public Sub SetResponseCacheable(response As HttpResponse)
			' Private lets the browser store the response but not shared caches. With zero max-age
			' and a past expiry, the browser must still revalidate before reuse. The attachment
			' writers use this rather than SetResponseUncacheable.
			response.Cache.SetCacheability(System.Web.HttpCacheability.[Private])
			response.Cache.SetMaxAge(New TimeSpan(0))
			response.Cache.SetExpires(New DateTime(0))
			response.Cache.SetNoServerCaching()
		End Sub

		''' <summary>
		''' Clear everything out and write the contents to the browser.
		''' </summary>
		''' <param name="response">Current response.</param>
		''' <param name="fileName">Name of file.</param>
		''' <param name="fileContent">Contents to send.</param>
		Public Sub WriteResponseAttachment(response As HttpResponse, fileName As String, fileContent As String)
			' ClearHeaders and Clear drop everything written so far, so they must run before the
			' headers below are set.
			response.ClearHeaders()
			response.Clear()

			SetResponseCacheable(response)

			response.ContentType = "APPLICATION/OCTET-STREAM"
			response.AppendHeader("Content-Disposition", "attachment; filename=""" & fileName & """")
			' Write converts the string to bytes with this encoding.
			response.ContentEncoding = System.Text.Encoding.UTF8

			response.Write(fileContent)
			response.[End]()
		End Sub

		''' <summary>
		''' Clear everything out and write the contents to the browser.
		''' </summary>
		''' <param name="response">Current response.</param>
		''' <param name="fileName">Name of file.</param>
		''' <param name="fileContent">Contents to send.</param>
		Public Sub WriteResponseTextAttachment(response As HttpResponse, fileName As String, fileContent As String)
			response.ClearHeaders()
			response.Clear()

			SetResponseCacheable(response)

			Dim extension As String = FileUtils.GetFileExtension(fileName)
			Select Case (extension.ToLower(CultureInfo.InvariantCulture))
				Case "txt"
					response.ContentType = "text/plain"
					Exit Select
				Case "htm", "html"
					response.ContentType = "text/html"
					Exit Select
				Case "xml"
					response.ContentType = "text/xml"
					Exit Select
				' Unknown or missing extensions fall back to text/plain here, not to
				' GetContentType's octet-stream.
				Case Else
					response.ContentType = "text/plain"
					Exit Select
			End Select

			response.AppendHeader("Content-Disposition", "attachment; filename=""" & fileName & """")
			response.ContentEncoding = System.Text.Encoding.UTF8

			response.Write(fileContent)
			response.[End]()
		End Sub

		''' <summary>
		''' Clear everything out and write the contents to the browser.
		''' </summary>
		''' <param name="response">Current response.</param>
		''' <param name="fileName">Name of file.</param>
		''' <param name="fileContent">Contents to send.</param>
		''' <param name="offset">Starting offset.</param>
		''' <param name="asAttachment">Send as a file attachment or not.</param>
		Public Sub WriteResponseBinaryAttachment(response As HttpResponse, fileName As String, fileContent As Byte(), offset As Integer, asAttachment As Boolean)
			If (IsNothing(fileContent)) Then
				' Nothing is sent as an empty body instead of failing.
				fileContent = CType(Array.CreateInstance(GetType(System.Byte), 0), Byte())
			End If

			' The offset applies only when 0 < offset < length; otherwise the whole array is sent.
			' With 10 bytes and offset 4, bytes 4 to 9 are sent, 6 in all.
			If (offset > 0) And (fileContent.Length > offset) Then
				Dim memoryStream As System.IO.MemoryStream = New System.IO.MemoryStream()
				memoryStream.Write(fileContent, offset, (fileContent.Length - offset))
				fileContent = memoryStream.ToArray()
			End If

			response.ClearHeaders()
			response.Clear()

			SetResponseCacheable(response)

			Dim extension As String = FileUtils.GetFileExtension(fileName)
			' GetContentType matches lowercase extensions only, hence the ToLower.
			response.ContentType = GetContentType(extension.ToLower(CultureInfo.InvariantCulture))

			' Without Content-Disposition, the browser may show the content inline according to
			' its type.
			If (asAttachment = True) Then
				response.AppendHeader("Content-Disposition", "attachment; filename=""" & fileName & """")
			End If

			response.BinaryWrite(fileContent)
			response.[End]()
		End Sub

		''' <summary>
		''' Returns a standard content type based on a supplied file extension.  The type returned
		''' is always lowercase.
		'''
		''' The types are based on analyzing standard files to determine if they contain code.
		''' For example, PDB, MSI, CAB files contain executable code.
		''' References:
		'''   http://www.checkupdown.com/status/E415.html
		'''   http://msdn.microsoft.com/library/default.asp?url=/workshop/networking/moniker/overview/appendix_a.asp
		''' </summary>
		''' <param name="ext">Lowercase file extension</param>
		''' <returns>The content type to associated with the extension.</returns>
		''' <remarks></remarks>
		Public Function GetContentType(ext As String) As String
			Dim contentType As String = "application/octet-stream"  'application/octet-stream is the default

			' An exact, case-sensitive match on the extension as given; anything unlisted gets
			' application/octet-stream.
			Select Case ext
				Case "evy"
					contentType = "application/envoy"
					Exit Select
				Case "fif"
					contentType = "application/fractals"
					Exit Select
				Case "spl"
					contentType = "application/futuresplash"
					Exit Select
				Case "hta"
					contentType = "application/hta"
					Exit Select
				Case "acx"
					contentType = "application/internet-property-stream"
					Exit Select
				Case "hqx"
					contentType = "application/mac-binhex40"
					Exit Select
				Case "doc", "dot"
					contentType = "application/msword"
					Exit Select
				Case "docx"
					contentType = "application/vnd.openxmlformats-officedocument.wordprocessingml.document"
					Exit Select
				Case "dotx"
					contentType = "application/vnd.openxmlformats-officedocument.wordprocessingml.template"
					Exit Select
				Case "*", "bin", "class", "dms", "exe", "lha", "lzh"
					contentType = "application/octet-stream"
					Exit Select
				Case "oda"
					contentType = "application/oda"
					Exit Select
				Case "axs"
					contentType = "application/olescript"
					Exit Select
				Case "pdf"
					contentType = "application/pdf"
					Exit Select
				Case "prf"
					contentType = "application/pics-rules"
					Exit Select
				Case "p10"
					contentType = "application/pkcs10"
					Exit Select
				Case "crl"
					contentType = "application/pkix-crl"
					Exit Select
				Case "ai", "eps", "ps"
					contentType = "application/postscript"
					Exit Select
				Case "rtf"
					contentType = "application/rtf"
					Exit Select
				Case "setpay"
					contentType = "application/set-payment-initiation"
					Exit Select
				Case "setreg"
					contentType = "application/set-registration-initiation"
					Exit Select
				Case "xla", "xlc", "xlm", "xls", "xlt", "xlw"
					contentType = "application/vnd.ms-excel"
					Exit Select
				Case "xlsx"
					contentType = "application/vnd.openxmlformats-officedocument.spreadsheetml.sheet"
					Exit Select
				Case "xltx"
					contentType = "application/vnd.openxmlformats-officedocument.spreadsheetml.template"
					Exit Select
				Case "msg"
					contentType = "application/vnd.ms-outlook"
					Exit Select
				Case "sst"
					contentType = "application/vnd.ms-pkicertstore"
					Exit Select
				Case "cat"
					contentType = "application/vnd.ms-pkiseccat"
					Exit Select
				Case "stl"
					contentType = "application/vnd.ms-pkistl"
					Exit Select
				Case "pot", "pps", "ppt"
					contentType = "application/vnd.ms-powerpoint"
					Exit Select
				Case "pptx"
					contentType = "application/vnd.openxmlformats-officedocument.presentationml.presentation"
					Exit Select
				Case "potx"
					contentType = "application/vnd.openxmlformats-officedocument.presentationml.template"
					Exit Select
				Case "ppsx"
					contentType = "application/vnd.openxmlformats-officedocument.presentationml.slideshow"
					Exit Select
				Case "mpp"
					contentType = "application/vnd.ms-project"
					Exit Select
				Case "wcm", "wdb", "wks", "wps"
					contentType = "application/vnd.ms-works"
					Exit Select
				Case "hlp"
					contentType = "application/winhlp"
					Exit Select
				Case "bcpio"
					contentType = "application/x-bcpio"
					Exit Select
				Case "cdf"
					contentType = "application/x-cdf"
					Exit Select
				Case "z"
					contentType = "application/x-compress"
					Exit Select
				Case "tgz"
					contentType = "application/x-compressed"
					Exit Select
				Case "cpio"
					contentType = "application/x-cpio"
					Exit Select
				Case "csh"
					contentType = "application/x-csh"
					Exit Select
				Case "dcr", "dir", "dxr"
					contentType = "application/x-director"
					Exit Select
				Case "dvi"
					contentType = "application/x-dvi"
					Exit Select
				Case "gtar"
					contentType = "application/x-gtar"
					Exit Select
				Case "gz"
					contentType = "application/x-gzip"
					Exit Select
				Case "hdf"
					contentType = "application/x-hdf"
					Exit Select
				Case "ins", "isp"
					contentType = "application/x-internet-signup"
					Exit Select
				Case "iii"
					contentType = "application/x-iphone"
					Exit Select
				Case "js"
					contentType = "application/x-javascript"
					Exit Select
				Case "latex"
					contentType = "application/x-latex"
					Exit Select
				Case "mdb"
					contentType = "application/x-msaccess"
					Exit Select
				Case "crd"
					contentType = "application/x-mscardfile"
					Exit Select
				Case "clp"
					contentType = "application/x-msclip"
					Exit Select
				Case "dll"
					contentType = "application/x-msdownload"
					Exit Select
				Case "m13", "m14", "mvb"
					contentType = "application/x-msmediaview"
					Exit Select
				Case "wmf"
					contentType = "application/x-msmetafile"
					Exit Select
				Case "mny"
					contentType = "application/x-msmoney"
					Exit Select
				Case "pub"
					contentType = "application/x-mspublisher"
					Exit Select
				Case "scd"
					contentType = "application/x-msschedule"
					Exit Select
				Case "trm"
					contentType = "application/x-msterminal"
					Exit Select
				Case "wri"
					contentType = "application/x-mswrite"
					Exit Select
				Case "cdf", "nc"
					contentType = "application/x-netcdf"
					Exit Select
				Case "pma", "pmc", "pml", "pmr", "pmw"
					contentType = "application/x-perfmon"
					Exit Select
				Case "p12", "pfx"
					contentType = "application/x-pkcs12"
					Exit Select
				Case "p7b", "spc"
					contentType = "application/x-pkcs7-certificates"
					Exit Select
				Case "p7r"
					contentType = "application/x-pkcs7-certreqresp"
					Exit Select
				Case "p7c", "p7m"
					contentType = "application/x-pkcs7-mime"
					Exit Select
				Case "p7s"
					contentType = "application/x-pkcs7-signature"
					Exit Select
				Case "sh"
					contentType = "application/x-sh"
					Exit Select
				Case "shar"
					contentType = "application/x-shar"
					Exit Select
				Case "swf"
					contentType = "application/x-shockwave-flash"
					Exit Select
				Case "sit"
					contentType = "application/x-stuffit"
					Exit Select
				Case "sv4cpio"
					contentType = "application/x-sv4cpio"
					Exit Select
				Case "sv4crc"
					contentType = "application/x-sv4crc"
					Exit Select
				Case "tar"
					contentType = "application/x-tar"
					Exit Select
				Case "tcl"
					contentType = "application/x-tcl"
					Exit Select
				Case "tex"
					contentType = "application/x-tex"
					Exit Select
				Case "texi", "texinfo"
					contentType = "application/x-texinfo"
					Exit Select
				Case "roff", "t", "tr"
					contentType = "application/x-troff"
					Exit Select
				Case "man"
					contentType = "application/x-troff-man"
					Exit Select
				Case "me"
					contentType = "application/x-troff-me"
					Exit Select
				Case "ms"
					contentType = "application/x-troff-ms"
					Exit Select
				Case "ustar"
					contentType = "application/x-ustar"
					Exit Select
				Case "src"
					contentType = "application/x-wais-source"
					Exit Select
				Case "cer", "crt", "der"
					contentType = "application/x-x509-ca-cert"
					Exit Select
				Case "pko"
					contentType = "application/ynd.ms-pkipko"
					Exit Select
				Case "zip"
					contentType = "application/zip"
					Exit Select
				Case "au", "snd"
					contentType = "audio/basic"
					Exit Select
				Case "mid", "rmi"
					contentType = "audio/mid"
					Exit Select
				Case "mp3"
					contentType = "audio/mpeg"
					Exit Select
				Case "aif", "aifc", "aiff"
					contentType = "audio/x-aiff"
					Exit Select
				Case "m3u"
					contentType = "audio/x-mpegurl"
					Exit Select
				Case "ra", "ram"
					contentType = "audio/x-pn-realaudio"
					Exit Select
				Case "wav"
					contentType = "audio/x-wav"
					Exit Select
				Case "bmp"
					contentType = "image/bmp"
					Exit Select
				Case "cod"
					contentType = "image/cis-cod"
					Exit Select
				Case "gif"
					contentType = "image/gif"
					Exit Select
				Case "ief"
					contentType = "image/ief"
					Exit Select
				Case "jpe", "jpeg", "jpg"
					contentType = "image/jpeg"
					Exit Select
				Case "jfif"
					contentType = "image/pipeg"
					Exit Select
				Case "svg"
					contentType = "image/svg+xml"
					Exit Select
				Case "tif", "tiff"
					contentType = "image/tiff"
					Exit Select
				Case "ras"
					contentType = "image/x-cmu-raster"
					Exit Select
				Case "cmx"
					contentType = "image/x-cmx"
					Exit Select
				Case "ico"
					contentType = "image/x-icon"
					Exit Select
				Case "pnm"
					contentType = "image/x-portable-anymap"
					Exit Select
				Case "pbm"
					contentType = "image/x-portable-bitmap"
					Exit Select
				Case "pgm"
					contentType = "image/x-portable-graymap"
					Exit Select
				Case "ppm"
					contentType = "image/x-portable-pixmap"
					Exit Select
				Case "rgb"
					contentType = "image/x-rgb"
					Exit Select
				Case "xbm"
					contentType = "image/x-xbitmap"
					Exit Select
				Case "xpm"
					contentType = "image/x-xpixmap"
					Exit Select
				Case "xwd"
					contentType = "image/x-xwindowdump"
					Exit Select
				Case "mht", "mhtml", "nws"
					contentType = "message/rfc822"
					Exit Select
				Case "css"
					contentType = "text/css"
					Exit Select
				Case "323"
					contentType = "text/h323"
					Exit Select
				Case "htm", "html", "stm"
					contentType = "text/html"
					Exit Select
				Case "uls"
					contentType = "text/iuls"
					Exit Select
				Case "bas", "c", "h", "txt"
					contentType = "text/plain"
					Exit Select
				Case "rtx"
					contentType = "text/richtext"
					Exit Select
				Case "sct"
					contentType = "text/scriptlet"
					Exit Select
				Case "tsv"
					contentType = "text/tab-separated-values"
					Exit Select
				Case "htt"
					contentType = "text/webviewhtml"
					Exit Select
				Case "htc"
					contentType = "text/x-component"
					Exit Select
				Case "etx"
					contentType = "text/x-setext"
					Exit Select
				Case "vcf"
					contentType = "text/x-vcard"
					Exit Select
				Case "mp2", "mpa", "mpe", "mpeg", "mpg", "mpv2"
					contentType = "video/mpeg"
					Exit Select
				Case "mov", "qt"
					contentType = "video/quicktime"
					Exit Select
				Case "lsf", "lsx"
					contentType = "video/x-la-asf"
					Exit Select
				Case "asf", "asr", "asx"
					contentType = "video/x-ms-asf"
					Exit Select
				Case "avi"
					contentType = "video/x-msvideo"
					Exit Select
				Case "movie"
					contentType = "video/x-sgi-movie"
					Exit Select
				Case "flr", "vrml", "wrl", "wrz", "xaf", "xof"
					contentType = "x-world/x-vrml"
					Exit Select
				Case Else
					contentType = "application/octet-stream"
					Exit Select
			End Select

			Return contentType
		End Function

		''' <summary>
		''' <para>
		''' Compares one http request url to another url.  For the purposes of this functions two urls are
		''' equal if the resolved url strings are equal.
		''' </para>
		''' <para>
		''' The logic is needed so that urls equate despite things like case differences or alternative
		''' syntax.  For example
		'''   --> <a href="http://localhost/foo">
		'''   --> <form action="FOO">
		'''   --> request.Url.ToString() returns "http://LOCALHOST/foo"
		'''   --> request.Path returns "/foo" 
		''' </para>
		''' </summary>
		''' <param name="r">An http request.</param>
		''' <param name="urlString">A url to compare with the http request url.</param>
		''' <returns>True if equal, false otherwise</returns>
		''' <remarks></remarks>
		Public Function IsEqual(r As HttpRequest, urlString As String) As Boolean
			' Two Nothing values count as equal; a single Nothing counts as unequal.
			If IsNothing(r) AndAlso IsNothing(urlString) Then
				Return True
			End If

			If IsNothing(r) OrElse IsNothing(urlString) Then
				Return False
			End If

			Try
				Dim resolver As New System.Xml.XmlUrlResolver
				' Resolving the request url against itself gives a Uri built the same way as the
				' other side.
				Dim rursl As Uri = resolver.ResolveUri(r.Url, r.Url.ToString())
				' A relative urlString is resolved against the request url, so "foo" on a request
				' for /app/page compares as /app/foo.
				Dim mursl As Uri = resolver.ResolveUri(r.Url, urlString)

				Return rursl.Equals(mursl)
			Catch
			End Try

			' Any resolution failure reports not equal.
			Return False
		End Function

		''' <summary>
		''' This function encodes multiple spant and leading spaces in a string for use by browsers.
		''' </summary>
		''' <param name="s">A string to encode.</param>
		''' <returns>An encoded string.</returns>
		''' <remarks></remarks>
		Public Function HtmlEncodeWhiteSpace(s As String) As String
			If Len(s) > 0 Then
				' Every space is replaced, so the text cannot wrap. Only white space changes;
				' characters such as "<" and "&" pass through unchanged.
				s = s.Replace(" ", "&nbsp;")
				s = s.Replace(vbTab, "&nbsp;&nbsp;&nbsp;&nbsp;")

				' CRLF must be replaced before CR and LF alone, or one Windows line break would
				' become two <br>.
				s = s.Replace(vbCrLf, "<br>")
				s = s.Replace(vbCr, "<br>")
				s = s.Replace(vbLf, "<br>")
			End If

			Return s
		End Function

		''' <summary>
		''' This function encodes multiple spant and leading spaces in a string for use by browsers.
		''' 
		''' This differs from <see cref="HtmlEncodeWhiteSpace"/> in that only the first space is converted;
		''' each subsequent space remains as a space and not a &amp;nbsp; code.  The remaining white space
		''' codes are treated the same.
		''' </summary>
		''' <param name="s">A string to encode.</param>
		''' <returns>An encoded string.</returns>
		''' <remarks></remarks>
		Public Function HtmlEncodeWhiteSpaceAllowWrap(s As String) As String
			If Len(s) > 0 Then
				' "a   b" becomes "a &nbsp;&nbsp;b". The first space of each run stays, so the
				' browser can still wrap there.
				s = ReplaceSpacesExceptOne(s)
				s = s.Replace(vbTab, "&nbsp;&nbsp;&nbsp;&nbsp;")

				s = s.Replace(vbCrLf, "<br>")
				s = s.Replace(vbCr, "<br>")
				s = s.Replace(vbLf, "<br>")
			End If

			Return s
		End Function

		''' <summary>
		''' This function searches through a string to find groups of more than 1 space.  For those groups,
		''' all but the first space is replaces with a &amp;nbsp; code.
		''' </summary>
		''' <param name="s">A string to encode.</param>
		''' <returns>An encoded string.</returns>
		''' 
		Private Function ReplaceSpacesExceptOne(s As String) As String
			If (String.IsNullOrEmpty(s)) Then
				Return s
			End If

			Dim charArray As Char() = s.ToCharArray()
			Dim resultArray As List(Of Char) = New List(Of Char)
			' last is True while the previous character was a space; any other character, a tab
			' included, ends the run.
			Dim last As Boolean = False
			Dim nbchars As Char() = "&nbsp;".ToCharArray()

			For Each c As Char In charArray
				If (c = " "c) Then
					If (last = True) Then
						resultArray.AddRange(nbchars)
					Else
						resultArray.Add(c)
						last = True
					End If
				Else
					resultArray.Add(c)
					last = False
				End If
			Next

			Return New String(resultArray.ToArray())
		End Function

		''' <summary>
		''' Go to the page at a url and returns the cookies.  This will cause the contents of the page
		''' to be downloaded from the server.
		''' </summary>
		''' <param name="fullUrl">The full qualified URL to use for error checking.</param>
		''' <returns></returns>
		Public Function GetUrlCookies(ByVal fullUrl As String) As System.Net.CookieCollection
			Dim objRequest As System.Net.HttpWebRequest
			Dim objResponse As System.Net.HttpWebResponse = Nothing

			Try
				objRequest = CType(System.Net.WebRequest.Create(fullUrl), System.Net.HttpWebRequest)
				' A fixed one-second timeout; a slower page yields Nothing.
				objRequest.Timeout = 1000
				' Without a container, the response would carry no cookies.
				objRequest.CookieContainer = New System.Net.CookieContainer()
				objRequest.Credentials = System.Net.CredentialCache.DefaultNetworkCredentials
				objResponse = CType(objRequest.GetResponse(), System.Net.HttpWebResponse)
				objResponse.Cookies = objRequest.CookieContainer.GetCookies(objRequest.RequestUri)

				Return objResponse.Cookies
			Catch ex As Exception
			Finally
				If (Not IsNothing(objResponse)) Then
					objResponse.Close()
				End If
			End Try

			' Any failure yields Nothing rather than an empty collection.
			Return Nothing

		End Function

		Public Function EncodeStringForHtmlDisplay(stringToEncode As String) As String
			' Nothing is returned as is, and an empty string passes through unchanged.
			If (IsNothing(stringToEncode)) Then
				Return stringToEncode
			End If

			Dim encodedString As New System.Text.StringBuilder(stringToEncode)
			' vbNewLine is replaced first so that a CRLF gives a single <br>.
			encodedString.Replace(vbNewLine, "<br>")

			encodedString.Replace(vbCr, "<br>")
			encodedString.Replace(vbLf, "<br>")

			encodedString.Replace(vbTab, "&nbsp;&nbsp;&nbsp;&nbsp;")

			' Pairs are replaced left to right without overlap, so single spaces stay and an odd
			' run keeps one: three spaces become "&nbsp;&nbsp; ".
			encodedString.Replace("  ", "&nbsp;&nbsp;")

			Return encodedString.ToString()
		End Function

		''' <summary>
		''' The path segment between RestfulHost and the table name in every Web API request URI.
		''' </summary>
		Public Const FOLDER_NAME_FOR_WEBAPI_CONTROLLERS As String = "Controllers"

		Public Const COOKIE_PRODUCT_VERSION As String = "Support1ProductVersion"
		Public Const COOKIE_DATABASE As String = "Support1Database"
		Public Const COOKIE_LANGUAGE As String = "Support1Language"
		Public Const COOKIE_TELEPHONE As String = "Support1Telephone"
		Public Const COOKIE_TIMEZONE As String = "Support1Timezone"

#Region "Cookie Helper Functions"

		Public Function CookieRememberName() As String
			' Prefixed with the application name so that several applications on one host keep
			' separate cookies. The setting is read on every call.
			Dim appName As String = BaseClasses.Configuration.ApplicationSettings.Current.GetAppSetting(BaseClasses.Configuration.ApplicationSettings.ConfigurationKey.ApplicationName)
			Return appName & "_RememberName"
		End Function

		Public Function CookieRememberPassword() As String
			Dim appName As String = BaseClasses.Configuration.ApplicationSettings.Current.GetAppSetting(BaseClasses.Configuration.ApplicationSettings.ConfigurationKey.ApplicationName)
			Return appName & "_RememberPassword"
		End Function

		Public Function CookieAutoLogin() As String
			Dim appName As String = BaseClasses.Configuration.ApplicationSettings.Current.GetAppSetting(BaseClasses.Configuration.ApplicationSettings.ConfigurationKey.ApplicationName)
			Return appName & "_AutoLogin"
		End Function

		Public Function CookieUserName() As String
			Dim appName As String = BaseClasses.Configuration.ApplicationSettings.Current.GetAppSetting(BaseClasses.Configuration.ApplicationSettings.ConfigurationKey.ApplicationName)
			Return appName & "_UserName"
		End Function

		Public Function CookiePassword() As String
			Dim appName As String = BaseClasses.Configuration.ApplicationSettings.Current.GetAppSetting(BaseClasses.Configuration.ApplicationSettings.ConfigurationKey.ApplicationName)
			Return appName & "_Password"
		End Function

		Public Function CookieSelectedTheme() As String
			Dim appName As String = BaseClasses.Configuration.ApplicationSettings.Current.GetAppSetting(BaseClasses.Configuration.ApplicationSettings.ConfigurationKey.ApplicationName)
			Return appName & "_SelectedTheme"
		End Function

		Public Function CookieSelectedLanguage() As String
			Dim appName As String = BaseClasses.Configuration.ApplicationSettings.Current.GetAppSetting(BaseClasses.Configuration.ApplicationSettings.ConfigurationKey.ApplicationName)
			Return appName & "_SelectedLanguage"
		End Function

		''' <summary>
		''' Writes a non-expiring, http-only cookie to the current response.
		''' </summary>
		Public Sub SetCookie(ByVal Name As String, ByVal Value As String)
			Try
				Dim cookie As New HttpCookie(Name, Value)
				' DateTime.MaxValue as the expiry keeps the cookie in the browser indefinitely.
				cookie.Expires = DateTime.MaxValue
				cookie.HttpOnly = True
				' Any exception here, such as no current HttpContext or headers already sent, is
				' swallowed and the cookie is silently not written.
				HttpContext.Current.Response.AppendCookie(cookie)
			Catch ex As Exception
			End Try
		End Sub

		''' <summary>
		''' Writes a non-expiring cookie to the current response.
		''' </summary>
		Public Sub SetCookie(ByVal Name As String, ByVal Value As String, ByVal httpOnly As Boolean)
			Try
				Dim cookie As New HttpCookie(Name, Value)
				cookie.Expires = DateTime.MaxValue
				cookie.HttpOnly = httpOnly
				HttpContext.Current.Response.AppendCookie(cookie)
			Catch ex As Exception
			End Try
		End Sub

		''' <summary>
		''' Reads a cookie value from the current request; returns an empty string if it is missing.
		''' </summary>
		Public Function GetCookie(ByVal Name As String) As String
			Dim cookie As HttpCookie
			Dim cookieValue As String = ""
			' Needs a current HttpContext. A missing cookie gives "".
			cookie = HttpContext.Current.Request.Cookies.Get(Name)
			If (Not IsNothing(cookie)) Then
				cookieValue = cookie.Value
			End If
			Return cookieValue
		End Function

#End Region

#Region "Json/WebAPI Helper Functions"

		''' <summary>
		''' This function sends an http request based on the provided method information and its input parameters.
		''' It returns the deserialized response runtime object to the caller.
		''' </summary>
		Public Function PostGetCount(ByVal table As BaseClasses.Data.TableDefinition, ByVal distinctSelection As BaseClasses.Data.SqlBuilderColumnSelection, ByVal join As BaseClasses.Data.BaseFilter, ByVal filter As BaseClasses.Data.BaseFilter) As Long
			' If an AggregateException is caught, execution falls out of the function, which then
			' returns 0.
			Try
				Dim values As New List(Of KeyValuePair(Of String, String))
				' distinctSelection is dereferenced and must not be Nothing. join and filter are
				' optional and are sent as "" when absent.
				values.Add(New KeyValuePair(Of String, String)("distinctSelection", distinctSelection.SerializeToXml("rootnode").OuterXml))
				If (Not IsNothing(join)) Then
					values.Add(New KeyValuePair(Of String, String)("join", join.SerializeToXml("rootnode").OuterXml))
				Else
					values.Add(New KeyValuePair(Of String, String)("join", ""))
				End If
				If (Not IsNothing(filter)) Then
					values.Add(New KeyValuePair(Of String, String)("filter", filter.SerializeToXml("rootnode").OuterXml))
				Else
					values.Add(New KeyValuePair(Of String, String)("filter", ""))
				End If
				Dim result As String = PostRequest(values, "PostGetCount", table.TableCodeName)
				' The endpoint returns the count as a JSON string, so the quotes are stripped:
				' "42" with quotes becomes 42. CInt limits it to the Integer range and throws
				' OverflowException beyond it.
				Return CInt(result.Replace("""", String.Empty))
			Catch ex As AggregateException
				' Do Nothing
			End Try
		End Function

		''' <summary>
		''' This function sends an http request based on the provided method information and its input parameters.
		''' It returns the deserialized response runtime object to the caller.
		''' </summary>
		Public Function PostGetList(ByVal table As BaseClasses.Data.TableDefinition, requestedCols As BaseClasses.Data.SqlBuilderColumnSelection,
									workingSelCols As BaseClasses.Data.SqlBuilderColumnSelection, distinctSelCols As BaseClasses.Data.SqlBuilderColumnSelection,
																				join As BaseClasses.Data.BaseFilter, finalFilter As BaseClasses.Data.BaseFilter,
																				groupBy As BaseClasses.Data.GroupBy, orderBy As BaseClasses.Data.OrderBy,
																				startIndex As Integer, pageSize As Integer,
																				ByRef totalRows As Integer, isVirtualDataSource As Boolean, disableStoredProcedure As Boolean,
																				Optional ByVal jsonString As String = "", Optional ByVal IsGetColumnValues As Boolean = False) As ArrayList

			Dim result As ArrayList = New ArrayList
			Dim values As New List(Of KeyValuePair(Of String, String))
			' values is filled in place, which is why a fresh list is created for each call.
			ConstructPayLoadForRequest(table, requestedCols, workingSelCols, distinctSelCols, join, finalFilter, groupBy, orderBy, startIndex, pageSize, totalRows, isVirtualDataSource, values, disableStoredProcedure, jsonString, IsGetColumnValues)
			Dim response As String = ""
			' Without a jsonString the request goes to PostGetRecordList; with one it goes to
			' PostGetDataSource.
			If String.IsNullOrEmpty(jsonString) Then
				response = PostRequest(values, "PostGetRecordList", table.TableCodeName)
			Else
				response = PostRequest(values, "PostGetDataSource", table.TableCodeName)
			End If
			' The body is JSON text holding a JSON string whose content is the record array. It is
			' therefore decoded twice: once to get the inner string, then again to parse that
			' string as a JArray.
			Dim rawValues As Newtonsoft.Json.Linq.JArray = Newtonsoft.Json.Linq.JArray.Parse(CType(Newtonsoft.Json.JsonConvert.DeserializeObject(response), String))
			If rawValues.Count = 0 Then
				Return result
			End If

			Dim valCount As Integer = 0

			Try
				' The column count comes from the first element only and sizes every RecordValue.
				' It stays 0 when the first element has no ColumnValues, for example when it is
				' the totalRows pair.
				valCount = rawValues(0)("ColumnValues").Count()
			Catch
			End Try

			For i As Integer = 0 To rawValues.Count - 1
				Dim columnVal = True
				Dim items As List(Of Newtonsoft.Json.Linq.JToken) = rawValues(i).Children.ToList()
				Dim recVal As New BaseClasses.Data.RecordValue(valCount)
				For j As Integer = 0 To items.Count - 1
					ParseRecordValueFromResponse(columnVal, CType(items(j), Newtonsoft.Json.Linq.JProperty), recVal)
				Next
				' An element counts as a record only if every property is ColumnValues or
				' CheckSumValue. Anything else is read as a serialized KeyValuePair such as
				' {"Key":"totalRows","Value":"120"}. Only the totalRows key is used, and totalRows
				' keeps its input value when no such element arrives.
				If (columnVal) Then
					result.Add(recVal)
				Else
					Dim obj = Newtonsoft.Json.JsonConvert.DeserializeObject(Of KeyValuePair(Of String, String))(rawValues(i).ToString)
					Select Case obj.Key
						Case "totalRows"
							totalRows = CInt(obj.Value)
					End Select
				End If
			Next

			Return result
		End Function

		''' <summary>
		''' This function sends an http request based on the provided method information and its input parameters.
		''' It returns the deserialized response runtime object to the caller.
		''' </summary>
		Public Function PostRequestForJSONDataSource(values As BaseClasses.Data.JSONTable, methodName As String, tablename As String) As String
			Try
				Dim response As String = ""
				Dim rawvalues As String = Newtonsoft.Json.JsonConvert.SerializeObject(values)
				response = PostFinalRequest(rawvalues, methodName, tablename)
				Return response
			Catch ex As Exception
				' Only the message survives; the original exception type, stack and inner
				' exception are not kept.
				Throw New Exception(ex.Message)
			End Try
		End Function

		''' <summary>
		''' This function sends an http request based on the provided method information and its input parameters.
		''' It returns the deserialized response runtime object to the caller.
		''' </summary>
		Public Function PostRequestForJSONDataSource(values As BaseClasses.Data.JSONRecord, methodName As String, tablename As String) As String
			Try
				Dim response As String = ""
				Dim rawvalues As String = Newtonsoft.Json.JsonConvert.SerializeObject(values)
				response = PostFinalRequest(rawvalues, methodName, tablename)
				Return response
			Catch ex As Exception
				Throw New Exception(ex.Message)
			End Try
		End Function

		''' <summary>
		''' Helper function for parsing RecordValue object from the response from Web API.
		''' </summary>
		''' <param name="columnVal">indicate that the property is an column value</param>
		''' <param name="item">key value pair for the RecordWValue object</param>
		''' <param name="recVal">Returned RecordValue object</param>
		Public Sub ParseRecordValueFromResponse(ByRef columnVal As Boolean, item As Newtonsoft.Json.Linq.JProperty, ByRef recVal As BaseClasses.Data.RecordValue)
			item.CreateReader()
			Select Case (item.Name)
				Case "ColumnValues"
					Dim ColumnValues As List(Of Newtonsoft.Json.Linq.JToken) = item.Children().ToList().Children().ToList()
					Dim c As Integer = 0
					For i As Integer = 0 To ColumnValues.Count - 1
						If (ColumnValues(i).HasValues) Then
							' Each column entry is an object whose first property is Value and
							' whose next property is ValueType. c counts only entries that have
							' values, so an empty entry does not take a column slot.
							Dim ColumnValueKeyValuePair As Newtonsoft.Json.Linq.JProperty = CType(CType(ColumnValues(i), Newtonsoft.Json.Linq.JObject).First, Newtonsoft.Json.Linq.JProperty)
							Select Case ColumnValueKeyValuePair.Name
								Case "Value"
									recVal.ColumnValues(c) = New BaseClasses.Data.ColumnValue
									' A JSON null and an empty string both print as "" here, so
									' both become Nothing.
									If String.IsNullOrEmpty(ColumnValueKeyValuePair.Value.ToString()) Then
										recVal.ColumnValues(c).Value = Nothing
									Else
										Dim ValueTypeKeyValue As Newtonsoft.Json.Linq.JProperty = CType(CType(ColumnValueKeyValuePair, Newtonsoft.Json.Linq.JToken).Next, Newtonsoft.Json.Linq.JProperty)
										Dim valueType As Integer = 0
										If (ValueTypeKeyValue.Name = "ValueType") Then
											valueType = CInt(ValueTypeKeyValue.Value.ToString)
										End If
										' The server writes ColumnValue.ValueType, the TypeCode of the value it read.
										Select Case CType(valueType, TypeCode)
											Case TypeCode.Object
												' Byte arrays come as Base64 text; other objects (a Guid) keep their text.
												Try
													recVal.ColumnValues(c).Value = Convert.FromBase64String(ColumnValueKeyValuePair.Value.ToString)
												Catch
													recVal.ColumnValues(c).Value = ColumnValueKeyValuePair.Value.ToString
												End Try
											Case Else
												' A text that does not convert to the type gives Nothing.
												recVal.ColumnValues(c) = New BaseClasses.Data.ColumnValue(ColumnValueKeyValuePair.Value.ToString, CType(valueType, TypeCode))
										End Select
									End If
									c = c + 1
								Case "ValueType"
							End Select
						End If
					Next
				Case "CheckSumValue"
					Dim CheckSumValues As List(Of Newtonsoft.Json.Linq.JToken) = item.Children().ToList().Children().ToList()
					For i As Integer = 0 To CheckSumValues.Count - 1
						If (CheckSumValues(i).HasValues) Then
							' Here the property value is an object, so its children are the
							' properties themselves. Only Value is read; HasBeenSet is skipped.
							Dim CheckSumValueKeyValuePair As Newtonsoft.Json.Linq.JProperty = CType(CheckSumValues(i), Newtonsoft.Json.Linq.JProperty)
							Select Case CheckSumValueKeyValuePair.Name
								Case "Value"
									If String.IsNullOrEmpty(CheckSumValueKeyValuePair.Value.ToString()) Then
										recVal.CheckSumValue = Nothing
									Else
										recVal.CheckSumValue = New BaseClasses.Data.CheckSumValue(CheckSumValueKeyValuePair.Value.ToString())
									End If
								Case "HasBeenSet"
							End Select
						End If
					Next
				Case Else
					' Any other property name marks the whole element as a non-record for the
					' caller.
					columnVal = False
			End Select
		End Sub

		''' <summary>
		''' Helper function for creating key value pair when submitting the request to Web API.
		''' </summary>
		''' <param name="table">Table definition</param>
		''' <param name="requestedCols">Requested columns</param>
		''' <param name="workingSelCols">Working selected columns</param>
		''' <param name="distinctSelCols">Distinct selected columns</param>
		''' <param name="join">Joined table</param>
		''' <param name="finalFilter">Final filters</param>
		''' <param name="groupBy">Groups</param>
		''' <param name="orderBy">Order by</param>
		''' <param name="startIndex">Record start index</param>
		''' <param name="pageSize">Number of records to be returned</param>
		''' <param name="totalRows">Total number of records</param>
		''' <param name="isVirtualDataSource">Return the column value when getting virtual data source</param>
		''' <param name="values">List of key value pairs</param>
		''' <param name="disableStoredProcedure">Disable the usage of stored procedure to retrieve data from database</param>
		''' <param name="jsonString">JSON representation of the selected columsn</param>
		Public Sub ConstructPayLoadForRequest(ByVal table As BaseClasses.Data.TableDefinition, requestedCols As BaseClasses.Data.SqlBuilderColumnSelection,
																				workingSelCols As BaseClasses.Data.SqlBuilderColumnSelection, distinctSelCols As BaseClasses.Data.SqlBuilderColumnSelection,
																				join As BaseClasses.Data.BaseFilter, finalFilter As BaseClasses.Data.BaseFilter,
																				groupBy As BaseClasses.Data.GroupBy, orderBy As BaseClasses.Data.OrderBy,
																				startIndex As Integer, pageSize As Integer,
																				ByRef totalRows As Integer, isVirtualDataSource As Boolean, ByRef values As List(Of KeyValuePair(Of String, String)),
																				disableStoredProcedure As Boolean, Optional ByVal jsonString As String = "", Optional ByVal IsGetColumnValues As Boolean = False)
			' Key names are the contract with the Web API. With a jsonString, the three XML
			' selections are replaced by one SelectColumns entry holding that JSON.
			If String.IsNullOrEmpty(jsonString) Then
				values.Add(New KeyValuePair(Of String, String)("requestedSelection", requestedCols.SerializeToXml("rootnode").OuterXml))
				values.Add(New KeyValuePair(Of String, String)("workingSelection", workingSelCols.SerializeToXml("rootnode").OuterXml))
				values.Add(New KeyValuePair(Of String, String)("distinctSelection", distinctSelCols.SerializeToXml("rootnode").OuterXml))
			Else
				values.Add(New KeyValuePair(Of String, String)("SelectColumns", jsonString))
			End If
			' An absent join, filter, groupBy or orderBy is still sent as an empty string, so the keys
			' are always present. The selections must not be Nothing when no jsonString is given.
			If (Not IsNothing(join)) Then
				values.Add(New KeyValuePair(Of String, String)("join", join.SerializeToXml("rootnode").OuterXml))
			Else
				values.Add(New KeyValuePair(Of String, String)("join", ""))
			End If
			If (Not IsNothing(finalFilter)) Then
				values.Add(New KeyValuePair(Of String, String)("filter", finalFilter.SerializeToXml("rootnode").OuterXml))
			Else
				values.Add(New KeyValuePair(Of String, String)("filter", ""))
			End If
			If (Not IsNothing(groupBy)) Then
				values.Add(New KeyValuePair(Of String, String)("groupBy", groupBy.SerializeToXml("rootnode").OuterXml))
			Else
				values.Add(New KeyValuePair(Of String, String)("groupBy", ""))
			End If
			' GeoOrderBy must be tested first, because the OrderBy test below would also pass for
			' it and send it under the OrderBy key.
			If (Not IsNothing(orderBy) AndAlso TypeOf (orderBy) Is BaseClasses.Data.GeoOrderBy) Then
				values.Add(New KeyValuePair(Of String, String)("GeoOrderBy", orderBy.SerializeToXml("rootnode").OuterXml))
			ElseIf (Not IsNothing(orderBy) AndAlso TypeOf (orderBy) Is BaseClasses.Data.OrderBy) Then
				values.Add(New KeyValuePair(Of String, String)("OrderBy", orderBy.SerializeToXml("rootnode").OuterXml))
			Else
				values.Add(New KeyValuePair(Of String, String)("OrderBy", ""))
			End If

			' Booleans go as "True"/"False". totalRows is sent as given, before the response may
			' overwrite it.
			values.Add(New KeyValuePair(Of String, String)("startIndex", startIndex.ToString()))
			values.Add(New KeyValuePair(Of String, String)("pageSize", pageSize.ToString()))
			values.Add(New KeyValuePair(Of String, String)("totalRows", totalRows.ToString()))
			values.Add(New KeyValuePair(Of String, String)("isVirtualDataSource", isVirtualDataSource.ToString()))
			values.Add(New KeyValuePair(Of String, String)("IsGetColumnValues", IsGetColumnValues.ToString()))
			values.Add(New KeyValuePair(Of String, String)("DisableStoredProcedure", disableStoredProcedure.ToString()))
		End Sub

		''' <summary>
		''' This function sends an http request based on the provided method information and its input parameters.
		''' It returns the deserialized response runtime object to the caller.
		''' </summary>
		Public Function PostRequest(values As System.Collections.Generic.List(Of System.Collections.Generic.KeyValuePair(Of String, String)),
																						methodName As String, tablename As String) As String
			Try
				' Json.NET writes each KeyValuePair as {"Key":...,"Value":...}, so the body is an
				' array of such objects, e.g. [{"Key":"join","Value":""}].
				Dim rawvalues As String = Newtonsoft.Json.JsonConvert.SerializeObject(values)
				Return PostFinalRequest(rawvalues, methodName, tablename)
			Catch ex As Exception
				Throw New Exception(ex.Message)
			End Try
		End Function

		Public Function PostRequest(values As String, methodName As String, tablename As String) As String
			Try
				' The string is serialized again as a JSON string literal, so abc goes out as
				' "abc" with quotes and escapes added.
				Dim rawvalues As String = Newtonsoft.Json.JsonConvert.SerializeObject(values)
				Return PostFinalRequest(rawvalues, methodName, tablename)
			Catch ex As Exception
				Throw New Exception(ex.Message)
			End Try
		End Function

		''' <summary>
		''' This function sends an http request based on the provided method information and its input parameters.
		''' It returns the deserialized response runtime object to the caller.
		''' </summary>
		Public Function PostFinalRequest(ByVal jsonString As String, methodName As String, tablename As String) As String
			Try
				' The body is encrypted only when RestfulEnforceEncryption is on. StringContent
				' sends it as UTF-8 text/plain.
				Dim httpContent As New System.Net.Http.StringContent(Encrypt(jsonString))
				' Plain concatenation, so RestfulHost must end with "/". A host setting of "api/"
				' with table Orders and method PostGetCount gives
				' "api/Controllers/Orders/PostGetCount".
				Dim requestUri As String = BaseClasses.Configuration.ApplicationSettings.Current.RestfulHost + FOLDER_NAME_FOR_WEBAPI_CONTROLLERS + "/" + tablename + "/" + methodName

				Dim httpRequest As New System.Net.Http.HttpRequestMessage(System.Net.Http.HttpMethod.Post, requestUri)
				httpRequest.Content = httpContent

				' A new client per call, so the headers added below apply to this request alone.
				Dim httpClient As System.Net.Http.HttpClient = New System.Net.Http.HttpClient()
				If BaseClasses.Configuration.ApplicationSettings.Current.RestfulEnforcePublicPrivateKey = True Then
					httpClient.DefaultRequestHeaders.Add("X-SK", BaseClasses.Configuration.ApplicationSettings.Current.RestfulPublicKey)
					Dim origin As DateTime = New DateTime(1970, 1, 1, 0, 0, 0, 0, DateTimeKind.Utc)
					Dim diff As TimeSpan = DateTime.UtcNow - origin
					' Whole minutes since the Unix epoch, rounded to the nearest minute with ties
					' going to even. For example, 90 seconds after the epoch is 1.5 minutes and is
					' sent as "2". The server has to derive the same value to check X-Sign.
					Dim timeStamp = Convert.ToUInt64(diff.TotalMinutes).ToString()

					httpClient.DefaultRequestHeaders.Add("X-TStamp", timeStamp)
					' The signed text is the public key, timestamp, full request URI and "POST"
					' joined with no separators, in this order. Any change to the URI built above
					' or to this order changes the signature the server expects.
					Dim message As String = String.Format("{0}{1}{2}{3}",
													BaseClasses.Configuration.ApplicationSettings.Current.RestfulPublicKey,
													timeStamp,
													requestUri,
																				System.Net.Http.HttpMethod.Post.ToString())
					Dim messageBytes As Byte() = System.Text.Encoding.UTF8.GetBytes(message)
					Dim signature As Byte()
					' The private key setting must be Base64 and is decoded to the raw HMAC-SHA1
					' key. A value that is not Base64 throws a FormatException, which reaches the
					' caller as a plain Exception.
					Using hmac = New System.Security.Cryptography.HMACSHA1(Convert.FromBase64String(BaseClasses.Configuration.ApplicationSettings.Current.RestfulPrivateKey))
						signature = hmac.ComputeHash(messageBytes)
						httpClient.DefaultRequestHeaders.Add("X-Sign", Convert.ToBase64String(signature))
					End Using
				End If

				' .Result blocks until the whole body has been read. Network failures arrive
				' wrapped in an AggregateException and are handled below.
				Dim response As System.Net.Http.HttpResponseMessage = httpClient.SendAsync(httpRequest, System.Net.Http.HttpCompletionOption.ResponseContentRead).Result
				Dim rawResponseValues As String = response.Content.ReadAsStringAsync.Result
				If response.IsSuccessStatusCode Then
					Return rawResponseValues
				End If
				' Exceptions thrown in this block pass through the general handler below, which
				' rethrows them with the same message.
				Dim errMessage As String = ConstructResponseErrorUsingData(rawResponseValues)

				If String.IsNullOrEmpty(errMessage) Then
					Throw New Exception(ConstructResponseErrorUsingStatusCode(response))
				Else
					Throw New Exception(errMessage)
				End If
			Catch ae As AggregateException
				' Only the text survives, built from the inner exceptions' messages.
				Throw New Exception(ConstructAggregateExceptionError(ae))
			Catch ex As Exception
				Throw New Exception(ex.Message)
			End Try
		End Function

		''' <summary>
		''' Construct the error object from the JSON data returned from the WebAPI call.
		''' </summary>
		''' <param name="data">JSON data</param>
		''' <returns>Formatted error string. An empty string will be returned if no error is found in the input parameter data.</returns>
		Public Function ConstructResponseErrorUsingData(ByVal data As String) As String
			Dim errMessage As String = String.Empty
			Try
				' A body that is not a JSON object makes Parse throw. The empty result then makes
				' the caller fall back to the status code.
				Dim jsonObject As Newtonsoft.Json.Linq.JObject = Newtonsoft.Json.Linq.JObject.Parse(data)
				If (jsonObject.HasValues) Then
					For Each kvp As KeyValuePair(Of String, Newtonsoft.Json.Linq.JToken) In jsonObject
						' The first property is taken whatever its key; later ExceptionType and
						' StackTrace entries are skipped.
						' {"Message":"Bad","ExceptionMessage":"x","ExceptionType":"T"} gives "Bad"
						' and "x" on two lines.
						If (errMessage = String.Empty) Then
							errMessage = kvp.Value.ToString
						Else
							If (kvp.Key = "ExceptionType" OrElse kvp.Key = "StackTrace") Then
								Continue For
							End If
							errMessage = errMessage + vbNewLine + kvp.Value.ToString
						End If
					Next
				End If
			Catch ex As Exception
			End Try
			Return errMessage
		End Function

		''' <summary>
		''' If there is no error message provided by the WebAPI call, then use the header error.
		''' </summary>
		''' <param name="response">Error message from the response object returned from Web API</param>
		''' <returns>Formatted error string.</returns>
		Public Function ConstructResponseErrorUsingStatusCode(ByVal response As System.Net.Http.HttpResponseMessage) As String
			Dim errMessage As String = String.Empty
			Try
				Select Case response.StatusCode
					Case System.Net.HttpStatusCode.NotFound
						errMessage = "HTTP Error 404.0 - Not Found. The resource you are looking for has been removed, had its name changed, or is unavailable."
						' The rebuild hint is added only when the configuration has at least one
						' connection string.
						If System.Web.Configuration.WebConfigurationManager.ConnectionStrings IsNot Nothing AndAlso System.Web.Configuration.WebConfigurationManager.ConnectionStrings.Count > 0 Then
							errMessage += vbNewLine + vbNewLine + "Please Rebuild All to generate resources."
						End If
					Case Else
						' Any other status reports only its reason phrase, e.g. "Internal Server
						' Error".
						errMessage = response.ReasonPhrase
				End Select
			Catch ex As Exception
			End Try
			Return errMessage
		End Function

		''' <summary>
		''' Construct the error object from the AggeregateException error that will be happened when the connectivity
		''' issue is happened. The network may have been shut down.
		''' </summary>
		''' <param name="ae">The aggregate exception</param>
		''' <returns>Formatted error string. An empty string will be returned if no error is provided in AggregateException object.</returns>
		Public Function ConstructAggregateExceptionError(ByVal ae As AggregateException) As String
			Dim errMessage As String = String.Empty
			' Only the direct inner exceptions are read, one message per line; their own inner
			' exceptions are not. An empty collection gives "".
			For Each ex As Exception In ae.InnerExceptions
				If (errMessage = String.Empty) Then
					errMessage = ex.Message
				Else
					errMessage = errMessage + vbNewLine + ex.Message
				End If
			Next
			Return errMessage
		End Function

		Public Function Encrypt(ByVal source As String) As String
			' Requests are encrypted only when this setting is on, so the client and the Web API
			' must agree on it. When it is off, the text passes through unchanged.
			If (BaseClasses.Configuration.ApplicationSettings.Current.RestfulEnforceEncryption) Then
				Dim cryptoProvider As New Crypto()
				Return cryptoProvider.Encrypt(source, False, True)
			End If
			Return source
		End Function

		Public Function Decrypt(ByVal source As String) As String
			' Controlled by the same setting as Encrypt.
			If (BaseClasses.Configuration.ApplicationSettings.Current.RestfulEnforceEncryption) Then
				Dim cryptoProvider As New Crypto()
				Return cryptoProvider.Decrypt(source, False)
			End If
			Return source
		End Function

#End Region

	End Module
End Namespace

#End Region
