' Builds keys for a record cache hashtable, where two keys match when their generated text
' matches. ToString builds that text lazily from the record id, or failing that the virtual id,
' followed by the record type name and writability and keyless markers, and caches it until a
' property setter clears it. Equals and GetHashCode both rest on that string.
Option Strict On
Imports BaseClasses.Data
Imports System.Text

Namespace Data.SqlProvider

    ' This class represents a key in a RecordCache hashtable
    <Serializable()> _
    Public Class RecordCacheHashKey
        Implements ICloneable

        Private _RecordId As KeyValue
        Public Property RecordId() As KeyValue
            Get
                Return _RecordId
            End Get
            Set(ByVal value As KeyValue)
                _RecordId = value
                ' Each setter clears the cached text; changing a property while the key sits in a
                ' hashtable also changes its hash code, so the entry is no longer found under it.
                OnPropertyChanged()
            End Set
        End Property

        Private _RecordType As Type
        Public Property RecordType() As Type
            Get
                Return _RecordType
            End Get
            Set(ByVal value As Type)
                _RecordType = value
                OnPropertyChanged()
            End Set
        End Property

        Private _IsWritable As Boolean
        Public Property IsWritable() As Boolean
            Get
                Return _IsWritable
            End Get
            Set(ByVal value As Boolean)
                _IsWritable = value
                OnPropertyChanged()
            End Set
        End Property

        Private _IsKeyless As Boolean
        Public Property IsKeyless() As Boolean
            Get
                Return _IsKeyless
            End Get
            Set(ByVal value As Boolean)
                _IsKeyless = value
                OnPropertyChanged()
            End Set
        End Property

        Private _VirtualId As String
        Public Property VirtualId() As String
            Get
                Return _VirtualId
            End Get
            Set(ByVal value As String)
                _VirtualId = value
                OnPropertyChanged()
            End Set
        End Property

        ''' <summary>
        ''' Not serialized, so a deserialized key starts with Nothing here and rebuilds its text on
        ''' the first ToString call.
        ''' </summary>
        <NonSerialized()> _
        Private _CachedToStringValue As String = Nothing
        Public Sub New()
        End Sub

        Public Sub New(bIsWritable As Boolean, bIsKeyless As Boolean, recordType As Type, _
             recordId As KeyValue, virtualId As String)

            Me.New()
            Me.IsWritable = bIsWritable
            Me.IsKeyless = bIsKeyless
            Me.RecordType = recordType
            Me.RecordId = recordId
            Me.VirtualId = virtualId
        End Sub

        Private Sub OnPropertyChanged()
            _CachedToStringValue = Nothing
        End Sub

        Public Overrides Function ToString() As String
            If (IsNothing(_CachedToStringValue)) Then
                ' RecordId wins over VirtualId; the V marker is added when VirtualId supplies the
                ' text or when both ids are Nothing, as in MyApp.CustomerROV for a read-only key
                ' with no ids, where the StringBuilder starts empty.
                If Not (IsNothing(Me.RecordId)) Then
                    _CachedToStringValue = CreateHashKeyString(Me.RecordId.ToString(), Me.RecordType, Me.IsWritable, False, Me.IsKeyless)
                ElseIf Not (IsNothing(Me.VirtualId)) Then
                    _CachedToStringValue = CreateHashKeyString(Me.VirtualId, Me.RecordType, Me.IsWritable, True, Me.IsKeyless)
                Else
                    _CachedToStringValue = CreateHashKeyString(Nothing, Me.RecordType, Me.IsWritable, True, Me.IsKeyless)
                End If
            End If

            Return _CachedToStringValue

        End Function

        ' Expensive operation - must be cached on operation
        Private Shared Function CreateHashKeyString(recordId As String, recordType As Type, isWritable As Boolean, isVirtualId As Boolean, isKeyless As Boolean) As String

            Dim hashKey As String
            ' Example: id text 42, type MyApp.Customer, writable, not virtual, not keyless gives
            ' 42MyApp.CustomerRW; virtual id tmp1, read-only, keyless gives
            ' tmp1MyApp.CustomerROV!K.
            Dim sb As New StringBuilder(recordId, 256)
            sb.Append(recordType.ToString)
            If (isWritable) Then
                sb.Append("RW")
            Else
                sb.Append("RO")
            End If

            If (isVirtualId) Then
                sb.Append("V")
            End If

            If (isKeyless) Then
                sb.Append("!K")
            End If

            hashKey = sb.ToString
            Return hashKey
        End Function

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Try
                If (IsNothing(obj)) Then
                    Return False
                ElseIf Not (GetType(RecordCacheHashKey).IsInstanceOfType(obj)) Then
                    Return False
                Else
                    Dim other As RecordCacheHashKey = DirectCast(obj, RecordCacheHashKey)
                    ' Cheap early exits; the string comparison below covers both flags as well
                    ' through the RW/RO and !K markers.
                    If (Me.IsWritable <> other.IsWritable OrElse Me.IsKeyless <> other.IsKeyless) Then
                        Return False
                    End If

                    ' Compares the two key strings, so keys with equal RecordId but different
                    ' VirtualId are equal, since VirtualId is ignored once RecordId is set.
                    If (Me.ToString() <> obj.ToString) Then
                        Return False
                    End If

                    Return True
                End If
            Catch
                Return False
            End Try
        End Function

        Public Overrides Function GetHashCode() As Integer

            Try
                ' Hashing the same text that Equals compares keeps equal keys in the same bucket.
                Return Me.ToString().GetHashCode()
            Catch
                Return -1
            End Try
        End Function

        Public Function Clone() As Object Implements ICloneable.Clone
            ' The copy starts with an empty cache and rebuilds the same text on first use.
            Return New RecordCacheHashKey(Me.IsWritable, Me.IsKeyless, Me.RecordType, Me.RecordId, Me.VirtualId)
        End Function

    End Class

End Namespace
