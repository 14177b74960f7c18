Namespace DesignerUI

#Region " Classes "

    ''' <summary>
    ''' MustInherit with a Shared field, so the cache is reached through the class name without an
    ''' instance.
    ''' </summary>
    Friend MustInherit Class CodeLookupCache
        ' This hashtable holds code lookups for each event.
        ' All code lookups use this as a cache.
        Friend Shared CodeLookups As System.Collections.Hashtable
    End Class

#End Region

End Namespace
