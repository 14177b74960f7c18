' Loads code-behind files as CodeFile objects of the language set in the application settings, and
' keeps them in a shared Hashtable cache for the session. GetCodeFile checks the cache first,
' under a key made from the trimmed, upper-cased name with ".html" and ".xml" removed. On a hit it
' resets the tab index and returns the cached object; on a miss it builds a new object and caches
' it. CreateCodeFile builds an object without caching it. RemoveCodeFile and ClearCache remove
' cache entries.
Imports System.IO
Imports GalvaVik.Designer

Namespace DesignerUI
Friend MustInherit Class CodeFileLoader

    ' Maintain a hashtable of loaded files (per session)
    Friend Shared CodeFileCache As Hashtable = New Hashtable(10)

    ' Return the requested code object
    Friend Shared Function GetCodeFile(ByVal fileName As String, Optional ByVal agressive As Boolean = True) As CodeFile
        ' Both extensions are removed wherever they occur, so " Orders.html " becomes "Orders" and
        ' its key is "ORDERS".
        fileName = fileName.Trim().Replace(".html", "").Replace(".xml", "")
        Dim page As CodeFile
        ' The key is built before any language extension is added, so "Orders" and "Orders.vb" are
        ' stored under different keys.
        Dim key As String = fileName.ToUpper(System.Globalization.CultureInfo.InvariantCulture)

        page = CType(CodeFileCache(key), CodeFile)

        If IsNothing(page) Then
            Select Case AppInfoSettings.Current.GetCodeLanguageFromString()
                Case System.Management.CodeLanguage.CSharp
                    ' In aggressive mode the ".cs" extension is added if missing, and a file that
                    ' does not exist returns Nothing without adding anything to the cache.
                    ' Otherwise the name is passed on unchanged.
                    If agressive Then
                        If Not fileName.EndsWith(".cs") Then
                            fileName += ".cs"
                        End If
                        If Not File.Exists(fileName) Then
                            Return Nothing
                        End If
                    End If
                    page = New CSharpCodeFile(fileName, True)
                Case System.Management.CodeLanguage.VB
                    If agressive Then
                        If Not fileName.EndsWith(".vb") Then
                            fileName += ".vb"
                        End If
                        If Not File.Exists(fileName) Then
                            Return Nothing
                        End If
                    End If
                    page = New VisualBasicCodeFile(fileName, True)
            End Select
            CodeFileCache.Add(key, page)
        Else
            ' A cached object is reused, so its tab index is reset before each new use.
            page.ResetTabIndex()
        End If
        Return page
    End Function ' GetCodeFile()


    ''' <summary>
    ''' This passes False to the constructor where GetCodeFile passes True, and it returns Nothing
    ''' when the language is neither C# nor VB.
    ''' </summary>
    Friend Shared Function CreateCodeFile(ByVal fileName As String) As CodeFile
        Dim page As CodeFile = Nothing
        Select Case AppInfoSettings.Current.GetCodeLanguageFromString()
            Case System.Management.CodeLanguage.CSharp
                page = New CSharpCodeFile(fileName, False)
            Case System.Management.CodeLanguage.VB
                page = New VisualBasicCodeFile(fileName, False)
        End Select
        Return page
    End Function


    ' Purge a code file from the cache
    Friend Shared Sub RemoveCodeFile(ByVal fileName As String)
        ' Unlike GetCodeFile, this does not trim the name or remove ".html" or ".xml", so the
        ' caller must pass a name that already matches the cached key's form.
        Dim key As String = fileName.ToUpper(System.Globalization.CultureInfo.InvariantCulture)
        CodeFileCache.Remove(key)
    End Sub ' RemoveCodeFile()

    ' Clear the entire cache
    Friend Shared Sub ClearCache()
        CodeFileCache.Clear()
    End Sub ' ClearCache()

End Class
End Namespace
