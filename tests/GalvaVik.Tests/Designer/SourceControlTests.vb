Imports GalvaVik.Designer
Imports GalvaVik.DesignerUI
Imports GalvaVik.DesignerUI.PageBuilder
Imports GalvaVik.DesignerUI.Main

' Build ▸ Source Control, the read-only file policy, from the main window behind the licence (DesignerWindow) in
' the install domain.
<Collection("WinForms")>
Public Class SourceControlTests

    Public Class SourceControlMenu
        Inherits MarshalByRefObject

        ' A read-only file written before and after the dialog's choice changes from "Alert you" to "Overwrite".
        Public Function ChooseOverwrite(file As String) As String()
            Dim form As MainForm = DesignerWindow.Show()
            Dim parts As New List(Of String)
            Try
                ' "Alert you": the write is asked about (the question closed unanswered) and refused.
                Dim asked As List(Of String) = ModalDialogs.Drive(Of MainForm)(
                    Sub() parts.Add("before:" & PageUtils.IsWriteAllowed(file)))
                parts.Add("asked:" & String.Join(",", asked))
                parts.Add("readOnly:" & New FileInfo(file).IsReadOnly)
                ModalDialogs.Drive(Of SourceControl)(
                    Sub() form.miBuild_OverrideReadOnly.PerformClick(),
                    Sub(d)
                        parts.Add("shown:" & If(d.rbnAlert.Checked, "alert", "overwrite"))
                        d.rbnOverwrite.Checked = True
                        d.btnOK.PerformClick()
                    End Sub)
                parts.Add("saved:" & IO.File.ReadAllText(SharedUtils.GetDesignerPath("", "Designer.config")).Contains("<add key=""OverrideReadOnly"" value=""True"" />"))
                ModalDialogs.Drive(Of SourceControl)(
                    Sub() form.miBuild_OverrideReadOnly.PerformClick(),
                    Sub(d)
                        parts.Add("reopened:" & If(d.rbnAlert.Checked, "alert", "overwrite"))
                        d.bntCancel.PerformClick()
                    End Sub)
                ' "Overwrite": allowed without a question, the read-only flag cleared.
                parts.Add("after:" & PageUtils.IsWriteAllowed(file))
                parts.Add("readOnly:" & New FileInfo(file).IsReadOnly)
            Finally
                ' The install folder's settings serve the later tests of the run.
                DesignerSettings.Current.OverrideReadOnly = False
                form.Dispose()
            End Try
            Return parts.ToArray()
        End Function

        ' F1 pressed in the open dialog (its KeyDown), then Cancel: the message boxes shown.
        Public Function PressF1() As String()
            Dim form As MainForm = DesignerWindow.Show()
            Try
                Return ModalDialogs.Drive(Of SourceControl)(
                    Sub() form.miBuild_OverrideReadOnly.PerformClick(),
                    Sub(d)
                        GetType(Windows.Forms.Control).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(d, {New Windows.Forms.KeyEventArgs(Windows.Forms.Keys.F1)})
                        DesignerWindow.Pump(1)
                        d.bntCancel.PerformClick()
                    End Sub).ToArray()
            Finally
                form.Dispose()
            End Try
        End Function

        ' The folders named read-only in a folder whose .svn folder holds a read-only file, then that file's flag.
        Public Function CheckFolder(folder As String, file As String) As String()
            Dim form As MainForm = DesignerWindow.Show()
            Try
                Return {String.Join(",", PageUtils.IsDirectoryWritable(folder)), "readOnly:" & New FileInfo(file).IsReadOnly}
            Finally
                form.Dispose()
            End Try
        End Function
    End Class

    <Fact>
    Public Sub OverwriteChoiceIsSavedAndLetsAReadOnlyFileBeWritten()
        Dim file As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "source-control.aspx")
        IO.File.WriteAllText(file, "page")
        Dim info As New FileInfo(file) With {.IsReadOnly = True}
        Dim domain As AppDomain = Nothing
        Dim menu As SourceControlMenu = DesignerInstall.Create(Of SourceControlMenu)(domain)
        Try
            Assert.Equal({"before:False", "asked:Save Changes?", "readOnly:True", "shown:alert", "saved:True", "reopened:overwrite",
                          "after:True", "readOnly:False"}, menu.ChooseOverwrite(file))
        Finally
            AppDomain.Unload(domain)
            info.IsReadOnly = False
        End Try
    End Sub

    ' F1 in the dialog opens its help page once.
    <Fact>
    Public Sub F1OpensTheHelpPageOnce()
        Dim domain As AppDomain = Nothing
        Dim menu As SourceControlMenu = DesignerInstall.Create(Of SourceControlMenu)(domain)
        Try
            Dim browsed As String() = HelpMenuTests.BrowsedBy(Sub() Assert.Empty(menu.PressF1()))
            Assert.True(browsed.Length = 1 AndAlso browsed(0).EndsWith("/SourceControl.htm"), String.Join(Environment.NewLine, browsed))
        Finally
            AppDomain.Unload(domain)
        End Try
    End Sub

    ' The .svn folder Subversion keeps read-only is passed over (its files made writable) when a folder is checked.
    <Fact>
    Public Sub SubversionFolderIsNotNamedReadOnly()
        Dim folder As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "source-control-svn")
        Dim file As String = Path.Combine(folder, ".svn", "entries")
        Directory.CreateDirectory(Path.GetDirectoryName(file))
        IO.File.WriteAllText(file, "12")
        Dim info As New FileInfo(file) With {.IsReadOnly = True}
        Dim domain As AppDomain = Nothing
        Dim menu As SourceControlMenu = DesignerInstall.Create(Of SourceControlMenu)(domain)
        Try
            Assert.Equal({"", "readOnly:False"}, menu.CheckFolder(folder, file))
        Finally
            AppDomain.Unload(domain)
            info.IsReadOnly = False
        End Try
    End Sub

    ' With Alert, Rebuild All leaves a generated data-access file made read-only (and changed) by hand as it is and names
    ' it in the build's warnings (its path as the designer joins it, with "\"); with Overwrite, the next Rebuild All
    ' rewrites it and warns of nothing.
    <Fact>
    Public Sub RebuildAllNamesTheReadOnlyFileItLeftAndOverwriteRewritesIt()
        Dim folder As String = DesignerFixture.CopyApplication(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "build-apps", "read-only", DesignerFixture.AppName))
        Dim file As String = Path.Combine(folder, "App_Code", "Data Access Layer", "BaseCustomersSqlTable.cs")
        Dim checkedIn As String = "// Checked in." & vbLf & "namespace GalvaVikApp.Data { public class BaseCustomersSqlTable : BaseClasses.Data.SqlProvider.DynamicMySqlAdapter" &
            " { public BaseCustomersSqlTable(string connectionName) : base(connectionName) { } } }"
        IO.File.WriteAllText(file, checkedIn)
        IO.File.SetAttributes(file, FileAttributes.ReadOnly)
        Dim result As String() = DesignerFixture.Run(Function(session As ReadOnlyBuildSession) session.RebuildAll(file), folder)
        Dim shown As String = String.Join(Environment.NewLine, result)
        Assert.True(result(0) = "Finished.|0 error(s), 1 warning(s).|" & checkedIn AndAlso result(1).Replace("\", "/").Contains(file), shown)
        Assert.True(result(2).StartsWith("Finished.||") AndAlso result(2).Contains("// Generated: the database access") AndAlso result(3) = "", shown)
    End Sub

    ''' <summary>Rebuild All after Build ▸ Source Control's Alert, then after its Overwrite: for each, the status dialog's
    ''' last message, its count of errors and warnings and the file's text, then its warnings.</summary>
    Public Class ReadOnlyBuildSession
        Inherits DesignerSession

        Public Function RebuildAll(file As String) As String()
            Dim result As New List(Of String)
            Try
                For Each overwrite As Boolean In {False, True}
                    ModalDialogs.Drive(Of SourceControl)(
                        Sub() MainForm.Instance.miBuild_OverrideReadOnly.PerformClick(),
                        Sub(d)
                            d.rbnAlert.Checked = Not overwrite
                            d.rbnOverwrite.Checked = overwrite
                            d.btnOK.PerformClick()
                        End Sub)
                    Dim dialog As BuildStatusDialog = Build(New BuildStatusDialog(False, True, False, False, Nothing, DesignerSettings.Current.UsePreCompilation, Nothing, False))
                    result.Add(dialog.lblProgressMessage.Text & "|" & dialog.lblErrorMessage.Text & "|" & IO.File.ReadAllText(file))
                    result.Add(String.Join(vbLf, dialog._warnings.Cast(Of String)()))
                    dialog.Close()
                Next
            Finally
                DesignerSettings.Current.OverrideReadOnly = False
            End Try
            Return result.ToArray()
        End Function
    End Class

End Class
