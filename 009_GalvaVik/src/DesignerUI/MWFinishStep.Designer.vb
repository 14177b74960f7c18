Namespace DesignerUI
Partial Class MWFinishStep
    Inherits TSWizards.BaseStep

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents lblHelpLink As System.Windows.Forms.LinkLabel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents _mvFinishStepSyntaxEditor As ActiproSoftware.SyntaxEditor.SyntaxEditor

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents imgWarning1 As System.Windows.Forms.PictureBox
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim Document3 As ActiproSoftware.SyntaxEditor.Document = New ActiproSoftware.SyntaxEditor.Document
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MWFinishStep))
        Me.lblHelpLink = New System.Windows.Forms.LinkLabel
        Me.Label1 = New System.Windows.Forms.Label
        Me._mvFinishStepSyntaxEditor = New ActiproSoftware.SyntaxEditor.SyntaxEditor
        Me.imgWarning1 = New System.Windows.Forms.PictureBox
        Me.pnlStepDescription.SuspendLayout()
        CType(Me.imgWarning1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblStepDescription
        '
        Me.lblStepDescription.AutoSize = True
        Me.lblStepDescription.Size = New System.Drawing.Size(325, 16)
        Me.lblStepDescription.Text = "Congratulations!  Your application has been migrated."
        '
        'lblHelpLink
        '
        Me.lblHelpLink.ActiveLinkColor = System.Drawing.Color.Blue
        Me.lblHelpLink.AutoSize = True
        Me.lblHelpLink.LinkArea = New System.Windows.Forms.LinkArea(29, 21)
        Me.lblHelpLink.Location = New System.Drawing.Point(35, 32)
        Me.lblHelpLink.Name = "lblHelpLink"
        Me.lblHelpLink.Size = New System.Drawing.Size(293, 20)
        Me.lblHelpLink.TabIndex = 6
        Me.lblHelpLink.TabStop = True
        Me.lblHelpLink.Text = "For additional details, see  Application Migration."
        Me.lblHelpLink.UseCompatibleTextRendering = True
        Me.lblHelpLink.VisitedLinkColor = System.Drawing.Color.Blue
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(32, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(345, 16)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "You may have to make additional changes shown below."
        '
        '_mvFinishStepSyntaxEditor
        '
        Me._mvFinishStepSyntaxEditor.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Document3.ReadOnly = True
        Me._mvFinishStepSyntaxEditor.Document = Document3
        Me._mvFinishStepSyntaxEditor.Location = New System.Drawing.Point(0, 57)
        Me._mvFinishStepSyntaxEditor.Name = "_mvFinishStepSyntaxEditor"
        Me._mvFinishStepSyntaxEditor.Size = New System.Drawing.Size(462, 211)
        Me._mvFinishStepSyntaxEditor.TabIndex = 20
        '
        'imgWarning1
        '
        Me.imgWarning1.Image = CType(resources.GetObject("imgWarning1.Image"), System.Drawing.Image)
        Me.imgWarning1.Location = New System.Drawing.Point(8, 16)
        Me.imgWarning1.Name = "imgWarning1"
        Me.imgWarning1.Size = New System.Drawing.Size(16, 16)
        Me.imgWarning1.TabIndex = 19
        Me.imgWarning1.TabStop = False
        '
        'MWFinishStep
        '
        Me.Controls.Add(Me.imgWarning1)
        Me.Controls.Add(Me._mvFinishStepSyntaxEditor)
        Me.Controls.Add(Me.lblHelpLink)
        Me.Controls.Add(Me.Label1)
        Me.Name = "MWFinishStep"
        Me.PreviousStep = "Step4"
        Me.Size = New System.Drawing.Size(465, 271)
        Me.StepDescription = "Congratulations!  Your application has been migrated."
        Me.StepTitle = "Finish"
        Me.Controls.SetChildIndex(Me.Label1, 0)
        Me.Controls.SetChildIndex(Me.lblHelpLink, 0)
        Me.Controls.SetChildIndex(Me._mvFinishStepSyntaxEditor, 0)
        Me.Controls.SetChildIndex(Me.pnlStepDescription, 0)
        Me.Controls.SetChildIndex(Me.imgWarning1, 0)
        Me.pnlStepDescription.ResumeLayout(False)
        Me.pnlStepDescription.PerformLayout()
        CType(Me.imgWarning1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
End Namespace
