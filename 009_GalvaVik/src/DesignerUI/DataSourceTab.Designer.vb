Namespace DesignerUI
  <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
  Partial Class DataSourceTab
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
      Try
        If disposing AndAlso components IsNot Nothing Then
          components.Dispose()
        End If
        If disposing Then
          Dim control As Control
          For Each control In _childToDispose
            Try
              control.Dispose()
            Catch e As Exception

            End Try
          Next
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
      Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DataSourceTab))
      Me.treeViewForAlp = New System.Windows.Forms.TreeView
      Me.pnlContent = New System.Windows.Forms.Panel
      Me.SplitContainer1 = New System.Windows.Forms.SplitContainer
      Me.treeViewForCat = New System.Windows.Forms.TreeView
      Me.ToolStrip1 = New System.Windows.Forms.ToolStrip
      Me.btnAlp = New System.Windows.Forms.ToolStripButton
      Me.btnCat = New System.Windows.Forms.ToolStripButton
      Me.proformaPnl = New System.Windows.Forms.Panel
      Me.proformaLbl = New System.Windows.Forms.LinkLabel
      Me.noDataSourcePnl = New System.Windows.Forms.Panel
      Me.noDataSourceLbl = New System.Windows.Forms.Label
      Me.SplitContainer1.Panel1.SuspendLayout()
      Me.SplitContainer1.Panel2.SuspendLayout()
      Me.SplitContainer1.SuspendLayout()
      Me.ToolStrip1.SuspendLayout()
      Me.proformaPnl.SuspendLayout()
      Me.noDataSourcePnl.SuspendLayout()
      Me.SuspendLayout()
      '
      'treeViewForAlp
      '
      Me.treeViewForAlp.BorderStyle = System.Windows.Forms.BorderStyle.None
      Me.treeViewForAlp.Dock = System.Windows.Forms.DockStyle.Fill
      Me.treeViewForAlp.Location = New System.Drawing.Point(0, 25)
      Me.treeViewForAlp.Name = "treeViewForAlp"
      Me.treeViewForAlp.ShowPlusMinus = False
      Me.treeViewForAlp.ShowRootLines = False
      Me.treeViewForAlp.Size = New System.Drawing.Size(250, 167)
      Me.treeViewForAlp.TabIndex = 1
      '
      'pnlContent
      '
      Me.pnlContent.BackColor = System.Drawing.Color.White
      Me.pnlContent.Dock = System.Windows.Forms.DockStyle.Fill
      Me.pnlContent.Location = New System.Drawing.Point(0, 0)
      Me.pnlContent.Name = "pnlContent"
      Me.pnlContent.Size = New System.Drawing.Size(630, 192)
      Me.pnlContent.TabIndex = 2
      '
      'SplitContainer1
      '
      Me.SplitContainer1.BackColor = System.Drawing.Color.Silver
      Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
      Me.SplitContainer1.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
      Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
      Me.SplitContainer1.Name = "SplitContainer1"
      '
      'SplitContainer1.Panel1
      '
      Me.SplitContainer1.Panel1.Controls.Add(Me.treeViewForAlp)
      Me.SplitContainer1.Panel1.Controls.Add(Me.treeViewForCat)
      Me.SplitContainer1.Panel1.Controls.Add(Me.ToolStrip1)
      '
      'SplitContainer1.Panel2
      '
      Me.SplitContainer1.Panel2.Controls.Add(Me.pnlContent)
      Me.SplitContainer1.Size = New System.Drawing.Size(882, 192)
      Me.SplitContainer1.SplitterDistance = 250
      Me.SplitContainer1.SplitterWidth = 2
      Me.SplitContainer1.TabIndex = 3
      '
      'treeViewForCat
      '
      Me.treeViewForCat.BorderStyle = System.Windows.Forms.BorderStyle.None
      Me.treeViewForCat.Dock = System.Windows.Forms.DockStyle.Fill
      Me.treeViewForCat.Location = New System.Drawing.Point(0, 25)
      Me.treeViewForCat.Name = "treeViewForCat"
      Me.treeViewForCat.Size = New System.Drawing.Size(250, 167)
      Me.treeViewForCat.TabIndex = 3
      '
      'ToolStrip1
      '
      Me.ToolStrip1.Font = New System.Drawing.Font("Segoe UI", 9.0!)
      Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnAlp, Me.btnCat})
      Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
      Me.ToolStrip1.Name = "ToolStrip1"
      Me.ToolStrip1.Size = New System.Drawing.Size(250, 25)
      Me.ToolStrip1.TabIndex = 2
      Me.ToolStrip1.Text = "ToolStrip1"
      '
      'btnAlp
      '
      Me.btnAlp.Checked = True
      Me.btnAlp.CheckState = System.Windows.Forms.CheckState.Checked
      Me.btnAlp.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
      Me.btnAlp.Image = CType(resources.GetObject("btnAlp.Image"), System.Drawing.Image)
      Me.btnAlp.ImageTransparentColor = System.Drawing.Color.Magenta
      Me.btnAlp.Name = "btnAlp"
      Me.btnAlp.Size = New System.Drawing.Size(23, 22)
      Me.btnAlp.Text = "Alphabetical"
      '
      'btnCat
      '
      Me.btnCat.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
      Me.btnCat.Image = CType(resources.GetObject("btnCat.Image"), System.Drawing.Image)
      Me.btnCat.ImageTransparentColor = System.Drawing.Color.Magenta
      Me.btnCat.Name = "btnCat"
      Me.btnCat.Size = New System.Drawing.Size(23, 22)
      Me.btnCat.Text = "Categorized"
      '
      'proformaPnl
      '
      Me.proformaPnl.Controls.Add(Me.proformaLbl)
      Me.proformaPnl.Dock = System.Windows.Forms.DockStyle.Fill
      Me.proformaPnl.Location = New System.Drawing.Point(0, 0)
      Me.proformaPnl.Name = "proformaPnl"
      Me.proformaPnl.Size = New System.Drawing.Size(882, 192)
      Me.proformaPnl.TabIndex = 5
      '
      'proformaLbl
      '
      Me.proformaLbl.Dock = System.Windows.Forms.DockStyle.Fill
      Me.proformaLbl.Location = New System.Drawing.Point(0, 0)
      Me.proformaLbl.Name = "proformaLbl"
      Me.proformaLbl.Size = New System.Drawing.Size(882, 192)
      Me.proformaLbl.TabIndex = 4
      Me.proformaLbl.TabStop = True
      Me.proformaLbl.Text = "LinkLabel1"
      '
      'noDataSourcePnl
      '
      Me.noDataSourcePnl.Controls.Add(Me.noDataSourceLbl)
      Me.noDataSourcePnl.Dock = System.Windows.Forms.DockStyle.Fill
      Me.noDataSourcePnl.Location = New System.Drawing.Point(0, 0)
      Me.noDataSourcePnl.Name = "noDataSourcePnl"
      Me.noDataSourcePnl.Size = New System.Drawing.Size(882, 192)
      Me.noDataSourcePnl.TabIndex = 6
      '
      'noDataSourceLbl
      '
      Me.noDataSourceLbl.AutoSize = True
      Me.noDataSourceLbl.Dock = System.Windows.Forms.DockStyle.Fill
      Me.noDataSourceLbl.Location = New System.Drawing.Point(0, 0)
      Me.noDataSourceLbl.Name = "noDataSourceLbl"
      Me.noDataSourceLbl.Size = New System.Drawing.Size(212, 13)
      Me.noDataSourceLbl.TabIndex = 0
      Me.noDataSourceLbl.Text = "No data sources are available on this page."
      '
      'DataSourceTab
      '
      Me.BackColor = System.Drawing.Color.White
      Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
      Me.Controls.Add(Me.SplitContainer1)
      Me.Controls.Add(Me.proformaPnl)
      Me.Controls.Add(Me.noDataSourcePnl)
      Me.Name = "DataSourceTab"
      Me.Size = New System.Drawing.Size(882, 192)
      Me.SplitContainer1.Panel1.ResumeLayout(False)
      Me.SplitContainer1.Panel1.PerformLayout()
      Me.SplitContainer1.Panel2.ResumeLayout(False)
      Me.SplitContainer1.ResumeLayout(False)
      Me.ToolStrip1.ResumeLayout(False)
      Me.ToolStrip1.PerformLayout()
      Me.proformaPnl.ResumeLayout(False)
      Me.noDataSourcePnl.ResumeLayout(False)
      Me.noDataSourcePnl.PerformLayout()
      Me.ResumeLayout(False)

    End Sub
    Friend WithEvents treeViewForAlp As System.Windows.Forms.TreeView
    Friend WithEvents pnlContent As System.Windows.Forms.Panel
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents btnAlp As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnCat As System.Windows.Forms.ToolStripButton
    Friend WithEvents treeViewForCat As System.Windows.Forms.TreeView
    Friend WithEvents proformaPnl As System.Windows.Forms.Panel
    Friend WithEvents proformaLbl As System.Windows.Forms.LinkLabel
    Friend WithEvents noDataSourcePnl As System.Windows.Forms.Panel
    Friend WithEvents noDataSourceLbl As System.Windows.Forms.Label

  End Class
End Namespace
