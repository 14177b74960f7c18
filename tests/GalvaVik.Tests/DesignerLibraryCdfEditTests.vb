' Each definition test parses its own copy of the shared Page XML with GetCompDefFromXMLStr and
' edits one contained component: its query, static list items, joins, pagination labels or field
' styles. It then serialises with ToStrXml and usually parses the result again, so the assertions
' check what was written rather than the live objects. The last test instead reads an options file
' from a fresh temporary folder through AppInfoSettingsPre52. No test changes state that another
' one reads.
Imports System.Collections
Imports System.Xml
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf

' Component definition edits the designer's editors and schema migration make through the
' designer library (007/008): a query saved from the query editor, static list items, field and
' control renames, and the options of a pre-5.2 application.
Public Class DesignerLibraryCdfEditTests

    ''' <summary>
    ''' Page holds a table component and a filter component placed inside it. The table has a
    ''' two-clause query joined by OR, and its second clause carries CompareDFKA; the tests rely on
    ''' these exact names and positions.
    ''' </summary>
    Private Const Page As String =
        "<ComponentDefinition xmlns=""http://www.galvavik.com/designer""><Generator>GalvaVik Designer</Generator>" &
        "<Self><Name>EditOrders</Name><Type>Page</Type></Self><ComposedOf>" &
        "<ContainedComponent><Name>OrdersTableControl</Name><Type>Table</Type>" &
        "<QueryDefinition><WhereClause><Position>1</Position><TableAlias>O</TableAlias><Field>City</Field><Operator>=</Operator>" &
        "<Operand><Type>PageParameter</Type><Value>City</Value></Operand></WhereClause>" &
        "<WhereClause><Position>2</Position><TableAlias>O</TableAlias><Field>Status</Field><Operator>!=</Operator>" &
        "<Operand><Type>TextConstant</Type><Value>Closed</Value></Operand><CompareDFKA>Yes</CompareDFKA></WhereClause>" &
        "<Operators><Operator><Position>1</Position><Operatr>OR</Operatr></Operator></Operators>" &
        "<TableAliases><Alias><AliasName>O</AliasName><TableName>Orders</TableName></Alias></TableAliases>" &
        "</QueryDefinition></ContainedComponent>" &
        "<ContainedComponent><Name>StatusFilter</Name><Type>FieldFilter</Type><InsideControl>OrdersTableControl</InsideControl></ContainedComponent>" &
        "</ComposedOf></ComponentDefinition>"

    <Fact>
    Public Sub AQuerySavedFromTheQueryEditorIsWrittenAndReadBack()
        Dim definition As ComponentDefinition = ComponentDefinition.GetCompDefFromXMLStr(Page)
        Dim query As ComponentDefinitionTypes.QueryDefinition = definition.GetCompositor("OrdersTableControl").QueryDefinition
        ' The where clause dictionary is edited in place, and the change is written back only when
        ' the query object is handed to setQueryDefinitionInCompositor.
        query.GetWhereClause(2)("Field") = "State"

        definition.setQueryDefinitionInCompositor("OrdersTableControl", query)
        ' Reading back from the ToStrXml output means a part that is lost on write fails here
        ' instead of passing from memory.
        Dim reread As ComponentAttributeGroup = ComponentDefinition.GetCompDefFromXMLStr(definition.ToStrXml()).GetCompositor("OrdersTableControl")

        Dim second As IDictionary = reread.QueryDefinition.GetWhereClause(2)
        ' Clause positions start at 1, so clause 2 is the Status clause, now renamed to State. Its
        ' operator, operand and CompareDFKA must survive the rename.
        Assert.Equal("State !=", second("Field") & " " & second("Operator"))
        Assert.Equal("TextConstant Closed Yes", second("Operand.Type") & " " & second("Operand.Value") & " " & second("CompareDFKA"))
        Assert.Equal("OR", reread.QueryDefinition.GetOperator(1))
        Assert.Equal("Orders", reread.QueryDefinition.tableAliases("O"))
        ' Passing Nothing removes the query, which HasQueryDefinition then reports as absent. An
        ' unknown component name raises ArgumentException rather than being ignored.
        definition.setQueryDefinitionInCompositor("OrdersTableControl", Nothing)
        Assert.False(definition.GetCompositor("OrdersTableControl").HasQueryDefinition())
        Assert.Throws(Of ArgumentException)(Sub() definition.setQueryDefinitionInCompositor("NoSuchControl", query))
    End Sub

    <Fact>
    Public Sub StaticListItemsKeepTheirOrderAndAnEmptyListIsNoMissingList()
        Dim definition As ComponentDefinition = ComponentDefinition.GetCompDefFromXMLStr(Page)
        ' Before any list is set, the filter yields Nothing, not an empty list.
        Assert.Null(definition.GetFVEnumerations("StatusFilter"))

        ' Items are DictionaryEntry key/value pairs, and the next assertion expects them back in
        ' insertion order, O=Open before C=Closed.
        definition.CreateOrUpdateFVEnumerations("StatusFilter", New ArrayList From {New DictionaryEntry("O", "Open"), New DictionaryEntry("C", "Closed")})
        Dim items As ArrayList = ComponentDefinition.GetCompDefFromXMLStr(definition.ToStrXml()).GetFVEnumerations("StatusFilter")
        Assert.Equal({"O=Open", "C=Closed"}, items.Cast(Of DictionaryEntry)().Select(Function(e) e.Key & "=" & e.Value).ToArray())

        ' An empty ArrayList is still written, so reading back gives an empty list rather than
        ' Nothing. Removing the specifieditems attribute returns the filter to Nothing.
        definition.CreateOrUpdateFVEnumerations("StatusFilter", New ArrayList)
        Assert.Empty(ComponentDefinition.GetCompDefFromXMLStr(definition.ToStrXml()).GetFVEnumerations("StatusFilter"))
        definition.GetCompositor("StatusFilter").RemoveAttribute("specifieditems", True)
        Assert.Null(definition.GetFVEnumerations("StatusFilter"))
    End Sub

    <Fact>
    Public Sub RenamesReachTheJoinSideAndTheQueryDriverNamed()
        Dim definition As ComponentDefinition = ComponentDefinition.GetCompDefFromXMLStr(Page)
        Dim table As ComponentAttributeGroup = definition.GetCompositor("OrdersTableControl")
        ' side builds one join side on the Orders table for a given field, so both sides of the
        ' join start as Orders.CustID.
        Dim side As Func(Of String, Generated.JoinContentType) = Function(f) New Generated.JoinContentType With {.Table = "Orders", .Field = f}
        table.Joins = {New Generated.JoinsListType With {.Join = {New Generated.JoinType With {.Position = "1", .LeftJoinContent = side("CustID"), .RightJoinContent = side("CustID")}}}}
        table.AddQuery("FK_Orders_Customers", "Orders", "CustID", "CustomersRecord", "ID")

        ' The lowercase "custid" still finds CustID, and only the left side is renamed, which
        ' gives CustomerID on the left while the right stays CustID.
        table.UpdateJoinField("custid", "CustomerID", "left")
        ' After the driver rename, GetQueryControlName reports ClientRecord while the query's left
        ' content keeps its Orders prefix.
        definition.GetCompositor("OrdersTableControl").RenameDriverInQuery("CustomersRecord", "ClientRecord")

        Dim join As Generated.JoinType = table.Joins(0).Join(0)
        Assert.Equal("CustomerID CustID", join.LeftJoinContent.Field & " " & join.RightJoinContent.Field)
        Assert.Equal("ClientRecord", table.GetQueryControlName())
        Assert.Equal("Orders", CType(CType(table.GetQuerys()(0), Hashtable)("LeftQueryContent"), Hashtable)("Prefix"))
        Assert.Same(definition, table.getParent())
    End Sub

    <Fact>
    Public Sub RenamingAPaginationLeavesTheOtherPaginationsLabelsAlone()
        Dim definition As ComponentDefinition = ComponentDefinition.GetCompDefFromXMLStr(Page)
        ' "Pagination" is a prefix of "Pagination1", so a rename that matched on the bare name
        ' would also corrupt the second pagination's label.
        For Each name As String In {"Pagination", "Pagination1"}
            definition.AddCompositor(name, New ComponentAttributeGroup(name, "Pagination"))
        Next
        ' The passthrough value lists both paginations' labels as comma-separated Name-Label
        ' entries.
        definition.GetCompositor("OrdersTableControl").CreateOrUpdatePassthroughAttribute("PaginationCurrentPage", "Pagination-CurrentPage,Pagination1-CurrentPage")

        ' Only the entry beginning with exactly "Pagination-" changes; the Pagination1 entry is
        ' kept although its name starts with the old name.
        PanelBinder.RenameCompositor("Pagination", "OrdersPagination", definition)

        Assert.Equal("OrdersPagination-CurrentPage,Pagination1-CurrentPage", definition.GetCompositor("OrdersTableControl").GetPropertyString("PaginationCurrentPage", False, Nothing))
    End Sub

    <Fact>
    Public Sub ListFieldsOfAPanelAndGalleryPanelsAreFoundByStyle()
        Dim definition As ComponentDefinition = ComponentDefinition.GetCompDefFromXMLStr(Page)
        ' Each row is a name, a style and a containing control. CountryList sits in another
        ' control, so it must not be returned.
        For Each field As String() In {({"StatusList", "DropDownList", "OrdersTableControl"}), ({"CityText", "TextBox", "OrdersTableControl"}), ({"CountryList", "ListBox", "CustomersRecord"})}
            Dim group As New ComponentAttributeGroup(field(0), "FieldValue")
            group.CreateOrUpdateAttribute("FieldValueStyle", field(1))
            group.CreateOrUpdateAttribute("InsideControl", field(2))
            definition.AddCompositor(group.Name, group)
        Next

        ' The control and style names are given in a different case from the stored ones.
        ' StatusList matches as a DropDownList, CityText is a TextBox and is excluded, and
        ' CountryList is a ListBox but lies outside OrdersTableControl.
        Assert.Equal({"StatusList"}, definition.GetFieldValues("orderstablecontrol", {"dropdownlist", "ListBox"}).Select(Function(g) g.Name).ToArray())
        Assert.False(definition.IsGallery())
        ' IsGallery becomes true once a contained component has PanelStyle set to the gallery
        ' style name.
        definition.CreateOrUpdateCompositorAttribute("OrdersTableControl", "PanelStyle", StyleNameEnum.ShowGallerywithOverlaidText.ToString())
        Assert.True(definition.IsGallery())
    End Sub

    <Fact>
    Public Sub APre52ApplicationGivesItsOptionsAndVersion()
        ' A GUID-named folder keeps each run separate. With no AppInfo.xml present, the settings
        ' come back with no Version.
        Dim app As String = Path.Combine(Path.GetTempPath(), "galvavik-pre52-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(app)
        Assert.Null(AppInfoSettingsPre52.GetApplicationSettings(app, True).Version)

        IO.File.WriteAllText(Path.Combine(app, "AppInfo.xml"), "<AppInfo><Version>5.1.0</Version><CodeLanguage>VB</CodeLanguage><MenuStyle></MenuStyle></AppInfo>")
        Dim settings As AppInfoSettingsPre52 = AppInfoSettingsPre52.GetApplicationSettings(app, True)

        Assert.Equal(New Version(5, 1, 0), settings.Version)
        ' GetNodes returns the child elements of AppInfo in file order, including the empty
        ' MenuStyle.
        Assert.Equal({"Version", "CodeLanguage", "MenuStyle"}, settings.GetNodes().Cast(Of XmlNode)().Select(Function(n) n.Name).ToArray())
    End Sub

End Class
