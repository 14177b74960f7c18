' Stand-in for href.Controls.PropGridEx.PropertyGridEx2: the second property grid of the library,
' used like PropertyGridEx (selected object, selected grid item, value-changed event).

Namespace Controls.PropGridEx

    Public Class PropertyGridEx2
        Inherits PropertyGridEx
    End Class

End Namespace
