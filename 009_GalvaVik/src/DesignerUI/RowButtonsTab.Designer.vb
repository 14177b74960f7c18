Namespace DesignerUI
Partial Class RowButtonsTab

    Private Sub InitializeComponent()
        Me.trFields = New System.Windows.Forms.TreeView
        Me.SuspendLayout()
        '
        'trFields
        '
        Me.trFields.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.trFields.Dock = System.Windows.Forms.DockStyle.Fill
        Me.trFields.LineColor = System.Drawing.Color.Empty
        Me.trFields.Location = New System.Drawing.Point(0, 0)
        Me.trFields.Name = "trFields"
        Me.trFields.TabIndex = 0
        '
        'RowButtonsTab
        '
        Me.Controls.Add(Me.trFields)
        Me.Location = New System.Drawing.Point(0, 22)
        Me.Name = "RowButtons"
        Me.Padding = New System.Windows.Forms.Padding(0)
        Me.Text = "Buttons"
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
