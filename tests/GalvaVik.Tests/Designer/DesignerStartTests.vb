Imports System.Drawing
Imports System.Reflection
Imports System.Windows.Forms
Imports GalvaVik.DesignerUI
Imports GalvaVik.DesignerUI.Main

' D1: the designer's main window, started in its install folder (DesignerInstall) past the licence gates: DoMain's body
' is a call into the licence runtime, and InitializeMainForm's licence loop runs on the first activation.
<Collection("WinForms")>
Public Class DesignerStartTests

    Public Class MainWindowStart
        Inherits MarshalByRefObject

        Private Shared Sub Pump(seconds As Double)
            Dim until As DateTime = DateTime.Now.AddSeconds(seconds)
            While DateTime.Now < until
                Application.DoEvents()
                Threading.Thread.Sleep(20)
            End While
        End Sub

        ' Creates MainForm(args) as the program does and shows it; returns what the window holds.
        Public Function Open(screenshot As String) As String()
            ' The constructor reads the framework from the current application settings: before an application is open
            ' they are the defaults.
            GalvaVik.Designer.AppInfoSettings.ReplaceWith(GalvaVik.Designer.AppInfoSettings.CreateApplicationSettings(New GalvaVik.Designer.AppwizardOptions()))
            Dim form As New MainForm(New String() {})
            GetType(MainForm).GetField("_initialActivation", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(form, False)
            form.Show()
            ContextManager.SetNoOpenApplication()
            Pump(3)
            Dim parts As New List(Of String)
            For Each item As MenuItem In form.Menu.MenuItems
                parts.Add("menu:" & item.Text)
            Next
            parts.Add("tree:" & (form.objTreeView IsNot Nothing AndAlso Not form.objTreeView.IsDisposed).ToString())
            parts.Add("tabs:" & form.objMainTabControl.tabctrlTabs.TabPages.Count.ToString())
            parts.Add("output:" & (form.objOutputArea IsNot Nothing).ToString())
            parts.Add("toolbar:" & form.Controls.OfType(Of ToolStrip)().Sum(Function(t) t.Items.Count).ToString())
            parts.Add("visible:" & form.Visible.ToString())
            Using bmp As New Bitmap(form.Width, form.Height)
                form.DrawToBitmap(bmp, New Rectangle(0, 0, form.Width, form.Height))
                bmp.Save(screenshot, Imaging.ImageFormat.Png)
            End Using
            form.Close()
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
            Assert.Contains("menu:&File", parts)
            Assert.Contains("tree:True", parts)
            Assert.Contains("output:True", parts)
            Assert.True(File.Exists(screenshot))
            Assert.Equal("", String.Join("|", parts))
        Finally
            AppDomain.Unload(domain)
        End Try
    End Sub

End Class
