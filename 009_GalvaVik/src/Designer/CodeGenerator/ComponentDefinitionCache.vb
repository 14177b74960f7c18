Namespace Designer.CodeGenerator

    ''' <summary>
    ''' The component definitions the generators read, through the designer's component definition
    ''' cache (CacheUtilsCdf): a file is parsed once and read again only after it changed on disk.
    ''' </summary>
    Friend NotInheritable Class ComponentDefinitionCache

        Private Sub New()
        End Sub

        ''' <summary>With reload the cached copy is dropped and the file is read afresh.</summary>
        Friend Shared Function GetComponentDefinition(ByVal filePath As String, Optional ByVal reload As Boolean = False) As Cdf.ComponentDefinition
            If reload Then CacheUtilsCdf.RemoveComponentDefinition(filePath)
            Return CacheUtilsCdf.GetComponentDefinition(filePath)
        End Function

    End Class

End Namespace
