Namespace DesignerUI
Partial Class PageButtonsTab
    Inherits BaseToolBoxTab

    Friend Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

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
        'Fields
        ' 
        Me.Controls.Add(Me.trFields)
        ' 
        'PageButtons
        ' 
        Me.Location = New System.Drawing.Point(0, 22)
        Me.Name = "PageButtons"
        Me.Padding = New System.Windows.Forms.Padding(0)
        Me.Text = "Buttons"
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
