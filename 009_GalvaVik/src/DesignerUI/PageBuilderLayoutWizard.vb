Namespace DesignerUI
Partial Class PageBuilderLayoutWizard
    Inherits System.Windows.Forms.DataGridView

  Private Sub InitializeComponent()
    Me.SuspendLayout()
    '
    'PageBuilderLayoutWizard
    '
    Me.AllowUserToResizeColumns = False
    Me.AllowUserToResizeRows = False
    Me.Name = "PageBuilderLayoutWizard"
    Me.ResumeLayout(False)

  End Sub

End Class
End Namespace
