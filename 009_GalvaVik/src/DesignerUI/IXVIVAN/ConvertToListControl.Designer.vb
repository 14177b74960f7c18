Namespace DesignerUI.IXVIVAN
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
Partial Class ConvertToListControl
    Inherits GenericSelectStep
    'Control overrides dispose to clean up the component list.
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
        Me.ControlNameFilter = New TextboxFilterControl()
        Me.pnlResult.SuspendLayout()
        Me.pnlFilter.SuspendLayout()
        Me.pnlStepDescription.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlResult
        '
        Me.pnlResult.Location = New System.Drawing.Point(0, 117)
        Me.pnlResult.Size = New System.Drawing.Size(785, 238)
        '
        'pnlFilter
        '
        Me.pnlFilter.Controls.Add(Me.ControlNameFilter)
        Me.pnlFilter.Size = New System.Drawing.Size(785, 117)
        Me.pnlFilter.Controls.SetChildIndex(Me.ControlNameFilter, 0)
        '
        'ControlNameFilter
        '
        Me.ControlNameFilter.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ControlNameFilter.FilterLabel = "&Control name:"
        Me.ControlNameFilter.Location = New System.Drawing.Point(24, 85)
        Me.ControlNameFilter.MaximumSize = New System.Drawing.Size(10526, 22)
        Me.ControlNameFilter.MinimumSize = New System.Drawing.Size(226, 22)
        Me.ControlNameFilter.Name = "ControlNameFilter"
        Me.ControlNameFilter.Size = New System.Drawing.Size(569, 22)
        Me.ControlNameFilter.TabIndex = 3
        '
        'ConvertToListControl
        '
        Me.Name = "ConvertToListControl"
        Me.pnlResult.ResumeLayout(False)
        Me.pnlResult.PerformLayout()
        Me.pnlFilter.ResumeLayout(False)
        Me.pnlStepDescription.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ControlNameFilter As TextboxFilterControl
End Class
End Namespace
