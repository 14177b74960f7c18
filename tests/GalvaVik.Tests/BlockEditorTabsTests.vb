Imports GalvaVik.Designer

''' <summary>
''' The toolbox tabs the block editor (D14) offers for a layout, as its layout manager lists them.
''' </summary>
Public Class BlockEditorTabsTests

    Private Shared Function Tabs(ByVal isMaster As Boolean, ByVal location As BaseLayout.LayoutLocationType) As List(Of String)
        Return New DataLayout().LayoutManager(isMaster, location, Cdf.Constants.DeviceSizeEnum.Large).TabsList.Cast(Of String)().ToList()
    End Function

    <Fact>
    Public Sub EachKindOfLayoutOffersItsOwnTabs()
        Dim table As List(Of String) = Tabs(False, BaseLayout.LayoutLocationType.TablePanel)
        Assert.Equal("Fields, Labels, Sums && Counts", table(0))
        Assert.Contains("RowButtons", table)
        Assert.Contains("Filters", table)
        Assert.Contains("Charts", table)

        Dim record As List(Of String) = Tabs(False, BaseLayout.LayoutLocationType.SingleRecordPanel)
        Assert.Contains("PageButtons", record)
        Assert.DoesNotContain("RowButtons", record)

        Assert.Equal(New String() {"Reports && Forms", "ASPX && Other Controls"}, Tabs(False, BaseLayout.LayoutLocationType.None))
        Assert.Equal(New String() {"Header, Footer && Menu", "ASPX && Other Controls"}, Tabs(True, BaseLayout.LayoutLocationType.TablePanel))
    End Sub

End Class
