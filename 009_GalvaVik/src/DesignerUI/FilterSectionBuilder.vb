' Builder holding a LayoutContext and rows as lists of strings, with fixed "Search" and "Filter"
' captions.
Namespace DesignerUI
Friend Class FilterSectionBuilder
    Inherits Global.LayoutSectionBuilder

    Friend layout As LayoutContext
    Friend rows As List(Of List(Of String))
    Friend Const SearchText As String = "Search"
    Friend Const FilterText As String = "Filter"

End Class
End Namespace
