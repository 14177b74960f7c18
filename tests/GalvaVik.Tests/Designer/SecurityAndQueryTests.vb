Imports System.IO
Imports System.Windows.Forms
Imports GalvaVik.DesignerUI
Imports GalvaVik.DesignerUI.Main

' Application security, the Security Wizard and the query dialogs on a copy of the fixture's application
' (ToolsDialogsTests.OnCopy), each through its menu item or handler; the results are read in the application's files
' and in the dialogs the job shows.
<Collection("WinForms")>
Public Class SecurityAndQueryTests

    Public Class SecuritySession
        Inherits ToolsDialogsTests.ToolsSession

        ' Tools > Security Wizard: Next from the introduction, role-based security chosen on the type step; returns
        ' whether Next is enabled then, the step Next leads to, the AuthenticationType the web.config holds on it and the
        ' tables the users step offers; there the users table is chosen with its user id, name and password fields, on
        ' the roles step the roles table with its user id and role fields (Customers, CustomerID, Name, City, Orders,
        ' CustomerID, ProductID when none are given), and the pages step (returned, with the number of pages its grid
        ' lists) is finished, after a role (its name, choices(7)) is given there to the pages whose definitions' names
        ' follow it (GiveRole). A step shown again (refused) closes the dialog.
        Public Function RoleBasedSecurity(folder As String, ParamArray choices As String()) As String()
            If choices.Length = 0 Then choices = {"Customers", "CustomerID", "Name", "City", "Orders", "CustomerID", "ProductID"}
            Dim seen As New List(Of String)
            Dim shown As New List(Of String)
            Drive(Of SecurityWizardTypeDialog)(AddressOf MainForm.Instance.miTools_RoleBasedSecurity.PerformClick,
                Function() Application.OpenForms.OfType(Of SecurityWizardTypeDialog)().FirstOrDefault(),
                Sub(d)
                    Dim wizard As SecurityWizard = d.CurrentWizard
                    If wizard Is Nothing Then
                        ' What a window manager gives the dialog shown: its activation (the wizard is made then).
                        Activate(d)
                        Return
                    End If
                    If shown.Contains(wizard.CurrentStep.Name) Then d.Close() : Return
                    shown.Add(wizard.CurrentStep.Name)
                    Select Case wizard.CurrentStep.Name
                        Case "Intro"
                            CType(wizard.WizardNextButton, Button).PerformClick()
                        Case "Step0"
                            wizard.rbtnRBS.Checked = True
                            seen.Add(wizard.WizardNextButton.Enabled.ToString())
                            CType(wizard.WizardNextButton, Button).PerformClick()
                        Case "Step1"
                            seen.Add(wizard.CurrentStep.Name)
                            seen.Add(ToolsDialogsTests.AppSetting(folder, "AuthenticationType"))
                            Dim users As UserTableStep = CType(wizard.CurrentStep, UserTableStep)
                            seen.Add(String.Join(",", users.tblDBGroup.cmbTable.Items.Cast(Of Object)().Select(Function(i) i.ToString())))
                            Choose(users.tblDBGroup.cmbTable, choices(0))
                            users.cmbUserIDField.Text = choices(1)
                            users.cmbUserNameField.Text = choices(2)
                            users.cmbPasswordField.Text = choices(3)
                            CType(wizard.WizardNextButton, Button).PerformClick()
                        Case "Step2"
                            Dim roles As RolesTableStep = CType(wizard.CurrentStep, RolesTableStep)
                            Choose(roles.tblDBGroup.cmbTable, choices(4))
                            roles.cmbUserIDField.Text = choices(5)
                            roles.cmbRoleIDField.Text = choices(6)
                            CType(wizard.WizardNextButton, Button).PerformClick()
                        Case Else
                            seen.Add(wizard.CurrentStep.Name)
                            seen.Add(CType(CType(wizard.CurrentStep, PagesSecurityStep).dgPages.DataSource, Data.DataView).Count & " pages")
                            If choices.Length > 7 Then GiveRole(CType(wizard.CurrentStep, PagesSecurityStep), choices(7), choices.Skip(8).ToArray())
                            CType(wizard.Controls.Find("finish", True)(0), Button).PerformClick()
                    End Select
                End Sub,
                Sub(d) d.Close(), 60)
            Return seen.ToArray()
        End Function

        ' On the pages step: every page ticked (Select all pages), then those but the pages given (their definitions'
        ' names) unticked, the role (its name) ticked in the roles list and Set pressed.
        Private Shared Sub GiveRole(pages As PagesSecurityStep, role As String, names As String())
            pages.chkSelectAll.Checked = True
            For row As Integer = 0 To CType(pages.dgPages.DataSource, Data.DataView).Count - 1
                If Not names.Any(Function(n) CStr(pages.dgPages(row, 7)).EndsWith(n, StringComparison.OrdinalIgnoreCase)) Then pages.dgPages(row, 0) = False
            Next
            Dim roles As TreeView = CType(pages.SecuritySettings1, SecuritySettings).mstvRoles
            roles.Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = role).Checked = True
            pages.btnSet.PerformClick()
        End Sub

        ' Tools > Configure Start Page (activated as a window manager would): whether its sign-in list is enabled, and the
        ' pages its sign-in and sign-out lists offer; then closed.
        Public Function SignInPagesOffered() As String()
            Dim offered As String() = Nothing
            ModalDialogs.Drive(Of ConfigureStartPageDialog)(AddressOf MainForm.Instance.miTools_ConfigureStartPage.PerformClick,
                Sub(d)
                    Activate(d)
                    offered = {d.cmbSignInPage.Enabled.ToString()}.Concat({d.cmbSignInPage, d.cmbSignOutPage}.Select(Function(c) String.Join(",", c.Items.Cast(Of Object)().Select(Function(i) c.GetItemText(i))))).ToArray()
                    d.Close()
                End Sub,
                Sub(d) d.Close())
            Return offered
        End Function

        ' Build > Rebuild All, begun past its build limit (BuildApplicationTests): the build's progress message and errors.
        Public Function RebuildAll() As String()
            Dim dialog As GalvaVik.Designer.BuildStatusDialog = Build(New GalvaVik.Designer.BuildStatusDialog(False, True, False, False, Nothing, GalvaVik.Designer.DesignerSettings.Current.UsePreCompilation, Nothing, False))
            Return {dialog.lblProgressMessage.Text}.Concat(dialog._errors.Cast(Of String)()).ToArray()
        End Function

        ' Rebuild All, then what the web server answers for each page given (after the build's progress message and errors).
        Public Overloads Function RebuildAllAndServe(ParamArray pages As String()) As String()
            Dim built As String() = RebuildAll()
            Dim answers As String() = Nothing
            OnWebServer(Sub() answers = pages.Select(Function(page) BuildSession.Served("http://localhost:" & MainForm.Instance.PortNumber & "/" & page)).ToArray())
            Return built.Concat(answers).ToArray()
        End Function

        ' Rebuild All, then on the web server for each round ("table page|row text|value..."): the links of the table
        ' page's row that holds the row text (its Show link, then its Edit link), the page the first opens, and the page
        ' the second opens read and saved with the values (BuildSession.Save); a round "encrypt" turns Configure
        ' Application's URL parameter encryption on for the rounds after it (off again at the end).
        Public Function FollowRecordLinks(ParamArray rounds As String()) As String()
            Dim seen As New List(Of String)(RebuildAll())
            For Each round As String In rounds
                If round = "encrypt" Then
                    ConfigureApplication("EncryptURL", "true")
                    Continue For
                End If
                Dim parts As String() = round.Split("|"c)
                OnWebServer(
                    Sub()
                        Dim address As New Uri("http://localhost:" & MainForm.Instance.PortNumber & "/" & parts(0))
                        Dim table As String = BuildSession.Served(address.AbsoluteUri)
                        Dim row As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Matches(table, "<tr>.*?</tr>").Cast(Of Text.RegularExpressions.Match)().FirstOrDefault(Function(r) r.Value.Contains(parts(1)))
                        Dim links As String() = Text.RegularExpressions.Regex.Matches(If(row Is Nothing, "", row.Value), "href=""([^""]*)""").Cast(Of Text.RegularExpressions.Match)().Select(Function(l) Net.WebUtility.HtmlDecode(l.Groups(1).Value)).ToArray()
                        If links.Length < 2 Then
                            seen.Add(table)
                            Return
                        End If
                        seen.AddRange(links)
                        seen.Add(BuildSession.Served(New Uri(address, links(0)).AbsoluteUri))
                        seen.AddRange(BuildSession.Save(New Uri(address, links(1)).AbsoluteUri, parts.Skip(2)))
                    End Sub)
            Next
            If rounds.Contains("encrypt") Then ConfigureApplication("EncryptURL", "false")
            Return seen.ToArray()
        End Function

        ' Rebuild All, then SignIns; last the build's progress message and errors.
        Public Function SignInToPage(page As String, ParamArray userAndPassword As String()) As String()
            Dim built As String() = RebuildAll()
            Return SignIns(page, userAndPassword).Concat(built).ToArray()
        End Function

        ' On the web server: the address, status and text of the page an anonymous request for the page ends at, then
        ' for each user and password given, those of the page that user's sign-in there goes on to (a refused sign-in:
        ' the sign-in page).
        Public Function SignIns(page As String, ParamArray userAndPassword As String()) As String()
            Dim seen As New List(Of String)
            OnWebServer(
                Sub()
                    For i As Integer = -2 To userAndPassword.Length - 1 Step 2
                        Dim cookies As New Net.CookieContainer()
                        Dim form, signIn As String
                        Using answer As Net.HttpWebResponse = Served("http://localhost:" & MainForm.Instance.PortNumber & "/" & page, cookies, Nothing)
                            form = New StreamReader(answer.GetResponseStream()).ReadToEnd()
                            signIn = answer.ResponseUri.ToString()
                            If i < 0 Then seen.Add(answer.ResponseUri.PathAndQuery & " " & CInt(answer.StatusCode) & vbLf & form)
                        End Using
                        If i < 0 Then Continue For
                        Dim fields As New List(Of String)
                        For Each hidden As Text.RegularExpressions.Match In Text.RegularExpressions.Regex.Matches(form, "<input type=""hidden"" name=""([^""]*)"" id=""[^""]*"" value=""([^""]*)""")
                            fields.Add(hidden.Groups(1).Value & "=" & Uri.EscapeDataString(Net.WebUtility.HtmlDecode(hidden.Groups(2).Value)))
                        Next
                        fields.AddRange({"UserName=" & Uri.EscapeDataString(userAndPassword(i)), "Password=" & Uri.EscapeDataString(userAndPassword(i + 1)), "SignInButton=Sign+In"})
                        Using shown As Net.HttpWebResponse = Served(signIn, cookies, String.Join("&", fields))
                            seen.Add(shown.ResponseUri.PathAndQuery & " " & CInt(shown.StatusCode) & vbLf & New StreamReader(shown.GetResponseStream()).ReadToEnd())
                        End Using
                    Next
                End Sub)
            Return seen.ToArray()
        End Function

        ' The answer to a GET of the address (a POST of the form fields given), redirects followed, with the cookies kept.
        ' A page's first request compiles it, which on a busy machine takes longer than the default 100 seconds.
        Friend Shared Function Served(address As String, cookies As Net.CookieContainer, posted As String) As Net.HttpWebResponse
            Dim request As Net.HttpWebRequest = CType(Net.WebRequest.Create(address), Net.HttpWebRequest)
            request.CookieContainer = cookies
            request.Timeout = 600000
            If posted IsNot Nothing Then
                request.Method = "POST"
                request.ContentType = "application/x-www-form-urlencoded"
                Using body As New StreamWriter(request.GetRequestStream())
                    body.Write(posted)
                End Using
            End If
            Try
                Return CType(request.GetResponse(), Net.HttpWebResponse)
            Catch ex As Net.WebException When ex.Response IsNot Nothing
                Return CType(ex.Response, Net.HttpWebResponse)
            End Try
        End Function

        Private Shared Sub Choose(tables As ComboBox, table As String)
            tables.SelectedItem = tables.Items.Cast(Of Object)().First(Function(i) i.ToString() = table)
        End Sub

        ' View > Enable Application Security (menu), then its toolbar button, each twice; returns SecurityDisabled after
        ' each click. Security is on first as the Security Wizard's Finish leaves it (the type in the web.config), and the
        ' menu is refreshed as after an open.
        Public Function SwitchSecurity(folder As String) As String()
            Dim settings As New GalvaVik.Designer.WebConfigSettings(False)
            settings.SetAppSetting(BaseClasses.Configuration.ApplicationSettings.ConfigurationKey.AuthenticationType, "ProprietorySecurity")
            settings.Save(False)
            ContextManager.UpdateSecurityEnabledMenu()
            Dim values As New List(Of String)
            For Each toolbar As Boolean In {False, False, True, True}
                If toolbar Then MainForm.Instance.tbbSecurityEnabled.PerformClick() Else MainForm.Instance.miView_SecurityEnabled.PerformClick()
                values.Add(ToolsDialogsTests.AppSetting(folder, "SecurityDisabled"))
            Next
            Return values.ToArray()
        End Function

        ' View > Enable Application Security once; returns SecurityDisabled after it.
        Public Function SwitchSecurityFromMenu(folder As String) As String
            MainForm.Instance.miView_SecurityEnabled.PerformClick()
            Return ToolsDialogsTests.AppSetting(folder, "SecurityDisabled")
        End Function

        ' A tree's nodes, all expanded, depth first.
        Friend Shared Function Flat(view As TreeView) As List(Of TreeNode)
            view.ExpandAll()
            Dim all As New List(Of TreeNode)
            Dim add As Action(Of TreeNodeCollection) = Nothing
            add = Sub(children)
                      For Each n As TreeNode In children
                          all.Add(n)
                          add(n.Nodes)
                      Next
                  End Sub
            add(view.Nodes)
            Return all
        End Function

        ' A new query (TableHandler.CreateQuery): a name in use is given first, then the name; in the query builder the
        ' table, its key and Name are chosen, and on the WHERE step (PageBuilderQueryPanel) the query is renamed and the
        ' virtual primary key prompt opened, then Finish; with a filter (table, field, operator, value), Add WHERE Clause
        ' adds it first. Returns the panel's query name before and after the rename, the fields the prompt offers and any
        ' error the builder met.
        Public Function NewQuery(taken As String, name As String, renamed As String, table As String, ParamArray filter As String()) As String()
            Dim seen As New List(Of String)
            Drive(Of Form)(AddressOf TableHandler.CreateQuery,
                Function() Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Visible AndAlso (TypeOf f Is Dialogs.NewQueryDialog OrElse TypeOf f Is PageBuilderWizardDialog)),
                Sub(f)
                    If TypeOf f Is Dialogs.NewQueryDialog Then
                        Dim d As Dialogs.NewQueryDialog = CType(f, Dialogs.NewQueryDialog)
                        d.tbxName.Text = taken
                        d.btnOk.PerformClick()
                        d.tbxName.Text = name
                        d.btnOk.PerformClick()
                        Return
                    End If
                    Dim wizard As TSWizards.BaseWizard = DesignerWindow.AllControls(f).OfType(Of TSWizards.BaseWizard)().First()
                    Dim panel As PageBuilderQueryPanel = DesignerWindow.AllControls(f).OfType(Of PageBuilderQueryPanel)().FirstOrDefault(Function(p) p.Visible)
                    If panel Is Nothing Then
                        Dim tables As DatabaseTableSelection = DesignerWindow.AllControls(wizard.CurrentStep).OfType(Of DatabaseTableSelection)().FirstOrDefault()
                        If tables IsNot Nothing AndAlso Not Flat(tables.tvSelectedTables).Any(Function(n) n.Text.EndsWith(table)) Then
                            tables.tvAvailableTables.SelectedNode = Flat(tables.tvAvailableTables).First(Function(n) n.Text = table)
                            tables.btnAdd.PerformClick()
                        End If
                        Dim fields As FieldStep = TryCast(wizard.CurrentStep, FieldStep)
                        If fields IsNot Nothing AndAlso fields.lbRight.Items.Count = 0 Then
                            For Each field As String In {"ID", "Name"}
                                fields.tvLeft.SelectedNode = Flat(fields.tvLeft).First(Function(n) n.Text.EndsWith(field))
                                fields.btnAdd.PerformClick()
                            Next
                        End If
                        CType(wizard.Controls.Find("next", True)(0), Button).PerformClick()
                        Return
                    End If
                    seen.Add(panel.lblQueryName.Text)
                    If filter.Length > 0 Then seen.AddRange(AddWhereClause(panel, filter))
                    ModalDialogs.Drive(Of RenameQueryDialog)(AddressOf panel.btnRenameQuery.PerformClick,
                        Sub(r)
                            r.txtNewQueryName.Text = renamed
                            r.btnOK.PerformClick()
                        End Sub)
                    seen.Add(panel.lblQueryName.Text)
                    ModalDialogs.Drive(Of VPKPromptDialog)(AddressOf panel.btnVPKPrompt.PerformClick,
                        Sub(v)
                            seen.Add(String.Join(",", DesignerWindow.AllControls(v).OfType(Of ListBox)().SelectMany(Function(l) l.Items.Cast(Of Object)().Select(Function(i) l.GetItemText(i)))))
                            v.btnCancel.PerformClick()
                        End Sub)
                    CType(wizard.Controls.Find("finish", True)(0), Button).PerformClick()
                End Sub,
                Sub(f) f.Close(), 60)
            seen.AddRange(_log)
            Return seen.ToArray()
        End Function

        ' The WHERE step's Add WHERE Clause (FilterClauseEditor) with the filter (table, field, operator, value); returns
        ' the captions of the messages shown. An editor that does not list the table is closed.
        Private Function AddWhereClause(panel As PageBuilderQueryPanel, filter As String()) As List(Of String)
            Return ModalDialogs.Drive(Of FilterClauseEditor)(AddressOf panel.pnlWhereClauses.Controls.OfType(Of Button)().First(Function(b) b.Text = "&Add WHERE Clause...").PerformClick,
                Sub(e)
                    Dim lhs As DatabaseTableFieldGroup = e.dbTblFieldGrpLHS
                    Dim table As Object = lhs.tblDBGroup.cmbTable.Items.Cast(Of Object)().FirstOrDefault(Function(i) i.ToString() = filter(0))
                    If table Is Nothing Then
                        e.Close()
                        Return
                    End If
                    lhs.tblDBGroup.cmbTable.SelectedItem = table
                    lhs.cmbField.SelectedItem = lhs.cmbField.Items.Cast(Of Object)().First(Function(i) i.ToString() = filter(1))
                    e.cmbOperator.SelectedItem = e.cmbOperator.Items.Cast(Of Web.UI.WebControls.ListItem)().First(Function(i) i.Text = filter(2))
                    e.rbtnFormula.PerformClick()
                    e.txtFormula.Text = filter(3)
                    e.btnOK.PerformClick()
                End Sub, Sub(e) e.Close())
        End Function

        ' The page's panel in the layout editor, its query wizard opened at the FROM step (BlockEditor's FROM item) and
        ' driven by DriveQueryWizard.
        Public Function PanelQueryWizard(pageFolder As String, page As String, panel As String, sort As String, ParamArray filter As String()) As String()
            SelectPage(pageFolder, page)
            MainForm.Instance.miView_DesignMode.PerformClick()
            DesignerWindow.Pump(2)
            Return DriveQueryWizard(Sub() BlockEditor.ShowQueryWizardDialog(panel, "TablesStep"), sort, filter)
        End Function

        ' The page in the layout editor (View > Properties shown), the empty cell beside the panel's clicked, then the panel
        ' chosen in the property sheet's list of the page's controls and its SQL query property's editor opened (the
        ' property's button): the control the list shows then, the panel's Data source table property, then the query
        ' wizard, driven as PanelQueryWizard does.
        Public Function PropertySheetQueryWizard(pageFolder As String, page As String, panel As String, sort As String, ParamArray filter As String()) As String()
            SelectPage(pageFolder, page)
            MainForm.Instance.miView_DesignMode.PerformClick()
            MainForm.Instance.miView_Property.PerformClick()
            DesignerWindow.Pump(2)
            Dim sheet As PropertySheet = MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.PropertySheet
            Dim grid As GalvaVik.Designer.CustomDataGrid.Grid = MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.DataGridEditor1.CurrentGrid
            Dim cell As System.Drawing.Rectangle = grid.GetCellDisplayRectangle(1, 0, False)
            For Each press As String In {"OnMouseDown", "OnMouseUp"}
                GetType(Control).GetMethod(press, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(grid, {New MouseEventArgs(MouseButtons.Left, 1, cell.X + cell.Width \ 2, cell.Y + cell.Height \ 2, 0)})
            Next
            DesignerWindow.Pump(1)
            sheet.ControlDropdown.SelectedIndex = sheet.ControlDropdown.Items.Cast(Of Object)().ToList().FindIndex(Function(i) i.ToString() = panel)
            DesignerWindow.Pump(1)
            Dim root As GridItem = sheet.propertyGridEx1.SelectedGridItem
            While root.Parent IsNot Nothing
                root = root.Parent
            End While
            Dim items As GridItem() = root.GridItems.Cast(Of GridItem)().SelectMany(Function(c) c.GridItems.Cast(Of GridItem)()).ToArray()
            Dim query As GridItem = items.First(Function(i) i.Label = "SQL query")
            Dim editor As Drawing.Design.UITypeEditor = CType(query.PropertyDescriptor.GetEditor(GetType(Drawing.Design.UITypeEditor)), Drawing.Design.UITypeEditor)
            Return {sheet.SelectedControlName, CStr(items.First(Function(i) i.Label = "Data source table").Value)}.Concat(
                DriveQueryWizard(Sub() editor.EditValue(CType(query, System.ComponentModel.ITypeDescriptorContext), CType(query, IServiceProvider), query.Value), sort, filter)).ToArray()
        End Function

        ' On the property sheet as PropertySheetQueryWizard leaves it, each value typed (Enter) in the grid ("label=text"),
        ' on the control chosen in the sheet's list before it ("control:"), then File > Save: for each value the grid's
        ' error and the control the list shows then.
        Public Function TypeInPropertySheet(ParamArray typed As String()) As String()
            Dim sheet As PropertySheet = MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.PropertySheet
            Dim seen As New List(Of String)
            For Each t As String In typed
                If t.EndsWith(":") Then
                    sheet.SelectedControlName = t.TrimEnd(":"c)
                    DesignerWindow.Pump(1)
                Else
                    Dim typedError As String = DesignerWindow.TypeInGrid(sheet.propertyGridEx1, t.Split("="c)(0), t.Split("="c)(1))
                    seen.Add(typedError & "|" & sheet.SelectedControlName)
                End If
            Next
            MainForm.Instance.miFile_Save.PerformClick()
            DesignerWindow.Pump(1)
            Return seen.ToArray()
        End Function

        ' The page in the layout editor, the panel in its first cell right-clicked (the grid's current tag) and Data
        ' Sources chosen in the cell's menu; on that tab, Edit pressed on the panel's query: the wizard driven as
        ' PanelQueryWizard does, then the tab's text of the panel's query.
        Public Function DataSourcesTabQueryWizard(pageFolder As String, page As String, ParamArray filter As String()) As String()
            SelectPage(pageFolder, page)
            MainForm.Instance.miView_DesignMode.PerformClick()
            DesignerWindow.Pump(2)
            Dim editor As GalvaVik.Designer.CustomDataGrid.DataGridEditor = MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.DataGridEditor1
            Dim grid As GalvaVik.Designer.CustomDataGrid.Grid = editor.CurrentGrid
            Dim cell As System.Drawing.Rectangle = grid.GetCellDisplayRectangle(0, 0, False)
            GetType(Control).GetMethod("OnMouseDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(grid, {New MouseEventArgs(MouseButtons.Right, 1, cell.X + cell.Width \ 2, cell.Y + cell.Height \ 2, 0)})
            DesignerWindow.Pump(0.5)
            CType(GetType(GalvaVik.Designer.CustomDataGrid.Grid).GetField("cellMenu", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(grid), ContextMenuStrip).Close()
            grid.dataSourcesMI_Click(Nothing, EventArgs.Empty)
            DesignerWindow.Pump(1)
            Dim tabs As Crownwood.DotNetMagic.Controls.TabControl = DesignerWindow.AllControls(editor).OfType(Of Crownwood.DotNetMagic.Controls.TabControl)().First(Function(t) t.Name = "tcEditorTabControl")
            Dim titles As String = String.Join("|", tabs.TabPages.Cast(Of Crownwood.DotNetMagic.Controls.TabPage)().Select(Function(t) t.Title))
            Dim sources As Crownwood.DotNetMagic.Controls.TabPage = tabs.TabPages.Cast(Of Crownwood.DotNetMagic.Controls.TabPage)().FirstOrDefault(Function(t) t.Title.Trim() = "Data Sources")
            If sources Is Nothing Then Return {"tabs " & titles}
            Dim shown As Func(Of DataSourcePanel) = Function() DesignerWindow.AllControls(sources).OfType(Of DataSourcePanel)().FirstOrDefault(Function(p) p.Visible)
            If shown() Is Nothing Then Return {"tabs " & titles, "no query shown"}
            Dim seen As List(Of String) = DriveQueryWizard(AddressOf shown().btnEdit.PerformClick, Nothing, filter).ToList()
            DesignerWindow.Pump(1)
            seen.Insert(0, "tabs " & titles)
            seen.Add(If(shown() Is Nothing, "no query shown", shown()._SQLPreview.Document.Text))
            Return seen.ToArray()
        End Function

        ' The panel query wizard that start opens, driven through its steps (DrivePageBuilderWizard): at the first, the
        ' tables it lists as selected; on the WHERE step, the filters given added (four values each); on the ORDER BY
        ' step, the first sort descending on the field sort names, if any.
        Private Function DriveQueryWizard(start As Action, sort As String, filter As String()) As String()
            Dim first As Boolean = True
            Return DrivePageBuilderWizard(start,
                Function(wizard)
                    Dim seen As New List(Of String)
                    If first Then seen.Add(String.Join(",", DesignerWindow.AllControls(wizard.CurrentStep).OfType(Of DatabaseTableSelection)().SelectMany(Function(t) Flat(t.tvSelectedTables)).Select(Function(n) n.Text)))
                    first = False
                    Dim where As PageBuilderQueryPanel = DesignerWindow.AllControls(wizard.CurrentStep).OfType(Of PageBuilderQueryPanel)().FirstOrDefault(Function(p) p.Visible)
                    If where IsNot Nothing Then
                        For i As Integer = 0 To filter.Length - 1 Step 4
                            seen.AddRange(AddWhereClause(where, filter.Skip(i).Take(4).ToArray()))
                        Next
                    End If
                    Dim order As OrderByStep = DesignerWindow.AllControls(wizard.CurrentStep).OfType(Of OrderByStep)().FirstOrDefault()
                    If order IsNot Nothing AndAlso sort IsNot Nothing Then
                        order.cmbSort1.SelectedItem = order.cmbSort1.Items.Cast(Of Object)().First(Function(i) order.cmbSort1.GetItemText(i).EndsWith(sort))
                        order.rbtnSort1Descending.Checked = True
                    End If
                    Return seen
                End Function)
        End Function
    End Class

    ' Next goes on once role-based security is chosen (the path SetPath sets), the type is in the web.config at
    ' once, and the users step lists the application's tables (RichListItem shows them through the naming policy) by
    ' the unique names its check asks for; the pages step lists the application's pages; Finish writes the role management to the web.config, marks the users and
    ' roles tables with their fields in their definitions, names the users table's class for BaseClasses' sign-in and
    ' sets the security folder's sign-in and sign-out pages (PreDefinedPageBuilder), which it copies from the web site
    ' template into an application that lacks them (here removed first) and which Configure Start Page offers. A table page that requires role 1 (LoginRequired in its definition, as the
    ' pages step saves it; a ProductID of the roles table, Orders) is built by Rebuild All; the web server sends an
    ' anonymous request for it to the sign-in page, and Ann, who ordered product 1, signed in there with the password
    ' the users table holds (her City) sees the page.
    <Fact>
    Public Sub SecurityWizardFinishesRoleBasedSecurity()
        ToolsDialogsTests.OnCopy(Of SecuritySession)("security-wizard",
            Sub(tools, folder)
                Directory.Delete(Path.Combine(folder, "Security"), True)
                Assert.Equal({"True", "Step1", "ProprietorySecurity", "<Please select a table>,Customers,OrderNotes,Orders,Products", "Step3", "12 pages"}, tools.RoleBasedSecurity(folder))
                Assert.Equal("ProprietoryRoles", ToolsDialogsTests.AppSetting(folder, "RoleManagement"))
                Dim tables As String = Path.Combine(folder, "App_Code", "Data Access Layer")
                Assert.Contains("<IsUserTable>Y</IsUserTable>", File.ReadAllText(Path.Combine(tables, "Customers.xml")))
                Assert.Contains("<UserUserNameField>Name</UserUserNameField>", File.ReadAllText(Path.Combine(tables, "Customers.xml")))
                Assert.Contains("<RoleRoleID>ProductID</RoleRoleID>", File.ReadAllText(Path.Combine(tables, "Orders.xml")))
                Assert.Equal({"GalvaVikApp.Business.CustomersTable, App_Code", "Security/SignIn.aspx", "Security/SignOut.aspx"},
                             {"UserIdentityTable", "SignInPageUrl", "SignedOutPageUrl"}.Select(Function(k) ToolsDialogsTests.AppSetting(folder, k)))
                Assert.True({"SignIn.aspx", "SignIn.aspx.cs", "SignOut.aspx", "SignOut.aspx.cs"}.All(Function(f) File.Exists(Path.Combine(folder, "Security", f))))
                Assert.Equal({"True", "Security/SignIn.aspx", "Security/SignOut.aspx"}, tools.SignInPagesOffered())

                Dim page As New Xml.XmlDocument()
                page.Load(Path.Combine(folder, "Customers", "Show-Customers-Table.xml"))
                page.DocumentElement("Self").AppendChild(page.CreateElement("LoginRequired", page.DocumentElement.NamespaceURI)).InnerText = "1"
                page.Save(Path.Combine(folder, "Customers", "Show-Customers-Table.xml"))
                Dim served As String() = tools.SignInToPage("Customers/Show-Customers-Table.aspx", "Ann", "Oslo")
                Dim shown As String = String.Join(Environment.NewLine, served.Concat(tools.Messages))
                Assert.True(served(2) = "Finished.", shown)
                Assert.True(served(0).StartsWith("/Security/SignIn.aspx?ReturnUrl=%2fCustomers%2fShow-Customers-Table.aspx 200"), shown)
                Assert.True(served(1).Contains("<td>Ann</td><td>Oslo</td>"), shown)
            End Sub)
    End Sub

    ' On the second application, whose users table Users has the columns UserID, UserName, UserPassword and
    ' RoleID, built once before the wizard: the wizard makes Users the users and roles table and gives role 1 to
    ' the Users and Roles table pages on its pages step. Rebuild All compiles (the user members the data access adds do
    ' not take the names of the column accessors) and merges each page's authorization into its existing code-behind
    ' with no prompt (the merge selected each page in Application Explorer from the build thread, and the next one asked
    ' to save the one before); an anonymous request goes to the sign-in page, where a wrong password is refused; Ann
    ' (role 1) sees the pages, Bob (role 2) the forbidden page. With View > Enable Application Security off, the pages
    ' open to anonymous visitors (BasePage.Authorize did not read SecurityDisabled); on again, they are enforced.
    <Fact>
    Public Sub SignInAfterTheWizardOnAnApplicationBuiltBefore()
        Dim folder As String = DesignerFixture.CopyApplication(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "tools-apps", "sign-in", DesignerFixture.AppName), DesignerFixture.SecondApplicationFolder())
        Dim before As String() = DesignerInstall.Run(Function(session As BuildSession) session.RebuildAll(folder, False))
        Assert.True(before(0) = "Finished.", String.Join(Environment.NewLine, before))
        DesignerInstall.Run(Function(tools As SecuritySession)
                                tools.Start()
                                Assert.True(tools.OpenApplication(folder), String.Join(Environment.NewLine, tools.Messages))
                                Dim wiz = tools.RoleBasedSecurity(folder, "Users", "UserID", "UserName", "UserPassword", "Users", "UserID", "RoleID", "1", "Show-Users-Table.xml", "Show-Roles-Table.xml")
                                Dim served As String() = tools.SignInToPage("Users/Show-Users-Table.aspx", "Ann", "wrong", "Ann", "ann-pw", "Bob", "bob-pw")
                                Dim shown As String = String.Join(Environment.NewLine, served.Concat(tools.Messages))
                                Assert.True(served(4) = "Finished.", shown)
                                Assert.False(tools.Messages.Any(Function(m) m.StartsWith("Save Changes?")), shown)
                                Assert.True({"Users/Show-Users-Table", "Roles/Show-Roles-Table"}.All(Function(p) File.ReadAllText(Path.Combine(folder, p & ".aspx.cs")).Contains("this.Authorize(@""1"");")), shown)
                                Assert.True(served(0).StartsWith("/Security/SignIn.aspx?ReturnUrl=%2fUsers%2fShow-Users-Table.aspx 200"), shown)
                                Assert.True(served(1).StartsWith("/Security/SignIn.aspx") AndAlso served(1).Contains("The user name or password is not valid."), shown)
                                Assert.True(served(2).StartsWith("/Users/Show-Users-Table.aspx 200") AndAlso served(2).Contains("<td>Ann</td><td>1</td>"), shown)
                                Assert.True(served(3).StartsWith("/Shared/Forbidden.aspx 200") AndAlso Not served(3).Contains("<td>Ann</td>"), shown)
                                Dim roles As String() = tools.SignIns("Roles/Show-Roles-Table.aspx", "Bob", "bob-pw", "Ann", "ann-pw")
                                shown = String.Join(Environment.NewLine, roles)
                                Assert.True(roles(0).StartsWith("/Security/SignIn.aspx?ReturnUrl=%2fRoles%2fShow-Roles-Table.aspx 200"), shown)
                                Assert.True(roles(1).StartsWith("/Shared/Forbidden.aspx 200") AndAlso Not roles(1).Contains("<td>Admin</td>"), shown)
                                Assert.True(roles(2).StartsWith("/Roles/Show-Roles-Table.aspx 200") AndAlso roles(2).Contains("<td>Admin</td>"), shown)

                                Assert.Equal("True", tools.SwitchSecurityFromMenu(folder))
                                Dim open As String() = {"Users/Show-Users-Table.aspx", "Roles/Show-Roles-Table.aspx"}.Select(Function(p) tools.SignIns(p)(0)).ToArray()
                                Assert.Equal("False", tools.SwitchSecurityFromMenu(folder))
                                Dim enforced As String = tools.SignIns("Roles/Show-Roles-Table.aspx")(0)
                                shown = String.Join(Environment.NewLine, open.Concat({enforced}))
                                Assert.True(open(0).StartsWith("/Users/Show-Users-Table.aspx 200") AndAlso open(0).Contains("<td>Ann</td>"), shown)
                                Assert.True(open(1).StartsWith("/Roles/Show-Roles-Table.aspx 200") AndAlso open(1).Contains("<td>Admin</td>"), shown)
                                Assert.True(enforced.StartsWith("/Security/SignIn.aspx?ReturnUrl=%2fRoles%2fShow-Roles-Table.aspx 200"), shown)
                                Return True
                            End Function)
    End Sub

    <Fact>
    Public Sub SecuritySwitchesBothWaysFromMenuAndToolbar()
        ToolsDialogsTests.OnCopy(Of SecuritySession)("security",
            Sub(tools, folder)
                Assert.Equal({"True", "False", "True", "False"}, tools.SwitchSecurity(folder))
            End Sub)
    End Sub

    ' NewQueryDialog refuses a table's name with its message and stays open; the query builder's WHERE step renames
    ' the query and its virtual primary key prompt lists the chosen table's fields; Finish writes the query's definition
    ' into the application's Data Access Layer: every chosen column, the key with its implicit key to the table.
    <Fact>
    Public Sub NewQueryChecksItsNameAndTheBuilderRenamesIt()
        ToolsDialogsTests.OnCopy(Of SecuritySession)("query",
            Sub(tools, folder)
                Assert.Equal({"CustomerQuery", "RenamedQuery", "Customers.CustomerID,Customers.Name,Customers.City"},
                             tools.NewQuery("Customers", "CustomerQuery", "RenamedQuery", "Customers"))
                Assert.Contains(tools.Messages, Function(m) m = "Duplicate Name: There is already a table or view named 'Customers' in this application.")
                Dim query As New Xml.XmlDocument()
                query.Load(Path.Combine(folder, "App_Code", "Data Access Layer", "RenamedQuery.xml"))
                Assert.Equal({"VIRTUAL", "RenamedQuery", "Customers"},
                             {"/XMLDefinition/@Type", "/XMLDefinition/TableName", "//Column//columnFKTable"}.Select(Function(x) query.SelectSingleNode(x).InnerText))
                Assert.Equal({"CustomerID", "Name"}, query.SelectNodes("//Column/columnName").Cast(Of Xml.XmlNode)().Select(Function(n) n.InnerText))
            End Sub)
    End Sub

    ' A table panel's query wizard (the FROM item on the Customers table page's panel) opens at its FROM step with
    ' the panel's table selected (each of its steps was added as Nothing, the program's error dialog shown for each),
    ' goes on through its steps, its WHERE step adding a where clause on the panel's table (the clause editor listed no
    ' table: the page names it by its own name), and Finish (its validation read a list of the panel's steps that was
    ' never made) writes the clause into the panel's query in the page.
    <Fact>
    Public Sub PanelQueryWizardSavesAWhereClauseInThePage()
        ToolsDialogsTests.OnCopy(Of SecuritySession)("query-wizard",
            Sub(tools, folder)
                Dim database As String = New MySql.Data.MySqlClient.MySqlConnectionStringBuilder(DesignerFixture.Database()).Database
                Assert.Equal({"TablesStep", "Tables," & database & ".Customers,Views", "FieldStep", "QueryStep", "OrderByStep", "QueryFinishStep"},
                             tools.PanelQueryWizard("Customers", "Show-Customers-Table", "CustomersTableControl", Nothing, "Customers", "CustomerID", "is greater than", "1"))
                Dim page As New Xml.XmlDocument()
                page.Load(Path.Combine(folder, "Customers", "Show-Customers-Table.xml"))
                Dim names As New Xml.XmlNamespaceManager(page.NameTable)
                names.AddNamespace("c", page.DocumentElement.NamespaceURI)
                Dim where As Xml.XmlNode = page.SelectSingleNode("//c:ContainedComponent[c:Name='CustomersTableControl']/c:QueryDefinition/c:WhereClause", names)
                Assert.NotNull(where)
                Assert.Equal({"[CustomerID]", ">", "1"}, {where("Field").InnerText.Substring(where("Field").InnerText.LastIndexOf("[")), where("Operator").InnerText, where("Operand")("Value").InnerText})
            End Sub)
    End Sub

    ' With an empty cell of the Customers table page's layout current, the panel chosen in the property sheet's
    ' list is selected and stays in the list (the grid's tag change went to the handler that opens a panel's own layout,
    ' which listed the panel's controls in its place); its Data source table property names its table (it read the
    ' page's table name as a unique name: "Unknown server type!"), and the panel query wizard opened from its SQL query
    ' property saves CustomerID greater than 1 and City equal to "Oslo" with ORDER BY Name descending. Values
    ' typed in the sheet reach the page (the grid gave the handler the new value as the old one, and it did nothing;
    ' Number of rows then threw InvalidCastException): the panel's (ID) typed as a name the page uses (Filters) is
    ' refused with the handler's message, its Number of rows typed as abc is refused with the grid's message (Mono's grid
    ' kept the text of a property declared As Object, with no message), its Number of rows 7 and a new (ID) and the
    ' page's Pop-up CSS class are saved (File > Save). The rebuilt page, its panel under the new ID, lists the customers
    ' of Oslo after the first, by name descending (the first, Ann of Oslo, and Bob of Bergen not), 7 a page, its pager
    ' counting those the query selects.
    <Fact>
    Public Sub RebuiltTablePageListsThePanelQueryRows()
        Dim mark As String = Guid.NewGuid().ToString("N").Substring(0, 6)
        DesignerFixture.ApplicationFolder()
        Using cn As New MySql.Data.MySqlClient.MySqlConnection(DesignerFixture.Database())
            cn.Open()
            Dim sql As Action(Of String) = Sub(text)
                                               Dim command As New MySql.Data.MySqlClient.MySqlCommand(text, cn)
                                               command.Parameters.AddWithValue("@mark", mark)
                                               command.ExecuteNonQuery()
                                           End Sub
            sql("INSERT INTO Customers (Name, City) VALUES (CONCAT('Cy', @mark), 'Oslo'), (CONCAT('Di', @mark), 'Oslo')" & String.Concat(Enumerable.Range(1, 7).Select(Function(i) ", (CONCAT('Aa" & i & "', @mark), 'Oslo')")))
            Try
                ToolsDialogsTests.OnCopy(Of SecuritySession)("panel-query",
                    Sub(tools, folder)
                        Dim steps As String() = tools.PropertySheetQueryWizard("Customers", "Show-Customers-Table", "CustomersTableControl", "Name",
                                                                               "Customers", "CustomerID", "is greater than", "1", "Customers", "City", "is equal to", """Oslo""")
                        Dim typed As String() = tools.TypeInPropertySheet("(ID)=Filters", "Number of rows=7", "Number of rows=abc", "(ID)=CustomerListControl", "PAGE:", "Pop-up CSS class=TypedPopup")
                        Dim saved As New GalvaVik.Designer.Cdf.ComponentDefinition(Path.Combine(folder, "Customers", "Show-Customers-Table.xml"))
                        Dim served As String() = tools.RebuildAllAndServe("Customers/Show-Customers-Table.aspx")
                        Dim page As String = served(served.Length - 1)
                        Dim shown As String = String.Join(Environment.NewLine, steps.Concat(typed).Concat(served).Concat(tools.Messages))
                        Assert.True(steps(0) = "CustomersTableControl" AndAlso steps(1) = "Customers", shown)
                        Assert.True(steps.Contains("QueryFinishStep") AndAlso Not steps.Any(Function(t) t.Contains("Exception")), shown)
                        Assert.True(served(0) = "Finished.", shown)
                        Assert.Equal({"|CustomersTableControl", "|CustomersTableControl", "|CustomersTableControl", "|CustomerListControl", "|PAGE"}, typed)
                        Assert.Contains("Invalid Name: The new name value already exist in the document.", tools.Messages)
                        Assert.Contains(tools.Messages, Function(m) m.StartsWith("Properties Window: Property value is not valid."))
                        Assert.Equal({"TypedPopup", "7"}, {saved.GetSelfAttribute("PopupCssClass", Nothing), saved.GetCompositor("CustomerListControl", False).GetPropertyString("PageSize")})
                        Assert.True(page.Contains("id=""ctl00_PageSection_CustomerListControl_"), shown)
                        Assert.True(page.Contains("<td>Di" & mark & "</td>") AndAlso page.IndexOf("<td>Di" & mark & "</td>") < page.IndexOf("<td>Cy" & mark & "</td>"), shown)
                        Assert.False(page.Contains("<td>Ann</td>") OrElse page.Contains("<td>Bob</td>"), shown)
                        ' Its pager counts the 9 customers the query selects, 7 a page: Aa7 to Aa3 after Di and Cy.
                        Assert.True(page.Contains("Pagination_TotalPages"">2<") AndAlso page.Contains("Pagination_TotalItems"">9<") AndAlso page.Contains("<td>Aa3" & mark & "</td>") AndAlso Not page.Contains("<td>Aa2" & mark & "</td>"), shown)
                    End Sub)
            Finally
                sql("DELETE FROM Customers WHERE Name LIKE CONCAT('%', @mark)")
            End Try
        End Using
    End Sub

    ' The rebuilt table pages link each row to its Show and Edit record pages, under the table's name with
    ' BaseClasses' key: the Members page (a key of one column) by the plain key, Bob's Show page showing him; the Shifts
    ' page (a key of two columns) by the key's XML form, which the record pages read past ASP.NET's request validation:
    ' shift 2 of member 1 opens on the Show page, and its Edit page saves the changed hours into that row alone. With
    ' Configure Application's URL parameter encryption on, the key in the links is encrypted by BaseClasses' Crypto with
    ' the application's URL key (none set: the default provider and an empty key), and the Edit page it opens saves that row.
    <Fact>
    Public Sub RebuiltTablePagesLinkEachRowToItsRecordPages()
        Dim folder As String = DesignerFixture.CopyApplication(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "tools-apps", "record-links", DesignerFixture.AppName), DesignerFixture.LoansApplicationFolder())
        Dim database As New MySql.Data.MySqlClient.MySqlConnectionStringBuilder(DesignerFixture.Database())
        database.Database &= "_loans"
        Try
            Dim seen As String() = DesignerInstall.Run(Function(tools As SecuritySession)
                                                           tools.Start()
                                                           Assert.True(tools.OpenApplication(folder), String.Join(Environment.NewLine, tools.Messages))
                                                           Return tools.FollowRecordLinks("Members/Show-Members-Table.aspx|<td>Bob</td>|Bob", "Shifts/Show-Shifts-Table.aspx|<td>1</td><td>2</td><td>6</td>|1|2|16", "encrypt",
                                                                                          "Shifts/Show-Shifts-Table.aspx|<td>1</td><td>2</td><td>16</td>|1|2|26").Concat(tools.Messages).ToArray()
                                                       End Function)
            Dim shown As String = String.Join(Environment.NewLine, seen)
            Dim key As String = "<key><cv><c>MemberID</c><v>1</v></cv><cv><c>ShiftNo</c><v>2</v></cv></key>"
            Assert.True(seen(0) = "Finished.", shown)
            Assert.True(seen(1) = "/Members/Show-Members.aspx?Members=2" AndAlso seen(2) = "/Members/Edit-Members.aspx?Members=2" AndAlso seen(3).Contains("<td>Member Name</td><td>Bob</td>"), shown)
            Assert.True(Net.WebUtility.UrlDecode(seen(6)) = "/Shifts/Show-Shifts.aspx?Shifts=" & key AndAlso Net.WebUtility.UrlDecode(seen(7)) = "/Shifts/Edit-Shifts.aspx?Shifts=" & key, shown)
            Assert.True(seen(8).Contains("<td>Hours</td><td>6</td>") AndAlso seen(9).Contains("value=""6""") AndAlso seen(10).StartsWith("/Shifts/Show-Shifts-Table.aspx"), shown)
            Dim encrypted As String = seen(11).Substring(seen(11).IndexOf("=") + 1)
            Assert.True(New BaseClasses.Utils.Crypto(BaseClasses.Utils.Crypto.Providers.DES).Decrypt(encrypted, "", True) = key AndAlso seen(12) = "/Shifts/Edit-Shifts.aspx?Shifts=" & encrypted, shown)
            Assert.True(seen(13).Contains("<td>Hours</td><td>16</td>") AndAlso seen(15).StartsWith("/Shifts/Show-Shifts-Table.aspx"), shown)
            Using cn As New MySql.Data.MySqlClient.MySqlConnection(database.ConnectionString)
                cn.Open()
                Dim hours As New List(Of String)
                Using read As MySql.Data.MySqlClient.MySqlDataReader = New MySql.Data.MySqlClient.MySqlCommand("SELECT Hours FROM Shifts ORDER BY MemberID, ShiftNo", cn).ExecuteReader()
                    While read.Read()
                        hours.Add(read(0).ToString())
                    End While
                End Using
                Assert.True(String.Join(",", hours) = "8,26,7", shown)
            End Using
        Finally
            BaseClassesDatabaseTests.ExecuteOn(database.ConnectionString, "UPDATE Shifts SET Hours = 6 WHERE MemberID = 1 AND ShiftNo = 2")
        End Try
    End Sub

    ' The Data Sources tab of the Customers table page's panel (its cell chosen in the page's layout) shows the
    ' panel's query (each control chosen had made a new tab and disposed the one the editor kept showing); its Edit opens
    ' the panel's query wizard, whose Finish (it reads the block editor's tab) ends with no error, and the tab shows the
    ' query with the WHERE clause added on the way.
    <Fact>
    Public Sub DataSourcesTabEditsThePanelQuery()
        ' The tab shown is kept in the designer's settings for its next start: they are put back after.
        Dim settings As String = Path.Combine(DesignerInstall.Root(), "Designer", "Designer.config")
        Dim kept As String = File.ReadAllText(settings)
        Try
            ToolsDialogsTests.OnCopy(Of SecuritySession)("data-sources-tab",
                Sub(tools, folder)
                    Dim seen As String() = tools.DataSourcesTabQueryWizard("Customers", "Show-Customers-Table", "Customers", "CustomerID", "is greater than", "1")
                    Dim shown As String = String.Join(Environment.NewLine, seen.Concat(tools.Messages))
                    Assert.True(seen.Length > 3 AndAlso seen(1) = "QueryStep" AndAlso seen(seen.Length - 2) = "QueryFinishStep" AndAlso Not seen.Any(Function(t) t.Contains("Exception")), shown)
                    Assert.True(seen.Last().Contains("CustomerID") AndAlso seen.Last().Contains("> 1"), shown)
                End Sub)
        Finally
            File.WriteAllText(settings, kept)
        End Try
    End Sub

    ' A new query on two columns of Customers with a filter on a field of the table (CustomerID greater
    ' than 1) is saved with both; the application opens again, and Rebuild All writes the query's data access (its
    ' table class filtering its rows by the query's filter) and compiles it with the tables'.
    <Fact>
    Public Sub QueryIsSavedOpensAgainAndBuilds()
        Dim folder As String = DesignerFixture.CopyApplication(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "tools-apps", "query-build", DesignerFixture.AppName))
        Dim made As String() = DesignerInstall.Run(Function(tools As SecuritySession)
                                                      tools.Start()
                                                      tools.OpenApplication(folder)
                                                      Return tools.NewQuery("Customers", "CustomerQuery", "BobQuery", "Customers", "Customers", "CustomerID", "is greater than", "1").Concat(tools.Messages).ToArray()
                                                  End Function)
        Dim query As New Xml.XmlDocument()
        query.Load(Path.Combine(folder, "App_Code", "Data Access Layer", "BobQuery.xml"))
        Assert.True({"CustomerID", "Name"}.SequenceEqual(query.SelectNodes("//Column/columnName").Cast(Of Xml.XmlNode)().Select(Function(n) n.InnerText)), String.Join(Environment.NewLine, made))
        Assert.Equal({"[Customers].[CustomerID]", ">", "1"}, {"Field", "Operator", "Operand/Value"}.Select(Function(x) query.SelectSingleNode("//WhereClause/" & x).InnerText))

        Dim result As String() = DesignerInstall.Run(Function(session As BuildSession) session.RebuildAll(folder, False))
        Dim shown As String = String.Join(Environment.NewLine, result)
        Assert.True(result(0) = "Finished.", shown)
        Dim tables As String = File.ReadAllText(Path.Combine(folder, "App_Code", "Business Layer", "BaseBobQueryQuery.cs"))
        Assert.True(tables.Contains(": BaseClasses.Data.VirtualTable") AndAlso tables.Contains("BaseClasses.Data.BaseFilter.ComparisonOperator.Greater_Than"), tables)
        Assert.True({"BobQuerySqlQuery.cs", "BobQueryDefinition.cs", "CustomersSqlTable.cs"}.All(Function(f) File.Exists(Path.Combine(folder, "App_Code", "Data Access Layer", f))), shown)
    End Sub

End Class
