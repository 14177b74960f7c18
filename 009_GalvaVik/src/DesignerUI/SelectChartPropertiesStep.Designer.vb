Namespace DesignerUI
Partial Class SelectChartPropertiesStep
    Inherits TSWizards.BaseStep

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents ChartsPropertyGrid As System.Windows.Forms.PropertyGrid

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ChartsPropertyGrid = New System.Windows.Forms.PropertyGrid
        Me.pnlStepDescription.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlStepDescription
        '
        Me.pnlStepDescription.Margin = New System.Windows.Forms.Padding(4)
        Me.pnlStepDescription.Size = New System.Drawing.Size(619, 20)
        '
        'lblStepDescription
        '
        Me.lblStepDescription.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblStepDescription.Size = New System.Drawing.Size(565, 20)
        Me.lblStepDescription.Text = "Enter a function name.  You can use this function in formulas."
        '
        'ChartsPropertyGrid
        '
        Me.ChartsPropertyGrid.Location = New System.Drawing.Point(0, 0)
        Me.ChartsPropertyGrid.Name = "ChartsPropertyGrid"
        Me.ChartsPropertyGrid.Size = New System.Drawing.Size(925, 372)
        Me.ChartsPropertyGrid.TabIndex = 1
        '
        'SelectChartPropertiesStep
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.ChartsPropertyGrid)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "SelectChartPropertiesStep"
        Me.Size = New System.Drawing.Size(972, 488)
        Me.StepDescription = "Enter a function name.  You can use this function in formulas."
        Me.Controls.SetChildIndex(Me.ChartsPropertyGrid, 0)
        Me.Controls.SetChildIndex(Me.pnlStepDescription, 0)
        Me.pnlStepDescription.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
