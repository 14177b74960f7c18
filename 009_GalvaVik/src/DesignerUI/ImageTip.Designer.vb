Namespace DesignerUI
Partial Class ImageTip
    Inherits System.Windows.Forms.UserControl

        'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
        IncrementDestructed()
    End Sub

        'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.  
        'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
    Me.components = New System.ComponentModel.Container
    Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(InfoTip))
    Me.pbxInfoIcon = New System.Windows.Forms.PictureBox
    Me.ttpToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
    Me.pbxPictureBox1 = New System.Windows.Forms.PictureBox
    Me.SuspendLayout()
    '
    'pbxInfoIcon
    '
    Me.pbxInfoIcon.Dock = System.Windows.Forms.DockStyle.Fill
    Me.pbxInfoIcon.Image = CType(resources.GetObject("pbxInfoIcon.Image"), System.Drawing.Image)
    Me.pbxInfoIcon.Location = New System.Drawing.Point(0, 0)
    Me.pbxInfoIcon.Name = "pbxInfoIcon"
    Me.pbxInfoIcon.Size = New System.Drawing.Size(16, 16)
    Me.pbxInfoIcon.TabIndex = 0
    Me.pbxInfoIcon.TabStop = False
    '
    'pbxPictureBox1
    '
    Me.pbxPictureBox1.Location = New System.Drawing.Point(8, 8)
    Me.pbxPictureBox1.Name = "pbxPictureBox1"
    Me.pbxPictureBox1.Size = New System.Drawing.Size(8, 8)
    Me.pbxPictureBox1.TabIndex = 1
    Me.pbxPictureBox1.TabStop = False
    '
    'InfoTip
    '
    Me.Controls.Add(Me.pbxInfoIcon)
    Me.Controls.Add(Me.pbxPictureBox1)
    Me.Name = "InfoTip"
    Me.Size = New System.Drawing.Size(16, 16)
    Me.ResumeLayout(False)

  End Sub
    Friend WithEvents pbxInfoIcon As System.Windows.Forms.PictureBox
    Friend WithEvents ttpToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents pbxPictureBox1 As System.Windows.Forms.PictureBox
End Class
End Namespace
