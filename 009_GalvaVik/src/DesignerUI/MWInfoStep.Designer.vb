Namespace DesignerUI
Partial Class MWInfoStep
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

    Private components As System.ComponentModel.IContainer

    Friend WithEvents errProvider As System.Windows.Forms.ErrorProvider
    Friend WithEvents lblDescription2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents imgWarning1 As System.Windows.Forms.PictureBox
    Friend WithEvents imgWarning2 As System.Windows.Forms.PictureBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents lblHelpLink As System.Windows.Forms.LinkLabel

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MWInfoStep))
        Me.errProvider = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.lblDescription2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.imgWarning1 = New System.Windows.Forms.PictureBox()
        Me.imgWarning2 = New System.Windows.Forms.PictureBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.lblHelpLink = New System.Windows.Forms.LinkLabel()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.pnlStepDescription.SuspendLayout()
        CType(Me.errProvider, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.imgWarning1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.imgWarning2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblStepDescription
        '
        Me.lblStepDescription.Text = "Your application requires migration to this version of GalvaVik Designer."
        '
        'errProvider
        '
        Me.errProvider.ContainerControl = Me
        Me.errProvider.Icon = CType(resources.GetObject("errProvider.Icon"), System.Drawing.Icon)
        '
        'lblDescription2
        '
        Me.lblDescription2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDescription2.Location = New System.Drawing.Point(32, 72)
        Me.lblDescription2.Name = "lblDescription2"
        Me.lblDescription2.Size = New System.Drawing.Size(573, 68)
        Me.lblDescription2.TabIndex = 2
        Me.lblDescription2.Text = resources.GetString("lblDescription2.Text")
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(5, 230)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(128, 17)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Press Next to start."
        '
        'imgWarning1
        '
        Me.imgWarning1.Image = CType(resources.GetObject("imgWarning1.Image"), System.Drawing.Image)
        Me.imgWarning1.Location = New System.Drawing.Point(8, 22)
        Me.imgWarning1.Name = "imgWarning1"
        Me.imgWarning1.Size = New System.Drawing.Size(16, 16)
        Me.imgWarning1.TabIndex = 13
        Me.imgWarning1.TabStop = False
        '
        'imgWarning2
        '
        Me.imgWarning2.Image = CType(resources.GetObject("imgWarning2.Image"), System.Drawing.Image)
        Me.imgWarning2.Location = New System.Drawing.Point(8, 46)
        Me.imgWarning2.Name = "imgWarning2"
        Me.imgWarning2.Size = New System.Drawing.Size(16, 16)
        Me.imgWarning2.TabIndex = 14
        Me.imgWarning2.TabStop = False
        '
        'Label2
        '
        Me.Label2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label2.Location = New System.Drawing.Point(32, 48)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(573, 16)
        Me.Label2.TabIndex = 15
        Me.Label2.Text = "Close all programs accessing your application's files or folders."
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(8, 70)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(16, 16)
        Me.PictureBox1.TabIndex = 16
        Me.PictureBox1.TabStop = False
        '
        'lblHelpLink
        '
        Me.lblHelpLink.ActiveLinkColor = System.Drawing.Color.Blue
        Me.lblHelpLink.AutoSize = True
        Me.lblHelpLink.LinkArea = New System.Windows.Forms.LinkArea(33, 22)
        Me.lblHelpLink.Location = New System.Drawing.Point(33, 22)
        Me.lblHelpLink.Name = "lblHelpLink"
        Me.lblHelpLink.Size = New System.Drawing.Size(339, 20)
        Me.lblHelpLink.TabIndex = 17
        Me.lblHelpLink.TabStop = True
        Me.lblHelpLink.Text = "Before proceeding, please review  Application Migration."
        Me.lblHelpLink.UseCompatibleTextRendering = True
        Me.lblHelpLink.VisitedLinkColor = System.Drawing.Color.Blue
        '
        'PictureBox2
        '
        Me.PictureBox2.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
        Me.PictureBox2.Location = New System.Drawing.Point(8, 143)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(16, 16)
        Me.PictureBox2.TabIndex = 18
        Me.PictureBox2.TabStop = False
        '
        'Label3
        '
        Me.Label3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.Label3.Location = New System.Drawing.Point(32, 143)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(573, 18)
        Me.Label3.TabIndex = 19
        Me.Label3.Text = "Migration from earlier than 10.0 version:"
        '
        'LinkLabel1
        '
        Me.LinkLabel1.ActiveLinkColor = System.Drawing.Color.Blue
        Me.LinkLabel1.LinkArea = New System.Windows.Forms.LinkArea(94, 22)
        Me.LinkLabel1.Location = New System.Drawing.Point(32, 161)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(536, 42)
        Me.LinkLabel1.TabIndex = 20
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "Large List Selector control is removed and to be replaced with Quick Selector. Pl" & _
            "ease review  Application Migration BEFORE proceeding."
        Me.LinkLabel1.UseCompatibleTextRendering = True
        Me.LinkLabel1.VisitedLinkColor = System.Drawing.Color.Blue
        '
        'MWInfoStep
        '
        Me.Controls.Add(Me.LinkLabel1)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.PictureBox2)
        Me.Controls.Add(Me.lblHelpLink)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.imgWarning2)
        Me.Controls.Add(Me.imgWarning1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lblDescription2)
        Me.Name = "MWInfoStep"
        Me.NextStep = "Step2"
        Me.Size = New System.Drawing.Size(662, 257)
        Me.StepDescription = "Your application requires migration to this version of GalvaVik Designer."
        Me.StepTitle = "User"
        Me.Controls.SetChildIndex(Me.pnlStepDescription, 0)
        Me.Controls.SetChildIndex(Me.lblDescription2, 0)
        Me.Controls.SetChildIndex(Me.Label1, 0)
        Me.Controls.SetChildIndex(Me.imgWarning1, 0)
        Me.Controls.SetChildIndex(Me.imgWarning2, 0)
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.PictureBox1, 0)
        Me.Controls.SetChildIndex(Me.lblHelpLink, 0)
        Me.Controls.SetChildIndex(Me.PictureBox2, 0)
        Me.Controls.SetChildIndex(Me.Label3, 0)
        Me.Controls.SetChildIndex(Me.LinkLabel1, 0)
        Me.pnlStepDescription.ResumeLayout(False)
        CType(Me.errProvider, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.imgWarning1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.imgWarning2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
End Namespace
