Namespace DesignerUI
    Partial Friend Class IXVIVANFinishStep
        Inherits TSWizards.BaseStep

        'UserControl overrides dispose to clean up the component list.
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
            MyBase.Dispose(disposing)
        End Sub

        'Required by the Windows Form Designer
        Private components As System.ComponentModel.IContainer

        Friend WithEvents lblInstructions As System.Windows.Forms.Label

        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.  
        'Do not modify it using the code editor.
        <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            Me.lblInstructions = New System.Windows.Forms.Label
            Me.pnlStepDescription.SuspendLayout()
            Me.SuspendLayout()
            '
            'lblStepDescription
            '
            Me.lblStepDescription.Text = "Click Finish to apply your Batch Meister settings."
            '
            'IXVIVANFinishStep
            '
            Me.Name = "IXVIVANFinishStep"
            Me.PreviousStep = "Step2"
            Me.StepDescription = "Click Finish to apply your Batch Meister settings."
            Me.StepTitle = "Finish"
            Me.Controls.SetChildIndex(Me.pnlStepDescription, 0)
            Me.pnlStepDescription.ResumeLayout(False)
            Me.ResumeLayout(False)

        End Sub

    End Class
End Namespace
