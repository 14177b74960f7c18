Namespace DesignerUI
Partial Class MigrationWizard
    Inherits TSWizards.BaseWizard

    Private components As System.ComponentModel.IContainer

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

#Region " Component Designer generated code "

    ''' <summary>
    ''' Required method for Designer support - do not modify
    ''' the contents of this method with the code editor.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(MigrationWizard))
        Me.bottomPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'panelStep
        '
        Me.panelStep.BackColor = System.Drawing.SystemColors.Control
        Me.panelStep.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panelStep.DockPadding.All = 8
        Me.panelStep.Location = New System.Drawing.Point(0, 70)
        Me.panelStep.Name = "panelStep"
        Me.panelStep.Size = New System.Drawing.Size(488, 250)
        '
        'breadCrumbPanel
        '
        Me.breadCrumbPanel.DockPadding.Bottom = 2
        Me.breadCrumbPanel.Location = New System.Drawing.Point(0, 2)
        Me.breadCrumbPanel.Name = "breadCrumbPanel"
        '
        'cancel
        '
        Me.cancel.Name = "cancel"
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
        '
        'bottomPanel
        '
        Me.bottomPanel.Name = "bottomPanel"
        Me.bottomPanel.Controls.SetChildIndex(Me.back, 0)
        Me.bottomPanel.Controls.SetChildIndex(Me.cancel, 0)
        Me.bottomPanel.Controls.SetChildIndex(Me.finish, 0)
        Me.bottomPanel.Controls.SetChildIndex(Me.help, 0)
        '
        'MigrationWizard
        '
        Me.DockPadding.Top = 2
        Me.FirstStepName = "Step1"
        Me.Logo = CType(resources.GetObject("$this.Logo"), System.Drawing.Image)
        Me.Name = "MigrationWizard"
        Me.bottomPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
End Namespace
