Imports System.Windows.Forms
Imports GalvaVik.DesignerUI.Main

' Build > Rebuild All of a copy of the fixture's application, begun just past BuildMenuHandler.BuildApplication's
' build limit (the status dialog made with the arguments Rebuild All gives it).
<Collection("WinForms")>
Public Class BuildApplicationTests

    ''' <summary>The copy of the fixture's application the tests build, in the test output folder (the temporary folder
    ''' is shared by every test run on the machine).</summary>
    Private Shared ReadOnly BuiltCopy As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "build-apps", "fixture", DesignerFixture.AppName)

    Private Shared Function Build(cancel As Boolean, Optional tableCode As String = Nothing, Optional served As String = Nothing, Optional script As String = Nothing) As String()
        Dim folder As String = DesignerFixture.CopyApplication(BuiltCopy)
        If tableCode IsNot Nothing Then File.WriteAllText(Path.Combine(folder, "Customers", "Show-Customers-Table.aspx.cs"), tableCode)
        Dim result As String() = DesignerInstall.Run(Function(session As BuildSession) session.RebuildAll(folder, cancel, {served, script}.Where(Function(p) p IsNot Nothing).ToArray()))
        If served IsNot Nothing Then Return result
        Dim written As IEnumerable(Of String) = Directory.GetFiles(folder, "*.*", SearchOption.AllDirectories).Where(Function(f) f.EndsWith(".cs") OrElse f.EndsWith(".aspx")).Select(AddressOf Path.GetFileName)
        Return result.Concat(written).ToArray()
    End Function

    ' The build writes each table's pages with their code-behind and controls classes and its definition, database
    ' access and record classes, and the compile builds the web site (pages, code-behind and App_Code) with no error.
    <Fact>
    Public Sub RebuildAllWritesThePagesAndDataAccessOfEachTableAndCompiles()
        Dim result As String() = Build(False)
        Dim shown As String = String.Join(Environment.NewLine, result)
        Assert.True(result(0) = "Finished.", shown)
        For Each table As String In {"Customers", "Products", "Orders"}
            For Each name As String In {"Show-" & table & "-Table.aspx", "Show-" & table & "-Table.aspx.cs", "Show-" & table & "-Table.Controls.cs", "Add-" & table & ".aspx.cs",
                                        table & "Definition.cs", table & "SqlTable.cs", table & "Record.cs"}
                Assert.True(result.Contains(name), name & ": " & shown)
            Next
        Next
        ' The key tables of Orders are named by the classes the data access has for them.
        Dim orders As String = File.ReadAllText(Path.Combine(BuiltCopy, "App_Code", "Data Access Layer", "OrdersDefinition.cs"))
        Assert.True(orders.Contains(".Business.CustomersTable, App_Code") AndAlso orders.Contains(".Business.ProductsTable, App_Code"), orders)
    End Sub

    ' The second application: tables named Roles and Users (Users with a foreign key to Roles; the data access names Roles'
    ' classes Roles1...), a table without a key and a view. It is rebuilt and compiled, and each table page lists its rows.
    <Fact>
    Public Sub RebuiltSecondApplicationServesEachTablePage()
        Dim folder As String = DesignerFixture.CopyApplication(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "build-apps", "second", DesignerFixture.AppName), DesignerFixture.SecondApplicationFolder())
        Dim result As String() = DesignerInstall.Run(Function(session As BuildSession) session.RebuildAll(folder, False, "Roles/Show-Roles-Table.aspx", "Users/Show-Users-Table.aspx", "Notes/Show-Notes-Table.aspx", "UserNames/Show-UserNames-Table.aspx"))
        Dim shown As String = String.Join(Environment.NewLine, result)
        Assert.True(result(0) = "Finished." AndAlso result(result.Length - 4).Contains("<td>1</td><td>Admin</td>") AndAlso result(result.Length - 3).Contains("<td>Bob</td><td>2</td>"), shown)
        ' The table without a key and the view: their data access is written and compiled, and their table pages list their rows.
        Assert.True(result(result.Length - 2).Contains("<td>First note</td>") AndAlso result(result.Length - 1).Contains("<td>Ann</td>"), shown)
        ' The generated pages (each beside its definition; the web site template's own pages are copied as they are) hold
        ' ASP.NET markup alone (no layout block, no GEN tag the build turns into it) and take the default master page,
        ' which the build writes of the page style's Blank.
        Assert.True(File.Exists(Path.Combine(folder, "Master Pages", "Blank.master")), shown)
        For Each page As String In Directory.GetFiles(folder, "*.aspx", SearchOption.AllDirectories).Where(Function(f) File.Exists(Path.ChangeExtension(f, ".xml")))
            Dim markup As String = File.ReadAllText(page)
            Assert.False(markup.Contains("<Layout") OrElse markup.Contains("GEN:") OrElse Not markup.Contains("MasterPageFile=""../Master Pages/Blank.master"""), page & ": " & markup)
        Next
    End Sub

    ' The built table page shows the table's records: a row the test put in the fixture's Customers table is in the
    ' page the web server started after the build serves.
    <Fact>
    Public Sub RebuiltTablePageShowsTheTableRecords()
        WithCustomer(Sub(name)
                         Dim result As String() = Build(False, Nothing, "Customers/Show-Customers-Table.aspx")
                         Dim page As String = result(result.Length - 1)
                         Assert.True(result(0) = "Finished." AndAlso page.Contains("<td>" & name & "</td><td>Narvik</td>") AndAlso page.Contains("<td>Bergen</td>"), String.Join(Environment.NewLine, result))
                     End Sub)
    End Sub

    ' The built pages are on the page style's master page, which holds the application's menu (Menu
    ' Panels/Menu.ascx, a control the master places): the table page served links to each table's page, and its link
    ' to Products opens Products' page with its rows (the master held only the content placeholder).
    <Fact>
    Public Sub RebuiltTablePageMenuOpensAnotherTable()
        Dim folder As String = DesignerFixture.CopyApplication(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "build-apps", "menu", DesignerFixture.AppName))
        Dim result As String() = DesignerInstall.Run(Function(session As BuildSession) session.RebuildAllAndPage(folder, "Customers/Show-Customers-Table.aspx", "@>Products<"))
        Dim shown As String = String.Join(Environment.NewLine, result)
        Assert.True(result(0) = "Finished." AndAlso result.Any(Function(p) p.Contains("<td>Pad</td>") AndAlso Not p.Contains("<td>Bergen</td>")), shown)
    End Sub

    ' Menu Panels/Menu opened in the page designer, the Products menu item's Text and CssClass typed in its property
    ' sheet's Button row, File > Save, Rebuild All: the served table page's link to Products shows the text and the class.
    <Fact>
    Public Sub MenuItemsButtonRowIsServedOnItsLink()
        Dim folder As String = DesignerFixture.CopyApplication(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "build-apps", "menuitem", DesignerFixture.AppName))
        Dim steps As String() = DesignerInstall.Run(Function(session As PageSession) session.ButtonRowTypedAndSaved(folder, "Menu Panels", "Menu", "ProductsMenuItem", "Text=Wares", "CssClass=wide"))
        Dim result As String() = DesignerInstall.Run(Function(session As BuildSession) session.RebuildAll(folder, False, "Customers/Show-Customers-Table.aspx"))
        Dim shown As String = String.Join(Environment.NewLine, steps.Concat(result))
        Assert.True(steps.Length = 0 AndAlso result(0) = "Finished." AndAlso Text.RegularExpressions.Regex.IsMatch(result.Last(), "<a [^>]*class=""wide""[^>]*>Wares</a>"), shown)
    End Sub

    ' The application's address goes on to its start page (Shared/Default.aspx while none is set), which is on
    ' the master too: the application's name with the menu, whose link to Products opens Products' rows.
    <Fact>
    Public Sub RebuiltStartPageMenuOpensATable()
        Dim folder As String = DesignerFixture.CopyApplication(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "build-apps", "start", DesignerFixture.AppName))
        Dim result As String() = DesignerInstall.Run(Function(session As BuildSession) session.RebuildAllAndPage(folder, "", "@>Products<"))
        Dim shown As String = String.Join(Environment.NewLine, result)
        Assert.True(result(0) = "Finished." AndAlso result.Any(Function(p) p.Contains("<h1>" & DesignerFixture.AppName & "</h1>")) AndAlso result.Any(Function(p) p.Contains("<td>Pad</td>")), shown)
    End Sub

    ' The pages load the application's page script through the master, which defines the function a panel's
    ' Enter key button ID has each key press in it call (BaseClasses' SystemUtils writes the call).
    <Fact>
    Public Sub RebuiltPageLoadsTheScriptDefiningTheEnterKeyFunction()
        Dim result As String() = Build(False, Nothing, "Customers/Show-Customers-Table.aspx", "ApplicationWebForm.js")
        Assert.True(result(0) = "Finished." AndAlso result(result.Length - 2).Contains("<script src=""../ApplicationWebForm.js""></script>") AndAlso
                    result(result.Length - 1).Contains("function Fev_HandleFormSubmitKeyPress(buttonId, event)"), String.Join(Environment.NewLine, result))
    End Sub

    ' A built record page shows its record's fields: the page for the customer its address names (the key under the
    ' table's name, as the designer links a record page) shows that customer's name and city.
    <Fact>
    Public Sub RebuiltRecordPageShowsTheRecordFields()
        Dim result As String() = Build(False, Nothing, "Customers/Show-Customers.aspx?Customers=2")
        Dim page As String = result(result.Length - 1)
        Assert.True(result(0) = "Finished." AndAlso page.Contains("<tr><td>Name</td><td>Bob</td></tr><tr><td>City</td><td>Bergen</td></tr>") AndAlso Not page.Contains("Oslo"), String.Join(Environment.NewLine, result))
    End Sub

    ' The built table page of a table of 25 rows pages them with the pager its definition binds to its
    ' panel (New Application's page: Number of rows 10): rows 1-10 on page 1 of 3, Next 11-20 (whose Show and Edit links
    ' open their records), Last 21-25, First 1-10 again; a page size of 5 typed in the pager gives 1-5 on page 1 of 5;
    ' page 3 typed with Go gives 11-15, page 4 typed with Enter in the page box 16-20, size 10 typed with Go on page 2 11-20.
    <Fact>
    Public Sub RebuiltTablePagePagesThroughTheRows()
        Dim mark As String = Guid.NewGuid().ToString("N").Substring(0, 6)
        Dim folder As String = DesignerFixture.CopyApplication(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "build-apps", "paged", DesignerFixture.AppName))
        Dim names As String() = Enumerable.Range(1, 23).Select(Function(i) "Pg" & i.ToString("00") & mark).ToArray()
        BaseClassesDatabaseTests.ExecuteOn(DesignerFixture.Database(), "INSERT INTO Customers (Name, City) VALUES " & String.Join(", ", names.Select(Function(n) "('" & n & "', 'Hamar')")))
        Try
            Dim result As String() = DesignerInstall.Run(Function(session As BuildSession) session.RebuildAllAndPage(folder, "Customers/Show-Customers-Table.aspx", "NextPage", "@Pg11", "LastPage", "FirstPage", "PageSize=5|PageSizeButton", "CurrentPage=3|PageSizeButton", "CurrentPage=4|Enter", "CurrentPage=2|PageSize=10|PageSizeButton"))
            Dim shown As String = String.Join(Environment.NewLine, result)
            Dim rows As Func(Of String, String) = Function(page) String.Join(",", Text.RegularExpressions.Regex.Matches(page, "<td>(Ann|Bob|Pg(\d\d))(" & mark & ")?</td>").Cast(Of Text.RegularExpressions.Match)().Select(Function(m) If(m.Groups(2).Success, m.Groups(2).Value, m.Groups(1).Value)))
            Dim pager As Func(Of String, String) = Function(page) String.Join("/", {"CurrentPage", "TotalPages", "TotalItems"}.Select(Function(c) Text.RegularExpressions.Regex.Match(page, "<input(?=[^>]*Pagination\$" & c & """)[^>]*value=""(\d+)""|Pagination_" & c & """>(\d+)<").Groups.Cast(Of Text.RegularExpressions.Group)().Skip(1).FirstOrDefault(Function(g) g.Success)?.Value))
            Assert.True(result(0) = "Finished.", shown)
            Dim pages As String() = result.Skip(result.Length - 10).ToArray()
            Assert.Equal({"Ann,Bob,01,02,03,04,05,06,07,08|1/3/25", "09,10,11,12,13,14,15,16,17,18|2/3/25"}, pages.Take(2).Select(Function(p) rows(p) & "|" & pager(p)))
            Assert.True(pages(2).Contains("<td>Name</td><td>Pg11" & mark & "</td>") AndAlso pages(3).Contains("value=""Pg11" & mark & """"), shown)
            Assert.Equal({"19,20,21,22,23|3/3/25", "Ann,Bob,01,02,03,04,05,06,07,08|1/3/25", "Ann,Bob,01,02,03|1/5/25", "09,10,11,12,13|3/5/25", "14,15,16,17,18|4/5/25", "09,10,11,12,13,14,15,16,17,18|2/3/25"}, pages.Skip(4).Select(Function(p) rows(p) & "|" & pager(p)))
        Finally
            BaseClassesDatabaseTests.ExecuteOn(DesignerFixture.Database(), "DELETE FROM Customers WHERE City = 'Hamar'")
        End Try
    End Sub

    ' The built Add and Edit pages of Orders (foreign keys to Customers and Products) save their inputs. The
    ' Add page inserts an order and goes on to the table page, which lists it; the Edit page of an order shows its values
    ' and saves the changed ones; a text in the number column Quantity is refused with BaseClasses' message and nothing
    ' is written.
    <Fact>
    Public Sub RebuiltAddAndEditPagesSaveTheRecord()
        Dim folder As String = DesignerFixture.CopyApplication(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "build-apps", "save", DesignerFixture.AppName))
        Dim mark As Integer = New Random().Next(100000, 900000)
        Using cn As New MySql.Data.MySqlClient.MySqlConnection(DesignerFixture.Database())
            cn.Open()
            Dim sql As Func(Of String, Object) = Function(text)
                                                     Dim command As New MySql.Data.MySqlClient.MySqlCommand(text, cn)
                                                     command.Parameters.AddWithValue("@mark", mark)
                                                     Return command.ExecuteScalar()
                                                 End Function
            sql("INSERT INTO Orders (CustomerID, ProductID, Quantity) VALUES (1, 1, @mark)")
            Dim edited As String = sql("SELECT LAST_INSERT_ID()").ToString()
            Try
                Dim result As String() = DesignerInstall.Run(Function(session As BuildSession) session.RebuildAllAndSave(folder,
                    "Orders/Add-Orders.aspx|2|1|" & (mark + 1) & "|", "Orders/Edit-Orders.aspx?Orders=" & edited & "|2|2|" & (mark + 2) & "|", "Orders/Add-Orders.aspx|2|1|many|"))
                Dim shown As String = String.Join(Environment.NewLine, result)
                Assert.True(result(0) = "Finished.", shown)
                Dim added As String = CStr(sql("SELECT CONCAT(OrderID, ',', CustomerID, ',', ProductID) FROM Orders WHERE Quantity = @mark + 1"))
                Assert.True(added IsNot Nothing AndAlso added.EndsWith(",2,1") AndAlso result(result.Length - 5).StartsWith("/Orders/Show-Orders-Table.aspx") AndAlso
                            result(result.Length - 5).Contains("<td>" & added.Split(","c)(0) & "</td><td>2</td><td>1</td><td>" & (mark + 1) & "</td>"), shown)
                Assert.True(result(result.Length - 4).Contains("value=""" & mark & """") AndAlso CStr(sql("SELECT CONCAT(CustomerID, ',', ProductID, ',', Quantity) FROM Orders WHERE OrderID = " & edited)) = "2,2," & (mark + 2), shown)
                Assert.True(result(result.Length - 1).StartsWith("/Orders/Add-Orders.aspx") AndAlso result(result.Length - 1).Contains("Quantity") AndAlso
                            CLng(sql("SELECT COUNT(*) FROM Orders WHERE Quantity >= @mark")) = 2, shown)
            Finally
                sql("DELETE FROM Orders WHERE Quantity >= @mark")
            End Try
        End Using
    End Sub

    ' Tools > Application Wizard with Products' page kind Edit Table checked on the tables step, Rebuild All:
    ' Edit-Products-Table lists each row of its page as inputs; two rows' prices changed and saved are in the database and
    ' the page after; "abc" in a price is refused with its message, and nothing of that post is saved (the other row's
    ' price it changed too); after Next, a row of page 2 changed and saved.
    <Fact>
    Public Sub RebuiltEditTablePageSavesTheRowsChanged()
        Dim folder As String = DesignerFixture.CopyApplication(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "build-apps", "edit-table", DesignerFixture.AppName))
        Dim mark As String = "Et" & Guid.NewGuid().ToString("N").Substring(0, 6)
        Using cn As New MySql.Data.MySqlClient.MySqlConnection(DesignerFixture.Database())
            cn.Open()
            Dim sql As Func(Of String, Object) = Function(text)
                                                     Dim command As New MySql.Data.MySqlClient.MySqlCommand(text, cn)
                                                     command.Parameters.AddWithValue("@mark", mark & "%")
                                                     Return command.ExecuteScalar()
                                                 End Function
            sql("INSERT INTO Products (Name, Price) VALUES " & String.Join(", ", Enumerable.Range(0, 10).Select(Function(i) "(REPLACE(@mark, '%', '" & i & "'), 1.00)")))
            Try
                Dim result As String() = DesignerInstall.Run(Function(session As ApplicationWizardSession) session.EditTableAndPage(folder, DesignerFixture.Database(), "Products",
                    "Products/Edit-Products-Table.aspx", "Row2$Price=7.25|Row3$Price=8.50|Save", "Row2$Price=9.00|Row3$Price=abc|Save", "NextPage", "Row1$Price=6.75|Save"))
                Dim shown As String = String.Join(Environment.NewLine, result)
                Assert.True(result(result.Length - 4).Contains("value=""7.25""") AndAlso result(result.Length - 4).Contains("value=""8.50"""), shown)
                Assert.True(result(result.Length - 3).Contains("The value of Price is not valid.") AndAlso result(result.Length - 3).Contains("value=""7.25"""), shown)
                Assert.True(result(result.Length - 1).Contains("value=""6.75""") AndAlso
                            CStr(sql("SELECT GROUP_CONCAT(Price ORDER BY Name) FROM Products WHERE Name LIKE @mark")) = "7.25,8.50,1.00,1.00,1.00,1.00,1.00,1.00,1.00,6.75", shown)
            Finally
                sql("DELETE FROM Products WHERE Name LIKE @mark")
            End Try
        End Using
    End Sub

    ' On the Loans application, Shifts (a key of two columns, which the row keeps in BaseClasses' key form) with
    ' Edit Table checked: a row's hours changed and saved.
    <Fact>
    Public Sub RebuiltEditTablePageSavesARowOfATwoColumnKey()
        Dim database As New MySql.Data.MySqlClient.MySqlConnectionStringBuilder(DesignerFixture.Database())
        database.Database &= "_loans"
        Dim folder As String = DesignerFixture.CopyApplication(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "build-apps", "edit-shifts", DesignerFixture.AppName), DesignerFixture.LoansApplicationFolder())
        Using cn As New MySql.Data.MySqlClient.MySqlConnection(database.ConnectionString)
            cn.Open()
            Try
                Dim result As String() = DesignerInstall.Run(Function(session As ApplicationWizardSession) session.EditTableAndPage(folder, database.ConnectionString, "Shifts", "Shifts/Edit-Shifts-Table.aspx", "Row1$Hours=9|Save"))
                Dim hours As String = CStr(New MySql.Data.MySqlClient.MySqlCommand("SELECT GROUP_CONCAT(Hours ORDER BY MemberID, ShiftNo) FROM Shifts", cn).ExecuteScalar())
                Assert.True(result(result.Length - 1).Contains("value=""9""") AndAlso hours = "8,9,7", String.Join(Environment.NewLine, result))
            Finally
                BaseClassesDatabaseTests.ExecuteOn(database.ConnectionString, "UPDATE Shifts SET Hours = 6 WHERE MemberID = 1 AND ShiftNo = 2")
            End Try
        End Using
    End Sub

    ' The built table page's New opens the table's Add page, where a customer is saved and then listed; its
    ' row's Delete, posted as the browser posts it once its confirmation is answered, deletes it from the database and the
    ' page lists the others; Ann, whom an order's key points to, stays, with BaseClasses' message. The same on Shifts,
    ' whose key has two columns.
    <Fact>
    Public Sub RebuiltTablePageNewAddsAndRowDeleteDeletes()
        Dim name As String = "Nw" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim folder As String = DesignerFixture.CopyApplication(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "build-apps", "delete", DesignerFixture.AppName))
        Try
            Dim result As String() = DesignerInstall.Run(Function(session As BuildSession) session.RebuildAllAndDelete(folder, "Customers/Show-Customers-Table.aspx", {name, "Narvik"}, "<td>" & name & "</td>", "<td>Ann</td>"))
            Dim shown As String = String.Join(Environment.NewLine, result)
            Dim pages As String() = result.Skip(result.Length - 4).ToArray()
            Assert.True(result(0) = "Finished." AndAlso pages(0).Contains("value=""Save""") AndAlso pages(1).StartsWith("/Customers/Show-Customers-Table.aspx") AndAlso pages(1).Contains("<td>" & name & "</td><td>Narvik</td>"), shown)
            ' The row Delete asks its ConfirmMessage in the application's words, not as its key.
            Assert.True(pages(1).Contains("Are you sure you want to delete this record?") AndAlso Not pages(1).Contains("DeleteConfirm"), shown)
            Assert.True(Not pages(2).Contains(name) AndAlso pages(2).Contains("<td>Bob</td>") AndAlso pages(3).Contains("<td>Ann</td>") AndAlso pages(3).Contains("foreign key constraint fails"), shown)
            Using cn As New MySql.Data.MySqlClient.MySqlConnection(DesignerFixture.Database())
                cn.Open()
                Assert.Equal(1L, CLng(New MySql.Data.MySqlClient.MySqlCommand("SELECT COUNT(*) FROM Customers WHERE Name IN ('Ann', '" & name & "')", cn).ExecuteScalar()))
            End Using
            ' Shifts, of a key of two columns: shift 9 of member 2 added, then deleted; shift 1 of member 2 stays.
            Dim shifts As String() = DesignerInstall.Run(Function(session As BuildSession) session.RebuildAllAndDelete(DesignerFixture.CopyApplication(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "build-apps", "delete-shifts", DesignerFixture.AppName), DesignerFixture.LoansApplicationFolder()),
                                                                 "Shifts/Show-Shifts-Table.aspx", {"2", "9", "5"}, "<td>2</td><td>9</td>"))
            Assert.True(shifts(shifts.Length - 2).Contains("<td>2</td><td>9</td><td>5</td>") AndAlso Not shifts(shifts.Length - 1).Contains("<td>2</td><td>9</td>") AndAlso shifts(shifts.Length - 1).Contains("<td>2</td><td>1</td><td>7</td>"), String.Join(Environment.NewLine, shifts))
        Finally
            BaseClassesDatabaseTests.ExecuteOn(DesignerFixture.Database(), "DELETE FROM Customers WHERE Name = '" & name & "'")
        End Try
    End Sub

    ' An application made on tables with columns named class and return (C# keywords, which the designer's
    ' reserved words, Designer/ReservedWords.XML, were not in the install to rename: the data access did not compile,
    ' CS1519) is rebuilt with no error; "/" and each table page are served, and the Add page of Lessons saves a row.
    <Fact>
    Public Sub RebuiltApplicationOfKeywordColumnsSavesARow()
        Dim folder As String = DesignerFixture.CopyApplication(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "build-apps", "keywords", DesignerFixture.AppName), DesignerFixture.KeywordsApplicationFolder())
        Dim mark As String = "Kw" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim result As String() = DesignerInstall.Run(Function(session As BuildSession) session.RebuildAllAndSave(folder, "Lessons/Add-Lessons.aspx|" & mark & "|Title|").Concat(
                                                         session.Serve("", "Lessons/Show-Lessons-Table.aspx", "event/Show-Event-Table.aspx")).ToArray())
        Dim shown As String = String.Join(Environment.NewLine, result)
        Assert.True(result(0) = "Finished." AndAlso Text.RegularExpressions.Regex.IsMatch(result(result.Length - 3), "<title>\s*GalvaVikApp\s*</title>") AndAlso
                    result(result.Length - 2).Contains("<td>Math</td><td>Sums</td>") AndAlso result(result.Length - 1).Contains("<td>7</td>"), shown)
        Dim database As New MySql.Data.MySqlClient.MySqlConnectionStringBuilder(DesignerFixture.Database())
        database.Database &= "_keywords"
        Using cn As New MySql.Data.MySqlClient.MySqlConnection(database.ConnectionString)
            cn.Open()
            Dim read As New MySql.Data.MySqlClient.MySqlCommand("SELECT Title FROM Lessons WHERE `class` = @mark", cn)
            read.Parameters.AddWithValue("@mark", mark)
            Assert.True(CStr(read.ExecuteScalar()) = "Title", shown)
        End Using
    End Sub

    ' A word of the application's own ReservedWords.XML with a Prefix and Suffix of its own is named with them (they were
    ' read into the word and left unused: the global ones, here none, were put around it).
    <Fact>
    Public Sub AReservedWordTakesItsOwnPrefixAndSuffix()
        Dim folder As String = DesignerFixture.CopyApplication(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "build-apps", "reserved-prefix", DesignerFixture.AppName))
        File.WriteAllText(Path.Combine(folder, "ReservedWords.XML"), "<ReservedWords><Word><Name>Total</Name><Prefix>x</Prefix><Suffix>_</Suffix></Word></ReservedWords>")
        Assert.Equal("xTotal_", DesignerFixture.Run(Function(s As BuildSession) s.FinalName("Total"), folder))
    End Sub

    ' The base access class of a table with no definition (OrderNotes: in the database, not in the application) is
    ' named apart from its access class (both had one name, so their generated classes and files collided).
    <Fact>
    Public Sub TheBaseAccessClassOfATableWithNoDefinitionHasItsOwnName()
        Dim names As String() = DesignerFixture.Run(Function(s As BuildSession) s.AccessClassNames("OrderNotes"))
        Assert.True(names(0) <> names(1), String.Join(" ", names))
    End Sub

    ''' <summary>Runs work while the fixture's Customers table holds a row (in Narvik) of the name work is given.</summary>
    Friend Shared Sub WithCustomer(work As Action(Of String))
        Dim name As String = "Row" & Guid.NewGuid().ToString("N").Substring(0, 8)
        DesignerFixture.ApplicationFolder()
        Using cn As New MySql.Data.MySqlClient.MySqlConnection(DesignerFixture.Database())
            cn.Open()
            Dim insert As New MySql.Data.MySqlClient.MySqlCommand("INSERT INTO Customers (Name, City) VALUES (@name, @city)", cn)
            insert.Parameters.AddWithValue("@name", name)
            insert.Parameters.AddWithValue("@city", "Narvik")
            insert.ExecuteNonQuery()
            Try
                work(name)
            Finally
                Dim remove As New MySql.Data.MySqlClient.MySqlCommand("DELETE FROM Customers WHERE Name = @name", cn)
                remove.Parameters.AddWithValue("@name", name)
                remove.ExecuteNonQuery()
            End Try
        End Using
    End Sub

    ' A compile error in a page's code file (its customization section, which the build keeps) is reported with its
    ' page, as one error, and the build finishes with errors.
    <Fact>
    Public Sub RebuildAllReportsTheCompileErrors()
        Dim result As String() = Build(False, String.Join(vbLf, "namespace GalvaVikApp.UI", "{", "    public partial class Show_Customers_Table : BaseClasses.Web.UI.BasePage",
            "    {", "#region ""Section 1: Place your customizations here.""", "        int x = ""text"";", "#endregion", "    }", "}"))
        Dim shown As String = String.Join(Environment.NewLine, result)
        Assert.True(result(0) = "Finished with errors." AndAlso result.Any(Function(r) r.Contains("Show-Customers-Table.aspx") AndAlso r.Contains("CS0029")), shown)
        Assert.True(result.Contains("1 error(s), 0 warning(s)."), shown)
    End Sub

    ' A class of the application's own in App_Code that does not compile: the build finishes with its error, and the
    ' web server (the development server's stand-in) answers a page with ASP.NET's compile error page.
    <Fact>
    Public Sub RebuiltSiteWhoseAppCodeFailsAnswersWithTheErrorPage()
        Dim folder As String = DesignerFixture.CopyApplication(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "build-apps", "app-code", DesignerFixture.AppName))
        File.WriteAllText(Path.Combine(folder, "App_Code", "Broken.cs"), "public class Broken { int x = ""text""; }")
        Dim result As String() = DesignerInstall.Run(Function(session As BuildSession) session.RebuildAll(folder, False, "Customers/Show-Customers-Table.aspx"))
        Assert.True(result(0) = "Finished with errors." AndAlso result(result.Length - 1).Contains("Compilation Error") AndAlso result(result.Length - 1).Contains("CS0029"), String.Join(Environment.NewLine, result))
    End Sub

    ' Cancel on the build's first message: the build stops at the next step, before the pages and the compile (the
    ' only pages are the sign-in and sign-out pages New Application copies from the web site template).
    <Fact>
    Public Sub CancelStopsTheBuildBeforeTheCompile()
        Dim result As String() = Build(True)
        ' The pages the application has from the web site template (its default.aspx and start page) are not the build's.
        Dim template As String() = Directory.GetFiles(DesignerFixture.ApplicationFolder(), "*.aspx", SearchOption.AllDirectories).Select(AddressOf Path.GetFileName).ToArray()
        Assert.True(result(0) = "Canceled." AndAlso Not result.Any(Function(r) r.EndsWith(".aspx") AndAlso Not template.Contains(r)), String.Join(Environment.NewLine, result))
    End Sub

    ' Build > Regenerate Stored Procedures runs in the status dialog up to the edition's build limit, which refuses
    ' it (the regeneration checks the limit itself, first thing, so no test goes past it).
    <Fact>
    Public Sub RegenerateStoredProceduresStopsAtTheBuildLimit()
        Dim result As String() = DesignerInstall.Run(Function(session As BuildSession) session.RegenerateStoredProcedures(DesignerFixture.ApplicationFolder()))
        Assert.True(result(0) = "Finished with errors." AndAlso result(1).StartsWith("This edition of GalvaVik Designer is limited to 0 builds"), String.Join(Environment.NewLine, result))
    End Sub

    ' Export to Excel of a foreign key shown by a column that is not a string (Orders' Quantity here): the code written
    ' adds the column's cell when the record has it, as it does for a string column.
    <Fact>
    Public Sub ExcelExportOfANonStringForeignKeyAddsItsCell()
        Dim code As String = DesignerInstall.Run(Function(session As BuildSession) session.ExcelExportOfForeignKey(DesignerFixture.ApplicationFolder(), "Orders", "Quantity"))
        Assert.True(code.Contains("exportData.AddCellToExcelRow( columnCounter++, DataType.Number, record.Quantity.ToString())"), code)
    End Sub

    ''' <summary>The ASP generator in the install folder, with no application open.</summary>
    Public Class Generators
        Inherits MarshalByRefObject

        ' The ASP template missing when the start loads it (the install folder not found), found again when a page is
        ' built: whether the build has it loaded.
        Public Function AspTemplateLoadedAfterAFailedStart() As Boolean
            Dim codePath As Reflection.FieldInfo = GetType(GalvaVik.Designer.SharedUtils).GetField("_codePath", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
            codePath.SetValue(Nothing, Path.Combine(Path.GetTempPath(), "no-designer-" & Guid.NewGuid().ToString("N")))
            GalvaVik.Designer.CodeGenerator.ASPGenerator.InitializeASPTemplates()
            codePath.SetValue(Nothing, Nothing)
            Dim aspGenerator As Type = GetType(GalvaVik.Designer.CodeGenerator.ASPGenerator)
            Try
                aspGenerator.GetMethod("BuildFromXSL", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).Invoke(Nothing, {Path.Combine(Path.GetTempPath(), "no-layout.xml"), Nothing, "Page.aspx"})
            Catch ex As Reflection.TargetInvocationException
            End Try
            Dim xsl As Xml.Xsl.XslCompiledTransform = CType(aspGenerator.GetField("_ASP_XSLTransform", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing), Xml.Xsl.XslCompiledTransform)
            Return xsl IsNot Nothing AndAlso xsl.OutputSettings IsNot Nothing
        End Function
    End Class

    ' A page built after the start failed to load the ASP template (which was found again since) has it loaded: the
    ' failed load left it unloaded for good, and every page built came out empty.
    <Fact>
    Public Sub APageBuildLoadsTheAspTemplateAStartFailedToLoad()
        Assert.True(DesignerInstall.Run(Function(g As Generators) g.AspTemplateLoadedAfterAFailedStart()))
    End Sub

    ' The export procedure of a table with more exportable columns than one select chunk holds: the caller's select
    ' string takes the first chunk alone, the others are empty (each took it, so the export repeated the columns).
    <Fact>
    Public Sub TheExportProcedureTakesTheCallersSelectStringOnce()
        BaseClassesDatabaseTests.ExecuteOn(BaseClassesDatabaseTests.ConnectionString, "DROP TABLE IF EXISTS ExportWide",
            "CREATE TABLE ExportWide (ExportID int NOT NULL PRIMARY KEY, " & String.Join(", ", Enumerable.Range(1, 60).Select(Function(i) "ExportedColumnNumber" & i & " varchar(20)")) & ")")
        Dim sql As String = DesignerInstall.Run(Function(s As BuildSession) s.ExportProcedure(DesignerFixture.ApplicationFolder(), BaseClassesDatabaseTests.ConnectionString, "ExportWide"))
        Assert.True(sql.Contains("SET @l_select_str1 = @p_select_str") AndAlso sql.Contains("SET @l_select_str2 = ''") AndAlso Not sql.Contains("SET @l_select_str2 = @p_select_str"), sql)
    End Sub

End Class

''' <summary>Opens the application and builds it in the status dialog Build > Rebuild All shows.</summary>
Public Class BuildSession
    Inherits DesignerSession

    ''' <summary>The dialog's last progress message, then its errors, the message boxes shown and its count of errors;
    ''' with pages, last what the web server started after the build answers for each (or the error). With no folder, on
    ''' the application the session has open.</summary>
    Public Function RebuildAll(folder As String, cancel As Boolean, ParamArray pages As String()) As String()
        If folder IsNot Nothing Then
            Start()
            OpenApplication(folder)
        End If
        Dim dialog As GalvaVik.Designer.BuildStatusDialog = Build(New GalvaVik.Designer.BuildStatusDialog(False, True, False, False, Nothing, GalvaVik.Designer.DesignerSettings.Current.UsePreCompilation, Nothing, False), cancel)
        If pages.Length = 0 OrElse pages(0) Is Nothing Then Return Shown(dialog)
        Return Shown(dialog).Concat(Serve(pages)).ToArray()
    End Function

    ''' <summary>The export-to-Excel code the generator writes for a foreign key of the table shown by its column.</summary>
    Public Function ExcelExportOfForeignKey(folder As String, table As String, column As String) As String
        Start()
        OpenApplication(folder)
        Dim name As String = GalvaVik.Designer.ApplicationFunctions.GetLinkedTables(True, True).Cast(Of GalvaVik.Designer.SchemaManagement.XmlTableDefinition)().First(Function(t) t.TableName.EndsWith(table)).TableName
        Dim col As BaseClasses.Data.BaseColumn = GalvaVik.Designer.CacheUtils.GetTableDefinitionLoader("primary").GetTableDefinition(name).ColumnList.Cast(Of BaseClasses.Data.BaseColumn)().First(Function(c) c.InternalName = column)
        Dim code As New Text.StringBuilder()
        Call New GalvaVik.Designer.CodeGenerator.XSLTCodeGenFunctions().AddForeignKeyDataToExcel(code, col, column, table)
        Return code.ToString()
    End Function

    ''' <summary>The SQL Server export procedure the generator writes for the table as the database has it.</summary>
    Public Function ExportProcedure(folder As String, connectionString As String, tableName As String) As String
        Start()
        OpenApplication(folder)
        Dim table As GalvaVik.Designer.SchemaManagement.XmlTableDefinition = GalvaVik.Designer.SchemaLookup.GetTableSchema(tableName, BaseClasses.Configuration.DatabaseConnection.Parse("Shop", connectionString, "MySql.Data.MySqlClient"))
        Return New GalvaVik.Designer.CodeGenerator.SQLStoredProcedureGenerator(table).GenerateExport(False)
    End Function

    ''' <summary>The name the reserved words (read anew) make of the word.</summary>
    Public Function FinalName(word As String) As String
        GalvaVik.Designer.ReservedWords.Instance.RefreshList()
        Return GalvaVik.Designer.ReservedWords.Instance.GetFinalName(word)
    End Function

    ''' <summary>The names of the table's access class and of its base access class.</summary>
    Public Function AccessClassNames(table As String) As String()
        Return {GalvaVik.Designer.NamingPolicy.GetTableAccessClassName(table), GalvaVik.Designer.NamingPolicy.GetTableAccessBaseClassName(table)}
    End Function

    ''' <summary>What the web server, started anew, answers for each page (or the error).</summary>
    Public Function Serve(ParamArray pages As String()) As String()
        Dim answers As String() = Nothing
        OnWebServer(Sub() answers = pages.Select(Function(page) Served("http://localhost:" & MainForm.Instance.PortNumber & "/" & page)).ToArray())
        Return answers
    End Function

    ''' <summary>Rebuild All, then on the web server each form (Saved); returns the build's message and errors, the
    ''' message boxes, then for each form the page read and the page the post ends on (after its address).</summary>
    Public Function RebuildAllAndSave(folder As String, ParamArray forms As String()) As String()
        Dim built As String() = RebuildAll(folder, False)
        Dim pages As New List(Of String)
        OnWebServer(Sub() pages.AddRange(forms.SelectMany(AddressOf Saved)))
        Return built.Concat(pages).ToArray()
    End Function

    ''' <summary>The page at the address read and posted back with the values in its enabled text inputs, in their order,
    ''' and its Save button: the page read and the page the post ends on (after its address).</summary>
    Friend Shared Function Save(address As String, values As IEnumerable(Of String)) As String()
        Dim queue As New Queue(Of String)(values)
        Dim cookies As New Net.CookieContainer()
        Dim page As String
        Using read As Net.HttpWebResponse = SecurityAndQueryTests.SecuritySession.Served(address, cookies, Nothing)
            page = New StreamReader(read.GetResponseStream()).ReadToEnd()
        End Using
        Dim fields As New List(Of String)
        For Each input As Text.RegularExpressions.Match In Text.RegularExpressions.Regex.Matches(page, "<input [^>]*>")
            Dim name As String = Text.RegularExpressions.Regex.Match(input.Value, " name=""([^""]*)""").Groups(1).Value
            Dim value As String = Net.WebUtility.HtmlDecode(Text.RegularExpressions.Regex.Match(input.Value, " value=""([^""]*)""").Groups(1).Value)
            If input.Value.Contains("disabled") Then Continue For
            If input.Value.Contains("type=""text""") Then value = queue.Dequeue()
            If Not input.Value.Contains("type=""submit""") OrElse value = "Save" Then fields.Add(name & "=" & Uri.EscapeDataString(value))
        Next
        Using saved As Net.HttpWebResponse = SecurityAndQueryTests.SecuritySession.Served(address, cookies, String.Join("&", fields))
            Return {page, saved.ResponseUri.PathAndQuery & vbLf & New StreamReader(saved.GetResponseStream()).ReadToEnd()}
        End Using
    End Function

    ''' <summary>Rebuild All, then on the web server the page read and posted back once for each choice ("control=value|..."),
    ''' with each value in the list or text input whose name ends with its control's, and the Filter button or the button it names: the build's
    ''' message and errors, the message boxes, the page read and the page each post gives.</summary>
    Public Function RebuildAllAndFilter(folder As String, page As String, ParamArray choices As String()) As String()
        Dim built As String() = RebuildAll(folder, False)
        Dim pages As New List(Of String)
        OnWebServer(
            Sub()
                Dim address As String = "http://localhost:" & MainForm.Instance.PortNumber & "/" & page
                Dim cookies As New Net.CookieContainer()
                Using read As Net.HttpWebResponse = SecurityAndQueryTests.SecuritySession.Served(address, cookies, Nothing)
                    pages.Add(New StreamReader(read.GetResponseStream()).ReadToEnd())
                End Using
                Dim fields As New List(Of String)
                For Each input As Text.RegularExpressions.Match In Text.RegularExpressions.Regex.Matches(pages(0), "<input [^>]*>")
                    Dim name As String = Text.RegularExpressions.Regex.Match(input.Value, " name=""([^""]*)""").Groups(1).Value
                    Dim value As String = Net.WebUtility.HtmlDecode(Text.RegularExpressions.Regex.Match(input.Value, " value=""([^""]*)""").Groups(1).Value)
                    If input.Value.Contains("type=""hidden""") OrElse value = "Filter" Then fields.Add(name & "=" & Uri.EscapeDataString(value))
                Next
                Dim names As String() = Text.RegularExpressions.Regex.Matches(pages(0), " name=""([^""]*)""").Cast(Of Text.RegularExpressions.Match)().Select(Function(m) m.Groups(1).Value).ToArray()
                For Each choice As String In choices
                    Dim chosen As IEnumerable(Of String) = choice.Split("|"c).Select(Function(c) names.First(Function(n) n.EndsWith("$" & c.Split("="c)(0))) & "=" & Uri.EscapeDataString(c.Split("="c)(1)))
                    Using posted As Net.HttpWebResponse = SecurityAndQueryTests.SecuritySession.Served(address, cookies, String.Join("&", fields.Where(Function(f) Not choice.Contains("Button=") OrElse Not f.Contains("$FilterButton=")).Concat(chosen)))
                        pages.Add(New StreamReader(posted.GetResponseStream()).ReadToEnd())
                    End Using
                Next
            End Sub)
        Return built.Concat(pages).ToArray()
    End Function

    ''' <summary>Rebuild All, then on the web server the page read, and for each step posted back from the page before it,
    ''' its inputs as they are but for the step's ("control=value|control...": a text input given the value, a button
    ''' pressed; the other buttons are not; "|Enter" last: Enter in the first control's input presses the button a browser's
    ''' does; an image button pressed posts its click's .x and .y, a link button its __doPostBack target); a step Nothing:
    ''' the page read anew; a step "@text": the Show and Edit pages the links of the row holding the text open. Returns the build's
    ''' message and errors, the message boxes, then the pages.</summary>
    Public Function RebuildAllAndPage(folder As String, page As String, ParamArray steps As String()) As String()
        Dim built As String() = RebuildAll(folder, False)
        Dim pages As New List(Of String)
        OnWebServer(
            Sub()
                Dim address As New Uri("http://localhost:" & MainForm.Instance.PortNumber & "/" & page)
                Dim cookies As New Net.CookieContainer()
                Dim table As String = ""
                For Each [step] As String In {Nothing}.Concat(steps)
                    If [step] IsNot Nothing AndAlso [step].StartsWith("@") Then
                        Dim row As String = Text.RegularExpressions.Regex.Matches(table, "<tr>.*?</tr>").Cast(Of Text.RegularExpressions.Match)().First(Function(r) r.Value.Contains([step].Substring(1))).Value
                        pages.AddRange(Text.RegularExpressions.Regex.Matches(row, "href=""([^""]*)""").Cast(Of Text.RegularExpressions.Match)().Select(Function(l) Served(New Uri(address, Net.WebUtility.HtmlDecode(l.Groups(1).Value)).AbsoluteUri)))
                        Continue For
                    End If
                    If [step] IsNot Nothing AndAlso [step].EndsWith("|Enter") Then [step] = [step].Replace("|Enter", "|" & Entered(table, [step].Split("="c)(0)))
                    Dim fields As New List(Of String)
                    Dim target As String = Text.RegularExpressions.Regex.Match(table, "__doPostBack\((&#39;|')([^'&]*\$" & Text.RegularExpressions.Regex.Escape(If([step], "")) & ")(&#39;|')").Groups(2).Value
                    For Each input As Text.RegularExpressions.Match In Text.RegularExpressions.Regex.Matches(table, "<input [^>]*>")
                        Dim name As String = Text.RegularExpressions.Regex.Match(input.Value, " name=""([^""]*)""").Groups(1).Value
                        Dim value As String = If(name = "__EVENTTARGET", target, Net.WebUtility.HtmlDecode(Text.RegularExpressions.Regex.Match(input.Value, " value=""([^""]*)""").Groups(1).Value))
                        Dim given As String = If([step], "").Split("|"c).FirstOrDefault(Function(c) name.EndsWith("$" & c.Split("="c)(0)))
                        If given IsNot Nothing AndAlso given.Contains("=") Then value = given.Split("="c)(1)
                        If given IsNot Nothing AndAlso input.Value.Contains("type=""image""") Then fields.Add(name & ".x=1&" & name & ".y=1")
                        If given IsNot Nothing OrElse Not input.Value.Contains("type=""submit""") Then fields.Add(name & "=" & Uri.EscapeDataString(value))
                    Next
                    Using answer As Net.HttpWebResponse = SecurityAndQueryTests.SecuritySession.Served(address.AbsoluteUri, cookies, If([step] Is Nothing, Nothing, String.Join("&", fields)))
                        table = New StreamReader(answer.GetResponseStream()).ReadToEnd()
                    End Using
                    pages.Add(table)
                Next
            End Sub)
        Return built.Concat(pages).ToArray()
    End Function

    ''' <summary>Rebuild All, then on the web server the table page's New link followed and the Add page it opens saved
    ''' with the values (Save), and for each text, the page read anew and its Delete in the row holding the text posted as
    ''' the browser posts it (its post back, once the confirmation is answered): the build's message and errors, the message
    ''' boxes, the Add page, the page the save ends on (after its address) and the page each Delete gives.</summary>
    Public Function RebuildAllAndDelete(folder As String, page As String, values As String(), ParamArray rows As String()) As String()
        Dim pages As New List(Of String)(RebuildAll(folder, False))
        OnWebServer(
            Sub()
                Dim address As New Uri("http://localhost:" & MainForm.Instance.PortNumber & "/" & page)
                Dim added As String = Text.RegularExpressions.Regex.Match(Served(address.AbsoluteUri), "<a href=""([^""]*)"">New</a>").Groups(1).Value
                pages.AddRange(Save(New Uri(address, Net.WebUtility.HtmlDecode(added)).AbsoluteUri, values))
                For Each row As String In rows
                    Dim table As String = Served(address.AbsoluteUri)
                    Dim line As String = Net.WebUtility.HtmlDecode(Text.RegularExpressions.Regex.Matches(table, "<tr>.*?</tr>").Cast(Of Text.RegularExpressions.Match)().First(Function(r) r.Value.Contains(row)).Value)
                    Dim postBack As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(line, "if \(confirm\('[^']+'\)\) __doPostBack\('([^']*)','([^']*)'\)")
                    Dim fields As IEnumerable(Of String) = Text.RegularExpressions.Regex.Matches(table, "<input type=""hidden"" [^>]*>").Cast(Of Text.RegularExpressions.Match)().Select(Function(i) Text.RegularExpressions.Regex.Match(i.Value, " name=""(?!__EVENT(TARGET|ARGUMENT))([^""]*)""").Groups(2).Value & "=" &
                        Uri.EscapeDataString(Net.WebUtility.HtmlDecode(Text.RegularExpressions.Regex.Match(i.Value, " value=""([^""]*)""").Groups(1).Value))).Where(Function(f) Not f.StartsWith("="))
                    Using posted As Net.HttpWebResponse = SecurityAndQueryTests.SecuritySession.Served(address.AbsoluteUri, Nothing, String.Join("&", fields.Concat({"__EVENTTARGET=" & Uri.EscapeDataString(postBack.Groups(1).Value), "__EVENTARGUMENT=" & Uri.EscapeDataString(postBack.Groups(2).Value)})))
                        pages.Add(New StreamReader(posted.GetResponseStream()).ReadToEnd())
                    End Using
                Next
            End Sub)
        Return pages.ToArray()
    End Function

    ''' <summary>The button a browser's Enter in the page's text input of the control presses (its name's end): the one the
    ''' innermost div around the input hands Enter to (WebForm_FireDefaultButton, a Panel's DefaultButton), else the form's
    ''' first submit button.</summary>
    Private Shared Function Entered(page As String, control As String) As String
        Dim before As String = page.Substring(0, Text.RegularExpressions.Regex.Match(page, "<input [^>]*name=""[^""]*\$" & control & """").Index)
        Dim around As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Matches(before, "<div [^>]*WebForm_FireDefaultButton\(event, (?:'|&#39;)([^'&]*)").Cast(Of Text.RegularExpressions.Match)().LastOrDefault(Function(m) Not before.Substring(m.Index).Contains("</div>"))
        Dim button As String = Text.RegularExpressions.Regex.Matches(page.Substring(page.IndexOf("<form")), "<input [^>]*>").Cast(Of Text.RegularExpressions.Match)().First(Function(i) If(around Is Nothing, i.Value.Contains("type=""submit"""), i.Value.Contains("id=""" & around.Groups(1).Value & """"))).Value
        Return Text.RegularExpressions.Regex.Match(button, " name=""[^""]*\$([^""$]*)""").Groups(1).Value
    End Function

    ''' <summary>A form ("address|value|value...") on the running web server read and saved (Save).</summary>
    Friend Shared Function Saved(form As String) As String()
        Return Save("http://localhost:" & MainForm.Instance.PortNumber & "/" & form.Split("|"c)(0), form.Split("|"c).Skip(1))
    End Function

    ''' <summary>What the web server answers for the address (its error page too), or the error.</summary>
    Friend Shared Function Served(address As String) As String
        Try
            Using answer As Net.HttpWebResponse = SecurityAndQueryTests.SecuritySession.Served(address, Nothing, Nothing)
                Return New StreamReader(answer.GetResponseStream(), Text.Encoding.UTF8).ReadToEnd()
            End Using
        Catch ex As Exception
            Return ex.ToString()
        End Try
    End Function

    Friend Function Shown(dialog As GalvaVik.Designer.BuildStatusDialog) As String()
        Return {dialog.lblProgressMessage.Text}.Concat(dialog._errors.Cast(Of String)()).Concat(Messages).Concat({dialog.lblErrorMessage.Text}).ToArray()
    End Function

    ''' <summary>Build > Regenerate Stored Procedures: what its status dialog shows when the job is done (it is then closed).</summary>
    Public Function RegenerateStoredProcedures(folder As String) As String()
        Start()
        OpenApplication(folder)
        Dim result As String() = Nothing
        Dim closer As New Timer With {.Interval = 100}
        AddHandler closer.Tick, Sub()
                                    Dim dialog As GalvaVik.Designer.BuildStatusDialog = Application.OpenForms.OfType(Of GalvaVik.Designer.BuildStatusDialog)().FirstOrDefault()
                                    If dialog Is Nothing OrElse Not dialog._allowClose Then Return
                                    closer.Stop()
                                    result = Shown(dialog)
                                    dialog.btnClose.PerformClick()
                                End Sub
        closer.Start()
        MainForm.Instance.miBuild_RegenerateStoredProcedures.PerformClick()
        closer.Dispose()
        Return result
    End Function

End Class
