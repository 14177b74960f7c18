' Shows a one-line summary of the chosen action, which the setup steps write through SummaryText
' before the user reaches it. Saving happens in the wizard's Finish handler.
Namespace DesignerUI

    ''' <summary>
    ''' Shows what the button will do after its command; Finish saves it.
    ''' </summary>
    Friend Class ActionAfterComandFinishStep
        Inherits ActionAfterCommandWizardBaseStep

        Private lblSummary As Label

        Friend Sub New()
            MyBase.New()
            Me.StepDescription = "Click Finish to save the action"
            Me.lblSummary = New Label()
            Me.lblSummary.AutoSize = True
            ' The label sits where AddTextField puts a row-0 caption, just under the step heading.
            Me.lblSummary.Location = New System.Drawing.Point(16, 59)
            Me.Controls.Add(Me.lblSummary)
        End Sub

        Friend Property SummaryText() As String
            Get
                Return Me.lblSummary.Text
            End Get
            Set(ByVal value As String)
                Me.lblSummary.Text = value
            End Set
        End Property

    End Class

End Namespace
