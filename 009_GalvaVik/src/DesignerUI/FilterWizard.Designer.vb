Namespace DesignerUI
Partial Public Class FilterWizard
    Inherits TSWizards.BaseWizard

#Region "Dispose"
    Protected Overrides Overloads Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
#End Region

#Region " Windows Form Designer generated code "
    Private components As System.ComponentModel.IContainer
    Private Sub InitializeComponent()

        bottomPanel.SuspendLayout()
        SuspendLayout()
        '
        'panelStep
        '
        panelStep.BackColor = System.Drawing.SystemColors.Control
        panelStep.Dock = System.Windows.Forms.DockStyle.Fill
        panelStep.Location = New System.Drawing.Point(0, 70)
        panelStep.Size = New System.Drawing.Size(713, 250)
        '
        'video
        '
        video.Location = New System.Drawing.Point(617, 8)
        '
        'breadCrumbPanel
        '
        breadCrumbPanel.Location = New System.Drawing.Point(0, 2)
        breadCrumbPanel.Padding = New System.Windows.Forms.Padding(0, 0, 0, 2)
        breadCrumbPanel.Size = New System.Drawing.Size(713, 66)
        '
        'cancel
        '
        cancel.Location = New System.Drawing.Point(425, 8)
        '
        'back
        '
        back.Location = New System.Drawing.Point(137, 8)
        back.Visible = False
        '
        'finish
        '
        finish.Location = New System.Drawing.Point(329, 8)
        '
        'help
        '
        help.Location = New System.Drawing.Point(521, 8)
        '
        'next
        '
        [next].Location = New System.Drawing.Point(finish.Location.X - 8 - [next].Size.Width, finish.Location.Y)
        [next].Visible = False
        '
        'bottomPanel
        '
        bottomPanel.Size = New System.Drawing.Size(713, 40)
        bottomPanel.Controls.SetChildIndex(video, 0)
        bottomPanel.Controls.SetChildIndex(back, 0)
        bottomPanel.Controls.SetChildIndex(cancel, 0)
        bottomPanel.Controls.SetChildIndex(finish, 0)
        bottomPanel.Controls.SetChildIndex(help, 0)
        '
        'FilterWizard
        '
        AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        FirstStepName = "Step0"
        MinimumSize = New System.Drawing.Size(713, 0)
        Name = "FilterWizard"
        Padding = New System.Windows.Forms.Padding(0, 2, 0, 0)
        Size = New System.Drawing.Size(890, 360)
        bottomPanel.ResumeLayout(False)
        ResumeLayout(False)

    End Sub

#End Region

End Class
End Namespace
