Namespace DesignerUI.IXVIVAN
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TextboxFilterControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.tbSearch = New System.Windows.Forms.TextBox()
        Me.cmbMatchStyle = New System.Windows.Forms.ComboBox()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(51, 17)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Label1"
        '
        'tbSearch
        '
        Me.tbSearch.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbSearch.Location = New System.Drawing.Point(271, 0)
        Me.tbSearch.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.tbSearch.Name = "tbSearch"
        Me.tbSearch.Size = New System.Drawing.Size(425, 22)
        Me.tbSearch.TabIndex = 2
        '
        'cmbMatchStyle
        '
        Me.cmbMatchStyle.FormattingEnabled = True
        Me.cmbMatchStyle.Items.AddRange(New Object() {"Contains", "Starts with", "Ends with", "Whole word"})
        Me.cmbMatchStyle.Location = New System.Drawing.Point(101, 0)
        Me.cmbMatchStyle.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.cmbMatchStyle.Name = "cmbMatchStyle"
        Me.cmbMatchStyle.Size = New System.Drawing.Size(160, 24)
        Me.cmbMatchStyle.TabIndex = 1
        Me.cmbMatchStyle.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        '
        'TextboxFilterControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.cmbMatchStyle)
        Me.Controls.Add(Me.tbSearch)
        Me.Controls.Add(Me.Label1)
        Me.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.MaximumSize = New System.Drawing.Size(14035, 27)
        Me.MinimumSize = New System.Drawing.Size(301, 27)
        Me.Name = "TextboxFilterControl"
        Me.Size = New System.Drawing.Size(701, 27)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Private WithEvents Label1 As System.Windows.Forms.Label
    Private WithEvents tbSearch As System.Windows.Forms.TextBox
    Private WithEvents cmbMatchStyle As System.Windows.Forms.ComboBox
End Class
End Namespace
