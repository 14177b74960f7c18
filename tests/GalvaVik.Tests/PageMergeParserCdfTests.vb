' Checks the page parser and the component definition that page regeneration depends on. Each test
' builds its inputs from literal markup or from attribute groups, then asserts on the output. The
' region tests take content from one parsed page and write it into another. They then compare the
' whole ToString output, so each assertion fixes the full serialized page. The component tests
' register groups on one ComponentDefinition and query it for kinds, search buttons and formula
' order.
Imports System.Collections
Imports System.Xml.XPath
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Parser

' The rules page regeneration rests on: regions of a page merged from newly
' generated markup, the names a page uses, GEN tags inside attributes, and the kinds, search buttons
' and formula order of the components of a definition.
Public Class PageMergeParserCdfTests

    ''' <summary>
    ''' AutoGenerateUniqueName is set before Parse is called. The expected strings in these tests
    ''' reproduce the input markup with no names added.
    ''' </summary>
    Private Shared Function Parsed(text As String) As ASPXParser
        Dim p As New ASPXParser
        p.AutoGenerateUniqueName = False
        p.Parse(text)
        Return p
    End Function

    <Fact>
    Public Sub ARegionOfTheNewPageReplacesTheSameRegionOfThePanel()
        ' The region markers differ in case between the two pages, Begin PanelHeader against begin
        ' panelheader, so region lookup has to ignore case. The current page also has text after
        ' the region.
        Dim current As ASPXParser = Parsed("<GEN:TABLE NAME=""Orders""><!-- Begin PanelHeader --><b>Old</b><!-- End PanelHeader --><p>keep</p></GEN:TABLE>")
        Dim generated As ASPXParser = Parsed("<GEN:TABLE NAME=""Orders""><!-- begin panelheader --><i>New</i> title<!-- end panelheader --></GEN:TABLE>")

        ' The region holds two items for "<i>New</i> title": the i element and the text after it.
        ' The marker comments are not counted.
        Dim content As ArrayList = generated.GetContent("Orders", "PanelHeader")
        Assert.Equal(2, content.Count)
        ' A table that is not on the page and a region that does not exist both give empty lists,
        ' not an error. Nothing as the table name looks for a region outside any table.
        Assert.Empty(current.GetContent("Customers", "PanelHeader"))
        Assert.Empty(current.GetContent(Nothing, "DataViewArea"))
        current.ReplaceInRegion("Orders", "PanelHeader", content)

        ' Only the inside of the region is replaced. The current page's own markers keep their
        ' original case, and the paragraph after the region stays.
        Assert.Equal("<GEN:TABLE NAME=""Orders""><!-- Begin PanelHeader --><i>New</i> title<!-- End PanelHeader --><p>keep</p></GEN:TABLE>", current.ToString())
    End Sub

    <Fact>
    Public Sub RegionizeMakesNamedGroupsRegionsAndInsertAddsAtTheEnd()
        ' The second GEN:GROUP has no NAME. Before Regionize no PageButtons region exists, so
        ' GetContent finds nothing.
        Dim current As ASPXParser = Parsed("<form><GEN:GROUP NAME=""PageButtons""><GEN:BUTTON NAME=""Old""/></GEN:GROUP><GEN:GROUP/></form>")
        Assert.Empty(current.GetContent(Nothing, "PageButtons"))
        ' Calling Regionize twice still gives a single pair of markers, and the nameless group
        ' gets none.
        current.Regionize()
        current.Regionize()
        Assert.Equal("<form><GEN:GROUP NAME=""PageButtons""><!-- Begin PageButtons --><GEN:BUTTON NAME=""Old""/><!-- End PageButtons --></GEN:GROUP><GEN:GROUP/></form>", current.ToString())

        ' The new content is the child tags of a freshly parsed fragment's root, passed as an
        ' ArrayList just as GetContent's result was above.
        current.ReplaceInRegion(Nothing, "PageButtons", Parsed("<GEN:BUTTON NAME=""Save""/>").GetRoot().ChildTags.ToArrayList())
        ' With False, the new tags go after the existing children of the form: <br/><hr/> ends up
        ' after the nameless group.
        current.Insert(CType(current.GetTagByName("FORM")(0), Tag), Parsed("<br/><hr/>").GetRoot().ChildTags.ToArrayList(), False)
        Assert.Equal("<form><GEN:GROUP NAME=""PageButtons""><!-- Begin PageButtons --><GEN:BUTTON NAME=""Save""/><!-- End PageButtons --></GEN:GROUP><GEN:GROUP/><br/><hr/></form>", current.ToString())
    End Sub

    <Fact>
    Public Sub TheMasterDictionaryHoldsEveryNameOfThePageInUpperCase()
        ' The names come from an HTML id, a GEN NAME and an ASP.NET ID, all folded to upper case.
        ' Each name maps to an empty string.
        Dim names As Hashtable = Parsed("<table id=""Grid""><tr><td><GEN:FIELDVALUE NAME=""OrderID""/><asp:Label ID=""lbl"" runat=""server""/></td></tr></table>").GetMasterDictionary()
        Assert.Equal({"GRID", "LBL", "ORDERID"}, names.Keys.Cast(Of String)().OrderBy(Function(k) k).ToArray())
        Assert.Equal("", names("ORDERID"))
    End Sub

    <Fact>
    Public Sub AGenTagInAnAttributeStaysPartOfTheAttributeWhenIgnored()
        ' The title value holds a GEN tag whose own quotes would otherwise end the attribute
        ' early. The class value is unquoted and ends in a GEN tag.
        Const cell As String = "<td title=""<GEN:TEXT NAME=""T""/>"" class=x<GEN:CSS/>>Name</td><GEN:FIELDVALUE NAME=""F""/>"
        Dim p As New ASPXParser
        ' With IgnoreGenTagInTagAttribute on, GEN tags inside attribute values stay text. T is
        ' therefore not found by id, while F, outside any tag, is.
        p.IgnoreGenTagInTagAttribute = True
        p.Parse(cell)
        Dim td As Tag = CType(p.GetTagByName("td")(0), Tag)
        Assert.Equal("<GEN:TEXT NAME=""T""/>", td.GetAttribute("title"))
        Assert.Equal("x<GEN:CSS/>", td.GetAttribute("class"))
        Assert.Equal("Name", td.GetFullChildTagsValue())
        Assert.Null(p.GetTagById("T"))
        Assert.NotNull(p.GetTagById("F"))
        ' The parse round-trips exactly. The copy inserted above F is parsed the same way, so its
        ' title also keeps the GEN tag.
        Assert.Equal(cell, p.ToString())
        p.InsertAbove("F", cell)
        Assert.Equal("<GEN:TEXT NAME=""T""/>", CType(p.GetTagByName("td")(1), Tag).GetAttribute("title"))

        ' With the setting off, the same cell splits at the first inner quote, and the title value
        ' is cut after NAME=.
        p.IgnoreGenTagInTagAttribute = False
        p.Parse(cell)
        Assert.Equal("<GEN:TEXT NAME=", CType(p.GetTagByName("td")(0), Tag).GetAttribute("title"))
    End Sub

    <Fact>
    Public Sub ComponentKindsSearchButtonsAndFormulaOrder()
        ' Six groups are added in this order: the chart, the literal, the data source and three
        ' buttons. The data source and the buttons have InsideControl set to OrdersTable.
        Dim definition As New ComponentDefinition()
        Dim chart As New ComponentAttributeGroup("SalesChart", "Aspx")
        chart.CreateOrUpdateAttribute("ControlClass", "System.Web.UI.DataVisualization.Charting.Chart")
        ' The formula refers to SalesData and mentions SalesTotal only inside a string literal.
        chart.CreateOrUpdatePassthroughAttribute("Formula:DataSource", "Total(SalesData.Amount) & "" SalesTotal""")
        definition.AddCompositor(chart.Name, chart)
        Dim total As New ComponentAttributeGroup("SalesTotal", "Literal")
        total.CreateOrUpdatePassthroughAttribute("Formula:Text", "SalesData.Count")
        definition.AddCompositor(total.Name, total)
        Dim data As New ComponentAttributeGroup("SalesData", "DataSource")
        data.CreateOrUpdateAttribute("InsideControl", "OrdersTable")
        definition.AddCompositor(data.Name, data)
        ' Each spec is name:attribute:value. Go's attribute is Button-CommandName and Reset's
        ' command is ResetData. Below, only Go and Find come back as search buttons, with "search"
        ' and the control name matched regardless of case.
        For Each button As String In {"Go:Button-CommandName:search", "Reset:CommandName:ResetData", "Find:CommandName:Search"}
            Dim parts() As String = button.Split(":"c)
            Dim group As New ComponentAttributeGroup(parts(0), "Button")
            group.CreateOrUpdateAttribute("InsideControl", "OrdersTable")
            group.CreateOrUpdatePassthroughAttribute(parts(1), parts(2))
            definition.AddCompositor(group.Name, group)
        Next

        Assert.True(chart.IsChartControl())
        Assert.False(total.IsChartControl())
        ' A DataSource group is non-UI, takes no passthrough attributes and is not securable. A
        ' Literal group is securable and takes them.
        Assert.True(data.IsNonUICompositor())
        Assert.False(data.IsPassthroughAttributesAllowed())
        Assert.False(data.IsSecurable())
        Assert.True(New ComponentAttributeGroup("Bind", "ParameterBinding").IsNonUICompositor())
        Assert.True(total.IsSecurable())
        Assert.True(total.IsPassthroughAttributesAllowed())
        Assert.Equal({"Go", "Find"}, definition.GetSearchButtons("orderstable").Select(Function(g) g.Name).ToArray())

        ' SalesTotal in quotes is text: the chart waits only for SalesData, which waits for nothing.
        Dim sorted As XPathNavigator = definition.SortCompByFormula().CreateNavigator()
        ' The sorted XML is queried through XPath with the definition's namespace bound to the c
        ' prefix.
        Dim ns As New Xml.XmlNamespaceManager(sorted.NameTable)
        ns.AddNamespace("c", "http://www.galvavik.com/designer")
        Dim order As New List(Of String)
        For Each name As XPathNavigator In sorted.Select("/c:ComponentDefinition/c:ComposedOf/c:ContainedComponent/c:Name", ns)
            order.Add(name.Value)
        Next
        ' Each group comes after the group its formula reads, and otherwise insertion order holds.
        ' So SalesData moves ahead of the chart, and SalesTotal and the buttons follow in the
        ' order they were added.
        Assert.Equal({"SalesData", "SalesChart", "SalesTotal", "Go", "Reset", "Find"}, order.ToArray())
        ' With an empty control name, GetCompositors returns SalesChart first, the first group
        ' added.
        Assert.Equal("SalesChart", definition.GetCompositors("")(0).Name)
    End Sub

    <Fact>
    Public Sub AFieldFilterWithNoTypeIsGeneratedAsAFieldValueFilter()
        Dim definition As New ComponentDefinition()
        ' The group's type is an empty string, yet the factory still makes a field value filter
        ' for a FIELDFILTER tag that names the group.
        definition.AddCompositor("StatusFilter", New ComponentAttributeGroup("StatusFilter", ""))
        Dim tag As Tag = New ASPXParser().ConvertToTag("<GEN:FIELDFILTER NAME=""StatusFilter""/>")
        Assert.IsType(Of GalvaVik.Designer.CodeGenerator.ImlFieldValueFilter)(GalvaVik.Designer.CodeGenerator.ImlComponentFactory.GetImlNonPanelComponent(tag, definition))
    End Sub

End Class
