Namespace DesignerUI
Partial Class ApplicationWorkArea
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents pnlApplicationWorkArea As System.Windows.Forms.Panel

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.pnlApplicationWorkArea = New System.Windows.Forms.Panel
        Me.SuspendLayout()
        '
        'pnlApplicationWorkArea
        '
        Me.pnlApplicationWorkArea.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlApplicationWorkArea.Location = New System.Drawing.Point(0, 0)
        Me.pnlApplicationWorkArea.Name = "pnlApplicationWorkArea"
        Me.pnlApplicationWorkArea.Size = New System.Drawing.Size(150, 150)
        Me.pnlApplicationWorkArea.TabIndex = 0
        '
        'ApplicationWorkArea
        '
        Me.Controls.Add(Me.pnlApplicationWorkArea)
        Me.Name = "ApplicationWorkArea"
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
