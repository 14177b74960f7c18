Namespace DesignerUI.CustomConfig

   Partial Class CustomConfigWizardDialog
      Inherits System.Windows.Forms.Form

      ' Microsoft recommends that we implement this to dispose of certain objects
      ' Overrides System.Windows.Forms.Form
      ' Visual Studio .NET generates the code that calls this method
      Protected Overrides Sub Dispose(ByVal disposing As Boolean)
         If disposing Then
            If Not components Is Nothing Then
               components.Dispose()
            End If
         End If
         MyBase.Dispose(disposing)
      End Sub

      ' Required by the Windows Form Designer
      Private components As System.ComponentModel.IContainer

      ' Required procedure for Windows Forms Designer support
      <System.Diagnostics.DebuggerStepThrough()> _
      Private Sub InitializeComponent()
         Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CustomConfigWizardDialog))
         Me.SuspendLayout()
         '
         'CustomConfigWizardDialog
         '
         Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
         Me.ClientSize = New System.Drawing.Size(730, 485)
         Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
         Me.MinimizeBox = False
         Me.Name = "CustomConfigWizardDialog"
         Me.ShowInTaskbar = False
         Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
         Me.Text = "Configuration Wizard"
         Me.ResumeLayout(False)

      End Sub

   End Class
End Namespace
