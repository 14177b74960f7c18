Namespace DesignerUI.IXVIVAN
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ConvertToQS
    Inherits GenericSelectStep

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ControlNameFilter = New GalvaVik.DesignerUI.IXVIVAN.TextboxFilterControl()
        Me.ControlTypeFilter = New GalvaVik.DesignerUI.IXVIVAN.CheckBoxListFilterControl()
        Me.pnlFilter.SuspendLayout()
        Me.pnlResult.SuspendLayout()
        Me.pnlStepDescription.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlFilter
        '
        Me.pnlFilter.Controls.Add(Me.ControlNameFilter)
        Me.pnlFilter.Controls.Add(Me.ControlTypeFilter)
        Me.pnlFilter.Size = New System.Drawing.Size(785, 182)
        Me.pnlFilter.Controls.SetChildIndex(Me.ControlTypeFilter, 0)
        Me.pnlFilter.Controls.SetChildIndex(Me.ControlNameFilter, 0)
        '
        'pnlResult
        '
        Me.pnlResult.Location = New System.Drawing.Point(0, 182)
        Me.pnlResult.Size = New System.Drawing.Size(785, 173)
        '
        'lblStepDescription
        '
        Me.lblStepDescription.Size = New System.Drawing.Size(625, 56)
        '
        'ControlNameFilter
        '
        Me.ControlNameFilter.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ControlNameFilter.FilterLabel = "&Control name:"
        Me.ControlNameFilter.Location = New System.Drawing.Point(24, 84)
        Me.ControlNameFilter.MaximumSize = New System.Drawing.Size(10526, 22)
        Me.ControlNameFilter.MinimumSize = New System.Drawing.Size(226, 22)
        Me.ControlNameFilter.Name = "ControlNameFilter"
        Me.ControlNameFilter.Size = New System.Drawing.Size(569, 22)
        Me.ControlNameFilter.TabIndex = 3
        '
        'ControlTypeFilter
        '
        Me.ControlTypeFilter.FilterLabel = "Control type:"
        Me.ControlTypeFilter.Location = New System.Drawing.Point(24, 110)
        Me.ControlTypeFilter.MaximumSize = New System.Drawing.Size(10000, 68)
        Me.ControlTypeFilter.MinimumSize = New System.Drawing.Size(314, 68)
        Me.ControlTypeFilter.Name = "ControlTypeFilter"
        Me.ControlTypeFilter.Size = New System.Drawing.Size(569, 68)
        Me.ControlTypeFilter.TabIndex = 4
        '
        'ConvertToQS
        '
        Me.Name = "ConvertToQS"
        Me.pnlFilter.ResumeLayout(False)
        Me.pnlResult.ResumeLayout(False)
        Me.pnlResult.PerformLayout()
        Me.pnlStepDescription.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ControlNameFilter As GalvaVik.DesignerUI.IXVIVAN.TextboxFilterControl
    Friend WithEvents ControlTypeFilter As GalvaVik.DesignerUI.IXVIVAN.CheckBoxListFilterControl

End Class
End Namespace
