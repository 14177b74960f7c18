Imports System.Windows.Forms
Imports System.Xml
Imports GalvaVik.DesignerUI
Imports GalvaVik.DesignerUI.Main

' The Help, Tools and Build dialogs on a copy of the fixture's application (DesignerFixture),
' each through its menu item; the results are read in the application's files.
<Collection("WinForms")>
Public Class ToolsDialogsTests

    Public Class ToolsSession
        Inherits DesignerSession

        ' Build > Assembly Information: a version out of range is refused, then a good one, the product, and the
        ' company, description and trademark named after it are saved.
        Public Sub EditAssemblyInfo(badVersion As String, version As String, product As String)
            ModalDialogs.Drive(Of AssemblyInfoDialog)(AddressOf MainForm.Instance.miDeploy_EditAssemblyInfo.PerformClick,
                Sub(d)
                    d.tbxVersion.Text = badVersion
                    d.btnOk.PerformClick()
                    d.tbxVersion.Text = version
                    d.tbxProduct.Text = product
                    d.tbxCompany.Text = product & " Company"
                    d.tbxDescription.Text = product & " Description"
                    d.tbxTrademark.Text = product & " Trademark"
                    d.btnOk.PerformClick()
                End Sub)
        End Sub

        ' Build > View State: the session location (a licensed choice: the test begins past the check that disables
        ' it) is saved; returns whether the dialog shows it again.
        Public Function ViewStateInSession() As Boolean
            ModalDialogs.Drive(Of TuningDialog)(AddressOf MainForm.Instance.miBuild_RunTuningDialog.PerformClick,
                Sub(d)
                    d.btnSession.Checked = True
                    d.btnOK.PerformClick()
                End Sub)
            Dim shown As Boolean = False
            ModalDialogs.Drive(Of TuningDialog)(AddressOf MainForm.Instance.miBuild_RunTuningDialog.PerformClick,
                Sub(d)
                    shown = d.btnSession.Checked AndAlso d.btnSession.Enabled
                    d.btnCancel.PerformClick()
                End Sub)
            Return shown
        End Function

        ' Build > Tracing: tracing for all users and event logging on.
        Public Sub TraceAndLog()
            ModalDialogs.Drive(Of DebugDialog)(AddressOf MainForm.Instance.miBuild_RunDebugDialog.PerformClick,
                Sub(d)
                    d.chkTrace.Checked = True
                    d.btnAllUsers.Checked = True
                    d.chkLog.Checked = True
                    d.btnOK.PerformClick()
                End Sub)
        End Sub

        ' Tools > E-mail Server: OK with the settings is refused without the SendEmail licence feature; returns the
        ' refusal's text (its own dialog, closed as its user would).
        Public Function EmailRefused(host As String, port As String, from As String) As String
            Dim refusal As String = Nothing
            Dim closer As Timer = ClosingRefusals(Sub(text) refusal = text)
            ModalDialogs.Drive(Of GalvaVik.Designer.EmailServerSetup)(AddressOf MainForm.Instance.miTools_EmailServerSetup.PerformClick,
                Sub(d)
                    d.txtHost.Text = host
                    d.txtPortNumber.Text = port
                    d.txtEmailAddress.Text = from
                    d.rbtnDefaultCredentials.Checked = True
                    d.OK_Button.PerformClick()
                    d.Cancel_Button.PerformClick()
                End Sub)
            closer.Stop()
            Return refusal
        End Function

        ' Past that check the settings are written as OK writes them; the dialog opened again shows them.
        Public Function EmailWrittenAndShown(host As String, port As String, from As String) As String()
            Dim settings As New GalvaVik.Designer.WebConfigSettings(False)
            Dim smtp As XmlElement = CType(settings.GetMailSettingsElement("smtp"), XmlElement)
            smtp.SetAttribute("from", from)
            Dim network As XmlElement = If(smtp("network"), CType(smtp.AppendChild(settings.CreateNewXmlElement("network")), XmlElement))
            network.SetAttribute("host", host)
            network.SetAttribute("port", port)
            network.SetAttribute("defaultCredentials", "true")
            settings.SetEmailSettingsElement("smtp", smtp)
            settings.Save(False)
            Dim shown As String() = Nothing
            ModalDialogs.Drive(Of GalvaVik.Designer.EmailServerSetup)(AddressOf MainForm.Instance.miTools_EmailServerSetup.PerformClick,
                Sub(d)
                    shown = {d.txtHost.Text, d.txtPortNumber.Text, d.txtEmailAddress.Text, d.rbtnDefaultCredentials.Checked.ToString()}
                    d.Cancel_Button.PerformClick()
                End Sub)
            Return shown
        End Function

        ' Tools > Batch Wizard, Finish: each global WHERE clause ("column|operator|formula") is added on the first step and
        ' each formula ("step|column|event|formula": Step2 initializes, Step3 validates) on its step (their editors; OK with
        ' no column first, which is refused); with no clauses, every clause's Apply is unchecked. A dialog Finish leaves
        ' open is closed.
        Public Sub Batch(clauses As String(), formulas As String())
            ModalDialogs.Drive(Of IXVIVAN.BatchMeisterDialog)(AddressOf MainForm.Instance.miTools_BatchMeisterWizard.PerformClick,
                Sub(d)
                    Dim wizard As IXVIVAN.BatchMeisterWizard = d.CurrentWizard
                    Dim whereStep As IXVIVAN.GlobalWhereClauseStep = CType(wizard.Steps("Step1"), IXVIVAN.GlobalWhereClauseStep)
                    If clauses Is Nothing Then
                        For i As Integer = 0 To whereStep.cbxStrings.Items.Count - 1
                            whereStep.cbxStrings.SetItemChecked(i, False)
                        Next
                    End If
                    For Each entry As String() In If(clauses, {}).Select(Function(c) ("Step1|" & c).Split("|"c)).Concat(formulas.Select(Function(f) f.Split("|"c)))
                        ' A step's Add is pressed while the step is shown: Next up to it.
                        Dim shown As Control = wizard.Steps(entry(0))
                        For i As Integer = 1 To 3
                            If Not shown.Visible Then CType(wizard.WizardNextButton, Button).PerformClick()
                        Next
                        Dim add As Button = shown.Controls.Find("btnAdd", True).OfType(Of Button)().First()
                        ModalDialogs.Drive(Of IXVIVAN.GlobalWhereClauseEditor)(AddressOf add.PerformClick,
                            Sub(editor)
                                editor.btnOK.PerformClick()
                                editor.cmbColumnName.SelectedIndex = editor.cmbColumnName.FindStringExact(entry(1))
                                editor.cmbOperator.SelectedIndex = editor.cmbOperator.FindStringExact(entry(2))
                                editor.lstOperator.SelectedIndex = editor.lstOperator.FindStringExact(entry(2))
                                editor.txtFormula.Text = entry(3)
                                editor.btnOK.PerformClick()
                            End Sub)
                    Next
                    wizard.Controls.Find("finish", True).OfType(Of Button)().First().PerformClick()
                End Sub,
                Sub(d) d.Close())
        End Sub

        ' The Databases view (View > Databases): the table's field selected; its properties as the grid holds them.
        Public Function SelectField(table As String, field As String) As TableProperties.FieldProperties
            MainForm.Instance.miView_TablesAndFields.PerformClick()
            Dim tree As TreeView = MainForm.Instance.objTreeView.DatabaseNode.TreeView
            Dim tableNode As TreeNode = SecurityAndQueryTests.SecuritySession.Flat(tree).First(Function(n) n.Text = table AndAlso CType(n, DesignerTreeNode).NodeType = DesignerTreeNode.TreeNodeType.DatabaseTable)
            tree.SelectedNode = tableNode.Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = field)
            DesignerWindow.Pump(1)
            Return CType(TableProperties.TablePropertiesPage.displayPropertiesPage.PropertyGrdiEx1.SelectedObject, TableProperties.FieldProperties)
        End Function

        ' On the Databases view, the field's property typed in its grid (Enter): the grid's error text, or Nothing.
        Public Function TypeFieldProperty(table As String, field As String, label As String, text As String) As String
            SelectField(table, field)
            Return DesignerWindow.TypeInGrid(TableProperties.TablePropertiesPage.displayPropertiesPage.PropertyGrdiEx1, label, text)
        End Function

        ' The field's Text box columns and Required as its grid shows them, after File > Close and File > Open of the folder.
        Public Function FieldPropertiesReopened(folder As String, table As String, field As String) As String()
            MainForm.Instance.miFile_CloseApplication.PerformClick()
            OpenApplication(folder)
            Dim shown As TableProperties.FieldProperties = SelectField(table, field)
            Return {shown.TextBoxColumns, shown.Required}
        End Function

        ' The Databases view: the table's field selected, on its Formula tab the formula ("category\node") checked and given
        ' its text, and File > Save (when enabled, as a user can click it).
        Public Sub FieldFormula(table As String, field As String, formula As String, text As String)
            SelectField(table, field)
            Dim tab As FormulaTabInDatabasesTab = WorkAreaManager.FormulaTabInsideDatabasesTab
            Dim node As TreeNode = SecurityAndQueryTests.SecuritySession.Flat(tab.treeView).First(Function(n) n.FullPath = formula)
            node.Checked = True
            CType(node.Tag, GenericDatabaseFormulaPanel).tbFormula.Document.Text = text
            If MainForm.Instance.miFile_Save.Enabled Then MainForm.Instance.miFile_Save.PerformClick()
        End Sub

        ' Build > Rebuild All (past its build limit, as BuildSession builds), then on the web server each page read and
        ' each form saved (BuildSession.Saved): the build's message and errors, then the pages.
        Public Function RebuildAllAndServe(pages As String(), forms As String()) As String()
            Dim dialog As GalvaVik.Designer.BuildStatusDialog = Build(New GalvaVik.Designer.BuildStatusDialog(False, True, False, False, Nothing, GalvaVik.Designer.DesignerSettings.Current.UsePreCompilation, Nothing, False))
            Dim served As New List(Of String)({dialog.lblProgressMessage.Text & String.Join(Environment.NewLine, dialog._errors.Cast(Of String)())})
            OnWebServer(Sub()
                            served.AddRange(pages.Select(Function(page) BuildSession.Served("http://localhost:" & MainForm.Instance.PortNumber & "/" & page)))
                            served.AddRange(forms.SelectMany(AddressOf BuildSession.Saved))
                        End Sub)
            dialog.btnClose.PerformClick()
            Return served.ToArray()
        End Function

        ' Tools > Configure Start Page (activated as a window manager would): another page as start page, OK; returns it.
        Public Function ChangeStartPage() As String
            Dim chosen As String = Nothing
            WaitFor(Function() ExplorerNodes().Any(Function(n) n.StartsWith("Presentation Layer (Pages)/Products/")), 60)
            ModalDialogs.Drive(Of ConfigureStartPageDialog)(AddressOf MainForm.Instance.miTools_ConfigureStartPage.PerformClick,
                Sub(d)
                    ' What a window manager raises when the dialog is shown (Activated fills the dialog's lists).
                    Activate(d)
                    Dim taken As String() = {d.cmbStartPage.Text, d.cmbErrorPage.Text, d.cmbForbiddenPage.Text, d.cmbSignInPage.Text, d.cmbSignOutPage.Text}
                    chosen = d.cmbStartPage.Items.Cast(Of Object)().Select(Function(i) d.cmbStartPage.GetItemText(i)).Last(Function(t) Not taken.Contains(t))
                    d.cmbStartPage.Text = chosen
                    d.btnOk.PerformClick()
                End Sub,
                Sub(d) d.Close())
            Return chosen
        End Function

        ' Tools > Configure Application: the named option (in the grid's tables) is given the value, OK.
        Public Sub ConfigureApplication(name As String, value As String)
            ModalDialogs.Drive(Of AppWizardOptionsDialog)(AddressOf MainForm.Instance.miTools_ApplicationOptions.PerformClick,
                Sub(d)
                    Dim find As Func(Of GalvaVik.Designer.PropertyTable, GalvaVik.Designer.PropertySpec) = Nothing
                    find = Function(table) table.Properties.Cast(Of GalvaVik.Designer.PropertySpec)().Select(
                               Function(p) If(p.Name = name, p, If(TypeOf p.Value Is GalvaVik.Designer.PropertyTable, find(CType(p.Value, GalvaVik.Designer.PropertyTable)), Nothing))).FirstOrDefault(Function(p) p IsNot Nothing)
                    find(CType(d.gridControl.SelectedObject, GalvaVik.Designer.PropertyTable)).Value = value
                    d.btnOk.PerformClick()
                End Sub,
                Sub(d) d.Close())
        End Sub

        ' Configure Menu (Application Explorer's menu on the application's menu panel): the menu editor inserts a menu item
        ' to the page, OK.
        Public Sub InsertMenuItem(text As String, page As String)
            Dim pages As TreeNode = DesignerWindow.AllControls(MainForm.Instance.objTreeView).OfType(Of TreeView)().SelectMany(Function(t) t.Nodes.Cast(Of TreeNode)()).First(Function(n) n.Text = "Presentation Layer (Pages)")
            Dim menu As TreeNode = pages.Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = "Menu Panels").Nodes(0)
            menu.TreeView.SelectedNode = menu
            DesignerWindow.Pump(1)
            ModalDialogs.Drive(Of Dialogs.MenuEditorDialog)(AddressOf MainForm.Instance.objTreeView.miConfigure.PerformClick,
                Sub(d)
                    ModalDialogs.Drive(Of AddEditMenuItem)(AddressOf d.btnInsert.PerformClick,
                        Sub(item)
                            item.txtMenuName.Text = text
                            item.txtRedirectURL.Text = page
                            item.btnOK.PerformClick()
                        End Sub,
                        Sub(item) item.Close())
                    d.btnOk.PerformClick()
                End Sub,
                Sub(d) d.Close())
        End Sub

        ' Help > Code Docs on the application built (Rebuild All, begun past its build limit), with no node selected:
        ' returns the viewer's tree nodes, and each layer's once the layer is double-clicked in a viewer opened again
        ' ("layer/parent/node"), with the heading of its tree ("layer: heading"); last the viewer's nodes with the page of
        ' Application Explorer selected ("page/parent/node").
        Public Function CodeDocs(page As String) As String()
            Build(New GalvaVik.Designer.BuildStatusDialog(False, True, False, False, Nothing, GalvaVik.Designer.DesignerSettings.Current.UsePreCompilation, Nothing, False))
            Dim names As New List(Of String)
            For Each layer As String In {Nothing, "Presentation Layer...", "Business Layer...", "Data Access Layer...", page}
                Dim tree As GalvaVik.DesignerUI.DesignerTreeView = MainForm.Instance.objTreeView
                tree.SelectedNode = If(layer = page, tree.FindNodeByNodePath("Presentation Layer (Pages)\" & page), Nothing)
                MainForm.Instance.miCustomize_CodeTelescope.PerformClick()
                DesignerWindow.Pump(2)
                Dim viewer As Form = Application.OpenForms.OfType(Of CodeDocDialog)().FirstOrDefault()
                If viewer Is Nothing Then Return {}
                Dim view As TreeView = viewer.Controls.Find("TreeView1", True).OfType(Of TreeView)().First()
                If layer IsNot Nothing AndAlso layer <> page Then
                    view.SelectedNode = view.Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = layer)
                    GetType(Control).GetMethod("OnDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(view, {EventArgs.Empty})
                    WaitFor(Function() view.Nodes.Count > 0 AndAlso view.Nodes(0).Text.StartsWith("...") AndAlso view.Nodes(0).Nodes.Count > 0, 10)
                    names.Add(layer & ": " & DesignerWindow.AllControls(viewer).OfType(Of GalvaVik.DesignerUI.codeTelescopeUserControl)().First().lblTreeView.Text)
                End If
                names.AddRange(NodePaths(view.Nodes, If(layer Is Nothing, "", layer & "/")))
                viewer.Close()
            Next
            Return names.ToArray()
        End Function

        ' Help > Code Docs zoomed into the Data Access Layer (double-clicked there), the table's node under Tables selected:
        ' the document the viewer's browser was given, transformed by the stylesheet it names, as a browser shows it.
        Public Function TableCodeDocs(table As String) As String
            MainForm.Instance.objTreeView.SelectedNode = Nothing
            MainForm.Instance.miCustomize_CodeTelescope.PerformClick()
            DesignerWindow.Pump(2)
            Dim viewer As Form = Application.OpenForms.OfType(Of CodeDocDialog)().First()
            Dim view As TreeView = viewer.Controls.Find("TreeView1", True).OfType(Of TreeView)().First()
            view.SelectedNode = view.Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = "Data Access Layer...")
            GetType(Control).GetMethod("OnDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(view, {EventArgs.Empty})
            WaitFor(Function() view.Nodes.Count > 0 AndAlso view.Nodes(0).Text.StartsWith("...") AndAlso view.Nodes(0).Nodes.Count > 0, 10)
            Dim nodes As New List(Of TreeNode)
            Dim add As Action(Of TreeNodeCollection) = Nothing
            add = Sub(children)
                      For Each n As TreeNode In children
                          nodes.Add(n)
                          add(n.Nodes)
                      Next
                  End Sub
            add(view.Nodes)
            view.SelectedNode = nodes.First(Function(n) n.Text = table AndAlso n.Parent IsNot Nothing AndAlso n.Parent.Text = "Tables")
            DesignerWindow.Pump(1)
            Dim browser As AxSHDocVw.AxWebBrowser = DesignerWindow.AllControls(viewer).OfType(Of AxSHDocVw.AxWebBrowser)().First()
            viewer.Close()
            Dim shown As New XmlDocument()
            shown.LoadXml(browser.DocumentText.TrimStart(ChrW(&HFEFF)))
            Dim stylesheet As XmlNode = shown.SelectSingleNode("processing-instruction('xml-stylesheet')")
            If stylesheet Is Nothing Then Return browser.LocationURL & ": " & browser.DocumentText
            Dim transform As New Xml.Xsl.XslCompiledTransform()
            transform.Load(Text.RegularExpressions.Regex.Match(stylesheet.Value, "href=""([^""]*)""").Groups(1).Value)
            Using page As New StringWriter()
                transform.Transform(shown, Nothing, page)
                Return page.ToString()
            End Using
        End Function

        ' The toolbar's Code Docs with no node of Application Explorer selected: the caption of the viewer it opens.
        Public Function ToolbarCodeDocsCaption() As String
            MainForm.Instance.objTreeView.SelectedNode = Nothing
            MainForm.Instance.tbbDocumentation.PerformClick()
            DesignerWindow.Pump(2)
            Dim viewer As Form = Application.OpenForms.OfType(Of CodeDocDialog)().First()
            Dim caption As String = viewer.Text
            viewer.Close()
            Return caption
        End Function
    End Class

    ' Runs the check on a session open on a copy of the fixture's application, in a folder of the job's own.
    Private Shared Sub OnCopy(job As String, check As Action(Of ToolsSession, String))
        OnCopy(Of ToolsSession)(job, check)
    End Sub

    ' The view chosen, kept in the designer's settings, is put back after.
    Friend Shared Sub OnCopy(Of T As ToolsSession)(job As String, check As Action(Of T, String))
        Dim folder As String = DesignerFixture.CopyApplication(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "tools-apps", job, DesignerFixture.AppName))
        Dim settings As String = Path.Combine(DesignerInstall.Root(), "Designer", "Designer.config")
        Dim kept As String = File.ReadAllText(settings)
        Try
            DesignerInstall.Run(Function(tools As T)
                                    tools.Start()
                                    Assert.True(tools.OpenApplication(folder), String.Join(Environment.NewLine, tools.Messages))
                                    check(tools, folder)
                                    Return True
                                End Function)
        Finally
            File.WriteAllText(settings, kept)
        End Try
    End Sub

    Friend Shared Function WebConfig(folder As String) As XmlDocument
        Dim doc As New XmlDocument()
        doc.Load(Path.Combine(folder, "Web.config"))
        Return doc
    End Function

    Friend Shared Function AppSetting(folder As String, key As String) As String
        Dim node As XmlNode = WebConfig(folder).SelectSingleNode("/configuration/appSettings/add[@key='" & key & "']/@value")
        Return If(node Is Nothing, Nothing, node.Value)
    End Function

    <Fact>
    Public Sub AssemblyInformationViewStateAndTracingAreWritten()
        OnCopy("build",
            Sub(tools, folder)
                tools.EditAssemblyInfo("1.300.0", "2.1.*", "Tools Test")
                Assert.Contains(tools.Messages, Function(m) m.StartsWith("Invalid Version String"))
                Dim info As String = File.ReadAllText(Directory.GetFiles(folder, "AssemblyInfo.*", SearchOption.AllDirectories).Single())
                Assert.Contains("AssemblyVersion(""2.1.*"")", info)
                Assert.Contains("AssemblyProduct(""Tools Test"")", info)
                Assert.Contains("AssemblyCompany(""Tools Test Company"")", info)
                Assert.Contains("AssemblyDescription(""Tools Test Description"")", info)
                Assert.Contains("AssemblyTrademark(""Tools Test Trademark"")", info)

                Assert.True(tools.ViewStateInSession())
                Assert.Equal("Session", AppSetting(folder, "ViewStateLocation"))

                tools.TraceAndLog()
                Dim trace As XmlElement = CType(WebConfig(folder).SelectSingleNode("/configuration/system.web/trace"), XmlElement)
                Assert.Equal({"true", "false"}, {trace.GetAttribute("enabled"), trace.GetAttribute("localOnly")})
                Assert.Equal({"true", "true"}, {AppSetting(folder, "TraceDatabaseCommands"), AppSetting(folder, "LogDatabaseCommands")})
            End Sub)
    End Sub

    <Fact>
    Public Sub EmailSettingsAreRefusedWithoutTheFeatureAndReadBack()
        OnCopy("email",
            Sub(tools, folder)
                Dim before As String = WebConfig(folder).OuterXml
                Assert.False(String.IsNullOrEmpty(tools.EmailRefused("mail.localhost", "2525", "app@localhost")))
                Assert.Equal(before, WebConfig(folder).OuterXml)
                Dim shown As String() = tools.EmailWrittenAndShown("mail.localhost", "2525", "app@localhost")
                Dim network As XmlElement = CType(WebConfig(folder).SelectSingleNode("/configuration/system.net/mailSettings/smtp[@from='app@localhost']/network"), XmlElement)
                Assert.Equal({"mail.localhost", "2525"}, {network.GetAttribute("host"), network.GetAttribute("port")})
                Assert.Equal({"mail.localhost", "2525", "app@localhost", "True"}, shown)
            End Sub)
    End Sub

    ' The Batch Wizard's global WHERE clauses (Price > 3, Quantity > 1) and its formulas (= 8 for Quantity when
    ' inserting, quoted texts for City when reading and when updating) are saved in Web.config and reach the rebuilt data access: the table
    ' pages list only the rows the clauses pass, the customers with the City the formula gives, and an order added with
    ' Quantity left empty is saved with 8, the customer's Edit page shows the City the formula when reading gives; Price's own
    ' formula when inserting, typed with its "=" on the Databases view's Formula tab and saved by File > Save with the
    ' field chosen (with one "=": the tab put another before it), gives a product added without a price its value, and
    ' the City formula when updating refuses a customer's save with its text. With the clauses' Apply unchecked and a
    ' rebuild, every row is listed again.
    <Fact>
    Public Sub BatchWizardWhereClausesAndFormulasReachTheBuiltApplication()
        Dim last As Object = Nothing
        Dim sql As Func(Of String, Object) = Function(text)
                                                 Using cn As New MySql.Data.MySqlClient.MySqlConnection(DesignerFixture.Database())
                                                     cn.Open()
                                                     Dim command As New MySql.Data.MySqlClient.MySqlCommand(text, cn)
                                                     command.Parameters.AddWithValue("@last", last)
                                                     Return command.ExecuteScalar()
                                                 End Using
                                             End Function
        OnCopy(Of ToolsSession)("batch",
            Sub(tools, folder)
                last = sql("SELECT MAX(OrderID) FROM Orders")
                Try
                    tools.FieldFormula("Products", "Price", "Initialize when\Inserting", "= 9.5")
                    Assert.Contains("<insertingRecordFormula>= 9.5</insertingRecordFormula>", File.ReadAllText(Path.Combine(folder, "App_Code", "Data Access Layer", "Products.xml")))
                    tools.Batch({"Price|is greater than|3", "Quantity|is greater than|1"}, {"Step2|Quantity|Inserting|= 8", "Step2|City|Reading|""Tromso""", "Step3|City|Updating|""Cities are fixed"""})
                    Assert.Contains(tools.Messages, Function(m) m.StartsWith("Invalid Column Name"))
                    Dim config As XmlNode = WebConfig(folder).SelectSingleNode("/configuration/DataAccessLayerWhereClause")
                    Assert.Equal({"true", "true"}, config.SelectNodes("WhereClauses/WhereClause/Apply").Cast(Of XmlNode)().Select(Function(n) n.InnerText))
                    Assert.True(config.SelectSingleNode("Formulas/Formula[ColumnName='Quantity' and Event='Initialize when inserting' and Value='8']") IsNot Nothing, config.OuterXml & String.Join(Environment.NewLine, tools.Messages))
                    Dim served As String() = tools.RebuildAllAndServe({"Products/Show-Products-Table.aspx", "Customers/Show-Customers-Table.aspx"}, {"Orders/Add-Orders.aspx|2|2||", "Products/Add-Products.aspx|Pencil|", "Customers/Edit-Customers.aspx?Customers=1|Ann|Narvik"})
                    Dim shown As String = String.Join(Environment.NewLine, served)
                    Assert.True(served(0) = "Finished." AndAlso served(1).Contains("<td>Pad</td>") AndAlso Not served(1).Contains("<td>Pen</td>"), shown)
                    Dim added As String = CStr(sql("SELECT CONCAT(OrderID, ',', Quantity) FROM Orders WHERE OrderID > @last"))
                    Assert.True(added IsNot Nothing AndAlso added.EndsWith(",8"), shown)
                    Assert.True(served(4).Contains("<td>1</td><td>1</td><td>1</td><td>3</td>") AndAlso served(4).Contains("<td>" & added.Split(","c)(0) & "</td><td>2</td><td>2</td><td>8</td>") AndAlso
                                Not served(4).Contains("<td>2</td><td>2</td><td>2</td><td>1</td>"), shown)
                    Assert.True(served(2).Contains("<td>Bob</td><td>Tromso</td>") AndAlso Not served(2).Contains("Bergen"), shown)
                    ' The field's own formula initializes its column as well.
                    Assert.Equal(9.5D, CDec(sql("SELECT Price FROM Products WHERE Name = 'Pencil'")))
                    ' The Edit page shows the City read by the formula; a validation formula's message refuses the save.
                    Assert.True(served(7).Contains("value=""Tromso""") AndAlso served(8).Contains("Cities are fixed") AndAlso CStr(sql("SELECT City FROM Customers WHERE CustomerID = 1")) = "Oslo", shown)
                    tools.Batch(Nothing, {})
                    Assert.Equal({"false", "false"}, WebConfig(folder).SelectNodes("/configuration/DataAccessLayerWhereClause/WhereClauses/WhereClause/Apply").Cast(Of XmlNode)().Select(Function(n) n.InnerText))
                    served = tools.RebuildAllAndServe({"Products/Show-Products-Table.aspx"}, {})
                    Assert.True(served(0) = "Finished." AndAlso served(1).Contains("<td>Pad</td>") AndAlso served(1).Contains("<td>Pen</td>"), String.Join(Environment.NewLine, served))
                Finally
                    sql("DELETE FROM Orders WHERE OrderID > @last")
                    sql("DELETE FROM Products WHERE Name = 'Pencil'")
                End Try
            End Sub)
    End Sub

    ' On the Databases view, a field's Text box columns typed as 5000 is refused with its message (the designer sets
    ' its largest, 1024); typed as 30, and Required as Yes, both are saved in the table's definition and shown again after
    ' File > Close and Open. Rebuild All gives the field's input on the served Add and Edit pages 30 columns, and another
    ' field's the Text box columns its grid shows.
    <Fact>
    Public Sub TypedFieldPropertiesAreSavedInTheTableDefinition()
        OnCopy("field-properties",
            Sub(tools, folder)
                Dim definition As String = Path.Combine(folder, "App_Code", "Data Access Layer", "Customers.xml")
                Assert.Null(tools.TypeFieldProperty("Customers", "City", "Text box columns", "5000"))
                Assert.Contains(tools.Messages, Function(m) m.StartsWith("Value Too Large For Web Browser"))
                Assert.DoesNotContain("5000", File.ReadAllText(definition))
                Assert.Null(tools.TypeFieldProperty("Customers", "City", "Text box columns", "30"))
                Assert.Null(tools.TypeFieldProperty("Customers", "City", "Required", "Yes"))
                Dim saved As New XmlDocument()
                saved.Load(definition)
                Dim city As XmlElement = CType(saved.SelectSingleNode("//Column[columnName='City']"), XmlElement)
                Assert.Equal({"30", "Y"}, {city("columnVisibleWidth").InnerText, city.GetAttribute("columnRequired")})
                Assert.Equal({"30", "Yes"}, tools.FieldPropertiesReopened(folder, "Customers", "City"))
                Dim name As String = tools.FieldPropertiesReopened(folder, "Customers", "Name")(0)
                Dim served As String() = tools.RebuildAllAndServe({"Customers/Add-Customers.aspx", "Customers/Edit-Customers.aspx?Customers=1"}, {})
                ' The inputs are Value0 to Value2 in the table's order (CustomerID, Name, City): the size of one.
                Dim size As Func(Of String, String, String) = Function(page, input) Text.RegularExpressions.Regex.Match(Text.RegularExpressions.Regex.Match(page, "<input [^>]*_" & input & """[^>]*>").Value, " size=""(\d+)""").Groups(1).Value
                Assert.True(served(0) = "Finished." AndAlso name <> "" AndAlso served.Skip(1).All(Function(page) size(page, "Value2") = "30" AndAlso size(page, "Value1") = name), String.Join(Environment.NewLine, served))
            End Sub)
    End Sub

    ' On the Databases view, Products.Price's Display format typed as #,##0.000, Customers.City's Exclude from page
    ' as Yes and Products.Name's Permitted values as the designer's message asks for them ('a' , 'b'). Rebuild All: the
    ' Products table and Show pages give the prices with three decimals; City is on none of the Customers pages and a
    ' customer added without it is saved; the Add Products page takes "Good part" and refuses "Other part".
    <Fact>
    Public Sub FieldDisplayFormatExclusionAndPermittedValuesReachTheBuiltPages()
        OnCopy("field-display",
            Sub(tools, folder)
                Try
                    Assert.Null(tools.TypeFieldProperty("Products", "Price", "Display format", "#,##0.000"))
                    Assert.Null(tools.TypeFieldProperty("Customers", "City", "Exclude from page", "Yes"))
                    Assert.Null(tools.TypeFieldProperty("Products", "Name", "Permitted values", "'Pen' , 'Pad' , 'Good part'"))
                    Dim served As String() = tools.RebuildAllAndServe({"Products/Show-Products-Table.aspx", "Products/Show-Products.aspx?Products=1", "Customers/Show-Customers-Table.aspx", "Customers/Show-Customers.aspx?Customers=1", "Customers/Edit-Customers.aspx?Customers=1"},
                                                                      {"Customers/Add-Customers.aspx|Cyd", "Products/Add-Products.aspx|Good part|1", "Products/Add-Products.aspx|Other part|1"})
                    Dim shown As String = String.Join(Environment.NewLine, served)
                    Assert.True(served(0) = "Finished." AndAlso served(1).Contains("<td>2.500</td>") AndAlso served(1).Contains("<td>4.000</td>") AndAlso served(2).Contains("<td>2.500</td>"), shown)
                    Assert.True(served(3).Contains("<td>Ann</td>") AndAlso served.Skip(3).Take(4).All(Function(page) Not page.Contains(">City<") AndAlso Not page.Contains("Oslo")) AndAlso served(7).Contains("Show-Customers-Table") AndAlso served(7).Contains("<td>Cyd</td>"), shown)
                    Assert.True(served(9).Contains("Show-Products-Table") AndAlso served(9).Contains("<td>Good part</td>") AndAlso served(11).Contains("is not valid"), shown)
                Finally
                    BaseClassesDatabaseTests.ExecuteOn(DesignerFixture.Database(), "DELETE FROM Customers WHERE Name = 'Cyd'", "DELETE FROM Products WHERE Name IN ('Good part', 'Other part')")
                End Try
            End Sub)
    End Sub

    <Fact>
    Public Sub StartPageIsSavedWithTheMobileTabHidden()
        OnCopy("start-page",
            Sub(tools, folder)
                Dim chosen As String = tools.ChangeStartPage()
                Assert.Equal(chosen, AppSetting(folder, "DefaultPageUrl"))
            End Sub)
    End Sub

    <Fact>
    Public Sub ConfigureApplicationSavesAChangedOption()
        OnCopy("options",
            Sub(tools, folder)
                tools.ConfigureApplication("EncryptURL", "true")
                Dim info As New XmlDocument()
                info.Load(Path.Combine(folder, "AppInfo.xml"))
                Assert.Equal("true", info.SelectSingleNode("//optiongroup[@name='GeneralAppOptions']/optiongroup[@name='Security']/option[@name='EncryptURL']/value").InnerText)
                Assert.Equal("true", AppSetting(folder, "URLParametersEncrypted"))
                ' OK also keeps the options as the page style's own: put back for the tests that follow.
                tools.ConfigureApplication("EncryptURL", "false")
                Assert.Equal("false", AppSetting(folder, "URLParametersEncrypted"))
            End Sub)
    End Sub

    <Fact>
    Public Sub ConfigureMenuWritesAnInsertedItemToTheMenuFile()
        OnCopy("menu",
            Sub(tools, folder)
                Dim pages As Func(Of String()) =
                    Function()
                        Dim menu As New XmlDocument()
                        menu.Load(Path.Combine(folder, "Menu Panels", "Menu.xml"))
                        Dim names As New XmlNamespaceManager(menu.NameTable)
                        names.AddNamespace("cbf", "http://www.galvavik.com/designer")
                        Return menu.SelectNodes("//cbf:ContainedComponent[substring(cbf:Name, string-length(cbf:Name) - 7) = 'MenuItem']/cbf:PassthroughAttributes/cbf:Attribute[cbf:Name='Button-RedirectURL']/cbf:Value", names).Cast(Of XmlNode)().Select(Function(n) n.InnerText).ToArray()
                    End Function
                Dim before As String() = pages()
                Assert.NotEmpty(before)
                tools.InsertMenuItem("Products", "../Products/Show-Products-Table.aspx")
                Assert.Equal(before.Concat({"../Products/Show-Products-Table.aspx"}).OrderBy(Function(p) p), pages().OrderBy(Function(p) p))
            End Sub)
    End Sub

    <Fact>
    Public Sub CodeDocsOpenTheLayersOfABuiltApplicationAndASelectedPage()
        OnCopy("code-docs",
            Sub(tools, folder)
                Dim layers As String() = tools.CodeDocs("Customers\Show-Customers.aspx")
                Assert.Contains(layers, Function(n) n.StartsWith("Presentation Layer"))
                Assert.Contains(layers, Function(n) n.StartsWith("Data Access Layer"))
                ' Zoomed in, the presentation layer lists the pages under their tables' folders, the business layer each
                ' table's classes, the data access layer the application's tables under their connection with their
                ' classes, each under its heading.
                Assert.Contains("Presentation Layer.../...Presentation Layer/Customers/Show-Customers.aspx...", layers)
                Assert.Contains("Presentation Layer.../...Presentation Layer/Orders/Edit-Orders.aspx...", layers)
                Assert.Contains("Business Layer...: Classes", layers)
                Assert.Contains("Business Layer.../...Business Layer/Customers/CustomersRecord", layers)
                Assert.Contains("Data Access Layer...: Tables and Views", layers)
                Assert.Contains(layers, Function(n) n.StartsWith("Data Access Layer.../...Data Access Layer/") AndAlso n.EndsWith("/Tables/Customers/CustomersSqlTable"))
                ' With a page selected, the viewer opens on its classes.
                Assert.Contains("Customers\Show-Customers.aspx/...Classes/Show_Customers (Page Class)", layers)
                ' A table's node shows the table's fields.
                Dim fields As String = tools.TableCodeDocs("Customers")
                Assert.True({"<td>CustomerID</td>", "<td>Name</td>", "<td>City</td>"}.All(Function(f) fields.Contains(f)), fields)
            End Sub)
    End Sub

    <Fact>
    Public Sub ToolbarCodeDocsOpensWithNoNodeSelected()
        OnCopy("code-docs-toolbar",
            Sub(tools, folder)
                Assert.Equal("Code Documentation Viewer", tools.ToolbarCodeDocsCaption())
            End Sub)
    End Sub

End Class
