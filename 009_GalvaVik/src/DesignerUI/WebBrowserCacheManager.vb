' Removes entries from the WinINet URL cache whose address contains a key derived from a given
' page URL. DeleteCacheForUrl walks the cache with FindFirstUrlCacheEntry and
' FindNextUrlCacheEntry, reading each entry into an unmanaged buffer that grows whenever an entry
' needs more room. It deletes each entry whose lowercased URL contains the key. The buffer and the
' enumeration handle are released in a Finally block. The nested WebBrowserCacheUtils class holds
' the wininet.dll declarations and the entry structure layout they use.
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.ComTypes

Namespace DesignerUI
    Class WebBrowserCacheManager


        Const CACHEGROUP_SEARCH_ALL As Integer = &H0
        Const CACHEGROUP_FLAG_FLUSHURL_ONDELETE As Integer = &H2
        ''' <summary>
        ''' Win32 error codes, compared against Marshal.GetLastWin32Error; those values are kept
        ''' only because the imports set SetLastError.
        ''' </summary>
        Const ERROR_FILE_NOT_FOUND As Integer = &H2
        Const ERROR_NO_MORE_ITEMS As Integer = &H103
        ''' <summary>
        ''' Returns False if the first probe finds an empty cache, if the second FindFirst call
        ''' fails, or if an exception occurs; otherwise it returns True. The result does not depend
        ''' on whether any entry matched or was deleted, since returnValue is never returned.
        ''' </summary>
        Friend Shared Function DeleteCacheForUrl(ByVal url As String) As Boolean


            Dim entryHandle As IntPtr = IntPtr.Zero
            Dim lpCacheEntry As IntPtr = IntPtr.Zero

            Dim lastAccessTime As Long = CLng(0)
            Dim lpdwCacheEntryInfoBufferSize As Integer = 0
            Dim lpdwCacheEntryInfoBufferSizeInitial As Integer = 0
            Dim lpCacheEntryInfo As WebBrowserCacheUtils.INTERNET_CACHE_ENTRY_INFOA
            Dim returnValue As Boolean = False

            Try
                ' Called first with no buffer and a size of 0 so the API reports the buffer size
                ' the first entry needs; ERROR_NO_MORE_ITEMS here means the cache has no entries.
                entryHandle = WebBrowserCacheUtils.FindFirstUrlCacheEntry(1,
                                                                IntPtr.Zero,
                                                                lpdwCacheEntryInfoBufferSize)
                If (entryHandle.Equals(IntPtr.Zero) And
                    (ERROR_NO_MORE_ITEMS.Equals(Marshal.GetLastWin32Error()))) Then
                    Return False
                End If

                ' The capacity is kept apart because each API call overwrites the size argument;
                ' it is restored before every FindNext call.
                lpdwCacheEntryInfoBufferSizeInitial = lpdwCacheEntryInfoBufferSize
                lpCacheEntry = Marshal.AllocHGlobal(lpdwCacheEntryInfoBufferSizeInitial)
                entryHandle = WebBrowserCacheUtils.FindFirstUrlCacheEntry(1,
                                                                          lpCacheEntry,
                                                                          lpdwCacheEntryInfoBufferSize)
                If (entryHandle.Equals(IntPtr.Zero)) Then
                    Return False
                End If

                Dim searchTerm As String = url.ToLower(System.Globalization.CultureInfo.InvariantCulture)
                Dim stripString As String = "_temp_1.aspx?URL="
                ' The marker is lowercased too, so that IndexOf compares it with the lowercased
                ' URL.
                stripString = stripString.ToLower(System.Globalization.CultureInfo.InvariantCulture)
                Dim start As Integer = searchTerm.IndexOf(stripString)
                Dim length As Integer = stripString.Length

                Dim searchUrl As String = searchTerm
                ' If the marker is absent, the whole lowercased URL is kept, and the ".aspx"
                ' truncation below still applies to it.
                If start >= 0 Then searchUrl = searchTerm.Substring(start + length)
                start = searchUrl.IndexOf(".aspx")
                If start >= 0 Then
                    searchUrl = searchUrl.Substring(0, start + 5)
                Else
                    ' With no ".aspx" but an ".ascx", the key falls back to the full lowercased
                    ' URL; with neither, the stripped remainder is used as it stands.
                    If searchUrl.IndexOf(".ascx") >= 0 Then
                        searchUrl = searchTerm
                    End If
                End If

                Do
                    lpCacheEntryInfo = CType(Marshal.PtrToStructure(lpCacheEntry, GetType(WebBrowserCacheUtils.INTERNET_CACHE_ENTRY_INFOA)), WebBrowserCacheUtils.INTERNET_CACHE_ENTRY_INFOA)
                    lpdwCacheEntryInfoBufferSize = lpdwCacheEntryInfoBufferSizeInitial
                    ' The source-URL pointer follows the 4-byte size field, which puts it at
                    ' offset IntPtr.Size in both 32-bit and 64-bit layouts.
                    Dim sourceUrlName As IntPtr = Marshal.ReadIntPtr(lpCacheEntry, IntPtr.Size)
                    Dim cacheUrl As String = Marshal.PtrToStringAnsi((sourceUrlName)).ToLower(System.Globalization.CultureInfo.InvariantCulture)
                    ' A substring match deletes every entry that contains the key, such as
                    ' query-string variants. An exact match ends the search, so entries after it
                    ' are not examined.
                    If cacheUrl.Contains(searchUrl) Then
                        returnValue = WebBrowserCacheUtils.DeleteUrlCacheEntry(sourceUrlName)
                        If (cacheUrl = searchUrl) Then
                            Exit Do
                        End If
                    End If

                    returnValue = WebBrowserCacheUtils.FindNextUrlCacheEntry(entryHandle, lpCacheEntry, lpdwCacheEntryInfoBufferSize)
                    ' The normal end of the enumeration.
                    If (Not returnValue And
                    (ERROR_NO_MORE_ITEMS.Equals(Marshal.GetLastWin32Error()))) Then
                        Exit Do
                    End If

                    ' A too-small buffer makes the API fail and report the size it needs; the
                    ' buffer is grown to that size and the same entry is fetched again.
                    If (Not returnValue And
                        lpdwCacheEntryInfoBufferSize > lpdwCacheEntryInfoBufferSizeInitial) Then
                        lpdwCacheEntryInfoBufferSizeInitial = lpdwCacheEntryInfoBufferSize
                        Dim tIntPtr As IntPtr = New IntPtr(lpdwCacheEntryInfoBufferSizeInitial)
                        ' ReAllocHGlobal may move the block, so the returned pointer replaces the
                        ' old one.
                        lpCacheEntry = Marshal.ReAllocHGlobal(lpCacheEntry, tIntPtr)
                        returnValue = WebBrowserCacheUtils.FindNextUrlCacheEntry(entryHandle,
                                                                                lpCacheEntry,
                                                                                lpdwCacheEntryInfoBufferSize)
                    End If
                Loop
                ' Zeroing the pointer after the free keeps the Finally block from freeing it a
                ' second time.
                Marshal.FreeHGlobal(lpCacheEntry)
                lpCacheEntry = IntPtr.Zero
            Catch ex As Exception
                Return False
            Finally
                ' Runs on the early returns and on exceptions too, so the buffer and the
                ' enumeration handle are released on every path.
                If Not lpCacheEntry.Equals(IntPtr.Zero) Then Marshal.FreeHGlobal(lpCacheEntry)
                If Not entryHandle.Equals(IntPtr.Zero) Then WebBrowserCacheUtils.FindCloseUrlCache(entryHandle)
            End Try

            Return True

        End Function

        Private Class WebBrowserCacheUtils
            ''' <summary>
            ''' Explicit offsets with 4-byte pointers and a total size of 80 follow the 32-bit
            ''' native layout; dwReserved and dwExemptDelta share offset 76, mirroring the native
            ''' union.
            ''' </summary>
            <StructLayout(LayoutKind.Explicit, Size:=80)> _
            Friend Structure INTERNET_CACHE_ENTRY_INFOA
                <FieldOffset(0)> Public dwStructSize As UInteger
                <FieldOffset(4)> Public lpszSourceUrlName As IntPtr
                <FieldOffset(8)> Public lpszLocalFileName As IntPtr
                <FieldOffset(12)> Public CacheEntryType As UInteger
                <FieldOffset(16)> Public dwUseCount As UInteger
                <FieldOffset(20)> Public dwHitRate As UInteger
                <FieldOffset(24)> Public dwSizeLow As UInteger
                <FieldOffset(28)> Public dwSizeHigh As UInteger
                <FieldOffset(32)> Public LastModifiedTime As System.Runtime.InteropServices.ComTypes.FILETIME
                <FieldOffset(40)> Public ExpireTime As System.Runtime.InteropServices.ComTypes.FILETIME
                <FieldOffset(48)> Public LastAccessTime As System.Runtime.InteropServices.ComTypes.FILETIME
                <FieldOffset(56)> Public LastSyncTime As System.Runtime.InteropServices.ComTypes.FILETIME
                <FieldOffset(64)> Public lpHeaderInfo As IntPtr
                <FieldOffset(68)> Public dwHeaderInfoSize As UInteger
                <FieldOffset(72)> Public lpszFileExtension As IntPtr
                <FieldOffset(76)> Public dwReserved As UInteger
                <FieldOffset(76)> Public dwExemptDelta As UInteger
            End Structure

            ''' <summary>
            ''' The A-suffixed entry points work with ANSI strings, which is why cache URLs are read
            ''' back with PtrToStringAnsi.
            ''' </summary>
            <DllImport("wininet.dll", EntryPoint:="FindFirstUrlCacheEntryA", _
                CharSet:=CharSet.Auto, SetLastError:=True, _
            CallingConvention:=CallingConvention.StdCall)> Public Shared Function FindFirstUrlCacheEntry _
                (<MarshalAs(UnmanagedType.LPStr)> ByVal lpszUrlSearchPattern As String, _
                ByVal lpFirstCacheEntryInfo As IntPtr, ByRef lpdwFirstCacheEntryInfoBufferSize As Integer) As IntPtr
            End Function

            <DllImport("wininet.dll", EntryPoint:="FindNextUrlCacheEntryA", _
                CharSet:=CharSet.Auto, SetLastError:=True, _
            CallingConvention:=CallingConvention.StdCall)> Public Shared Function FindNextUrlCacheEntry _
                (ByVal hFind As IntPtr, ByVal lpNextCacheEntryInfo As IntPtr, ByRef lpdwNextCacheEntryInfoBufferSize As Integer) As Boolean
            End Function

            <DllImport("wininet.dll", EntryPoint:="DeleteUrlCacheEntryA", _
                CharSet:=CharSet.Auto, SetLastError:=True, _
            CallingConvention:=CallingConvention.StdCall)> Public Shared Function DeleteUrlCacheEntry _
                (ByVal lpszUrlName As IntPtr) As Boolean
            End Function

            <DllImport("wininet.dll", EntryPoint:="FindCloseUrlCache", _
                SetLastError:=True, _
            CallingConvention:=CallingConvention.StdCall)> Public Shared Function FindCloseUrlCache _
                (ByVal hEnumHandle As IntPtr) As Boolean
            End Function

        End Class

    End Class

End Namespace
