' Collects the subject, content page URL and embed-images choice of an after-command e-mail. In
' edit mode it preloads them once from the passthroughs under the wizard's e-mail prefix. A valid
' step fills the finish summary and enables finishing.
Imports System.Web

Namespace DesignerUI

    ''' <summary>
    ''' Subject and content page of the e-mail sent after the command.
    ''' </summary>
    Friend Class ActionAfterComandEmailContentSetupStep
        Inherits ActionAfterCommandWizardBaseStep

        Friend WithEvents txtSubject As TextBox
        Friend WithEvents txtContentURL As TextBox
        Friend WithEvents cbxEmbedImages As CheckBox
        ''' <summary>
        ''' Keeps the one-time preload from overwriting edits when the step is shown again.
        ''' </summary>
        Private _loaded As Boolean

        Friend Sub New()
            MyBase.New()
            Me.StepDescription = "Enter the e-mail subject and content"
            Me.txtSubject = AddTextField("Subject:", 0)
            Me.txtContentURL = AddTextField("Content URL:", 1)
            Me.cbxEmbedImages = New CheckBox()
            Me.cbxEmbedImages.Text = "Embed images in the e-mail"
            Me.cbxEmbedImages.AutoSize = True
            ' 56 + 2 * 30 = 116 is the top AddTextField gives row 2, and x 130 lines the box up
            ' with the text boxes above it.
            Me.cbxEmbedImages.Location = New System.Drawing.Point(130, 56 + 2 * 30)
            Me.Controls.Add(Me.cbxEmbedImages)
        End Sub

        Public Overrides Sub OnShowStep(ByVal e As TSWizards.ShowStepEventArgs)
            MyBase.OnShowStep(e)
            If _loaded Then Return
            _loaded = True
            Dim dlg As ActionAfterCommandWizardDialog = ActionAfterCommandWizardDialog.Instance
            If dlg.WizardMode <> ActionAfterCommandWizardDialog.MODE_EDIT Then Return
            Dim prefix As String = CurrentWizard.EmailTagPrefix()
            Me.txtSubject.Text = HttpUtility.UrlDecode(dlg.CurrentBindingControl.GetPassthrough(prefix & "Subject"))
            Me.txtContentURL.Text = HttpUtility.UrlDecode(dlg.CurrentBindingControl.GetPassthrough(prefix & "ContentURL"))
            ' The save writes Checked.ToString(), so "True" in any case ticks the box, and a
            ' missing value leaves it clear.
            Me.cbxEmbedImages.Checked = String.Equals(dlg.CurrentBindingControl.GetPassthrough(prefix & "EmbedImages"), "True", StringComparison.InvariantCultureIgnoreCase)
        End Sub

        Public Overrides Sub OnValidateStep(ByVal e As System.ComponentModel.CancelEventArgs)
            MyBase.OnValidateStep(e)
            If Me.txtSubject.Text.Trim() = "" OrElse Me.txtContentURL.Text.Trim() = "" Then
                MessageBox.Show("Please enter the subject and the URL of the content page.", "E-mail content is missing")
                e.Cancel = True
                Return
            End If
            ' For the subject Weekly report the summary reads: Send "Weekly report" email.
            Me.SetSummaryTextOfFinishStep("Send """ & Me.txtSubject.Text.Trim() & """ email")
            ' Both the finish step and the Finish button are enabled, so the user can finish here
            ' or go on to the summary.
            Me.EnableFinishStep(True)
            Me.EnableFinishButton(True)
        End Sub

    End Class

End Namespace
