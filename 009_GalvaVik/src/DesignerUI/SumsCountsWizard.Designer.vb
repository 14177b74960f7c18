Namespace DesignerUI
Partial Class SumsCountsWizard
    Inherits TSWizards.BaseWizard

    Private components As System.ComponentModel.IContainer

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private Sub InitializeComponent()
        Me.bottomPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'panelStep
        '
        Me.panelStep.BackColor = System.Drawing.SystemColors.Control
        Me.panelStep.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panelStep.Location = New System.Drawing.Point(0, 70)
        Me.panelStep.Size = New System.Drawing.Size(713, 250)
        '
        'video
        '
        Me.video.Location = New System.Drawing.Point(617, 8)
        '
        'breadCrumbPanel
        '
        Me.breadCrumbPanel.Location = New System.Drawing.Point(0, 2)
        Me.breadCrumbPanel.Padding = New System.Windows.Forms.Padding(0, 0, 0, 2)
        Me.breadCrumbPanel.Size = New System.Drawing.Size(713, 66)
        '
        'cancel
        '
        Me.cancel.Location = New System.Drawing.Point(425, 8)
        '
        'back
        '
        Me.back.Location = New System.Drawing.Point(137, 8)
        '
        'finish
        '
        Me.finish.Location = New System.Drawing.Point(329, 8)
        '
        'help
        '
        Me.help.Location = New System.Drawing.Point(521, 8)
        '
        'next
        '
        Me.next.Location = New System.Drawing.Point(Me.finish.Location.X - 8 - Me.next.Size.Width, Me.finish.Location.Y)
        '
        'bottomPanel
        '
        Me.bottomPanel.Size = New System.Drawing.Size(713, 40)
        Me.bottomPanel.Controls.SetChildIndex(Me.video, 0)
        Me.bottomPanel.Controls.SetChildIndex(Me.back, 0)
        Me.bottomPanel.Controls.SetChildIndex(Me.cancel, 0)
        Me.bottomPanel.Controls.SetChildIndex(Me.finish, 0)
        Me.bottomPanel.Controls.SetChildIndex(Me.help, 0)
        '
        'SumsCountsWizard
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.FirstStepName = "Step0"
        Me.MinimumSize = New System.Drawing.Size(713, 0)
        Me.Name = "SumsCountsWizard"
        Me.Padding = New System.Windows.Forms.Padding(0, 2, 0, 0)
        Me.Size = New System.Drawing.Size(890, 360)
        Me.bottomPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
