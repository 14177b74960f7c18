Imports System.Reflection
Imports System.Windows.Forms
Imports GalvaVik.DesignerUI
Imports GalvaVik.DesignerUI.Main

' Build, run and deploy from the Build and Tools menus (D35, D36), in the install domain behind the licence.
<Collection("WinForms")>
Public Class BuildRunDeployTests

    Public Class Designer
        Inherits MarshalByRefObject

        Private _form As MainForm

        Private Sub Open()
            GalvaVik.Designer.AppInfoSettings.ReplaceWith(GalvaVik.Designer.AppInfoSettings.CreateApplicationSettings(New GalvaVik.Designer.AppwizardOptions()))
            _form = New MainForm(New String() {})
            GetType(MainForm).GetField("_initialActivation", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(_form, False)
            _form.Show()
            ContextManager.SetNoOpenApplication()
            Application.DoEvents()
        End Sub

        ' Clicks a menu item; while its modal window is open, hands it (activated, as a window manager would) to
        ' answer, which closes it and returns what the test reads.
        Private Function ClickWithModal(item As Func(Of MainForm, MenuItem), answer As Func(Of Form, String)) As String
            Dim result As String = Nothing
            Dim timer As New Timer With {.Interval = 100}
            AddHandler timer.Tick, Sub()
                                       Dim modal As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f IsNot _form AndAlso f.Modal)
                                       If modal Is Nothing Then Return
                                       timer.Stop()
                                       GetType(Form).GetMethod("OnActivated", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(modal, {EventArgs.Empty})
                                       Application.DoEvents()
                                       result = answer(modal)
                                   End Sub
            timer.Start()
            Open()
            item(_form).PerformClick()
            timer.Dispose()
            _form.Dispose()
            Return result
        End Function

        ' Build > Re-register ASP.NET with IIS: the caption and text of the message it shows.
        Public Function ReRegisterAspNet() As String
            Return ClickWithModal(Function(f) f.miBuild_AspNetReg, Function(modal)
                                                                       Dim text As String = CStr(modal.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(modal))
                                                                       modal.Close()
                                                                       Return modal.Text & ": " & text
                                                                   End Function)
        End Function

        ' Tools > Deployment Wizard: the intro's Next shows the type step, with its preselected type ready to go on.
        Public Function DeploymentTypeStep() As String
            Return ClickWithModal(Function(f) f.miDeploy_DeploymentWizard, Function(modal)
                                                                       Dim wizard As DeploymentWizard = CType(modal, DeploymentWizardDialog).CurrentWizard
                                                                       CType(wizard.WizardNextButton, Button).PerformClick()
                                                                       Dim shown As String = wizard.GetCurrentStep().Name & " " & wizard.DeploymentType.ToString() & " next:" & wizard.NextEnabled.ToString()
                                                                       modal.Close()
                                                                       Return shown
                                                                   End Function)
        End Function
    End Class

    ' What a call on the designer in its own install domain returns.
    Private Shared Function InDesigner(work As Func(Of Designer, String)) As String
        Return DesignerInstall.Run(work)
    End Function

    ' D35: with no IIS here the designer says so and opens no registration dialog.
    <Fact>
    Public Sub ReRegisterAspNetSaysIisIsNotInstalled()
        Assert.Equal("Registration not available: IIS is not installed on this machine.", InDesigner(Function(d) d.ReRegisterAspNet()))
    End Sub

    ' D36: the type step's preselected Deployment folder sets up the wizard's next steps.
    <Fact>
    Public Sub DeploymentWizardTypeStepGoesOnWithTheDeploymentFolder()
        Assert.Equal("Step0 CreateDeploymentFolder next:True", InDesigner(Function(d) d.DeploymentTypeStep()))
    End Sub

End Class
