' Builder holding a LayoutContext and rows of strings, with captions and label control names for
' grand and page totals.
Namespace DesignerUI
Friend Class TotalsSectionBuilder
    Inherits Global.LayoutSectionBuilder

    Friend layout As LayoutContext
    Friend rows As List(Of List(Of String))
    Friend Const GrandTotalText As String = "Grand Total"
    Friend Const PageTotalText As String = "Page Total"
    Friend Const GrandTotalLabelName As String = "GrandTotalLabel"
    Friend Const PageTotalLabelName As String = "PageTotalLabel"

End Class
End Namespace
