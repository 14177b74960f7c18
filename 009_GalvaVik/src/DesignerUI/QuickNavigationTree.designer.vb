Namespace DesignerUI
Partial Class QuickNavigationTree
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
  Friend WithEvents trvTree As System.Windows.Forms.TreeView

  'Required by the Windows Form Designer
  Private components As System.ComponentModel.IContainer

  'NOTE: The following procedure is required by the Windows Form Designer
  'It can be modified using the Windows Form Designer.  
  'Do not modify it using the code editor.
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Me.trvTree = New System.Windows.Forms.TreeView
    Me.SuspendLayout()
    '
    'trvTree
    '
    Me.trvTree.BorderStyle = System.Windows.Forms.BorderStyle.None
    Me.trvTree.Dock = System.Windows.Forms.DockStyle.Fill
    Me.trvTree.Location = New System.Drawing.Point(0, 0)
    Me.trvTree.Name = "trvTree"
    Me.trvTree.ShowPlusMinus = False
    Me.trvTree.Size = New System.Drawing.Size(180, 254)
    Me.trvTree.TabIndex = 0
    Me.trvTree.AllowDrop = False
    Me.trvTree.ShowPlusMinus = False
    Me.trvTree.BorderStyle = BorderStyle.None
    '
    'QuickNavigationTree
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.BackColor = System.Drawing.SystemColors.Window
    Me.ClientSize = New System.Drawing.Size(180, 254)
    Me.ControlBox = False
    Me.Controls.Add(Me.trvTree)
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
    Me.Name = "QuickNavigationTree"
    Me.ShowIcon = False
    Me.ShowInTaskbar = False
    Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
    Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
    Me.ResumeLayout(False)

  End Sub

End Class
End Namespace
