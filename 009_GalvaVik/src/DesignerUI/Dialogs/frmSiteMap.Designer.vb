Namespace DesignerUI.Dialogs

    Partial Class frmSiteMap

        Private components As System.ComponentModel.IContainer

        Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
        Friend WithEvents NewNode As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents Copy As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents Paste As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents MoveUp As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents MoveDown As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents Delete As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
        Friend WithEvents btnCancel As System.Windows.Forms.Button
        Friend WithEvents btnHelp As System.Windows.Forms.Button
        Friend WithEvents pnlHeader As System.Windows.Forms.Panel
        Friend WithEvents pnlMiddle As System.Windows.Forms.Panel
        Friend WithEvents pnlFooter As System.Windows.Forms.Panel
        Friend WithEvents PropertyGridEx1 As href.Controls.PropGridEx.PropertyGridEx
        Friend WithEvents lblInstructions As System.Windows.Forms.Label
        Friend WithEvents tvSiteMapNodes As DevComponents.AdvTree.AdvTree
        Friend WithEvents ElementStyle1 As DevComponents.DotNetBar.ElementStyle
        Friend WithEvents ElementStyle2 As DevComponents.DotNetBar.ElementStyle
        Friend WithEvents NodeConnector1 As DevComponents.AdvTree.NodeConnector
        Friend WithEvents btnValidate As System.Windows.Forms.Button
        Friend WithEvents btnPreviousDuplicate As System.Windows.Forms.Button
        Friend WithEvents btnNextDuplicate As System.Windows.Forms.Button
        Friend WithEvents LineSeparator As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
        Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
        Friend WithEvents btnOK As System.Windows.Forms.Button
        Private WithEvents ValidationTree As DevComponents.AdvTree.AdvTree
        Friend WithEvents NodeConnector2 As DevComponents.AdvTree.NodeConnector
        Friend WithEvents ElementStyle3 As DevComponents.DotNetBar.ElementStyle
        Friend WithEvents lblParentNode As System.Windows.Forms.Label
        Friend WithEvents HiddenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

#Region " Windows Form Designer generated code "

        Private Sub InitializeComponent()
            Me.components = New System.ComponentModel.Container()
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSiteMap))
            Me.pnlHeader = New System.Windows.Forms.Panel()
            Me.lblInstructions = New System.Windows.Forms.Label()
            Me.pnlMiddle = New System.Windows.Forms.Panel()
            Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
            Me.tvSiteMapNodes = New DevComponents.AdvTree.AdvTree()
            Me.NodeConnector1 = New DevComponents.AdvTree.NodeConnector()
            Me.ElementStyle1 = New DevComponents.DotNetBar.ElementStyle()
            Me.ValidationTree = New DevComponents.AdvTree.AdvTree()
            Me.NodeConnector2 = New DevComponents.AdvTree.NodeConnector()
            Me.ElementStyle3 = New DevComponents.DotNetBar.ElementStyle()
            Me.PropertyGridEx1 = New href.Controls.PropGridEx.PropertyGridEx()
            Me.pnlFooter = New System.Windows.Forms.Panel()
            Me.lblParentNode = New System.Windows.Forms.Label()
            Me.btnOK = New System.Windows.Forms.Button()
            Me.btnHelp = New System.Windows.Forms.Button()
            Me.btnPreviousDuplicate = New System.Windows.Forms.Button()
            Me.btnCancel = New System.Windows.Forms.Button()
            Me.btnNextDuplicate = New System.Windows.Forms.Button()
            Me.btnValidate = New System.Windows.Forms.Button()
            Me.ElementStyle2 = New DevComponents.DotNetBar.ElementStyle()
            Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
            Me.NewNode = New System.Windows.Forms.ToolStripMenuItem()
            Me.LineSeparator = New System.Windows.Forms.ToolStripMenuItem()
            Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
            Me.Copy = New System.Windows.Forms.ToolStripMenuItem()
            Me.Paste = New System.Windows.Forms.ToolStripMenuItem()
            Me.Delete = New System.Windows.Forms.ToolStripMenuItem()
            Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
            Me.MoveUp = New System.Windows.Forms.ToolStripMenuItem()
            Me.MoveDown = New System.Windows.Forms.ToolStripMenuItem()
            Me.HiddenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
            Me.pnlHeader.SuspendLayout()
            Me.pnlMiddle.SuspendLayout()
            Me.SplitContainer1.Panel1.SuspendLayout()
            Me.SplitContainer1.Panel2.SuspendLayout()
            Me.SplitContainer1.SuspendLayout()
            CType(Me.tvSiteMapNodes, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.ValidationTree, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.pnlFooter.SuspendLayout()
            Me.ContextMenuStrip1.SuspendLayout()
            Me.SuspendLayout()
            '
            'pnlHeader
            '
            Me.pnlHeader.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.pnlHeader.Controls.Add(Me.lblInstructions)
            Me.pnlHeader.Location = New System.Drawing.Point(12, 0)
            Me.pnlHeader.Name = "pnlHeader"
            Me.pnlHeader.Size = New System.Drawing.Size(790, 23)
            Me.pnlHeader.TabIndex = 1
            '
            'lblInstructions
            '
            Me.lblInstructions.Location = New System.Drawing.Point(0, 8)
            Me.lblInstructions.Name = "lblInstructions"
            Me.lblInstructions.Size = New System.Drawing.Size(790, 23)
            Me.lblInstructions.TabIndex = 12
            Me.lblInstructions.Text = GalvaVik.DesignerUI.Dialogs.frmSiteMap.INSTRUCTIONS
            '
            'pnlMiddle
            '
            Me.pnlMiddle.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                        Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.pnlMiddle.Controls.Add(Me.SplitContainer1)
            Me.pnlMiddle.Location = New System.Drawing.Point(12, 29)
            Me.pnlMiddle.Name = "pnlMiddle"
            Me.pnlMiddle.Size = New System.Drawing.Size(790, 506)
            Me.pnlMiddle.TabIndex = 2
            '
            'SplitContainer1
            '
            Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
            Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
            Me.SplitContainer1.Margin = New System.Windows.Forms.Padding(0)
            Me.SplitContainer1.Name = "SplitContainer1"
            '
            'SplitContainer1.Panel1
            '
            Me.SplitContainer1.Panel1.Controls.Add(Me.tvSiteMapNodes)
            Me.SplitContainer1.Panel1.Controls.Add(Me.ValidationTree)
            '
            'SplitContainer1.Panel2
            '
            Me.SplitContainer1.Panel2.Controls.Add(Me.PropertyGridEx1)
            Me.SplitContainer1.Size = New System.Drawing.Size(790, 506)
            Me.SplitContainer1.SplitterDistance = 329
            Me.SplitContainer1.SplitterWidth = 2
            Me.SplitContainer1.TabIndex = 0
            '
            'tvSiteMapNodes
            '
            Me.tvSiteMapNodes.AllowDrop = True
            Me.tvSiteMapNodes.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                        Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.tvSiteMapNodes.BackColor = System.Drawing.SystemColors.Window
            Me.tvSiteMapNodes.BackgroundStyle.BorderBottom = DevComponents.DotNetBar.eStyleBorderType.Solid
            Me.tvSiteMapNodes.BackgroundStyle.BorderBottomWidth = 1
            Me.tvSiteMapNodes.BackgroundStyle.BorderColor = System.Drawing.Color.Gray
            Me.tvSiteMapNodes.BackgroundStyle.BorderLeft = DevComponents.DotNetBar.eStyleBorderType.Solid
            Me.tvSiteMapNodes.BackgroundStyle.BorderLeftColor = System.Drawing.Color.Gray
            Me.tvSiteMapNodes.BackgroundStyle.BorderLeftWidth = 1
            Me.tvSiteMapNodes.BackgroundStyle.BorderRight = DevComponents.DotNetBar.eStyleBorderType.Solid
            Me.tvSiteMapNodes.BackgroundStyle.BorderRightColor = System.Drawing.Color.Gray
            Me.tvSiteMapNodes.BackgroundStyle.BorderRightWidth = 1
            Me.tvSiteMapNodes.BackgroundStyle.BorderTop = DevComponents.DotNetBar.eStyleBorderType.Solid
            Me.tvSiteMapNodes.BackgroundStyle.BorderTopColor = System.Drawing.Color.Gray
            Me.tvSiteMapNodes.BackgroundStyle.BorderTopWidth = 1
            Me.tvSiteMapNodes.BackgroundStyle.Class = ""
            Me.tvSiteMapNodes.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
            Me.tvSiteMapNodes.FullRowSelect = False
            Me.tvSiteMapNodes.GridLinesColor = System.Drawing.Color.Black
            Me.tvSiteMapNodes.HotTracking = True
            Me.tvSiteMapNodes.LicenseKey = "YOUR-DEVCOMPONENTS-LICENSE-KEY"
            Me.tvSiteMapNodes.Location = New System.Drawing.Point(0, 0)
            Me.tvSiteMapNodes.Margin = New System.Windows.Forms.Padding(0)
            Me.tvSiteMapNodes.Name = "tvSiteMapNodes"
            Me.tvSiteMapNodes.NodesConnector = Me.NodeConnector1
            Me.tvSiteMapNodes.NodeStyle = Me.ElementStyle1
            Me.tvSiteMapNodes.PathSeparator = ";"
            Me.tvSiteMapNodes.Size = New System.Drawing.Size(329, 444)
            Me.tvSiteMapNodes.Styles.Add(Me.ElementStyle1)
            Me.tvSiteMapNodes.TabIndex = 1
            '
            'NodeConnector1
            '
            Me.NodeConnector1.LineColor = System.Drawing.SystemColors.WindowText
            '
            'ElementStyle1
            '
            Me.ElementStyle1.Class = ""
            Me.ElementStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
            Me.ElementStyle1.Name = "ElementStyle1"
            Me.ElementStyle1.TextColor = System.Drawing.SystemColors.ControlText
            '
            'ValidationTree
            '
            Me.ValidationTree.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.ValidationTree.BackColor = System.Drawing.SystemColors.Control
            Me.ValidationTree.BackgroundStyle.BorderBottom = DevComponents.DotNetBar.eStyleBorderType.Solid
            Me.ValidationTree.BackgroundStyle.BorderBottomWidth = 1
            Me.ValidationTree.BackgroundStyle.BorderColor = System.Drawing.Color.Gray
            Me.ValidationTree.BackgroundStyle.BorderLeft = DevComponents.DotNetBar.eStyleBorderType.Solid
            Me.ValidationTree.BackgroundStyle.BorderLeftColor = System.Drawing.Color.Gray
            Me.ValidationTree.BackgroundStyle.BorderLeftWidth = 1
            Me.ValidationTree.BackgroundStyle.BorderRight = DevComponents.DotNetBar.eStyleBorderType.Solid
            Me.ValidationTree.BackgroundStyle.BorderRightColor = System.Drawing.Color.Gray
            Me.ValidationTree.BackgroundStyle.BorderRightWidth = 1
            Me.ValidationTree.BackgroundStyle.BorderTop = DevComponents.DotNetBar.eStyleBorderType.Solid
            Me.ValidationTree.BackgroundStyle.BorderTopColor = System.Drawing.Color.Gray
            Me.ValidationTree.BackgroundStyle.BorderTopWidth = 1
            Me.ValidationTree.BackgroundStyle.Class = ""
            Me.ValidationTree.CausesValidation = False
            Me.ValidationTree.DragDropEnabled = False
            Me.ValidationTree.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
            Me.ValidationTree.GridLinesColor = System.Drawing.Color.Black
            Me.ValidationTree.LicenseKey = "YOUR-DEVCOMPONENTS-LICENSE-KEY"
            Me.ValidationTree.Location = New System.Drawing.Point(0, 447)
            Me.ValidationTree.Margin = New System.Windows.Forms.Padding(0)
            Me.ValidationTree.Name = "ValidationTree"
            Me.ValidationTree.NodesConnector = Me.NodeConnector2
            Me.ValidationTree.NodeStyle = Me.ElementStyle3
            Me.ValidationTree.PathSeparator = ";"
            Me.ValidationTree.SelectionBox = False
            Me.ValidationTree.Size = New System.Drawing.Size(329, 59)
            Me.ValidationTree.Styles.Add(Me.ElementStyle3)
            Me.ValidationTree.TabIndex = 2
            '
            'NodeConnector2
            '
            Me.NodeConnector2.LineColor = System.Drawing.SystemColors.WindowText
            '
            'ElementStyle3
            '
            Me.ElementStyle3.Class = ""
            Me.ElementStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
            Me.ElementStyle3.Name = "ElementStyle3"
            Me.ElementStyle3.TextColor = System.Drawing.SystemColors.ControlText
            '
            'PropertyGridEx1
            '
            Me.PropertyGridEx1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                        Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.PropertyGridEx1.CommandsActiveLinkColor = System.Drawing.SystemColors.ActiveCaption
            Me.PropertyGridEx1.CommandsDisabledLinkColor = System.Drawing.SystemColors.ControlDark
            Me.PropertyGridEx1.CommandsLinkColor = System.Drawing.SystemColors.ActiveCaption
            Me.PropertyGridEx1.DrawFlat = True
            Me.PropertyGridEx1.Location = New System.Drawing.Point(1, 0)
            Me.PropertyGridEx1.Name = "PropertyGridEx1"
            Me.PropertyGridEx1.PropertySort = System.Windows.Forms.PropertySort.Categorized
            Me.PropertyGridEx1.Size = New System.Drawing.Size(456, 506)
            Me.PropertyGridEx1.TabIndex = 2
            '
            'pnlFooter
            '
            Me.pnlFooter.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.pnlFooter.Controls.Add(Me.lblParentNode)
            Me.pnlFooter.Controls.Add(Me.btnOK)
            Me.pnlFooter.Controls.Add(Me.btnHelp)
            Me.pnlFooter.Controls.Add(Me.btnPreviousDuplicate)
            Me.pnlFooter.Controls.Add(Me.btnCancel)
            Me.pnlFooter.Controls.Add(Me.btnNextDuplicate)
            Me.pnlFooter.Controls.Add(Me.btnValidate)
            Me.pnlFooter.Location = New System.Drawing.Point(12, 541)
            Me.pnlFooter.Name = "pnlFooter"
            Me.pnlFooter.Size = New System.Drawing.Size(789, 45)
            Me.pnlFooter.TabIndex = 3
            '
            'lblParentNode
            '
            Me.lblParentNode.AutoSize = True
            Me.lblParentNode.Location = New System.Drawing.Point(383, 18)
            Me.lblParentNode.Name = "lblParentNode"
            Me.lblParentNode.Size = New System.Drawing.Size(39, 13)
            Me.lblParentNode.TabIndex = 10
            Me.lblParentNode.Text = "Label1"
            Me.lblParentNode.Visible = False
            '
            'btnOK
            '
            Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.btnOK.AutoSize = True
            Me.btnOK.Location = New System.Drawing.Point(510, 7)
            Me.btnOK.Name = "btnOK"
            Me.btnOK.Size = New System.Drawing.Size(79, 26)
            Me.btnOK.TabIndex = 7
            Me.btnOK.Text = "OK"
            Me.btnOK.UseVisualStyleBackColor = True
            '
            'btnHelp
            '
            Me.btnHelp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.btnHelp.AutoSize = True
            Me.btnHelp.Location = New System.Drawing.Point(707, 6)
            Me.btnHelp.Name = "btnHelp"
            Me.btnHelp.Size = New System.Drawing.Size(79, 26)
            Me.btnHelp.TabIndex = 9
            Me.btnHelp.Text = "Help"
            Me.btnHelp.UseVisualStyleBackColor = True
            '
            'btnPreviousDuplicate
            '
            Me.btnPreviousDuplicate.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
            Me.btnPreviousDuplicate.Enabled = False
            Me.btnPreviousDuplicate.Location = New System.Drawing.Point(113, 6)
            Me.btnPreviousDuplicate.Name = "btnPreviousDuplicate"
            Me.btnPreviousDuplicate.Size = New System.Drawing.Size(107, 27)
            Me.btnPreviousDuplicate.TabIndex = 5
            Me.btnPreviousDuplicate.Text = "Previous Duplicate"
            Me.btnPreviousDuplicate.UseVisualStyleBackColor = True
            Me.btnPreviousDuplicate.Visible = False
            '
            'btnCancel
            '
            Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.btnCancel.AutoSize = True
            Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.btnCancel.Location = New System.Drawing.Point(609, 6)
            Me.btnCancel.Name = "btnCancel"
            Me.btnCancel.Size = New System.Drawing.Size(79, 26)
            Me.btnCancel.TabIndex = 8
            Me.btnCancel.Text = "Cancel"
            Me.btnCancel.UseVisualStyleBackColor = True
            '
            'btnNextDuplicate
            '
            Me.btnNextDuplicate.Enabled = False
            Me.btnNextDuplicate.Location = New System.Drawing.Point(235, 7)
            Me.btnNextDuplicate.Name = "btnNextDuplicate"
            Me.btnNextDuplicate.Size = New System.Drawing.Size(92, 26)
            Me.btnNextDuplicate.TabIndex = 6
            Me.btnNextDuplicate.Text = "Next Duplicate"
            Me.btnNextDuplicate.UseVisualStyleBackColor = True
            Me.btnNextDuplicate.Visible = False
            '
            'btnValidate
            '
            Me.btnValidate.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
            Me.btnValidate.Enabled = False
            Me.btnValidate.Location = New System.Drawing.Point(3, 6)
            Me.btnValidate.Name = "btnValidate"
            Me.btnValidate.Size = New System.Drawing.Size(95, 27)
            Me.btnValidate.TabIndex = 4
            Me.btnValidate.Text = "Validate"
            Me.btnValidate.UseVisualStyleBackColor = True
            Me.btnValidate.Visible = False
            '
            'ElementStyle2
            '
            Me.ElementStyle2.Class = ""
            Me.ElementStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
            Me.ElementStyle2.Name = "ElementStyle2"
            Me.ElementStyle2.TextColor = System.Drawing.Color.Red
            '
            'ContextMenuStrip1
            '
            Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NewNode, Me.LineSeparator, Me.ToolStripSeparator1, Me.Copy, Me.Paste, Me.Delete, Me.ToolStripSeparator2, Me.MoveUp, Me.MoveDown, Me.HiddenToolStripMenuItem})
            Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
            Me.ContextMenuStrip1.Size = New System.Drawing.Size(231, 192)
            '
            'NewNode
            '
            Me.NewNode.Name = "NewNode"
            Me.NewNode.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.I), System.Windows.Forms.Keys)
            Me.NewNode.Size = New System.Drawing.Size(230, 22)
            Me.NewNode.Text = "Insert Menu Item"
            '
            'LineSeparator
            '
            Me.LineSeparator.Name = "LineSeparator"
            Me.LineSeparator.Size = New System.Drawing.Size(230, 22)
            Me.LineSeparator.Text = "Insert Separator"
            '
            'ToolStripSeparator1
            '
            Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
            Me.ToolStripSeparator1.Size = New System.Drawing.Size(227, 6)
            '
            'Copy
            '
            Me.Copy.Name = "Copy"
            Me.Copy.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.C), System.Windows.Forms.Keys)
            Me.Copy.Size = New System.Drawing.Size(230, 22)
            Me.Copy.Text = "Copy"
            Me.Copy.Image = Me.imageCopy
            '
            'Paste
            '
            Me.Paste.Name = "Paste"
            Me.Paste.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.V), System.Windows.Forms.Keys)
            Me.Paste.Size = New System.Drawing.Size(230, 22)
            Me.Paste.Text = "Paste"
            Me.Paste.Image = Me.imagePaste
            '
            'Delete
            '
            Me.Delete.Name = "Delete"
            Me.Delete.ShortcutKeys = System.Windows.Forms.Keys.Delete
            Me.Delete.Size = New System.Drawing.Size(230, 22)
            Me.Delete.Text = "Delete"
            Me.Delete.Image = Me.imageDelete
            '
            'ToolStripSeparator2
            '
            Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
            Me.ToolStripSeparator2.Size = New System.Drawing.Size(227, 6)
            '
            'MoveUp
            '
            Me.MoveUp.Name = "MoveUp"
            Me.MoveUp.ShortcutKeys = CType(((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Shift) _
                        Or System.Windows.Forms.Keys.Up), System.Windows.Forms.Keys)
            Me.MoveUp.Size = New System.Drawing.Size(230, 22)
            Me.MoveUp.Text = "Move Up"
            '
            'MoveDown
            '
            Me.MoveDown.Name = "MoveDown"
            Me.MoveDown.ShortcutKeys = CType((((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Shift) _
                        Or System.Windows.Forms.Keys.Back) _
                        Or System.Windows.Forms.Keys.Space), System.Windows.Forms.Keys)
            Me.MoveDown.Size = New System.Drawing.Size(230, 22)
            Me.MoveDown.Text = "Move Down"
            '
            'HiddenToolStripMenuItem
            '
            Me.HiddenToolStripMenuItem.Name = "HiddenToolStripMenuItem"
            Me.HiddenToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.N), System.Windows.Forms.Keys)
            Me.HiddenToolStripMenuItem.Size = New System.Drawing.Size(230, 22)
            Me.HiddenToolStripMenuItem.Text = "Hidden"
            Me.HiddenToolStripMenuItem.Visible = False
            '
            'frmSiteMap
            '
            Me.AcceptButton = Me.btnOK
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.CancelButton = Me.btnCancel
            Me.ClientSize = New System.Drawing.Size(812, 588)
            Me.Controls.Add(Me.pnlHeader)
            Me.Controls.Add(Me.pnlMiddle)
            Me.Controls.Add(Me.pnlFooter)
            Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.MinimumSize = New System.Drawing.Size(660, 400)
            Me.Name = "frmSiteMap"
            Me.ShowInTaskbar = False
            Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
            Me.Text = "Configure Menu"
            Me.pnlHeader.ResumeLayout(False)
            Me.pnlMiddle.ResumeLayout(False)
            Me.SplitContainer1.Panel1.ResumeLayout(False)
            Me.SplitContainer1.Panel2.ResumeLayout(False)
            Me.SplitContainer1.ResumeLayout(False)
            CType(Me.tvSiteMapNodes, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.ValidationTree, System.ComponentModel.ISupportInitialize).EndInit()
            Me.pnlFooter.ResumeLayout(False)
            Me.pnlFooter.PerformLayout()
            Me.ContextMenuStrip1.ResumeLayout(False)
            Me.ResumeLayout(False)

        End Sub

#End Region

    End Class

End Namespace
