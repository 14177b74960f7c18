#Region "Namespaces"

Imports System

#End Region

Namespace DesignerUI
Partial Class CustomizationWizard
    Inherits TSWizards.BaseWizard

#Region " Windows Form Designer generated code "

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        bottomPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'panelStep
        '
        panelStep.BackColor = System.Drawing.SystemColors.Control
        panelStep.Dock = System.Windows.Forms.DockStyle.Fill
        panelStep.DockPadding.All = 8
        panelStep.Location = New System.Drawing.Point(0, 68)
        panelStep.Name = "panelStep"
        panelStep.Size = New System.Drawing.Size(488, 252)
        '
        'breadCrumbPanel
        '
        breadCrumbPanel.Name = "breadCrumbPanel"
        '
        'cancel
        '
        cancel.Name = "cancel"
        '
        'back
        '
        back.Name = "back"
        '
        'finish
        '
        finish.Name = "finish"
        '
        'help
        '
        help.Name = "help"
        '
        'bottomPanel
        '
        bottomPanel.Name = "bottomPanel"
        bottomPanel.Controls.SetChildIndex(back, 0)
        bottomPanel.Controls.SetChildIndex(cancel, 0)
        bottomPanel.Controls.SetChildIndex(finish, 0)
        bottomPanel.Controls.SetChildIndex(help, 0)
        Me.FirstStepName = IntroductionStepName
        Me.Name = "CustomizationWizard"
        bottomPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
End Namespace
