Namespace DesignerUI.IXVIVAN
Partial Class GenericSelectStep
    Inherits IXVIVANBaseSelectStep

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.errProvider = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.dgvResult = New GalvaVik.CSharpUtilities.CustomControls.DataGridViewWithSelectionColumn()
        Me.DataGridViewCheckBoxColumn1 = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.PageFolder = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.PageName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ssStatus = New System.Windows.Forms.StatusStrip()
        Me.lbStatus = New System.Windows.Forms.ToolStripStatusLabel()
        Me.lbSelect = New System.Windows.Forms.Label()
        Me.pnlFilter = New System.Windows.Forms.Panel()
        Me.FolderFilter = New GalvaVik.DesignerUI.IXVIVAN.TextboxFilterControl()
        Me.PageNameFilter = New GalvaVik.DesignerUI.IXVIVAN.TextboxFilterControl()
        Me.btnSearch = New System.Windows.Forms.Button()
        Me.btnReset = New System.Windows.Forms.Button()
        Me.pnlResult = New System.Windows.Forms.Panel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.pnlStepDescription.SuspendLayout()
        CType(Me.errProvider, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgvResult, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ssStatus.SuspendLayout()
        Me.pnlFilter.SuspendLayout()
        Me.pnlResult.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlStepDescription
        '
        Me.pnlStepDescription.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlStepDescription.Size = New System.Drawing.Size(600, 34)
        '
        'lblStepDescription
        '
        Me.lblStepDescription.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblStepDescription.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.0!)
        Me.lblStepDescription.Location = New System.Drawing.Point(0, 3)
        Me.lblStepDescription.Size = New System.Drawing.Size(582, 26)
        Me.lblStepDescription.Text = " Search"
        '
        'errProvider
        '
        Me.errProvider.ContainerControl = Me
        '
        'dgvResult
        '
        Me.dgvResult.AllowUserToAddRows = False
        Me.dgvResult.AllowUserToDeleteRows = False
        Me.dgvResult.AllowUserToResizeRows = False
        Me.dgvResult.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvResult.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewCheckBoxColumn1, Me.PageFolder, Me.PageName})
        Me.dgvResult.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvResult.Location = New System.Drawing.Point(10, 0)
        Me.dgvResult.Name = "dgvResult"
        Me.dgvResult.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.dgvResult.Size = New System.Drawing.Size(765, 222)
        Me.dgvResult.TabIndex = 1
        '
        'DataGridViewCheckBoxColumn1
        '
        Me.DataGridViewCheckBoxColumn1.DataPropertyName = "IsChecked"
        Me.DataGridViewCheckBoxColumn1.Frozen = True
        Me.DataGridViewCheckBoxColumn1.HeaderText = ""
        Me.DataGridViewCheckBoxColumn1.Name = "DataGridViewCheckBoxColumn1"
        Me.DataGridViewCheckBoxColumn1.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridViewCheckBoxColumn1.Width = 50
        '
        'PageFolder
        '
        Me.PageFolder.HeaderText = "Page Folder"
        Me.PageFolder.Name = "PageFolder"
        Me.PageFolder.ReadOnly = True
        Me.PageFolder.Width = 90
        '
        'PageName
        '
        Me.PageName.HeaderText = "Page Name"
        Me.PageName.Name = "PageName"
        Me.PageName.ReadOnly = True
        Me.PageName.Width = 200
        '
        'ssStatus
        '
        Me.ssStatus.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lbStatus})
        Me.ssStatus.Location = New System.Drawing.Point(0, 355)
        Me.ssStatus.Name = "ssStatus"
        Me.ssStatus.Size = New System.Drawing.Size(785, 22)
        Me.ssStatus.SizingGrip = False
        Me.ssStatus.TabIndex = 17
        Me.ssStatus.Text = "StatusStrip1"
        '
        'lbStatus
        '
        Me.lbStatus.Name = "lbStatus"
        Me.lbStatus.Padding = New System.Windows.Forms.Padding(10, 0, 0, 0)
        Me.lbStatus.Size = New System.Drawing.Size(10, 17)
        '
        'lbSelect
        '
        Me.lbSelect.AutoSize = True
        Me.lbSelect.Dock = System.Windows.Forms.DockStyle.Top
        Me.lbSelect.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbSelect.Location = New System.Drawing.Point(0, 0)
        Me.lbSelect.Name = "lbSelect"
        Me.lbSelect.Size = New System.Drawing.Size(72, 25)
        Me.lbSelect.TabIndex = 14
        Me.lbSelect.Text = " Select"
        '
        'pnlFilter
        '
        Me.pnlFilter.Controls.Add(Me.FolderFilter)
        Me.pnlFilter.Controls.Add(Me.PageNameFilter)
        Me.pnlFilter.Controls.Add(Me.btnSearch)
        Me.pnlFilter.Controls.Add(Me.btnReset)
        Me.pnlFilter.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlFilter.Location = New System.Drawing.Point(0, 0)
        Me.pnlFilter.Name = "pnlFilter"
        Me.pnlFilter.Size = New System.Drawing.Size(785, 108)
        Me.pnlFilter.TabIndex = 19
        '
        'FolderFilter
        '
        Me.FolderFilter.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FolderFilter.FilterLabel = "&Folder name:"
        Me.FolderFilter.Location = New System.Drawing.Point(24, 35)
        Me.FolderFilter.MaximumSize = New System.Drawing.Size(10526, 22)
        Me.FolderFilter.MinimumSize = New System.Drawing.Size(226, 22)
        Me.FolderFilter.Name = "FolderFilter"
        Me.FolderFilter.Size = New System.Drawing.Size(569, 22)
        Me.FolderFilter.TabIndex = 1
        '
        'PageNameFilter
        '
        Me.PageNameFilter.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PageNameFilter.FilterLabel = "&Page name:"
        Me.PageNameFilter.Location = New System.Drawing.Point(24, 60)
        Me.PageNameFilter.MaximumSize = New System.Drawing.Size(10526, 22)
        Me.PageNameFilter.MinimumSize = New System.Drawing.Size(226, 22)
        Me.PageNameFilter.Name = "PageNameFilter"
        Me.PageNameFilter.Size = New System.Drawing.Size(569, 22)
        Me.PageNameFilter.TabIndex = 2
        '
        'btnSearch
        '
        Me.btnSearch.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSearch.Location = New System.Drawing.Point(599, 35)
        Me.btnSearch.Name = "btnSearch"
        Me.btnSearch.Size = New System.Drawing.Size(75, 23)
        Me.btnSearch.TabIndex = 11
        Me.btnSearch.Text = "&Search"
        Me.btnSearch.UseVisualStyleBackColor = True
        '
        'btnReset
        '
        Me.btnReset.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnReset.Location = New System.Drawing.Point(599, 60)
        Me.btnReset.Name = "btnReset"
        Me.btnReset.Size = New System.Drawing.Size(75, 23)
        Me.btnReset.TabIndex = 12
        Me.btnReset.Text = "&Reset"
        Me.btnReset.UseVisualStyleBackColor = True
        '
        'pnlResult
        '
        Me.pnlResult.Controls.Add(Me.Panel1)
        Me.pnlResult.Controls.Add(Me.lbSelect)
        Me.pnlResult.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlResult.Location = New System.Drawing.Point(0, 108)
        Me.pnlResult.Name = "pnlResult"
        Me.pnlResult.Size = New System.Drawing.Size(785, 247)
        Me.pnlResult.TabIndex = 13
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.dgvResult)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 25)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Padding = New System.Windows.Forms.Padding(10, 0, 10, 0)
        Me.Panel1.Size = New System.Drawing.Size(785, 222)
        Me.Panel1.TabIndex = 15
        '
        'GenericSelectStep
        '
        Me.Controls.Add(Me.pnlResult)
        Me.Controls.Add(Me.ssStatus)
        Me.Controls.Add(Me.pnlFilter)
        Me.MinimumSize = New System.Drawing.Size(413, 211)
        Me.Name = "GenericSelectStep"
        Me.Size = New System.Drawing.Size(785, 377)
        Me.StepDescription = " Search"
        Me.StepTitle = "Select"
        Me.Controls.SetChildIndex(Me.pnlFilter, 0)
        Me.Controls.SetChildIndex(Me.ssStatus, 0)
        Me.Controls.SetChildIndex(Me.pnlResult, 0)
        Me.Controls.SetChildIndex(Me.pnlStepDescription, 0)
        Me.pnlStepDescription.ResumeLayout(False)
        CType(Me.errProvider, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgvResult, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ssStatus.ResumeLayout(False)
        Me.ssStatus.PerformLayout()
        Me.pnlFilter.ResumeLayout(False)
        Me.pnlResult.ResumeLayout(False)
        Me.pnlResult.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected WithEvents dgvResult As CSharpUtilities.CustomControls.DataGridViewWithSelectionColumn
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ssStatus As System.Windows.Forms.StatusStrip
    Friend WithEvents lbStatus As System.Windows.Forms.ToolStripStatusLabel
    Protected WithEvents lbSelect As System.Windows.Forms.Label
    Friend WithEvents PageNameFilter As TextboxFilterControl
    Friend WithEvents btnReset As System.Windows.Forms.Button
    Friend WithEvents FolderFilter As TextboxFilterControl
    Friend WithEvents btnSearch As System.Windows.Forms.Button
    Protected WithEvents pnlFilter As System.Windows.Forms.Panel
    Protected WithEvents pnlResult As System.Windows.Forms.Panel
    Friend WithEvents DataGridViewCheckBoxColumn1 As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents PageFolder As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents PageName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents errProvider As System.Windows.Forms.ErrorProvider
End Class
End Namespace
