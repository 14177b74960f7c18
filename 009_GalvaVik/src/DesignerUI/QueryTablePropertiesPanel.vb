' Declares the query table panel's default page size, sort property names, Asc and Desc order
' tokens, group box height and a single-space separator.
Namespace DesignerUI

    Partial Friend Class QueryTablePropertiesPanel

        Friend Const DefaultPageSize As Integer = 10
        Friend Const SortByProperty As String = "DataReaderSortBy"
        Friend Const AlwaysSortByProperty As String = "DataReaderAlwaysSortBy"
        Friend Const AscendingOrder As String = "Asc"
        Friend Const DescendingOrder As String = "Desc"
        Friend Const GroupBoxHeight As Integer = 280
        Friend Const SpaceSeparator As String = " "

    End Class

End Namespace
