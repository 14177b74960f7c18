Namespace DesignerUI
Partial Class ApplicationIntroStep
    Inherits BaseAppWizardStep

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents pnlContents As System.Windows.Forms.Panel
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ApplicationIntroStep))
        Me.pnlContents = New System.Windows.Forms.Panel
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.pnlStepDescription.SuspendLayout()
        Me.pnlContents.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlStepDescription
        '
        Me.pnlStepDescription.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlStepDescription.BackColor = System.Drawing.SystemColors.Window
        Me.pnlStepDescription.Size = New System.Drawing.Size(520, 29)
        Me.pnlStepDescription.Visible = False
        '
        'lblStepDescription
        '
        Me.lblStepDescription.Text = ""
        '
        'pnlContents
        '
        Me.pnlContents.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlContents.BackColor = System.Drawing.SystemColors.Control
        Me.pnlContents.Controls.Add(Me.PictureBox1)
        Me.pnlContents.Location = New System.Drawing.Point(0, 0)
        Me.pnlContents.Name = "pnlContents"
        Me.pnlContents.Size = New System.Drawing.Size(1003, 535)
        Me.pnlContents.TabIndex = 2
        '
        'PictureBox1
        '
        Me.PictureBox1.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PictureBox1.BackColor = System.Drawing.SystemColors.Control
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(0, 0)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(1003, 535)
        Me.PictureBox1.TabIndex = 0
        Me.PictureBox1.TabStop = False
        '
        'ApplicationIntroStep
        '
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.CausesValidation = False
        Me.Controls.Add(Me.pnlContents)
        Me.IsInitialized = True
        Me.Name = "ApplicationIntroStep"
        Me.NextStep = "Step1"
        Me.Size = New System.Drawing.Size(1003, 520)
        Me.StepDescription = ""
        Me.StepTitle = "Intro"
        Me.Controls.SetChildIndex(Me.pnlStepDescription, 0)
        Me.Controls.SetChildIndex(Me.pnlContents, 0)
        Me.pnlStepDescription.ResumeLayout(False)
        Me.pnlContents.ResumeLayout(False)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
