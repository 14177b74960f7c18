' Holds the set of page regions a reconfiguration may change, as a Hashtable keyed by
' ChangableRegions with every flag False at first. PageButtons is never added as a key, so looking
' it up returns Nothing, which CBool treats as False.
Namespace DesignerUI

    Friend Class RegionChangeObject

        ''' <summary>
        ''' A Friend field, so code outside the class reads and sets the flags on this table
        ''' directly.
        ''' </summary>
        Friend regionToChange As Hashtable

        Friend Sub New()
            regionToChange = New Hashtable()
            regionToChange.Add(ChangableRegions.EntirePage, False)
            regionToChange.Add(ChangableRegions.EntirePanel, False)
            regionToChange.Add(ChangableRegions.PageHeader, False)
            regionToChange.Add(ChangableRegions.VerticalMenu, False)
            regionToChange.Add(ChangableRegions.HorizontalMenu, False)
            regionToChange.Add(ChangableRegions.PanelHeader, False)
            regionToChange.Add(ChangableRegions.SearchFilter, False)
            regionToChange.Add(ChangableRegions.DropDownFilter, False)
            regionToChange.Add(ChangableRegions.ButtonPaginationBar, False)
            regionToChange.Add(ChangableRegions.DataViewArea, False)
            regionToChange.Add(ChangableRegions.PageFooter, False)
            regionToChange.Add(ChangableRegions.OnlyCBfChanges, False)
        End Sub

        ''' <summary>
        ''' Values are fixed explicitly. Member names are also used as region name strings through
        ''' ToString, so renaming a member changes which region text is matched.
        ''' </summary>
        <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)>
        Friend Enum ChangableRegions As Integer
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

    End Class

End Namespace
