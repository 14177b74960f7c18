' Nests CacheEntry, which pairs a last-modified time with a parsed XmlElement, its root element
' object and a hit counter.
Namespace Designer

    Class DefinitionFileCache
        Friend Class CacheEntry
            Friend lastModified As DateTime
            Friend element As System.Xml.XmlElement
            Friend rootElement As GalvaVik.Designer.ImlParser.LanrodexRootElement
            Friend hitCount As Integer
        End Class

    End Class

End Namespace
