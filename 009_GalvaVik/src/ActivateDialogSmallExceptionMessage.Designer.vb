Friend Class ActivateDialogSmallExceptionMessage
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents linkLBL As System.Windows.Forms.LinkLabel
    Friend WithEvents pBox As System.Windows.Forms.PictureBox
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(ActivateDialogSmallExceptionMessage))
        Me.btnOK = New System.Windows.Forms.Button
        Me.linkLBL = New System.Windows.Forms.LinkLabel
        Me.pBox = New System.Windows.Forms.PictureBox
        Me.SuspendLayout()
        '
        'btnOK
        '
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOK.Location = New System.Drawing.Point(279, 96)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(74, 23)
        Me.btnOK.TabIndex = 0
        Me.btnOK.Text = "OK"
        '
        'linkLBL
        '
        Me.linkLBL.Location = New System.Drawing.Point(64, 8)
        Me.linkLBL.Name = "linkLBL"
        Me.linkLBL.Size = New System.Drawing.Size(552, 88)
        Me.linkLBL.TabIndex = 1
        '
        'pBox
        '
        Me.pBox.Image = CType(resources.GetObject("pBox.Image"), System.Drawing.Image)
        Me.pBox.Location = New System.Drawing.Point(8, 8)
        Me.pBox.Name = "pBox"
        Me.pBox.Size = New System.Drawing.Size(48, 48)
        Me.pBox.TabIndex = 2
        Me.pBox.TabStop = False
        '
        'ActivateDialogSmallExceptionMessage
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(618, 128)
        Me.Controls.Add(Me.pBox)
        Me.Controls.Add(Me.linkLBL)
        Me.Controls.Add(Me.btnOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ActivateDialogSmallExceptionMessage"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Activation Error"
        Me.ResumeLayout(False)

    End Sub
End Class
