Namespace DesignerUI.Dialogs

    Partial Class MenuEditorDialog
        Inherits System.Windows.Forms.Form

        'Form overrides dispose to clean up the component list.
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

        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.  
        'Do not modify it using the code editor.
        Friend WithEvents lblRecreateWarning As System.Windows.Forms.Label
        Friend WithEvents btnHelp As System.Windows.Forms.Button
        Friend WithEvents btnOk As System.Windows.Forms.Button
        Friend WithEvents pnlButtons As System.Windows.Forms.Panel
        Friend WithEvents Panel1 As System.Windows.Forms.Panel
        Friend WithEvents ttButtons As System.Windows.Forms.ToolTip
        Friend WithEvents pnlMain As System.Windows.Forms.Panel
        Friend WithEvents pnlRightSide As System.Windows.Forms.Panel
        Friend WithEvents pnlContent As System.Windows.Forms.Panel
        Friend WithEvents pnlHeader As System.Windows.Forms.Panel
        Friend WithEvents lblPageName As System.Windows.Forms.Label
        Friend WithEvents lblMenuName As System.Windows.Forms.Label
        Friend WithEvents pnlRowSelection As System.Windows.Forms.Panel
        Friend WithEvents pnlGap As System.Windows.Forms.Panel
        Friend WithEvents pnlButtonBarContainer As System.Windows.Forms.Panel
        Friend WithEvents pnlButtonBar As System.Windows.Forms.Panel
        Friend WithEvents btnSort As System.Windows.Forms.Button
        Friend WithEvents btnInsert As System.Windows.Forms.Button
        Friend WithEvents btnEdit As System.Windows.Forms.Button
        Friend WithEvents btnDelete As System.Windows.Forms.Button
        Friend WithEvents btnMoveDown As System.Windows.Forms.Button
        Friend WithEvents btnMoveUp As System.Windows.Forms.Button
        Friend WithEvents pnlTop As System.Windows.Forms.Panel
        Friend WithEvents lblDescription As System.Windows.Forms.Label
        Friend WithEvents userDescriptionTip As InfoTip
        Friend WithEvents Panel2 As System.Windows.Forms.Panel
        Friend WithEvents pnlRight As System.Windows.Forms.Panel
        Friend WithEvents Panel3 As System.Windows.Forms.Panel

        <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            Me.components = New System.ComponentModel.Container
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MenuEditorDialog))
            Me.pnlButtons = New System.Windows.Forms.Panel
            Me.lblRecreateWarning = New System.Windows.Forms.Label
            Me.Panel3 = New System.Windows.Forms.Panel
            Me.btnOk = New System.Windows.Forms.Button
            Me.btnHelp = New System.Windows.Forms.Button
            Me.Panel1 = New System.Windows.Forms.Panel
            Me.pnlMain = New System.Windows.Forms.Panel
            Me.pnlRightSide = New System.Windows.Forms.Panel
            Me.pnlContent = New System.Windows.Forms.Panel
            Me.pnlHeader = New System.Windows.Forms.Panel
            Me.lblPageName = New System.Windows.Forms.Label
            Me.lblMenuName = New System.Windows.Forms.Label
            Me.pnlRowSelection = New System.Windows.Forms.Panel
            Me.pnlGap = New System.Windows.Forms.Panel
            Me.pnlButtonBarContainer = New System.Windows.Forms.Panel
            Me.pnlButtonBar = New System.Windows.Forms.Panel
            Me.btnSort = New System.Windows.Forms.Button
            Me.btnInsert = New System.Windows.Forms.Button
            Me.btnEdit = New System.Windows.Forms.Button
            Me.btnDelete = New System.Windows.Forms.Button
            Me.btnMoveDown = New System.Windows.Forms.Button
            Me.btnMoveUp = New System.Windows.Forms.Button
            Me.pnlTop = New System.Windows.Forms.Panel
            Me.lblDescription = New System.Windows.Forms.Label
            Me.pnlRight = New System.Windows.Forms.Panel
            Me.Panel2 = New System.Windows.Forms.Panel
            Me.ttButtons = New System.Windows.Forms.ToolTip(Me.components)
            Me.pnlButtons.SuspendLayout()
            Me.Panel3.SuspendLayout()
            Me.Panel1.SuspendLayout()
            Me.pnlMain.SuspendLayout()
            Me.pnlRightSide.SuspendLayout()
            Me.pnlHeader.SuspendLayout()
            Me.pnlButtonBarContainer.SuspendLayout()
            Me.pnlButtonBar.SuspendLayout()
            Me.pnlTop.SuspendLayout()
            Me.SuspendLayout()
            '
            'pnlButtons
            '
            Me.pnlButtons.Controls.Add(Me.lblRecreateWarning)
            Me.pnlButtons.Controls.Add(Me.Panel3)
            Me.pnlButtons.Dock = System.Windows.Forms.DockStyle.Bottom
            Me.pnlButtons.Location = New System.Drawing.Point(0, 358)
            Me.pnlButtons.Name = "pnlButtons"
            Me.pnlButtons.Size = New System.Drawing.Size(712, 68)
            Me.pnlButtons.TabIndex = 30
            '
            'lblRecreateWarning
            '
            Me.lblRecreateWarning.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.lblRecreateWarning.Location = New System.Drawing.Point(12, 8)
            Me.lblRecreateWarning.Name = "lblRecreateWarning"
            Me.lblRecreateWarning.Size = New System.Drawing.Size(484, 50)
            Me.lblRecreateWarning.TabIndex = 14
            Me.lblRecreateWarning.Text = resources.GetString("lblRecreateWarning.Text")
            '
            'Panel3
            '
            Me.Panel3.Controls.Add(Me.btnOk)
            Me.Panel3.Controls.Add(Me.btnHelp)
            Me.Panel3.Dock = System.Windows.Forms.DockStyle.Right
            Me.Panel3.Location = New System.Drawing.Point(502, 0)
            Me.Panel3.Name = "Panel3"
            Me.Panel3.Size = New System.Drawing.Size(210, 68)
            Me.Panel3.TabIndex = 13
            '
            'btnOk
            '
            Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.System
            Me.btnOk.Location = New System.Drawing.Point(11, 33)
            Me.btnOk.Name = "btnOk"
            Me.btnOk.Size = New System.Drawing.Size(87, 23)
            Me.btnOk.TabIndex = 10
            Me.btnOk.Text = "Close"
            '
            'btnHelp
            '
            Me.btnHelp.FlatStyle = System.Windows.Forms.FlatStyle.System
            Me.btnHelp.Location = New System.Drawing.Point(107, 33)
            Me.btnHelp.Name = "btnHelp"
            Me.btnHelp.Size = New System.Drawing.Size(87, 23)
            Me.btnHelp.TabIndex = 12
            Me.btnHelp.Text = "Help"
            '
            'Panel1
            '
            Me.Panel1.Controls.Add(Me.pnlMain)
            Me.Panel1.Controls.Add(Me.pnlRight)
            Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
            Me.Panel1.Location = New System.Drawing.Point(0, 0)
            Me.Panel1.Name = "Panel1"
            Me.Panel1.Size = New System.Drawing.Size(712, 358)
            Me.Panel1.TabIndex = 31
            '
            'pnlMain
            '
            Me.pnlMain.Controls.Add(Me.pnlRightSide)
            Me.pnlMain.Controls.Add(Me.pnlButtonBarContainer)
            Me.pnlMain.Controls.Add(Me.pnlTop)
            Me.pnlMain.Dock = System.Windows.Forms.DockStyle.Fill
            Me.pnlMain.Location = New System.Drawing.Point(0, 0)
            Me.pnlMain.Name = "pnlMain"
            Me.pnlMain.Size = New System.Drawing.Size(700, 358)
            Me.pnlMain.TabIndex = 2
            '
            'pnlRightSide
            '
            Me.pnlRightSide.Controls.Add(Me.pnlContent)
            Me.pnlRightSide.Controls.Add(Me.pnlHeader)
            Me.pnlRightSide.Controls.Add(Me.pnlGap)
            Me.pnlRightSide.Dock = System.Windows.Forms.DockStyle.Fill
            Me.pnlRightSide.Location = New System.Drawing.Point(48, 32)
            Me.pnlRightSide.Name = "pnlRightSide"
            Me.pnlRightSide.Size = New System.Drawing.Size(652, 326)
            Me.pnlRightSide.TabIndex = 11
            '
            'pnlContent
            '
            Me.pnlContent.AutoScroll = True
            Me.pnlContent.Dock = System.Windows.Forms.DockStyle.Fill
            Me.pnlContent.Location = New System.Drawing.Point(0, 42)
            Me.pnlContent.Name = "pnlContent"
            Me.pnlContent.Size = New System.Drawing.Size(652, 284)
            Me.pnlContent.TabIndex = 8
            Me.pnlContent.TabStop = True
            '
            'pnlHeader
            '
            Me.pnlHeader.BackColor = System.Drawing.SystemColors.ActiveBorder
            Me.pnlHeader.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
            Me.pnlHeader.Controls.Add(Me.lblPageName)
            Me.pnlHeader.Controls.Add(Me.lblMenuName)
            Me.pnlHeader.Controls.Add(Me.pnlRowSelection)
            Me.pnlHeader.Dock = System.Windows.Forms.DockStyle.Top
            Me.pnlHeader.Location = New System.Drawing.Point(0, 10)
            Me.pnlHeader.Name = "pnlHeader"
            Me.pnlHeader.Size = New System.Drawing.Size(652, 32)
            Me.pnlHeader.TabIndex = 10
            '
            'lblPageName
            '
            Me.lblPageName.Location = New System.Drawing.Point(208, 5)
            Me.lblPageName.Name = "lblPageName"
            Me.lblPageName.Size = New System.Drawing.Size(480, 23)
            Me.lblPageName.TabIndex = 1
            Me.lblPageName.Text = "URL"
            Me.lblPageName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            '
            'lblMenuName
            '
            Me.lblMenuName.Location = New System.Drawing.Point(16, 5)
            Me.lblMenuName.Name = "lblMenuName"
            Me.lblMenuName.Size = New System.Drawing.Size(184, 23)
            Me.lblMenuName.TabIndex = 0
            Me.lblMenuName.Text = "Menu Name"
            Me.lblMenuName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            '
            'pnlRowSelection
            '
            Me.pnlRowSelection.Location = New System.Drawing.Point(0, 5)
            Me.pnlRowSelection.Name = "pnlRowSelection"
            Me.pnlRowSelection.Size = New System.Drawing.Size(16, 23)
            Me.pnlRowSelection.TabIndex = 7
            '
            'pnlGap
            '
            Me.pnlGap.Dock = System.Windows.Forms.DockStyle.Top
            Me.pnlGap.Location = New System.Drawing.Point(0, 0)
            Me.pnlGap.Name = "pnlGap"
            Me.pnlGap.Size = New System.Drawing.Size(652, 10)
            Me.pnlGap.TabIndex = 0
            '
            'pnlButtonBarContainer
            '
            Me.pnlButtonBarContainer.Controls.Add(Me.pnlButtonBar)
            Me.pnlButtonBarContainer.Dock = System.Windows.Forms.DockStyle.Left
            Me.pnlButtonBarContainer.Location = New System.Drawing.Point(0, 32)
            Me.pnlButtonBarContainer.Name = "pnlButtonBarContainer"
            Me.pnlButtonBarContainer.Size = New System.Drawing.Size(48, 326)
            Me.pnlButtonBarContainer.TabIndex = 10
            '
            'pnlButtonBar
            '
            Me.pnlButtonBar.Controls.Add(Me.btnSort)
            Me.pnlButtonBar.Controls.Add(Me.btnInsert)
            Me.pnlButtonBar.Controls.Add(Me.btnEdit)
            Me.pnlButtonBar.Controls.Add(Me.btnDelete)
            Me.pnlButtonBar.Controls.Add(Me.btnMoveDown)
            Me.pnlButtonBar.Controls.Add(Me.btnMoveUp)
            Me.pnlButtonBar.Location = New System.Drawing.Point(12, 10)
            Me.pnlButtonBar.Name = "pnlButtonBar"
            Me.pnlButtonBar.Size = New System.Drawing.Size(24, 184)
            Me.pnlButtonBar.TabIndex = 9
            '
            'btnSort
            '
            Me.btnSort.Image = CType(resources.GetObject("btnSort.Image"), System.Drawing.Image)
            Me.btnSort.Location = New System.Drawing.Point(0, 96)
            Me.btnSort.Name = "btnSort"
            Me.btnSort.Size = New System.Drawing.Size(24, 23)
            Me.btnSort.TabIndex = 6
            Me.ttButtons.SetToolTip(Me.btnSort, "Sort ALL menus into ascending alphabetical order")
            '
            'btnInsert
            '
            Me.btnInsert.Font = New System.Drawing.Font("Arial", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.btnInsert.Location = New System.Drawing.Point(0, 8)
            Me.btnInsert.Name = "btnInsert"
            Me.btnInsert.Size = New System.Drawing.Size(24, 23)
            Me.btnInsert.TabIndex = 3
            Me.btnInsert.Text = "+"
            Me.ttButtons.SetToolTip(Me.btnInsert, "Create new menu item above the first selected menu item")
            '
            'btnEdit
            '
            Me.btnEdit.Image = CType(resources.GetObject("btnEdit.Image"), System.Drawing.Image)
            Me.btnEdit.Location = New System.Drawing.Point(0, 32)
            Me.btnEdit.Name = "btnEdit"
            Me.btnEdit.Size = New System.Drawing.Size(24, 23)
            Me.btnEdit.TabIndex = 4
            Me.ttButtons.SetToolTip(Me.btnEdit, "Edit first selected menu item")
            '
            'btnDelete
            '
            Me.btnDelete.Image = CType(resources.GetObject("btnDelete.Image"), System.Drawing.Image)
            Me.btnDelete.Location = New System.Drawing.Point(0, 64)
            Me.btnDelete.Name = "btnDelete"
            Me.btnDelete.Size = New System.Drawing.Size(24, 23)
            Me.btnDelete.TabIndex = 5
            Me.ttButtons.SetToolTip(Me.btnDelete, "Delete selected menu item(s)")
            '
            'btnMoveDown
            '
            Me.btnMoveDown.Image = CType(resources.GetObject("btnMoveDown.Image"), System.Drawing.Image)
            Me.btnMoveDown.Location = New System.Drawing.Point(0, 152)
            Me.btnMoveDown.Name = "btnMoveDown"
            Me.btnMoveDown.Size = New System.Drawing.Size(24, 23)
            Me.btnMoveDown.TabIndex = 8
            Me.btnMoveDown.TextAlign = System.Drawing.ContentAlignment.MiddleRight
            Me.ttButtons.SetToolTip(Me.btnMoveDown, "Move selected menu item(s) down")
            '
            'btnMoveUp
            '
            Me.btnMoveUp.Image = CType(resources.GetObject("btnMoveUp.Image"), System.Drawing.Image)
            Me.btnMoveUp.Location = New System.Drawing.Point(0, 128)
            Me.btnMoveUp.Name = "btnMoveUp"
            Me.btnMoveUp.Size = New System.Drawing.Size(24, 23)
            Me.btnMoveUp.TabIndex = 7
            Me.ttButtons.SetToolTip(Me.btnMoveUp, "Move selected menu item(s) up")
            '
            'pnlTop
            '
            Me.pnlTop.Controls.Add(Me.lblDescription)
            Me.pnlTop.Dock = System.Windows.Forms.DockStyle.Top
            Me.pnlTop.Location = New System.Drawing.Point(0, 0)
            Me.pnlTop.Name = "pnlTop"
            Me.pnlTop.Size = New System.Drawing.Size(700, 32)
            Me.pnlTop.TabIndex = 1
            '
            'lblDescription
            '
            Me.lblDescription.AutoSize = True
            Me.lblDescription.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
            Me.lblDescription.Location = New System.Drawing.Point(-8, 8)
            Me.lblDescription.Name = "lblDescription"
            Me.lblDescription.Size = New System.Drawing.Size(235, 13)
            Me.lblDescription.TabIndex = 0
            Me.lblDescription.Text = "      Configure your application's navigation menu"
            Me.lblDescription.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            '
            'pnlRight
            '
            Me.pnlRight.Dock = System.Windows.Forms.DockStyle.Right
            Me.pnlRight.Location = New System.Drawing.Point(700, 0)
            Me.pnlRight.Name = "pnlRight"
            Me.pnlRight.Size = New System.Drawing.Size(12, 358)
            Me.pnlRight.TabIndex = 13
            '
            'Panel2
            '
            Me.Panel2.Dock = System.Windows.Forms.DockStyle.Left
            Me.Panel2.Location = New System.Drawing.Point(0, 0)
            Me.Panel2.Name = "Panel2"
            Me.Panel2.Size = New System.Drawing.Size(12, 386)
            Me.Panel2.TabIndex = 10
            '
            'ttButtons
            '
            Me.ttButtons.AutomaticDelay = 100
            Me.ttButtons.AutoPopDelay = 10000
            Me.ttButtons.InitialDelay = 100
            Me.ttButtons.ReshowDelay = 20
            '
            'MenuEditorDialog
            '
            Me.AcceptButton = Me.btnOk
            Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
            Me.CancelButton = Me.btnOk
            Me.ClientSize = New System.Drawing.Size(712, 426)
            Me.Controls.Add(Me.Panel1)
            Me.Controls.Add(Me.pnlButtons)
            Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
            Me.MinimizeBox = False
            Me.Name = "MenuEditorDialog"
            Me.ShowInTaskbar = False
            Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
            Me.Text = "Configure Menu"
            Me.pnlButtons.ResumeLayout(False)
            Me.Panel3.ResumeLayout(False)
            Me.Panel1.ResumeLayout(False)
            Me.pnlMain.ResumeLayout(False)
            Me.pnlRightSide.ResumeLayout(False)
            Me.pnlHeader.ResumeLayout(False)
            Me.pnlButtonBarContainer.ResumeLayout(False)
            Me.pnlButtonBar.ResumeLayout(False)
            Me.pnlTop.ResumeLayout(False)
            Me.pnlTop.PerformLayout()
            Me.ResumeLayout(False)

        End Sub

    End Class

End Namespace
