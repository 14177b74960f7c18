Namespace DesignerUI
Partial Class CustomWindowPopup
    Inherits System.Windows.Forms.Form

    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'CustomWindowPopup
        '
        Me.ClientSize = New System.Drawing.Size(284, 262)
        Me.Name = "CustomWindowPopup"
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
