' Holds a table of lists and names thirteen changeable page regions, numbered 0 to 12, running
' from the entire page through PageFooter to OnlyCBfChanges.
Namespace DesignerUI
Friend Class AAAAv2

    Friend isLists As Hashtable

#Region "Constants"
    Friend Enum ChangableRegions
        EntirePage = 0
        EntirePanel = 1
        PageHeader = 2
        VerticalMenu = 3
        HorizontalMenu = 4
        PanelHeader = 5
        SearchFilter = 6
        DropDownFilter = 7
        ButtonPaginationBar = 8
        DataViewArea = 9
        PageButtons = 10
        PageFooter = 11
        OnlyCBfChanges = 12
    End Enum

#End Region
End Class

End Namespace
