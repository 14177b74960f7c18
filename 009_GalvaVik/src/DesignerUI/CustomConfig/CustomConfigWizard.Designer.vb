Namespace DesignerUI.CustomConfig

Partial Class CustomConfigWizard
    Inherits TSWizards.BaseWizard

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.bottomPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'panelStep
        '
        Me.panelStep.BackColor = System.Drawing.SystemColors.Control
        Me.panelStep.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panelStep.DockPadding.All = 8
        Me.panelStep.Location = New System.Drawing.Point(0, 68)
        Me.panelStep.Name = "panelStep"
        Me.panelStep.Size = New System.Drawing.Size(488, 252)
        '
        'breadCrumbPanel
        '
        Me.breadCrumbPanel.Name = "breadCrumbPanel"
        '
        'cancel
        '
        Me.cancel.Name = "cancel"
        Me.cancel.TabIndex = 7
        '
        'back
        '
        Me.back.Name = "back"
        '
        'finish
        '
        Me.finish.Name = "finish"
        '
        'help
        '
        Me.help.Name = "help"
        Me.help.TabIndex = 8
        '
        'bottomPanel
        '
        Me.bottomPanel.Name = "bottomPanel"
        Me.bottomPanel.Controls.SetChildIndex(Me.back, 0)
        Me.bottomPanel.Controls.SetChildIndex(Me.cancel, 0)
        Me.bottomPanel.Controls.SetChildIndex(Me.finish, 0)
        Me.bottomPanel.Controls.SetChildIndex(Me.help, 0)
        '
        'CustomConfigWizard
        '
        Me.FirstStepName = "CustomConfigParameterSubstitutionStep"
        Me.Name = "CustomConfigWizard"
        Me.bottomPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
