Namespace DesignerUI

    Partial Class DatabaseTuningStep
        Inherits BaseAppWizardStep

        Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
        Friend WithEvents LblVPK As System.Windows.Forms.Label
        Friend WithEvents LblVFK As System.Windows.Forms.Label
        Friend WithEvents BtnAddVPK As System.Windows.Forms.Button
        Friend WithEvents BtnAddVFK As System.Windows.Forms.Button
        Friend WithEvents trvVPK As System.Windows.Forms.TreeView
        Friend WithEvents trvVFK As System.Windows.Forms.TreeView
        Friend WithEvents btnAdvanced As System.Windows.Forms.Button
        Friend WithEvents TextBox1 As System.Windows.Forms.Label
        Friend WithEvents TextBox2 As System.Windows.Forms.Label

        Private Sub InitializeComponent()
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DatabaseTuningStep))
            Me.SplitContainer1 = New System.Windows.Forms.SplitContainer
            Me.TextBox1 = New System.Windows.Forms.Label
            Me.trvVPK = New System.Windows.Forms.TreeView
            Me.BtnAddVPK = New System.Windows.Forms.Button
            Me.LblVPK = New System.Windows.Forms.Label
            Me.TextBox2 = New System.Windows.Forms.Label
            Me.trvVFK = New System.Windows.Forms.TreeView
            Me.BtnAddVFK = New System.Windows.Forms.Button
            Me.LblVFK = New System.Windows.Forms.Label
            Me.btnAdvanced = New System.Windows.Forms.Button
            Me.pnlStepDescription.SuspendLayout()
            Me.SplitContainer1.Panel1.SuspendLayout()
            Me.SplitContainer1.Panel2.SuspendLayout()
            Me.SplitContainer1.SuspendLayout()
            Me.SuspendLayout()
            '
            'lblStepDescription
            '
            Me.lblStepDescription.Location = New System.Drawing.Point(3, 0)
            '
            'SplitContainer1
            '
            Me.SplitContainer1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                        Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
            Me.SplitContainer1.Location = New System.Drawing.Point(3, 0)
            Me.SplitContainer1.Name = "SplitContainer1"
            '
            'SplitContainer1.Panel1
            '
            Me.SplitContainer1.Panel1.CausesValidation = False
            Me.SplitContainer1.Panel1.Controls.Add(Me.TextBox1)
            Me.SplitContainer1.Panel1.Controls.Add(Me.trvVPK)
            Me.SplitContainer1.Panel1.Controls.Add(Me.BtnAddVPK)
            Me.SplitContainer1.Panel1.Controls.Add(Me.LblVPK)
            '
            'SplitContainer1.Panel2
            '
            Me.SplitContainer1.Panel2.CausesValidation = False
            Me.SplitContainer1.Panel2.Controls.Add(Me.TextBox2)
            Me.SplitContainer1.Panel2.Controls.Add(Me.trvVFK)
            Me.SplitContainer1.Panel2.Controls.Add(Me.BtnAddVFK)
            Me.SplitContainer1.Panel2.Controls.Add(Me.LblVFK)
            Me.SplitContainer1.Size = New System.Drawing.Size(926, 441)
            Me.SplitContainer1.SplitterDistance = 463
            Me.SplitContainer1.TabIndex = 10
            '
            'TextBox1
            '
            Me.TextBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                        Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
            Me.TextBox1.BackColor = System.Drawing.SystemColors.Control
            Me.TextBox1.CausesValidation = False
            Me.TextBox1.Location = New System.Drawing.Point(0, 28)
            Me.TextBox1.Name = "TextBox1"
            Me.TextBox1.Size = New System.Drawing.Size(442, 45)
            Me.TextBox1.TabIndex = 15
            Me.TextBox1.Text = resources.GetString("TextBox1.Text")
            '
            'trvVPK
            '
            Me.trvVPK.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                        Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
            Me.trvVPK.CausesValidation = False
            Me.trvVPK.CheckBoxes = True
            Me.trvVPK.Location = New System.Drawing.Point(4, 79)
            Me.trvVPK.Name = "trvVPK"
            Me.trvVPK.PathSeparator = SEPERATOR
            Me.trvVPK.Size = New System.Drawing.Size(442, 322)
            Me.trvVPK.TabIndex = 14
            '
            'BtnAddVPK
            '
            Me.BtnAddVPK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
            Me.BtnAddVPK.AutoSize = True
            Me.BtnAddVPK.Location = New System.Drawing.Point(10, 404)
            Me.BtnAddVPK.Name = "BtnAddVPK"
            Me.BtnAddVPK.Size = New System.Drawing.Size(144, 26)
            Me.BtnAddVPK.TabIndex = 11
            Me.BtnAddVPK.Text = "Add Additional V&PK..."
            Me.BtnAddVPK.UseVisualStyleBackColor = True
            '
            'LblVPK
            '
            Me.LblVPK.AutoSize = True
            Me.LblVPK.Dock = System.Windows.Forms.DockStyle.Top
            Me.LblVPK.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.LblVPK.Location = New System.Drawing.Point(0, 0)
            Me.LblVPK.Name = "LblVPK"
            Me.LblVPK.Size = New System.Drawing.Size(219, 25)
            Me.LblVPK.TabIndex = 5
            Me.LblVPK.Text = "Add virtual primary keys"
            '
            'TextBox2
            '
            Me.TextBox2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.TextBox2.BackColor = System.Drawing.SystemColors.Control
            Me.TextBox2.CausesValidation = False
            Me.TextBox2.Location = New System.Drawing.Point(0, 28)
            Me.TextBox2.Name = "TextBox2"
            Me.TextBox2.Size = New System.Drawing.Size(436, 45)
            Me.TextBox2.TabIndex = 14
            Me.TextBox2.Text = resources.GetString("TextBox2.Text")
            '
            'trvVFK
            '
            Me.trvVFK.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                        Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
            Me.trvVFK.CausesValidation = False
            Me.trvVFK.CheckBoxes = True
            Me.trvVFK.Location = New System.Drawing.Point(4, 79)
            Me.trvVFK.Name = "trvVFK"
            Me.trvVFK.PathSeparator = SEPERATOR
            Me.trvVFK.Size = New System.Drawing.Size(436, 322)
            Me.trvVFK.TabIndex = 13
            '
            'BtnAddVFK
            '
            Me.BtnAddVFK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
            Me.BtnAddVFK.AutoSize = True
            Me.BtnAddVFK.Location = New System.Drawing.Point(12, 404)
            Me.BtnAddVFK.Name = "BtnAddVFK"
            Me.BtnAddVFK.Size = New System.Drawing.Size(143, 26)
            Me.BtnAddVFK.TabIndex = 12
            Me.BtnAddVFK.Text = "Add Additional V&FK..."
            Me.BtnAddVFK.UseVisualStyleBackColor = True
            '
            'LblVFK
            '
            Me.LblVFK.AutoSize = True
            Me.LblVFK.Dock = System.Windows.Forms.DockStyle.Top
            Me.LblVFK.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.LblVFK.Location = New System.Drawing.Point(0, 0)
            Me.LblVFK.Name = "LblVFK"
            Me.LblVFK.Size = New System.Drawing.Size(214, 25)
            Me.LblVFK.TabIndex = 6
            Me.LblVFK.Text = "Add virtual foreign keys"
            '
            'btnAdvanced
            '
            Me.btnAdvanced.AutoSize = True
            Me.btnAdvanced.FlatStyle = System.Windows.Forms.FlatStyle.System
            Me.btnAdvanced.Location = New System.Drawing.Point(7, 34)
            Me.btnAdvanced.Name = "btnAdvanced"
            Me.btnAdvanced.Size = New System.Drawing.Size(87, 25)
            Me.btnAdvanced.TabIndex = 35
            Me.btnAdvanced.Text = "A&dvanced >>"
            Me.btnAdvanced.Visible = False
            '
            'DatabaseTuningStep
            '
            Me.Controls.Add(Me.btnAdvanced)
            Me.Controls.Add(Me.SplitContainer1)
            Me.Name = "DatabaseTuningStep"
            Me.Size = New System.Drawing.Size(932, 444)
            Me.Controls.SetChildIndex(Me.pnlStepDescription, 0)
            Me.Controls.SetChildIndex(Me.SplitContainer1, 0)
            Me.Controls.SetChildIndex(Me.btnAdvanced, 0)
            Me.pnlStepDescription.ResumeLayout(False)
            Me.SplitContainer1.Panel1.ResumeLayout(False)
            Me.SplitContainer1.Panel1.PerformLayout()
            Me.SplitContainer1.Panel2.ResumeLayout(False)
            Me.SplitContainer1.Panel2.PerformLayout()
            Me.SplitContainer1.ResumeLayout(False)
            Me.ResumeLayout(False)
            Me.PerformLayout()

        End Sub

    End Class

End Namespace
