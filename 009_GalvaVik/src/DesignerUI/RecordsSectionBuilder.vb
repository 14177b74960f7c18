' A LayoutSectionBuilder subclass holding a LayoutContext and rows of string lists.
Namespace DesignerUI
Friend Class RecordsSectionBuilder
    Inherits Global.LayoutSectionBuilder

    Friend layout As LayoutContext
    Friend rows As List(Of List(Of String))

End Class
End Namespace
