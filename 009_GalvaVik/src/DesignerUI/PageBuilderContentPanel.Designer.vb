Namespace DesignerUI
Partial Class PageBuilderContentPanel
    Inherits System.Windows.Forms.UserControl

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
      components = New System.ComponentModel.Container()
      Me.SuspendLayout()
      '
      'PageBuilderContentPanel
      '
      Me.BackColor = System.Drawing.Color.White
      Me.Name = "PageBuilderContentPanel"
      Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
