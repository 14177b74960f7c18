Imports System.IO
Imports System.Windows.Forms
Imports GalvaVik.DesignerUI
Imports GalvaVik.DesignerUI.Main

' D13, D16, D19: application security, the Security Wizard and the query dialogs on a copy of the fixture's application
' (ToolsDialogsTests.OnCopy), each through its menu item or handler; the results are read in the application's files
' and in the dialogs the job shows.
<Collection("WinForms")>
Public Class SecurityAndQueryTests

    Public Class SecuritySession
        Inherits ToolsDialogsTests.ToolsSession

        ' Tools > Security Wizard: Next from the introduction, role-based security chosen on the type step; returns
        ' whether Next is enabled then, the step Next leads to, the AuthenticationType the web.config holds on it and the
        ' tables the users step offers; there Customers is the users table, on the roles step Orders the roles table, and
        ' the pages step (returned, with the number of pages its grid lists) is finished. A step shown again (refused)
        ' closes the dialog.
        Public Function RoleBasedSecurity(folder As String) As String()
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
                            Choose(users.tblDBGroup.cmbTable, "Customers")
                            users.cmbUserIDField.Text = "CustomerID"
                            users.cmbUserNameField.Text = "Name"
                            users.cmbPasswordField.Text = "City"
                            CType(wizard.WizardNextButton, Button).PerformClick()
                        Case "Step2"
                            Dim roles As RolesTableStep = CType(wizard.CurrentStep, RolesTableStep)
                            Choose(roles.tblDBGroup.cmbTable, "Orders")
                            roles.cmbUserIDField.Text = "CustomerID"
                            roles.cmbRoleIDField.Text = "ProductID"
                            CType(wizard.WizardNextButton, Button).PerformClick()
                        Case Else
                            seen.Add(wizard.CurrentStep.Name)
                            seen.Add(CType(CType(wizard.CurrentStep, PagesSecurityStep).dgPages.DataSource, Data.DataView).Count & " pages")
                            CType(wizard.Controls.Find("finish", True)(0), Button).PerformClick()
                    End Select
                End Sub,
                Sub(d) d.Close(), 60)
            Return seen.ToArray()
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

        ' A tree's nodes, all expanded, depth first.
        Private Shared Function Flat(view As TreeView) As List(Of TreeNode)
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
        ' table and a field are chosen, and on the WHERE step (PageBuilderQueryPanel) the query is renamed and the
        ' virtual primary key prompt opened, then Finish. Returns the panel's query name before and after the rename, the
        ' fields the prompt offers and any error the builder met.
        Public Function NewQuery(taken As String, name As String, renamed As String, table As String) As String()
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
                            fields.tvLeft.SelectedNode = Flat(fields.tvLeft).First(Function(n) n.Text.EndsWith("ID"))
                            fields.btnAdd.PerformClick()
                        End If
                        CType(wizard.Controls.Find("next", True)(0), Button).PerformClick()
                        Return
                    End If
                    seen.Add(panel.lblQueryName.Text)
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
    End Class

    ' D19: Next goes on once role-based security is chosen (the path SetPath sets), the type is in the web.config at
    ' once, and the users step lists the application's tables (RichListItem shows them through the naming policy) by
    ' the unique names its check asks for; the pages step lists the application's pages; Finish writes the role
    ' management to the web.config and marks the users and roles tables with their fields in their definitions.
    <Fact>
    Public Sub SecurityWizardFinishesRoleBasedSecurity()
        ToolsDialogsTests.OnCopy(Of SecuritySession)("security-wizard",
            Sub(tools, folder)
                Assert.Equal({"True", "Step1", "ProprietorySecurity", "<Please select a table>,Customers,OrderNotes,Orders,Products", "Step3", "12 pages"}, tools.RoleBasedSecurity(folder))
                Assert.Equal("ProprietoryRoles", ToolsDialogsTests.AppSetting(folder, "RoleManagement"))
                Dim tables As String = Path.Combine(folder, "App_Code", "Data Access Layer")
                Assert.Contains("<IsUserTable>Y</IsUserTable>", File.ReadAllText(Path.Combine(tables, "Customers.xml")))
                Assert.Contains("<UserUserNameField>Name</UserUserNameField>", File.ReadAllText(Path.Combine(tables, "Customers.xml")))
                Assert.Contains("<RoleRoleID>ProductID</RoleRoleID>", File.ReadAllText(Path.Combine(tables, "Orders.xml")))
            End Sub)
    End Sub

    ' D13
    <Fact>
    Public Sub SecuritySwitchesBothWaysFromMenuAndToolbar()
        ToolsDialogsTests.OnCopy(Of SecuritySession)("security",
            Sub(tools, folder)
                Assert.Equal({"True", "False", "True", "False"}, tools.SwitchSecurity(folder))
            End Sub)
    End Sub

    ' D16: NewQueryDialog refuses a table's name with its message and stays open; the query builder's WHERE step renames
    ' the query and its virtual primary key prompt lists the chosen table's fields; Finish writes the query's definition
    ' into the application's Data Access Layer, the chosen key column with its implicit key to the table.
    <Fact>
    Public Sub NewQueryChecksItsNameAndTheBuilderRenamesIt()
        ToolsDialogsTests.OnCopy(Of SecuritySession)("query",
            Sub(tools, folder)
                Assert.Equal({"CustomerQuery", "RenamedQuery", "Customers.CustomerID,Customers.Name,Customers.City"},
                             tools.NewQuery("Customers", "CustomerQuery", "RenamedQuery", "Customers"))
                Assert.Contains(tools.Messages, Function(m) m = "Duplicate Name: There is already a table or view named 'Customers' in this application.")
                Dim query As New Xml.XmlDocument()
                query.Load(Path.Combine(folder, "App_Code", "Data Access Layer", "RenamedQuery.xml"))
                Assert.Equal({"VIRTUAL", "RenamedQuery", "CustomerID", "Customers"},
                             {"/XMLDefinition/@Type", "/XMLDefinition/TableName", "//Column/columnName", "//Column//columnFKTable"}.Select(Function(x) query.SelectSingleNode(x).InnerText))
            End Sub)
    End Sub

End Class
