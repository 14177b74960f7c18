Imports System.Windows.Forms
Imports GalvaVik.Designer
Imports GalvaVik.DesignerUI
Imports GalvaVik.DesignerUI.Main

' D5, D6: the File menu's open, save, close and exit, from the main window behind the licence (as DesignerStartTests
' starts it) in the install domain.
<Collection("WinForms")>
Public Class FileMenuTests

    Public Class FileMenu
        Inherits MarshalByRefObject

        ' File > Exit: the window closes once, and the designer settings and both docking layouts are written.
        Public Function ExitSavesTheSettings() As String()
            Dim form As MainForm = DesignerWindow.Show()
            Dim started As DateTime = DateTime.Now.AddSeconds(-1)
            Dim settings As String = SharedUtils.GetDesignerPath("", "Designer.config")
            Dim docking As String() = {SharedUtils.GetDesignerPath("", "") & "\Docking.config", SharedUtils.GetDesignerPath("", "") & "\Docking2.config"}
            For Each f As String In docking
                File.Delete(f)
            Next
            form.miView_SeeAlso.Checked = Not form.miView_SeeAlso.Checked
            form.miFile_Exit.PerformClick()
            DesignerWindow.Pump(1)
            DesignerSettings.ReInitialize(Nothing)
            Return {"closed:" & form.IsDisposed.ToString(),
                    "settings:" & (File.GetLastWriteTime(settings) >= started).ToString(),
                    "seeAlso:" & (DesignerSettings.Current.ViewSeeAlso = form.miView_SeeAlso.Checked).ToString(),
                    "docking:" & docking.All(Function(f) File.Exists(f)).ToString()}
        End Function
    End Class

    <Fact>
    Public Sub ExitClosesOnceAndSavesTheSettings()
        Dim domain As AppDomain = Nothing
        Dim menu As FileMenu = DesignerInstall.Create(Of FileMenu)(domain)
        Try
            Assert.Equal({"closed:True", "settings:True", "seeAlso:True", "docking:True"}, menu.ExitSavesTheSettings())
        Finally
            AppDomain.Unload(domain)
        End Try
    End Sub

    ' D5: File > Open Recent Applications lists the application opened last; its item opens it again after File > Close.
    Public Class RecentSession
        Inherits DesignerSession

        Public Function ReopenFromRecent(folder As String) As String()
            Start()
            OpenApplication(folder)
            FileMenuHandler.CloseApplication(False)
            Dim items As MenuItem() = MainForm.Instance.miFile_RecentApplications.MenuItems.Cast(Of MenuItem)().ToArray()
            Dim closed As Boolean = String.IsNullOrEmpty(ApplicationFunctions.GetApplicationName())
            items(0).PerformClick()
            Dim open As Boolean = WaitFor(Function() ApplicationFunctions.GetApplicationName() = Path.GetFileName(folder) AndAlso FileMenuHandler._OpenApplicationStage = "0", 120)
            Return {items(0).Text, "closed:" & closed, "open:" & open}
        End Function
    End Class

    <Fact>
    Public Sub RecentApplicationsOpenTheApplicationAgain()
        Dim folder As String = DesignerFixture.ApplicationFolder()
        Assert.Equal({"&1 " & folder, "closed:True", "open:True"}, DesignerInstall.Run(Function(s As RecentSession) s.ReopenFromRecent(folder)))
    End Sub

End Class
