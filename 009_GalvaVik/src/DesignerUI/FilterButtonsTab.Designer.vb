Namespace DesignerUI

Partial Class FilterButtonsTab
    Inherits BaseToolBoxTab

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer. 
    'Do not modify it using the code editor.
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
        'FilterButtonsTab
        '
        Me.Controls.Add(Me.trFields)
        Me.Location = New System.Drawing.Point(0, 22)
        Me.Name = "FilterButtons"
        Me.Padding = New System.Windows.Forms.Padding(0)
        Me.Text = "Buttons"

        Me.ResumeLayout(False)
    End Sub

End Class

End Namespace
