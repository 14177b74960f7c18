Namespace DesignerUI
Partial Class DatabaseTableSelectionAW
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

    Friend WithEvents pnlRightNew As System.Windows.Forms.Panel
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents pnlTables As System.Windows.Forms.Panel
    Friend WithEvents btnClearTables As System.Windows.Forms.Button
    Friend WithEvents lblSelectedTables As System.Windows.Forms.Label
    Friend WithEvents trvAvailableTables As System.Windows.Forms.TreeView
    Friend WithEvents SplitContainer2 As System.Windows.Forms.SplitContainer
    Friend WithEvents pnlPages As System.Windows.Forms.Panel
    Friend WithEvents trPanelTypes As System.Windows.Forms.TreeView
    Friend WithEvents trPanelBlank As System.Windows.Forms.Panel
    Friend WithEvents lblPageTemplates As System.Windows.Forms.Label
    Friend WithEvents lblKeyRequired As System.Windows.Forms.Label
    Friend WithEvents pnlLeftPictureNew As System.Windows.Forms.Panel
    Friend WithEvents lblUnderPicture As System.Windows.Forms.Label
    Friend WithEvents imgPage As System.Windows.Forms.PictureBox
    Friend WithEvents imgPageBlank As System.Windows.Forms.Panel
    Friend WithEvents btnOptions As System.Windows.Forms.Button
    Friend Shadows WithEvents contextMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents optionLabel As System.Windows.Forms.ToolStripMenuItem

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.btnOptions = New System.Windows.Forms.Button()
        Me.pnlRightNew = New System.Windows.Forms.Panel()
        Me.SplitContainer2 = New System.Windows.Forms.SplitContainer()
        Me.pnlPages = New System.Windows.Forms.Panel()
        Me.lblPageTemplates = New System.Windows.Forms.Label()
        Me.trPanelTypes = New System.Windows.Forms.TreeView()
        Me.contextMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.optionLabel = New System.Windows.Forms.ToolStripMenuItem()
        Me.lblKeyRequired = New System.Windows.Forms.Label()
        Me.trPanelBlank = New System.Windows.Forms.Panel()
        Me.pnlLeftPictureNew = New System.Windows.Forms.Panel()
        Me.lblUnderPicture = New System.Windows.Forms.Label()
        Me.imgPage = New System.Windows.Forms.PictureBox()
        Me.imgPageBlank = New System.Windows.Forms.Panel()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.pnlTables = New System.Windows.Forms.Panel()
        Me.btnClearTables = New System.Windows.Forms.Button()
        Me.lblSelectedTables = New System.Windows.Forms.Label()
        Me.trvAvailableTables = New System.Windows.Forms.TreeView()
        Me.pnlRightNew.SuspendLayout()
        Me.SplitContainer2.Panel1.SuspendLayout()
        Me.SplitContainer2.Panel2.SuspendLayout()
        Me.SplitContainer2.SuspendLayout()
        Me.pnlPages.SuspendLayout()
        Me.contextMenu.SuspendLayout()
        Me.pnlLeftPictureNew.SuspendLayout()
        CType(Me.imgPage, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.pnlTables.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnOptions
        '
        Me.btnOptions.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnOptions.AutoSize = True
        Me.btnOptions.Enabled = False
        Me.btnOptions.Location = New System.Drawing.Point(0, 408)
        Me.btnOptions.Name = "btnOptions"
        Me.btnOptions.Size = New System.Drawing.Size(80, 27)
        Me.btnOptions.TabIndex = 26
        Me.btnOptions.Text = "&Configure..."
        Me.btnOptions.UseVisualStyleBackColor = True
        '
        'pnlRightNew
        '
        Me.pnlRightNew.Controls.Add(Me.SplitContainer2)
        Me.pnlRightNew.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlRightNew.Location = New System.Drawing.Point(0, 0)
        Me.pnlRightNew.Name = "pnlRightNew"
        Me.pnlRightNew.Size = New System.Drawing.Size(730, 437)
        Me.pnlRightNew.TabIndex = 2
        '
        'SplitContainer2
        '
        Me.SplitContainer2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer2.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer2.Name = "SplitContainer2"
        '
        'SplitContainer2.Panel1
        '
        Me.SplitContainer2.Panel1.Controls.Add(Me.pnlPages)
        '
        'SplitContainer2.Panel2
        '
        Me.SplitContainer2.Panel2.Controls.Add(Me.pnlLeftPictureNew)
        Me.SplitContainer2.Size = New System.Drawing.Size(730, 437)
        Me.SplitContainer2.SplitterDistance = 237
        Me.SplitContainer2.SplitterWidth = 3
        Me.SplitContainer2.TabIndex = 3
        '
        'pnlPages
        '
        Me.pnlPages.Controls.Add(Me.lblPageTemplates)
        Me.pnlPages.Controls.Add(Me.trPanelTypes)
        Me.pnlPages.Controls.Add(Me.lblKeyRequired)
        Me.pnlPages.Controls.Add(Me.trPanelBlank)
        Me.pnlPages.Controls.Add(Me.btnOptions)
        Me.pnlPages.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlPages.Location = New System.Drawing.Point(0, 0)
        Me.pnlPages.MinimumSize = New System.Drawing.Size(200, 0)
        Me.pnlPages.Name = "pnlPages"
        Me.pnlPages.Size = New System.Drawing.Size(237, 455)
        Me.pnlPages.TabIndex = 1
        '
        'lblPageTemplates
        '
        Me.lblPageTemplates.AutoSize = True
        Me.lblPageTemplates.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblPageTemplates.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPageTemplates.Location = New System.Drawing.Point(0, 0)
        Me.lblPageTemplates.Name = "lblPageTemplates"
        Me.lblPageTemplates.Size = New System.Drawing.Size(110, 25)
        Me.lblPageTemplates.TabIndex = 11
        Me.lblPageTemplates.Text = "Page types"
        '
        'trPanelTypes
        '
        Me.trPanelTypes.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.trPanelTypes.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.trPanelTypes.CheckBoxes = True
        Me.trPanelTypes.HideSelection = False
        Me.trPanelTypes.Location = New System.Drawing.Point(0, 35)
        Me.trPanelTypes.MinimumSize = New System.Drawing.Size(200, 0)
        Me.trPanelTypes.Name = "trPanelTypes"
        Me.trPanelTypes.ShowLines = False
        Me.trPanelTypes.Size = New System.Drawing.Size(215, 369)
        Me.trPanelTypes.TabIndex = 12
        '
        'contextMenu
        '
        Me.contextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.optionLabel})
        Me.contextMenu.Name = "contextMenu"
        Me.contextMenu.Size = New System.Drawing.Size(61, 4)
        '
        'optionLabel
        '
        Me.optionLabel.Name = "optionLabel"
        Me.optionLabel.Size = New System.Drawing.Size(32, 19)
        Me.optionLabel.Text = "Configure..."
        '
        'lblKeyRequired
        '
        Me.lblKeyRequired.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblKeyRequired.AutoSize = True
        Me.lblKeyRequired.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblKeyRequired.ForeColor = System.Drawing.Color.Red
        Me.lblKeyRequired.Location = New System.Drawing.Point(0, 437)
        Me.lblKeyRequired.Name = "lblKeyRequired"
        Me.lblKeyRequired.Size = New System.Drawing.Size(177, 13)
        Me.lblKeyRequired.TabIndex = 11
        Me.lblKeyRequired.Text = "** Primary key required on Keys step"
        Me.lblKeyRequired.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblKeyRequired.Visible = False
        '
        'trPanelBlank
        '
        Me.trPanelBlank.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.trPanelBlank.BackColor = System.Drawing.Color.White
        Me.trPanelBlank.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.trPanelBlank.Location = New System.Drawing.Point(0, 31)
        Me.trPanelBlank.MinimumSize = New System.Drawing.Size(200, 0)
        Me.trPanelBlank.Name = "trPanelBlank"
        Me.trPanelBlank.Size = New System.Drawing.Size(215, 374)
        Me.trPanelBlank.TabIndex = 12
        Me.trPanelBlank.Visible = False
        '
        'pnlLeftPictureNew
        '
        Me.pnlLeftPictureNew.Controls.Add(Me.lblUnderPicture)
        Me.pnlLeftPictureNew.Controls.Add(Me.imgPage)
        Me.pnlLeftPictureNew.Controls.Add(Me.imgPageBlank)
        Me.pnlLeftPictureNew.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlLeftPictureNew.Location = New System.Drawing.Point(0, 0)
        Me.pnlLeftPictureNew.MinimumSize = New System.Drawing.Size(2, 0)
        Me.pnlLeftPictureNew.Name = "pnlLeftPictureNew"
        Me.pnlLeftPictureNew.Size = New System.Drawing.Size(490, 437)
        Me.pnlLeftPictureNew.TabIndex = 3
        '
        'lblUnderPicture
        '
        Me.lblUnderPicture.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblUnderPicture.Location = New System.Drawing.Point(0, 402)
        Me.lblUnderPicture.Name = "lblUnderPicture"
        Me.lblUnderPicture.Size = New System.Drawing.Size(487, 32)
        Me.lblUnderPicture.TabIndex = 29
        '
        'imgPage
        '
        Me.imgPage.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.imgPage.BackColor = System.Drawing.SystemColors.Control
        Me.imgPage.Location = New System.Drawing.Point(0, 35)
        Me.imgPage.Name = "imgPage"
        Me.imgPage.Size = New System.Drawing.Size(492, 393)
        Me.imgPage.TabIndex = 14
        Me.imgPage.TabStop = False
        '
        'imgPageBlank
        '
        Me.imgPageBlank.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.imgPageBlank.BackColor = System.Drawing.Color.White
        Me.imgPageBlank.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.imgPageBlank.Location = New System.Drawing.Point(0, 20)
        Me.imgPageBlank.Name = "imgPageBlank"
        Me.imgPageBlank.Size = New System.Drawing.Size(490, 380)
        Me.imgPageBlank.TabIndex = 14
        Me.imgPageBlank.Visible = False
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.pnlTables)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.pnlRightNew)
        Me.SplitContainer1.Size = New System.Drawing.Size(984, 437)
        Me.SplitContainer1.SplitterDistance = 251
        Me.SplitContainer1.SplitterWidth = 3
        Me.SplitContainer1.TabIndex = 26
        '
        'pnlTables
        '
        Me.pnlTables.Controls.Add(Me.btnClearTables)
        Me.pnlTables.Controls.Add(Me.lblSelectedTables)
        Me.pnlTables.Controls.Add(Me.trvAvailableTables)
        Me.pnlTables.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlTables.Location = New System.Drawing.Point(0, 0)
        Me.pnlTables.MinimumSize = New System.Drawing.Size(200, 0)
        Me.pnlTables.Name = "pnlTables"
        Me.pnlTables.Size = New System.Drawing.Size(251, 455)
        Me.pnlTables.TabIndex = 1
        '
        'btnClearTables
        '
        Me.btnClearTables.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnClearTables.AutoSize = True
        Me.btnClearTables.Location = New System.Drawing.Point(0, 408)
        Me.btnClearTables.Name = "btnClearTables"
        Me.btnClearTables.Size = New System.Drawing.Size(70, 27)
        Me.btnClearTables.TabIndex = 26
        Me.btnClearTables.Text = "C&lear"
        Me.btnClearTables.UseVisualStyleBackColor = True
        '
        'lblSelectedTables
        '
        Me.lblSelectedTables.AutoSize = True
        Me.lblSelectedTables.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblSelectedTables.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSelectedTables.Location = New System.Drawing.Point(0, 0)
        Me.lblSelectedTables.Name = "lblSelectedTables"
        Me.lblSelectedTables.Size = New System.Drawing.Size(130, 25)
        Me.lblSelectedTables.TabIndex = 19
        Me.lblSelectedTables.Text = "Select a table"
        '
        'trvAvailableTables
        '
        Me.trvAvailableTables.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.trvAvailableTables.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.trvAvailableTables.CheckBoxes = True
        Me.trvAvailableTables.HideSelection = False
        Me.trvAvailableTables.Location = New System.Drawing.Point(0, 35)
        Me.trvAvailableTables.MinimumSize = New System.Drawing.Size(200, 0)
        Me.trvAvailableTables.Name = "trvAvailableTables"
        Me.trvAvailableTables.Size = New System.Drawing.Size(251, 369)
        Me.trvAvailableTables.TabIndex = 18
        '
        'DatabaseTableSelectionAW
        '
        Me.Controls.Add(Me.SplitContainer1)
        Me.Name = "DatabaseTableSelectionAW"
        Me.Size = New System.Drawing.Size(984, 437)
        Me.pnlRightNew.ResumeLayout(False)
        Me.SplitContainer2.Panel1.ResumeLayout(False)
        Me.SplitContainer2.Panel2.ResumeLayout(False)
        Me.SplitContainer2.ResumeLayout(False)
        Me.pnlPages.ResumeLayout(False)
        Me.pnlPages.PerformLayout()
        Me.contextMenu.ResumeLayout(False)
        Me.pnlLeftPictureNew.ResumeLayout(False)
        CType(Me.imgPage, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.ResumeLayout(False)
        Me.pnlTables.ResumeLayout(False)
        Me.pnlTables.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
