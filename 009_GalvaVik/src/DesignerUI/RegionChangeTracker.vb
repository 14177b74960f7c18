' Records a changed-or-unchanged flag for each named page and panel region in a Hashtable keyed by
' the ChangableRegions enum. The constructor seeds its entries with False, and callers then read
' or set flags through the RegionFlags field.
Imports GalvaVik.Designer
Imports GalvaVik.DesignerUI

Namespace DesignerUI
    Friend Class RegionChangeTracker


        Friend Enum ChangableRegions
            EntirePage
            EntirePanel
            PageHeader
            VerticalMenu
            HorizontalMenu
            PanelHeader
            SearchFilter
            DropDownFilter
            ButtonPaginationBar
            DataViewArea
            PageButtons
            PageFooter
            OnlyCBfChanges
        End Enum

        Friend Sub New()
            ' Hashtable.Add throws if a key is already present, so each key can be added only once
            ' here; later changes must assign through the indexer instead.
            RegionFlags = New Hashtable()

            RegionFlags.Add(ChangableRegions.EntirePage, False)
            RegionFlags.Add(ChangableRegions.EntirePanel, False)
            RegionFlags.Add(ChangableRegions.PageHeader, False)
            RegionFlags.Add(ChangableRegions.VerticalMenu, False)
            RegionFlags.Add(ChangableRegions.HorizontalMenu, False)
            RegionFlags.Add(ChangableRegions.PanelHeader, False)
            RegionFlags.Add(ChangableRegions.SearchFilter, False)
            RegionFlags.Add(ChangableRegions.DropDownFilter, False)
            RegionFlags.Add(ChangableRegions.ButtonPaginationBar, False)
            RegionFlags.Add(ChangableRegions.DataViewArea, False)
            RegionFlags.Add(ChangableRegions.PageFooter, False)


            RegionFlags.Add(ChangableRegions.OnlyCBfChanges, False)
        End Sub


        ''' <summary>
        ''' Keys are boxed enum values and values are boxed Booleans, so readers must convert back
        ''' to Boolean, and looking up a key that was never added returns Nothing.
        ''' </summary>
        Friend RegionFlags As Hashtable


    End Class
End Namespace
