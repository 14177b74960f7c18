Option Strict Off
Option Explicit On

Partial Class ActivateDialogBigExceptionMessage
	Inherits System.Windows.Forms.Form

	'Form overrides dispose to clean up the component list.
	Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

    Friend WithEvents pBox As System.Windows.Forms.PictureBox
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents linkLBL As System.Windows.Forms.LinkLabel

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(ActivateDialogBigExceptionMessage))
        Me.linkLBL = New System.Windows.Forms.LinkLabel
        Me.pBox = New System.Windows.Forms.PictureBox
        Me.btnOK = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'linkLBL
        '
        Me.linkLBL.Location = New System.Drawing.Point(64, 8)
        Me.linkLBL.Name = "linkLBL"
        Me.linkLBL.Size = New System.Drawing.Size(552, 392)
        Me.linkLBL.TabIndex = 0
        '
        'pBox
        '
        Me.pBox.Image = CType(resources.GetObject("pBox.Image"), System.Drawing.Image)
        Me.pBox.Location = New System.Drawing.Point(8, 8)
        Me.pBox.Name = "pBox"
        Me.pBox.Size = New System.Drawing.Size(48, 48)
        Me.pBox.TabIndex = 1
        Me.pBox.TabStop = False
        '
        'btnOK
        '
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOK.Location = New System.Drawing.Point(288, 408)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.TabIndex = 0
        Me.btnOK.Text = "OK"
        '
        'ActivateDialogBigExceptionMessage
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(618, 440)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.pBox)
        Me.Controls.Add(Me.linkLBL)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ActivateDialogBigExceptionMessage"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Activation Error"
        Me.ResumeLayout(False)

    End Sub

End Class
