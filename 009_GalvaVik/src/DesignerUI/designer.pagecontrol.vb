' Holds one untyped Hashtable of code lookups in a Friend field.
Namespace DesignerUI

    Friend Class PageControlCodeLookups

        Friend CodeLookups As System.Collections.Hashtable

    End Class

End Namespace
