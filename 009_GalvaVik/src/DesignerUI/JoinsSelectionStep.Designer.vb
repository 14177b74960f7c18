Namespace DesignerUI
Partial Class JoinsSelectionStep
    Inherits PageBuilderBaseWizardStep

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.pnlGraph = New System.Windows.Forms.Panel()
        Me.pnl5Table = New System.Windows.Forms.Panel()
        Me.lblpnl5 = New System.Windows.Forms.Label()
        Me.pnl4Table = New System.Windows.Forms.Panel()
        Me.lblPnl4 = New System.Windows.Forms.Label()
        Me.pnl3Table = New System.Windows.Forms.Panel()
        Me.lblPnl3 = New System.Windows.Forms.Label()
        Me.pnl2Table = New System.Windows.Forms.Panel()
        Me.lblPnl2 = New System.Windows.Forms.Label()
        Me.pnl1Table = New System.Windows.Forms.Panel()
        Me.lblPnl1 = New System.Windows.Forms.Label()
        Me.btnEditJoins = New System.Windows.Forms.Button()
        Me.btnReset = New System.Windows.Forms.Button()
        Me.pnlStepDescription.SuspendLayout()
        Me.pnlGraph.SuspendLayout()
        Me.pnl5Table.SuspendLayout()
        Me.pnl4Table.SuspendLayout()
        Me.pnl3Table.SuspendLayout()
        Me.pnl2Table.SuspendLayout()
        Me.pnl1Table.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlStepDescription
        '
        Me.pnlStepDescription.Location = New System.Drawing.Point(30, 0)
        '
        'pnlGraph
        '
        Me.pnlGraph.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlGraph.AutoScroll = True
        Me.pnlGraph.Controls.Add(Me.pnl5Table)
        Me.pnlGraph.Controls.Add(Me.pnl4Table)
        Me.pnlGraph.Controls.Add(Me.pnl3Table)
        Me.pnlGraph.Controls.Add(Me.pnl2Table)
        Me.pnlGraph.Controls.Add(Me.pnl1Table)
        Me.pnlGraph.Location = New System.Drawing.Point(3, 64)
        Me.pnlGraph.Name = "pnlGraph"
        Me.pnlGraph.Size = New System.Drawing.Size(900, 336)
        Me.pnlGraph.TabIndex = 16
        Me.pnlGraph.TabStop = True
        '
        'pnl5Table
        '
        Me.pnl5Table.Controls.Add(Me.lblpnl5)
        Me.pnl5Table.Location = New System.Drawing.Point(710, 7)
        Me.pnl5Table.Name = "pnl5Table"
        Me.pnl5Table.Size = New System.Drawing.Size(175, 128)
        Me.pnl5Table.TabIndex = 6
        '
        'lblpnl5
        '
        Me.lblpnl5.AutoSize = True
        Me.lblpnl5.Location = New System.Drawing.Point(19, 10)
        Me.lblpnl5.Name = "lblpnl5"
        Me.lblpnl5.Size = New System.Drawing.Size(63, 13)
        Me.lblpnl5.TabIndex = 10
        Me.lblpnl5.Text = "Select From"
        '
        'pnl4Table
        '
        Me.pnl4Table.Controls.Add(Me.lblPnl4)
        Me.pnl4Table.Location = New System.Drawing.Point(535, 7)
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
        Me.pnl3Table.Location = New System.Drawing.Point(360, 7)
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
        Me.pnl2Table.Location = New System.Drawing.Point(185, 7)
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
        Me.pnl1Table.Location = New System.Drawing.Point(10, 7)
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
        'btnEditJoins
        '
        Me.btnEditJoins.Location = New System.Drawing.Point(13, 40)
        Me.btnEditJoins.Margin = New System.Windows.Forms.Padding(2)
        Me.btnEditJoins.Name = "btnEditJoins"
        Me.btnEditJoins.Size = New System.Drawing.Size(110, 22)
        Me.btnEditJoins.TabIndex = 25
        Me.btnEditJoins.Text = "Change &Path"
        Me.btnEditJoins.UseVisualStyleBackColor = True
        '
        'btnReset
        '
        Me.btnReset.Location = New System.Drawing.Point(143, 40)
        Me.btnReset.Margin = New System.Windows.Forms.Padding(2)
        Me.btnReset.Name = "btnReset"
        Me.btnReset.Size = New System.Drawing.Size(110, 22)
        Me.btnReset.TabIndex = 26
        Me.btnReset.Text = "&Reset Path"
        Me.btnReset.UseVisualStyleBackColor = True
        '
        'JoinsSelectionStep
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.btnReset)
        Me.Controls.Add(Me.pnlGraph)
        Me.Controls.Add(Me.btnEditJoins)
        Me.MinimumSize = New System.Drawing.Size(150, 100)
        Me.Name = "JoinsSelectionStep"
        Me.Size = New System.Drawing.Size(903, 422)
        Me.Controls.SetChildIndex(Me.btnEditJoins, 0)
        Me.Controls.SetChildIndex(Me.pnlGraph, 0)
        Me.Controls.SetChildIndex(Me.pnlStepDescription, 0)
        Me.Controls.SetChildIndex(Me.btnReset, 0)
        Me.pnlStepDescription.ResumeLayout(False)
        Me.pnlStepDescription.PerformLayout()
        Me.pnlGraph.ResumeLayout(False)
        Me.pnl5Table.ResumeLayout(False)
        Me.pnl5Table.PerformLayout()
        Me.pnl4Table.ResumeLayout(False)
        Me.pnl4Table.PerformLayout()
        Me.pnl3Table.ResumeLayout(False)
        Me.pnl3Table.PerformLayout()
        Me.pnl2Table.ResumeLayout(False)
        Me.pnl2Table.PerformLayout()
        Me.pnl1Table.ResumeLayout(False)
        Me.pnl1Table.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents pnlGraph As System.Windows.Forms.Panel
    Friend WithEvents pnl1Table As System.Windows.Forms.Panel
    Friend WithEvents pnl2Table As System.Windows.Forms.Panel
    Friend WithEvents pnl4Table As System.Windows.Forms.Panel
    Friend WithEvents pnl3Table As System.Windows.Forms.Panel
    Friend WithEvents lblPnl4 As System.Windows.Forms.Label
    Friend WithEvents lblPnl3 As System.Windows.Forms.Label
    Friend WithEvents lblPnl2 As System.Windows.Forms.Label
    Friend WithEvents lblPnl1 As System.Windows.Forms.Label
    Friend WithEvents pnl5Table As System.Windows.Forms.Panel
    Friend WithEvents lblpnl5 As System.Windows.Forms.Label
    Friend WithEvents btnMore As System.Windows.Forms.Button
    Friend WithEvents btnEditJoins As System.Windows.Forms.Button
    Friend WithEvents btnReset As System.Windows.Forms.Button
End Class
End Namespace
