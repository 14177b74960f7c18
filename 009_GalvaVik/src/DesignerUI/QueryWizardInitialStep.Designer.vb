Namespace DesignerUI
Partial Class QueryWizardInitialStep
    Inherits GalvaVik.DesignerUI.InitialStep

    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Deletebtn As System.Windows.Forms.Button

    Private Sub InitializeComponent()
        Dim Document As New ActiproSoftware.SyntaxEditor.Document
        Dim Document1 As New ActiproSoftware.SyntaxEditor.Document
        Me.Deletebtn = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me._mvFinishStepSyntaxEditor = New ActiproSoftware.SyntaxEditor.SyntaxEditor()
        Me.SyntaxEditor1 = New ActiproSoftware.SyntaxEditor.SyntaxEditor()
        Me.pnlStepDescription.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlStepDescription
        '
        Me.pnlStepDescription.Controls.Add(Me.Label1)
        Me.pnlStepDescription.Size = New System.Drawing.Size(102, 24)
        Me.pnlStepDescription.Controls.SetChildIndex(Me.Label1, 0)
        Me.pnlStepDescription.Controls.SetChildIndex(Me.lblStepDescription, 0)
        Me.lblStepDescription.Visible = False
        '
        'Deletebtn
        '
        Me.Deletebtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Deletebtn.Location = New System.Drawing.Point(15, 437)
        Me.Deletebtn.Name = "Deletebtn"
        Me.Deletebtn.Size = New System.Drawing.Size(91, 23)
        Me.Deletebtn.TabIndex = 2
        Me.Deletebtn.Text = "Delete"
        Me.Deletebtn.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(-4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(103, 24)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Your query"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(611, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(79, 24)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Used by"
        '
        '_mvFinishStepSyntaxEditor
        '
        Me._mvFinishStepSyntaxEditor.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me._mvFinishStepSyntaxEditor.Document = Document
        Me._mvFinishStepSyntaxEditor.Location = New System.Drawing.Point(15, 27)
        Me._mvFinishStepSyntaxEditor.Name = "_mvFinishStepSyntaxEditor"
        Me._mvFinishStepSyntaxEditor.ScrollBarType = ActiproSoftware.SyntaxEditor.ScrollBarType.Both
        Me._mvFinishStepSyntaxEditor.Size = New System.Drawing.Size(574, 404)
        Me._mvFinishStepSyntaxEditor.TabIndex = 25
        '
        'SyntaxEditor1
        '
        Me.SyntaxEditor1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SyntaxEditor1.Document = Document1
        Me.SyntaxEditor1.Location = New System.Drawing.Point(615, 27)
        Me.SyntaxEditor1.Name = "SyntaxEditor1"
        Me.SyntaxEditor1.ScrollBarType = ActiproSoftware.SyntaxEditor.ScrollBarType.VerticalHorizontal
        Me.SyntaxEditor1.Size = New System.Drawing.Size(277, 404)
        Me.SyntaxEditor1.TabIndex = 26
        '
        'QueryWizardInitialStep
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.SyntaxEditor1)
        Me.Controls.Add(Me._mvFinishStepSyntaxEditor)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Deletebtn)
        Me.Name = "QueryWizardInitialStep"
        Me.Size = New System.Drawing.Size(895, 463)
        Me.Controls.SetChildIndex(Me.Deletebtn, 0)
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.pnlStepDescription, 0)
        Me.Controls.SetChildIndex(Me._mvFinishStepSyntaxEditor, 0)
        Me.Controls.SetChildIndex(Me.SyntaxEditor1, 0)
        Me.pnlStepDescription.ResumeLayout(False)
        Me.pnlStepDescription.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents _mvFinishStepSyntaxEditor As ActiproSoftware.SyntaxEditor.SyntaxEditor
    Friend WithEvents SyntaxEditor1 As ActiproSoftware.SyntaxEditor.SyntaxEditor
End Class
End Namespace
