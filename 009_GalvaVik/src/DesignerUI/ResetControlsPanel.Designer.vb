Namespace DesignerUI
    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated(), Global.System.Reflection.Obfuscation(ApplyToMembers:=True, Exclude:=True)> _
    Partial Class ResetControlsPanel
        Inherits System.Windows.Forms.UserControl

        'UserControl overrides dispose to clean up the component list.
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
            Me.Label1 = New System.Windows.Forms.Label
            Me.SuspendLayout()
            '
            'Label1
            '
            Me.Label1.AutoSize = True
            Me.Label1.Location = New System.Drawing.Point(0, 0)
            Me.Label1.Name = "Label1"
            Me.Label1.Size = New System.Drawing.Size(113, 13)
            Me.Label1.TabIndex = 1
            Me.Label1.Text = "The following controls:"
            '
            'ResetControlsPanel
            '
            Me.AutoScroll = True
            Me.Controls.Add(Me.Label1)
            Me.Name = "ResetControlsPanel"
            Me.Size = New System.Drawing.Size(586, 142)
            Me.ResumeLayout(False)
            Me.PerformLayout()

        End Sub
        Friend WithEvents Label1 As System.Windows.Forms.Label

    End Class
End Namespace
