Namespace DesignerUI
  Partial Class DeploymentWizard

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
      If disposing Then
        If Not (components Is Nothing) Then
          components.Dispose()
        End If
      End If
      MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
      Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(DeploymentWizard))
      components = New System.ComponentModel.Container()
      Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
      Me.BottomPanel.SuspendLayout()
      Me.SuspendLayout()
      '
      'panelStep
      '
      Me.PanelStep.BackColor = System.Drawing.SystemColors.Control
      Me.PanelStep.Dock = System.Windows.Forms.DockStyle.Fill
      Me.PanelStep.DockPadding.All = 8
      Me.PanelStep.Location = New System.Drawing.Point(0, 70)
      Me.PanelStep.Name = "panelStep"
      Me.PanelStep.Size = New System.Drawing.Size(800, 370)
      '
      'breadCrumbPanel
      '
      Me.BreadCrumbPanel.DockPadding.Bottom = 2
      Me.BreadCrumbPanel.Location = New System.Drawing.Point(0, 2)
      Me.BreadCrumbPanel.Name = "breadCrumbPanel"
      '
      'cancel
      '
      Me.Cancel.Name = "cancel"
      '
      'back
      '
      Me.Back.Name = "back"
      '
      'finish
      '
      Me.Finish.Name = "finish"
      '
      'help
      '
      Me.Help.Name = "help"
      '
      'bottomPanel
      '
      Me.BottomPanel.Name = "bottomPanel"
      Me.BottomPanel.Controls.SetChildIndex(Me.Back, 0)
      Me.BottomPanel.Controls.SetChildIndex(Me.Cancel, 0)
      Me.BottomPanel.Controls.SetChildIndex(Me.Finish, 0)
      Me.BottomPanel.Controls.SetChildIndex(Me.Help, 0)
      '
      'DeploymentWizard
      '
      Me.DockPadding.Top = 2
      Me.FirstStepName = "Intro"
      Me.Name = "DeploymentWizard"
      Me.BottomPanel.ResumeLayout(False)
      Me.ResumeLayout(False)

    End Sub

  End Class
End Namespace
