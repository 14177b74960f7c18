' A LayoutSectionBuilder subclass whose only added state is a LayoutContext field.
Namespace DesignerUI
Friend Class ButtonsSectionBuilder
    Inherits Global.LayoutSectionBuilder

    Friend layout As LayoutContext

End Class
End Namespace
