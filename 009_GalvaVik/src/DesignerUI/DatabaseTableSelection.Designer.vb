Namespace DesignerUI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DatabaseTableSelection
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents treeServers As System.Windows.Forms.TreeView
    Friend WithEvents tvSelectedTables As GalvaVik.CSharpUtilities.CustomControls.MultiSelectTreeView
    Friend WithEvents tvAvailableTables As GalvaVik.CSharpUtilities.CustomControls.MultiSelectTreeView
    Friend WithEvents cbxShowSystemDbs As System.Windows.Forms.CheckBox
    Friend WithEvents lblSelectedTables As System.Windows.Forms.Label
    Friend WithEvents btnRemove As System.Windows.Forms.Button
    Friend WithEvents btnAdd As System.Windows.Forms.Button
    Friend WithEvents lblAvilableTables As System.Windows.Forms.Label
    Friend WithEvents lblDatabases As System.Windows.Forms.Label

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DatabaseTableSelection))
        Me.treeServers = New System.Windows.Forms.TreeView
        Me.tvSelectedTables = New GalvaVik.CSharpUtilities.CustomControls.MultiSelectTreeView
        Me.tvAvailableTables = New GalvaVik.CSharpUtilities.CustomControls.MultiSelectTreeView
        Me.cbxShowSystemDbs = New System.Windows.Forms.CheckBox
        Me.lblSelectedTables = New System.Windows.Forms.Label
        Me.btnRemove = New System.Windows.Forms.Button
        Me.btnAdd = New System.Windows.Forms.Button
        Me.lblAvilableTables = New System.Windows.Forms.Label
        Me.lblDatabases = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'treeServers
        '
        Me.treeServers.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.treeServers.HideSelection = False
        Me.treeServers.Location = New System.Drawing.Point(12, 40)
        Me.treeServers.Name = "treeServers"
        Me.treeServers.Size = New System.Drawing.Size(168, 224)
        Me.treeServers.Sorted = True
        Me.treeServers.TabIndex = 11
        '
        'tvSelectedTables
        '
        Me.tvSelectedTables.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.tvSelectedTables.HideSelection = False
        Me.tvSelectedTables.Location = New System.Drawing.Point(468, 40)
        Me.tvSelectedTables.Name = "tvSelectedTables"
        Me.tvSelectedTables.SelectedNodes = CType(resources.GetObject("tvSelectedTables.SelectedNodes"), System.Collections.ArrayList)
        Me.tvSelectedTables.Size = New System.Drawing.Size(308, 224)
        Me.tvSelectedTables.TabIndex = 17
        '
        'tvAvailableTables
        '
        Me.tvAvailableTables.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.tvAvailableTables.HideSelection = False
        Me.tvAvailableTables.Location = New System.Drawing.Point(196, 40)
        Me.tvAvailableTables.Name = "tvAvailableTables"
        Me.tvAvailableTables.SelectedNodes = CType(resources.GetObject("tvAvailableTables.SelectedNodes"), System.Collections.ArrayList)
        Me.tvAvailableTables.Size = New System.Drawing.Size(232, 224)
        Me.tvAvailableTables.TabIndex = 13
        '
        'cbxShowSystemDbs
        '
        Me.cbxShowSystemDbs.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cbxShowSystemDbs.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxShowSystemDbs.Location = New System.Drawing.Point(12, 272)
        Me.cbxShowSystemDbs.Name = "cbxShowSystemDbs"
        Me.cbxShowSystemDbs.Size = New System.Drawing.Size(256, 16)
        Me.cbxShowSystemDbs.TabIndex = 18
        Me.cbxShowSystemDbs.Text = "Show sys&tem databases"
        Me.cbxShowSystemDbs.Visible = False
        '
        'lblSelectedTables
        '
        Me.lblSelectedTables.AutoSize = True
        Me.lblSelectedTables.Location = New System.Drawing.Point(468, 24)
        Me.lblSelectedTables.Name = "lblSelectedTables"
        Me.lblSelectedTables.Size = New System.Drawing.Size(88, 13)
        Me.lblSelectedTables.TabIndex = 16
        Me.lblSelectedTables.Text = "Create &pages for:"
        '
        'btnRemove
        '
        Me.btnRemove.Image = CType(resources.GetObject("btnRemove.Image"), System.Drawing.Image)
        Me.btnRemove.Location = New System.Drawing.Point(436, 136)
        Me.btnRemove.Name = "btnRemove"
        Me.btnRemove.Size = New System.Drawing.Size(24, 23)
        Me.btnRemove.TabIndex = 15
        '
        'btnAdd
        '
        Me.btnAdd.Image = CType(resources.GetObject("btnAdd.Image"), System.Drawing.Image)
        Me.btnAdd.Location = New System.Drawing.Point(436, 112)
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.Size = New System.Drawing.Size(24, 23)
        Me.btnAdd.TabIndex = 14
        '
        'lblAvilableTables
        '
        Me.lblAvilableTables.AutoSize = True
        Me.lblAvilableTables.Location = New System.Drawing.Point(196, 24)
        Me.lblAvilableTables.Name = "lblAvilableTables"
        Me.lblAvilableTables.Size = New System.Drawing.Size(121, 13)
        Me.lblAvilableTables.TabIndex = 12
        Me.lblAvilableTables.Text = "&Available Tables/Views:"
        '
        'lblDatabases
        '
        Me.lblDatabases.Location = New System.Drawing.Point(12, 8)
        Me.lblDatabases.Name = "lblDatabases"
        Me.lblDatabases.Size = New System.Drawing.Size(176, 30)
        Me.lblDatabases.TabIndex = 10
        Me.lblDatabases.Text = "&Databases on "
        Me.lblDatabases.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'DatabaseTableSelection
        '
        Me.Controls.Add(Me.treeServers)
        Me.Controls.Add(Me.tvSelectedTables)
        Me.Controls.Add(Me.tvAvailableTables)
        Me.Controls.Add(Me.cbxShowSystemDbs)
        Me.Controls.Add(Me.lblSelectedTables)
        Me.Controls.Add(Me.btnRemove)
        Me.Controls.Add(Me.btnAdd)
        Me.Controls.Add(Me.lblAvilableTables)
        Me.Controls.Add(Me.lblDatabases)
        Me.Name = "DatabaseTableSelection"
        Me.Size = New System.Drawing.Size(792, 304)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
End Namespace
