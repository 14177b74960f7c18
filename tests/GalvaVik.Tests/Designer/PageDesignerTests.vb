Imports System.Windows.Forms
Imports GalvaVik.DesignerUI
Imports GalvaVik.DesignerUI.Main

' The page designer on a page of the application fixture, the page selected in Application Explorer as a user clicks it.
<Collection("WinForms")>
Public Class PageDesignerTests

    ' View > Databases, Live Preview and Layout Editor switch the view of the selected page.
    <Fact>
    Public Sub ViewMenuSwitchesTheViewOfTheSelectedPage()
        Dim folder As String = Copy("Views")
        ' The designer keeps the view last chosen in its settings for its next start: they are put back after.
        Dim settings As String = Path.Combine(DesignerInstall.Root(), "Designer", "Designer.config")
        Dim kept As String = File.ReadAllText(settings)
        Dim views As String()
        Try
            views = DesignerInstall.Run(Function(session As PageSession) session.SwitchViews(folder, "Customers", "Show-Customers-Table"))
        Finally
            File.WriteAllText(settings, kept)
        End Try
        Assert.Equal({"D&atabases: checked, explorer Databases, browser shown",
                      "&Live Preview: checked, explorer Pages, browser shown",
                      "Layout E&ditor: checked, explorer Pages, editor shown"}, views)
    End Sub

    ' View > Live Preview of a page not yet built asks for a build (refused at the edition's build limit); the build
    ' begun past the limit ends successfully, and its end loads the page's address on the web server into the browser.
    <Fact>
    Public Sub LivePreviewLoadsThePageAfterItsBuild()
        Dim folder As String = Copy("Preview")
        Dim result As String() = DesignerInstall.Run(Function(session As PageSession) session.LivePreview(folder, "Customers", "Show-Customers-Table"))
        Dim shown As String = String.Join(Environment.NewLine, result)
        Assert.True(result.Length > 3 AndAlso result(0) = "Finished., build True" AndAlso result(2) = "html" AndAlso result.Skip(3).All(Function(m) m.StartsWith("Trial Edition build limit reached")), shown)
        Assert.True(result(1).StartsWith("http://localhost:") AndAlso result(1).EndsWith("/Customers/Show-Customers-Table.aspx"), shown)
    End Sub

    ' View > Live Preview of a page of the desktop size shows it on the panel's own background without the mobile
    ' device's frame, and so after the preview's top bar is resized.
    <Fact>
    Public Sub LivePreviewOfADesktopPageHasNoMobileFrame()
        Dim folder As String = Copy("PreviewFrame")
        Assert.Equal({"black False, frame False", "black False, frame False"}, DesignerInstall.Run(Function(session As PageSession) session.LivePreviewFrame(folder, "Customers", "Show-Customers-Table")).Take(2))
    End Sub

    ' The page opens in the layout editor with its grid, toolbox tabs and property sheet (View > Toolbox and Properties);
    ' a row inserted above the page's panel changes the page's layout, and File > Save writes it to the page's file.
    <Fact>
    Public Sub InsertedRowIsSavedToThePageFile()
        Dim folder As String = Copy("Layout")
        Assert.Equal({"Show-Customers-Table: 1 rows, first <GEN:Panel NAME=""CustomersTableControl""/>; grid, toolbox Reports && Forms|Headers, Footers && Menus|ASPX && Other Controls, property sheet",
                      "Show-Customers-Table: 2 rows, first ; grid, toolbox Reports && Forms|Headers, Footers && Menus|ASPX && Other Controls, property sheet"},
                     DesignerInstall.Run(Function(session As PageSession) session.InsertRowAndSave(folder, "Customers", "Show-Customers-Table")))
        Dim saved As New GalvaVik.Designer.Cdf.ComponentDefinition(Path.Combine(folder, "Customers", "Show-Customers-Table.xml"))
        Dim layout As GalvaVik.Designer.DataLayout = GalvaVik.Designer.LayoutDefinition.GetLayoutFromString(saved.GetLayoutDefinition()).GetLayoutByType(GalvaVik.Designer.LayoutType.PageLayout)
        Assert.Equal(2, layout.Row.Length)
        Assert.Contains("CustomersTableControl", layout.Row(1).Cell(0).Value)
    End Sub

    ' On a layout: Edit > Undo takes back the inserted row, Edit > Redo puts it in again; the cell holding the panel,
    ' selected (a right click), Edit > Copy, and pasted on the empty cell beside it (Edit > Paste) lands there, the rest of
    ' the page's layout as it was.
    <Fact>
    Public Sub UndoAndRedoOfAnInsertedRow()
        Dim folder As String = Copy("Undo")
        Assert.Equal({"inserted: 2 rows, undo True, redo False", "undone: 1 rows, undo False, redo True", "redone: 2 rows, undo True, redo False",
                      "pasted: | / <GEN:Panel NAME=""CustomersTableControl""/>|<GEN:Panel NAME=""CustomersTableControl""/>"},
                     DesignerInstall.Run(Function(session As PageSession) session.InsertRowUndoRedo(folder, "Customers", "Show-Customers-Table")))
    End Sub

    ' A field dropped from the toolbox's Fields tab onto the panel's cell changes the panel's layout, and File > Save
    ' writes it to the page's file.
    <Fact>
    Public Sub DroppedFieldIsSavedToThePageFile()
        Dim folder As String = Copy("Drop")
        Assert.Equal({"CustomersTableControl: 2 rows, first ", "CustomersTableControl: 2 rows, first <GEN:FIELDVALUE NAME=""City"" />"},
                     DesignerInstall.Run(Function(session As PageSession) session.DropFieldAndSave(folder, "Customers", "Show-Customers-Table", "CustomersTableControl", "City")))
        Dim saved As New GalvaVik.Designer.Cdf.ComponentDefinition(Path.Combine(folder, "Customers", "Show-Customers-Table.xml"))
        Assert.Contains("<GEN:FIELDVALUE NAME=""City"" />", PanelCell(saved, "CustomersTableControl"))
        Assert.True(saved.IsCompositorExisting("City"))
    End Sub

    ' In the property sheet, a field's label dropped on the panel chosen in the list shows its Configure button, and
    ' the page chosen after it shows the page's properties again (the grid stayed hidden); a Pop-up CSS class typed there
    ' is in the page, and Edit > Undo takes it back out of the page's file.
    <Fact>
    Public Sub PropertySheetShowsThePageAfterAFieldLabelAndUndoesATypedValue()
        Dim folder As String = Copy("Sheet")
        Assert.Equal({"CityLabel no grid", "PAGE grid", "PAGE grid TypedPopup", "CityLabel no grid"},
                     DesignerInstall.Run(Function(session As PageSession) session.LabelThenPageTypedAndUndone(folder, "Customers", "Show-Customers-Table", "CustomersTableControl", "City", "Pop-up CSS class", "TypedPopup")))
        Assert.DoesNotContain("TypedPopup", File.ReadAllText(Path.Combine(folder, "Customers", "Show-Customers-Table.xml")))
    End Sub

    ' A table under Unrelated Tables of the toolbox's Reports and Forms tab (tagged with its panel style from the
    ' page style's toolbox styles, which the style lacked) dropped on the page's layout opens the Configuration Wizard on
    ' the table (the dialog now given its panel types and templates, the steps' lists made), which goes through its type,
    ' style and fields steps; Finish adds the table's panel to the page (its name had been added twice to the page's
    ' names) and the page's layout shows it in the cell it was dropped on; File > Save writes the panel to the page's
    ' file. A related table (Orders, by its key to Customers) dropped on the page's panel goes the same way; Rebuild All
    ' then builds the page with both (the one beside the page's panel in its cell had been left out of the markup, the
    ' related one nested in itself: CS0102), and the served page lists the three tables' rows, of Products (no pager) the
    ' first its Number of rows typed in the property sheet (1) lets through. A field's label dropped on the Products
    ' panel's layout is built inside the panel's control and served.
    <Fact>
    Public Sub DroppedTablePanelIsAddedToThePage()
        Dim folder As String = Copy("TablePanel")
        ' The toolbox shown is kept in the designer's settings for its next start: they are put back after.
        Dim settings As String = Path.Combine(DesignerInstall.Root(), "Designer", "Designer.config")
        Dim kept As String = File.ReadAllText(settings)
        Dim steps, related, labelled As String()
        Try
            steps = DesignerInstall.Run(Function(session As PageSession) session.DropTablePanelAndSave(folder, "Customers", "Show-Customers-Table", Nothing, "Data Entry Form for", "Unrelated Tables", "Products"))
            related = DesignerInstall.Run(Function(session As PageSession) session.DropTablePanelAndSave(folder, "Customers", "Show-Customers-Table", "CustomersTableControl", "Data Entry Form for", "Orders"))
            labelled = DesignerInstall.Run(Function(session As PageSession) session.DropFieldAndSave(folder, "Customers", "Show-Customers-Table", "ProductsTableControl", "Name", "Labels for"))
            labelled = labelled.Concat(DesignerInstall.Run(Function(session As PageSession) session.TypedInPropertySheetAndSaved(folder, "Customers", "Show-Customers-Table", "ProductsTableControl", "Number of rows", "1"))).ToArray()
        Finally
            File.WriteAllText(settings, kept)
        End Try
        Assert.Equal({"Show-Customers-Table: 1 rows, first <GEN:Panel NAME=""CustomersTableControl""/>", "tag PanelsTreeObject", "TypeStep", "StyleStep", "FieldStep"}, steps.Take(5))
        Assert.True(steps(5).StartsWith("Show-Customers-Table: 1 rows, first ") AndAlso steps(5).Contains("<GEN:TABLE NAME=""ProductsTableControl""/>"), steps(5))
        Dim saved As New GalvaVik.Designer.Cdf.ComponentDefinition(Path.Combine(folder, "Customers", "Show-Customers-Table.xml"))
        Assert.Contains("<GEN:TABLE NAME=""ProductsTableControl""/>", GalvaVik.Designer.LayoutDefinition.GetLayoutFromString(saved.GetLayoutDefinition()).GetLayoutByType(GalvaVik.Designer.LayoutType.PageLayout).Row(0).Cell(0).Value)
        Assert.True(saved.IsCompositorExisting("ProductsTableControl"))
        Dim built As String() = DesignerInstall.Run(Function(session As BuildSession) session.RebuildAll(folder, False, "Customers/Show-Customers-Table.aspx"))
        Dim shown As String = String.Join(Environment.NewLine, related.Concat(labelled).Concat(built))
        Assert.True(built(0) = "Finished." AndAlso built(built.Length - 1).Contains("<td>Ann</td><td>Oslo</td>") AndAlso built(built.Length - 1).Contains("<td>Pen</td><td>2.50</td>") AndAlso Not built(built.Length - 1).Contains("<td>Pad</td>") AndAlso
                    built(built.Length - 1).Contains("<td>2</td><td>2</td><td>2</td><td>1</td>"), shown)
        ' The Products panel's label is inside its control in the built page's markup (its layout had been left out), and served.
        Dim markup As String = File.ReadAllText(Path.Combine(folder, "Customers", "Show-Customers-Table.aspx"))
        Assert.True(Text.RegularExpressions.Regex.IsMatch(markup, "id=""ProductsTableControl"".*id=""NameLabel"" Text=""Name"".*</GalvaVikApp:ProductsTableControl>", Text.RegularExpressions.RegexOptions.Singleline) AndAlso
                    Text.RegularExpressions.Regex.IsMatch(built(built.Length - 1), "id=""ctl00_PageSection_ProductsTableControl"".*<span id=""ctl00_PageSection_NameLabel"">Name</span>", Text.RegularExpressions.RegexOptions.Singleline), markup & shown)
    End Sub

    ' On a record page: a related table (Members by the loan's guarantor, GuarantorID) dropped from the Reports and Forms
    ' tab on the Loans record panel of Edit-Loans keeps its key to the record panel, and the rebuilt page lists for each loan
    ' its guarantor alone (it listed every member), none without a loan.
    <Fact>
    Public Sub RelatedTablePanelListsTheRecordsRelatedRows()
        Dim result As String() = RelatedPanelServed("RelatedPanel", "Loans", "Edit-Loans", "LoansRecordControl", "Members (GuarantorID", "UPDATE Loans SET GuarantorID = 1 WHERE LoanID = 2", "UPDATE Loans SET GuarantorID = 2 WHERE LoanID = 2",
                                                    "Loans/Edit-Loans.aspx?Loans=1", "Loans/Edit-Loans.aspx?Loans=2", "Loans/Edit-Loans.aspx")
        Dim listed As Func(Of String, String) = Function(page) String.Join("|", {"<td>1</td><td>Ann</td>", "<td>2</td><td>Bob</td>"}.Where(Function(row) page.Contains(row)))
        Assert.True(result(0) = "Finished." AndAlso listed(result(result.Length - 3)) = "<td>2</td><td>Bob</td>" AndAlso listed(result(result.Length - 2)) = "<td>1</td><td>Ann</td>" AndAlso
                    listed(result(result.Length - 1)) = "" AndAlso result(result.Length - 1).Contains("MembersTableControl"), String.Join(Environment.NewLine, result))
    End Sub

    ' A child entry on a record page: Loans by its borrower (Loans (BorrowerID)) dropped from the Reports and Forms tab on
    ' the Members record panel of Show-Members keeps its key to the record panel, and the rebuilt page lists for each member the
    ' loans it borrows alone (it listed every loan), none without a member.
    <Fact>
    Public Sub ChildTablePanelListsTheRecordsOwnRows()
        Dim result As String() = RelatedPanelServed("ChildPanel", "Members", "Show-Members", "MembersRecordControl", "Loans (BorrowerID", "UPDATE Loans SET BorrowerID = 2 WHERE LoanID = 2", "UPDATE Loans SET BorrowerID = 1 WHERE LoanID = 2",
                                                    "Members/Show-Members.aspx?Members=1", "Members/Show-Members.aspx?Members=2", "Members/Show-Members.aspx")
        Dim listed As Func(Of String, String) = Function(page) String.Join("|", {"<td>1</td><td>1</td><td>2</td><td>10</td>", "<td>2</td><td>2</td><td>2</td><td>5</td>", "<td>3</td><td>1</td><td>2</td><td>20</td>"}.Where(Function(row) page.Contains(row)))
        Assert.True(result(0) = "Finished." AndAlso listed(result(result.Length - 3)) = "<td>1</td><td>1</td><td>2</td><td>10</td>|<td>3</td><td>1</td><td>2</td><td>20</td>" AndAlso
                    listed(result(result.Length - 2)) = "<td>2</td><td>2</td><td>2</td><td>5</td>" AndAlso listed(result(result.Length - 1)) = "" AndAlso result(result.Length - 1).Contains("LoansTableControl"), String.Join(Environment.NewLine, result))
    End Sub

    ' The sum of a field dropped from the Fields tab opens the sums and counts wizard; its Finish, refused by the edition
    ' (AggregateFunctions), leaves the wizard open with its name; begun past that check, Finish adds the sum and the query it reads to the page, the sum placed on the cell, and File > Save
    ' writes them.
    <Fact>
    Public Sub SumsWizardAddsASumToThePage()
        Dim folder As String = Copy("Sum")
        Assert.Equal({"OrdersTableControl: 2 rows, first ", "wizard: QuantitySumQuery",
                      "refused: The AggregateFunctions feature is not available in this GalvaVik Designer product edition.", "still open: QuantitySumQuery",
                      "OrdersTableControl: 2 rows, first <GEN:LITERAL NAME=""QuantitySumControl""/>"},
                     DesignerInstall.Run(Function(session As PageSession) session.DropSumAndSave(folder, "Orders", "Show-Orders-Table", "OrdersTableControl", "Sum of", "Orders", "Sum of Quantity")))
        Dim saved As New GalvaVik.Designer.Cdf.ComponentDefinition(Path.Combine(folder, "Orders", "Show-Orders-Table.xml"))
        Assert.Contains("<GEN:LITERAL NAME=""QuantitySumControl""/>", PanelCell(saved, "OrdersTableControl"))
        Dim query As GalvaVik.Designer.Cdf.ComponentAttributeGroup = saved.GetCompositor("QuantitySumQuery", False)
        Assert.Equal("Orders", query.GetAttribute("Table"))
        Assert.True(saved.IsCompositorExisting("QuantitySumControl"))
    End Sub

    ' The search and filter section of the Orders panel, chosen in the navigation list, shows the Filters tab; a filter by
    ' the parent table's City dropped on the section's cell is refused by the edition (AdvanceFiltering). Past that check the
    ' drop builds the filters wizard, which takes the one join path from Orders to Customers, and adds the filter with that
    ' join to the page the designer holds.
    <Fact>
    Public Sub FiltersWizardAddsAFilterToThePage()
        Assert.Equal({"Filters: 1 rows, first ; grid, toolbox Filters && Sort|Buttons|ASPX && Other Controls, no property sheet",
                      "refused: The AdvanceFiltering feature is not available in this GalvaVik Designer product edition.", "Filters: 1 rows, first ",
                      "past the check: True, <GEN:FIELDLABEL NAME=""CityLabel""/> <GEN:FIELDFILTER NAME=""CityFilter"" /> ",
                      "CityFilter: FieldFilter City, Orders.CustomerID = Customers.CustomerID"},
                     DesignerInstall.Run(Function(session As PageSession) session.DropFilter(Copy("Filter"), "Orders", "Show-Orders-Table", "Filters", "Filter", "Filter by Customers", "City")))
    End Sub

    ' Across a join: on the Loans table page of an application whose Loans has two keys to Members, a filter by the
    ' member's name dropped past the AdvanceFiltering check opens the filters wizard, whose diagram shows the join from
    ' Loans to Members with the first path selected (Finish enabled); the other path chosen there (Change Path, the
    ' guarantor's key), Finish adds the filter with that join, and File > Save writes it.
    <Fact>
    Public Sub FiltersWizardChoosesAJoinPathForAFilter()
        Dim folder As String = DesignerFixture.CopyApplication(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "designer-app", "FilterJoin", DesignerFixture.AppName), DesignerFixture.LoansApplicationFolder())
        Dim steps As String() = DesignerInstall.Run(Function(session As PageSession) session.DropFilter(folder, "Loans", "Show-Loans-Table", "Filters", "Filter", "Filter by Members", "MemberName"))
        Assert.True(steps.Length = 7 AndAlso steps(3) = "wizard: Loans | Members | , finish True" AndAlso steps(4) = steps(3), String.Join(Environment.NewLine, steps))
        Dim saved As GalvaVik.Designer.Cdf.ComponentAttributeGroup = New GalvaVik.Designer.Cdf.ComponentDefinition(Path.Combine(folder, "Loans", "Show-Loans-Table.xml")).GetCompositor("MemberNameFilter", False)
        Dim join As GalvaVik.Designer.Cdf.Generated.JoinType = saved.ControlsToFilter(0).JoinList(0).Join.Single()
        Assert.Equal("FieldFilter MemberName, Loans.GuarantorID = Members.MemberID", saved.GetAttribute("Type") & " " & saved.GetAttribute("Field") & ", " & join.LeftJoinContent.Table & "." & join.LeftJoinContent.Field & " = " & join.RightJoinContent.Table & "." & join.RightJoinContent.Field)
    End Sub

    ' On the served page: the sum of the loans' days, their average and the count of loans, the filter by the member's name across the guarantor's join and
    ' the From/To filter on the loan's days, added as above, are on the rebuilt Loans table page, the first listing the members' names; Bob chosen
    ' (the guarantor of the three loans) lists them, Ann (their borrower, not their guarantor) none, and Bob with days
    ' from 6 to 15 the loan of 10 days alone, each counted by the table's pager.
    <Fact>
    Public Sub BuiltFiltersNarrowTheRows()
        Dim folder As String = DesignerFixture.CopyApplication(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "designer-app", "FilterServed", DesignerFixture.AppName), DesignerFixture.LoansApplicationFolder())
        DesignerInstall.Run(Function(session As PageSession) session.DropSumAndSave(folder, "Loans", "Show-Loans-Table", "LoansTableControl", "Sum of", "Loans", "Sum of Days"))
        DesignerInstall.Run(Function(session As PageSession) session.DropSumAndSave(folder, "Loans", "Show-Loans-Table", "LoansTableControl", "Count of", "Loans"))
        DesignerInstall.Run(Function(session As PageSession) session.DropSumAndSave(folder, "Loans", "Show-Loans-Table", "LoansTableControl", "Average of", "Loans", "Average of Days"))
        DesignerInstall.Run(Function(session As PageSession) session.DropFilters(folder, "Loans", "Show-Loans-Table", "Filters", "Filter|Filter by Members|MemberName", "Filter|Filter by Loans|Days"))
        Dim result As String() = DesignerInstall.Run(Function(session As BuildSession) session.RebuildAllAndFilter(folder, "Loans/Show-Loans-Table.aspx",
                                                                                                                 "MemberNameFilter=Bob", "MemberNameFilter=Ann", "MemberNameFilter=Bob|DaysFromFilter=6|DaysToFilter=15"))
        Dim shown As String = String.Join(Environment.NewLine, result)
        Dim loans As String() = {"<td>1</td><td>1</td><td>2</td><td>10</td>", "<td>2</td><td>1</td><td>2</td><td>5</td>", "<td>3</td><td>1</td><td>2</td><td>20</td>"}
        Dim read As String = result(result.Length - 4)
        Assert.True(result(0) = "Finished." AndAlso loans.All(Function(l) read.Contains(l)) AndAlso read.Contains(">Ann</option>") AndAlso read.Contains(">Bob</option>"), shown)
        Assert.True(loans.All(Function(l) result(result.Length - 3).Contains(l)) AndAlso Not loans.Any(Function(l) result(result.Length - 2).Contains(l)), shown)
        Assert.True(result(result.Length - 1).Contains(loans(0)) AndAlso Not result(result.Length - 1).Contains(loans(1)) AndAlso Not result(result.Length - 1).Contains(loans(2)), shown)
        ' The sum of the days, their average and the count of loans (the sums wizard's, on the panel's first cell) are those of
        ' the loans listed (the average and the count were empty).
        Dim totals As Func(Of String, String) = Function(page) String.Join(" ", Text.RegularExpressions.Regex.Matches(Text.RegularExpressions.Regex.Match(page.Substring(Math.Max(0, page.IndexOf("ctl00_PageSection"))), "<tr><td>([^<]*)</td></tr>").Groups(1).Value, "\S+").Cast(Of Text.RegularExpressions.Match)().Select(Function(m) m.Value))
        Assert.Equal({"35 11.6667 3", "35 11.6667 3", "", "10 10 1"}, result.Skip(result.Length - 4).Select(totals))
        ' The table's pager counts the loans the posted filters let through.
        Assert.Equal({"3", "3", "0", "1"}, result.Skip(result.Length - 4).Select(Function(page) Text.RegularExpressions.Regex.Match(page, "Pagination_TotalItems"">(\d+)<").Groups(1).Value))
    End Sub

    ' Search Filter and Order Sort dropped from the Filters tab on the Loans table page's Filters section, saved,
    ' built and served: the Search label, the search box, its button and the Order Sort select of the table's columns are served in the section's cells; a text
    ' posted with the search button lists the loans holding it, a text none holds none, and a column chosen orders them.
    <Fact>
    Public Sub BuiltSearchAndOrderSortNarrowAndOrderTheRows()
        Dim folder As String = DesignerFixture.CopyApplication(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "designer-app", "SearchServed", DesignerFixture.AppName), DesignerFixture.LoansApplicationFolder())
        Dim steps As String() = DesignerInstall.Run(Function(session As PageSession) session.DropFiltersTabAndSave(folder, "Loans", "Show-Loans-Table", "Filters", "Filters", "Search Filter", "Order Sort"))
        Dim result As String() = DesignerInstall.Run(Function(session As BuildSession) session.RebuildAllAndFilter(folder, "Loans/Show-Loans-Table.aspx",
                                                                                                                 "SearchText=20|SearchButton=Search", "SearchText=99|SearchButton=Search", "OrderSort=Days Asc"))
        Dim shown As String = String.Join(Environment.NewLine, steps.Concat(result))
        Dim loans As String() = {"<td>1</td><td>1</td><td>2</td><td>10</td>", "<td>2</td><td>1</td><td>2</td><td>5</td>", "<td>3</td><td>1</td><td>2</td><td>20</td>"}
        Dim pages As String() = result.Skip(result.Length - 4).ToArray()
        Assert.True(result(0) = "Finished." AndAlso loans.All(Function(l) pages(0).Contains(l)) AndAlso pages(0).Contains("SearchText") AndAlso pages(0).Contains(">Days Asc</option>") AndAlso pages(0).Contains("<td>Search "), shown)
        Assert.True(pages(1).Contains(loans(2)) AndAlso Not pages(1).Contains(loans(0)) AndAlso Not pages(1).Contains(loans(1)) AndAlso Not loans.Any(Function(l) pages(2).Contains(l)), shown)
        Assert.True(pages(3).IndexOf(loans(1)) < pages(3).IndexOf(loans(0)) AndAlso pages(3).IndexOf(loans(0)) < pages(3).IndexOf(loans(2)) AndAlso pages(3).IndexOf(loans(1)) > 0, shown)
    End Sub

    ' Column filters: a range filter on Days, a drop-down filter on GuarantorID, Sort by and Selected filters dropped from
    ' the Column Filters tab on the Loans table panel, saved, built and served; posted, Days 7 to 14 with guarantor 2 lists the
    ' loan of 10 days alone with Selected filters checked (Show Included), all three loans unchecked (Show All), and Days Asc
    ' chosen orders the loans by their days; Sort by's label reads Sort By (it read Txt:SortBy).
    <Fact>
    Public Sub BuiltColumnFiltersNarrowTheRows()
        Dim folder As String = DesignerFixture.CopyApplication(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "designer-app", "ColumnFilters", DesignerFixture.AppName), DesignerFixture.LoansApplicationFolder())
        Dim steps As String() = DesignerInstall.Run(Function(session As PageSession) session.DropFiltersTabAndSave(folder, "Loans", "Show-Loans-Table", "LoansTableControl", "Column Filters", "Filter by Loans|Days", "Filter by Loans|GuarantorID", "Sort by", "Selected filters"))
        Dim result As String() = DesignerInstall.Run(Function(session As BuildSession) session.RebuildAllAndFilter(folder, "Loans/Show-Loans-Table.aspx", "DaysFromFilter=7|DaysToFilter=14|GuarantorIDFilter=2|ShowSelectedFilter=on", "DaysFromFilter=7|DaysToFilter=14|GuarantorIDFilter=2", "OrderSort=Days Asc"))
        Dim shown As String = String.Join(Environment.NewLine, steps.Concat(result))
        Dim loans As String() = {"<td>1</td><td>1</td><td>2</td><td>10</td>", "<td>2</td><td>1</td><td>2</td><td>5</td>", "<td>3</td><td>1</td><td>2</td><td>20</td>"}
        Assert.True(result(0) = "Finished." AndAlso {4, 2}.All(Function(i) loans.All(Function(l) result(result.Length - i).Contains(l))), shown)
        Assert.True(result(result.Length - 3).Contains(loans(0)) AndAlso Not result(result.Length - 3).Contains(loans(1)) AndAlso Not result(result.Length - 3).Contains(loans(2)), shown)
        Dim sorted As String = result(result.Length - 1)
        Assert.True(sorted.IndexOf(loans(1)) > 0 AndAlso sorted.IndexOf(loans(1)) < sorted.IndexOf(loans(0)) AndAlso sorted.IndexOf(loans(0)) < sorted.IndexOf(loans(2)), shown)
        Assert.True(Text.RegularExpressions.Regex.IsMatch(sorted, "SortByLabel""[^>]*>Sort By<"), shown)
    End Sub

    ' On a record page: the count of loans from the Fields tab, dropped on the Loans record panel, shows the count
    ' of all loans on the rebuilt Show record page (it was empty).
    <Fact>
    Public Sub BuiltRecordPageShowsTheCountOfLoans()
        Dim folder As String = DesignerFixture.CopyApplication(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "designer-app", "CountServed", DesignerFixture.AppName), DesignerFixture.LoansApplicationFolder())
        DesignerInstall.Run(Function(session As PageSession) session.DropSumAndSave(folder, "Loans", "Show-Loans", "LoansRecordControl", "Count of", "Loans"))
        Dim built As String() = DesignerInstall.Run(Function(session As BuildSession) session.RebuildAll(folder, False, "Loans/Show-Loans.aspx?Loans=1"))
        Assert.True(built(0) = "Finished." AndAlso Text.RegularExpressions.Regex.Match(built.Last(), "<tr><td>\s*(\d+)\s*</td></tr>").Groups(1).Value = "3", String.Join(Environment.NewLine, built))
    End Sub

    ' The Fields tab's Page Total and Grand Total of the loans' days dropped on the Loans table page and saved; on the
    ' rebuilt page, at its page size of 10 and on both pages of a page size of 2 (Go, then Next), the page total sums the
    ' days of the loans the page shows, the grand total those of every loan (they were empty labels).
    <Fact>
    Public Sub BuiltPageAndGrandTotalsSumTheDays()
        Dim folder As String = DesignerFixture.CopyApplication(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "designer-app", "TotalsServed", DesignerFixture.AppName), DesignerFixture.LoansApplicationFolder())
        DesignerInstall.Run(Function(session As PageSession) session.DropFiltersTabAndSave(folder, "Loans", "Show-Loans-Table", "LoansTableControl", "Fields", "Page Total|Loans|Days", "Grand Total|Loans|Days"))
        Dim result As String() = DesignerInstall.Run(Function(session As BuildSession) session.RebuildAllAndPage(folder, "Loans/Show-Loans-Table.aspx", "PageSize=2|PageSizeButton", "NextPage"))
        Dim total As Func(Of String, String, String) = Function(page, name) Text.RegularExpressions.Regex.Match(page, name & """[^>]*>([^<]*)<").Groups(1).Value
        Assert.True(result(0) = "Finished.", String.Join(Environment.NewLine, result))
        Assert.Equal({"35 35", "15 35", "20 35"}, result.Skip(result.Length - 3).Select(Function(page) total(page, "DaysPageTotal") & " " & total(page, "DaysGrandTotal")))
    End Sub

    ' The Charts tab's table dropped on the panel opens the charts wizard; its index step lists the linked tables by
    ' their display names and draws its preview chart (on the chart stand-in beside the program, not Mono's copy); a column
    ' of the table chosen, the preview shows the count of orders by it from the database; the wizard's Finish, refused by
    ' the edition (Charting), leaves it open with the column chosen, and begun past that check, Finish adds that chart and the query it reads to the page, the chart placed on the cell, and
    ' File > Save writes them.
    <Fact>
    Public Sub ChartsWizardAddsAChartOfATableColumnToThePage()
        Dim folder As String = Copy("Chart")
        Dim steps As String() = DesignerInstall.Run(Function(session As PageSession) session.DropChartAndSave(folder, "Orders", "Show-Orders-Table", "OrdersTableControl", "Orders", "Orders", "Quantity"))
        Assert.Equal({"OrdersTableControl: 2 rows, first ",
                      "tables: <Please select a table>|Customers|Orders|Products, preview Chart from bin/System.Windows.Forms.DataVisualization.dll",
                      "fields: <Please select a field>|CustomerID|OrderDate|OrderID|ProductID|Quantity",
                      "preview: 1 1, 3 1",
                      "refused: The Charting feature is not available in this GalvaVik Designer product edition.", "still open: Orders.Quantity",
                      "OrdersTableControl: 2 rows, first <asp:chart id=""OrdersCountChart"" runat=""server"" />"},
                     steps)
        Dim saved As New GalvaVik.Designer.Cdf.ComponentDefinition(Path.Combine(folder, "Orders", "Show-Orders-Table.xml"))
        Assert.Contains("<asp:chart id=""OrdersCountChart"" runat=""server"" />", PanelCell(saved, "OrdersTableControl"))
        Dim chart As GalvaVik.Designer.Cdf.ComponentAttributeGroup = saved.GetCompositor("OrdersCountChart", False)
        Assert.Equal({"System.Web.UI.DataVisualization.Charting.Chart", "OrdersCountQuery", "Quantity", "OrdersCount"},
                     {chart.GetAttribute("ControlClass"), chart.GetPropertyString("DataSourceName"), chart.GetPropertyString("Formula:IndexLabel"), chart.GetPropertyString("Formula:ValueData")})
        Dim query As GalvaVik.Designer.Cdf.ComponentAttributeGroup = saved.GetCompositor("OrdersCountQuery", False)
        Assert.Equal("Orders", query.GetAttribute("Table"))
        Assert.Equal({"Quantity None", " CountOf"}, query.Selects.Select(Function(s) s.Field & " " & s.SQLOperation.ToString()))
    End Sub

    ' The charts wizard with Average of the loans' days by their borrower previews the average of the days of
    ' each borrower's loans (it previewed their sum, 35).
    <Fact>
    Public Sub ChartsWizardPreviewsTheAverageOfAColumnByAnother()
        Dim folder As String = DesignerFixture.CopyApplication(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "designer-app", "ChartAverage", DesignerFixture.AppName), DesignerFixture.LoansApplicationFolder())
        Dim steps As String() = DesignerInstall.Run(Function(session As PageSession) session.DropChartAndSave(folder, "Loans", "Show-Loans-Table", "LoansTableControl", "Loans", "Loans", "BorrowerID", "Days"))
        Assert.True(steps(3) = "preview: 1 11.6667", String.Join(Environment.NewLine, steps))
    End Sub

    ' On the served page: the chart of the count of loans by their days, added by the charts wizard as above on the
    ' Loans table page or on its Show record page (no table panel), builds without errors, and the rebuilt page shows its
    ' points (label and value), those the wizard's preview showed, read from the database; a loan's days changed changes
    ' them, in the preview's order (by count, the largest first, as the wizard's default Smallest first reverses the
    ' query's ascending order).
    <Theory>
    <InlineData("Show-Loans-Table", "LoansTableControl")>
    <InlineData("Show-Loans", "LoansRecordControl")>
    Public Sub BuiltChartShowsItsPoints(page As String, panel As String)
        Dim folder As String = DesignerFixture.CopyApplication(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "designer-app", "ChartServed" & page, DesignerFixture.AppName), DesignerFixture.LoansApplicationFolder())
        Dim steps As String() = DesignerInstall.Run(Function(session As PageSession) session.DropChartAndSave(folder, "Loans", page, panel, "Loans", "Loans", "Days"))
        Assert.True(steps(3) = "preview: 10 1, 20 1, 5 1", String.Join(Environment.NewLine, steps))
        Dim database As New MySql.Data.MySqlClient.MySqlConnectionStringBuilder(DesignerFixture.Database())
        database.Database &= "_loans"
        Dim result As String()
        Try
            result = DesignerInstall.Run(Function(session As BuildSession)
                                             Dim built As String() = session.RebuildAll(folder, False, "Loans/" & page & ".aspx")
                                             BaseClassesDatabaseTests.ExecuteOn(database.ConnectionString, "UPDATE Loans SET Days = 10 WHERE Days = 5")
                                             Return built.Concat(session.Serve("Loans/" & page & ".aspx")).ToArray()
                                         End Function)
        Finally
            BaseClassesDatabaseTests.ExecuteOn(database.ConnectionString, "UPDATE Loans SET Days = 5 WHERE LoanID = 2")
        End Try
        Dim shown As String = String.Join(Environment.NewLine, result)
        ' The chart's table: a row per point, its label and value, in its order.
        Dim points As Func(Of String, IEnumerable(Of String)) = Function(served) Text.RegularExpressions.Regex.Matches(Text.RegularExpressions.Regex.Match(served, "LoansCountChart"">(.*?)</table>", Text.RegularExpressions.RegexOptions.Singleline).Groups(1).Value, "<td>([^<]*)</td><td>([^<]*)</td>").Cast(Of Text.RegularExpressions.Match)().Select(Function(m) m.Groups(1).Value & " " & m.Groups(2).Value)
        Assert.True(result(0) = "Finished." AndAlso String.Join(", ", points(result(result.Length - 2)).OrderBy(Function(t) t)) = "10 1, 20 1, 5 1" AndAlso String.Join(", ", points(result(result.Length - 1))) = "10 2, 20 1", shown)
    End Sub

    ' The Days value dropped from the Fields tab on the record panel of the Loans Add page, saved and
    ' rebuilt, is the input the page's Save reads Days from (it was ignored, the panel's own box for Days read): the loan
    ' posted with a number typed there has it in the database.
    <Fact>
    Public Sub DroppedFieldValueIsTheInputTheAddPageSaves()
        Dim folder As String = DesignerFixture.CopyApplication(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "designer-app", "AddValue", DesignerFixture.AppName), DesignerFixture.LoansApplicationFolder())
        DesignerInstall.Run(Function(session As PageSession) session.DropFieldAndSave(folder, "Loans", "Add-Loans", "LoansRecordControl", "Days"))
        Dim database As New MySql.Data.MySqlClient.MySqlConnectionStringBuilder(DesignerFixture.Database())
        database.Database &= "_loans"
        Try
            Dim result As String() = DesignerInstall.Run(Function(session As BuildSession) session.RebuildAllAndPage(folder, "Loans/Add-Loans.aspx", "Value1=1|Value2=2|Days=77|Save"))
            Using cn As New MySql.Data.MySqlClient.MySqlConnection(database.ConnectionString)
                cn.Open()
                Assert.True(result(0) = "Finished." AndAlso CLng(New MySql.Data.MySqlClient.MySqlCommand("SELECT COUNT(*) FROM Loans WHERE Days = 77", cn).ExecuteScalar()) = 1, String.Join(Environment.NewLine, result))
            End Using
        Finally
            BaseClassesDatabaseTests.ExecuteOn(database.ConnectionString, "DELETE FROM Loans WHERE LoanID > 3")
        End Try
    End Sub

    ' The navigation list above the layout of a Show Table and a Show record page, opened: each node hovered (the
    ' tree's NodeMouseHover) and Down and Up pressed on it leave the designer open (the preview images file,
    ' Designer/XML/LayoutTypeImagePath.xml, was not in the install: DirectoryNotFoundException; the page's node, whose
    ' layout names the page, then NullReferenceException); Escape then closes the list and leaves the page's layout shown
    ' (it ended the designer: LostFocus closed the closing list again, a stack overflow); the last node clicked in the list
    ' opened again shows its layout; Master page chosen in it opens the master page, as Application Explorer does (the
    ' explorer's paths have "/" on Mono: "does not exist").
    <Fact>
    Public Sub HoveringTheNavigationListKeepsTheDesignerOpen()
        Assert.Equal({"Show-Customers-Table: Master page|Master page/Show-Customers-Table.aspx|Master page/Show-Customers-Table.aspx/CustomersTableControl|" &
                      "Master page/Show-Customers-Table.aspx/CustomersTableControl/Filters, escape: open True list False, Show-Customers-Table: 1 rows, first <GEN:Panel NAME=""CustomersTableControl""/>, open True, Filters: 1 rows, first ",
                      "Show-Customers-Table master page: Presentation Layer (Pages)\Master Pages\Blank.master, editing Blank",
                      "Show-Customers: Master page|Master page/Show-Customers.aspx|Master page/Show-Customers.aspx/CustomersRecordControl, escape: open True list False, Show-Customers: 1 rows, first <GEN:Panel NAME=""CustomersRecordControl""/>, open True, CustomersRecordControl: 1 rows, first ",
                      "Show-Customers master page: Presentation Layer (Pages)\Master Pages\Blank.master, editing Blank"},
                     DesignerInstall.Run(Function(session As PageSession) session.HoverNavigationList(Copy("Hover"), "Customers", "Show-Customers-Table", "Show-Customers")))
    End Sub

    ' The sums wizard's sum of the loans' days on the Loans table page, and the charts wizard's chart of the loans
    ' by their days on the Loans record page, each chosen in the layout grid, show the block editor's Formulas tab (no
    ' CustomizationTabs.xml: none; the tabs of the control chosen first were kept): the sum its initialize formula as the
    ' wizard wrote it, the chart its value and index label. The chart's value typed there as a name its query lacks and its
    ' index label as the ID, then the sum of the days and the loan's ID added to the chart's query (its query wizard from
    ' the Data Sources tab, finished once: the chart, made with its title not shown, had no title to rename): the value
    ' is moved to the query's first aggregate, the sum; the SQL the wizard's last step and the Data Sources tab show sums
    ' and counts and groups by the plain selects; the page's file keeps the sum and the ID, and the rebuilt page's
    ' chart plots each loan's days by its ID (the value had named a column the query lacked, the label only renamed the
    ' days); the total is as before.
    <Fact>
    Public Sub FormulaTabShowsAndChangesTheChartsValue()
        Dim folder As String = DesignerFixture.CopyApplication(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "designer-app", "FormulaTab", DesignerFixture.AppName), DesignerFixture.LoansApplicationFolder())
        Dim settings As String = Path.Combine(DesignerInstall.Root(), "Designer", "Designer.config")
        Dim kept As String = File.ReadAllText(settings)
        Dim steps, added As String()
        Try
            DesignerInstall.Run(Function(session As PageSession) session.DropSumAndSave(folder, "Loans", "Show-Loans-Table", "LoansTableControl", "Sum of", "Loans", "Sum of Days"))
            DesignerInstall.Run(Function(session As PageSession) session.DropChartAndSave(folder, "Loans", "Show-Loans", "LoansRecordControl", "Loans", "Loans", "Days"))
            steps = DesignerInstall.Run(Function(session As PageSession) session.FormulasChosen(folder, "Loans", "Show-Loans-Table", "LoansTableControl", Nothing)).Concat(
                    DesignerInstall.Run(Function(session As PageSession) session.FormulasChosen(folder, "Loans", "Show-Loans", "LoansRecordControl", "NoSuchTotal", "LoanID"))).ToArray()
            added = DesignerInstall.Run(Function(session As PageSession) session.QueryFieldsAdded(folder, "Loans", "Show-Loans", "LoansRecordControl", "LoansCountQuery", "Loans.LoanID", "Sum of ...\Loans.Days"))
        Finally
            File.WriteAllText(settings, kept)
        End Try
        Dim sql As String = "SQL: SELECT [Loans].[Days], [Loans].[LoanID], SUM([Loans].[Days]) AS [DaysSum], COUNT(*) AS [LoansCount] FROM [Loans] GROUP BY [Loans].[Days], [Loans].[LoanID]"
        Assert.Equal({"FieldStep", "Loans.Days|Loans.LoanID|Sum of Loans.Days (DaysSum)|Count of Records of Loans (LoansCount)", "ShowStep", "QueryStep", "OrderByStep", "QueryFinishStep", sql, sql}, added)
        Dim sum As String = New GalvaVik.Designer.Cdf.ComponentDefinition(Path.Combine(folder, "Loans", "Show-Loans-Table.xml")).GetCompositor("DaysSumControl", False).GetPropertyString("InternalUse:InitializeFormula")
        Assert.Equal({"DaysSumControl: Formulas, Initialize " & sum, "LoansCountChart: Formulas, Value Data LoansCount, Index Label Days"}, steps)
        Dim chart As GalvaVik.Designer.Cdf.ComponentAttributeGroup = New GalvaVik.Designer.Cdf.ComponentDefinition(Path.Combine(folder, "Loans", "Show-Loans.xml")).GetCompositor("LoansCountChart", False)
        Assert.Equal({"DaysSum", "LoanID"}, {chart.GetPropertyString("Formula:ValueData"), chart.GetPropertyString("Formula:IndexLabel")})
        Dim built As String() = DesignerInstall.Run(Function(session As BuildSession) session.RebuildAll(folder, False, "Loans/Show-Loans-Table.aspx", "Loans/Show-Loans.aspx"))
        Dim points As String = String.Join(", ", Text.RegularExpressions.Regex.Matches(Text.RegularExpressions.Regex.Match(built.Last(), "LoansCountChart"">(.*?)</table>", Text.RegularExpressions.RegexOptions.Singleline).Groups(1).Value, "<td>([^<]*)</td><td>([^<]*)</td>").Cast(Of Text.RegularExpressions.Match)().Select(Function(m) m.Groups(1).Value & " " & m.Groups(2).Value).OrderBy(Function(t) t))
        Assert.True(built(0) = "Finished." AndAlso points = "1 10, 2 5, 3 20" AndAlso Text.RegularExpressions.Regex.Match(built(built.Length - 2), "<tr><td>\s*(\d+)\s*</td></tr>").Groups(1).Value = "35", String.Join(Environment.NewLine, built))
    End Sub

    ' The Reports & Forms tab clicked while no page is open lists its blank panels.
    <Fact>
    Public Sub ReportsTabClickedWithNoPageOpenListsTheBlankPanels()
        Assert.Equal({"Blank Panel without Header", "Blank Panel with Header"}, DesignerInstall.Run(Function(session As PageSession) session.ReportsTabWithNoPage()))
    End Sub

    ' The block editor's ASPX & Other Controls tab lists the GEN tags and the ASPX controls' folders (its
    ' install data, Design Themes/Common/Controls, was missing: one empty GEN node); a button dropped on the empty row inserted
    ' above the Loans table page's panel and a check box on the panel's cell, File > Save and Rebuild All: the served page holds
    ' each in its cell and no "junk" (the check box's entry had no names: its drop stopped, the first cell kept "junk" and it).
    <Fact>
    Public Sub OtherControlsTabDropsAnAspxControlOnThePage()
        Dim folder As String = DesignerFixture.CopyApplication(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "designer-app", "OtherControls", DesignerFixture.AppName), DesignerFixture.LoansApplicationFolder())
        Dim steps As String() = DesignerInstall.Run(Function(session As PageSession) session.DropOtherControlsAndSave(folder, "Loans", "Show-Loans-Table", "ASPX|Button", "ASPX|CheckBox"))
        Assert.True(steps(0) = "ASPX: Button|CheckBox|CheckBoxList|DropDownList|LinkButton|ListBox|RadioButton|RadioButtonList; GEN: HTML|HyperLink|Image|ImageButton|Label|LinkButton|Literal|PushButton", String.Join(Environment.NewLine, steps))
        Dim built As String() = DesignerInstall.Run(Function(session As BuildSession) session.RebuildAll(folder, False, "Loans/Show-Loans-Table.aspx"))
        Assert.True(built(0) = "Finished." AndAlso Not built.Last().Contains("junk") AndAlso Text.RegularExpressions.Regex.IsMatch(built.Last(), "<tr><td><input type=""submit""[^>]*id=""[^""]*Button""[^>]*/></td></tr>") AndAlso
                    Text.RegularExpressions.Regex.IsMatch(built.Last(), "LoansTableControl"".*<span class=""field_input""><input id=""[^""]*CheckBox"" type=""checkbox""", Text.RegularExpressions.RegexOptions.Singleline), String.Join(Environment.NewLine, steps.Concat(built)))
    End Sub

    ' The master page, opened from a table page's navigation list (Master page), a row inserted above its
    ' first and the Footer of the Header, Footer & Menu tab dragged onto that row's first cell, File > Save and Rebuild
    ' All: the served table page holds the header, the dropped footer and the master's own (the drop wrote no Layout: an
    ' empty row).
    <Fact>
    Public Sub FooterDroppedOnTheMasterPageIsServed()
        Dim folder As String = Copy("MasterFooter")
        Dim steps As String() = DesignerInstall.Run(Function(session As PageSession) session.DropOnMasterAndSave(folder, "Customers", "Show-Customers-Table", "Header", "Footers", "Footer"))
        Dim built As String() = DesignerInstall.Run(Function(session As BuildSession) session.RebuildAll(folder, False, "Customers/Show-Customers-Table.aspx"))
        Assert.True(built(0) = "Finished." AndAlso Text.RegularExpressions.Regex.Matches(built.Last(), "<table>\s*<tr><td></td></tr>\s*</table>").Count = 3, String.Join(Environment.NewLine, steps.Concat(built)))
    End Sub

    ' On a Blank Page made in the Customers folder (New > Blank Page) the Header, Footer & Menu tab lists the
    ' new menus and the application's Existing Menus > Menu (a page had no such tab, and the menu's definition named no
    ' device size, which ended the listing of both menu groups); Menu dragged onto the page's first cell, File > Save and
    ' Rebuild All: the served page holds the menu's links twice, the master's and the dropped one.
    <Fact>
    Public Sub MenuDroppedOnABlankPageIsServed()
        Dim folder As String = Copy("BlankMenu")
        Dim steps As String() = DesignerInstall.Run(Function(session As PageSession) session.DropOnBlankPageAndSave(folder, "Customers", "Existing Menus", "Menu"))
        Dim built As String() = DesignerInstall.Run(Function(session As BuildSession) session.RebuildAll(folder, False, "Customers/MyPage.aspx"))
        Dim shown As String = String.Join(Environment.NewLine, steps.Concat(built))
        Assert.True(steps(0) = "Headers: Header; Footers: Footer; New Menus: New Horizontal Menu; Existing Menus: Menu", shown)
        Assert.True(built(0) = "Finished." AndAlso Text.RegularExpressions.Regex.Matches(built.Last(), "href=""[^""]*Show-Products-Table\.aspx""").Count = 2, shown)
    End Sub

    ' On a Blank Page made in the Customers folder, New Menus > New Horizontal Menu dragged onto the page's
    ' first cell, File > Save and Rebuild All: the served page holds the new menu (Menu1, of its own file in Menu Panels
    ' with the application menu's items; the drop made no file and the cell was served empty) and the master's, and the
    ' new menu's Products link opens the Products rows.
    <Fact>
    Public Sub NewMenuDroppedOnABlankPageIsServed()
        Dim folder As String = Copy("BlankNewMenu")
        Dim steps As String() = DesignerInstall.Run(Function(session As PageSession) session.DropOnBlankPageAndSave(folder, "Customers", "New Menus", "New Horizontal Menu"))
        Dim built As String() = DesignerInstall.Run(Function(session As BuildSession) session.RebuildAllAndPage(folder, "Customers/MyPage.aspx", "@Menu1__ProductsMenuItem"))
        Dim shown As String = String.Join(Environment.NewLine, steps.Concat(built))
        Assert.True(steps(1) = "MyPage: 1 rows, first <GEN:MENU Name=""Menu1"" />" AndAlso built(0) = "Finished." AndAlso built.Last().Contains("<td>Pad</td>") AndAlso
                    Text.RegularExpressions.Regex.Matches(built(built.Length - 2), "href=""[^""]*Show-Products-Table\.aspx""").Count = 2, shown)
    End Sub

    ' On the Loans table page of a new application, the page chosen in the property sheet and its Display row's
    ' "…" pressed: the dialog's Page Title is enabled and shows the page's title (the pages the page builder made had no
    ' PageTitle literal: disabled); Loans List typed there, OK, File > Save and Rebuild All: the served page's title is it.
    <Fact>
    Public Sub DisplayDialogsPageTitleIsServed()
        Dim folder As String = DesignerFixture.CopyApplication(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "designer-app", "PageTitle", DesignerFixture.AppName), DesignerFixture.LoansApplicationFolder())
        Dim steps As String() = DesignerInstall.Run(Function(session As PageSession) session.PageTitleTypedAndSaved(folder, "Loans", "Show-Loans-Table", "Loans List"))
        Assert.Equal({"Page Title enabled True: Show-Loans-Table"}, steps)
        Dim built As String() = DesignerInstall.Run(Function(session As BuildSession) session.RebuildAll(folder, False, "Loans/Show-Loans-Table.aspx"))
        Assert.True(built(0) = "Finished." AndAlso Text.RegularExpressions.Regex.IsMatch(built.Last(), "<title>\s*Loans List\s*</title>"), String.Join(Environment.NewLine, built))
    End Sub

    ' On the menu panel (Menu Panels/Menu) of the Loans application, MembersMenuItem's Button actions "…" in the
    ' property sheet, its Go to action edited (Edit…) in the Action After Command wizard: on its URL step, Next and Finish
    ' are enabled (both stayed disabled), Finish refuses an empty page with the step's message and saves the page typed;
    ' the dialog's OK, File > Save, Rebuild All: the served Members link opens the Loans rows.
    <Fact>
    Public Sub MenuItemPageSetInTheActionWizardIsServed()
        Dim folder As String = DesignerFixture.CopyApplication(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "designer-app", "MenuItemPage", DesignerFixture.AppName), DesignerFixture.LoansApplicationFolder())
        Dim steps As String() = DesignerInstall.Run(Function(session As PageSession) session.ButtonPageSetAndSaved(folder, "Menu Panels", "Menu", "MembersMenuItem", "../Loans/Show-Loans-Table.aspx"))
        Assert.Equal({"URL '': next True, finish True", "URL '../Loans/Show-Loans-Table.aspx': next True, finish True", "URL is missing: Please enter the URL of the page."}, steps)
        Dim built As String() = DesignerInstall.Run(Function(session As BuildSession) session.RebuildAllAndPage(folder, "Shifts/Show-Shifts-Table.aspx", "@>Members</a>"))
        Assert.True(built(0) = "Finished." AndAlso built.Last().Contains("<td>1</td><td>1</td><td>2</td><td>10</td>"), String.Join(Environment.NewLine, built))
    End Sub

    ' On the Loans application, LoansMenuItem's Go to set in the Action After Command wizard with the
    ' pop-up style, a PushButton, a LinkButton and an ImageButton dropped from the ASPX & Other Controls tab on Edit-Loans,
    ' the PushButton's Text typed in the property sheet and each one's Go to set in the same wizard, each saved; Rebuild All:
    ' the served Loans link opens its page in a pop-up window, and each button (the PushButton shown with its text),
    ' posted, sends the browser to its page.
    <Fact>
    Public Sub MenuItemPopupAndADroppedButtonsPageAreServed()
        Dim folder As String = DesignerFixture.CopyApplication(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "designer-app", "ButtonStyle", DesignerFixture.AppName), DesignerFixture.LoansApplicationFolder())
        Dim members As String = "../Members/Show-Members-Table.aspx"
        Dim steps As String() = DesignerInstall.Run(Function(session As PageSession) session.ButtonPageSetAndSaved(folder, "Menu Panels", "Menu", "LoansMenuItem", members, "Popup")).Concat(
            DesignerInstall.Run(Function(session As PageSession) session.DropOtherControlsAndSave(folder, "Loans", "Edit-Loans", "GEN|PushButton", "GEN|LinkButton", "GEN|ImageButton"))).Concat(
            DesignerInstall.Run(Function(session As PageSession) session.TypedInPropertySheetAndSaved(folder, "Loans", "Edit-Loans", "MyPushButton", "Text", "Members"))).Concat(
            DesignerInstall.Run(Function(session As PageSession) session.ButtonPageSetAndSaved(folder, "Loans", "Edit-Loans", "MyPushButton", members, "GoToURL"))).Concat(
            DesignerInstall.Run(Function(session As PageSession) session.ButtonPageSetAndSaved(folder, "Loans", "Edit-Loans", "MyLinkButton", members, "GoToURL"))).Concat(
            DesignerInstall.Run(Function(session As PageSession) session.ButtonPageSetAndSaved(folder, "Loans", "Edit-Loans", "MyImageButton", "../Shifts/Show-Shifts-Table.aspx", "GoToURL"))).ToArray()
        Dim built As String() = DesignerInstall.Run(Function(session As BuildSession) session.RebuildAllAndPage(folder, "Loans/Edit-Loans.aspx", "MyPushButton", Nothing, "MyLinkButton", Nothing, "MyImageButton"))
        Dim shown As String = String.Join(Environment.NewLine, steps.Concat(built))
        Assert.True(built(0) = "Finished." AndAlso Text.RegularExpressions.Regex.IsMatch(built(built.Length - 6), "<a [^>]*onclick=""window\.open\((&#39;|')\.\./Members/Show-Members-Table\.aspx[^>]*>Loans</a>") AndAlso
                    Text.RegularExpressions.Regex.IsMatch(built(built.Length - 6), "<input type=""submit"" name=""[^""]*\$MyPushButton"" value=""Members""") AndAlso Text.RegularExpressions.Regex.IsMatch(built(built.Length - 5), "<title>\s*Show-Members-Table\s*</title>") AndAlso
                    Text.RegularExpressions.Regex.IsMatch(built(built.Length - 3), "<title>\s*Show-Members-Table\s*</title>") AndAlso Text.RegularExpressions.Regex.IsMatch(built.Last(), "<title>\s*Show-Shifts-Table\s*</title>"), shown)
    End Sub

    ' The designer's Back and Forward: panels X, Y, X, Z of a page visited, back to the first, Y deleted from the history
    ' (its panel removed), so the two X entries meet; Forward passes the equal entry and lands on Z.
    <Fact>
    Public Sub ForwardPastEqualEntriesLandsOnTheNextPanel()
        Dim history As New NavigationHistory()
        For Each panel As String In {"X", "Y", "X", "Z"}
            history.Push(panel, "Page")
        Next
        history.NavigateBackward()
        history.NavigateBackward()
        history.NavigateBackward()
        history.DeleteHistoryForElement("Page", "Y")
        Assert.Equal("Z", history.NavigateForward().PanelName)
        Assert.Equal("X", history.NavigateBackward().PanelName)
    End Sub

    ' The first cell of the panel's layout in the page's file.
    Private Shared Function PanelCell(saved As GalvaVik.Designer.Cdf.ComponentDefinition, panel As String) As String
        Return GalvaVik.Designer.LayoutDefinition.GetLayoutFromString(saved.GetLayoutDefinition()).GetDataLayout(panel, GalvaVik.Designer.LayoutType.PanelLayout).Row(0).Cell(0).Value
    End Function

    ' In a copy of the loans application, the entry under the Reports and Forms tab's Report for dropped on the page's panel and
    ' saved; then, with the update made in its database (the undo made after), Rebuild All and the pages served.
    Private Shared Function RelatedPanelServed(name As String, pageFolder As String, page As String, panel As String, entry As String, update As String, undo As String, ParamArray pages As String()) As String()
        Dim folder As String = DesignerFixture.CopyApplication(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "designer-app", name, DesignerFixture.AppName), DesignerFixture.LoansApplicationFolder())
        Dim settings As String = Path.Combine(DesignerInstall.Root(), "Designer", "Designer.config")
        Dim config As String = File.ReadAllText(settings)
        Try
            DesignerInstall.Run(Function(session As PageSession) session.DropTablePanelAndSave(folder, pageFolder, page, panel, "Report for", entry))
        Finally
            File.WriteAllText(settings, config)
        End Try
        Dim database As New MySql.Data.MySqlClient.MySqlConnectionStringBuilder(DesignerFixture.Database())
        database.Database &= "_loans"
        BaseClassesDatabaseTests.ExecuteOn(database.ConnectionString, update)
        Try
            Return DesignerInstall.Run(Function(session As BuildSession) session.RebuildAll(folder, False, pages))
        Finally
            BaseClassesDatabaseTests.ExecuteOn(database.ConnectionString, undo)
        End Try
    End Function

    ' A component renamed with no type given, in a panel with no buttons and no pagination (as a panel read from a page
    ' without them is), is renamed among the panel's field values.
    <Fact>
    Public Sub RenameWithNoTypeReachesAFieldValueOfAPanelWithoutButtonsOrPagination()
        Dim panel As New GalvaVik.Designer.PanelControl()
        panel.LayoutDef = New GalvaVik.Designer.LayoutDefinition()
        panel.FieldValues = {New GalvaVik.Designer.FieldValueControl("CityText", "Customers", "City")}
        GalvaVik.DesignerUI.PageBuilder.PageUtils.RenameComponentInPanelControl(Nothing, "CityText", "TownText", "", panel)
        Assert.Equal("TownText", panel.FieldValues(0).Name)
    End Sub

    ' A copy of the application fixture of the test's own.
    Private Shared Function Copy(name As String) As String
        Return DesignerFixture.CopyApplication(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "designer-app", name, DesignerFixture.AppName))
    End Function

End Class

''' <summary>The application open in the main window, and one of its pages selected in Application Explorer.</summary>
Public Class PageSession
    Inherits DesignerSession

    ''' <summary>For each of View's Layout Editor, Live Preview and Databases clicked in turn: which view item is checked, the
    ''' tab of Application Explorer shown and what the page's work area shows.</summary>
    Public Function SwitchViews(folder As String, pageFolder As String, page As String) As String()
        Start()
        If Not OpenApplication(folder) Then Return Messages
        SelectPage(pageFolder, page)
        Dim form As MainForm = MainForm.Instance
        Dim views As New List(Of String)
        For Each item As MenuItem In {form.miView_TablesAndFields, form.miView_LivePreview, form.miView_DesignMode}
            item.PerformClick()
            DesignerWindow.Pump(2)
            Dim p As DesignAndPreviewPage = form.CurrentDesignAndPreviewPage
            Dim checks As String = String.Join("", {form.miView_DesignMode, form.miView_LivePreview, form.miView_TablesAndFields}.Select(Function(i) If(i.Checked, i.Text, "")))
            views.Add(item.Text & ": " & If(checks = item.Text, "checked", "checked " & checks) & ", explorer " & form.objTreeView.SelectedPage.Text & ", " &
                      If(p.PreviewPanel.Controls.Contains(p.BlockEditPanel), "editor", "") & If(p.VBrowser IsNot Nothing AndAlso p.VBrowser.Parent IsNot Nothing, "browser", "") & " shown")
        Next
        Return views.Concat(Boxes()).ToArray()
    End Function

    ''' <summary>For each page, opened in the layout editor, its navigation list opened (the drop-down button): each node
    ''' hovered (the tree's NodeMouseHover) and Down and Up pressed (its KeyDown), then Escape pressed; the list opened again
    ''' and the last node clicked, then opened again and Master page clicked. Returns per page the nodes, after Escape and
    ''' after the click whether the main window is open and the layout the editor shows, after Master page the node
    ''' Application Explorer selects and the page the editor edits, then the message boxes.</summary>
    Public Function HoverNavigationList(folder As String, pageFolder As String, ParamArray pages As String()) As String()
        Start()
        If Not OpenApplication(folder) Then Return Messages
        Dim steps As New List(Of String)
        For Each page As String In pages
            SelectPage(pageFolder, page)
            MainForm.Instance.miView_DesignMode.PerformClick()
            DesignerWindow.Pump(2)
            Dim list As QuickNavigationList = MainForm.Instance.CurrentDesignAndPreviewPage.DropDownNavigationList
            list.btnDropDown.PerformClick()
            DesignerWindow.Pump(1)
            Dim tree As TreeView = list.treeForm.trvTree
            For Each node As TreeNode In AllNodes(tree.Nodes)
                Raise(tree, "OnNodeMouseHover", New TreeNodeMouseHoverEventArgs(node))
                Raise(tree, "OnKeyDown", New KeyEventArgs(Keys.Down))
                Raise(tree, "OnKeyDown", New KeyEventArgs(Keys.Up))
            Next
            Raise(tree, "OnKeyDown", New KeyEventArgs(Keys.Escape))
            Dim escaped As String = ", escape: open " & MainForm.Instance.Visible & " list " & list.treeForm.Visible & ", " & Layout()
            Dim nodes As String = String.Join("|", NodePaths(tree.Nodes, ""))
            ClickNode(list, Function(t) AllNodes(t.Nodes).Last())
            steps.Add(page & ": " & nodes & escaped & ", open " & MainForm.Instance.Visible & ", " & Layout())
            ClickNode(list, Function(t) t.Nodes(0))
            steps.Add(page & " master page: " & MainForm.Instance.objTreeView.SelectedNode.FullPath & ", editing " & MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CompDef.GetSelfAttribute("Name", Nothing))
        Next
        Return steps.Concat(Boxes()).ToArray()
    End Function

    Private Shared Iterator Function AllNodes(nodes As TreeNodeCollection) As IEnumerable(Of TreeNode)
        For Each node As TreeNode In nodes
            Yield node
            For Each child As TreeNode In AllNodes(node.Nodes)
                Yield child
            Next
        Next
    End Function

    ' The navigation list opened again and the node chosen (clicked) in it.
    Private Shared Sub ClickNode(list As QuickNavigationList, node As Func(Of TreeView, TreeNode))
        list.btnDropDown.PerformClick()
        DesignerWindow.Pump(1)
        Raise(list.treeForm.trvTree, "OnNodeMouseClick", New TreeNodeMouseClickEventArgs(node(list.treeForm.trvTree), MouseButtons.Left, 1, 0, 0))
        DesignerWindow.Pump(1)
    End Sub

    Private Shared Sub Raise(control As Control, method As String, args As EventArgs)
        GetType(TreeView).GetMethod(method, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(control, {args})
        DesignerWindow.Pump(0.2)
    End Sub

    ''' <summary>View > Live Preview of the page, whose build stops at the edition's build limit, then the build begun past
    ''' the limit in the status dialog BuildMenuHandler.BuildApplication makes for it. Returns the dialog's last message
    ''' with the build-complete events' success, the address the browser loaded and whether the server's answer was HTML,
    ''' and the message boxes.</summary>
    Public Function LivePreview(folder As String, pageFolder As String, page As String) As String()
        Start()
        If Not OpenApplication(folder) Then Return Messages
        SelectPage(pageFolder, page)
        Dim form As MainForm = MainForm.Instance
        Dim built As String = ""
        AddHandler form.BuildComplete, Sub(sender As Object, args As BuildCompleteEventArgs) built &= ", build " & args.BuildWasSuccessful
        form.miView_LivePreview.PerformClick()
        DesignerWindow.Pump(2)
        Dim dialog As GalvaVik.Designer.BuildStatusDialog = Build(New GalvaVik.Designer.BuildStatusDialog(False, DesignAndPreviewPage.BuildAll, False, False, Nothing, GalvaVik.Designer.DesignerSettings.Current.UsePreCompilation, Nothing, False))
        Dim browser As VirtualBrowser = form.CurrentDesignAndPreviewPage.VBrowser
        WaitFor(Function() Not String.IsNullOrEmpty(browser.GetAbsoluteUrl()), 30)
        Dim html As String = If(browser.AxWebBrowser2.WebView.GetHtml(), "")
        GalvaVik.Designer.WebServerUtils.WebServerStop()
        Return {dialog.lblProgressMessage.Text & built, browser.GetAbsoluteUrl(), If(html.Contains("<html"), "html", "no html")}.Concat(Messages).ToArray()
    End Function

    ''' <summary>View > Live Preview of the page, then its top bar resized; each time whether the preview panel's background
    ''' is black and whether the mobile frame shows, then the message boxes.</summary>
    Public Function LivePreviewFrame(folder As String, pageFolder As String, page As String) As String()
        Start()
        If Not OpenApplication(folder) Then Return Messages
        SelectPage(pageFolder, page)
        Dim form As MainForm = MainForm.Instance
        form.miView_LivePreview.PerformClick()
        DesignerWindow.Pump(2)
        Dim p As DesignAndPreviewPage = form.CurrentDesignAndPreviewPage
        Dim shown As Func(Of String) = Function() "black " & (p.PreviewPanel.BackColor = System.Drawing.Color.Black) & ", frame " & p.MobilePreviewImage.Visible
        Dim steps As New List(Of String) From {shown()}
        p.pnlTopLiveControl.Width += 20
        DesignerWindow.Pump(1)
        steps.Add(shown())
        GalvaVik.Designer.WebServerUtils.WebServerStop()
        Return steps.Concat(Messages).ToArray()
    End Function

    ''' <summary>The page open in the layout editor (View > Layout Editor, Toolbox, Properties) as it shows, a row inserted
    ''' above its first row (the grid's row menu) as it shows then, and File > Save.</summary>
    Public Function InsertRowAndSave(folder As String, pageFolder As String, page As String) As String()
        OpenInLayoutEditor(folder, pageFolder, page)
        Dim form As MainForm = MainForm.Instance
        form.miView_Toolbox.PerformClick()
        form.miView_Property.PerformClick()
        DesignerWindow.Pump(1)
        Dim steps As New List(Of String) From {Layout() & Panes()}
        InsertRowAbove()
        steps.Add(Layout() & Panes())
        form.miFile_Save.PerformClick()
        DesignerWindow.Pump(1)
        Return steps.Concat(Boxes()).ToArray()
    End Function

    ''' <summary>A row inserted in the page's layout, then Edit > Undo and Edit > Redo with the grid focused; then the panel's
    ''' cell copied and pasted on the cell to its right (Edit menu), and the page's layout as the page now holds it.</summary>
    Public Function InsertRowUndoRedo(folder As String, pageFolder As String, page As String) As String()
        OpenInLayoutEditor(folder, pageFolder, page)
        Dim form As MainForm = MainForm.Instance
        Dim steps As New List(Of String)
        Dim rows As Func(Of String) = Function() Layout().Split(":"c)(1).Split(","c)(0) & ", undo " & form.miEdit_Undo.Enabled & ", redo " & form.miEdit_Redo.Enabled
        InsertRowAbove()
        steps.Add("inserted:" & rows())
        DesignerWindow.GiveInputFocus(form)
        form.CurrentDesignAndPreviewPage.blockEditor.DataGridEditor1.CurrentGrid.Focus()
        For Each item As MenuItem In {form.miEdit_Undo, form.miEdit_Redo}
            item.PerformClick()
            DesignerWindow.Pump(1)
            steps.Add(If(item Is form.miEdit_Undo, "undone:", "redone:") & rows())
        Next
        RightClickCell(0, 1)
        EditMenu(form.miEdit_Copy)
        RightClickCell(1, 1)
        EditMenu(form.miEdit_Paste)
        Dim pageLayout As GalvaVik.Designer.DataLayout = GalvaVik.Designer.LayoutDefinition.GetLayoutFromString(form.CurrentDesignAndPreviewPage.blockEditor.CompDef.GetLayoutDefinition()).GetLayoutByType(GalvaVik.Designer.LayoutType.PageLayout)
        steps.Add("pasted: " & String.Join(" / ", pageLayout.Row.Select(Function(r) String.Join("|", r.Cell.Select(Function(c) c.Value)))))
        Return steps.Concat(Boxes()).ToArray()
    End Function

    ''' <summary>The Edit menu opened (its items enabled for the focused control) and the item clicked.</summary>
    Private Shared Sub EditMenu(item As MenuItem)
        GetType(MenuItem).GetMethod("OnPopup", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(item.Parent, {EventArgs.Empty})
        item.PerformClick()
        DesignerWindow.Pump(1)
    End Sub

    ''' <summary>A right click on the grid's cell (column, row), which selects it, and its menu closed again.</summary>
    Private Shared Sub RightClickCell(column As Integer, row As Integer)
        Dim grid As GalvaVik.Designer.CustomDataGrid.Grid = MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.DataGridEditor1.CurrentGrid
        Dim cell As System.Drawing.Rectangle = grid.GetCellDisplayRectangle(column, row, False)
        GetType(Control).GetMethod("OnMouseDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(grid, {New MouseEventArgs(MouseButtons.Right, 1, cell.X + cell.Width \ 2, cell.Y + cell.Height \ 2, 0)})
        DesignerWindow.Pump(0.5)
        CType(GetType(GalvaVik.Designer.CustomDataGrid.Grid).GetField("cellMenu", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(grid), ContextMenuStrip).Close()
        DesignerWindow.GiveInputFocus(MainForm.Instance)
        grid.Focus()
    End Sub

    ''' <summary>A Reports & Forms tab clicked with no page open: its nodes, then the message boxes.</summary>
    Public Function ReportsTabWithNoPage() As String()
        Start()
        Dim tab As New ReportFormTab()
        GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(tab, {EventArgs.Empty})
        Return tab.trFields.Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text).Concat(Boxes()).ToArray()
    End Function

    ''' <summary>The page open in the layout editor with the toolbox shown, its ASPX & Other Controls tab's nodes (each
    ''' folder with its children), then a row inserted above the page's first row and each node at the end of a path
    ''' ("ASPX|CheckBox") dragged onto that row's first cell (DragToFirstCell), the next path's entry dropped as the tab lists it on the
    ''' first cell of the row below (DropOnFirstCell), and File > Save. Returns the nodes, the layout after and the message boxes.</summary>
    Public Function DropOtherControlsAndSave(folder As String, pageFolder As String, page As String, ParamArray paths As String()) As String()
        OpenInLayoutEditor(folder, pageFolder, page)
        MainForm.Instance.miView_Toolbox.PerformClick()
        DesignerWindow.Pump(1)
        Dim editor As BlockEditor = MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor
        ToolboxNode(editor.GTab.trFields, "ASPX")
        Dim steps As New List(Of String) From {String.Join("; ", editor.GTab.trFields.Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text & ": " & String.Join("|", n.Nodes.Cast(Of TreeNode)().Select(Function(c) c.Text))))}
        InsertRowAbove()
        For i As Integer = 0 To paths.Length - 1
            Dim node As TreeNode = ToolboxNode(editor.GTab.trFields, "ASPX", paths(i).Split("|"c))
            If i = 0 Then DragToFirstCell(editor.GTab.trFields, node) Else DropOnFirstCell(editor.GTab.trFields, node, i)
        Next
        steps.Add(Layout())
        MainForm.Instance.miFile_Save.PerformClick()
        DesignerWindow.Pump(1)
        Return steps.Concat(Boxes()).ToArray()
    End Function

    ''' <summary>The page open in the layout editor, Master page chosen in its navigation list, the toolbox shown, a row
    ''' inserted above the master's first row and the node at the end of the path in the toolbox tab (its title beginning
    ''' with tab) dragged onto that row's first cell (DragToFirstCell), and File > Save. Returns the layout after the drop
    ''' and the message boxes.</summary>
    Public Function DropOnMasterAndSave(folder As String, pageFolder As String, page As String, tab As String, ParamArray path As String()) As String()
        OpenInLayoutEditor(folder, pageFolder, page)
        ClickNode(MainForm.Instance.CurrentDesignAndPreviewPage.DropDownNavigationList, Function(t) t.Nodes(0))
        MainForm.Instance.miView_Toolbox.PerformClick()
        DesignerWindow.Pump(1)
        Dim editor As BlockEditor = MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor
        Dim tree As TreeView = If(tab = "ASPX", editor.GTab.trFields, editor.HeaderFooterMenuTab.trFields)
        ToolboxNode(tree, tab)
        InsertRowAbove()
        DragToFirstCell(tree, ToolboxNode(tree, tab, path))
        Dim steps As New List(Of String) From {Layout()}
        MainForm.Instance.miFile_Save.PerformClick()
        DesignerWindow.Pump(1)
        Return steps.Concat(Boxes()).ToArray()
    End Function

    ''' <summary>New > Blank Page in the page folder (Application Explorer's context menu), the page made (MyPage) open in
    ''' the layout editor with the toolbox shown: the Header, Footer & Menu tab's groups (each with its children), then the
    ''' node at the end of the path dragged onto the page's first cell (DragToFirstCell), and File > Save.</summary>
    Public Function DropOnBlankPageAndSave(folder As String, pageFolder As String, ParamArray path As String()) As String()
        Start()
        If Not OpenApplication(folder) Then Throw New InvalidOperationException("not open: " & String.Join(" | ", Messages))
        MainForm.Instance.objTreeView.SelectedNode = MainForm.Instance.objTreeView.FindNodeByNodePath("Presentation Layer (Pages)\" & pageFolder)
        MainForm.Instance.ContextMenuNew.Items.Cast(Of ToolStripItem)().First(Function(i) i.Text = "Blank Page").PerformClick()
        SelectPage(pageFolder, "MyPage")
        MainForm.Instance.miView_DesignMode.PerformClick()
        MainForm.Instance.miView_Toolbox.PerformClick()
        DesignerWindow.Pump(2)
        Dim tree As TreeView = MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.HeaderFooterMenuTab.trFields
        ToolboxNode(tree, "Header")
        Dim steps As New List(Of String) From {String.Join("; ", tree.Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text & ": " & String.Join("|", n.Nodes.Cast(Of TreeNode)().Select(Function(c) c.Text))))}
        DragToFirstCell(tree, ToolboxNode(tree, "Header", path))
        steps.Add(Layout())
        MainForm.Instance.miFile_Save.PerformClick()
        DesignerWindow.Pump(1)
        Return steps.Concat(Boxes()).ToArray()
    End Function

    ''' <summary>The page open in the layout editor, the page chosen in the property sheet (View > Properties) and its Display
    ''' row's "…" pressed: in the dialog, its Page Title's state and text, then the title typed there and OK; File > Save.</summary>
    Public Function PageTitleTypedAndSaved(folder As String, pageFolder As String, page As String, title As String) As String()
        OpenInLayoutEditor(folder, pageFolder, page)
        Dim steps As New List(Of String)
        PropertyDialogAndSave("PAGE", "Display",
            Sub(d)
                Dim binder As SelfStyleBinder = DesignerWindow.AllControls(d).OfType(Of SelfStyleBinder)().First()
                steps.Add("Page Title enabled " & binder.PnlPageTitle.Enabled & ": " & binder.txtTextBox.Text)
                binder.txtTextBox.Text = title
                d.btnOK.PerformClick()
            End Sub)
        Return steps.Concat(Boxes()).ToArray()
    End Function

    ''' <summary>The page open in the layout editor, the control chosen in the property sheet (View > Properties) and its
    ''' Button actions row's "…" pressed: in the dialog its Go to action (the list's first, Stay on a button given no page)
    ''' chosen and Edit…; in the Action After Command wizard the style given checked ("Popup", "GoToURL"), Next, then on
    ''' the URL step the URL emptied and Finish pressed (if enabled), then the url typed and Finish; the
    ''' dialog's OK and File > Save. Returns the URL step's Next and Finish as each URL is pressed, then the message boxes.</summary>
    Public Function ButtonPageSetAndSaved(folder As String, pageFolder As String, page As String, control As String, url As String, Optional style As String = Nothing) As String()
        OpenInLayoutEditor(folder, pageFolder, page)
        Dim steps As New List(Of String)
        PropertyDialogAndSave(control, "Button actions",
            Sub(d)
                Dim panel As ButtonPropertiesPanel = DesignerWindow.AllControls(d).OfType(Of ButtonPropertiesPanel)().First(Function(p) p.Visible)
                panel.lstbxActionAfterCommand.SelectedItem = panel.lstbxActionAfterCommand.Items(0)
                Drive(Of ActionAfterCommandWizardDialog)(AddressOf panel.btnEditActionAfterCommand.PerformClick,
                    Function() Application.OpenForms.OfType(Of ActionAfterCommandWizardDialog)().FirstOrDefault(),
                    Sub(w)
                        Dim button As Func(Of String, Button) = Function(name) CType(w.CurrentWizard.Controls.Find(name, True)(0), Button)
                        If style IsNot Nothing Then CType(w.CurrentWizard._actionTypeSelectionStep.Controls.Find("rbtn" & style, True)(0), RadioButton).Checked = True
                        button("next").PerformClick()
                        For Each typed As String In {"", url}
                            w.CurrentWizard._spesificURLSetupStep.txtURL.Text = typed
                            steps.Add("URL '" & typed & "': next " & button("next").Enabled & ", finish " & button("finish").Enabled)
                            If button("finish").Enabled Then button("finish").PerformClick()
                        Next
                        If w.Visible Then w.Close()
                    End Sub,
                    Sub(w) w.Close())
                d.btnOK.PerformClick()
            End Sub)
        Return steps.Concat(Boxes()).ToArray()
    End Function

    ''' <summary>The page open in the layout editor, the control chosen in the property sheet (View > Properties), its Button
    ''' row expanded and each value ("Text=Lending") typed in the row's property; File > Save. Returns the grid's errors.</summary>
    Public Function ButtonRowTypedAndSaved(folder As String, pageFolder As String, page As String, control As String, ParamArray values As String()) As String()
        OpenInLayoutEditor(folder, pageFolder, page)
        MainForm.Instance.miView_Property.PerformClick()
        DesignerWindow.Pump(1)
        Dim sheet As PropertySheet = MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.PropertySheet
        sheet.SelectedControlName = sheet.ControlDropdown.Items.Cast(Of Object)().First(Function(i) i.ToString().StartsWith(control)).ToString()
        DesignerWindow.Pump(1)
        DesignerWindow.GridProperty(sheet.propertyGridEx1, "Button").Expanded = True
        Dim steps As String() = values.Select(Function(v) DesignerWindow.TypeInGrid(sheet.propertyGridEx1, v.Split("="c)(0), v.Split("="c)(1))).Where(Function(e) e IsNot Nothing).ToArray()
        MainForm.Instance.miFile_Save.PerformClick()
        DesignerWindow.Pump(1)
        Return steps.Concat(Boxes()).ToArray()
    End Function

    ''' <summary>The page open in the layout editor, View > Properties, the control chosen in the property sheet's list and
    ''' the text typed (Enter) as the value of its property, and File > Save: the grid's error, then the message boxes.</summary>
    Public Function TypedInPropertySheetAndSaved(folder As String, pageFolder As String, page As String, control As String, label As String, text As String) As String()
        OpenInLayoutEditor(folder, pageFolder, page)
        MainForm.Instance.miView_Property.PerformClick()
        DesignerWindow.Pump(1)
        Dim sheet As PropertySheet = MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.PropertySheet
        sheet.SelectedControlName = control
        DesignerWindow.Pump(1)
        Dim steps As New List(Of String) From {DesignerWindow.TypeInGrid(sheet.propertyGridEx1, label, text)}
        MainForm.Instance.miFile_Save.PerformClick()
        DesignerWindow.Pump(1)
        Return steps.Concat(Boxes()).ToArray()
    End Function

    ''' <summary>The page's panel opened in the layout editor, the field (its value, or with group "Labels for" its label)
    ''' dragged from the Fields tab of the toolbox and dropped on the panel's first cell, and File > Save.</summary>
    Public Function DropFieldAndSave(folder As String, pageFolder As String, page As String, panel As String, field As String, Optional group As String = "Fields for") As String()
        OpenPanel(folder, pageFolder, page, panel)
        Dim steps As New List(Of String) From {Layout()}
        Dim editor As BlockEditor = MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor
        DropOnFirstCell(editor.FTab.trFields, ToolboxNode(editor.FTab.trFields, "Fields", group, field))
        steps.Add(Layout())
        MainForm.Instance.miFile_Save.PerformClick()
        DesignerWindow.Pump(1)
        Return steps.Concat(Boxes()).ToArray()
    End Function

    ''' <summary>The page's section or panel chosen in the navigation list, each item (its path, "Filter by Loans|Days") of
    ''' its Filters, Column Filters or Fields tab dropped on the first cell, and File > Save. Returns the layout after the drops and
    ''' the components of the page's definition.</summary>
    Public Function DropFiltersTabAndSave(folder As String, pageFolder As String, page As String, section As String, tab As String, ParamArray items As String()) As String()
        OpenPanel(folder, pageFolder, page, section)
        Dim editor As BlockEditor = MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor
        Dim tree As TreeView = If(tab = "Filters", editor.FilterTab.trFields, If(tab = "Fields", editor.FTab.trFields, editor.AboveFilterTab.trFields))
        For Each item As String In items
            DropOnFirstCell(tree, ToolboxNode(tree, tab, item.Split("|"c)))
        Next
        Dim steps As New List(Of String) From {Layout()}
        MainForm.Instance.miFile_Save.PerformClick()
        DesignerWindow.Pump(1)
        steps.AddRange(MainForm.Instance.CurrentStateManager.CDF.GetCompositors("").Select(Function(g) g.Name & " " & g.Type))
        Return steps.Concat(Boxes()).ToArray()
    End Function

    ''' <summary>The field's label dropped from the Fields tab of the toolbox on the panel's first cell and View > Properties;
    ''' in the property sheet's list the label chosen, then the page, then the text typed (Enter) as the value of the
    ''' page's property, and Edit > Undo (the grid focused): each time the control the list shows, whether the grid shows
    ''' and the page's Pop-up CSS class.</summary>
    Public Function LabelThenPageTypedAndUndone(folder As String, pageFolder As String, page As String, panel As String, field As String, label As String, text As String) As String()
        OpenPanel(folder, pageFolder, page, panel)
        Dim form As MainForm = MainForm.Instance
        Dim editor As BlockEditor = form.CurrentDesignAndPreviewPage.blockEditor
        DropOnFirstCell(editor.FTab.trFields, ToolboxNode(editor.FTab.trFields, "Fields", "Labels for", field))
        form.miView_Property.PerformClick()
        DesignerWindow.Pump(1)
        Dim sheet As PropertySheet = editor.PropertySheet
        Dim shown As Func(Of String) = Function() (sheet.SelectedControlName & If(sheet.propertyGridEx1.Visible, " grid ", " no grid ") & form.CurrentStateManager.CDF.GetSelfAttribute("PopupCssClass", "")).Trim()
        Dim steps As New List(Of String)
        For Each name As String In {sheet.ControlDropdown.Items.Cast(Of Object)().First(Function(i) i.ToString().StartsWith(field)).ToString(), "PAGE"}
            sheet.SelectedControlName = name
            DesignerWindow.Pump(1)
            steps.Add(shown())
        Next
        steps.Add(DesignerWindow.TypeInGrid(sheet.propertyGridEx1, label, text) & shown())
        DesignerWindow.GiveInputFocus(form)
        editor.DataGridEditor1.CurrentGrid.Focus()
        form.miEdit_Undo.PerformClick()
        DesignerWindow.Pump(1)
        steps.Add(shown())
        Return steps.Concat(Boxes()).ToArray()
    End Function

    ''' <summary>The page open in the layout editor with the toolbox shown, the table at the end of the path under its
    ''' Reports and Forms tab dropped on the first cell of the page's layout (or of the panel's, with a panel, opened as
    ''' OpenPanel does); the Configuration Wizard that opens driven through its steps (DrivePageBuilderWizard), the
    ''' table's fields added on its fields step; then File > Save.
    ''' Returns the layout before, the kind of the table node's tag, the wizard's steps and the layout after.</summary>
    Public Function DropTablePanelAndSave(folder As String, pageFolder As String, page As String, panel As String, ParamArray path As String()) As String()
        If panel IsNot Nothing Then
            OpenPanel(folder, pageFolder, page, panel)
        Else
            OpenInLayoutEditor(folder, pageFolder, page)
            MainForm.Instance.miView_Toolbox.PerformClick()
            DesignerWindow.Pump(1)
        End If
        Dim steps As New List(Of String) From {Layout()}
        Dim editor As BlockEditor = MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor
        Dim node As TreeNode = ToolboxNode(editor.PTab.trFields, "Reports", path)
        steps.Add("tag " & If(node.Tag Is Nothing, "none", node.Tag.GetType().Name))
        steps.AddRange(DrivePageBuilderWizard(Sub() DropOnFirstCell(editor.PTab.trFields, node),
            Function(wizard)
                Dim fields As FieldStep = TryCast(wizard.CurrentStep, FieldStep)
                If fields IsNot Nothing AndAlso fields.lbRight.Items.Count = 0 Then
                    For Each field As TreeNode In fields.tvLeft.Nodes.Cast(Of TreeNode)().ToArray()
                        fields.tvLeft.SelectedNode = field
                        fields.btnAdd.PerformClick()
                    Next
                End If
                Return {}
            End Function))
        steps.Add(Layout())
        MainForm.Instance.miFile_Save.PerformClick()
        DesignerWindow.Pump(1)
        Return steps.Concat(Boxes()).ToArray()
    End Function

    ''' <summary>The sum of a field (the toolbox path to it under the Fields tab) dropped on the panel's first cell; in the
    ''' sums and counts wizard that opens, Finish (refused by the edition), then Finish past its AggregateFunctions check,
    ''' and File > Save. Returns the layout before and after, the name the wizard proposed, the refusal and the name the
    ''' wizard still shows after it.</summary>
    Public Function DropSumAndSave(folder As String, pageFolder As String, page As String, panel As String, ParamArray path As String()) As String()
        OpenPanel(folder, pageFolder, page, panel)
        Dim steps As New List(Of String) From {Layout()}
        Dim editor As BlockEditor = MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor
        Dim node As TreeNode = ToolboxNode(editor.FTab.trFields, "Fields", path)
        Drive(Of SumsCountsWizardDialog)(Sub() DropOnFirstCell(editor.FTab.trFields, node),
            Function() Application.OpenForms.OfType(Of SumsCountsWizardDialog)().FirstOrDefault(),
            Sub(d)
                ' The window manager activates the dialog shown, which then makes its wizard.
                If d.CurrentWizard Is Nothing Then
                    Activate(d)
                    Return
                End If
                Dim name As String = CType(Field(d.CurrentWizard, "_step0"), SumsCountsNameStep).tbxDSName.Text
                If Not steps.Last().StartsWith("refused") Then
                    steps.Add("wizard: " & name)
                    steps.Add(RefusedFinish(d.CurrentWizard))
                    Return
                End If
                steps.Add("still open: " & name)
                SumsFinishPastCheck(d)
            End Sub,
            Sub(d) d.Close())
        steps.Add(Layout())
        MainForm.Instance.miFile_Save.PerformClick()
        DesignerWindow.Pump(1)
        Return steps.Concat(Boxes()).ToArray()
    End Function

    ''' <summary>The table (a node of the Charts tab) dropped on the panel's first cell; in the charts wizard that opens, the
    ''' index step's table and column chosen, Next to the options step, Finish (refused by the edition), then Finish past
    ''' its Charting check, and File > Save. Returns the layout before and after, the tables and fields the index step
    ''' offered, its preview chart and the points it shows for the column chosen (label and value), the refusal and the
    ''' table and column the wizard still holds after it. With an average field, Average and that field chosen before the preview.</summary>
    Public Function DropChartAndSave(folder As String, pageFolder As String, page As String, panel As String, table As String, indexTable As String, indexField As String, Optional averageField As String = Nothing) As String()
        OpenPanel(folder, pageFolder, page, panel)
        Dim steps As New List(Of String) From {Layout()}
        Dim editor As BlockEditor = MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor
        Dim node As TreeNode = ToolboxNode(editor.CTab.trFields, "Charts", table)
        Drive(Of ChartsWizardDialog)(Sub() DropOnFirstCell(editor.CTab.trFields, node),
            Function() Application.OpenForms.OfType(Of ChartsWizardDialog)().FirstOrDefault(),
            Sub(d)
                If d.CurrentWizard Is Nothing Then
                    Activate(d)
                    Return
                End If
                Dim index As SelectIndexFieldsStep = TryCast(d.CurrentWizard.CurrentStep, SelectIndexFieldsStep)
                If index IsNot Nothing AndAlso index.cbxField.Items.Count <= 1 Then
                    Dim preview As Control = index.pnlChart.Controls.Cast(Of Control)().FirstOrDefault()
                    steps.Add("tables: " & String.Join("|", index.cbxTable.Items.Cast(Of Object)().Select(Function(i) i.ToString())) & ", preview " & If(preview Is Nothing, "none", preview.GetType().Name & " from " & Path.GetFileName(Path.GetDirectoryName(preview.GetType().Assembly.Location)) & "/" & Path.GetFileName(preview.GetType().Assembly.Location)))
                    index.cbxTable.SelectedItem = index.cbxTable.Items.Cast(Of Object)().First(Function(i) i.ToString() = indexTable)
                    Return
                End If
                If index IsNot Nothing AndAlso index.cbxField.SelectedIndex < 1 Then
                    steps.Add("fields: " & String.Join("|", index.cbxField.Items.Cast(Of Object)().Select(Function(i) i.ToString())))
                    index.cbxField.SelectedItem = index.cbxField.Items.Cast(Of Object)().First(Function(i) i.ToString() = indexField)
                    Return
                End If
                If index IsNot Nothing AndAlso averageField IsNot Nothing AndAlso index.cbxField2.Text <> averageField Then
                    index.rbtnAvg.Checked = True
                    index.cbxField2.SelectedItem = index.cbxField2.Items.Cast(Of Object)().First(Function(i) i.ToString() = averageField)
                    Return
                End If
                If index IsNot Nothing AndAlso Not steps.Last().StartsWith("preview:") Then
                    Dim chart As System.Windows.Forms.DataVisualization.Charting.Chart = index.pnlChart.Controls.OfType(Of System.Windows.Forms.DataVisualization.Charting.Chart)().First()
                    ' The preview orders its points by count; points of equal count come in the database's order.
                    steps.Add("preview: " & String.Join(", ", chart.Series(0).Points.Select(Function(p) p.AxisLabel & " " & p.YValues(0)).OrderBy(Function(t) t)))
                    Return
                End If
                If TypeOf d.CurrentWizard.CurrentStep Is ChartOptionsStep Then
                    If Not steps.Last().StartsWith("refused") Then
                        steps.Add(RefusedFinish(d.CurrentWizard))
                        Return
                    End If
                    Dim chosen As SelectIndexFieldsStep = d.CurrentWizard.Steps.Values.OfType(Of SelectIndexFieldsStep)().Single()
                    steps.Add("still open: " & chosen.cbxTable.Text & "." & chosen.cbxField.Text)
                    d.DialogResult = DialogResult.OK
                    GetType(ChartsWizard).GetMethod("FinishLicensed", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(d.CurrentWizard, Nothing)
                    Return
                End If
                CType(d.CurrentWizard.WizardNextButton(), Button).PerformClick()
            End Sub,
            Sub(d) d.Close())
        steps.Add(Layout())
        MainForm.Instance.miFile_Save.PerformClick()
        DesignerWindow.Pump(1)
        Return steps.Concat(Boxes()).ToArray()
    End Function

    ''' <summary>The page's panel opened and the control in its first cell chosen there (a click on the cell): the block
    ''' editor's first tab and, on its Formulas tab (chosen), each formula's node and text. With values, the formulas
    ''' typed as them in turn, and File > Save.</summary>
    Public Function FormulasChosen(folder As String, pageFolder As String, page As String, panel As String, ParamArray values As String()) As String()
        Dim editor As BlockEditor = FirstCellChosen(folder, pageFolder, page, panel)
        Dim first As Crownwood.DotNetMagic.Controls.TabPage = EditorTab(editor, Nothing)
        first.Selected = True
        DesignerWindow.Pump(1)
        Dim shown As String = editor.DataGridEditor1.CurrentGrid.CurrentTagID & ": " & first.Title
        Dim nodes As TreeNode() = If(editor.FormulaTab Is Nothing, {}, editor.FormulaTab.treeView.Nodes.Cast(Of TreeNode)().ToArray())
        For Each node As TreeNode In nodes
            editor.FormulaTab.treeView.SelectedNode = node
            shown &= ", " & node.Text & " " & If(node.Checked, "", "(unchecked) ") & CType(node.Tag, GenericFormulaPanel).tbFormula.Document.Text
        Next
        If values IsNot Nothing AndAlso nodes.Length > 0 Then
            For i As Integer = 0 To values.Length - 1
                editor.FormulaTab.treeView.SelectedNode = nodes(i)
                CType(nodes(i).Tag, GenericFormulaPanel).tbFormula.Document.Text = values(i)
            Next
            MainForm.Instance.miFile_Save.PerformClick()
            DesignerWindow.Pump(1)
        End If
        Return {shown}.Concat(Boxes()).ToArray()
    End Function

    ''' <summary>The page's panel opened and the control in its first cell chosen there, its query chosen on the block
    ''' editor's Data Sources tab and Edit pressed: the query wizard driven through its steps (DrivePageBuilderWizard), the
    ''' fields named (nodes of its Available tree) added on its fields step; then the query chosen again on the Data Sources
    ''' tab, and File > Save. Returns the wizard's steps with the fields selected and the SQL its last step shows, then the
    ''' SQL the Data Sources tab shows.</summary>
    Public Function QueryFieldsAdded(folder As String, pageFolder As String, page As String, panel As String, query As String, ParamArray fields As String()) As String()
        Dim sources As Crownwood.DotNetMagic.Controls.TabPage = EditorTab(FirstCellChosen(folder, pageFolder, page, panel), "Data Sources")
        sources.Selected = True
        DesignerWindow.Pump(1)
        Dim tree As TreeView = DesignerWindow.AllControls(sources).OfType(Of TreeView)().First(Function(t) t.Visible)
        tree.SelectedNode = AllNodes(tree.Nodes).First(Function(n) n.Text = query)
        DesignerWindow.Pump(1)
        Dim seen As String() = DrivePageBuilderWizard(AddressOf DesignerWindow.AllControls(sources).OfType(Of DataSourcePanel)().First(Function(p) p.Visible).btnEdit.PerformClick,
            Function(wizard)
                Dim fieldStep As QueryWizardFieldStep = TryCast(wizard.CurrentStep, QueryWizardFieldStep)
                If TypeOf wizard.CurrentStep Is QueryFinishStep Then Return {"SQL: " & CType(wizard.CurrentStep, QueryFinishStep)._mvFinishStepSyntaxEditor.Document.Text.Replace(vbCrLf, " ")}
                If fieldStep Is Nothing Then Return {}
                For Each field As String In fields
                    fieldStep.tvLeft.SelectedNode = AllNodes(fieldStep.tvLeft.Nodes).FirstOrDefault(Function(n) n.FullPath = field)
                    If fieldStep.tvLeft.SelectedNode Is Nothing Then Return {"no " & field & " in " & String.Join("|", AllNodes(fieldStep.tvLeft.Nodes).Select(Function(n) n.FullPath))}
                    fieldStep.btnAdd.PerformClick()
                Next
                Return {String.Join("|", fieldStep.lbRight.Items.Cast(Of Object)().Select(Function(i) i.ToString()))}
            End Function)
        ' The query chosen again on the Data Sources tab: the SQL it shows.
        sources.Selected = True
        DesignerWindow.Pump(1)
        tree.SelectedNode = AllNodes(tree.Nodes).First(Function(n) n.Text = query)
        DesignerWindow.Pump(1)
        seen = seen.Concat({"SQL: " & DesignerWindow.AllControls(sources).OfType(Of DataSourcePanel)().First(Function(p) p.Visible)._SQLPreview.Document.Text.Replace(vbCrLf, " ")}).ToArray()
        MainForm.Instance.miFile_Save.PerformClick()
        DesignerWindow.Pump(1)
        Return seen.Concat(Boxes()).ToArray()
    End Function

    ' The page's panel opened and the control in its first cell chosen (a click on the cell).
    Private Function FirstCellChosen(folder As String, pageFolder As String, page As String, panel As String) As BlockEditor
        OpenPanel(folder, pageFolder, page, panel)
        Dim editor As BlockEditor = MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor
        Dim grid As GalvaVik.Designer.CustomDataGrid.Grid = editor.DataGridEditor1.CurrentGrid
        Dim cell As System.Drawing.Rectangle = grid.GetCellDisplayRectangle(0, 0, False)
        For Each handler As String In {"OnMouseDown", "OnMouseUp"}
            GetType(Control).GetMethod(handler, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(grid, {New MouseEventArgs(MouseButtons.Left, 1, cell.X + 4, cell.Y + cell.Height \ 2, 0)})
        Next
        DesignerWindow.Pump(1)
        Return editor
    End Function

    ' The block editor's tab of that title (the first with Nothing).
    Private Shared Function EditorTab(editor As BlockEditor, title As String) As Crownwood.DotNetMagic.Controls.TabPage
        Return DesignerWindow.AllControls(editor.DataGridEditor1).OfType(Of Crownwood.DotNetMagic.Controls.TabControl)().First().TabPages.Cast(Of Crownwood.DotNetMagic.Controls.TabPage)().First(Function(t) title Is Nothing OrElse t.Title.Trim() = title)
    End Function

    ''' <summary>The page's section (the search and filter section of a table panel) chosen in the navigation list, the filter
    ''' at the end of the path under the Filters tab dropped on its first cell (the refusal's text kept), then the drop past its
    ''' AdvanceFiltering check (FiltersTab.DropLicensed: the filters wizard's join path and the filter added to the page),
    ''' a row inserted and File > Save. Returns the layout before and after the refused drop, the tables the filters
    ''' wizard's join diagrams show in their first three panels and whether its Finish is enabled, as shown and after
    ''' another path was chosen (when it is shown: more than one join path), the drop's result past the check with the HTML
    ''' it gives the cell, and the filter's type, field and join in the page's component definition.</summary>
    Public Function DropFilter(folder As String, pageFolder As String, page As String, section As String, ParamArray path As String()) As String()
        Return DropFilters(folder, pageFolder, page, section, String.Join("|", path))
    End Function

    ''' <summary>DropFilter for each filter path ("Filter|Filter by Members|MemberName") in turn, then a row inserted and
    ''' File > Save.</summary>
    Public Function DropFilters(folder As String, pageFolder As String, page As String, section As String, ParamArray paths As String()) As String()
        OpenPanel(folder, pageFolder, page, section)
        Dim steps As New List(Of String) From {Layout() & Panes()}
        For Each path As String In paths
            DropOne(steps, path.Split("|"c))
        Next
        ' The drop past the check leaves the layout as it was: a row inserted edits the page, which File > Save writes.
        InsertRowAbove()
        MainForm.Instance.miFile_Save.PerformClick()
        DesignerWindow.Pump(1)
        Return steps.Concat(Boxes()).ToArray()
    End Function

    Private Sub DropOne(steps As List(Of String), path As String())
        Dim editor As BlockEditor = MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor
        Dim node As TreeNode = ToolboxNode(editor.FilterTab.trFields, "Filters", path)
        Dim closer As Timer = ClosingRefusals(Sub(text) steps.Add("refused: " & text.Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries).First(Function(l) l.Contains("feature")).Trim()))
        DropOnFirstCell(editor.FilterTab.trFields, node)
        DesignerWindow.Pump(1)
        closer.Stop()
        steps.Add(Layout())
        Dim filter As FiltersTreeObject = CType(node.Tag, FiltersTreeObject)
        Dim added As Boolean = False
        Dim changed As Boolean = False
        ' With more than one join path the filters wizard shows them: Change Path, the last key of the page's table
        ' clicked (the path through it chosen), Finish.
        Drive(Of FiltersWizardDialog)(Sub() added = editor.FilterTab.DropLicensed(New GalvaVik.Designer.CustomDataGrid.DropEventArgs(node, GalvaVik.Designer.RowSectionType.None), filter, editor.TableDefinition, False, New List(Of String)),
            Function() Application.OpenForms.OfType(Of FiltersWizardDialog)().FirstOrDefault(),
            Sub(d)
                If d.CurrentWizard.Parent Is Nothing Then
                    Activate(d)
                    Return
                End If
                Dim joins As JoinsSelectionStep = CType(d.CurrentWizard.CurrentStep, JoinsSelectionStep)
                steps.Add("wizard: " & String.Join(" | ", {joins.pnl1Table, joins.pnl2Table, joins.pnl3Table}.Select(Function(p) String.Join(",", p.Controls.Cast(Of Control)().Where(Function(c) c.GetType().Name = "TableDiagram").Select(Function(c) c.GetType().GetProperty("TableName").GetValue(c))))) &
                          ", finish " & d.CurrentWizard.WizardFinishButton.Enabled)
                If Not changed Then
                    changed = True
                    joins.btnEditJoins.PerformClick()
                    DesignerWindow.AllControls(joins.pnl1Table).OfType(Of Button)().Last().PerformClick()
                    Return
                End If
                CType(d.CurrentWizard.WizardFinishButton, Button).PerformClick()
            End Sub,
            Sub(d) d.Close())
        steps.Add("past the check: " & added & ", " & String.Concat(filter.GetGenTagPrototype()))
        ' A filter across a join (a range filter has two, From and To, on the page's own table).
        If MainForm.Instance.CurrentStateManager.CDF.IsCompositorExisting(path.Last() & "Filter") Then
            Dim compositor As GalvaVik.Designer.Cdf.ComponentAttributeGroup = MainForm.Instance.CurrentStateManager.CDF.GetCompositor(path.Last() & "Filter", False)
            Dim join As GalvaVik.Designer.Cdf.Generated.JoinType = compositor.ControlsToFilter(0).JoinList(0).Join.Single()
            steps.Add(compositor.Name & ": " & compositor.GetAttribute("Type") & " " & compositor.GetAttribute("Field") & ", " & join.LeftJoinContent.Table & "." & join.LeftJoinContent.Field & " = " & join.RightJoinContent.Table & "." & join.RightJoinContent.Field)
        End If
    End Sub

    ''' <summary>The wizard's Finish pressed: the edition's refusal closed as its user would; returns its feature line.</summary>
    Private Shared Function RefusedFinish(wizard As TSWizards.BaseWizard) As String
        Dim refusal As String = "refused: none"
        Dim closer As Timer = ClosingRefusals(Sub(text) refusal = "refused: " & text.Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries).First(Function(l) l.Contains("feature")).Trim())
        CType(wizard.Controls.Find("finish", True)(0), Button).PerformClick()
        closer.Stop()
        Return refusal
    End Function

    ''' <summary>What the sums and counts wizard's Finish does past its AggregateFunctions check (OnFinishClicked) for a
    ''' total outside a repeater: the steps validated, no joins, the data source named as the first step shows it and
    ''' registered, and the dialog closed with the Finish button's result.</summary>
    Private Shared Sub SumsFinishPastCheck(d As SumsCountsWizardDialog)
        Dim wizard As SumsCountsWizard = d.CurrentWizard
        If Not CBool(GetType(SumsCountsWizard).GetMethod("ValidateSteps", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(wizard, Nothing)) Then Return
        Dim name As String = CType(Field(wizard, "_step0"), SumsCountsNameStep).tbxDSName.Text.Trim()
        Field(wizard, "_DSName") = name
        Field(wizard, "_JoinedTableAlias") = ""
        MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.GetUniqueName(name, True, True)
        d.DialogResult = DialogResult.OK
    End Sub

    ''' <summary>A private field of the object.</summary>
    Private Shared Property Field(o As Object, name As String) As Object
        Get
            Return o.GetType().GetField(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(o)
        End Get
        Set(value As Object)
            o.GetType().GetField(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(o, value)
        End Set
    End Property

    ''' <summary>The page open in the layout editor with the toolbox shown (View > Toolbox), and its panel chosen in the
    ''' navigation list above the grid.</summary>
    Protected Sub OpenPanel(folder As String, pageFolder As String, page As String, panel As String)
        OpenInLayoutEditor(folder, pageFolder, page)
        MainForm.Instance.miView_Toolbox.PerformClick()
        GetType(QuickNavigationList).GetMethod("TreeForm_Selected", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(MainForm.Instance.CurrentDesignAndPreviewPage.DropDownNavigationList, {panel})
        DesignerWindow.Pump(2)
    End Sub

    ''' <summary>The node at the end of the path (each step the first node whose text begins with it, expanded) in the
    ''' toolbox tab (its title beginning with tab) that holds the tree, the tab chosen.</summary>
    Protected Function ToolboxNode(tree As TreeView, tab As String, ParamArray path As String()) As TreeNode
        Dim editor As BlockEditor = MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor
        editor.TabControl1.SelectedPage = editor.TabControl1.Pages.Cast(Of Control)().First(Function(t) t.Text.StartsWith(tab))
        DesignerWindow.Pump(1)
        Dim nodes As TreeNodeCollection = tree.Nodes
        Dim node As TreeNode = Nothing
        For Each p As String In path
            node = nodes.Cast(Of TreeNode)().First(Function(n) n.Text.StartsWith(p))
            node.Expand()
            nodes = node.Nodes
        Next
        Return node
    End Function

    ''' <summary>The node dragged from its toolbox tree (the tree focused in the main window) and dropped on the middle of
    ''' the grid's first cell (of the row given).</summary>
    Protected Sub DropOnFirstCell(tree As TreeView, node As TreeNode, Optional row As Integer = 0)
        DesignerWindow.GiveInputFocus(MainForm.Instance)
        tree.Focus()
        Dim grid As GalvaVik.Designer.CustomDataGrid.Grid = MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.DataGridEditor1.CurrentGrid
        Dim cell As System.Drawing.Rectangle = grid.GetCellDisplayRectangle(0, row, False)
        Dim screen As System.Drawing.Point = grid.PointToScreen(New System.Drawing.Point(cell.X + cell.Width \ 2, cell.Y + cell.Height \ 2))
        GetType(Control).GetMethod("OnDragDrop", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(grid, {New DragEventArgs(New DataObject(node), 0, screen.X, screen.Y, DragDropEffects.Copy, DragDropEffects.Copy)})
        DesignerWindow.Pump(1)
    End Sub

    ''' <summary>The node dragged from its toolbox tree as a user drags it (the tree's ItemDrag, whose drag the mouse button,
    ''' pressed and released through the X server's test extension, ends: Mono delivers no drop within the program on a
    ''' screen with no window manager) and what the drag carried dropped on the grid's first cell.</summary>
    Protected Sub DragToFirstCell(tree As TreeView, node As TreeNode)
        Dim dnd As Object = GetType(Form).Assembly.GetType("System.Windows.Forms.XplatUIX11").GetField("Dnd", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing)
        Dim carried As Func(Of Object) = Function()
                                             Dim drag As Object = dnd.GetType().GetField("drag_data", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(dnd)
                                             Return drag.GetType().GetField("Data").GetValue(drag)
                                         End Function
        Dim payload As Object = Nothing
        Dim mouse As New Threading.Thread(Sub()
                                              Dim display As IntPtr = XOpenDisplay(IntPtr.Zero)
                                              Dim until As Date = Date.Now.AddSeconds(30)
                                              While payload Is Nothing AndAlso Date.Now < until
                                                  Threading.Thread.Sleep(200)
                                                  payload = carried()
                                              End While
                                              XTestFakeButtonEvent(display, 1, True, 0)
                                              XFlush(display)
                                              Threading.Thread.Sleep(200)
                                              XTestFakeButtonEvent(display, 1, False, 0)
                                              XFlush(display)
                                              XCloseDisplay(display)
                                          End Sub)
        mouse.Start()
        GetType(TreeView).GetMethod("OnItemDrag", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(tree, {New ItemDragEventArgs(MouseButtons.Left, node)})
        mouse.Join()
        DropOnFirstCell(tree, CType(payload, TreeNode))
    End Sub

    Private Declare Function XOpenDisplay Lib "libX11.so.6" (name As IntPtr) As IntPtr
    Private Declare Function XFlush Lib "libX11.so.6" (display As IntPtr) As Integer
    Private Declare Function XCloseDisplay Lib "libX11.so.6" (display As IntPtr) As Integer
    Private Declare Function XTestFakeButtonEvent Lib "libXtst.so.6" (display As IntPtr, button As UInteger, press As Boolean, delay As ULong) As Integer

    ''' <summary>The message boxes shown but the edition's build limit refusing the live preview's build.</summary>
    Private Function Boxes() As IEnumerable(Of String)
        Return Messages.Where(Function(m) Not m.StartsWith("Trial Edition build limit reached"))
    End Function

    Private Sub OpenInLayoutEditor(folder As String, pageFolder As String, page As String)
        Start()
        If Not OpenApplication(folder) Then Throw New InvalidOperationException("not open: " & String.Join(" | ", Messages))
        SelectPage(pageFolder, page)
        MainForm.Instance.miView_DesignMode.PerformClick()
        DesignerWindow.Pump(2)
    End Sub

    ''' <summary>On the page open in the layout editor, the control (PAGE: the page) chosen in the property sheet's list (View >
    ''' Properties), its row's "…" pressed and act done in the binding wizard that opens (closed if it stays open); then File >
    ''' Save.</summary>
    Friend Sub PropertyDialogAndSave(control As String, row As String, act As Action(Of BindingWizard))
        MainForm.Instance.miView_Property.PerformClick()
        DesignerWindow.Pump(1)
        Dim sheet As PropertySheet = MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.PropertySheet
        sheet.SelectedControlName = control
        DesignerWindow.Pump(1)
        Dim item As GridItem = DesignerWindow.GridProperty(sheet.propertyGridEx1, row)
        Dim editor As Drawing.Design.UITypeEditor = CType(item.PropertyDescriptor.GetEditor(GetType(Drawing.Design.UITypeEditor)), Drawing.Design.UITypeEditor)
        Drive(Of BindingWizard)(Sub() editor.EditValue(CType(item, System.ComponentModel.ITypeDescriptorContext), CType(item, IServiceProvider), item.Value),
            Function() Application.OpenForms.OfType(Of BindingWizard)().FirstOrDefault(), act, Sub(d) d.Close())
        MainForm.Instance.miFile_Save.PerformClick()
        DesignerWindow.Pump(1)
    End Sub

    ''' <summary>The layout the block editor edits: its name, rows and the first row's cells.</summary>
    Private Function Layout() As String
        Dim dl As GalvaVik.Designer.DataLayout = MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CurrentDataLayout
        If dl Is Nothing Then Return "no layout"
        Return dl.Name & ": " & If(dl.Row Is Nothing, 0, dl.Row.Length) & " rows, first " & If(dl.Row Is Nothing OrElse dl.Row.Length = 0, "", String.Join("|", dl.Row(0).Cell.Select(Function(c) c.Value)))
    End Function

    ''' <summary>What the block editor shows: its grid, the toolbox's tabs, its property sheet.</summary>
    Private Function Panes() As String
        Dim editor As BlockEditor = MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor
        Return String.Join(", ", {If(editor.DataGridEditor1.Visible, "; grid", "; no grid"),
                                  "toolbox " & If(editor.TabControl1.Visible, String.Join("|", editor.TabControl1.Pages.Cast(Of Control)().Select(Function(t) t.Text)), "hidden"),
                                  If(editor.PropertySheet.Visible, "property sheet", "no property sheet")})
    End Function

    ''' <summary>The grid's menu on the empty cell beside the first (a right click on it), Insert Row > Above.</summary>
    Private Sub InsertRowAbove()
        Dim grid As GalvaVik.Designer.CustomDataGrid.Grid = MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.DataGridEditor1.CurrentGrid
        Dim cell As System.Drawing.Rectangle = grid.GetCellDisplayRectangle(1, 0, False)
        GetType(Control).GetMethod("OnMouseDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(grid, {New MouseEventArgs(MouseButtons.Right, 1, cell.X + cell.Width \ 2, cell.Y + cell.Height \ 2, 0)})
        DesignerWindow.Pump(0.5)
        grid.insertRowAboveMI_Click(Nothing, EventArgs.Empty)
        DesignerWindow.Pump(1)
    End Sub

End Class
