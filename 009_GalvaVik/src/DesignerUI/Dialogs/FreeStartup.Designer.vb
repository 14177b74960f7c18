Namespace DesignerUI.Dialogs
Partial Class FreeStartup
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FreeStartup))
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.btnBuy = New System.Windows.Forms.Button
        Me.btnActivate = New System.Windows.Forms.Button
        Me.lblFree = New System.Windows.Forms.Label
        Me.lblActivate = New System.Windows.Forms.Label
        Me.lblBuy = New System.Windows.Forms.Label
        Me.btnUseFree = New System.Windows.Forms.Button
        Me.lblCustomerMsg = New System.Windows.Forms.Label
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.Color.Transparent
        Me.PictureBox1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.PictureBox1.ErrorImage = Nothing
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.InitialImage = Nothing
        Me.PictureBox1.Location = New System.Drawing.Point(27, 12)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(307, 109)
        Me.PictureBox1.TabIndex = 1
        Me.PictureBox1.TabStop = False
        '
        'btnBuy
        '
        Me.btnBuy.BackColor = System.Drawing.Color.Gainsboro
        Me.btnBuy.BackgroundImage = CType(resources.GetObject("btnBuy.BackgroundImage"), System.Drawing.Image)
        Me.btnBuy.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnBuy.FlatAppearance.BorderSize = 0
        Me.btnBuy.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Transparent
        Me.btnBuy.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.btnBuy.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnBuy.Location = New System.Drawing.Point(352, 134)
        Me.btnBuy.Name = "btnBuy"
        Me.btnBuy.Size = New System.Drawing.Size(162, 82)
        Me.btnBuy.TabIndex = 0
        Me.btnBuy.UseVisualStyleBackColor = False
        '
        'btnActivate
        '
        Me.btnActivate.BackColor = System.Drawing.Color.Gainsboro
        Me.btnActivate.BackgroundImage = CType(resources.GetObject("btnActivate.BackgroundImage"), System.Drawing.Image)
        Me.btnActivate.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnActivate.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnActivate.FlatAppearance.BorderSize = 0
        Me.btnActivate.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Transparent
        Me.btnActivate.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.btnActivate.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnActivate.Location = New System.Drawing.Point(352, 278)
        Me.btnActivate.Name = "btnActivate"
        Me.btnActivate.Size = New System.Drawing.Size(162, 82)
        Me.btnActivate.TabIndex = 1
        Me.btnActivate.UseVisualStyleBackColor = False
        '
        'lblFree
        '
        Me.lblFree.BackColor = System.Drawing.Color.Transparent
        Me.lblFree.ForeColor = System.Drawing.Color.White
        Me.lblFree.Location = New System.Drawing.Point(25, 215)
        Me.lblFree.Name = "lblFree"
        Me.lblFree.Size = New System.Drawing.Size(276, 56)
        Me.lblFree.TabIndex = 5
        '
        'lblActivate
        '
        Me.lblActivate.BackColor = System.Drawing.Color.Transparent
        Me.lblActivate.ForeColor = System.Drawing.Color.White
        Me.lblActivate.Location = New System.Drawing.Point(349, 360)
        Me.lblActivate.Name = "lblActivate"
        Me.lblActivate.Size = New System.Drawing.Size(303, 56)
        Me.lblActivate.TabIndex = 4
        '
        'lblBuy
        '
        Me.lblBuy.BackColor = System.Drawing.Color.Transparent
        Me.lblBuy.ForeColor = System.Drawing.Color.White
        Me.lblBuy.Location = New System.Drawing.Point(349, 215)
        Me.lblBuy.Name = "lblBuy"
        Me.lblBuy.Size = New System.Drawing.Size(303, 52)
        Me.lblBuy.TabIndex = 3
        '
        'btnUseFree
        '
        Me.btnUseFree.BackColor = System.Drawing.Color.Gainsboro
        Me.btnUseFree.BackgroundImage = CType(resources.GetObject("btnUseFree.BackgroundImage"), System.Drawing.Image)
        Me.btnUseFree.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnUseFree.DialogResult = System.Windows.Forms.DialogResult.Yes
        Me.btnUseFree.FlatAppearance.BorderSize = 0
        Me.btnUseFree.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Transparent
        Me.btnUseFree.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.btnUseFree.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnUseFree.Location = New System.Drawing.Point(25, 134)
        Me.btnUseFree.Name = "btnUseFree"
        Me.btnUseFree.Size = New System.Drawing.Size(162, 82)
        Me.btnUseFree.TabIndex = 2
        Me.btnUseFree.UseVisualStyleBackColor = False
        '
        'lblCustomerMsg
        '
        Me.lblCustomerMsg.BackColor = System.Drawing.Color.Transparent
        Me.lblCustomerMsg.ForeColor = System.Drawing.Color.White
        Me.lblCustomerMsg.Location = New System.Drawing.Point(22, 289)
        Me.lblCustomerMsg.Name = "lblCustomerMsg"
        Me.lblCustomerMsg.Size = New System.Drawing.Size(279, 115)
        Me.lblCustomerMsg.TabIndex = 6
        '
        'FreeStartup
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.White
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.CausesValidation = False
        Me.ClientSize = New System.Drawing.Size(664, 434)
        Me.ControlBox = False
        Me.Controls.Add(Me.lblCustomerMsg)
        Me.Controls.Add(Me.btnUseFree)
        Me.Controls.Add(Me.lblBuy)
        Me.Controls.Add(Me.lblActivate)
        Me.Controls.Add(Me.lblFree)
        Me.Controls.Add(Me.btnActivate)
        Me.Controls.Add(Me.btnBuy)
        Me.Controls.Add(Me.PictureBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FreeStartup"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "GalvaVik Designer Trial Edition"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnBuy As System.Windows.Forms.Button
    Friend WithEvents btnActivate As System.Windows.Forms.Button
    Friend WithEvents lblFree As System.Windows.Forms.Label
    Friend WithEvents lblActivate As System.Windows.Forms.Label
    Friend WithEvents lblBuy As System.Windows.Forms.Label
    Friend WithEvents btnUseFree As System.Windows.Forms.Button
    Friend WithEvents lblCustomerMsg As System.Windows.Forms.Label
End Class
End Namespace
