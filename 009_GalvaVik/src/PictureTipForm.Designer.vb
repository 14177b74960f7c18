Partial Class PictureTipForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
    Me.pbxPictureBox1 = New System.Windows.Forms.PictureBox
    Me.SuspendLayout()
    '
    'pbxPictureBox1
    '
    Me.pbxPictureBox1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
    Me.pbxPictureBox1.Dock = System.Windows.Forms.DockStyle.Fill
    Me.pbxPictureBox1.Location = New System.Drawing.Point(0, 0)
    Me.pbxPictureBox1.Name = "pbxPictureBox1"
    Me.pbxPictureBox1.Size = New System.Drawing.Size(292, 273)
    Me.pbxPictureBox1.TabIndex = 0
    Me.pbxPictureBox1.TabStop = False
    '
    'PictureTipForm
    '
    Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
    Me.ClientSize = New System.Drawing.Size(292, 273)
    Me.ControlBox = False
    Me.Controls.Add(Me.pbxPictureBox1)
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
    Me.Name = "PictureTipForm"
    Me.ShowInTaskbar = False
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
    Me.Text = "PictureTipForm"
    Me.ResumeLayout(False)

  End Sub
    Friend WithEvents pbxPictureBox1 As System.Windows.Forms.PictureBox
End Class
