Imports System.Windows.Forms
Imports GalvaVik.DesignerUI
Imports GalvaVik.DesignerUI.Main

' The block editor's Code tab (Designer/CustomizationTabs.xml) on a copy of the fixture's application.
<Collection("WinForms")>
Public Class BlockEditorCodeTabTests

    Public Class CodeTabSession
        Inherits PageSession

        ''' <summary>The page's layout in the layout editor with its property sheet (View > Properties); for each edit
        ''' ("control|after|line") the control (PAGE: the page) chosen in the sheet's list: the tabs under the grid and what
        ''' the Code tab shows (its methods, its message or code) once it is chosen, with the method named fourth chosen where
        ''' one is (the tab opens on the method last shown); then the line typed into its code after the first after, and File > Save.</summary>
        Public Function TypeInCode(folder As String, pageFolder As String, page As String, ParamArray edits As String()) As String()
            OpenPanel(folder, pageFolder, page, page & ".aspx")
            MainForm.Instance.miView_Property.PerformClick()
            DesignerWindow.Pump(1)
            Dim editor As BlockEditor = MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor
            Dim tabs As Crownwood.DotNetMagic.Controls.TabControl = DesignerWindow.AllControls(editor.DataGridEditor1).OfType(Of Crownwood.DotNetMagic.Controls.TabControl)().First(Function(t) t.Name = "tcEditorTabControl")
            Dim steps As New List(Of String)
            For Each edit As String() In edits.Select(Function(e) e.Split("|"c))
                editor.PropertySheet.SelectedControlName = edit(0)
                DesignerWindow.Pump(1)
                Dim code As GalvaVik.Designer.CodeTabs = editor._CurrentCodeTabs
                tabs.SelectedTab = code.tpgCodeEditorTab
                DesignerWindow.Pump(1)
                If edit.Length > 3 Then code.methodTree.SelectedNode = code.methodTree.Nodes.Cast(Of Crownwood.DotNetMagic.Controls.Node)().First(Function(n) n.Text = edit(3))
                DesignerWindow.Pump(1)
                steps.Add(edit(0) & ": " & String.Join("|", tabs.TabPages.Cast(Of Crownwood.DotNetMagic.Controls.TabPage)().Select(Function(t) t.Title.Trim())) & ": " &
                          String.Join(",", code.methodTree.Nodes.Cast(Of Crownwood.DotNetMagic.Controls.Node)().Select(Function(n) n.Text)) & ": " &
                          If(code.lblUnbuiltApp.Visible, code.lblUnbuiltApp.Text, code.codeEditor.Text.Trim()))
                Dim box As ActiproSoftware.SyntaxEditor.SyntaxEditor = code.codeEditor
                box.Focus()
                box.SelectedView.Selection.SelectRange(box.Text.IndexOf(edit(1)) + edit(1).Length, 0)
                box.SelectedText = Environment.NewLine & "            " & edit(2)
                DesignerWindow.Pump(1)
                MainForm.Instance.miFile_Save.PerformClick()
                DesignerWindow.Pump(1)
            Next
            Return steps.Concat(Messages.Where(Function(m) Not m.StartsWith("Trial Edition build limit reached"))).ToArray()
        End Function
    End Class

    ' The table panel chosen in the property sheet's list, its Code tab lists its CreateWhereClause, with the code
    ' of the panel's generated base class, and the page's OnPreRender; a line typed into it is saved (File > Save) into the
    ' panel's class in the page's controls file. The page chosen lists OnPreRender with its code as the build wrote it, a
    ' line typed there is saved into the page's code file. The record panel of the Show record page lists its RecordKey;
    ' a key given where the address gives none is saved there too, and a line typed into the page's OnPreRender listed
    ' with it goes into the page's code file. Rebuild All keeps them all, and the served pages follow them.
    <Fact>
    Public Sub LineTypedInThePageCodeTabReachesTheServedPage()
        Dim folder As String = DesignerFixture.CopyApplication(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "tools-apps", "code-tab", DesignerFixture.AppName))
        Dim built As String() = DesignerInstall.Run(Function(session As BuildSession) session.RebuildAll(folder, False))
        Assert.True(built(0) = "Finished.", String.Join(Environment.NewLine, built))
        Const line As String = "this.Response.Write(""Harbour of Narvik"");"
        Const where As String = "this.Page.Response.Write(""Rows of Tromso"");"
        Const key As String = "if (this.Page.Request.QueryString.Count == 0) return ""2"";"
        Const pageLine As String = "this.Response.Write(""Record of Bodo"");"
        Dim steps As String() = DesignerInstall.Run(Function(session As CodeTabSession) session.TypeInCode(folder, "Customers", "Show-Customers-Table", "CustomersTableControl|{|" & where & "|CreateWhereClause", "PAGE|this.DataBind();|" & line & "|OnPreRender"))
        Dim record As String() = DesignerInstall.Run(Function(session As CodeTabSession) session.TypeInCode(folder, "Customers", "Show-Customers", "CustomersRecordControl|{|" & key & "|RecordKey", "CustomersRecordControl|this.DataBind();|" & pageLine & "|OnPreRender"))
        Dim shown As String = String.Join(Environment.NewLine, steps.Concat(record))
        Assert.True(steps.Length = 2 AndAlso record.Length = 2, shown)
        Assert.True(steps(0).StartsWith("CustomersTableControl: Cell Editor|Data Sources|Code: CreateWhereClause,OnPreRender: protected override BaseClasses.Data.WhereClause CreateWhereClause()") AndAlso steps(0).Contains("return null;"), shown)
        Assert.True(steps(1).StartsWith("PAGE: Cell Editor|Code: OnPreRender: protected override void OnPreRender(System.EventArgs e)") AndAlso steps(1).Contains("this.DataBind();"), shown)
        Assert.True(record(0).StartsWith("CustomersRecordControl: Cell Editor|Data Sources|Code: RecordKey,OnPreRender: protected internal override string RecordKey()"), shown)
        Dim code As String = Path.Combine(folder, "Customers", "Show-Customers-Table.aspx.cs")
        Dim controls As String = Path.Combine(folder, "App_Code", "Customers", "Show-Customers-Table.Controls.cs")
        Dim recordControls As String = Path.Combine(folder, "App_Code", "Customers", "Show-Customers.Controls.cs")
        Assert.True(File.ReadAllText(code).Contains(line), File.ReadAllText(code))
        Assert.True(File.ReadAllText(controls).Contains(where), File.ReadAllText(controls))
        Assert.True(File.ReadAllText(recordControls).Contains(key), File.ReadAllText(recordControls))
        Assert.True(File.ReadAllText(Path.Combine(folder, "Customers", "Show-Customers.aspx.cs")).Contains(pageLine), record(1))
        Dim served As String() = DesignerInstall.Run(Function(session As BuildSession) session.RebuildAll(folder, False, "Customers/Show-Customers-Table.aspx", "Customers/Show-Customers.aspx"))
        Assert.True(served(0) = "Finished." AndAlso File.ReadAllText(code).Contains(line) AndAlso File.ReadAllText(controls).Contains(where), String.Join(Environment.NewLine, served) & Environment.NewLine & File.ReadAllText(controls))
        Dim table As String = served(served.Length - 2)
        Assert.True(table.Contains("Harbour of Narvik") AndAlso table.Contains("Rows of Tromso") AndAlso table.Contains("<td>Ann</td>"), table)
        Assert.True(served.Last().Contains("<td>Bob</td>") AndAlso served.Last().Contains("<td>Bergen</td>") AndAlso served.Last().Contains("Record of Bodo"), served.Last())
    End Sub

End Class
