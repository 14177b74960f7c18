' Collects the From, To, CC and BCC addresses of an after-command e-mail. In edit mode it preloads
' them once from the button's passthroughs under the wizard's e-mail prefix, and it requires From
' and To before the content step is enabled.
Imports System.Web

Namespace DesignerUI

    ''' <summary>
    ''' Sender and recipients of the e-mail sent after the command.
    ''' </summary>
    Friend Class ActionAfterComandEmailAddressesSetupStep
        Inherits ActionAfterCommandWizardBaseStep

        Friend WithEvents txtFrom As TextBox
        Friend WithEvents txtTo As TextBox
        Friend WithEvents txtCC As TextBox
        Friend WithEvents txtBCC As TextBox
        ''' <summary>
        ''' Set on the first show, so later shows after Back and Next keep what the user typed.
        ''' </summary>
        Private _loaded As Boolean

        Friend Sub New()
            MyBase.New()
            Me.StepDescription = "Enter the e-mail addresses"
            ' Rows 0 to 3 place the fields at tops 56, 86, 116 and 146.
            Me.txtFrom = AddTextField("From:", 0)
            Me.txtTo = AddTextField("To:", 1)
            Me.txtCC = AddTextField("CC:", 2)
            Me.txtBCC = AddTextField("BCC:", 3)
        End Sub

        ''' <summary>
        ''' The first show of an edited e-mail action loads its stored addresses.
        ''' </summary>
        Public Overrides Sub OnShowStep(ByVal e As TSWizards.ShowStepEventArgs)
            MyBase.OnShowStep(e)
            If _loaded Then Return
            _loaded = True
            Dim dlg As ActionAfterCommandWizardDialog = ActionAfterCommandWizardDialog.Instance
            If dlg.WizardMode <> ActionAfterCommandWizardDialog.MODE_EDIT Then Return
            Dim prefix As String = CurrentWizard.EmailTagPrefix()
            ' The wizard's save stores these URL-encoded, so they are decoded here for display.
            Me.txtFrom.Text = HttpUtility.UrlDecode(dlg.CurrentBindingControl.GetPassthrough(prefix & "From"))
            Me.txtTo.Text = HttpUtility.UrlDecode(dlg.CurrentBindingControl.GetPassthrough(prefix & "To"))
            Me.txtCC.Text = HttpUtility.UrlDecode(dlg.CurrentBindingControl.GetPassthrough(prefix & "CC"))
            Me.txtBCC.Text = HttpUtility.UrlDecode(dlg.CurrentBindingControl.GetPassthrough(prefix & "BCC"))
        End Sub

        Public Overrides Sub OnValidateStep(ByVal e As System.ComponentModel.CancelEventArgs)
            MyBase.OnValidateStep(e)
            ' A From or To that holds only whitespace counts as missing; CC and BCC may stay
            ' empty.
            If Me.txtFrom.Text.Trim() = "" OrElse Me.txtTo.Text.Trim() = "" Then
                MessageBox.Show("Please enter the From and To addresses.", "E-mail address is missing")
                e.Cancel = True
                Return
            End If
            ' The content step that follows is enabled only after this step validates.
            Me.EnableEmailContentSetupStep(True)
        End Sub

    End Class

End Namespace
