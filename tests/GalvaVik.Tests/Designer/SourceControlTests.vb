Imports GalvaVik.Designer
Imports GalvaVik.DesignerUI
Imports GalvaVik.DesignerUI.PageBuilder
Imports GalvaVik.DesignerUI.Main

' D33: Build ▸ Source Control, the read-only file policy, from the main window behind the licence (DesignerWindow) in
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

End Class
