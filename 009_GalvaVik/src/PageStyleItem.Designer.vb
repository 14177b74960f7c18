Partial Friend Class PageStyleItem
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents lblThemeName As System.Windows.Forms.Label
    Friend WithEvents pbxThemeImage As System.Windows.Forms.PictureBox
    Friend WithEvents pnlTheme As System.Windows.Forms.Panel
    Friend WithEvents imgFreeEdition As GalvaVik.DesignerUI.InfoTip
    Friend WithEvents pnlImages As System.Windows.Forms.Panel
    Friend WithEvents lblFiller As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PageStyleItem))
        Me.pnlTheme = New System.Windows.Forms.Panel()
        Me.lblFiller = New System.Windows.Forms.Label()
        Me.lblThemeName = New System.Windows.Forms.Label()
        Me.pbxThemeImage = New System.Windows.Forms.PictureBox()
        Me.pnlImages = New System.Windows.Forms.Panel()
        Me.imgFreeEdition = New GalvaVik.DesignerUI.InfoTip()
        Me.pnlTheme.SuspendLayout()
        CType(Me.pbxThemeImage, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlImages.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlTheme
        '
        Me.pnlTheme.Controls.Add(Me.pnlImages)
        Me.pnlTheme.Controls.Add(Me.lblFiller)
        Me.pnlTheme.Controls.Add(Me.lblThemeName)
        Me.pnlTheme.Controls.Add(Me.pbxThemeImage)
        Me.pnlTheme.Location = New System.Drawing.Point(0, 0)
        Me.pnlTheme.Name = "pnlTheme"
        Me.pnlTheme.Size = New System.Drawing.Size(264, 192)
        Me.pnlTheme.TabStop = False
        '
        'lblFiller
        '
        Me.lblFiller.BackColor = System.Drawing.SystemColors.Control
        Me.lblFiller.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblFiller.Location = New System.Drawing.Point(2, 2)
        Me.lblFiller.Name = "lblFiller"
        Me.lblFiller.Size = New System.Drawing.Size(4, 24)
        Me.lblFiller.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblThemeName
        '
        Me.lblThemeName.BackColor = System.Drawing.SystemColors.Control
        Me.lblThemeName.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblThemeName.Location = New System.Drawing.Point(6, 2)
        Me.lblThemeName.Name = "lblThemeName"
        Me.lblThemeName.Size = New System.Drawing.Size(195, 24)
        Me.lblThemeName.TabIndex = 0
        Me.lblThemeName.Text = "ThemeName"
        Me.lblThemeName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pbxThemeImage
        '
        Me.pbxThemeImage.Location = New System.Drawing.Point(2, 26)
        Me.pbxThemeImage.Name = "pbxThemeImage"
        Me.pbxThemeImage.Size = New System.Drawing.Size(250, 154)
        Me.pbxThemeImage.TabStop = False
        '
        'pnlImages
        '
        Me.pnlImages.Controls.Add(Me.imgFreeEdition)
        Me.pnlImages.Location = New System.Drawing.Point(201, 2)
        Me.pnlImages.Name = "pnlImages"
        Me.pnlImages.Size = New System.Drawing.Size(50, 24)
        Me.pnlImages.TabStop = False
        '
        'imgFreeEdition
        '
        Me.imgFreeEdition.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.imgFreeEdition.AutomaticDelay = 500
        Me.imgFreeEdition.AutoPopDelay = 5000
        Me.imgFreeEdition.Image = CType(resources.GetObject("imgFreeEdition.Image"), System.Drawing.Image)
        Me.imgFreeEdition.InfoText = "Trial Edition feature"
        Me.imgFreeEdition.InitialDelay = 500
        Me.imgFreeEdition.Location = New System.Drawing.Point(33, 3)
        Me.imgFreeEdition.Name = "imgFreeEdition"
        Me.imgFreeEdition.Size = New System.Drawing.Size(16, 17)
        Me.imgFreeEdition.TabIndex = 17
        Me.imgFreeEdition.TabStop = False
        Me.imgFreeEdition.Visible = False
        '
        'PageStyleItem
        '
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.pnlTheme)
        Me.ForeColor = System.Drawing.SystemColors.Control
        Me.Name = "PageStyleItem"
        Me.Size = New System.Drawing.Size(254, 182)
        Me.pnlTheme.ResumeLayout(False)
        CType(Me.pbxThemeImage, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlImages.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
