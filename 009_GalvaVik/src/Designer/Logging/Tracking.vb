' Buffers user-action records in memory and writes them out in batches through
' TracingUtils.LogTracingMessage. Every SaveTrack overload turns its detail into a string and
' passes it to the string-based overload. That overload stamps the time, appends the item under a
' lock on the list and flushes once five items are buffered. Sendall and EndTracking write out
' whatever remains. After EndTracking, or once SeqNo passes 300, every SaveTrack call returns
' without recording.
Imports System.Text

Namespace Designer.Logging
<System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True, Feature:="<Type encryptMsil=""no"" encryptStrings=""no""/>")> _
Public Module Tracking
    Friend ReadOnly Property IsTrackingActive() As Boolean
        Get
            Return _isTrackingActive
        End Get
    End Property
    Public Sub EndTracking()
        Sendall()
        _isTrackingActive = False
    End Sub

    ''' <summary>
    ''' Count is read under the lock. Inside, the whole buffer goes out as one trace message
    ''' and is then emptied.
    ''' </summary>
    Public Sub Sendall()
        SyncLock _trackItemList
            If _trackItemList.Count > 0 Then
                Dim s As String = GetAllTracks()
                TracingUtils.LogTracingMessage(s, True, 2)
                _trackItemList.Clear()
            End If
        End SyncLock
    End Sub

    'Track Item based
    Public Sub SaveTrack(ByVal location As String, ByVal action As TrackItem.UserAction, ByVal detail As String)

        If _isTrackingActive = False Then Return

        ' Enum.GetName gives the declared member name of the value, or Nothing if the value has no
        ' named member.
        Dim strAction As String = [Enum].GetName(GetType(TrackItem.UserAction), action)
        SaveTrack(location, strAction, detail)

    End Sub
    Public Sub SaveTrack(ByVal location As String, ByVal action As TrackItem.UserAction, ByVal detail As System.Collections.ArrayList)

        If _isTrackingActive = False Then Return

        Dim strAction As String = [Enum].GetName(GetType(TrackItem.UserAction), action)

        Dim strBuilder As StringBuilder = New StringBuilder
        If IsNothing(detail) = False Then

            ' Each entry is followed by " ; ", so {"a","b"} becomes "a ; b ; ", and a Nothing list
            ' gives an empty detail.
            For Each item As String In detail
                strBuilder.Append(item)
                strBuilder.Append(" ; ")
            Next
        End If

        SaveTrack(location, strAction, strBuilder.ToString)

    End Sub
    Public Sub SaveTrack(ByVal location As String, ByVal action As TrackItem.UserAction, ByVal detail As List(Of String))
        If _isTrackingActive = False Then Return
        Dim strAction As String = [Enum].GetName(GetType(TrackItem.UserAction), action)

        Dim strBuilder As StringBuilder = New StringBuilder
        If IsNothing(detail) = False Then

            For Each item As String In detail
                strBuilder.Append(item)
                strBuilder.Append(" ; ")
            Next
        End If

        SaveTrack(location, strAction, strBuilder.ToString)

    End Sub
    Public Sub SaveTrack(ByVal location As String, ByVal action As String, ByVal detail As String)

        If _isTrackingActive = False Then Return

        ' Once SeqNo exceeds _maxSeqNo (300), the buffer is flushed and tracking is switched off,
        ' so this call and all later ones drop their item.
        If SeqNo > _maxSeqNo Then
            EndTracking()
            Return
        End If


        Dim item As TrackItem = New TrackItem
        item.ETime = Now
        item.Location = location
        item.Action = action
        item.Detail = detail

        SyncLock _trackItemList
            _trackItemList.Add(item)

            ' Five items (_maxTackLength) trigger a flush. Serializing, logging and clearing all
            ' happen inside the lock, so no item added by another thread is lost between
            ' GetAllTracks and Clear.
            If _trackItemList.Count >= _maxTackLength Then
                Dim s As String = GetAllTracks()
                TracingUtils.LogTracingMessage(s, True, 2)
                _trackItemList.Clear()
            End If
        End SyncLock
    End Sub
    Private Function GetAllTracks() As String
        Dim str As StringBuilder = New StringBuilder()
        For Each item As TrackItem In _trackItemList
            str.Append(SerializeTrack(item))
        Next
        ' Each serialized item starts with "|", so dropping the first character leaves "|" only
        ' between items, as in "1,...|2,...". The list must not be empty, which both callers
        ' ensure, because Remove on an empty builder would throw.
        str.Remove(0, 1)
        Return str.ToString()
    End Function

    Private Function SerializeTrack(ByVal item As TrackItem) As String
        Dim str As New StringBuilder
        str.Append("|")
        str.Append(item.ItemNo)
        str.Append(",")
        str.Append([Format](item.ETime, "MM/dd/yyyy HH:mm:ss:ff"))
        str.Append(",")
        str.Append(item.Location)
        str.Append(",")
        str.Append(item.Action)
        str.Append(",")
        str.Append(RemoveSepChars(item.Detail))

        Return str.ToString()
    End Function
    Private Function RemoveSepChars(ByVal str As String) As StringBuilder
        Dim tStr As StringBuilder = New StringBuilder(str)

        ' Detail is wrapped in double quotes with inner quotes doubled, so commas inside it stay
        ' in one field: He said "hi" becomes "He said ""hi""".
        tStr.Replace("""", """""")
        tStr.Insert(0, """")
        tStr.Append("""")

        Return tStr
    End Function

    Private _trackItemList As List(Of TrackItem) = New List(Of TrackItem)
    Friend SeqNo As Integer = 0
    Private _maxTackLength As Integer = 5

    Private _maxSeqNo As Integer = 300
    Private _isTrackingActive As Boolean = True

End Module
End Namespace
