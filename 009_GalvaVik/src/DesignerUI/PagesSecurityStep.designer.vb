Imports GalvaVik.DesignerUI.DataGrid

Namespace DesignerUI
Partial Class PagesSecurityStep
    Inherits TSWizards.BaseStep

    ' UserControl overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#Region "Windows Form Designer generated code"

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PagesSecurityStep))
        Me.pnlMainBody = New System.Windows.Forms.Panel
        Me.pnlSecurity = New System.Windows.Forms.Panel
        Me.gbxRoleControls = New System.Windows.Forms.GroupBox
        Me.lblSearchText = New System.Windows.Forms.Label
        Me.tbxPattern = New System.Windows.Forms.TextBox
        Me.tbxQty = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.btnOK = New System.Windows.Forms.Button
        Me.lblPermissions = New System.Windows.Forms.Label
        Me.pnlButtons = New System.Windows.Forms.Panel
        Me.btnSet = New System.Windows.Forms.Button
        Me.btnReset = New System.Windows.Forms.Button
        Me.pnlPages = New System.Windows.Forms.Panel
        Me.gbxPages = New System.Windows.Forms.GroupBox
        Me.cbxShowFolders = New System.Windows.Forms.CheckBox
        Me.chkSelectAll = New System.Windows.Forms.CheckBox
        Me.lblToThesePages = New System.Windows.Forms.Label
        Me.lblSelectPages = New System.Windows.Forms.Label
        Me.dgPages = New GalvaVik.DesignerUI.DataGrid.FormattableDataGrid
        Me.csInfoTipPagesSecurity = New GalvaVik.DesignerUI.InfoTip()
        Me.pnlStepDescription.SuspendLayout()
        Me.pnlMainBody.SuspendLayout()
        Me.pnlSecurity.SuspendLayout()
        Me.gbxRoleControls.SuspendLayout()
        Me.pnlButtons.SuspendLayout()
        Me.pnlPages.SuspendLayout()
        Me.gbxPages.SuspendLayout()
        CType(Me.dgPages, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlStepDescription
        '
        Me.pnlStepDescription.Size = New System.Drawing.Size(1, 1)
        '
        'lblStepDescription
        '
        Me.lblStepDescription.Location = New System.Drawing.Point(12, 0)
        Me.lblStepDescription.Size = New System.Drawing.Size(1, 1)
        Me.lblStepDescription.Text = ""
        '
        'pnlMainBody
        '
        Me.pnlMainBody.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.pnlMainBody.Controls.Add(Me.pnlSecurity)
        Me.pnlMainBody.Location = New System.Drawing.Point(0, 3)
        Me.pnlMainBody.Name = "pnlMainBody"
        Me.pnlMainBody.Size = New System.Drawing.Size(688, 466)
        Me.pnlMainBody.TabIndex = 0
        '
        'pnlSecurity
        '
        Me.pnlSecurity.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.pnlSecurity.Controls.Add(Me.gbxRoleControls)
        Me.pnlSecurity.Controls.Add(Me.lblPermissions)
        Me.pnlSecurity.Location = New System.Drawing.Point(0, 0)
        Me.pnlSecurity.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlSecurity.Name = "pnlSecurity"
        Me.pnlSecurity.Size = New System.Drawing.Size(248, 393)
        Me.pnlSecurity.TabIndex = 1
        '
        'gbxRoleControls
        '
        Me.gbxRoleControls.Controls.Add(Me.lblSearchText)
        Me.gbxRoleControls.Controls.Add(Me.csInfoTipPagesSecurity)
        Me.gbxRoleControls.Controls.Add(Me.tbxPattern)
        Me.gbxRoleControls.Controls.Add(Me.tbxQty)
        Me.gbxRoleControls.Controls.Add(Me.Label2)
        Me.gbxRoleControls.Controls.Add(Me.btnOK)
        Me.gbxRoleControls.Location = New System.Drawing.Point(8, 30)
        Me.gbxRoleControls.Name = "gbxRoleControls"
        Me.gbxRoleControls.Size = New System.Drawing.Size(239, 35)
        Me.gbxRoleControls.TabIndex = 2
        Me.gbxRoleControls.TabStop = False
        '
        'lblSearchText
        '
        Me.lblSearchText.Location = New System.Drawing.Point(2, 14)
        Me.lblSearchText.Margin = New System.Windows.Forms.Padding(0)
        Me.lblSearchText.Name = "lblSearchText"
        Me.lblSearchText.Size = New System.Drawing.Size(48, 16)
        Me.lblSearchText.TabIndex = 0
        Me.lblSearchText.Text = "Search:"
        '
        'csInfoTipPagesSecurity
        '
        Me.csInfoTipPagesSecurity.Location = New System.Drawing.Point(221, 10)
        Me.csInfoTipPagesSecurity.Name = "csInfoTipPagesSecurity"
        Me.csInfoTipPagesSecurity.Size = New System.Drawing.Size(16, 16)
        Me.csInfoTipPagesSecurity.TabIndex = 39
        Me.csInfoTipPagesSecurity.TabStop = False
        '
        'tbxPattern
        '
        Me.tbxPattern.Location = New System.Drawing.Point(50, 10)
        Me.tbxPattern.Margin = New System.Windows.Forms.Padding(0)
        Me.tbxPattern.Name = "tbxPattern"
        Me.tbxPattern.Size = New System.Drawing.Size(60, 22)
        Me.tbxPattern.TabIndex = 3
        '
        'tbxQty
        '
        Me.tbxQty.Location = New System.Drawing.Point(144, 10)
        Me.tbxQty.Name = "tbxQty"
        Me.tbxQty.Size = New System.Drawing.Size(38, 22)
        Me.tbxQty.TabIndex = 4
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(116, 14)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(31, 16)
        Me.Label2.TabIndex = 40
        Me.Label2.Text = "Max:"
        '
        'btnOK
        '
        Me.btnOK.AutoSize = True
        Me.btnOK.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.btnOK.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.btnOK.FlatAppearance.BorderSize = 0
        Me.btnOK.Image = CType(resources.GetObject("btnOK.Image"), System.Drawing.Image)
        Me.btnOK.Location = New System.Drawing.Point(192, 8)
        Me.btnOK.Margin = New System.Windows.Forms.Padding(0)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Padding = New System.Windows.Forms.Padding(0, 0, 3, 3)
        Me.btnOK.Size = New System.Drawing.Size(25, 25)
        Me.btnOK.TabIndex = 5
        Me.btnOK.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'lblPermissions
        '
        Me.lblPermissions.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPermissions.Location = New System.Drawing.Point(6, 0)
        Me.lblPermissions.Margin = New System.Windows.Forms.Padding(0)
        Me.lblPermissions.Name = "lblPermissions"
        Me.lblPermissions.AutoSize = True
        Me.lblPermissions.TabIndex = 41
        Me.lblPermissions.Text = "Grant these roles ..."
        Me.lblPermissions.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pnlButtons
        '
        Me.pnlButtons.Controls.Add(Me.btnSet)
        Me.pnlButtons.Controls.Add(Me.btnReset)
        Me.pnlButtons.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlButtons.Location = New System.Drawing.Point(0, 361)
        Me.pnlButtons.Name = "pnlButtons"
        Me.pnlButtons.Size = New System.Drawing.Size(427, 32)
        Me.pnlButtons.TabIndex = 11
        '
        'btnSet
        '
        Me.btnSet.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnSet.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnSet.Location = New System.Drawing.Point(0, 6)
        Me.btnSet.Name = "btnSet"
        Me.btnSet.Size = New System.Drawing.Size(67, 23)
        Me.btnSet.TabIndex = 12
        Me.btnSet.Text = "&Set"
        '
        'btnReset
        '
        Me.btnReset.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnReset.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnReset.Location = New System.Drawing.Point(70, 6)
        Me.btnReset.Name = "btnReset"
        Me.btnReset.Size = New System.Drawing.Size(67, 23)
        Me.btnReset.TabIndex = 13
        Me.btnReset.Text = "&Reset"
        '
        'pnlPages
        '
        Me.pnlPages.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlPages.Controls.Add(Me.gbxPages)
        Me.pnlPages.Controls.Add(Me.pnlButtons)
        Me.pnlPages.Controls.Add(Me.lblToThesePages)
        Me.pnlPages.Controls.Add(Me.dgPages)
        Me.pnlPages.Controls.Add(Me.lblSelectPages)
        Me.pnlPages.Location = New System.Drawing.Point(258, 0)
        Me.pnlPages.Name = "pnlPages"
        Me.pnlPages.Size = New System.Drawing.Size(427, 393)
        Me.pnlPages.TabIndex = 7
        '
        'gbxPages
        '
        Me.gbxPages.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbxPages.Controls.Add(Me.cbxShowFolders)
        Me.gbxPages.Controls.Add(Me.chkSelectAll)
        Me.gbxPages.Location = New System.Drawing.Point(0, 33)
        Me.gbxPages.Name = "gbxPages"
        Me.gbxPages.Size = New System.Drawing.Size(424, 35)
        Me.gbxPages.TabIndex = 8
        Me.gbxPages.TabStop = False
        '
        'cbxShowFolders
        '
        Me.cbxShowFolders.AutoSize = True
        Me.cbxShowFolders.Location = New System.Drawing.Point(140, 12)
        Me.cbxShowFolders.Name = "cbxShowFolders"
        Me.cbxShowFolders.Size = New System.Drawing.Size(104, 20)
        Me.cbxShowFolders.TabIndex = 10
        Me.cbxShowFolders.Text = "Show fol&ders"
        '
        'chkSelectAll
        '
        Me.chkSelectAll.AutoSize = True
        Me.chkSelectAll.Location = New System.Drawing.Point(4, 12)
        Me.chkSelectAll.Name = "chkSelectAll"
        Me.chkSelectAll.Size = New System.Drawing.Size(130, 20)
        Me.chkSelectAll.TabIndex = 9
        Me.chkSelectAll.Text = "  Select all &pages"
        '
        'lblToThesePages
        '
        Me.lblToThesePages.AutoSize = True
        Me.lblToThesePages.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblToThesePages.Location = New System.Drawing.Point(0, 2)
        Me.lblToThesePages.Margin = New System.Windows.Forms.Padding(0)
        Me.lblToThesePages.Name = "lblToThesePages"
        Me.lblToThesePages.TabIndex = 45
        Me.lblToThesePages.Text = "... to these pages"
        Me.lblToThesePages.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblSelectPages
        '
        Me.lblSelectPages.Location = New System.Drawing.Point(0, 30)
        Me.lblSelectPages.Name = "lblSelectPages"
        Me.lblSelectPages.Size = New System.Drawing.Size(436, 16)
        Me.lblSelectPages.TabIndex = 31
        '
        'dgPages
        '
        Me.dgPages.AllowSorting = False
        Me.dgPages.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgPages.BackgroundColor = System.Drawing.SystemColors.Control
        Me.dgPages.CaptionVisible = False
        Me.dgPages.DataMember = ""
        Me.dgPages.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgPages.Location = New System.Drawing.Point(0, 65)
        Me.dgPages.Name = "dgPages"
        Me.dgPages.ParentRowsVisible = False
        Me.dgPages.Size = New System.Drawing.Size(424, 295)
        Me.dgPages.TabIndex = 15
        '
        'PagesSecurityStep
        '
        Me.Controls.Add(Me.pnlPages)
        Me.Controls.Add(Me.pnlMainBody)
        Me.Name = "PagesSecurityStep"
        Me.Size = New System.Drawing.Size(688, 393)
        Me.StepDescription = ""
        Me.Controls.SetChildIndex(Me.pnlMainBody, 0)
        Me.Controls.SetChildIndex(Me.pnlPages, 0)
        Me.Controls.SetChildIndex(Me.pnlStepDescription, 0)
        Me.pnlStepDescription.ResumeLayout(False)
        Me.pnlMainBody.ResumeLayout(False)
        Me.pnlSecurity.ResumeLayout(False)
        Me.gbxRoleControls.ResumeLayout(False)
        Me.gbxRoleControls.PerformLayout()
        Me.pnlButtons.ResumeLayout(False)
        Me.pnlPages.ResumeLayout(False)
        Me.gbxPages.ResumeLayout(False)
        Me.gbxPages.PerformLayout()
        CType(Me.dgPages, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
#End Region

    Friend WithEvents tbxQty As System.Windows.Forms.TextBox
    Friend WithEvents lblToThesePages As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lblSearchText As System.Windows.Forms.Label
    Friend WithEvents tbxPattern As System.Windows.Forms.TextBox
    Friend WithEvents csInfoTipPagesSecurity As GalvaVik.DesignerUI.InfoTip
    Friend WithEvents gbxRoleControls As System.Windows.Forms.GroupBox
    Friend WithEvents gbxPages As System.Windows.Forms.GroupBox
    Friend WithEvents SecuritySettings1 As AbstractSecuritySettings
    Friend WithEvents pnlMainBody As System.Windows.Forms.Panel
    Friend WithEvents pnlPages As System.Windows.Forms.Panel
    Friend WithEvents pnlSecurity As System.Windows.Forms.Panel
    Friend WithEvents chkSelectAll As System.Windows.Forms.CheckBox
    Friend WithEvents dgPages As GalvaVik.DesignerUI.DataGrid.FormattableDataGrid
    Friend WithEvents lblSelectPages As System.Windows.Forms.Label
    Friend WithEvents lblPermissions As System.Windows.Forms.Label
    Friend WithEvents cbxShowFolders As System.Windows.Forms.CheckBox
    Friend WithEvents btnReset As System.Windows.Forms.Button
    Friend WithEvents btnSet As System.Windows.Forms.Button
    Friend WithEvents pnlButtons As System.Windows.Forms.Panel
    Friend WithEvents btnOK As System.Windows.Forms.Button

End Class
End Namespace
