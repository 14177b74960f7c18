Namespace DesignerUI

Partial Class QueryWizard
    Inherits PageBuilderBaseWizard

    ' required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ' Clean up any resources being used.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    ' NOTE: The following procedure is required by the Windows Form Designer
    ' It can be modified using the Windows Form Designer.  
    ' Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.panelStep.BackColor = System.Drawing.SystemColors.Control
        Me.panelStep.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panelStep.DockPadding.All = 8
        Me.panelStep.Location = New System.Drawing.Point(0, 68)
        Me.panelStep.Name = "panelStep"
        Me.panelStep.Size = New System.Drawing.Size(488, 252)
        Me.breadCrumbPanel.Name = "breadCrumbPanel"
        Me.cancel.Name = "cancel"
        Me.back.Name = "back"
        Me.finish.Name = "finish"
        Me.help.Name = "help"
        Me.bottomPanel.Name = "bottomPanel"
        Me.bottomPanel.Controls.SetChildIndex(Me.back, 0)
        Me.bottomPanel.Controls.SetChildIndex(Me.cancel, 0)
        Me.bottomPanel.Controls.SetChildIndex(Me.finish, 0)
        Me.bottomPanel.Controls.SetChildIndex(Me.help, 0)
        Me.FirstStepName = Me.DatabaseServerStepName
        Me.Name = "PanelWizard"

    End Sub

End Class

End Namespace
