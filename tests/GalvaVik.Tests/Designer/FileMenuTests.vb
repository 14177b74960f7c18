Imports System.Reflection
Imports System.Windows.Forms
Imports GalvaVik.Designer
Imports GalvaVik.DesignerUI
Imports GalvaVik.DesignerUI.Main

' The File menu's open, save, close and exit, from the main window behind the licence (as DesignerStartTests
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

    ' File > Open Recent Applications lists the application opened last; its item opens it again after File > Close.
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

    ' A change typed into a code file, File > Save, then File > Close, then File > Exit: the window closes, and the
    ' designer settings and both docking layouts are written.
    Public Class SaveSession
        Inherits EditMenuTests.CodeFileSession

        Public Function TypeSaveCloseAndExit(file As String) As String()
            Dim editor As TextBoxBase = OpenCodeFile()
            editor.Select(editor.Text.IndexOf("first"), 5)
            editor.SelectedText = "second"
            MainForm.Instance.miFile_Save.PerformClick()
            Dim saved As String = IO.File.ReadAllText(file)
            MainForm.Instance.miFile_CloseApplication.PerformClick()
            Dim closed As String = "closed:" & String.IsNullOrEmpty(ApplicationFunctions.GetApplicationName())
            Dim started As DateTime = DateTime.Now.AddSeconds(-1)
            Dim docking As String() = {SharedUtils.GetDesignerPath("", "") & "\Docking.config", SharedUtils.GetDesignerPath("", "") & "\Docking2.config"}
            For Each f As String In docking
                IO.File.Delete(f)
            Next
            MainForm.Instance.miFile_Exit.PerformClick()
            DesignerWindow.Pump(1)
            Return {"saved:" & saved.Contains("Title = ""second"""), closed, "exited:" & MainForm.Instance.IsDisposed,
                    "settings:" & (IO.File.GetLastWriteTime(SharedUtils.GetDesignerPath("", "Designer.config")) >= started),
                    "docking:" & docking.All(Function(f) IO.File.Exists(f))}.Concat(Messages.Where(Function(m) Not m.StartsWith("Trial Edition build limit"))).ToArray()
        End Function
    End Class

    <Fact>
    Public Sub SaveWritesTheChangeAndCloseThenExitEndTheDesigner()
        Dim folder As String = EditMenuTests.ApplicationWithCodeFile("designer-app-save")
        Dim file As String = Path.Combine(folder, "App_Code", "Business Layer", "Notes.cs")
        Assert.Equal({"saved:True", "closed:True", "exited:True", "settings:True", "docking:True"}, DesignerFixture.Run(Function(s As SaveSession) s.TypeSaveCloseAndExit(file), folder))
    End Sub

    ' An application last saved by an older designer (a copy of the fixture whose AppInfo.xml and one page name
    ' 10.2.1): File > Open leads to the migration wizard.
    Public Class MigrationSession
        Inherits DesignerSession

        ' File > Open of the folder; act runs in the migration wizard once it shows (its activation, raised as a window manager would, builds the wizard).
        Private Function OpenInWizard(folder As String, act As Action(Of MigrationWizardDialog, MigrationWizard)) As Boolean
            Dim shown As Boolean = False
            Drive(Sub() OpenApplication(folder),
                  Function() Application.OpenForms.OfType(Of MigrationWizardDialog)().FirstOrDefault(),
                  Sub(dlg)
                      If shown Then Return
                      shown = True
                      Activate(dlg)
                      act(dlg, dlg.Controls.OfType(Of MigrationWizard)().First())
                  End Sub,
                  Sub(dlg) dlg.Close())
            Return shown
        End Function

        Public Function OpenOlder(folder As String) As String()
            Start()
            Dim info As String = Path.Combine(folder, "AppInfo.xml")
            Dim page As String = Path.Combine(folder, "Customers", "Show-Customers.xml")
            Dim result As New List(Of String)
            ' As it is: Finish is refused without the Migration licence feature (its FeatureMessage), and the open ends.
            Dim refusal As String = ""
            Dim closer As Timer = ClosingRefusals(Sub(text) refusal &= text)
            result.Add("wizard:" & OpenInWizard(folder, Sub(dlg, wizard) GetType(MigrationWizard).GetMethod("OnFinishClicked", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(wizard, {EventArgs.Empty})))
            closer.Stop()
            result.Add("refused:" & refusal.Contains("Migration feature") & ", open:" & (GalvaVik.Designer.ApplicationFunctions.GetApplicationName() = Path.GetFileName(folder)) & ", " & AppInfoVersion(info))
            ' Past the checks: the migration from just past its licence check (MigrateApplicationLicensed, the real pass as
            ' MigrateThread runs it) ends without error, then Finish closes the wizard with OK.
            result.Add("wizard:" & OpenInWizard(folder,
                Sub(dlg, wizard)
                    MigrationUtils.TestMode = False
                    Log("migrated:" & MainForm.Instance.CurrentMigrationUtils.MigrateApplicationLicensed())
                    dlg.DialogResult = DialogResult.OK
                End Sub))
            result.Add("open:" & (GalvaVik.Designer.ApplicationFunctions.GetApplicationName() = Path.GetFileName(folder)) & ", " & AppInfoVersion(info) & ", page " & New GalvaVik.Designer.Cdf.ComponentDefinition(page).GetVersion().ToString())
            Return result.Concat(_log).ToArray()
        End Function

        ' The backup step (with a backup, given the folder that holds the application, where the backup would be the
        ' application itself), Next: whether it is refused and the application is kept, then the messages it shows.
        Public Function BackupIntoTheFolderAbove(folder As String) As String()
            Start()
            Dim result As New List(Of String)
            OpenInWizard(folder,
                Sub(dlg, wizard)
                    Dim backup As MWBackupStep = CType(GetType(MigrationWizard).GetField("_step2", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(wizard), MWBackupStep)
                    backup.OnShowStep(Nothing)
                    backup.cbxCreateBackup.Checked = True
                    backup.tbxBackupDirectory.Text = Path.GetDirectoryName(folder)
                    Dim shown As Integer = Messages.Length
                    Dim e As New System.ComponentModel.CancelEventArgs()
                    GetType(MWBackupStep).GetMethod("MWBackupStep_ValidateStep", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(backup, {backup, e})
                    result.Add("refused:" & e.Cancel & ", kept:" & File.Exists(Path.Combine(folder, "AppInfo.xml")))
                    result.AddRange(Messages.Skip(shown))
                End Sub)
            Return result.ToArray()
        End Function

        Private Shared Function AppInfoVersion(file As String) As String
            Dim doc As New Xml.XmlDocument()
            doc.Load(file)
            Return doc.SelectSingleNode("//option[@name='Version']/value").InnerText
        End Function
    End Class

    <Fact>
    Public Sub AnOlderApplicationOpensInTheMigrationWizard()
        Dim folder As String = DesignerFixture.CopyApplication(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "designer-app-migrate", DesignerFixture.AppName))
        For Each f As String In {Path.Combine(folder, "AppInfo.xml"), Path.Combine(folder, "Customers", "Show-Customers.xml")}
            File.WriteAllText(f, Text.RegularExpressions.Regex.Replace(File.ReadAllText(f), "(<option name=""Version"">\s*<value>|<Version>)11\.1\.0<", "${1}10.2.1<"))
        Next
        Assert.Equal({"wizard:True", "refused:True, open:False, 10.2.1", "wizard:True", "open:True, 11.1.0, page 11.1.0", "migrated:True"}, DesignerInstall.Run(Function(s As MigrationSession) s.OpenOlder(folder)))
    End Sub

    ' The version 5 migration of a table's button group keeps a save-and-new button as a button of its own: it is not
    ' taken for the designer's New button (whose name it holds), which the migration writes anew in the button bar.
    <Fact>
    Public Sub TheVersion5MigrationKeepsASaveAndNewButtonAsItsOwn()
        Dim table As String = "<GEN:GROUP NAME=""OrdersButtons""><td><GEN:BUTTON NAME=""OrdersSaveAndNewButton""/></td></GEN:GROUP>"
        Dim designerButtons As New Collections.ArrayList(), customButtons As New Collections.ArrayList()
        Dim migration As Object = Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(MigrationUtils))
        GetType(MigrationUtils).GetMethod("RemoveButtonTags", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(migration, {table, 0, table.IndexOf("</GEN:GROUP>"), designerButtons, customButtons})
        Assert.Equal("designer: ; custom: <td><GEN:BUTTON NAME=""OrdersSaveAndNewButton""/></td>", "designer: " & String.Join(",", designerButtons.ToArray()) & "; custom: " & String.Join(",", customButtons.ToArray()))
    End Sub

    ' In the migration wizard, the backup step given the folder that holds the application is refused with its own
    ' message alone; the application is not offered for overwriting.
    <Fact>
    Public Sub TheBackupStepRefusesTheFolderHoldingTheApplication()
        Dim folder As String = DesignerFixture.CopyApplication(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "designer-app-backup", DesignerFixture.AppName))
        File.WriteAllText(Path.Combine(folder, "AppInfo.xml"), Text.RegularExpressions.Regex.Replace(File.ReadAllText(Path.Combine(folder, "AppInfo.xml")), "(<option name=""Version"">\s*<value>)11\.1\.0<", "${1}10.2.1<"))
        Assert.Equal({"refused:True, kept:True", "Select Folder: Your application already exists under " & Path.GetDirectoryName(folder) & " . Please select another folder."},
                     DesignerInstall.Run(Function(s As MigrationSession) s.BackupIntoTheFolderAbove(folder)))
    End Sub

    ' The migration to 4.3 gives the filter table and the pagination table their region ids; a width on either table
    ' is no id of its own.
    <Fact>
    Public Sub TheMigrationGivesRegionIdsToTablesWithAWidth()
        Dim html As String = "<table width=""100%""><tr><td><!-- Search & Filter Area --></td></tr></table>" &
                             "<!-- Pagination Area --><table width=""100%""><tr><td></td></tr></table>"
        Dim utils As Object = Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(MigrationUtils))
        Dim migrated As String = CStr(GetType(MigrationUtils).GetMethod("addIdsForTriStateButton", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(utils, {html}))
        Assert.Contains("<table id=""FilterRegion""  width=""100%"">", migrated)
        Assert.Contains("<table id=""PaginationRegion""  width=""100%"">", migrated)
    End Sub

    ' The migration to 4.3 gives a table after a scrolling table (which has no old collapsible button) the toggle link in
    ' place of its own button (the scrolling table's pass took the button away).
    <Fact>
    Public Sub TheMigrationGivesTheToggleLinkToATableAfterAScrollingTable()
        Dim page As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "migration-toggle.html")
        File.WriteAllText(page, "<GEN:Table NAME=""Notes"" FILE=""../Shared/Scrolling.html""><table><tr><td></td></tr></table></GEN:Table>" &
                                "<GEN:Table NAME=""Orders"" FILE=""../Shared/Table.html""><table><tr><td class=""dialogHeaderExpandCollapseIcon""><img/></td></tr></table></GEN:Table>")
        Dim utils As Object = Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(MigrationUtils))
        GetType(MigrationUtils).GetMethod("RemoveCollapsibleButton", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(utils, {page})
        Dim migrated As String = File.ReadAllText(page)
        Assert.True(migrated.Contains("toggleRegions(this);") AndAlso Not migrated.Contains("dialogHeaderExpandCollapseIcon"), migrated)
    End Sub

End Class
