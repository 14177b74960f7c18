Imports System.Drawing
Imports System.Reflection
Imports System.Windows.Forms
Imports GalvaVik.DesignerUI
Imports GalvaVik.DesignerUI.Main

' The designer's main window, started in its install folder (DesignerInstall) past the licence gates: DoMain's body
' is a call into the licence runtime, and InitializeMainForm's licence loop runs on the first activation.
<Collection("WinForms")>
Public Class DesignerStartTests

    Public Class MainWindowStart
        Inherits MarshalByRefObject

        ' Creates MainForm(args) as the program does and shows it; returns what the window holds.
        Public Function Open(screenshot As String) As String()
            Dim form As MainForm = DesignerWindow.Show()
            DesignerWindow.Pump(2)
            Dim parts As New List(Of String)
            For Each item As MenuItem In form.Menu.MenuItems
                parts.Add("menu:" & item.Text)
            Next
            Dim toolbarItems As Integer = DesignerWindow.AllControls(form).OfType(Of ToolStrip)().Where(Function(t) Not TypeOf t Is MenuStrip).Sum(Function(t) t.Items.Count)
            parts.Add("toolbar:" & (toolbarItems > 0).ToString())
            parts.Add("explorer:" & form.objDockingManager.Contents.Cast(Of Object)().Contains(form.objTreeViewContent).ToString())
            parts.Add("output:" & form.objOutputAreaDockingManager.Contents.Cast(Of Object)().Contains(form.objOutputAreaContent).ToString())
            parts.Add("tabs:" & (form.objMainTabControl.tabctrlTabs.TabPages.Count > 0).ToString())
            parts.Add("visible:" & form.Visible.ToString())
            Dim shown As Rectangle = Rectangle.Intersect(form.Bounds, Screen.PrimaryScreen.Bounds)
            Using bmp As New Bitmap(shown.Width, shown.Height)
                Using g As Graphics = Graphics.FromImage(bmp)
                    g.CopyFromScreen(shown.Location, Point.Empty, shown.Size)
                End Using
                bmp.Save(screenshot, Imaging.ImageFormat.Png)
            End Using
            form.Dispose()
            Return parts.ToArray()
        End Function
    End Class

    <Fact>
    Public Sub MainWindowOpensWithMenusTreeTabsAndOutput()
        Dim domain As AppDomain = Nothing
        Dim start As MainWindowStart = DesignerInstall.Create(Of MainWindowStart)(domain)
        Try
            Dim screenshot As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "designer-main-window.png")
            Dim parts As String() = start.Open(screenshot)
            Assert.Equal({"menu:&File", "menu:&Edit", "menu:&View", "menu:&Tools", "menu:&Build", "menu:&Help",
                          "toolbar:True", "explorer:True", "output:True", "tabs:True", "visible:True"}, parts)
            Assert.True(New FileInfo(screenshot).Length > 0)
        Finally
            AppDomain.Unload(domain)
        End Try
    End Sub

    <Fact>
    Public Sub ShippedStartRefusesAtTheLicenceGate()
        Dim exe As String = Path.Combine(DesignerInstall.Root(), "Main", "bin", "GalvaVik.exe")
        Dim info As New Diagnostics.ProcessStartInfo("mono", """" & exe & """") With {.UseShellExecute = False, .RedirectStandardError = True}
        Using p As Diagnostics.Process = Diagnostics.Process.Start(info)
            Dim errors As String = p.StandardError.ReadToEnd()
            Assert.True(p.WaitForExit(60000))
            Assert.NotEqual(0, p.ExitCode)
            Assert.Contains("not licensed", errors)
        End Using
    End Sub

End Class
