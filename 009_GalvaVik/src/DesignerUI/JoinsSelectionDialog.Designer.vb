Namespace DesignerUI
Partial Class JoinsSelectionDialog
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(JoinsSelectionDialog))
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnOK = New System.Windows.Forms.Button
        Me.pnlJoins = New System.Windows.Forms.Panel
        Me.pnlGraph = New System.Windows.Forms.Panel
        Me.lblMainMessage = New System.Windows.Forms.Label
        Me.btnChange = New System.Windows.Forms.Button
        Me.pnl4Table = New System.Windows.Forms.Panel
        Me.lblPnl4 = New System.Windows.Forms.Label
        Me.pnl3Table = New System.Windows.Forms.Panel
        Me.lblPnl3 = New System.Windows.Forms.Label
        Me.pnl2Table = New System.Windows.Forms.Panel
        Me.lblPnl2 = New System.Windows.Forms.Label
        Me.pnl1Table = New System.Windows.Forms.Panel
        Me.lblPnl1 = New System.Windows.Forms.Label
        Me.pnlGraph.SuspendLayout()
        Me.pnl4Table.SuspendLayout()
        Me.pnl3Table.SuspendLayout()
        Me.pnl2Table.SuspendLayout()
        Me.pnl1Table.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(611, 368)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 2
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Location = New System.Drawing.Point(530, 368)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 3
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'pnlJoins
        '
        Me.pnlJoins.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlJoins.AutoScroll = True
        Me.pnlJoins.Location = New System.Drawing.Point(15, 175)
        Me.pnlJoins.Name = "pnlJoins"
        Me.pnlJoins.Size = New System.Drawing.Size(671, 174)
        Me.pnlJoins.TabIndex = 4
        '
        'pnlGraph
        '
        Me.pnlGraph.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlGraph.AutoScroll = True
        Me.pnlGraph.Controls.Add(Me.lblMainMessage)
        Me.pnlGraph.Controls.Add(Me.btnChange)
        Me.pnlGraph.Controls.Add(Me.pnl4Table)
        Me.pnlGraph.Controls.Add(Me.pnl3Table)
        Me.pnlGraph.Controls.Add(Me.pnl2Table)
        Me.pnlGraph.Controls.Add(Me.pnl1Table)
        Me.pnlGraph.Location = New System.Drawing.Point(3, 1)
        Me.pnlGraph.Name = "pnlGraph"
        Me.pnlGraph.Size = New System.Drawing.Size(715, 361)
        Me.pnlGraph.TabIndex = 16
        Me.pnlGraph.TabStop = True
        '
        'lblMainMessage
        '
        Me.lblMainMessage.AutoSize = True
        Me.lblMainMessage.Location = New System.Drawing.Point(10, 17)
        Me.lblMainMessage.Name = "lblMainMessage"
        Me.lblMainMessage.Size = New System.Drawing.Size(402, 13)
        Me.lblMainMessage.TabIndex = 7
        Me.lblMainMessage.Text = "The path connecting your tables is shown.  Press OK to accept or Change to modify"
        '
        'btnChange
        '
        Me.btnChange.Location = New System.Drawing.Point(455, 7)
        Me.btnChange.Name = "btnChange"
        Me.btnChange.Size = New System.Drawing.Size(75, 23)
        Me.btnChange.TabIndex = 6
        Me.btnChange.Text = "Edit"
        Me.btnChange.UseVisualStyleBackColor = True
        '
        'pnl4Table
        '
        Me.pnl4Table.Controls.Add(Me.lblPnl4)
        Me.pnl4Table.Location = New System.Drawing.Point(535, 40)
        Me.pnl4Table.Name = "pnl4Table"
        Me.pnl4Table.Size = New System.Drawing.Size(175, 128)
        Me.pnl4Table.TabIndex = 5
        '
        'lblPnl4
        '
        Me.lblPnl4.AutoSize = True
        Me.lblPnl4.Location = New System.Drawing.Point(19, 10)
        Me.lblPnl4.Name = "lblPnl4"
        Me.lblPnl4.Size = New System.Drawing.Size(63, 13)
        Me.lblPnl4.TabIndex = 10
        Me.lblPnl4.Text = "Select From"
        '
        'pnl3Table
        '
        Me.pnl3Table.Controls.Add(Me.lblPnl3)
        Me.pnl3Table.Location = New System.Drawing.Point(360, 40)
        Me.pnl3Table.Name = "pnl3Table"
        Me.pnl3Table.Size = New System.Drawing.Size(175, 128)
        Me.pnl3Table.TabIndex = 5
        '
        'lblPnl3
        '
        Me.lblPnl3.AutoSize = True
        Me.lblPnl3.Location = New System.Drawing.Point(19, 10)
        Me.lblPnl3.Name = "lblPnl3"
        Me.lblPnl3.Size = New System.Drawing.Size(63, 13)
        Me.lblPnl3.TabIndex = 9
        Me.lblPnl3.Text = "Select From"
        '
        'pnl2Table
        '
        Me.pnl2Table.Controls.Add(Me.lblPnl2)
        Me.pnl2Table.Location = New System.Drawing.Point(185, 40)
        Me.pnl2Table.Name = "pnl2Table"
        Me.pnl2Table.Size = New System.Drawing.Size(175, 128)
        Me.pnl2Table.TabIndex = 4
        '
        'lblPnl2
        '
        Me.lblPnl2.AutoSize = True
        Me.lblPnl2.Location = New System.Drawing.Point(19, 10)
        Me.lblPnl2.Name = "lblPnl2"
        Me.lblPnl2.Size = New System.Drawing.Size(63, 13)
        Me.lblPnl2.TabIndex = 8
        Me.lblPnl2.Text = "Select From"
        '
        'pnl1Table
        '
        Me.pnl1Table.Controls.Add(Me.lblPnl1)
        Me.pnl1Table.Location = New System.Drawing.Point(10, 40)
        Me.pnl1Table.Name = "pnl1Table"
        Me.pnl1Table.Size = New System.Drawing.Size(175, 128)
        Me.pnl1Table.TabIndex = 3
        '
        'lblPnl1
        '
        Me.lblPnl1.AutoSize = True
        Me.lblPnl1.Location = New System.Drawing.Point(19, 10)
        Me.lblPnl1.Name = "lblPnl1"
        Me.lblPnl1.Size = New System.Drawing.Size(63, 13)
        Me.lblPnl1.TabIndex = 7
        Me.lblPnl1.Text = "Select From"
        '
        'JoinsSelectionDialog
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(721, 403)
        Me.Controls.Add(Me.pnlGraph)
        Me.Controls.Add(Me.pnlJoins)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(150, 100)
        Me.Name = "JoinsSelectionDialog"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.Text = "Select Path to Connect Table"
        Me.pnlGraph.ResumeLayout(False)
        Me.pnlGraph.PerformLayout()
        Me.pnl4Table.ResumeLayout(False)
        Me.pnl4Table.PerformLayout()
        Me.pnl3Table.ResumeLayout(False)
        Me.pnl3Table.PerformLayout()
        Me.pnl2Table.ResumeLayout(False)
        Me.pnl2Table.PerformLayout()
        Me.pnl1Table.ResumeLayout(False)
        Me.pnl1Table.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlJoins As System.Windows.Forms.Panel
    Friend WithEvents pnlGraph As System.Windows.Forms.Panel
    Friend WithEvents pnl1Table As System.Windows.Forms.Panel
    Friend WithEvents pnl2Table As System.Windows.Forms.Panel
    Friend WithEvents pnl4Table As System.Windows.Forms.Panel
    Friend WithEvents pnl3Table As System.Windows.Forms.Panel
    Friend WithEvents btnChange As System.Windows.Forms.Button
    Friend WithEvents lblPnl4 As System.Windows.Forms.Label
    Friend WithEvents lblPnl3 As System.Windows.Forms.Label
    Friend WithEvents lblPnl2 As System.Windows.Forms.Label
    Friend WithEvents lblPnl1 As System.Windows.Forms.Label
    Friend WithEvents btnMore As System.Windows.Forms.Button
    Friend WithEvents lblMainMessage As System.Windows.Forms.Label
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
End Class
End Namespace
