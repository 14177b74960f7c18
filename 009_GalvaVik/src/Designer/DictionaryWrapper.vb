' Holds one IDictionary reference in items, so any dictionary implementation fits.
Namespace Designer

    Class DictionaryWrapper
        Friend items As System.Collections.IDictionary
    End Class
End Namespace
