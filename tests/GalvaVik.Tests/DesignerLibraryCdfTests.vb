' Definitions are written to uniquely named temporary files by WriteDefinition and then loaded in
' one of two ways. CacheUtilsCdf returns the same object until the file's last write time changes
' or the entry is removed; the ComponentDefinition constructor reads the file directly. The edit
' tests change self attributes, contained components, typed parts and event bindings. They then
' save with PrintToFile or ToStrXml and parse the result again, so the assertions check the
' serialised form. IsFileOK separates definition files from other XML and from missing paths.
Imports System.Collections
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf

' Component definition files (007): read through the component definition cache, and the query
' definition of a contained component.
Public Class DesignerLibraryCdfTests

    ''' <summary>
    ''' The page holds a table component with a described two-clause query and a label whose
    ''' ParentControlName points at the table. GetVersion reads the Version element as 10.2.1.
    ''' </summary>
    Private Const OrdersPage As String =
        "<?xml version=""1.0"" encoding=""utf-8""?>" &
        "<ComponentDefinition xmlns=""http://www.galvavik.com/designer"">" &
        "<Generator>GalvaVik Designer</Generator><Version>10.2.1</Version>" &
        "<Self><Name>ShowOrdersTable</Name><Type>Page</Type><SubType>Family</SubType><MasterLayout>Master.html</MasterLayout>" &
        "<Layout>ShowOrdersTable.html</Layout><DisplayName>Orders</DisplayName><ReadOnly>false</ReadOnly></Self>" &
        "<ComposedOf>" &
        "<ContainedComponent><Name>OrdersTableControl</Name><Type>Table</Type>" &
        "<QueryDefinition><Description>Open orders of a city</Description>" &
        "<WhereClause><Position>1</Position><TableAlias>O</TableAlias><Field>City</Field><Operator>=</Operator>" &
        "<Operand><Type>PageParameter</Type><Value>City</Value></Operand></WhereClause>" &
        "<WhereClause><Position>2</Position><TableAlias>O</TableAlias><Field>Status</Field><Operator>!=</Operator>" &
        "<Operand><Type>TextConstant</Type><Value>Closed</Value></Operand><CompareDFKA>Yes</CompareDFKA></WhereClause>" &
        "<Operators><Operator><Position>1</Position><Operatr>OR</Operatr></Operator></Operators>" &
        "<TableAliases><Alias><AliasName>O</AliasName><TableName>Orders</TableName></Alias></TableAliases>" &
        "</QueryDefinition></ContainedComponent>" &
        "<ContainedComponent><Name>OrdersTitle</Name><Type>Label</Type><ParentControlName>OrdersTableControl</ParentControlName></ContainedComponent>" &
        "</ComposedOf></ComponentDefinition>"

    ''' <summary>
    ''' Each call writes a new GUID-named file in the temporary folder, so tests never overwrite
    ''' each other. An empty string gives an empty file that later serves as a save target.
    ''' </summary>
    Private Shared Function WriteDefinition(xml As String) As String
        Dim file As String = Path.Combine(Path.GetTempPath(), "galvavik-cdf-" & Guid.NewGuid().ToString("N") & ".xml")
        IO.File.WriteAllText(file, xml)
        Return file
    End Function

    <Fact>
    Public Sub ADefinitionIsLoadedAndThenReadFromTheCache()
        Dim file As String = WriteDefinition(OrdersPage)

        Dim definition As ComponentDefinition = CacheUtilsCdf.GetComponentDefinition(file)
        Assert.Equal("Page", definition.GetSelfAttribute("Type", Nothing))
        Assert.Equal("Orders", definition.GetSelfAttribute("DisplayName"))
        Assert.Equal(New Version(10, 2, 1), definition.GetVersion())
        ' Component lookup ignores case, so "orderstablecontrol" finds OrdersTableControl.
        Assert.True(definition.IsCompositorExisting("orderstablecontrol"))
        ' A second call for an unchanged file returns the very same instance.
        Assert.Same(definition, CacheUtilsCdf.GetComponentDefinition(file))

        ' A changed file is read again.
        IO.File.WriteAllText(file, OrdersPage.Replace("<DisplayName>Orders</DisplayName>", "<DisplayName>All orders</DisplayName>"))
        ' The write time is pushed a minute ahead so the cache sees a newer timestamp even when
        ' both writes fall within the file system's time resolution.
        IO.File.SetLastWriteTime(file, DateTime.Now.AddMinutes(1))
        Dim reread As ComponentDefinition = CacheUtilsCdf.GetComponentDefinition(file)
        Assert.NotSame(definition, reread)
        Assert.Equal("All orders", reread.GetSelfAttribute("DisplayName"))

        ' After RemoveComponentDefinition, the next read builds a new object although the file is
        ' unchanged.
        CacheUtilsCdf.RemoveComponentDefinition(file)
        Assert.NotSame(reread, CacheUtilsCdf.GetComponentDefinition(file))
    End Sub

    <Fact>
    Public Sub AQueryDefinitionIsBuiltFromAContainedComponent()
        Dim definition As New ComponentDefinition(WriteDefinition(OrdersPage))

        ' GetQueryDefinition returns the named component's query, or Nothing when the component
        ' has none, as the label shows.
        Dim query As ComponentDefinitionTypes.QueryDefinition = definition.GetQueryDefinition("OrdersTableControl")

        Assert.Equal("Open orders of a city", query.Description)
        Assert.Equal("Orders", query.tableAliases("O"))
        ' GetWhereClause takes a Position value, so 2 is the Status clause. Operand fields appear
        ' under dotted keys such as Operand.Type.
        Assert.Equal(2, query.whereClauses.Count)
        Dim second As Collections.IDictionary = query.GetWhereClause(2)
        Assert.Equal("Status", second("Field"))
        Assert.Equal("!=", second("Operator"))
        Assert.Equal("TextConstant", second("Operand.Type"))
        Assert.Equal("Yes", second("CompareDFKA"))
        Assert.Equal("OR", query.GetOperator(1))
        Assert.Null(definition.GetQueryDefinition("OrdersTitle"))
    End Sub

    <Fact>
    Public Sub SelfAttributesAndComponentsAreChangedAndWrittenBack()
        Dim definition As New ComponentDefinition(WriteDefinition(OrdersPage))

        ' CreateOrUpdateSelfAttribute overwrites the existing Type and adds the missing
        ' GenerateDirectory. UpdateSelfAttribute returns False for MenuType, which the page lacks.
        definition.CreateOrUpdateSelfAttribute("Type", "Master")
        definition.CreateOrUpdateSelfAttribute("GenerateDirectory", "Orders")
        Assert.False(definition.UpdateSelfAttribute("MenuType", "Menu"))
        definition.RemoveSelfAttribute("DisplayName")
        Dim button As New ComponentAttributeGroup("SearchButton", "Button")
        button.CreateOrUpdateAttribute("FieldDisplayStyle", "Editable")
        ' Text is stored as a Resource passthrough. CssClass, given no type, reads back as
        ' InlineHtmlEncoded.
        button.CreateOrUpdatePassthroughAttribute("Text", "Txt:Search", Generated.PassThroughValueType.Resource)
        button.CreateOrUpdatePassthroughAttribute("CssClass", "button")
        definition.AddCompositor(button.Name, button)
        definition.CreateOrUpdateCompositorPassthroughAttribute("OrdersTitle", "Text", "Orders")
        ' Setting an attribute on an unknown component throws ArgumentException.
        Assert.Throws(Of ArgumentException)(Sub() definition.CreateOrUpdateCompositorAttribute("NoSuchControl", "Table", "Orders"))
        ' The empty file written here only provides a fresh path for PrintToFile.
        Dim saved As String = WriteDefinition("")
        definition.PrintToFile(saved)

        Dim reread As New ComponentDefinition(saved)
        Assert.Equal("Master", reread.GetSelfAttribute("Type"))
        Assert.Equal("Orders", reread.GetSelfAttribute("GenerateDirectory"))
        Assert.False(reread.IsSelfAttributeExisting("DisplayName"))
        ' GetCompositors("") returns every component in document order, with the added button
        ' last.
        Assert.Equal({"OrdersTableControl", "OrdersTitle", "SearchButton"}, reread.GetCompositors("").Select(Function(g) g.Name).ToArray())
        ' A type filter of "button" matches the Button type regardless of case.
        Dim searchButton As ComponentAttributeGroup = reread.GetCompositors("button").Single()
        Assert.Equal("Editable", reread.GetCompositorAttribute("SearchButton", "FieldDisplayStyle"))
        ' The lowercase "text" still finds the property. Asking with True yields the
        ' Resource-typed Text, while asking with False yields Nothing.
        Assert.Equal("Resource", searchButton.GetProperty("text", True).Type)
        Assert.Null(searchButton.GetProperty("text", False))
        Assert.Equal("InlineHtmlEncoded", searchButton.GetProperty("CssClass").Type)
        Assert.Equal("Orders", reread.GetCompositor("OrdersTitle").GetPropertyString("Text", False, Nothing))
        Assert.Equal(2, reread.GetCompositor("OrdersTableControl").GetQueryDefinition().whereClauses.Count)

        ' RenameCompositor returns True only while the old name exists, so the second attempt
        ' returns False. The renamed component keeps its place in the order.
        Assert.True(reread.RenameCompositor("OrdersTitle", "Title"))
        Assert.False(reread.RenameCompositor("OrdersTitle", "Title"))
        Assert.Equal({"OrdersTableControl", "Title", "SearchButton"}, reread.GetCompositors("").Select(Function(g) g.Name).ToArray())
        ' UpdateCompositorAttribute returns True for ParentControlName, which the label has, and
        ' False for Layout, which it lacks.
        Assert.True(reread.UpdateCompositorAttribute("Title", "ParentControlName", "OrdersTableControl"))
        Assert.False(reread.UpdateCompositorAttribute("Title", "Layout", "x.ascx"))
        ' Removal likewise succeeds once and then returns False, and the final round trip holds
        ' only SearchButton.
        Assert.True(reread.RemoveCompositor("OrdersTableControl", True))
        Assert.False(reread.RemoveCompositor("OrdersTableControl", True))
        Assert.Equal({"SearchButton"}, ComponentDefinition.GetCompDefFromXMLStr(reread.ToStrXml()).GetCompositors("").Select(Function(g) g.Name).ToArray())
    End Sub

    <Fact>
    Public Sub StructuredPartsAndEventBindingsGoThroughTheGeneratedTypes()
        Dim definition As New ComponentDefinition(WriteDefinition(OrdersPage))
        Dim table As ComponentAttributeGroup = definition.GetCompositor("OrdersTableControl")
        ' Selects takes SelectType objects, and the Sum operation must come back unchanged after
        ' the round trip.
        table.Selects = {New Generated.SelectType With {.Position = "1", .Table = "Orders", .Field = "Total", .SQLOperation = Generated.SQLOperationType.Sum}}
        table.InsideItemTemplate = True
        ' AddQuery is given a foreign key name, a left table and field, and a driver record and
        ' its field. The left side reads back as Type TableField with Prefix Orders and Suffix
        ' CustomerID.
        table.AddQuery("FK_Orders_Customers", "Orders", "CustomerID", "CustomersRecord", "ID")
        definition.GetCompositor("OrdersTitle").CreateOrUpdatePassthroughAttribute("DataSourceName", "OrdersTableControl")
        Dim bindings As New ArrayList From {New ComponentDefinitionTypes.ProducerConsumerPair("SearchButton", "OrdersTableControl")}
        definition.setEventBindingsInSelf(bindings)

        Dim reread As ComponentDefinition = ComponentDefinition.GetCompDefFromXMLStr(definition.ToStrXml())
        Dim rereadTable As ComponentAttributeGroup = reread.GetCompositor("OrdersTableControl")
        Assert.Equal(Generated.SQLOperationType.Sum, rereadTable.Selects.Single().SQLOperation)
        Assert.True(rereadTable.InsideItemTemplate)
        ' Joins was never set, so it reads back Nothing rather than an empty array.
        Assert.Null(rereadTable.Joins)
        Assert.Equal("CustomersRecord", rereadTable.GetQueryControlName())
        Dim left As Hashtable = CType(CType(rereadTable.GetQuerys()(0), Hashtable)("LeftQueryContent"), Hashtable)
        Assert.Equal("TableField Orders CustomerID", left("Type") & " " & left("Prefix") & " " & left("Suffix"))
        ' The page contains a Table component but no record component, which is what the two
        ' checks assert.
        Assert.True(reread.HasTableControl())
        Assert.False(reread.HasRecordControl())
        Assert.Equal("FK_Orders_Customers", rereadTable.GetQueryFK())
        rereadTable.UpdateQueryLeftSuffix("CustomerNo")
        Assert.Equal("CustomerNo", CType(CType(rereadTable.GetQuerys()(0), Hashtable)("LeftQueryContent"), Hashtable)("Suffix"))
        ' RemoveQuerys clears only the added query; the component's QueryDefinition and its
        ' description remain.
        rereadTable.RemoveQuerys()
        Assert.False(rereadTable.HasQuerys())
        Assert.Equal("Open orders of a city", rereadTable.QueryDefinition.Description)
        ' Only OrdersTitle has DataSourceName set to the table, so one component is selected. A
        ' filter of Nothing returns both components.
        Dim selected As IList = reread.SelectCompositors(New ArrayList From {New ComponentDefinitionTypes.NameValuePair("DataSourceName", "OrdersTableControl")})
        Assert.Equal("OrdersTitle", CType(selected(0), ComponentAttributeGroup).Name)
        Assert.Equal(1, selected.Count)
        Assert.Equal(2, reread.SelectCompositors(Nothing).Count)
        ' The bindings set on Self come back as ProducerConsumerPair items, keeping producer and
        ' consumer as given.
        Dim pair As ComponentDefinitionTypes.ProducerConsumerPair = CType(reread.GetEventBindingsForSelf()(0), ComponentDefinitionTypes.ProducerConsumerPair)
        Assert.Equal("SearchButton", pair.Producer)
        Assert.Equal("OrdersTableControl", pair.Consumer)
    End Sub

    <Fact>
    Public Sub AFileThatIsNoDefinitionIsNotOK()
        ' IsFileOK is true for a definition, false for well-formed XML with another root element,
        ' and false for a path where no file was written.
        Assert.True(ComponentDefinition.IsFileOK(New FileInfo(WriteDefinition(OrdersPage))))
        Assert.False(ComponentDefinition.IsFileOK(New FileInfo(WriteDefinition("<Layout><Row/></Layout>"))))
        Assert.False(ComponentDefinition.IsFileOK(New FileInfo(Path.Combine(Path.GetTempPath(), "galvavik-missing.xml"))))
    End Sub

End Class
