' Keeps an ordered list of page requests with the oldest first, and treats the last entry as the
' current request. LogRequest appends a RequestInfo snapshot of each page. A request for the
' current path replaces the last entry only when its query differs, and is dropped when path and
' query both match. RemoveRequests trims from the end, and the getters read the tail of the list
' or copy the whole list. RequestInfo records the page's URL, referrer, execution path, postback
' flag and creation time.
Option Strict On
Option Explicit On

Imports BaseClasses.Utils
Namespace Web

Public Class SessionNavigationHistory

	Private _Requests As New ArrayList(100)
	Private ReadOnly Property Requests As ArrayList
		Get
			Return _Requests
		End Get
	End Property

	''' <summary>
	''' Example: if the current entry is /a.aspx?x=1, then /b.aspx is appended and /a.aspx?x=2
	''' replaces the last entry. A second /a.aspx?x=1, such as a postback, leaves the list
	''' unchanged.
	''' </summary>
	Public Sub LogRequest(p As System.Web.UI.Page)
		Dim currentReq As RequestInfo = Me.GetCurrentRequest
		Dim NewReq As New RequestInfo(p)
		If IsNothing(currentReq) OrElse currentReq._Url.AbsolutePath <> NewReq._Url.AbsolutePath Then
			Me.Requests.Add(NewReq)
		
		Else
			If currentReq._Url.PathAndQuery <> NewReq._Url.PathAndQuery Then
				RemoveRequests(1)
				Me.Requests.Add(NewReq)
				End If
		End If
	End Sub

	''' <summary>
	''' Clamps the start index at zero, so a count larger than the list empties it. With 3 entries
	''' and a count of 5, startIndex is 0 and all 3 are removed. A count of zero or less does
	''' nothing.
	''' </summary>
	Public Sub RemoveRequests(count As Integer)
		If count > 0 Then
			Dim startIndex As Integer = Math.Max(0, Requests.Count - count)
			Me.Requests.RemoveRange(startIndex, Requests.Count - startIndex)
		End If
	End Sub

	Public Function GetRequestHistory() As RequestInfo()
		Return CType(Me.Requests.ToArray(GetType(RequestInfo)), RequestInfo())
	End Function

	Public Function GetCurrentRequest() As RequestInfo
		If Me.Requests.Count > 0 Then
			Return CType(Me.Requests(Me.Requests.Count - 1), RequestInfo)
		Else
			Return Nothing
		End If
	End Function

	''' <summary>
	''' Returns the entry just before the current one, or Nothing when fewer than two are logged.
	''' </summary>
	Public Function GetPreviousRequest() As RequestInfo
		If Me.Requests.Count > 1 Then
			Return CType(Me.Requests(Me.Requests.Count - 2), RequestInfo)
		Else
			Return Nothing
		End If
	End Function

	''' <summary>
	''' Matches on path plus query only, so time, referrer and postback flag play no part.
	''' </summary>
	Public Function ContainsRequest(requestInfo As RequestInfo) As Boolean
		For Each r As RequestInfo In Me.Requests
			If StringUtils.InvariantEquals(r._Url.PathAndQuery, requestInfo._Url.PathAndQuery, True) Then
				Return True
			End If
		Next
		Return False
	End Function

    Public Class RequestInfo
        <CLSCompliant(False)>
        Public _Url As Uri
        <CLSCompliant(False)>
        Public _UrlReferrer As Uri

        <CLSCompliant(False)>
        Public _CurrentExecutionFilePath As String

        <CLSCompliant(False)>
        Public _IsPostBack As Boolean

        <CLSCompliant(False)>
        Public _RequestTime As DateTime = DateTime.Now
        Public Sub New(p As System.Web.UI.Page)
            If Not IsNothing(p.Request) Then
                _Url = p.Request.Url
                _UrlReferrer = p.Request.UrlReferrer
                _CurrentExecutionFilePath = p.Request.CurrentExecutionFilePath

            End If
            _IsPostBack = p.IsPostBack
        End Sub

        ''' <summary>
        ''' Two snapshots are equal only when the postback flag, creation time, URL, referrer and
        ''' execution path all match. Any exception during the comparison yields False.
        ''' </summary>
        Public Shadows Function Equals(obj As Object) As Boolean
            Try
                If IsNothing(obj) Then
                    Return False
                End If
                If Not GetType(RequestInfo).IsInstanceOfType(obj) Then
                    Return False
                End If
                Dim r As RequestInfo = DirectCast(obj, RequestInfo)
                If (Me._IsPostBack <> r._IsPostBack) Then
                    Return False
                End If
                If (Me._RequestTime <> r._RequestTime) Then
                    Return False
                End If
                If (IsNothing(Me._Url) AndAlso Not IsNothing(r._Url)) Then
                    Return False
                End If
                If (Not Me._Url.Equals(r._Url)) Then
                    Return False
                End If
                If (IsNothing(Me._UrlReferrer) AndAlso Not IsNothing(r._UrlReferrer)) Then
                    Return False
                End If
                If (Not Object.Equals(Me._UrlReferrer, r._UrlReferrer)) Then
                    Return False
                End If
                If (Me._CurrentExecutionFilePath <> r._CurrentExecutionFilePath) Then
                    Return False
                End If
                Return True
            Catch
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Hashes only the creation time. Equals also requires that value to match, so equal
        ''' snapshots give equal hashes.
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer
            Dim i As Integer
            Try
                i = Me._RequestTime.GetHashCode
            Catch
                i = -1
            End Try
            Return i
        End Function
    End Class

End Class

End Namespace
