' Caches file contents in the Enterprise Library cache manager configured as "Default File", keyed
' by path, so repeated reads of the same file skip the disk. GetFile is the main path: it asks
' GetData for an unexpired entry, falls back to SharedUtils.GetFileContent on a miss, and stores
' the text through AddCacheItem with a FileDependency so the entry expires when the file changes.
' The nested CacheManager holds the one lazily created manager that every read, add, remove and
' flush goes through. When ISEXTBUILD is defined, Add and Flush compile to empty bodies, so
' nothing is stored and every GetFile call reads from disk.
Imports Microsoft.Practices.EnterpriseLibrary.Caching
Imports Microsoft.Practices.EnterpriseLibrary.Caching.Expirations

Public NotInheritable Class CacheUtilsCommon

    Private Sub New()
    End Sub

    Private Shared ReadOnly Lock As New Object

    ''' <summary>
    ''' Holds the shared Enterprise Library manager; this nested class has the same name as the
    ''' library's CacheManager type, so the library type is spelled out in full below.
    ''' </summary>
    Public Class CacheManager
        Private Shared _defaultFileCache As Microsoft.Practices.EnterpriseLibrary.Caching.CacheManager

        ''' <summary>
        ''' Creates the manager from the "Default File" configuration entry on the first call and
        ''' returns that same instance on later calls.
        ''' </summary>
        Friend Shared Function GetCacheManager() As Microsoft.Practices.EnterpriseLibrary.Caching.CacheManager
            If IsNothing(_defaultFileCache) Then
                _defaultFileCache = CacheFactory.GetCacheManager("Default File")
            End If

            Return _defaultFileCache
        End Function

        ''' <summary>
        ''' Flushes only a manager that already exists, so calling this before any cache access does
        ''' not load the cache configuration.
        ''' </summary>
        Friend Shared Sub Flush()
#If Not ISEXTBUILD Then
            If Not (_defaultFileCache Is Nothing) Then
                _defaultFileCache.Flush()
            End If
#End If
        End Sub

    End Class

    Friend Shared Function GetItem(ByVal filepath As String) As CacheItem
        Return CacheManager.GetCacheManager().GetItem(filepath)
    End Function

    Friend Shared Sub Remove(ByVal filepath As String)
        CacheManager.GetCacheManager().Remove(filepath)
    End Sub

    ''' <summary>
    ''' Stores value under filepath with no refresh action; the expirations decide when HasExpired
    ''' becomes true. Under ISEXTBUILD the call does nothing.
    ''' </summary>
    Public Shared Sub Add(ByVal filepath As String, ByVal value As Object, ByVal scavengingPriority As CacheItemPriority, ByVal ParamArray expirations() As ICacheItemExpiration)
#If Not ISEXTBUILD Then
        CacheManager.GetCacheManager().Add(filepath, value, scavengingPriority, Nothing, expirations)
#End If
    End Sub

    ''' <summary>
    ''' Unlike GetData, an expired item found here is reported as Nothing but stays in the cache.
    ''' </summary>
    Private Shared Function GetItem(ByVal filepath As String, ByVal bCheckExpirations As Boolean) As CacheItem
        Dim cacheItem As CacheItem = GetItem(filepath)
        If bCheckExpirations Then
            If IsHasExpired(cacheItem) Then
                Return Nothing
            End If
        End If
        Return cacheItem
    End Function

    ''' <summary>
    ''' Expired entries are evicted on read, and a failure while removing is ignored because the
    ''' caller gets Nothing either way and will reload. A missing key skips the expiry branch, since
    ''' IsHasExpired treats Nothing as not expired, and returns Nothing at the next check.
    ''' </summary>
    Private Shared Function GetData(ByVal filepath As String, ByVal bCheckExpirations As Boolean) As Object
        Dim citem As CacheItem = GetItem(filepath)
        If bCheckExpirations Then
            If IsHasExpired(citem) Then
                Try
                    Remove(filepath)
                Catch ex As Exception

                End Try
                Return Nothing
            End If
        End If

        If IsNothing(citem) Then
            Return Nothing
        End If

        Return citem.Value
    End Function

    Private Shared Function RemoveItem(ByVal filepath As String) As Boolean

        ' Expiry is not checked, so an expired entry still counts as present and is removed; the
        ' result is True only when an entry existed.
        Dim citem As CacheItem = GetItem(filepath, False)
        If IsNothing(citem) = False Then
            Remove(filepath)
            Return True
        Else
            Return False
        End If

    End Function

    Private Shared Function IsHasExpired(ByVal citem As CacheItem) As Boolean
        If IsNothing(citem) Then
            Return False
        End If

        If citem.HasExpired Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Shared Sub Flush()
        CacheManager.Flush()
    End Sub

#Region " XmlDocument "
    Private Shared Function CreateKeyForXmlDocument(ByVal definitionString As String) As String
        Return "XmlDocument:" & definitionString
    End Function

    'returns a reference to the xmlDocument in the Cache
    Private Shared Function GetCachedXmlDocument(ByVal filepath As String) As Xml.XmlDocument
        Dim xmlDoc As Xml.XmlDocument = GetData(filepath, True)
        Return xmlDoc
    End Function

    'constructs a new xmlDocument based on the specified xml string
    Private Shared Function CreateXmlDocument(ByVal xmlString As String) As Xml.XmlDocument
        Dim theXmlDoc = New Xml.XmlDocument
        ' With no resolver, external DTDs and entities referenced by the string are not fetched
        ' during LoadXml.
        theXmlDoc.XmlResolver = Nothing
        theXmlDoc.LoadXml(xmlString)
        Return theXmlDoc
    End Function

    'Get a XmlDocument containing the xml string specified.
    Public Shared Function GetXmlDocument(ByVal xmlString As String, ByVal bGetClonedNode As Boolean) As Xml.XmlDocument
        ' Parses xmlString into a new document on every call; malformed input raises an
        ' XmlException from LoadXml.
        Return CreateXmlDocument(xmlString)
    End Function

#End Region

    Private Shared Function GetCachedFile(ByVal filepath As String) As String
        Return GetData(filepath, True)
    End Function

    Private Shared Sub AddCacheItem(ByVal filepath As String, ByVal item As String)
        ' The key is made absolute so the FileDependency watches the same file the key names; a
        ' relative path such as "src\a.vb" becomes the full path under the current directory.
        filepath = System.IO.Path.GetFullPath(filepath)
        Dim expiration As ICacheItemExpiration = _
                New FileDependency(filepath)
        ' Normal priority lets the scavenger drop this entry before higher-priority entries when
        ' the cache fills.
        Add(filepath, item, CacheItemPriority.Normal, expiration)
    End Sub

    Private Shared Function CreateFileContent(ByVal filePath As String) As String
        Return SharedUtils.GetFileContent(filePath)
    End Function

    ''' <summary>
    ''' A path qualifies when its immediate folder is named "Data Access Layer" in any letter case
    ''' and its extension is exactly ".xml"; the extension match is case-sensitive, so "Orders.XML"
    ''' returns False.
    ''' </summary>
    Friend Shared Function IsTbfFile(ByVal filepath As String) As Boolean
        If filepath = "" Then
            Return False
        End If
        Dim fileinfo As New System.IO.FileInfo(filepath)
        If fileinfo.Directory.Name.ToLower() = "data access layer" AndAlso fileinfo.Extension = ".xml" Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Returns "" for an empty path and Nothing when the content cannot be read; otherwise the
    ''' text, taken from the cache when an unexpired entry exists.
    ''' </summary>
    Public Shared Function GetFile(ByVal filePath As String) As String
        If filePath = "" Then
            Return ""
        End If

        'read from cache
        Dim contents As String = GetCachedFile(filePath)

        If IsNothing(contents) Then

            'read from file
            contents = CreateFileContent(filePath)

            If contents Is Nothing Then
                Return Nothing
            End If

            'cache the file
            Dim ext As String = System.IO.Path.GetExtension(filePath).ToLower
            ' Only these extensions are cached, matched after lowering case so "Page.ASPX"
            ' qualifies; for example "C:\proj\Data Access Layer\Orders.xml" is read but not
            ' stored, while "C:\proj\App\web.xml" is stored.
            Select Case ext
                Case ".vb", ".cs", ".aspx", ".ascx", ".xml"
                    'Don't add tbf file to cache
                    If Not IsTbfFile(filePath) Then
                        AddCacheItem(filePath, contents)
                    End If
            End Select
        End If
        Return contents
    End Function

    Public Shared Sub RemoveFile(ByVal filePath As String)
        ' The Boolean from RemoveItem is discarded, so removing a path that was never cached is
        ' accepted silently.
        RemoveItem(filePath)
    End Sub

End Class
