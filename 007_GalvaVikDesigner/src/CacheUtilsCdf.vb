' Caches component definition objects per file path in the cache manager named "Component
' Definition Object", so repeated GetComponentDefinition calls for one path reuse a single object.
' On a miss, or when an entry has expired, it builds a new definition from the path. It stores the
' definition with a file dependency on that file, so a change on disk expires the entry and the
' next read rebuilds it. RemoveComponentDefinition drops the entry and passes the path to
' CacheUtilsCommon.RemoveFile, while Flush empties the whole cache manager.
Imports BaseClasses.Utils
Imports Microsoft.Practices.EnterpriseLibrary.Caching
Imports Microsoft.Practices.EnterpriseLibrary.Caching.Expirations

Public NotInheritable Class CacheUtilsCdf

    Private Shared _CM As CacheManager
    Private Shared ReadOnly Lock = New Object()

    Private Sub New()
    End Sub

    Private Shared ReadOnly Property CM() As CacheManager
        Get
            ' Resolved from configuration on first use; every later call reuses the stored
            ' instance.
            If IsNothing(_CM) Then
                _CM = CacheFactory.GetCacheManager("Component Definition Object")
            End If
            Return _CM
        End Get
    End Property

    Private Shared Function GetItem(ByVal key As String, ByVal bCheckExpirations As Boolean) As CacheItem
        Dim citem As CacheItem = CM.GetItem(key)
        If (bCheckExpirations) Then
            If IsHasExpired(citem) Then
                Return Nothing
            End If
        End If
        Return citem
    End Function

    'kind of like GetItem but this returns the cached object
    Private Shared Function GetData(ByVal key As String, ByVal bCheckExpirations As Boolean) As Object
        Dim citem As CacheItem = CM.GetItem(key)
        ' An expired entry is removed as well as hidden, so it is not left in the cache. A missing
        ' entry does not count as expired and falls through to the Nothing check below.
        If (bCheckExpirations) Then
            If IsHasExpired(citem) Then
                Try
                    CM.Remove(key)
                Catch ex As Exception
                    'not a problem don't care i tried to remove it.  must have already been removed.
                End Try

                Return Nothing
            End If
        End If
        If IsNothing(citem) Then
            Return Nothing
        End If
        Return citem.Value
    End Function


    Private Shared Function RemoveItem(ByVal key As String) As Boolean
        ' Passes False so that an entry which has expired but is still stored is found and removed
        ' too; the result tells whether anything was there.
        If Not IsNothing(GetItem(key, False)) Then
            CM.Remove(key)
            Return True
        End If
        Return False
    End Function


    'expiration checking 
    Private Shared Function IsHasExpired(ByVal citem As CacheItem) As Boolean
        If IsNothing(citem) Then
            Return False
        End If
        If citem.HasExpired() Then
            Return True
        End If
        Return False
    End Function

    'create keys
    Private Shared Function CreateKeyForComponentDefinition(ByVal filePath As String) As String
        ' The key uses the path as given, while AddCacheItem watches the full path, so a relative
        ' and an absolute spelling of the same file get separate entries.
        Return "ComponentDefinition:" & StringUtils.InvariantLCase(filePath)
    End Function


    'add and get the component definition from cache
    Private Shared Function GetCachedComponentDefinition(ByVal key As String) As Cdf.ComponentDefinition
        Return GetData(key, True)
    End Function

    Private Shared Sub AddCacheItem(ByVal key As String, ByVal item As Cdf.ComponentDefinition, ByVal filePath As String)
        filePath = System.IO.Path.GetFullPath(filePath)
        Dim dep As New FileDependency(filePath)
        Dim expirations As ICacheItemExpiration() = {dep}
        ' Add replaces any item already stored under the same key.
        CM.Add(key, item, CacheItemPriority.Normal, Nothing, expirations)
    End Sub

    Private Shared Function CreateComponentDefinition(ByVal filePath As String) As Cdf.ComponentDefinition
        Return New Cdf.ComponentDefinition(filePath)
    End Function

    'provide the public interface
    Public Shared Function GetComponentDefinition(ByVal filePath As String) As Cdf.ComponentDefinition
        Dim key As String = CreateKeyForComponentDefinition(filePath)
        Dim definition As Cdf.ComponentDefinition = GetCachedComponentDefinition(key)
        ' A cached value of Nothing counts as a miss, so in that case a definition is built and
        ' stored here.
        If IsNothing(definition) Then
            definition = CreateComponentDefinition(filePath)
            AddCacheItem(key, definition, filePath)
        End If
        Return definition
    End Function

    Shared Sub Flush()
        CM.Flush()
    End Sub


    Shared Sub RemoveComponentDefinition(ByVal filePath As String)
        Dim key As String = CreateKeyForComponentDefinition(filePath)
        RemoveItem(key)
        Call CacheUtilsCommon.RemoveFile(filePath)
    End Sub

End Class
