' Fields of a partial control class: a collapse image, expand and load flags, the method name and
' code currently held, a docsUrl shared by every instance, and untyped Hashtables whose keys and
' values are Object, so whatever is read from them must be cast.
Namespace Designer
Partial Class CodeCustomizationControl

    Friend collapseImage As System.Drawing.Image
    Friend isExpanded As Boolean
    Friend isLoaded As Boolean
    Friend currentMethodName As String
    Friend currentCode As String
    Friend Shared docsUrl As String
    Friend methodsByName As System.Collections.Hashtable
    Friend codeByMethod As System.Collections.Hashtable
    Friend descriptionsByMethod As System.Collections.Hashtable
    Friend docsByMethod As System.Collections.Hashtable
    Friend defaultCodeByMethod As System.Collections.Hashtable
    Friend customizedMethods As System.Collections.Hashtable
    Friend nodesByKey As System.Collections.Hashtable
    Friend imagesByKey As System.Collections.Hashtable

End Class
End Namespace
