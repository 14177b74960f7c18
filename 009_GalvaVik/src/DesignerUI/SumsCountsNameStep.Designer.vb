Namespace DesignerUI
Partial Class SumsCountsNameStep
    Inherits TSWizards.BaseStep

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
        Me.tbxDSName = New System.Windows.Forms.TextBox()
        Me.lblName = New System.Windows.Forms.Label()
        Me.lblExamples = New System.Windows.Forms.Label()
        Me.rbtnTotal = New System.Windows.Forms.RadioButton()
        Me.rbtnContext = New System.Windows.Forms.RadioButton()
        Me.pnlStepDescription.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlStepDescription
        '
        Me.pnlStepDescription.Margin = New System.Windows.Forms.Padding(5)
        Me.pnlStepDescription.Size = New System.Drawing.Size(825, 29)
        '
        'lblStepDescription
        '
        Me.lblStepDescription.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.lblStepDescription.AutoSize = True
        Me.lblStepDescription.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStepDescription.Text = "Enter a data source name.  You can use it in formulas"
        '
        'tbxDSName
        '
        Me.tbxDSName.Location = New System.Drawing.Point(172, 38)
        Me.tbxDSName.Margin = New System.Windows.Forms.Padding(4)
        Me.tbxDSName.Name = "tbxDSName"
        Me.tbxDSName.Size = New System.Drawing.Size(420, 22)
        Me.tbxDSName.TabIndex = 1
        '
        'lblName
        '
        Me.lblName.AutoSize = True
        Me.lblName.Location = New System.Drawing.Point(39, 42)
        Me.lblName.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(128, 17)
        Me.lblName.TabIndex = 8
        Me.lblName.Text = "Data source name:"
        '
        'lblExamples
        '
        Me.lblExamples.AutoSize = True
        Me.lblExamples.Location = New System.Drawing.Point(39, 149)
        Me.lblExamples.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblExamples.Name = "lblExamples"
        Me.lblExamples.Size = New System.Drawing.Size(116, 17)
        Me.lblExamples.TabIndex = 9
        Me.lblExamples.Text = "Formula usage examples:"
        '
        'rbtnTotal
        '
        Me.rbtnTotal.AutoSize = True
        Me.rbtnTotal.Checked = True
        Me.rbtnTotal.Location = New System.Drawing.Point(42, 89)
        Me.rbtnTotal.Name = "rbtnTotal"
        Me.rbtnTotal.Size = New System.Drawing.Size(58, 21)
        Me.rbtnTotal.TabIndex = 2
        Me.rbtnTotal.TabStop = True
        Me.rbtnTotal.Text = "Total"
        Me.rbtnTotal.UseVisualStyleBackColor = True
        '
        'rbtnContext
        '
        Me.rbtnContext.AutoSize = True
        Me.rbtnContext.Location = New System.Drawing.Point(42, 114)
        Me.rbtnContext.Name = "rbtnContext"
        Me.rbtnContext.Size = New System.Drawing.Size(73, 21)
        Me.rbtnContext.TabIndex = 3
        Me.rbtnContext.Text = "Context"
        Me.rbtnContext.UseVisualStyleBackColor = True
        '
        'SumsCountsNameStep
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.lblName)
        Me.Controls.Add(Me.rbtnContext)
        Me.Controls.Add(Me.rbtnTotal)
        Me.Controls.Add(Me.tbxDSName)
        Me.Controls.Add(Me.lblExamples)
        Me.Margin = New System.Windows.Forms.Padding(5)
        Me.Name = "SumsCountsNameStep"
        Me.Size = New System.Drawing.Size(1296, 601)
        Me.StepDescription = "Enter a data source name.  You can use it in formulas"
        Me.Controls.SetChildIndex(Me.lblExamples, 0)
        Me.Controls.SetChildIndex(Me.tbxDSName, 0)
        Me.Controls.SetChildIndex(Me.rbtnTotal, 0)
        Me.Controls.SetChildIndex(Me.rbtnContext, 0)
        Me.Controls.SetChildIndex(Me.lblName, 0)
        Me.Controls.SetChildIndex(Me.pnlStepDescription, 0)
        Me.pnlStepDescription.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tbxDSName As System.Windows.Forms.TextBox
    Friend WithEvents lblName As System.Windows.Forms.Label
    Friend WithEvents lblExamples As System.Windows.Forms.Label
    Friend WithEvents rbtnTotal As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnContext As System.Windows.Forms.RadioButton

End Class
End Namespace
