Imports System.Windows.Forms
Imports GalvaVik.DesignerUI
Imports GalvaVik.DesignerUI.Main

' D14: the block editor's Code tab (Designer/CustomizationTabs.xml) on a copy of the fixture's application.
<Collection("WinForms")>
Public Class BlockEditorCodeTabTests

    Public Class CodeTabSession
        Inherits PageSession

        ''' <summary>The page's layout in the layout editor with its property sheet (View > Properties); in the sheet's list
        ''' the table panel chosen, then the page: each time the tabs under the grid and what the Code tab shows (its
        ''' methods, its message or code) once it is chosen; on the page's Code tab the line typed after the first line of code
        ''' ending in after, and File > Save.</summary>
        Public Function TypeInPageCode(folder As String, pageFolder As String, page As String, panel As String, after As String, line As String) As String()
            OpenPanel(folder, pageFolder, page, page & ".aspx")
            MainForm.Instance.miView_Property.PerformClick()
            DesignerWindow.Pump(1)
            Dim editor As BlockEditor = MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor
            Dim tabs As Crownwood.DotNetMagic.Controls.TabControl = DesignerWindow.AllControls(editor.DataGridEditor1).OfType(Of Crownwood.DotNetMagic.Controls.TabControl)().First(Function(t) t.Name = "tcEditorTabControl")
            Dim steps As New List(Of String)
            For Each name As String In {panel, "PAGE"}
                editor.PropertySheet.SelectedControlName = name
                DesignerWindow.Pump(1)
                Dim code As GalvaVik.Designer.CodeTabs = editor._CurrentCodeTabs
                tabs.SelectedTab = code.tpgCodeEditorTab
                DesignerWindow.Pump(1)
                steps.Add(name & ": " & String.Join("|", tabs.TabPages.Cast(Of Crownwood.DotNetMagic.Controls.TabPage)().Select(Function(t) t.Title.Trim())) & ": " &
                          String.Join(",", code.methodTree.Nodes.Cast(Of Crownwood.DotNetMagic.Controls.Node)().Select(Function(n) n.Text)) & ": " &
                          If(code.lblUnbuiltApp.Visible, code.lblUnbuiltApp.Text, code.codeEditor.Text.Trim()))
            Next
            Dim box As ActiproSoftware.SyntaxEditor.SyntaxEditor = editor._CurrentCodeTabs.codeEditor
            box.Focus()
            box.SelectedView.Selection.SelectRange(box.Text.IndexOf(after) + after.Length, 0)
            box.SelectedText = Environment.NewLine & "            " & line
            DesignerWindow.Pump(1)
            MainForm.Instance.miFile_Save.PerformClick()
            DesignerWindow.Pump(1)
            Return steps.Concat(Messages.Where(Function(m) Not m.StartsWith("Trial Edition build limit reached"))).ToArray()
        End Function
    End Class

    ' D14 (#83): the page chosen in the property sheet's list, its Code tab lists the page class's OnPreRender with its code
    ' as the build wrote it (the table panel, whose class the build writes whole, says the tab does not apply); a line typed
    ' there is saved (File > Save) into the page's code file, kept by Rebuild All and written by the served page.
    <Fact>
    Public Sub LineTypedInThePageCodeTabReachesTheServedPage()
        Dim folder As String = DesignerFixture.CopyApplication(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "tools-apps", "code-tab", DesignerFixture.AppName))
        Dim built As String() = DesignerInstall.Run(Function(session As BuildSession) session.RebuildAll(folder, False))
        Assert.True(built(0) = "Finished.", String.Join(Environment.NewLine, built))
        Const line As String = "this.Response.Write(""Harbour of Narvik"");"
        Dim steps As String() = DesignerInstall.Run(Function(session As CodeTabSession) session.TypeInPageCode(folder, "Customers", "Show-Customers-Table", "CustomersTableControl", "this.DataBind();", line))
        Dim shown As String = String.Join(Environment.NewLine, steps)
        Assert.True(steps.Length = 2 AndAlso steps(0) = "CustomersTableControl: Cell Editor|Data Sources|Code: : The Code tab does not apply to this control.", shown)
        Assert.True(steps(1).StartsWith("PAGE: Cell Editor|Code: OnPreRender: protected override void OnPreRender(System.EventArgs e)") AndAlso steps(1).Contains("this.DataBind();"), shown)
        Dim code As String = Path.Combine(folder, "Customers", "Show-Customers-Table.aspx.cs")
        Assert.True(File.ReadAllText(code).Contains(line), File.ReadAllText(code))
        Dim served As String() = DesignerInstall.Run(Function(session As BuildSession) session.RebuildAll(folder, False, "Customers/Show-Customers-Table.aspx"))
        Assert.True(served(0) = "Finished." AndAlso File.ReadAllText(code).Contains(line), String.Join(Environment.NewLine, served) & Environment.NewLine & File.ReadAllText(code))
        Assert.True(served.Last().Contains("Harbour of Narvik") AndAlso served.Last().Contains("<td>Ann</td>"), served.Last())
    End Sub

End Class
