Imports System.Windows.Forms
Imports GalvaVik.DesignerUI
Imports GalvaVik.DesignerUI.Main

' The page designer on a page of the application fixture, the page selected in Application Explorer as a user clicks it.
<Collection("WinForms")>
Public Class PageDesignerTests

    ' D12: View > Layout Editor, Live Preview and Databases switch the view of the selected page.
    <Fact>
    Public Sub ViewMenuSwitchesTheViewOfTheSelectedPage()
        Dim folder As String = DesignerFixture.CopyApplication(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "designer-app", "Views", DesignerFixture.AppName))
        Dim views As String() = DesignerInstall.Run(Function(session As PageSession) session.SwitchViews(folder, "Customers", "Show-Customers-Table"))
        Dim all As String = String.Join(Environment.NewLine, views)
        Assert.True(views.Length = 3, all)
        Assert.True(views(0) = "Layout E&ditor: checked, explorer Pages, editor shown", all)
        Assert.True(views(1) = "&Live Preview: checked, explorer Pages, browser shown", all)
        Assert.True(views(2) = "D&atabases: checked, explorer Databases, browser shown", all)
    End Sub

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
        For Each item As MenuItem In {form.miView_DesignMode, form.miView_LivePreview, form.miView_TablesAndFields}
            item.PerformClick()
            DesignerWindow.Pump(2)
            Dim p As DesignAndPreviewPage = form.CurrentDesignAndPreviewPage
            Dim checks As String = String.Join("", {form.miView_DesignMode, form.miView_LivePreview, form.miView_TablesAndFields}.Select(Function(i) If(i.Checked, i.Text, "")))
            views.Add(item.Text & ": " & If(checks = item.Text, "checked", "checked " & checks) & ", explorer " & form.objTreeView.SelectedPage.Text & ", " &
                      If(p.PreviewPanel.Controls.Contains(p.BlockEditPanel), "editor", "") & If(p.VBrowser IsNot Nothing AndAlso p.VBrowser.Parent IsNot Nothing, "browser", "") & " shown")
        Next
        Return views.Concat(Messages.Where(Function(m) Not m.StartsWith("Trial Edition build limit reached"))).ToArray()
    End Function

    ''' <summary>Selects the page's node in its folder under Presentation Layer (Pages) in Application Explorer.</summary>
    Public Sub SelectPage(pageFolder As String, page As String)
        Dim trees As New List(Of TreeView)
        Dim controls As New Queue(Of Control)({CType(MainForm.Instance.objTreeView, Control)})
        While controls.Count > 0
            Dim c As Control = controls.Dequeue()
            If TypeOf c Is TreeView Then trees.Add(CType(c, TreeView))
            For Each child As Control In c.Controls
                controls.Enqueue(child)
            Next
        End While
        Dim pages As TreeNode = trees.SelectMany(Function(t) t.Nodes.Cast(Of TreeNode)()).First(Function(n) n.Text = "Presentation Layer (Pages)")
        Dim node As TreeNode = pages.Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = pageFolder).Nodes.Cast(Of TreeNode)().First(Function(n) Path.GetFileNameWithoutExtension(n.Text) = page)
        node.TreeView.SelectedNode = node
        DesignerWindow.Pump(1)
    End Sub

End Class
