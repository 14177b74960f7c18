Imports System.Reflection
Imports System.Windows.Forms
Imports GalvaVik.Designer
Imports GalvaVik.DesignerUI
Imports GalvaVik.DesignerUI.Main

' Application Explorer's context menu and the rules its handlers rest on, from the main window behind the licence
' in the install domain.
<Collection("WinForms")>
Public Class ExplorerTests

    Public Class Explorer
        Inherits MarshalByRefObject

        ' The URL Set as Start Page and Set As Default Master report takes the development server's port; before any
        ' server has given one, MainForm.PortNumber is Nothing and a free port is taken.
        Public Function PortBeforeAnyServer() As String
            Dim form As MainForm = DesignerWindow.Show()
            Try
                Return (form.PortNumber Is Nothing).ToString() & ":" & WebServerUtils.GetWebServerPortNumber(False)
            Finally
                form.Dispose()
            End Try
        End Function
    End Class

    <Fact>
    Public Sub PortBeforeAnyServerIsAFreePort()
        Dim domain As AppDomain = Nothing
        Dim explorer As Explorer = DesignerInstall.Create(Of Explorer)(domain)
        Try
            Dim parts As String() = explorer.PortBeforeAnyServer().Split(":"c)
            Assert.Equal("True", parts(0))
            Assert.True(Integer.Parse(parts(1)) > 0)
        Finally
            AppDomain.Unload(domain)
        End Try
    End Sub

    ' On a copy of the application fixture, as the user goes: Set as Start Page, Copy (the copy's label opens for
    ' its name), the new name typed, Delete of it.
    Public Class PagesSession
        Inherits DesignerSession

        Public Function StartCopyRenameDelete(folder As String) As String()
            Dim log As New List(Of String)
            Dim tree As DesignerTreeView = MainForm.Instance.objTreeView
            tree.SelectedNode = tree.FindNodeByNodePath("Presentation Layer (Pages)\Customers\Show-Customers.aspx")
            tree.miSetAsStartPage.PerformClick()
            log.Add("start " & ApplicationFunctions.GetStartPage(Cdf.Constants.DeviceSizeEnum.Large))
            tree.miCopy.PerformClick()
            DesignerWindow.Pump(1)
            Dim copy As TreeNode = tree.SelectedNode
            log.Add("copy " & copy.Text & " " & File.Exists(Path.Combine(folder, "Customers", "Copy-of-Show-Customers.xml")))
            ' The name typed into the label's edit box, then Enter.
            Dim box As Control = CType(GetType(TreeView).GetField("edit_text_box", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(copy.TreeView), Control)
            box.Text = "Renamed-Customers.aspx"
            Answer("renaming an ASCX control", DialogResult.OK)
            copy.EndEdit(False)
            DesignerWindow.Pump(1)
            log.Add("renamed " & tree.SelectedNode.Text & " " & File.Exists(Path.Combine(folder, "Customers", "Renamed-Customers.xml")))
            Answer("deleting an ASCX control", DialogResult.OK)
            Answer("Are you sure you want to delete", DialogResult.Yes)
            tree.miDelete.PerformClick()
            DesignerWindow.Pump(1)
            log.Add("deleted " & Not File.Exists(Path.Combine(folder, "Customers", "Renamed-Customers.xml")))
            log.AddRange(ExplorerNodes().Where(Function(n) n.StartsWith("Presentation Layer (Pages)/Customers/")))
            Return log.ToArray()
        End Function

        ' Delete of a page whose files are gone from disk (the explorer not refreshed since), confirmed.
        Public Function DeleteMissingPage(folder As String) As String()
            Dim tree As DesignerTreeView = MainForm.Instance.objTreeView
            tree.SelectedNode = tree.FindNodeByNodePath("Presentation Layer (Pages)\Customers\Edit-Customers.aspx")
            DesignerWindow.Pump(1)
            File.Delete(Path.Combine(folder, "Customers", "Edit-Customers.xml"))
            Answer("Are you sure you want to delete", DialogResult.Yes)
            tree.miDelete.PerformClick()
            DesignerWindow.Pump(1)
            Dim log As New List(Of String) From {"asked " & Messages.Any(Function(m) m.Contains("Are you sure you want to delete"))}
            log.AddRange(ExplorerNodes().Where(Function(n) n.StartsWith("Presentation Layer (Pages)/Customers/")))
            Return log.ToArray()
        End Function
    End Class

    <Fact>
    Public Sub SetAsStartPageCopyRenameAndDeleteAPage()
        Dim folder As String = DesignerFixture.CopyApplication(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "designer-app-pages", DesignerFixture.AppName))
        Dim pages As String = "Presentation Layer (Pages)/Customers/"
        Assert.Equal({"start Customers/Show-Customers.aspx", "copy Copy-of-Show-Customers.aspx True", "renamed Renamed-Customers.aspx True", "deleted True",
                      pages & "Add-Customers.aspx", pages & "Edit-Customers.aspx", pages & "Show-Customers.aspx", pages & "Show-Customers-Table.aspx"},
                     DesignerFixture.Run(Function(s As PagesSession) s.StartCopyRenameDelete(folder), folder))
    End Sub

    ' Delete of a page whose file is gone from disk asks as ever and takes the page out of Application Explorer.
    <Fact>
    Public Sub DeleteOfAPageWhoseFilesAreGone()
        Dim folder As String = DesignerFixture.CopyApplication(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "designer-app-gone", DesignerFixture.AppName))
        Dim pages As String = "Presentation Layer (Pages)/Customers/"
        Assert.Equal({"asked True", pages & "Add-Customers.aspx", pages & "Show-Customers.aspx", pages & "Show-Customers-Table.aspx"},
                     DesignerFixture.Run(Function(s As PagesSession) s.DeleteMissingPage(folder), folder))
    End Sub

    ' On a copy of the application fixture: Copy (Create a Duplicate) of one page, Rename of others ("page|new name",
    ' the name typed into its label), then Rebuild All, begun past its build limit, and Delete of a page, confirmed;
    ' returns the build's message and errors, the messages shown, then from the web server each page served with, after
    ' each, the pages of its rows' Show and Edit links (their address, then the page), and last the form saved
    ' (BuildSession.Saved).
    Public Class DuplicateRenameSession
        Inherits DesignerSession

        Public Function DuplicateRenameAndBuild(duplicated As String, renames As String(), served As String(), saved As String, deleted As String) As String()
            Dim tree As DesignerTreeView = MainForm.Instance.objTreeView
            tree.SelectedNode = tree.FindNodeByNodePath("Presentation Layer (Pages)\" & duplicated)
            tree.miCopy.PerformClick()
            DesignerWindow.Pump(1)
            For Each rename As String In renames
                tree.SelectedNode = tree.FindNodeByNodePath("Presentation Layer (Pages)\" & rename.Split("|"c)(0))
                tree.miRename.PerformClick()
                Dim box As Control = CType(GetType(TreeView).GetField("edit_text_box", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(tree.SelectedNode.TreeView), Control)
                box.Text = rename.Split("|"c)(1)
                Answer("renaming an ASCX control", DialogResult.OK)
                tree.SelectedNode.EndEdit(False)
                DesignerWindow.Pump(1)
            Next
            Dim dialog As BuildStatusDialog = Build(New BuildStatusDialog(False, True, False, False, Nothing, DesignerSettings.Current.UsePreCompilation, Nothing, False))
            Dim pages As New List(Of String)
            OnWebServer(Sub()
                            Dim root As String = "http://localhost:" & MainForm.Instance.PortNumber
                            For Each page As String In served
                                Dim body As String = BuildSession.Served(root & "/" & page)
                                pages.Add(body)
                                pages.AddRange(Text.RegularExpressions.Regex.Matches(body, "<td><a href=""([^""]*)"">(Show|Edit)</a></td>").Cast(Of Text.RegularExpressions.Match)().Select(Function(m) m.Groups(1).Value & vbLf & BuildSession.Served(root & m.Groups(1).Value)))
                            Next
                            pages.AddRange(BuildSession.Saved(saved))
                        End Sub)
            tree.SelectedNode = tree.FindNodeByNodePath("Presentation Layer (Pages)\" & deleted)
            Answer("Are you sure you want to delete", DialogResult.Yes)
            tree.miDelete.PerformClick()
            DesignerWindow.Pump(1)
            Return {dialog.lblProgressMessage.Text}.Concat(dialog._errors.Cast(Of String)()).Concat(Messages).Concat(pages).ToArray()
        End Function
    End Class

    ' The copy of a page and the renamed pages each have their own name in their definition's Name (the name had
    ' been taken after the last backslash of the definition's path: the copy got its whole path, the renamed page kept
    ' the old name), and Rebuild All generates each as a class of that name beside the page it came from. Served, the
    ' copied and the renamed table page link each row to its table's record pages (the names had been made of the
    ' holding page's name: Show-of-Show-Products.aspx), which open that row's record, and the renamed Edit page's Save
    ' goes on to its table's page. The built table page renamed takes its controls file along, with the line typed into
    ' its table panel's Code tab, which the renamed page then serves; a built page deleted (Add-Orders), its
    ' controls file is listed and removed.
    <Fact>
    Public Sub DuplicateAndRenameBuildUnderTheirOwnNames()
        Dim folder As String = DesignerFixture.CopyApplication(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "designer-app-duplicate", DesignerFixture.AppName))
        Assert.Equal("Finished.", DesignerInstall.Run(Function(session As BuildSession) session.RebuildAll(folder, False))(0))
        DesignerInstall.Run(Function(session As BlockEditorCodeTabTests.CodeTabSession) session.TypeInCode(folder, "Orders", "Show-Orders-Table", "OrdersTableControl|{|this.Page.Response.Write(""Rows of Tromso"");|CreateWhereClause"))
        Dim built As String() = DesignerFixture.Run(Function(s As DuplicateRenameSession) s.DuplicateRenameAndBuild("Products\Show-Products-Table.aspx",
            {"Orders\Show-Orders-Table.aspx|Orders-Summary.aspx", "Customers\Edit-Customers.aspx|Customer-Editor.aspx"},
            {"Products/Copy-of-Show-Products-Table.aspx", "Orders/Orders-Summary.aspx"}, "Customers/Customer-Editor.aspx?Customers=2|Bob|Bergen", "Orders\Add-Orders.aspx"), folder)
        Dim shown As String = String.Join(Environment.NewLine, built)
        Assert.True(built(0) = "Finished.", shown)
        Dim controls As String = Path.Combine(folder, "App_Code", "Orders", "Add-Orders.Controls.cs")
        Assert.True(built.Any(Function(p) p.Contains("Rows of Tromso")) AndAlso Not File.Exists(Path.Combine(folder, "App_Code", "Orders", "Show-Orders-Table.Controls.cs")), shown)
        Assert.True(built.Any(Function(m) m.Contains("Are you sure you want to delete") AndAlso m.Replace("\"c, Path.DirectorySeparatorChar).Contains(controls)) AndAlso Not File.Exists(controls), shown)
        For Each page As String In {Path.Combine("Products", "Copy-of-Show-Products-Table"), Path.Combine("Orders", "Orders-Summary"), Path.Combine("Customers", "Customer-Editor")}
            Dim name As String = Path.GetFileName(page)
            Assert.Equal(name, New Cdf.ComponentDefinition(Path.Combine(folder, page & ".xml")).GetSelfAttribute("Name", Nothing))
            Dim markup As String = File.ReadAllText(Path.Combine(folder, page & ".aspx"))
            Assert.True(markup.Contains(name.Replace("-", "_")), markup)
        Next
        Assert.Contains("Show_Products_Table", File.ReadAllText(Path.Combine(folder, "Products", "Show-Products-Table.aspx")))
        Dim linked As Func(Of String, String) = Function(address) built.FirstOrDefault(Function(p) p.StartsWith(address & vbLf))
        Assert.True(linked("/Products/Show-Products.aspx?Products=2") IsNot Nothing AndAlso linked("/Products/Show-Products.aspx?Products=2").Contains("<tr><td>Name</td><td>Pad</td></tr>"), shown)
        Assert.True(linked("/Products/Edit-Products.aspx?Products=1") IsNot Nothing AndAlso linked("/Products/Edit-Products.aspx?Products=1").Contains("value=""Pen"""), shown)
        Assert.True(linked("/Orders/Show-Orders.aspx?Orders=2") IsNot Nothing AndAlso linked("/Orders/Edit-Orders.aspx?Orders=2") IsNot Nothing AndAlso
                    linked("/Orders/Show-Orders.aspx?Orders=2").Contains("<tr><td>Quantity</td><td>1</td></tr>"), shown)
        Assert.True(built(built.Length - 1).StartsWith("/Customers/Show-Customers-Table.aspx") AndAlso built(built.Length - 1).Contains("<td>Bob</td><td>Bergen</td>"), shown)
    End Sub

    ' On a copy of the application fixture: Include in Application on a table node of Application Explorer's
    ' database tree (its properties shown when it is selected), confirmed; returns the table's Include in application
    ' value and the messages shown (without include, the value as the selection shows it).
    Public Class IncludeSession
        Inherits DesignerSession

        ' The designer starts with the docking layouts the install ships (none), Application Explorer and the database
        ' tree in view (View > Databases), whatever an earlier test's File > Exit saved: an exit with no application
        ' open saves the Explorer hidden, and the database tree, never shown then, takes no selection.
        Public Overrides Sub Start()
            For Each layout As String In {"\Docking.config", "\Docking2.config"}
                File.Delete(SharedUtils.GetDesignerPath("", "") & layout)
            Next
            DesignerSettings.Current.ViewTablesAndFields = True
            DesignerSettings.Current.ViewAppExplorer = True
            MyBase.Start()
        End Sub

        Public Function IncludeTable(table As String, include As Boolean) As String()
            Dim tree As DesignerTreeView = MainForm.Instance.objTreeView
            Dim all As New List(Of TreeNode)
            Dim add As Action(Of TreeNode) = Sub(n)
                                                 all.Add(n)
                                                 For Each c As TreeNode In n.Nodes
                                                     add(c)
                                                 Next
                                             End Sub
            add(tree.DatabaseNode)
            Dim node As TreeNode = all.First(Function(n) n.Text = table AndAlso CType(n, DesignerTreeNode).NodeType = DesignerTreeNode.TreeNodeType.DatabaseTable)
            tree.SelectedNode = node
            DesignerWindow.Pump(1)
            If include Then
                Answer("Including this table", DialogResult.OK)
                tree.miIncludeInApplication.PerformClick()
            End If
            DesignerWindow.Pump(1)
            Return {GalvaVik.DesignerUI.TableProperties.TablePropertiesPage.tableProperties.IncludeInApplication}.Concat(Messages.Where(Function(m) Not m.StartsWith("Trial Edition build limit"))).ToArray()
        End Function
    End Class

    <Fact>
    Public Sub IncludeInApplicationOnATable()
        Dim folder As String = DesignerFixture.CopyApplication(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "designer-app-include", DesignerFixture.AppName))
        ' The settings and layouts this session's exit saves (the database tree in view) are put back as they were, for the
        ' tests after it.
        Dim saved As Dictionary(Of String, String) = {"Designer.config", "Docking.config", "Docking2.config"}.Select(Function(f) Path.Combine(DesignerInstall.Root(), "Designer", f)).ToDictionary(Function(f) f, Function(f) If(File.Exists(f), File.ReadAllText(f), Nothing))
        ' The table out of use, as its definition file says.
        Dim definition As String = Path.Combine(folder, "App_Code", "Data Access Layer", "Customers.xml")
        File.WriteAllText(definition, File.ReadAllText(definition).Replace("</XMLDefinition>", "<InUse>N</InUse></XMLDefinition>"))
        Try
            Assert.Equal("Yes", DesignerFixture.Run(Function(s As IncludeSession) s.IncludeTable("Customers", True), folder)(0))
            Assert.DoesNotContain("<InUse>", File.ReadAllText(definition))
            Assert.Equal({"Yes"}, DesignerFixture.Run(Function(s As IncludeSession) s.IncludeTable("Customers", False), folder))
            ' With them, the next session opens the application again after closing it (the start page's node, selected
            ' before, had stayed the tree's selection out of the tree: "Unable to Open Application").
            Assert.Equal("open, closed, open", DesignerInstall.Run(Function(session As ReopenSession) session.OpenCloseOpen(folder))(0))
        Finally
            For Each f As KeyValuePair(Of String, String) In saved
                If f.Value Is Nothing Then File.Delete(f.Key) Else File.WriteAllText(f.Key, f.Value)
            Next
        End Try
    End Sub

    ' On a copy of the application fixture: New > Blank Page from the toolbar and the context menu's New Control
    ' (ASCX) with the Customers folder selected, New Master Page and New Master Mobile Page with Master Pages selected;
    ' each definition written (the mobile master's from the page style's Mobile Master Pages, as the application's
    ' BlankMobile master is for small screens).
    Public Class NewPagesSession
        Inherits DesignerSession

        Public Function NewPageControlAndMaster(folder As String) As String()
            Dim tree As DesignerTreeView = MainForm.Instance.objTreeView
            tree.SelectedNode = tree.FindNodeByNodePath("Presentation Layer (Pages)\Customers")
            MainForm.Instance.ContextMenuNew.Items.Cast(Of ToolStripItem)().First(Function(i) i.Text = "Blank Page").PerformClick()
            tree.SelectedNode = tree.FindNodeByNodePath("Presentation Layer (Pages)\Customers")
            tree.miNewASCXPage.PerformClick()
            tree.SelectedNode = tree.FindNodeByNodePath("Presentation Layer (Pages)\Master Pages")
            tree.miNewMasterPage.PerformClick()
            tree.SelectedNode = tree.FindNodeByNodePath("Presentation Layer (Pages)\Master Pages")
            tree.miNewMobileMasterPage.PerformClick()
            DesignerWindow.Pump(1)
            Return Directory.GetFiles(folder, "MyPage*", SearchOption.AllDirectories).Select(Function(f) f.Substring(folder.Length + 1)).OrderBy(Function(f) f).
                Concat(ExplorerNodes().Where(Function(n) n.Contains("/MyPage"))).ToArray()
        End Function
    End Class

    <Fact>
    Public Sub NewPageControlAndMasterPageAreWrittenAndShown()
        Dim folder As String = DesignerFixture.CopyApplication(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "designer-app-new", DesignerFixture.AppName))
        Dim made As String() = DesignerFixture.Run(Function(s As NewPagesSession) s.NewPageControlAndMaster(folder), folder)
        Assert.Equal({Path.Combine("Customers", "MyPage.xml"), Path.Combine("Customers", "MyPage1.xml"), Path.Combine("Master Pages", "MyPage2.xml")}, made.Take(3))
        ' The page's kind comes from its definition's Self, which the install's plain page definitions leave empty.
        Assert.Contains(made, Function(n) n.StartsWith("Presentation Layer (Pages)/Customers/MyPage."))
        Assert.Contains("Presentation Layer (Pages)/Customers/MyPage1.ascx", made)
        Assert.Contains("Presentation Layer (Pages)/Master Pages/MyPage2.master", made)
        Assert.Contains(Path.Combine("Master Pages", "MyPageMobile.xml"), made)
        Assert.Contains("<DeviceSize>Small</DeviceSize>", File.ReadAllText(Path.Combine(folder, "Master Pages", "MyPageMobile.xml")))
    End Sub

    ' On a copy of the application fixture: List Pages Using This Master Page on Master Pages > Blank.master, the
    ' master of every page New Application made: the Output pane lists them, one a line (it said there were none).
    Public Class MasterPagesSession
        Inherits DesignerSession

        Public Function ListPagesOfBlank() As String
            Dim tree As DesignerTreeView = MainForm.Instance.objTreeView
            tree.SelectedNode = tree.FindNodeByNodePath("Presentation Layer (Pages)\Master Pages\Blank.master")
            tree.miShowContentPages.PerformClick()
            Return MainForm.Instance.objOutputArea.Text
        End Function
    End Class

    <Fact>
    Public Sub ListPagesUsingThisMasterPageListsThePagesOnIt()
        Dim folder As String = DesignerFixture.CopyApplication(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "designer-app-master", DesignerFixture.AppName))
        Dim listed As String() = DesignerFixture.Run(Function(s As MasterPagesSession) s.ListPagesOfBlank(), folder).Split({vbCrLf}, StringSplitOptions.None)
        Assert.Contains("Customers/Show-Customers-Table.aspx", listed)
        Assert.Contains("Orders/Edit-Orders.aspx", listed)
    End Sub

    ' On a copy of the application fixture, built (Rebuild All on the open application): Delete… on a Business Layer
    ' class (Business Layer > Customers > CustomersRecord.cs) answered No, then Yes; returns the build's message, after
    ' each answer whether the class file is there, then the message boxes shown.
    Public Class DeleteClassSession
        Inherits BuildSession

        Public Function DeleteBusinessLayerClass(file As String) As String()
            Dim log As New List(Of String) From {RebuildAll(Nothing, False)(0)}
            Dim tree As DesignerTreeView = MainForm.Instance.objTreeView
            Dim find As Func(Of TreeNode, TreeNode) = Nothing
            find = Function(n)
                       If n.Text = Path.GetFileName(file) Then Return n
                       n.Expand()
                       Return n.Nodes.Cast(Of TreeNode)().Select(find).FirstOrDefault(Function(f) f IsNot Nothing)
                   End Function
            For Each result As DialogResult In {DialogResult.No, DialogResult.Yes}
                tree.SelectedNode = find(tree.FindNodeByNodePath("Business Layer\Customers"))
                Answer("Are you sure you want to delete", result)
                tree.miDelete.PerformClick()
                DesignerWindow.Pump(1)
                log.Add(result.ToString() & " " & IO.File.Exists(file))
            Next
            Return log.Concat(Messages).ToArray()
        End Function
    End Class

    ' The Business Layer's class nodes were made as code-behind nodes, so Delete… sent them to DeletePage, which looks
    ' for the page of a code-behind (NullReferenceException before any question); as a Data Access Layer class, it asks.
    <Fact>
    Public Sub DeleteOfABusinessLayerClassAsksAndDeletes()
        Dim folder As String = DesignerFixture.CopyApplication(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "designer-app-delete-class", DesignerFixture.AppName))
        Dim file As String = Path.Combine(folder, "App_Code", "Business Layer", "CustomersRecord.cs")
        Dim log As String() = DesignerFixture.Run(Function(s As DeleteClassSession) s.DeleteBusinessLayerClass(file), folder)
        Dim shown As String = String.Join(Environment.NewLine, log)
        Assert.True(log.Take(3).SequenceEqual({"Finished.", "No True", "Yes False"}), shown)
        Assert.True(log.Skip(3).Count(Function(m) m.EndsWith("Are you sure you want to delete CustomersRecord.cs?")) = 2, shown)
    End Sub

End Class
