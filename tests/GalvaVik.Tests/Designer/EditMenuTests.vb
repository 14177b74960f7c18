Imports System.Windows.Forms
Imports GalvaVik.Designer
Imports GalvaVik.DesignerUI
Imports GalvaVik.DesignerUI.Main

' The Edit menu in a code file of the application fixture (a copy, with a class of the user's own in its Business
' Layer, as the edition's build limit leaves it no generated code): cut, paste, undo, find and replace.
<Collection("WinForms")>
Public Class EditMenuTests

    ''' <summary>A copy of the fixture with App_Code/Business Layer/Notes.cs, a class of the user's own.</summary>
    Friend Shared Function ApplicationWithCodeFile(name As String) As String
        Dim folder As String = DesignerFixture.CopyApplication(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, name, DesignerFixture.AppName))
        Directory.CreateDirectory(Path.Combine(folder, "App_Code", "Business Layer"))
        File.WriteAllText(Path.Combine(folder, "App_Code", "Business Layer", "Notes.cs"), "namespace GalvaVikApp" & vbLf & "{" & vbLf & "    public class Notes" & vbLf & "    {" & vbLf & "        public string Title = ""first"";" & vbLf & "    }" & vbLf & "}" & vbLf)
        Return folder
    End Function

    Public Class CodeFileSession
        Inherits DesignerSession

        ''' <summary>Business Layer > Notes.cs selected in Application Explorer, and its editor given the keyboard focus.</summary>
        Public Function OpenCodeFile() As TextBoxBase
            Dim tree As DesignerTreeView = MainForm.Instance.objTreeView
            Dim layer As TreeNode = tree.FindNodeByNodePath("Business Layer")
            layer.Expand()
            tree.SelectedNode = layer.Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = "Notes.cs")
            DesignerWindow.Pump(1)
            Dim editor As TextBoxBase = DesignerWindow.AllControls(MainForm.Instance).OfType(Of ActiproSoftware.SyntaxEditor.SyntaxEditor)().Last(Function(c) c.Visible)
            DesignerWindow.GiveInputFocus(MainForm.Instance)
            editor.Focus()
            Return editor
        End Function

        Public Function CutPasteUndoFindReplace() As String()
            Dim form As MainForm = MainForm.Instance
            Dim editor As TextBoxBase = OpenCodeFile()
            ' The field's line after each command.
            Dim line As Func(Of String) = Function() editor.Text.Split(ChrW(10)).First(Function(l) l.Contains("public string")).Trim()
            Dim texts As New List(Of String)
            editor.Select(editor.Text.IndexOf("first"), 5)
            form.miEdit_Cut.PerformClick()
            texts.Add(line())
            editor.Select(editor.Text.IndexOf("""""") + 1, 0)
            form.miEdit_Paste.PerformClick()
            texts.Add(line())
            form.miEdit_Undo.PerformClick()
            texts.Add(line())
            form.miEdit_Find.PerformClick()
            Dim find As Form = Application.OpenForms.Cast(Of Form)().First(Function(f) f.Text = "Find and Replace")
            Dim boxes As TextBox() = find.Controls.OfType(Of TextBox)().ToArray()
            boxes(0).Text = "title"
            boxes(1).Text = "Heading"
            find.Controls.OfType(Of Button)().First(Function(b) b.Text = "Find Next").PerformClick()
            texts.Add(editor.SelectedText)
            find.Controls.OfType(Of Button)().First(Function(b) b.Text = "Replace All").PerformClick()
            texts.Add(line())
            Return texts.ToArray()
        End Function
    End Class

    <Fact>
    Public Sub CutPasteUndoFindAndReplaceInACodeFile()
        Dim folder As String = ApplicationWithCodeFile("designer-app-edit")
        Dim texts As String() = DesignerFixture.Run(Function(s As CodeFileSession) s.CutPasteUndoFindReplace(), folder)
        Assert.Equal({"public string Title = """";", "public string Title = ""first"";", "public string Title = """";", "Title", "public string Heading = """";"}, texts.Take(5))
    End Sub

    Public Class NoSelectionSession
        Inherits DesignerSession

        ' The designer starts with the docking layouts the install ships (none), Application Explorer in view, whatever
        ' an earlier test's File > Exit saved: an exit with no application open saves the Explorer hidden.
        Public Overrides Sub Start()
            For Each layout As String In {"\Docking.config", "\Docking2.config"}
                File.Delete(SharedUtils.GetDesignerPath("", "") & layout)
            Next
            DesignerSettings.Current.ViewAppExplorer = True
            MyBase.Start()
        End Sub

        ''' <summary>Application Explorer's tree given the focus with no node selected (Business Layer selected, the tree
        ''' focused, then the selection cleared), and Edit > Delete; Application Explorer's nodes before and after it.</summary>
        Public Function DeleteWithNoNodeSelected() As String()
            Dim tree As DesignerTreeView = MainForm.Instance.objTreeView
            tree.SelectedNode = tree.FindNodeByNodePath("Business Layer")
            DesignerWindow.Pump(1)
            DesignerWindow.GiveInputFocus(MainForm.Instance)
            DesignerWindow.AllControls(tree).OfType(Of TreeView)().First(Function(t) t.Visible).Focus()
            tree.SelectedNode = Nothing
            Dim before As String = String.Join("|", ExplorerNodes())
            MainForm.Instance.miEdit_Delete.PerformClick()
            DesignerWindow.Pump(1)
            Return {before, String.Join("|", ExplorerNodes())}
        End Function
    End Class

    <Fact>
    Public Sub DeleteWithNoNodeSelectedInTheExplorerDeletesNothing()
        Dim nodes As String() = DesignerFixture.Run(Function(s As NoSelectionSession) s.DeleteWithNoNodeSelected())
        Assert.Equal(nodes(0), nodes(1))
    End Sub

End Class
