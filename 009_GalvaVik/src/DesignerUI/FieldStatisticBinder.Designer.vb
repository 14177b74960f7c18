Namespace DesignerUI
Partial Class FieldStatisticBinder
    Inherits TagBinderBase

    'Control overrides Dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Control Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents cmbField As System.Windows.Forms.ComboBox
    Friend WithEvents cmbTableViewQuery As System.Windows.Forms.ComboBox
    Friend WithEvents lblFieldLabel As System.Windows.Forms.Label
    Friend WithEvents lblTableViewQueryLabel As System.Windows.Forms.Label
    Friend WithEvents cmbScope As System.Windows.Forms.ComboBox
    Friend WithEvents lblScope As System.Windows.Forms.Label
    Friend WithEvents ClippedGroupBox1 As ClippedGroupBox

    'NOTE: The following procedure is required by the Windows Control Designer
    'It can be modified using the Windows Control Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.cmbField = New System.Windows.Forms.ComboBox
        Me.cmbTableViewQuery = New System.Windows.Forms.ComboBox
        Me.lblFieldLabel = New System.Windows.Forms.Label
        Me.lblTableViewQueryLabel = New System.Windows.Forms.Label
        Me.cmbScope = New System.Windows.Forms.ComboBox
        Me.lblScope = New System.Windows.Forms.Label
        Me.ClippedGroupBox1 = New ClippedGroupBox
        Me.SuspendLayout()
        '
        'cmbField
        '
        Me.cmbField.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbField.Location = New System.Drawing.Point(138, 53)
        Me.cmbField.Name = "cmbField"
        Me.cmbField.Size = New System.Drawing.Size(320, 21)
        Me.cmbField.TabIndex = 1
        '
        'cmbTableViewQuery
        '
        Me.cmbTableViewQuery.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTableViewQuery.Location = New System.Drawing.Point(138, 27)
        Me.cmbTableViewQuery.Name = "cmbTableViewQuery"
        Me.cmbTableViewQuery.Size = New System.Drawing.Size(320, 21)
        Me.cmbTableViewQuery.TabIndex = 0
        '
        'lblFieldLabel
        '
        Me.lblFieldLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFieldLabel.Location = New System.Drawing.Point(8, 58)
        Me.lblFieldLabel.Name = "lblFieldLabel"
        Me.lblFieldLabel.Size = New System.Drawing.Size(122, 16)
        Me.lblFieldLabel.TabIndex = 21
        Me.lblFieldLabel.Text = "&Field:"
        Me.lblFieldLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblTableViewQueryLabel
        '
        Me.lblTableViewQueryLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTableViewQueryLabel.Location = New System.Drawing.Point(8, 32)
        Me.lblTableViewQueryLabel.Name = "lblTableViewQueryLabel"
        Me.lblTableViewQueryLabel.Size = New System.Drawing.Size(122, 16)
        Me.lblTableViewQueryLabel.TabIndex = 20
        Me.lblTableViewQueryLabel.Text = "&Table, view, or query:"
        Me.lblTableViewQueryLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmbScope
        '
        Me.cmbScope.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbScope.Location = New System.Drawing.Point(138, 79)
        Me.cmbScope.Name = "cmbScope"
        Me.cmbScope.Size = New System.Drawing.Size(320, 21)
        Me.cmbScope.TabIndex = 2
        '
        'lblScope
        '
        Me.lblScope.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblScope.Location = New System.Drawing.Point(8, 84)
        Me.lblScope.Name = "lblScope"
        Me.lblScope.Size = New System.Drawing.Size(122, 16)
        Me.lblScope.TabIndex = 24
        Me.lblScope.Text = "&Scope:"
        Me.lblScope.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ClippedGroupBox1
        '
        Me.ClippedGroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ClippedGroupBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ClippedGroupBox1.LineText = "Field Statistics"
        Me.ClippedGroupBox1.Location = New System.Drawing.Point(0, 8)
        Me.ClippedGroupBox1.Name = "ClippedGroupBox1"
        Me.ClippedGroupBox1.Size = New System.Drawing.Size(475, 14)
        Me.ClippedGroupBox1.TabIndex = 26
        Me.ClippedGroupBox1.TabStop = False
        '
        'FieldStatisticBinder
        '
        Me.Controls.Add(Me.ClippedGroupBox1)
        Me.Controls.Add(Me.cmbScope)
        Me.Controls.Add(Me.lblScope)
        Me.Controls.Add(Me.cmbField)
        Me.Controls.Add(Me.cmbTableViewQuery)
        Me.Controls.Add(Me.lblFieldLabel)
        Me.Controls.Add(Me.lblTableViewQueryLabel)
        Me.Name = "FieldStatisticBinder"
        Me.Size = New System.Drawing.Size(475, 144)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
