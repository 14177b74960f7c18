Namespace DesignerUI
Partial Class FiltersNameStep

    'UserControl overrides dispose to clean up the component list.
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.tbxFuncName = New System.Windows.Forms.TextBox
        Me.lblName = New System.Windows.Forms.Label
        Me.lblExamples = New System.Windows.Forms.Label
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
        'tbxFuncName
        '
        Me.tbxFuncName.Location = New System.Drawing.Point(129, 31)
        Me.tbxFuncName.Name = "tbxFuncName"
        Me.tbxFuncName.Size = New System.Drawing.Size(316, 20)
        Me.tbxFuncName.TabIndex = 7
        '
        'lblName
        '
        Me.lblName.AutoSize = True
        Me.lblName.Location = New System.Drawing.Point(29, 34)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(94, 13)
        Me.lblName.TabIndex = 8
        Me.lblName.Text = "My function name:"
        '
        'lblExamples
        '
        Me.lblExamples.AutoSize = True
        Me.lblExamples.Location = New System.Drawing.Point(32, 72)
        Me.lblExamples.Name = "lblExamples"
        Me.lblExamples.Size = New System.Drawing.Size(88, 13)
        Me.lblExamples.TabIndex = 9
        Me.lblExamples.Text = "Usage examples:"
        '
        'SumsCountsNameStep
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.lblExamples)
        Me.Controls.Add(Me.lblName)
        Me.Controls.Add(Me.tbxFuncName)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "SumsCountsNameStep"
        Me.Size = New System.Drawing.Size(972, 488)
        Me.StepDescription = "Enter a function name.  You can use this function in formulas."
        Me.Controls.SetChildIndex(Me.tbxFuncName, 0)
        Me.Controls.SetChildIndex(Me.lblName, 0)
        Me.Controls.SetChildIndex(Me.lblExamples, 0)
        Me.Controls.SetChildIndex(Me.pnlStepDescription, 0)
        Me.pnlStepDescription.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tbxFuncName As System.Windows.Forms.TextBox
    Friend WithEvents lblName As System.Windows.Forms.Label
    Friend WithEvents lblExamples As System.Windows.Forms.Label

End Class
End Namespace
