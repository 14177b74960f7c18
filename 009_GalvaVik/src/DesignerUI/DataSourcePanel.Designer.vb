Namespace DesignerUI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
<System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)>
Partial Friend Class DataSourcePanel
    Inherits System.Windows.Forms.UserControl

  'UserControl overrides dispose to clean up the component list.
  <System.Diagnostics.DebuggerNonUserCode()> _
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    Try
      If disposing Then
        If Not (components Is Nothing) Then
          components.Dispose()
        End If
      End If
    Finally
      MyBase.Dispose(disposing)
    End Try
  End Sub

  'Required by the Windows Form Designer
  Private components As System.ComponentModel.IContainer

  ' NOTE: The following procedure is required by the Windows Form Designer
  ' It can be modified using the Windows Form Designer.  
  ' Do not modify it using the code editor.
  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    Dim document1 As ActiproSoftware.SyntaxEditor.Document = New ActiproSoftware.SyntaxEditor.Document
    Me._SQLPreview = New ActiproSoftware.SyntaxEditor.SyntaxEditor
    Me.ToolStrip1 = New System.Windows.Forms.ToolStrip
    Me.btnQuery = New System.Windows.Forms.ToolStripButton
    Me.btnUsedBy = New System.Windows.Forms.ToolStripButton
    Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
    Me.btnEdit = New System.Windows.Forms.ToolStripButton
    Me.btnDelete = New System.Windows.Forms.ToolStripButton
    Me.tbUsedBy = New ActiproSoftware.SyntaxEditor.SyntaxEditor
    Me.ToolStrip1.SuspendLayout()
    Me.SuspendLayout()
    '
    '_SQLPreview
    '
    Me._SQLPreview.Dock = System.Windows.Forms.DockStyle.Fill
    Me._SQLPreview.Document = document1
    Me._SQLPreview.Location = New System.Drawing.Point(0, 25)
    Me._SQLPreview.Name = "_SQLPreview"
    Me._SQLPreview.Size = New System.Drawing.Size(687, 179)
    Me._SQLPreview.TabIndex = 6
    '
    'ToolStrip1
    '
    Me.ToolStrip1.CanOverflow = False
    Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
    Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnQuery, Me.btnUsedBy, Me.ToolStripSeparator1, Me.btnEdit, Me.btnDelete})
    Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
    Me.ToolStrip1.Name = "ToolStrip1"
    Me.ToolStrip1.Size = New System.Drawing.Size(687, 25)
    Me.ToolStrip1.TabIndex = 7
    Me.ToolStrip1.Text = "ToolStrip1"
    '
    'btnQuery
    '
    Me.btnQuery.Checked = True
    Me.btnQuery.CheckState = System.Windows.Forms.CheckState.Checked
    Me.btnQuery.ImageTransparentColor = System.Drawing.Color.Magenta
    Me.btnQuery.Name = "btnQuery"
    Me.btnQuery.Size = New System.Drawing.Size(52, 22)
    Me.btnQuery.Text = "Pro Forma &Query"
    Me.btnQuery.ToolTipText = "Edit the Data Source's query"
    '
    'btnUsedBy
    '
    Me.btnUsedBy.ImageTransparentColor = System.Drawing.Color.Magenta
    Me.btnUsedBy.Name = "btnUsedBy"
    Me.btnUsedBy.Size = New System.Drawing.Size(53, 22)
    Me.btnUsedBy.Text = "&Used by"
    '
    'ToolStripSeparator1
    '
    Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
    Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
    '
    'btnEdit
    '
    Me.btnEdit.ImageTransparentColor = System.Drawing.Color.Magenta
    Me.btnEdit.Name = "btnEdit"
    Me.btnEdit.Size = New System.Drawing.Size(40, 22)
    Me.btnEdit.Text = "Ed&it..."
    Me.btnEdit.ToolTipText = "Edit the Data Source's query"
    '
    'btnDelete
    '
    Me.btnDelete.ImageTransparentColor = System.Drawing.Color.Magenta
    Me.btnDelete.Name = "btnDelete"
    Me.btnDelete.Size = New System.Drawing.Size(44, 22)
    Me.btnDelete.Text = "&Delete"
    '
    'tbUsedBy
    '
    Me.tbUsedBy.Dock = System.Windows.Forms.DockStyle.Fill
    Me.tbUsedBy.Location = New System.Drawing.Point(0, 25)
    Me.tbUsedBy.Name = "tbUsedBy"
    Me.tbUsedBy.Size = New System.Drawing.Size(687, 179)
    Me.tbUsedBy.TabIndex = 8
    Me.tbUsedBy.ScrollBarType = ActiproSoftware.SyntaxEditor.ScrollBarType.None
    Me.tbUsedBy.Document.ReadOnly = True
    Me.tbUsedBy.UseDisabledRenderingForReadOnlyMode = False
    Me.tbUsedBy.Margin = New System.Windows.Forms.Padding(10)
    Me.tbUsedBy.IndentationGuidesVisible = False
    Me.tbUsedBy.IndicatorMarginVisible = False
    Me.tbUsedBy.Font = Me.btnEdit.Font
    '
    'DataSourcePanel
    '
    Me.Controls.Add(Me._SQLPreview)
    Me.Controls.Add(Me.tbUsedBy)
    Me.Controls.Add(Me.ToolStrip1)
    Me.Name = "DataSourcePanel"
    Me.Size = New System.Drawing.Size(687, 204)
    Me.ToolStrip1.ResumeLayout(False)
    Me.ToolStrip1.PerformLayout()
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub

    Friend WithEvents _SQLPreview As ActiproSoftware.SyntaxEditor.SyntaxEditor
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents btnQuery As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnDelete As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnUsedBy As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnEdit As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tbUsedBy As ActiproSoftware.SyntaxEditor.SyntaxEditor

End Class
End Namespace
