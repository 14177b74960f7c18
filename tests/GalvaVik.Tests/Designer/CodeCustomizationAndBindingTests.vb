Imports System.Windows.Forms
Imports GalvaVik.DesignerUI
Imports GalvaVik.DesignerUI.Main

' On a copy of the fixture's application (DesignerFixture): Tools > Code Customization on a built page; the
' binding wizard on a page's component, opened from the layout editor's property sheet.
<Collection("WinForms")>
Public Class CodeCustomizationAndBindingTests

    Public Class CustomizationSession
        Inherits BuildSession

        ' Tools > Code Customization Wizard on the page: returns the customization the wizard's tree selects, then Finish
        ' is pressed (refused without the CodeCustomization licence feature) and the wizard goes on past that check as
        ' Finish does; last the file it changed, then saved (File > Save).
        Public Function CustomizePage(pageFolder As String, page As String) As String()
            SelectPage(pageFolder, page)
            Dim seen As New List(Of String)
            ' The refusal is its own dialog, closed as its user would.
            Dim closer As Timer = ClosingRefusals(AddressOf seen.Add)
            ModalDialogs.Drive(Of CustomizationWizardDialog)(AddressOf MainForm.Instance.miCustomize_CodeCustomizationWizard.PerformClick,
                Sub(d)
                    Dim wizard As CustomizationWizard = d.CurrentWizard
                    wizard.Controls.Find("next", True).OfType(Of Button)().First().PerformClick()
                    seen.Add(wizard._customizationSelectionStep.tvCustomizationTree.SelectedNode.FullPath)
                    wizard.Controls.Find("next", True).OfType(Of Button)().First().PerformClick()
                    wizard.Controls.Find("finish", True).OfType(Of Button)().First().PerformClick()
                    Dim primary As String = ""
                    CustomizationWizard.PerformVariableSubstitutions(wizard._parameterSubsitutionStep.SubstitutionBindings, primary)
                    seen.Add(CStr(GetType(CustomizationWizard).GetMethod("InsertCustomizationsIntoSafeCode", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(wizard, {primary})))
                    seen.Add(wizard.GetCustomizedFileName)
                End Sub,
                Sub(d) d.Close())
            closer.Stop()
            ' The code shown in the code tab is saved as its user saves it (File > Save).
            MainForm.Instance.miFile_Save.PerformClick()
            DesignerWindow.Pump(1)
            Return seen.ToArray()
        End Function

        ' The page selected in Application Explorer, its code file changed in another editor (as after Tools > Launch Visual
        ' Studio), then Build > Rebuild All (its save, then the edition's build limit) and the build begun past the limit:
        ' what it shows.
        Public Function ChangeOutsideAndRebuild(pageFolder As String, page As String, file As String, text As String) As String()
            SelectPage(pageFolder, page)
            IO.File.WriteAllText(file, text)
            MainForm.Instance.miBuild_RebuildAll.PerformClick()
            DesignerWindow.Pump(1)
            Return Shown(Build(New GalvaVik.Designer.BuildStatusDialog(False, True, False, False, Nothing, GalvaVik.Designer.DesignerSettings.Current.UsePreCompilation, Nothing, False)))
        End Function
    End Class

    <Fact>
    Public Sub CodeCustomizationGoesIntoTheBuiltPageCode()
        Dim folder As String = DesignerFixture.CopyApplication(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "tools-apps", "customization", DesignerFixture.AppName))
        DesignerInstall.Run(Function(tools As CustomizationSession)
                                Dim built As String() = tools.RebuildAll(folder, False)
                                Assert.True(built(0) = "Finished.", String.Join(Environment.NewLine, built))
                                ' The page's code is given a compile error in another editor before the page is chosen.
                                Dim code As String = Path.Combine(folder, "Customers", "Show-Customers-Table.aspx.cs")
                                File.WriteAllText(code, File.ReadAllText(code).Replace("#region ""Section 1: Place your customizations here.""", "#region ""Section 1: Place your customizations here.""" & vbLf & "        int harbours = ""Narvik"";"))
                                Dim result As String() = tools.CustomizePage("Customers", "Show-Customers-Table")
                                Assert.True(result.Length = 4 AndAlso result(2) = "True", String.Join(Environment.NewLine, result.Concat(tools.Messages)))
                                Assert.Equal({"Page\Set Page Title", "True", Path.Combine(folder, "Customers", "Show-Customers-Table.aspx.cs")}, {result(0), result(2), result(3)})
                                Assert.Contains("CodeCustomization feature is not available", result(1))
                                ' The customization, shown in the code tab, is saved (File > Save) with the code as the designer read it.
                                Dim saved As String = File.ReadAllText(result(3))
                                Assert.True(saved.Contains("public void SetPageTitle(string title)") AndAlso saved.Contains("int harbours = ""Narvik"";"), saved)
                                ' The error mended in another editor, the page still selected: the build uses the mended file and it
                                ' stays so after the build (the designer wrote its own older copy back over it), with the customization.
                                Dim rebuilt As String() = tools.ChangeOutsideAndRebuild("Customers", "Show-Customers-Table", result(3), saved.Replace("int harbours = ""Narvik"";", "string harbours = ""Narvik"";"))
                                Dim after As String = File.ReadAllText(result(3))
                                Assert.True(rebuilt(0) = "Finished." AndAlso after.Contains("string harbours = ""Narvik"";") AndAlso Not after.Contains("int harbours") AndAlso
                                            after.Contains("public void SetPageTitle(string title)"), String.Join(Environment.NewLine, rebuilt) & Environment.NewLine & after)
                                Return True
                            End Function)
    End Sub

    ' On a built copy of the loans application, a line typed into the table page's controls file's
    ' Section 1, the table panel renamed in the property sheet ((ID) LoansTableControl to LoanRows), File > Save and
    ' Rebuild All: "Finished.", the panel's old class in the controls file commented out line by line (the marker went
    ' after each CRLF alone: the file's lines end with LF, only the class's first line was commented and the file no
    ' longer parsed), the typed line kept, and the page served with the panel under its new name.
    <Fact>
    Public Sub RenamedPanelsOldClassIsCommentedOutByTheRebuild()
        Dim folder As String = DesignerFixture.CopyApplication(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "tools-apps", "renamed-panel", DesignerFixture.AppName), DesignerFixture.LoansApplicationFolder())
        Dim first As String() = DesignerInstall.Run(Function(session As BuildSession) session.RebuildAll(folder, False))
        Assert.True(first(0) = "Finished.", String.Join(Environment.NewLine, first))
        Dim controls As String = Path.Combine(folder, "App_Code", "Loans", "Show-Loans-Table.Controls.cs")
        Dim region As String = "#region ""Section 1: Place your customizations here."""
        File.WriteAllText(controls, File.ReadAllText(controls).Replace(region, region & vbLf & "    // Typed before."))
        Dim typed As String() = DesignerInstall.Run(Function(session As PageSession) session.TypedInPropertySheetAndSaved(folder, "Loans", "Show-Loans-Table", "LoansTableControl", "(ID)", "LoanRows"))
        Dim built As String() = DesignerInstall.Run(Function(session As BuildSession) session.RebuildAll(folder, False, "Loans/Show-Loans-Table.aspx"))
        Dim merged As String = File.ReadAllText(controls)
        Dim shown As String = String.Join(Environment.NewLine, typed.Concat(built)) & Environment.NewLine & merged
        Assert.True(built(0) = "Finished." AndAlso built.Last().Contains("id=""ctl00_PageSection_LoanRows_"), shown)
        Assert.True(merged.Contains("    // Typed before.") AndAlso merged.Contains("//public class LoansTableControl : BaseLoansTableControl" & vbLf & "//    {" & vbLf & "//    }"), shown)
    End Sub

    Public Class BindingSession
        Inherits PageSession

        ' The field's label or value (the toolbox's Fields tab, group "Labels for" or "Fields for" the table) dropped on the
        ' panel's first cell, the control made of it chosen in the property sheet's list of the page's controls and its
        ' Configure button pressed; in the binding wizard, act, then OK; with nextField, that field's value dropped first
        ' and, after the dialog closed, chosen and configured the same way (act on it, then Cancel); with label, that field's
        ' label dropped first as it is; last File > Save. The panel is the table page's, or with record the Show record
        ' page's, whose Data source table (read while no control of the panel is chosen: the panel's own property sheet is
        ' shown in its layout) follows the wizard's steps.
        Friend Function ConfigureDropped(folder As String, table As String, group As String, field As String, control As String, act As Func(Of BindingWizard, String), Optional nextField As String = Nothing, Optional record As Boolean = False, Optional label As String = Nothing) As String()
            OpenPanel(folder, table, "Show-" & table & If(record, "", "-Table"), table & If(record, "RecordControl", "TableControl"))
            ' The property sheet shown (View > Properties).
            MainForm.Instance.miView_Property.PerformClick()
            DesignerWindow.Pump(1)
            Dim steps As New List(Of String)
            Dim editor As BlockEditor = MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor
            Dim panelTable As String = Nothing
            If record AndAlso editor.PropertySheet.SelectedControlName = "" Then panelTable = "Data source table " & CStr(DesignerWindow.GridProperty(editor.PropertySheet.propertyGridEx1, "Data source table").Value)
            If label IsNot Nothing Then DropOnFirstCell(editor.FTab.trFields, ToolboxNode(editor.FTab.trFields, "Fields", "Labels for", label))
            If nextField IsNot Nothing Then DropOnFirstCell(editor.FTab.trFields, ToolboxNode(editor.FTab.trFields, "Fields", "Fields for", nextField))
            If Configure(group, field, control, act, steps) AndAlso nextField IsNot Nothing Then Configure(Nothing, nextField, nextField, act, steps)
            If panelTable IsNot Nothing Then steps.Add(panelTable)
            MainForm.Instance.miFile_Save.PerformClick()
            DesignerWindow.Pump(1)
            Return steps.Concat(Messages).ToArray()
        End Function

        ' The table page's panel opened, its control chosen in the property sheet's list (View > Properties) and its Control
        ' type row's "..." pressed: in the binding wizard, its Bindings tab clicked, the Selection binder's Drop-down chosen,
        ' then OK; File > Save. Returns the message boxes and the log.
        Friend Function SelectionAsDropDownAndSave(folder As String, table As String, control As String) As String()
            OpenPanel(folder, table, "Show-" & table & "-Table", table & "TableControl")
            PropertyDialogAndSave(control, "Control type",
                Sub(d)
                    d.tabctrlBinderMain.SelectedTab = d.tabpageBindings
                    GetType(Control).GetMethod("OnMouseDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(d.tabctrlBinderMain, {New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0)})
                    DesignerWindow.AllControls(d).OfType(Of SelectionBinder)().First().rbtnDropDownList.PerformClick()
                    d.btnOK.PerformClick()
                End Sub)
            Return Messages.Concat(_log).ToArray()
        End Function

        ' The table page's panel opened, its Use control's Security row's "..." pressed (View > Properties): in the binding
        ' wizard, its Control Type tab clicked, the type chosen there, then OK; File > Save. Returns the message boxes.
        Friend Function UseTypeAndSave(folder As String, table As String, control As String, type As String) As String()
            OpenPanel(folder, table, "Show-" & table & "-Table", table & "TableControl")
            PropertyDialogAndSave(control, "Security",
                Sub(d)
                    d.tabctrlBinderMain.SelectedTab = d.tabpageControlType
                    GetType(Control).GetMethod("OnMouseDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(d.tabctrlBinderMain, {New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0)})
                    GalvaVik.Designer.BinderUtils.SetSelectedItemValue(DesignerWindow.AllControls(d).OfType(Of UseBinder)().First().cmbType, type, False)
                    d.btnOK.PerformClick()
                End Sub)
            Return Messages.ToArray()
        End Function

        ' One drop (with a group) and Configure of ConfigureDropped (OK for the first control, Cancel for the next); whether
        ' the wizard opened.
        Private Function Configure(group As String, field As String, control As String, act As Func(Of BindingWizard, String), steps As List(Of String)) As Boolean
            Dim editor As BlockEditor = MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor
            Dim first As Boolean = steps.Count = 0
            If group IsNot Nothing Then DropOnFirstCell(editor.FTab.trFields, ToolboxNode(editor.FTab.trFields, "Fields", group, field))
            Dim list As ComboBox = editor.PropertySheet.ControlDropdown
            steps.Add("list " & String.Join("|", list.Items.Cast(Of Object)().Select(Function(i) i.ToString())))
            list.SelectedIndex = list.Items.Cast(Of Object)().ToList().FindIndex(Function(i) i.ToString() = control)
            DesignerWindow.Pump(1)
            Dim button As Button = editor.PropertySheet.Controls.OfType(Of Button)().FirstOrDefault(Function(b) b.Text = "Configure...")
            steps.Add("selected " & editor.PropertySheet.SelectedControlName & ", configure " & If(button Is Nothing, "none", button.Enabled.ToString()))
            If button Is Nothing Then Return False
            Dim opened As Boolean = False
            Drive(Of BindingWizard)(AddressOf button.PerformClick,
                Function() Application.OpenForms.OfType(Of BindingWizard)().FirstOrDefault(),
                Sub(d)
                    opened = True
                    steps.Add(act(d))
                    If first Then d.btnOK.PerformClick() Else d.Close()
                End Sub,
                Sub(d) d.Close())
            Return opened
        End Function
    End Class

    ''' <summary>ConfigureDropped on the table page's panel (Customers' by default; with record the Show record page's) of a copy of the fixture's application
    ''' (tools-apps/copy): the steps seen; saved is the dropped control as the page's file holds it after File > Save.</summary>
    Private Shared Function ConfigureOnCopy(copy As String, group As String, field As String, control As String, act As Func(Of BindingWizard, String), ByRef saved As GalvaVik.Designer.Cdf.ComponentAttributeGroup, Optional nextField As String = Nothing, Optional table As String = "Customers", Optional record As Boolean = False, Optional label As String = Nothing) As String()
        Dim folder As String = DesignerFixture.CopyApplication(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "tools-apps", copy, DesignerFixture.AppName))
        Dim result As String() = DesignerInstall.Run(Function(session As BindingSession) session.ConfigureDropped(folder, table, group, field, control, act, nextField, record, label))
        saved = New GalvaVik.Designer.Cdf.ComponentDefinition(Path.Combine(folder, table, "Show-" & table & If(record, "", "-Table") & ".xml")).GetCompositor(control, False)
        Return result
    End Function

    ' The binding wizard opened by the Configure button of the property sheet on a field's label dropped on a page's
    ' panel in the layout editor shows the label's text on its Display tab; the display style changed there, the label
    ' keeps its table, field and text in the page's file after OK and File > Save.
    <Fact>
    Public Sub BindingWizardChangesTheDisplayStyleOfAFieldLabel()
        Dim label As GalvaVik.Designer.Cdf.ComponentAttributeGroup = Nothing
        Dim result As String() = ConfigureOnCopy("binding", "Labels for", "City", "CityLabel",
            Function(d As BindingWizard)
                Dim styles As FieldLabelStyleBinder = d.tabpageStyles.Controls.OfType(Of FieldLabelStyleBinder)().First()
                styles.rbtnLabel.PerformClick()
                Return d.tabctrlBinderMain.SelectedTab.Title & ": " & styles.txtLabelText.Text
            End Function, label)
        Assert.Equal({"list CityLabel|Filters|PAGE", "selected CityLabel, configure True", "Display: City"}, result.Where(Function(m) Not m.StartsWith("Trial Edition build limit reached")))
        Assert.Equal({"Label", "Customers", "City", "%LANRODEX_DEFAULT%Customers%City"},
                     {label.Type, label.GetPropertyString("InternalUse:Table"), label.GetPropertyString("InternalUse:Field"), label.GetPropertyString("Text")})
    End Sub

    ' A Use control of any type (GEN:USE, a Header) on the table panel, made a Footer on the binding wizard's Control Type
    ' tab (UseTypeAndSave): after OK and File > Save the page's file keeps its event binding that does not name it (New button to table).
    <Fact>
    Public Sub UseControlsNewTypeKeepsThePagesOtherEventBindings()
        Dim folder As String = DesignerFixture.CopyApplication(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "tools-apps", "use-type", DesignerFixture.AppName))
        Dim pageFile As String = Path.Combine(folder, "Customers", "Show-Customers-Table.xml")
        File.WriteAllText(pageFile, New Text.RegularExpressions.Regex("&lt;Cell /&gt;").Replace(File.ReadAllText(pageFile).Replace("</ComposedOf>", "<ContainedComponent><Name>Banner</Name><Type>Header</Type></ContainedComponent></ComposedOf>"), "&lt;Cell&gt;&lt;Value&gt;&amp;lt;GEN:USE NAME=""Banner"" TYPE=""Any"" /&amp;gt;&lt;/Value&gt;&lt;/Cell&gt;", 1))
        Dim page As New GalvaVik.Designer.Cdf.ComponentDefinition(pageFile)
        page.setEventBindingsInSelf(New Collections.ArrayList From {New GalvaVik.Designer.Cdf.ComponentDefinitionTypes.ProducerConsumerPair("NewButton", "CustomersTableControl")})
        File.WriteAllText(pageFile, page.ToStrXml())
        Dim steps As String() = DesignerInstall.Run(Function(session As BindingSession) session.UseTypeAndSave(folder, "Customers", "Banner", "Footer"))
        page = New GalvaVik.Designer.Cdf.ComponentDefinition(pageFile)
        Assert.True(page.GetCompositor("Banner", False).GetAttribute("Type") = "Footer" AndAlso page.GetEventBindingsForSelf().Count = 1, String.Join(Environment.NewLine, steps) & Environment.NewLine & page.ToStrXml())
    End Sub

    ' After the binding wizard opened from the property sheet has closed, another control of the panel (a field's
    ' value) chosen in the property sheet's list has its Configure button, which opens the wizard on it.
    <Fact>
    Public Sub ConfigureOpensTheWizardOnASecondControl()
        Dim label As GalvaVik.Designer.Cdf.ComponentAttributeGroup = Nothing
        Dim result As String() = ConfigureOnCopy("binding-next", "Labels for", "City", "CityLabel", Function(d As BindingWizard) d.tabctrlBinderMain.SelectedTab.Title, label, "City")
        Assert.True(result.Skip(3).Take(3).SequenceEqual({"list City|CityLabel|Filters|PAGE", "selected City, configure True", "Control Type"}), String.Join(Environment.NewLine, result))
    End Sub

    ' On a field's value (the page names its table by the table's own name, the naming policy by its unique name):
    ' the binding wizard opens on its Control Type tab with the field, and the display style chosen there is in the page;
    ' Rebuild All writes the value's text box into the page (its passthrough properties read the install's exclusions),
    ' a number's with its increment and decrement buttons, and the page is served. On the table panel the value is a
    ' filter: 4.00 posted with the Filter button lists Pad alone, nothing posted both products. The field's label dropped
    ' beside it as it is (the designer treats it as a filter too) shows its text on the served page, and is no filter.
    <Fact>
    Public Sub BindingWizardChangesTheDisplayStyleOfAFieldValue()
        Dim value As GalvaVik.Designer.Cdf.ComponentAttributeGroup = Nothing
        Dim result As String() = ConfigureOnCopy("binding-value", "Fields for", "Price", "Price",
            Function(d As BindingWizard)
                With d.tabpageControlType.Controls.OfType(Of FieldValueTypeBinder)().First()
                    .rbtnDSTextBox.PerformClick()
                    Return d.tabctrlBinderMain.SelectedTab.Title & ": " & .lblTableField.Text
                End With
            End Function, value, Nothing, "Products", label:="Price")
        Assert.True(result.Contains("Control Type: Products.Price"), String.Join(Environment.NewLine, result))
        Assert.Equal({"FieldValue", "TextBox"}, {value.Type, value.GetAttribute("FieldDisplayStyle")})
        Dim folder As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "tools-apps", "binding-value", DesignerFixture.AppName)
        Dim built As String() = DesignerInstall.Run(Function(session As BuildSession) session.RebuildAllAndFilter(folder, "Products/Show-Products-Table.aspx", "Price=4.00", "Price="))
        Dim page As String = File.ReadAllText(Path.Combine(folder, "Products", "Show-Products-Table.aspx"))
        Assert.True(built(0) = "Finished." AndAlso page.Contains("<asp:TextBox runat=""server"" id=""Price"""), String.Join(Environment.NewLine, built) & Environment.NewLine & page)
        ' Served, the page holds the text box and its buttons (bound through the page's FindControlRecursively) among the
        ' rows' prices.
        Dim read As String = built(built.Length - 3)
        Assert.True(read.Contains("<td>Pad</td><td>4.00</td>") AndAlso read.Contains("<td>Pen</td><td>2.50</td>") AndAlso TextBoxWithButtons(read, "Price") IsNot Nothing, read)
        Assert.Matches("<span id=""[^""]*_PriceLabel"">Price</span>", read)
        Assert.True(built(built.Length - 2).Contains("<td>Pad</td><td>4.00</td>") AndAlso Not built(built.Length - 2).Contains("<td>Pen</td>"), built(built.Length - 2))
        Assert.True(built(built.Length - 1).Contains("<td>Pad</td><td>4.00</td>") AndAlso built(built.Length - 1).Contains("<td>Pen</td><td>2.50</td>"), built(built.Length - 1))
    End Sub

    ' On a record panel: its property sheet's Data source table names its table (Products); Products' Name as a
    ' Literal and Price as a Text Box, each dropped on the Show record page's panel and configured, show record 2's values
    ' on the served page: Pad, and 4.00 in the text box with its buttons.
    <Fact>
    Public Sub FieldValuesOnARecordPanelShowTheRecord()
        Dim value As GalvaVik.Designer.Cdf.ComponentAttributeGroup = Nothing
        Dim result As String() = ConfigureOnCopy("binding-record", "Fields for", "Name", "Name", Function(d As BindingWizard) Style(d, True), value, Nothing, "Products", True)
        Dim folder As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "tools-apps", "binding-record", DesignerFixture.AppName)
        result = result.Concat(DesignerInstall.Run(Function(session As BindingSession) session.ConfigureDropped(folder, "Products", "Fields for", "Price", "Price", Function(d As BindingWizard) Style(d, False), Nothing, True))).ToArray()
        Dim built As String() = DesignerInstall.Run(Function(session As BuildSession) session.RebuildAll(folder, False, "Products/Show-Products.aspx?Products=2"))
        Dim page As String = built(built.Length - 1)
        Assert.True(built(0) = "Finished." AndAlso result.Contains("Data source table Products") AndAlso result.Contains("Products.Name") AndAlso result.Contains("Products.Price"), String.Join(Environment.NewLine, result.Concat(built)))
        ' The record's own table shows Pad too: the Literal is the second.
        Dim input As String = TextBoxWithButtons(page, "Price")
        Assert.True(input IsNot Nothing AndAlso input.Contains(" value=""4.00""") AndAlso Text.RegularExpressions.Regex.Matches(page, ">\s*Pad\s*<").Count = 2, page)
    End Sub

    ' Selected filters and Days dropped from the Column Filters tab on the Loans table panel, the Selected filters
    ' switched to a drop-down list in the binding wizard its Control type opens: the served list offers Show All and Show
    ' Included, the latter chosen; Days 7 to 14 posted lists the loan of 10 days alone with it, all three loans with Show All
    ' (the list had no options; its options read Txt:ShowAll and Txt:ShowIncluded).
    <Fact>
    Public Sub SelectedFiltersAsADropDownListShowsAllOrIncluded()
        Dim folder As String = DesignerFixture.CopyApplication(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "tools-apps", "selection-list", DesignerFixture.AppName), DesignerFixture.LoansApplicationFolder())
        DesignerInstall.Run(Function(session As PageSession) session.DropFiltersTabAndSave(folder, "Loans", "Show-Loans-Table", "LoansTableControl", "Column Filters", "Filter by Loans|Days", "Selected filters"))
        Dim steps As String() = DesignerInstall.Run(Function(session As BindingSession) session.SelectionAsDropDownAndSave(folder, "Loans", "ShowSelectedFilter"))
        Dim result As String() = DesignerInstall.Run(Function(session As BuildSession) session.RebuildAllAndFilter(folder, "Loans/Show-Loans-Table.aspx", "DaysFromFilter=7|DaysToFilter=14|ShowSelectedFilter=--Included--", "DaysFromFilter=7|DaysToFilter=14|ShowSelectedFilter=--ANY--"))
        Dim shown As String = String.Join(Environment.NewLine, steps.Concat(result))
        Dim loans As String() = {"<td>1</td><td>1</td><td>2</td><td>10</td>", "<td>2</td><td>1</td><td>2</td><td>5</td>", "<td>3</td><td>1</td><td>2</td><td>20</td>"}
        Assert.True(result(0) = "Finished." AndAlso result(result.Length - 3).Contains("<option selected=""selected"" value=""--Included--"">Show Included</option>") AndAlso result(result.Length - 3).Contains("<option value=""--ANY--"">Show All</option>"), shown)
        Assert.True(result(result.Length - 2).Contains(loans(0)) AndAlso Not result(result.Length - 2).Contains(loans(1)) AndAlso Not result(result.Length - 2).Contains(loans(2)), shown)
        Assert.True(loans.All(Function(l) result(result.Length - 1).Contains(l)), shown)
    End Sub

    ''' <summary>The binding wizard's Literal or Text Box chosen on its Control Type tab; the table and field it shows.</summary>
    Private Shared Function Style(d As BindingWizard, literal As Boolean) As String
        With d.tabpageControlType.Controls.OfType(Of FieldValueTypeBinder)().First()
            If literal Then .rbtnDSLiteral.PerformClick() Else .rbtnDSTextBox.PerformClick()
            Return .lblTableField.Text
        End With
    End Function

    ''' <summary>The served page's text input whose name ends with the field's, where the page also holds the increment
    ''' and decrement buttons bound to it (by its id); else Nothing.</summary>
    Private Shared Function TextBoxWithButtons(page As String, field As String) As String
        Dim input As String = Text.RegularExpressions.Regex.Match(page, "<input [^>]*name=""[^""]*\$" & field & """[^>]*>").Value
        Dim id As String = Text.RegularExpressions.Regex.Match(input, " id=""([^""]*)""").Groups(1).Value
        Return If(input.Contains("type=""text""") AndAlso id <> "" AndAlso page.Contains("getElementById('" & id & "'),38)"), input, Nothing)
    End Function

End Class
