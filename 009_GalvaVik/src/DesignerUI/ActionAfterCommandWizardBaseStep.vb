' Gives each action-after-command step access to the running wizard and its shared step fields.
' Through them one step can switch another on or off, set the finish step's summary and back link,
' and lay out labelled text boxes in a fixed grid.
Namespace DesignerUI

    ''' <summary>
    ''' Base of the action-after-command steps: the step heading, and the switches by which a step
    ''' opens or closes the later steps, the Finish button and the finish step's summary.
    ''' </summary>
    Friend Class ActionAfterCommandWizardBaseStep
        Inherits TSWizards.BaseStep

        Friend Sub New()
            MyBase.New()
        End Sub

        Protected ReadOnly Property CurrentWizard() As ActionAfterCommandWizard
            Get
                ' The wizard is resolved through the dialog opened last, so a step works only
                ' while its own dialog is that instance.
                Return ActionAfterCommandWizardDialog.Instance.CurrentWizard
            End Get
        End Property

        Protected Sub SetPreviousStepOfFinishStep(ByVal stepName As String)
            ' The wizard sets no back link for the finish step, which both the URL step and the
            ' content step lead to; this call sets it.
            CurrentWizard._finishStep.PreviousStep = stepName
        End Sub

        Protected Sub SetSummaryTextOfFinishStep(ByVal text As String)
            CurrentWizard._finishStep.SummaryText = text
        End Sub

        Protected Sub EnableSpesificURLSetupStep(ByVal enabled As Boolean)
            EnableStep(CurrentWizard._spesificURLSetupStep, enabled)
        End Sub

        Protected Sub EnableEmailAddressesSetupStep(ByVal enabled As Boolean)
            EnableStep(CurrentWizard._emailAddressesSetupStep, enabled)
        End Sub

        Protected Sub EnableEmailContentSetupStep(ByVal enabled As Boolean)
            EnableStep(CurrentWizard._emailContentSetupStep, enabled)
        End Sub

        Protected Sub EnableFinishStep(ByVal enabled As Boolean)
            EnableStep(CurrentWizard._finishStep, enabled)
        End Sub

        Protected Sub EnableFinishButton(ByVal enabled As Boolean)
            CurrentWizard.FinishEnabled = enabled
        End Sub

        ''' <summary>
        ''' Adds a caption and a text box on the given row under the step heading.
        ''' </summary>
        Protected Function AddTextField(ByVal caption As String, ByVal row As Integer) As TextBox
            ' Rows are 30 pixels apart starting at a top of 56, so row 2 starts at 116. The
            ' caption sits 3 pixels lower to line up with the box's text, and the box is anchored
            ' right so it widens with the step.
            Dim top As Integer = 56 + row * 30
            Dim lbl As New Label()
            lbl.Text = caption
            lbl.AutoSize = True
            lbl.Location = New System.Drawing.Point(16, top + 3)
            Dim txt As New TextBox()
            txt.Location = New System.Drawing.Point(130, top)
            txt.Width = 400
            txt.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
            Me.Controls.Add(lbl)
            Me.Controls.Add(txt)
            Return txt
        End Function

        Private Sub EnableStep(ByVal wizardStep As TSWizards.BaseStep, ByVal enabled As Boolean)
            If enabled Then
                ' Maps the flag onto the wizard's EnableStep or DisableStep.
                CurrentWizard.EnableStep(wizardStep)
            Else
                CurrentWizard.DisableStep(wizardStep)
            End If
        End Sub

    End Class

End Namespace
