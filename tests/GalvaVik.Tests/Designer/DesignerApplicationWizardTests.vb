Imports System.Xml
Imports GalvaVik.DesignerUI.Main
Imports MySql.Data.MySqlClient

' The Application Wizard and the Database menu on an open application (a copy of the fixture's), from the
' main window's menus.
<Collection("WinForms")>
Public Class DesignerApplicationWizardTests

    ''' <summary>A copy of the fixture's application (or of the one in source).</summary>
    Private Shared Function Copy(name As String, Optional source As String = Nothing) As String
        If source Is Nothing Then source = DesignerFixture.ApplicationFolder()
        Return DesignerFixture.CopyApplication(Path.Combine(Path.GetDirectoryName(Path.GetDirectoryName(source)), name, DesignerFixture.AppName), source)
    End Function

    ''' <summary>What the application step shows of the application: RestfulEnabled and the virtual directory.</summary>
    Private Shared Function ApplicationStepValues(folder As String) As String
        Dim info As New XmlDocument()
        info.Load(Path.Combine(folder, "AppInfo.xml"))
        Return ToolsDialogsTests.AppSetting(folder, "RestfulEnabled") & " " & info.SelectSingleNode("/*/option[@name='VirtualDirectory']/value").InnerText
    End Function

    <Fact>
    Public Sub ApplicationWizardEditsTheOpenApplicationAndFinishKeepsIt()
        Dim folder As String = Copy("designer-edit", DesignerFixture.WebApiApplicationFolder())
        Dim result As String() = DesignerInstall.Run(Function(session As ApplicationWizardSession) session.EditAndFinish(folder))
        Dim report As String = String.Join(Environment.NewLine, result)
        Assert.True(result(0) = "open, EditAppliction, closed, open", report)
        Assert.Contains(result, Function(node) node.StartsWith("Presentation Layer (Pages)/Orders/Show-Orders-Table."))
        Assert.Contains("Database=" & New MySqlConnectionStringBuilder(DesignerFixture.Database()).Database, File.ReadAllText(Path.Combine(folder, "Web.config")))
        Assert.All(result.Where(Function(line) line.Contains(": ")), Sub(box) Assert.StartsWith("Trial Edition build limit reached", box))
        Assert.Equal("True", ToolsDialogsTests.AppSetting(folder, "RestfulEnabled"))
        Assert.Contains("direction: rtl;", File.ReadAllText(Path.Combine(folder, "App_Themes", "Riesling", "BaseStyles.css")))
    End Sub

    ' On an application New Application made with the RESTful API, the wizard in edit mode adding a table, with a
    ' table the application has (Products) checked too, finishes with no error (the pages of Products are made again in
    ' its folder under their names) and writes the menu anew on the item controls the application has (the menu's
    ' definition says it is horizontal, as the page style's is), and Rebuild All in the same session (the application not
    ' opened again) builds it, with a RESTful controller for each table (OrderNotes has no key), the new table's
    ' definition under its own file name; both tables' pages list their rows. Built before the wizard, with a line typed
    ' into the menu's Section 1, the build merges the menu's controls file: the line kept, the new items' classes added to
    ' Section 1.
    <Fact>
    Public Sub ApplicationWizardAddingATableKeepsTheMenuItemControls()
        Dim folder As String = Copy("designer-edit-table", DesignerFixture.WebApiApplicationFolder())
        BaseClassesDatabaseTests.ExecuteOn(DesignerFixture.Database(), "INSERT INTO OrderNotes (OrderID, Note) VALUES (1, 'Wizard note')")
        Dim result, built As String()
        Try
            DesignerInstall.Run(Function(session As BuildSession) session.RebuildAll(folder, False))
            Dim controls As String = Path.Combine(folder, "App_Code", "Menu Panels", "Menu.Controls.cs")
            File.WriteAllText(controls, File.ReadAllText(controls).Replace(": BaseCustomersMenuItem" & vbLf & "    {", ": BaseCustomersMenuItem" & vbLf & "    {" & vbLf & "        // Typed before."))
            Dim both As String()() = DesignerInstall.Run(Function(session As ApplicationWizardSession) session.AddTableAndRebuildAll(folder, DesignerFixture.Database(), {"Products", "OrderNotes"}, "Products/Show-Products-Table.aspx", "OrderNotes/Show-OrderNotes-Table.aspx"))
            result = both(0)
            built = both(1)
        Finally
            BaseClassesDatabaseTests.ExecuteOn(DesignerFixture.Database(), "DELETE FROM OrderNotes WHERE Note = 'Wizard note'")
        End Try
        Dim report As String = String.Join(Environment.NewLine, result.Concat(built))
        Assert.True(result.Any(Function(node) node.StartsWith("Presentation Layer (Pages)/OrderNotes/Show-OrderNotes-Table.")), report)
        ' The only boxes: the edition's table and build limits (the table limit among Finish's errors), which the test begins past.
        Assert.All(result.Where(Function(line) line.Contains(": ")), Sub(box) Assert.Contains("This edition of GalvaVik Designer is limited to 0", box))
        Assert.True(built(0) = "Finished." AndAlso built(built.Length - 2).Contains("<td>Pen</td>") AndAlso built(built.Length - 1).Contains("<td>Wizard note</td>"), report)
        ' The wizard's table page pages its rows with the pager it binds (the one note: 1 item).
        Assert.True(built(built.Length - 1).Contains("Pagination_TotalItems"">1<"), report)
        Assert.True(File.Exists(Path.Combine(folder, "App_Code", "Controllers", "BaseOrderNotesController.cs")), String.Join(Environment.NewLine, built))
        Assert.False(File.Exists(Path.Combine(folder, "App_Code", "Data Access Layer", "OrderNotes1.xml")), report)
        Dim merged As String = File.ReadAllText(Path.Combine(folder, "App_Code", "Menu Panels", "Menu.Controls.cs"))
        Assert.True(merged.Contains("// Typed before.") AndAlso merged.Contains("class OrderNotesMenuItem : BaseOrderNotesMenuItem"), merged)
        Dim menu As New XmlDocument()
        menu.Load(Path.Combine(folder, "Menu Panels", "Menu.xml"))
        Dim items As String() = menu.SelectNodes("//*[local-name()='Layout']").Cast(Of XmlNode)().Select(Function(layout) layout.InnerText).ToArray()
        ' The items the application had and OrderNotes' (Products, checked again, gets a second item: the wizard's page
        ' manager knows no pages of the application, so ShouldAddMenuToTable finds none for it).
        Assert.True(items.Length >= 8, String.Join(" ", items))
        Assert.All(items, Sub(item) Assert.True(File.Exists(Path.Combine(folder, "Menu Panels", item.Replace("\", "/"))), item))
    End Sub

    ' The application step's "Create pages in" places the pages of the table the wizard adds in the folder chosen
    ' (Shared, not the table's own folder): written and served from there, its rows listed. Customers, made before in
    ' its own folder, keeps its New and its rows' Show links to its pages there (they went to Shared), each followed.
    <Fact>
    Public Sub ApplicationWizardCreatesThePagesInTheFolderChosen()
        Dim folder As String = Copy("designer-pages-in")
        BaseClassesDatabaseTests.ExecuteOn(DesignerFixture.Database(), "INSERT INTO OrderNotes (OrderID, Note) VALUES (2, 'Folder note')")
        Dim both As String()()
        Try
            both = DesignerInstall.Run(Function(session As ApplicationWizardSession)
                                           session.PagesIn = "Shared"
                                           Dim built As String()() = session.AddTableAndRebuildAll(folder, DesignerFixture.Database(), {"OrderNotes"}, "Customers/Show-Customers-Table.aspx", "Shared/Show-OrderNotes-Table.aspx")
                                           Dim links As String() = {"New", "Show"}.Select(Function(link) Net.WebUtility.HtmlDecode(Text.RegularExpressions.Regex.Match(built(1)(built(1).Length - 2), "<a href=""/([^""]*)"">" & link & "</a>").Groups(1).Value)).ToArray()
                                           Return {built(0), built(1), links.Concat(session.Serve(links)).ToArray()}
                                       End Function)
        Finally
            BaseClassesDatabaseTests.ExecuteOn(DesignerFixture.Database(), "DELETE FROM OrderNotes WHERE Note = 'Folder note'")
        End Try
        Dim report As String = String.Join(Environment.NewLine, both(0).Concat(both(1)).Concat(both(2)))
        ' The list Shared is picked from offers no folder the build skips or ASP.NET serves no page from.
        Dim offered As String() = both(0).First(Function(line) line.StartsWith("pages in ")).Substring(9).Split("|"c)
        Assert.True(offered.Contains("Shared") AndAlso Not offered.Any(Function(f) {"images", "app_code", "bin"}.Contains(f.ToLowerInvariant())), report)
        Assert.True(both(1)(0) = "Finished." AndAlso both(1).Last().Contains("<td>Folder note</td>") AndAlso Not Directory.Exists(Path.Combine(folder, "OrderNotes")), report)
        Assert.True(both(2)(0) = "Customers/Add-Customers.aspx" AndAlso both(2)(1).StartsWith("Customers/Show-Customers.aspx?Customers=") AndAlso both(2)(2).Contains("value=""Save""") AndAlso both(2)(3).Contains("<tr><td>Name</td><td>"), report)
    End Sub

    <Fact>
    Public Sub NewPageAddsThePagesOfATable()
        ' On an application New Application made with the RESTful API, whose application step New Page never
        ' shows; Orders, which has its pages, checked too: made again under their names, with no error.
        Dim folder As String = Copy("designer-page", DesignerFixture.WebApiApplicationFolder())
        Assert.Equal("True " & DesignerFixture.AppName, ApplicationStepValues(folder))
        Dim result As String() = DesignerInstall.Run(Function(session As ApplicationWizardSession) session.AddTablePages(folder, DesignerFixture.Database()))
        Dim report As String = String.Join(Environment.NewLine, result)
        Assert.True(File.Exists(Path.Combine(folder, "App_Code", "Data Access Layer", "OrderNotes.xml")), report)
        Assert.True(result.Any(Function(node) node.StartsWith("Presentation Layer (Pages)/OrderNotes/Show-OrderNotes-Table.")), report)
        ' The only boxes: the edition's table and build limits, which the test begins past.
        Assert.All(result.Where(Function(line) line.Contains(": ")), Sub(box) Assert.Contains("This edition of GalvaVik Designer is limited to 0", box))
        Assert.Contains(result, Function(node) node.StartsWith("Presentation Layer (Pages)/Orders/Show-Orders-Table."))
        ' The table page made binds a pager to its panel.
        Assert.Contains("<Type>Pagination</Type>", File.ReadAllText(Path.Combine(folder, "OrderNotes", "Show-OrderNotes-Table.xml")))
        ' The application step, never shown, leaves the application's own values.
        Assert.Equal("True " & DesignerFixture.AppName, ApplicationStepValues(folder))
    End Sub

    <Fact>
    Public Sub NewDatabaseConnectionAndVirtualForeignKey()
        Dim folder As String = Copy("designer-connection", DesignerFixture.WebApiApplicationFolder())
        Dim builder As New MySqlConnectionStringBuilder(DesignerFixture.Database())
        Dim second As String = builder.Database & "2"
        builder.Database = ""
        BaseClassesDatabaseTests.ExecuteOn(builder.ConnectionString, "DROP DATABASE IF EXISTS `" & second & "`", "CREATE DATABASE `" & second & "`",
            "CREATE TABLE `" & second & "`.Notes (NoteID int NOT NULL AUTO_INCREMENT PRIMARY KEY, Note varchar(200))")
        Dim result As String() = DesignerInstall.Run(Function(session As ApplicationWizardSession) session.AddConnectionAndKey(folder, DesignerFixture.Database(), second))
        Dim report As String = String.Join(Environment.NewLine, result)
        Assert.True(File.ReadAllText(Path.Combine(folder, "Web.config")).Contains("Data Source=localhost;Port=" & builder.Port & ";Database=" & second & ";"), report)
        Dim orders As String = File.ReadAllText(Path.Combine(folder, "App_Code", "Data Access Layer", "Orders.xml"))
        Assert.True(orders.Contains("<columnFKName>VFK_Orders_Quantity_1</columnFKName>"), report)
        Assert.Contains("<foreignKeyType>Implicit</foreignKeyType>", orders)
        Assert.Equal("True " & DesignerFixture.AppName, ApplicationStepValues(folder))
        ' The only boxes: the virtual foreign key's refusal of OK with no table chosen (the dialog stays open and takes
        ' the key after it), and the edition's table and build limits, which the test begins past.
        Assert.True(result.Count(Function(line) line.StartsWith("Invalid Table Name: ")) = 1, report)
        Assert.All(result.Where(Function(line) line.Contains(": ") AndAlso Not line.StartsWith("Invalid Table Name: ")), Sub(box) Assert.Contains("This edition of GalvaVik Designer is limited to 0", box))
    End Sub

    ' Database > New Virtual Foreign Key's dialog previews the keys pressed in it: an arrow, Delete or Home key pressed in
    ' one of its lists is left to the list.
    <Fact>
    Public Sub VirtualForeignKeyDialogLeavesEditingKeysToItsLists()
        Using dlg As New GalvaVik.DesignerUI.Dialogs.VirtualForeignKeyDialog(New GalvaVik.Designer.SchemaManagement.SchemaManager(), New BaseClasses.Configuration.DatabaseConnection() {}, New Collections.Hashtable())
            Dim keys As New List(Of String)
            For Each key As System.Windows.Forms.Keys In {System.Windows.Forms.Keys.Down, System.Windows.Forms.Keys.Delete, System.Windows.Forms.Keys.Home}
                Dim pressed As New System.Windows.Forms.KeyEventArgs(key)
                GetType(System.Windows.Forms.Control).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(dlg, {pressed})
                If pressed.Handled Then keys.Add(key.ToString())
            Next
            Assert.Empty(keys)
        End Using
    End Sub

    ' The menu's builder on the application's menu, as the wizard and the menu editor make it: Insert with no item
    ' selected adds a blank item.
    <Fact>
    Public Sub MenuInsertWithNoSelectionAddsAnItem()
        Dim folder As String = Copy("designer-menu-insert")
        Dim counts As String() = DesignerInstall.Run(Function(session As ApplicationWizardSession) session.MenuInsertWithNoSelection(folder))
        Assert.Equal((CInt(counts(0)) + 1).ToString(), counts(1))
    End Sub

    ' The menu's builder on an application opened by its folder with a trailing separator: the menu layout's place in
    ' the application (the folder a new bindings file is made for) keeps its first letter.
    <Fact>
    Public Sub MenuBuilderOnAFolderWithATrailingSeparatorKeepsTheSubDirectory()
        Dim folder As String = Copy("designer-menu-separator")
        Dim names As String() = DesignerInstall.Run(Function(session As ApplicationWizardSession) session.MenuDirectoryName(folder & Path.DirectorySeparatorChar))
        Assert.Equal(Path.Combine("Menu Panels", "Menu.xml"), names(0))
    End Sub

    ' The menu's builder for a menu layout not made yet, on an application whose default menu is an html layout (as
    ' the menus were before .xml layouts): the builder takes that layout and its template.
    <Fact>
    Public Sub MenuBuilderForANewLayoutTakesTheDefaultHtmlMenu()
        Dim folder As String = Copy("designer-menu-html")
        Dim menu As String = Path.Combine(folder, "Menu Panels", "Menu.html")
        File.Copy(Path.Combine(DesignerInstall.Root(), "Design Themes", "Common", "Menu Panels", "Horizontal Menu.html"), menu)
        Dim info As New XmlDocument()
        info.Load(Path.Combine(folder, "AppInfo.xml"))
        info.SelectSingleNode("/*/option[@name='DefaultMenuLocation']/value").InnerText = "Menu Panels\Menu.html"
        info.Save(Path.Combine(folder, "AppInfo.xml"))
        Dim paths As String() = DesignerInstall.Run(Function(session As ApplicationWizardSession) session.MenuBuilderPaths(folder, Path.Combine(folder, "Menu Panels", "New Menu.xml")))
        Assert.Equal({menu, menu}, paths)
    End Sub

End Class

''' <summary>The Application Wizard driven on the open application.</summary>
Public Class ApplicationWizardSession
    Inherits BuildSession

    ''' <summary>
    ''' Starts the main window and opens the folder. Finish of the tables step checks once per opened application
    ''' that an unlicensed designer works on the sample databases (TableSelectionThread,
    ''' LicenseFeatures.IsFreeUsingSampleDB): the session begins past that check, as the designer is once it made it.
    ''' </summary>
    Private Sub OpenPastSampleCheck(folder As String)
        Start()
        Log("open " & OpenApplication(folder))
        GalvaVik.Designer.SharedUtils.MustVerifyFUSD = False
    End Sub

    ''' <summary>Waits until the wizard's Finish has done its work.</summary>
    Private Sub WaitForFinish()
        WaitFor(Function() Not MainForm.Instance.AppWizDialog.AppWiz.IsFinishRunning, 60)
        DesignerWindow.Pump(3)
    End Sub

    ''' <summary>Tools > Application Wizard, Next through its steps (right-to-left text), Finish: the
    ''' steps seen, whether the application stays open.</summary>
    Public Function EditAndFinish(folder As String) As String()
        Start()
        Dim steps As New List(Of String) From {If(OpenApplication(folder), "open", "not open")}
        DriveWizard(Sub() MainForm.Instance.miTools_ApplicationWizard.PerformClick(),
            Function(wizard, name, visit)
                If visit = 1 Then Log("step " & name)
                If Not steps.Contains(wizard.Mode.ToString()) Then steps.Add(wizard.Mode.ToString())
                If name <> "Step7" Then Return "next"
                ChooseLanguage(wizard)
                wizard.Step7.rbRightToLeft.Checked = True
                Return "finish"
            End Function)
        steps.Add(If(MainForm.Instance.AppWizDialog Is Nothing OrElse Not MainForm.Instance.AppWizDialog.Visible, "closed", "not closed"))
        WaitForFinish()
        steps.Add(If(WaitFor(Function() GalvaVik.Designer.ApplicationFunctions.GetApplicationName() = Path.GetFileName(folder), 30), "open", "not open"))
        DesignerWindow.Pump(3)
        Return {String.Join(", ", steps)}.Concat(_log).Concat(Messages).Concat(ExplorerNodes()).ToArray()
    End Function

    ''' <summary>Tools > Application Wizard, Next through the steps as they show the application, Finish.</summary>
    Public Function NextAndFinish(folder As String) As String()
        FinishWizard(folder, Nothing, Nothing)
        Return _log.Concat(Messages).ToArray()
    End Function

    ''' <summary>Tools > Application Wizard: the tables of the database (if any) checked on the tables step, the RESTful API
    ''' (where restful is given) turned on by the type step's node or off by the application step's box, Next through the
    ''' steps, Finish.</summary>
    Public Function AddTableAndFinish(folder As String, database As String, tables As String(), Optional restful As Boolean? = Nothing) As String()
        FinishWizard(folder, database, tables, restful)
        GalvaVik.DesignerUI.FileMenuHandler.CloseApplication(False)
        Log("reopen " & OpenApplication(folder))
        Return _log.Concat(Messages).Concat(ExplorerNodes()).ToArray()
    End Function

    ''' <summary>AddTableAndFinish's wizard, then Rebuild All in the same session (the application not closed and opened
    ''' again): the log, the message boxes and Application Explorer's nodes after the build, then what RebuildAll gives.</summary>
    Public Function AddTableAndRebuildAll(folder As String, database As String, tables As String(), ParamArray pages As String()) As String()()
        FinishWizard(folder, database, tables)
        Dim built As String() = RebuildAll(Nothing, False, pages)
        Return {_log.Concat(Messages).Concat(ExplorerNodes()).ToArray(), built}
    End Function

    ''' <summary>The folder FinishWizard chooses in the application step's "Create pages in", if any.</summary>
    Public Property PagesIn As String

    ''' <summary>The table whose page kind Edit Table FinishWizard checks on the tables step, if any.</summary>
    Private _editTable As String

    ''' <summary>FinishWizard with the table checked and its page kind Edit Table checked too, then RebuildAllAndPage on the
    ''' application open.</summary>
    Public Function EditTableAndPage(folder As String, database As String, table As String, page As String, ParamArray steps As String()) As String()
        _editTable = table
        FinishWizard(folder, database, {table})
        Dim built As String() = RebuildAllAndPage(Nothing, page, steps)
        Return _log.Concat(built).ToArray()
    End Function

    ''' <summary>Tools > Application Wizard: the tables of the database (if any) checked on the tables step, the RESTful API
    ''' (where restful is given) turned on or off as AddTableAndFinish does, the application step's box noted (enabled,
    ''' checked), Next through the steps, Finish, and its work waited for.</summary>
    Private Sub FinishWizard(folder As String, database As String, tables As String(), Optional restful As Boolean? = Nothing)
        OpenPastSampleCheck(folder)
        DriveWizard(Sub() MainForm.Instance.miTools_ApplicationWizard.PerformClick(),
            Function(wizard, name, visit)
                If name = "Step3" AndAlso visit = 1 Then
                    If tables IsNot Nothing Then CheckTables(wizard, New MySqlConnectionStringBuilder(database).Database, tables)
                    If _editTable IsNot Nothing Then
                        ' The table's node selected, then the page kind's node checked, as a user clicks them.
                        Dim selection As GalvaVik.DesignerUI.DatabaseTableSelectionAW = wizard.Step3.userDatabaseTableSelection
                        selection.trvAvailableTables.SelectedNode = SecurityAndQueryTests.SecuritySession.Flat(selection.trvAvailableTables).First(Function(n) n.Checked AndAlso n.Nodes.Count = 0 AndAlso (n.Text = _editTable OrElse n.Text.StartsWith(_editTable & " (")))
                        SecurityAndQueryTests.SecuritySession.Flat(selection.trPanelTypes).First(Function(n) n.Text = "Edit Table").Checked = True
                    End If
                ElseIf name = "Step3" Then
                    PastTableLimit(wizard)
                    Return Nothing
                ElseIf name = "Step5" AndAlso visit = 1 AndAlso restful.GetValueOrDefault() Then
                    wizard.Step5.Restapi.Checked = True
                ElseIf name = "Step6" AndAlso visit = 1 AndAlso restful.HasValue Then
                    Log("RESTful box " & wizard.Step6.cbxRESTful.Enabled & " " & wizard.Step6.cbxRESTful.Checked)
                    If Not restful.Value AndAlso wizard.Step6.cbxRESTful.Enabled Then wizard.Step6.cbxRESTful.Checked = False
                ElseIf name = "Step6" AndAlso visit = 1 AndAlso PagesIn IsNot Nothing Then
                    Log("pages in " & String.Join("|", wizard.Step6.cmbCreatePagesIn.Items.Cast(Of String)()))
                    wizard.Step6.cmbCreatePagesIn.SelectedItem = PagesIn
                ElseIf name = "Step7" Then
                    ChooseLanguage(wizard)
                    Return "finish"
                End If
                Return "next"
            End Function)
        WaitForFinish()
    End Sub

    ''' <summary>File > New > Page > Page from Template...: Orders and OrderNotes of the database checked on the tables step,
    ''' Finish.</summary>
    Public Function AddTablePages(folder As String, database As String) As String()
        OpenPastSampleCheck(folder)
        Dim db As String = New MySqlConnectionStringBuilder(database).Database
        DriveWizard(Sub() MainForm.Instance.objTreeView.miNewASPXPage.PerformClick(),
            Function(wizard, name, visit)
                Log("step " & name & " " & visit)
                If name <> "Step3" Then Return "finish"
                If visit > 1 Then
                    PastTableLimit(wizard)
                    Return Nothing
                End If
                CheckTables(wizard, db, "Orders", "OrderNotes")
                Return "next"
            End Function)
        WaitForFinish()
        ' The edition refuses the build after Finish, which would refresh Application Explorer: opened again, the
        ' application shows what Finish wrote.
        GalvaVik.DesignerUI.FileMenuHandler.CloseApplication(False)
        Log("reopen " & OpenApplication(folder))
        Return _log.Concat(Messages).Concat(ExplorerNodes()).ToArray()
    End Function

    ''' <summary>
    ''' File > New > Database Server Connection: a MySQL server added under another name (localhost), verified on
    ''' Next, the table Notes of its second database checked, Finish; then Database > New Virtual Foreign Key: OK with
    ''' nothing chosen, then from Orders.Quantity to Products.
    ''' </summary>
    Public Function AddConnectionAndKey(folder As String, database As String, second As String) As String()
        OpenPastSampleCheck(folder)
        Dim db As New MySqlConnectionStringBuilder(database)
        DriveWizard(Sub() MainForm.Instance.miFile_New_DatabaseConnection.PerformClick(),
            Function(wizard, name, visit)
                Log("step " & name & " " & visit)
                If name = "Step2" AndAlso visit = 1 Then
                    ' Add..., then OK in the Add Server dialog: past its edition check (multiple databases), what OK does.
                    Dim servers As GalvaVik.DesignerUI.DatabaseServerSelection = wizard.Step2.userDatabaseServerSelection1
                    servers.AddNewServer(BaseClasses.Configuration.DatabaseConnection.ServerType.MySQL)
                    Dim info As GalvaVik.DesignerUI.ConnectionInfoMySQL = CType(servers.ConnectionInfoControl, GalvaVik.DesignerUI.ConnectionInfoMySQL)
                    info.tbxServer.Text = "localhost"
                    info.tbxPort.Text = db.Port.ToString()
                    info.tbxUserName.Text = db.UserID
                    info.txtPassword.Text = db.Password
                    Return "next"
                ElseIf name = "Step3" AndAlso visit = 1 Then
                    CheckTables(wizard, "localhost:" & db.Port & "\" & second, "Notes")
                    Return "next"
                ElseIf name = "Step3" Then
                    PastTableLimit(wizard)
                    Return Nothing
                End If
                Return If(visit > 1, Nothing, "finish")
            End Function)
        WaitForFinish()
        Dim refused As Boolean = False
        Drive(Sub() MainForm.Instance.miDatabase_New_VirtualForeignKey.PerformClick(),
            Function() System.Windows.Forms.Application.OpenForms.OfType(Of GalvaVik.DesignerUI.Dialogs.VirtualForeignKeyDialog)().FirstOrDefault(),
            Sub(dlg)
                If Not refused Then
                    refused = True
                    dlg.btnOk.PerformClick()
                    Return
                End If
                Dim pick = Function(list As System.Windows.Forms.ComboBox, text As String) As Boolean
                               For i As Integer = 0 To list.Items.Count - 1
                                   If list.Items(i).ToString() = text Then
                                       If list.SelectedIndex <> i Then list.SelectedIndex = i
                                       Return True
                                   End If
                               Next
                               Return False
                           End Function
                If pick(dlg.DBFTGroup.tblDBGroup.cmbServers, db.Server & ":" & db.Port) AndAlso pick(dlg.DBFTGroup.tblDBGroup.cmbDatabase, db.Database) AndAlso
                   pick(dlg.DBFTGroup.tblDBGroup.cmbTable, "Orders") AndAlso
                   pick(dlg.DBFTGroup.cmbField, "Quantity") AndAlso pick(dlg.cmbTableName, "Products") AndAlso dlg.cmbFieldName.SelectedItem IsNot Nothing Then
                    dlg.btnOk.PerformClick()
                End If
            End Sub,
            Sub(dlg) dlg.Close(), 30)
        DesignerWindow.Pump(3)
        Return _log.Where(Function(line) Not line.Contains(" node ")).Concat(Messages).ToArray()
    End Function

    ''' <summary>The menu's builder on the open application's menu layout (as MenuInfo makes it): the count of its items,
    ''' then the count after Insert with no item selected (index -1).</summary>
    Public Function MenuInsertWithNoSelection(folder As String) As String()
        Start()
        OpenApplication(folder)
        Dim large As GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum = GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large
        Dim builder As New GalvaVik.Designer.PredefinedMenuBuilder(GalvaVik.Designer.AppWizardUtils.GetCurrentMenuLayoutFullPath(large, Nothing), "", "", large)
        Dim before As Integer = builder.MenuPropertiesList.Count
        builder.Update(GalvaVik.Designer.PredefinedMenuBuilder.Actions.Insert, -1)
        Return {before.ToString(), builder.MenuPropertiesList.Count.ToString()}
    End Function

    ''' <summary>The menu's builder on the application opened by the folder given: the place of its menu layout
    ''' ("Menu Panels/Menu.xml") in the application.</summary>
    Public Function MenuDirectoryName(folder As String) As String()
        Start()
        OpenApplication(folder)
        Dim large As GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum = GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large
        Dim builder As New GalvaVik.Designer.PredefinedMenuBuilder(GalvaVik.Designer.AppWizardUtils.GetCurrentMenuLayoutFullPath(large, Nothing), "", "", large)
        Return {builder.ExtractDirectoryName(Path.Combine(folder, "Menu Panels", "Menu.xml"))}
    End Function

    ''' <summary>The menu's builder for the layout given: the layout it works on and its template's file.</summary>
    Public Function MenuBuilderPaths(folder As String, layout As String) As String()
        Start()
        OpenApplication(folder)
        Dim large As GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum = GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large
        Dim builder As New GalvaVik.Designer.PredefinedMenuBuilder(layout, "", "", large)
        ' The default menu location is joined to the folder with a Windows separator (as it is stored).
        Return {builder.MenuDestinationFullPathName.Replace("\"c, "/"c), builder.MenuTemplate.FilePath.Replace("\"c, "/"c)}
    End Function

End Class
