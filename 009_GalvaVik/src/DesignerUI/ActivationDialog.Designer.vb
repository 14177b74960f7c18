Namespace DesignerUI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class ActivationDialog
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ActivationDialog))
        Me.ctlActivate2 = New Activate2
        Me.ctlActivate1 = New Activate1
        Me.ctlActivate3 = New Activate3
        Me.SuspendLayout()
        '
        'ctlActivate2
        '
        Me.ctlActivate2.Location = New System.Drawing.Point(0, 0)
        Me.ctlActivate2.Name = "ctlActivate2"
        Me.ctlActivate2.Size = New System.Drawing.Size(558, 478)
        Me.ctlActivate2.TabIndex = 1
        Me.ctlActivate2.Visible = False
        '
        'ctlActivate1
        '
        Me.ctlActivate1.Location = New System.Drawing.Point(0, 0)
        Me.ctlActivate1.Name = "ctlActivate1"
        Me.ctlActivate1.Size = New System.Drawing.Size(558, 478)
        Me.ctlActivate1.TabIndex = 0
        '
        'ctlActivate3
        '
        Me.ctlActivate3.Location = New System.Drawing.Point(0, 0)
        Me.ctlActivate3.Name = "ctlActivate3"
        Me.ctlActivate3.Size = New System.Drawing.Size(558, 478)
        Me.ctlActivate3.TabIndex = 2
        Me.ctlActivate3.Visible = False
        '
        'ActivationDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(552, 478)
        Me.ControlBox = True
        Me.Controls.Add(Me.ctlActivate1)
        Me.Controls.Add(Me.ctlActivate3)
        Me.Controls.Add(Me.ctlActivate2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ActivationDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Activate GalvaVik Designer"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ctlActivate1 As Activate1
    Friend WithEvents ctlActivate2 As Activate2
    Friend WithEvents ctlActivate3 As Activate3

End Class
End Namespace
