' Checks the toolbox tabs the block editor offers for each kind of layout, by building a bare
' DataLayout of that type and reading the tab names its layout manager lists.
Imports GalvaVik.Designer

''' <summary>
''' The toolbox tabs the block editor offers for a layout, as its layout manager lists them.
''' </summary>
Public Class BlockEditorTabsTests

    ''' <summary>
    ''' Only the layout's Type is set before LayoutManager is asked; the device size is fixed at
    ''' Large, and each TabsList entry is cast to a string, so a non-string entry would throw.
    ''' </summary>
    Private Shared Function Tabs(ByVal type As LayoutType, ByVal isMaster As Boolean, ByVal location As BaseLayout.LayoutLocationType) As List(Of String)
        Dim layout As New DataLayout()
        layout.Type = type
        Return layout.LayoutManager(isMaster, location, Cdf.Constants.DeviceSizeEnum.Large).TabsList.Cast(Of String)().ToList()
    End Function

    <Fact>
    Public Sub EachKindOfLayoutOffersItsOwnTabs()
        ' A grid panel above the master table lists fields first and offers row buttons and
        ' charts; the record panel checked next offers no row buttons.
        Dim table As List(Of String) = Tabs(LayoutType.AboveGridMasterPanel, False, BaseLayout.LayoutLocationType.TablePanel)
        Assert.Equal("Fields, Labels, Sums && Counts", table(0))
        Assert.Contains("RowButtons", table)
        Assert.Contains("Charts", table)
        Assert.DoesNotContain("RowButtons", Tabs(LayoutType.AboveRecordMasterPanel, False, BaseLayout.LayoutLocationType.SingleRecordPanel))

        ' These three compare the whole list, order included, so an added or reordered tab fails
        ' them.
        Assert.Equal(New String() {"Filters", "FilterButtons", "ASPX && Other Controls"}, Tabs(LayoutType.SearchAndFilterSection, False, BaseLayout.LayoutLocationType.TablePanel))
        Assert.Equal(New String() {"Reports && Forms", "Header, Footer && Menu", "ASPX && Other Controls"}, Tabs(LayoutType.PageLayout, False, BaseLayout.LayoutLocationType.None))
        Assert.Equal(New String() {"Header, Footer && Menu", "ASPX && Other Controls"}, Tabs(LayoutType.MasterPageLayout, True, BaseLayout.LayoutLocationType.None))
    End Sub

End Class
