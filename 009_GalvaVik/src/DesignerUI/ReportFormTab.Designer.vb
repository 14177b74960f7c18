Namespace DesignerUI
Partial Class ReportFormTab

    Private Sub InitializeComponent()
        Me.Location = New System.Drawing.Point(0, 22)
        Me.Name = "Reports && Forms"
        Me.TabIndex = 2
        Me.Text = "Reports && Forms"
        Me.trFields = New System.Windows.Forms.TreeView
        Me.trFields.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.trFields.Dock = System.Windows.Forms.DockStyle.Fill
        Me.trFields.LineColor = System.Drawing.Color.Empty
        Me.trFields.Location = New System.Drawing.Point(0, 0)
        Me.trFields.Name = "trFields"
        Me.trFields.TabIndex = 0

        Me.Controls.Add(Me.trFields)
    End Sub

End Class
End Namespace
