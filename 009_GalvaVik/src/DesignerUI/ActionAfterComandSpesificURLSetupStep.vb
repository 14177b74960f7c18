Namespace DesignerUI

    ''' <summary>
    ''' The page to go to, or to open in a pop-up or a new window.
    ''' </summary>
    Friend Class ActionAfterComandSpesificURLSetupStep
        Inherits ActionAfterCommandWizardBaseStep

        Friend WithEvents txtURL As TextBox

        Friend Sub New()
            MyBase.New()
            Me.StepDescription = "Enter the URL of the page to go to"
            Me.txtURL = AddTextField("URL:", 0)
        End Sub

        ''' <summary>
        ''' An edited URL action starts with its stored URL; the page actions Back and Close are no
        ''' URL. The page typed or chosen here lets the wizard finish: Next and Finish check it first.
        ''' </summary>
        Public Overrides Sub OnShowStep(ByVal e As TSWizards.ShowStepEventArgs)
            MyBase.OnShowStep(e)
            Me.EnableFinishStep(True)
            Me.EnableFinishButton(True)
            If Me.txtURL.Text <> "" Then Return
            Dim dlg As ActionAfterCommandWizardDialog = ActionAfterCommandWizardDialog.Instance
            If dlg.SelectedActionAfterCommand IsNot Nothing AndAlso dlg.SelectedActionAfterCommand.Value = ButtonPropertiesPanel.AFC_GOTO Then
                Me.txtURL.Text = dlg.CurrentBindingControl.GetPassthrough(dlg.GetPropertyName(ButtonPropertiesPanel.PASSTHROUGH_REDIRECT_URL))
            End If
        End Sub

        Public Overrides Sub OnValidateStep(ByVal e As System.ComponentModel.CancelEventArgs)
            MyBase.OnValidateStep(e)
            If Me.txtURL.Text.Trim() = "" Then
                MessageBox.Show("Please enter the URL of the page.", "URL is missing")
                e.Cancel = True
                Return
            End If
            Dim typeStep As ActionAfterCommandTypeSelectionStep = CurrentWizard._actionTypeSelectionStep
            If typeStep.rbtnPopup.Checked Then
                Me.SetSummaryTextOfFinishStep("Open in modal pop-up: " & Me.txtURL.Text.Trim())
            ElseIf typeStep.rbtnNewWindow.Checked Then
                Me.SetSummaryTextOfFinishStep("Open in new window: " & Me.txtURL.Text.Trim())
            Else
                Me.SetSummaryTextOfFinishStep(ButtonPropertiesPanel.AFC_GOTO_TEXT & Me.txtURL.Text.Trim())
            End If
            Me.EnableFinishStep(True)
            Me.EnableFinishButton(True)
        End Sub

    End Class

End Namespace
