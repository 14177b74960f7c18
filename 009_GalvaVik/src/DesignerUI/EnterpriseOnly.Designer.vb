Namespace DesignerUI
Partial Class EnterpriseOnly
    Inherits System.Windows.Forms.UserControl

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
       Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(EnterpriseOnly))
        Me.pbxInfoIcon = New System.Windows.Forms.PictureBox
        Me.ttpToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.SuspendLayout()
        '
        'pbxInfoIcon
        '
        Me.pbxInfoIcon.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pbxInfoIcon.Image = CType(resources.GetObject("pbxInfoIcon.Image"), System.Drawing.Image)
        Me.pbxInfoIcon.Location = New System.Drawing.Point(0, 0)
        Me.pbxInfoIcon.Name = "pbxInfoIcon"
        Me.pbxInfoIcon.Size = New System.Drawing.Size(32, 32)
        Me.pbxInfoIcon.TabIndex = 0
        Me.pbxInfoIcon.TabStop = False
        '
        'ttpToolTip1
        '
        Me.ttpToolTip1.ShowAlways = True
        '
        'EnterpriseOnly
        '
        Me.Controls.Add(Me.pbxInfoIcon)
        Me.Name = "EnterpriseOnly"
        Me.Size = New System.Drawing.Size(32, 32)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pbxInfoIcon As System.Windows.Forms.PictureBox
    Friend WithEvents ttpToolTip1 As System.Windows.Forms.ToolTip

End Class
End Namespace
