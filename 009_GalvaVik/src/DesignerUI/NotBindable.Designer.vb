Namespace DesignerUI
Partial Class NotBindable
    Inherits System.Windows.Forms.Control


    'Control overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents lblNotBindableText As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblNotBindableText = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'lblNotBindableText
        '
        Me.lblNotBindableText.AutoSize = True
        Me.lblNotBindableText.Location = New System.Drawing.Point(17, 17)
        Me.lblNotBindableText.Name = "lblNotBindableText"
        Me.lblNotBindableText.Size = New System.Drawing.Size(170, 16)
        Me.lblNotBindableText.TabIndex = 1
        Me.lblNotBindableText.Text = "This tag has no bindable options."
        Me.lblNotBindableText.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'NotBindable
        '
        Me.Controls.Add(Me.lblNotBindableText)
        Me.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
