' Uninstantiable holder whose obsolete shared getFile simply returns CacheUtils.GetFile for the
' file name.
Namespace Designer
Friend Class CachedFile
    Private Sub New()

    End Sub

    <System.Obsolete("This method will be removed from future versions. Use CommonUtils.ReadTextFile instead.", False)> _
    Friend Shared Function getFile(ByVal filename As String) As String
        Return CacheUtils.GetFile(filename)
    End Function
End Class
End Namespace
