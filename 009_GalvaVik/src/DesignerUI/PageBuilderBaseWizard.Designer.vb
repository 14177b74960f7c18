Namespace DesignerUI

    Partial Class PageBuilderBaseWizard
        Inherits TSWizards.BaseWizard

        Private components As System.ComponentModel.IContainer

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
            MyBase.Dispose(disposing)
        End Sub

#Region " Windows Form Designer generated code "

        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.  
        'Do not modify it using the code editor.
        <DebuggerStepThrough()> Private Overloads Sub InitializeComponent()
            Me.bottomPanel.SuspendLayout()
            Me.SuspendLayout()
            '
            'panelStep
            '
            Me.panelStep.BackColor = System.Drawing.SystemColors.Control
            Me.panelStep.Dock = System.Windows.Forms.DockStyle.Fill
            Me.panelStep.Location = New System.Drawing.Point(0, 68)
            Me.panelStep.Size = New System.Drawing.Size(594, 292)
            '
            'breadCrumbPanel
            '
            Me.breadCrumbPanel.Size = New System.Drawing.Size(604, 66)
            '
            'bottomPanel
            '
            Me.bottomPanel.Size = New System.Drawing.Size(594, 40)
            Me.bottomPanel.Controls.SetChildIndex(Me.video, 0)
            Me.bottomPanel.Controls.SetChildIndex(Me.back, 0)
            Me.bottomPanel.Controls.SetChildIndex(Me.cancel, 0)
            Me.bottomPanel.Controls.SetChildIndex(Me.finish, 0)
            Me.bottomPanel.Controls.SetChildIndex(Me.help, 0)
            '
            'PageBuilderBaseWizard
            '
            Me.Name = "PageBuilderBaseWizard"
            Me.Size = New System.Drawing.Size(1094, 360)
            Me.bottomPanel.ResumeLayout(False)
            Me.ResumeLayout(False)

        End Sub

#End Region

    End Class
End Namespace
