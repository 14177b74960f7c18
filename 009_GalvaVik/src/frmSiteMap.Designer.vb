<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSiteMap
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim ShowCategories As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("ShowCategories")
        Dim EditCategories As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("EditCategories")
        Dim Categories As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Categories", New System.Windows.Forms.TreeNode() {ShowCategories, EditCategories})
        Dim OrdersReport As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("OrdersReport")
        Dim SelectOrders As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("SelectOrders")
        Dim Orders As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Orders", New System.Windows.Forms.TreeNode() {OrdersReport, SelectOrders})
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.NewToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.InsertAboveToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.InsertBelowToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.CopyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.CutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.PasteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.DeleteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.MoveUpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.MoveDownToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer
        Me.rbVerical = New System.Windows.Forms.RadioButton
        Me.rbHorizontal = New System.Windows.Forms.RadioButton
        Me.txtOrientation = New System.Windows.Forms.Label
        Me.SiteMap = New System.Windows.Forms.TreeView
        Me.btnSave = New System.Windows.Forms.Button
        Me.PropertyGrid = New System.Windows.Forms.PropertyGrid
        Me.btnCancel = New System.Windows.Forms.Button
        Me.ContextMenuStrip1.SuspendLayout()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NewToolStripMenuItem, Me.CopyToolStripMenuItem, Me.CutToolStripMenuItem, Me.PasteToolStripMenuItem, Me.DeleteToolStripMenuItem, Me.MoveUpToolStripMenuItem, Me.MoveDownToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(139, 158)
        '
        'NewToolStripMenuItem
        '
        Me.NewToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.InsertAboveToolStripMenuItem, Me.InsertBelowToolStripMenuItem})
        Me.NewToolStripMenuItem.Name = "NewToolStripMenuItem"
        Me.NewToolStripMenuItem.Size = New System.Drawing.Size(138, 22)
        Me.NewToolStripMenuItem.Text = "New"
        '
        'InsertAboveToolStripMenuItem
        '
        Me.InsertAboveToolStripMenuItem.Name = "InsertAboveToolStripMenuItem"
        Me.InsertAboveToolStripMenuItem.Size = New System.Drawing.Size(145, 22)
        Me.InsertAboveToolStripMenuItem.Text = "InsertAbove"
        '
        'InsertBelowToolStripMenuItem
        '
        Me.InsertBelowToolStripMenuItem.Name = "InsertBelowToolStripMenuItem"
        Me.InsertBelowToolStripMenuItem.Size = New System.Drawing.Size(145, 22)
        Me.InsertBelowToolStripMenuItem.Text = "InsertBelow"
        '
        'CopyToolStripMenuItem
        '
        Me.CopyToolStripMenuItem.Name = "CopyToolStripMenuItem"
        Me.CopyToolStripMenuItem.Size = New System.Drawing.Size(138, 22)
        Me.CopyToolStripMenuItem.Text = "Copy"
        '
        'CutToolStripMenuItem
        '
        Me.CutToolStripMenuItem.Name = "CutToolStripMenuItem"
        Me.CutToolStripMenuItem.Size = New System.Drawing.Size(138, 22)
        Me.CutToolStripMenuItem.Text = "Cut"
        '
        'PasteToolStripMenuItem
        '
        Me.PasteToolStripMenuItem.Name = "PasteToolStripMenuItem"
        Me.PasteToolStripMenuItem.Size = New System.Drawing.Size(138, 22)
        Me.PasteToolStripMenuItem.Text = "Paste"
        '
        'DeleteToolStripMenuItem
        '
        Me.DeleteToolStripMenuItem.Name = "DeleteToolStripMenuItem"
        Me.DeleteToolStripMenuItem.Size = New System.Drawing.Size(138, 22)
        Me.DeleteToolStripMenuItem.Text = "Delete"
        '
        'MoveUpToolStripMenuItem
        '
        Me.MoveUpToolStripMenuItem.Name = "MoveUpToolStripMenuItem"
        Me.MoveUpToolStripMenuItem.Size = New System.Drawing.Size(138, 22)
        Me.MoveUpToolStripMenuItem.Text = "MoveUp"
        '
        'MoveDownToolStripMenuItem
        '
        Me.MoveDownToolStripMenuItem.Name = "MoveDownToolStripMenuItem"
        Me.MoveDownToolStripMenuItem.Size = New System.Drawing.Size(138, 22)
        Me.MoveDownToolStripMenuItem.Text = "MoveDown"
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.rbVerical)
        Me.SplitContainer1.Panel1.Controls.Add(Me.rbHorizontal)
        Me.SplitContainer1.Panel1.Controls.Add(Me.txtOrientation)
        Me.SplitContainer1.Panel1.Controls.Add(Me.SiteMap)
        Me.SplitContainer1.Panel1.Controls.Add(Me.btnSave)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.PropertyGrid)
        Me.SplitContainer1.Panel2.Controls.Add(Me.btnCancel)
        Me.SplitContainer1.Size = New System.Drawing.Size(830, 547)
        Me.SplitContainer1.SplitterDistance = 369
        Me.SplitContainer1.TabIndex = 0
        '
        'rbVerical
        '
        Me.rbVerical.AutoSize = True
        Me.rbVerical.Location = New System.Drawing.Point(239, 445)
        Me.rbVerical.Name = "rbVerical"
        Me.rbVerical.Size = New System.Drawing.Size(57, 17)
        Me.rbVerical.TabIndex = 9
        Me.rbVerical.TabStop = True
        Me.rbVerical.Text = "Verical"
        Me.rbVerical.UseVisualStyleBackColor = True
        '
        'rbHorizontal
        '
        Me.rbHorizontal.AutoSize = True
        Me.rbHorizontal.Location = New System.Drawing.Point(149, 447)
        Me.rbHorizontal.Name = "rbHorizontal"
        Me.rbHorizontal.Size = New System.Drawing.Size(72, 17)
        Me.rbHorizontal.TabIndex = 8
        Me.rbHorizontal.TabStop = True
        Me.rbHorizontal.Text = "Horizontal"
        Me.rbHorizontal.UseVisualStyleBackColor = True
        '
        'txtOrientation
        '
        Me.txtOrientation.AutoSize = True
        Me.txtOrientation.Location = New System.Drawing.Point(38, 449)
        Me.txtOrientation.Name = "txtOrientation"
        Me.txtOrientation.Size = New System.Drawing.Size(58, 13)
        Me.txtOrientation.TabIndex = 7
        Me.txtOrientation.Text = "Orientation"
        '
        'SiteMap
        '
        Me.SiteMap.Location = New System.Drawing.Point(9, 3)
        Me.SiteMap.Name = "SiteMap"
        ShowCategories.ContextMenuStrip = Me.ContextMenuStrip1
        ShowCategories.Name = "ShowCategories"
        ShowCategories.Text = "ShowCategories"
        EditCategories.ContextMenuStrip = Me.ContextMenuStrip1
        EditCategories.Name = "EditCategories"
        EditCategories.Text = "EditCategories"
        Categories.ContextMenuStrip = Me.ContextMenuStrip1
        Categories.Name = "Categories"
        Categories.Text = "Categories"
        OrdersReport.ContextMenuStrip = Me.ContextMenuStrip1
        OrdersReport.Name = "OrdersReport"
        OrdersReport.Text = "OrdersReport"
        SelectOrders.ContextMenuStrip = Me.ContextMenuStrip1
        SelectOrders.Name = "SelectOrders"
        SelectOrders.Text = "SelectOrders"
        Orders.Name = "Orders"
        Orders.Text = "Orders"
        Me.SiteMap.Nodes.AddRange(New System.Windows.Forms.TreeNode() {Categories, Orders})
        Me.SiteMap.Size = New System.Drawing.Size(361, 423)
        Me.SiteMap.TabIndex = 6
        '
        'btnSave
        '
        Me.btnSave.Location = New System.Drawing.Point(250, 500)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(75, 23)
        Me.btnSave.TabIndex = 1
        Me.btnSave.Text = "OK"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'PropertyGrid
        '
        Me.PropertyGrid.Location = New System.Drawing.Point(3, 3)
        Me.PropertyGrid.Name = "PropertyGrid"
        Me.PropertyGrid.Size = New System.Drawing.Size(200, 200)
        Me.PropertyGrid.TabIndex = 3
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(38, 500)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 2
        Me.btnCancel.Text = "Cancel" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'frmSiteMap
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(830, 547)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Name = "frmSiteMap"
        Me.Text = "Configure Menu"
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel1.PerformLayout()
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents SiteMap As System.Windows.Forms.TreeView
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents PropertyGrid As System.Windows.Forms.PropertyGrid
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents CopyToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PasteToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NewToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeleteToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents InsertAboveToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents InsertBelowToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MoveUpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MoveDownToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CutToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents txtOrientation As System.Windows.Forms.Label
    Friend WithEvents rbVerical As System.Windows.Forms.RadioButton
    Friend WithEvents rbHorizontal As System.Windows.Forms.RadioButton
End Class
