<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CustomBorderDialog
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CustomBorderDialog))
        Me.contextMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.deleteMI = New System.Windows.Forms.ToolStripMenuItem
        Me.OKBtn = New System.Windows.Forms.Button
        Me.CancelBtn = New System.Windows.Forms.Button
        Me.helpBtn = New System.Windows.Forms.Button
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.DataGridViewTextBoxColumn2 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.topCB = New System.Windows.Forms.ComboBox
        Me.bottomCB = New System.Windows.Forms.ComboBox
        Me.rightCB = New System.Windows.Forms.ComboBox
        Me.leftCB = New System.Windows.Forms.ComboBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.contextMenu.SuspendLayout()
        Me.SuspendLayout()
        '
        'contextMenu
        '
        Me.contextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.deleteMI})
        Me.contextMenu.Name = "contextMenu"
        Me.contextMenu.Size = New System.Drawing.Size(106, 26)
        '
        'deleteMI
        '
        Me.deleteMI.Name = "deleteMI"
        Me.deleteMI.Size = New System.Drawing.Size(105, 22)
        Me.deleteMI.Text = "Delete"
        '
        'OKBtn
        '
        Me.OKBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OKBtn.Location = New System.Drawing.Point(61, 243)
        Me.OKBtn.Name = "OKBtn"
        Me.OKBtn.Size = New System.Drawing.Size(75, 23)
        Me.OKBtn.TabIndex = 9
        Me.OKBtn.Text = "OK"
        Me.OKBtn.UseVisualStyleBackColor = True
        '
        'CancelBtn
        '
        Me.CancelBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CancelBtn.Location = New System.Drawing.Point(142, 243)
        Me.CancelBtn.Name = "CancelBtn"
        Me.CancelBtn.Size = New System.Drawing.Size(75, 23)
        Me.CancelBtn.TabIndex = 10
        Me.CancelBtn.Text = "Cancel"
        Me.CancelBtn.UseVisualStyleBackColor = True
        '
        'helpBtn
        '
        Me.helpBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.helpBtn.Location = New System.Drawing.Point(223, 243)
        Me.helpBtn.Name = "helpBtn"
        Me.helpBtn.Size = New System.Drawing.Size(75, 23)
        Me.helpBtn.TabIndex = 11
        Me.helpBtn.Text = "Help"
        Me.helpBtn.UseVisualStyleBackColor = True
        '
        'DataGridViewTextBoxColumn1
        '
        Me.DataGridViewTextBoxColumn1.HeaderText = "Name"
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        '
        'DataGridViewTextBoxColumn2
        '
        Me.DataGridViewTextBoxColumn2.HeaderText = "Value"
        Me.DataGridViewTextBoxColumn2.Name = "DataGridViewTextBoxColumn2"
        Me.DataGridViewTextBoxColumn2.Width = 200
        '
        'topCB
        '
        Me.topCB.FormattingEnabled = True
        Me.topCB.Items.AddRange(New Object() {"0px", "1px", "2px", "3px", "4px"})
        Me.topCB.Location = New System.Drawing.Point(90, 55)
        Me.topCB.Name = "topCB"
        Me.topCB.Size = New System.Drawing.Size(121, 21)
        Me.topCB.TabIndex = 2
        '
        'bottomCB
        '
        Me.bottomCB.FormattingEnabled = True
        Me.bottomCB.Items.AddRange(New Object() {"0px", "1px", "2px", "3px", "4px"})
        Me.bottomCB.Location = New System.Drawing.Point(90, 136)
        Me.bottomCB.Name = "bottomCB"
        Me.bottomCB.Size = New System.Drawing.Size(121, 21)
        Me.bottomCB.TabIndex = 6
        '
        'rightCB
        '
        Me.rightCB.FormattingEnabled = True
        Me.rightCB.Items.AddRange(New Object() {"0px", "1px", "2px", "3px", "4px"})
        Me.rightCB.Location = New System.Drawing.Point(90, 96)
        Me.rightCB.Name = "rightCB"
        Me.rightCB.Size = New System.Drawing.Size(121, 21)
        Me.rightCB.TabIndex = 4
        '
        'leftCB
        '
        Me.leftCB.FormattingEnabled = True
        Me.leftCB.Items.AddRange(New Object() {"0px", "1px", "2px", "3px", "4px"})
        Me.leftCB.Location = New System.Drawing.Point(90, 176)
        Me.leftCB.Name = "leftCB"
        Me.leftCB.Size = New System.Drawing.Size(121, 21)
        Me.leftCB.TabIndex = 8
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(27, 58)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(57, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "&Top width:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(13, 139)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(71, 13)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "&Bottom width:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(28, 179)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(56, 13)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "&Left width:"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(21, 99)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(63, 13)
        Me.Label4.TabIndex = 3
        Me.Label4.Text = "&Right width:"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(20, 21)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(201, 13)
        Me.Label5.TabIndex = 5
        Me.Label5.Text = "Define your own border width for this cell:"
        '
        'CustomBorderDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(308, 286)
        Me.Controls.Add(Me.helpBtn)
        Me.Controls.Add(Me.OKBtn)
        Me.Controls.Add(Me.CancelBtn)
        Me.Controls.Add(Me.rightCB)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.bottomCB)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.leftCB)
        Me.Controls.Add(Me.topCB)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(316, 320)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(316, 320)
        Me.Name = "CustomBorderDialog"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Border Width"
        Me.contextMenu.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents OKBtn As System.Windows.Forms.Button
    Friend WithEvents CancelBtn As System.Windows.Forms.Button
    Friend WithEvents DataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend Shadows WithEvents contextMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents deleteMI As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents helpBtn As System.Windows.Forms.Button
    Friend WithEvents topCB As System.Windows.Forms.ComboBox
    Friend WithEvents bottomCB As System.Windows.Forms.ComboBox
    Friend WithEvents rightCB As System.Windows.Forms.ComboBox
    Friend WithEvents leftCB As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
End Class
