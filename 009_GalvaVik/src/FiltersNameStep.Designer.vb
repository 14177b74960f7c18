<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FiltersNameStep
    Inherits System.Windows.Forms.UserControl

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
        Me.lblStepDescription = New System.Windows.Forms.Label
        Me.tbxFunctionName = New System.Windows.Forms.TextBox
        Me.lblExamples = New System.Windows.Forms.Label
        Me.lblName = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'lblStepDescription
        '
        Me.lblStepDescription.Location = New System.Drawing.Point(3, 0)
        Me.lblStepDescription.Name = "lblStepDescription"
        Me.lblStepDescription.Size = New System.Drawing.Size(565, 20)
        Me.lblStepDescription.TabIndex = 0
        Me.lblStepDescription.Text = "Enter a function name.  You can use this function in formulas."
        '
        'tbxFunctionName
        '
        Me.tbxFunctionName.Location = New System.Drawing.Point(129, 31)
        Me.tbxFunctionName.Name = "tbxFunctionName"
        Me.tbxFunctionName.Size = New System.Drawing.Size(316, 20)
        Me.tbxFunctionName.TabIndex = 7
        '
        'lblExamples
        '
        Me.lblExamples.AutoSize = True
        Me.lblExamples.Location = New System.Drawing.Point(29, 73)
        Me.lblExamples.Name = "lblExamples"
        Me.lblExamples.Size = New System.Drawing.Size(88, 13)
        Me.lblExamples.TabIndex = 10
        Me.lblExamples.Text = "Usage examples:"
        '
        'lblName
        '
        Me.lblName.AutoSize = True
        Me.lblName.Location = New System.Drawing.Point(23, 34)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(94, 13)
        Me.lblName.TabIndex = 11
        Me.lblName.Text = "My function name:"
        '
        'FiltersNameStep
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.lblName)
        Me.Controls.Add(Me.lblExamples)
        Me.Controls.Add(Me.tbxFunctionName)
        Me.Controls.Add(Me.lblStepDescription)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "FiltersNameStep"
        Me.Size = New System.Drawing.Size(972, 488)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblStepDescription As System.Windows.Forms.Label
    Friend WithEvents tbxFunctionName As System.Windows.Forms.TextBox
    Friend WithEvents lblExamples As System.Windows.Forms.Label
    Friend WithEvents lblName As System.Windows.Forms.Label

End Class
