' Stand-in for Microsoft.Practices.EnterpriseLibrary.Caching (CacheFactory, CacheManager, CacheItem,
' CacheItemPriority, ICacheItemExpiration): an in-memory cache per named
' manager whose items expire through the expirations they are added with.
Namespace Microsoft.Practices.EnterpriseLibrary.Caching

    Public Enum CacheItemPriority
        Normal = 2
    End Enum

    Public Interface ICacheItemExpiration
        Function HasExpired() As Boolean
    End Interface

    ''' <summary>Kept with an item for its owner; the stand-in never refreshes.</summary>
    Public Interface ICacheItemRefreshAction
    End Interface

    Public Class CacheItem
        Private ReadOnly _value As Object
        Private ReadOnly _expirations As ICacheItemExpiration()

        Public Sub New(ByVal value As Object, ByVal expirations As ICacheItemExpiration())
            _value = value
            _expirations = If(expirations, New ICacheItemExpiration() {})
        End Sub

        Public ReadOnly Property Value() As Object
            Get
                Return _value
            End Get
        End Property

        ''' <summary>True as soon as one of the item's expirations has expired.</summary>
        Public Function HasExpired() As Boolean
            For Each expiration As ICacheItemExpiration In _expirations
                If expiration IsNot Nothing AndAlso expiration.HasExpired() Then
                    Return True
                End If
            Next
            Return False
        End Function
    End Class

    Public Class CacheManager
        Private ReadOnly _items As New Dictionary(Of String, CacheItem)(StringComparer.Ordinal)
        Private ReadOnly _lock As New Object

        Public Sub Add(ByVal key As String, ByVal value As Object, ByVal scavengingPriority As CacheItemPriority, _
                       ByVal refreshAction As ICacheItemRefreshAction, ByVal ParamArray expirations As ICacheItemExpiration())
            If key Is Nothing Then Throw New ArgumentNullException("key")
            SyncLock _lock
                _items(key) = New CacheItem(value, expirations)
            End SyncLock
        End Sub

        ''' <summary>The stored item, expired or not, or Nothing for a key that is not cached.</summary>
        Public Function GetItem(ByVal key As String) As CacheItem
            Dim item As CacheItem = Nothing
            SyncLock _lock
                _items.TryGetValue(key, item)
            End SyncLock
            Return item
        End Function

        Public Sub Remove(ByVal key As String)
            SyncLock _lock
                _items.Remove(key)
            End SyncLock
        End Sub

        Public Sub Flush()
            SyncLock _lock
                _items.Clear()
            End SyncLock
        End Sub
    End Class

    ''' <summary>One cache manager per configured name, made on first request.</summary>
    Public NotInheritable Class CacheFactory
        Private Shared ReadOnly _managers As New Dictionary(Of String, CacheManager)(StringComparer.OrdinalIgnoreCase)

        Private Sub New()
        End Sub

        Public Shared Function GetCacheManager(ByVal cacheManagerName As String) As CacheManager
            SyncLock _managers
                Dim manager As CacheManager = Nothing
                If Not _managers.TryGetValue(If(cacheManagerName, ""), manager) Then
                    manager = New CacheManager()
                    _managers(If(cacheManagerName, "")) = manager
                End If
                Return manager
            End SyncLock
        End Function
    End Class

End Namespace
