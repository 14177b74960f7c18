Imports System.Reflection
Imports System.Windows.Forms
Imports GalvaVik.DesignerUI
Imports GalvaVik.DesignerUI.Main

' Run inside an install domain (DesignerInstall.Create): the main window as DoMain's body opens it, past
' InitializeMainForm's licence loop (the first-activation flag cleared).
Friend Module DesignerWindow

    Friend Sub Pump(seconds As Double)
        Dim until As DateTime = DateTime.Now.AddSeconds(seconds)
        While DateTime.Now < until
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
    End Sub

    ' Creates MainForm(args) as the program does and shows it, with no application open.
    Friend Function Show() As MainForm
        ' The constructor reads the framework from the current application settings: before an application is open
        ' they are the defaults.
        GalvaVik.Designer.AppInfoSettings.ReplaceWith(GalvaVik.Designer.AppInfoSettings.CreateApplicationSettings(New GalvaVik.Designer.AppwizardOptions()))
        Dim form As New MainForm(New String() {})
        GetType(MainForm).GetField("_initialActivation", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(form, False)
        form.Show()
        ContextManager.SetNoOpenApplication()
        Pump(1)
        Return form
    End Function

End Module
