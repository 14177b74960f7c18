' Per-instance state for laying out a panel of a page definition: source and layout panels and
' their names, a filter name, a Hashtable of controls, a hasFilters flag, and the "FieldFilter"
' and "DateFilter" type names.
Namespace Designer

    Class PanelLayoutGenerator
        Friend pageDefinition As PageDefinition
        Friend panel As PanelControl
        Friend panelName As String
        Friend layoutSettings As GalvaVik.DesignerUI.AAX

        Friend layoutPanel As PanelControl
        Friend layoutName As String
        Friend filterName As String
        Friend controlTable As System.Collections.Hashtable

        Friend Const FieldFilterType As String = "FieldFilter"
        Friend Const DateFilterType As String = "DateFilter"

        Friend hasFilters As Boolean
    End Class

End Namespace
