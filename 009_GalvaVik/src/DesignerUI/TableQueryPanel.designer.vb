Namespace DesignerUI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TableQueryPanel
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(TableQueryPanel))
        Me.rbtnAll = New System.Windows.Forms.RadioButton
        Me.rbtnManual = New System.Windows.Forms.RadioButton
        Me.rbtnAutomatic = New System.Windows.Forms.RadioButton
        Me.btnRemove = New System.Windows.Forms.Button
        Me.btnAdd = New System.Windows.Forms.Button
        Me.lbRight = New System.Windows.Forms.ListBox
        Me.lbLeft = New System.Windows.Forms.ListBox
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'rbtnAll
        '
        Me.rbtnAll.AutoSize = True
        Me.rbtnAll.Location = New System.Drawing.Point(13, 36)
        Me.rbtnAll.Name = "rbtnAll"
        Me.rbtnAll.Size = New System.Drawing.Size(100, 17)
        Me.rbtnAll.TabIndex = 2
        Me.rbtnAll.Text = "&Include all fields"
        Me.rbtnAll.UseVisualStyleBackColor = True
        '
        'rbtnManual
        '
        Me.rbtnManual.AutoSize = True
        Me.rbtnManual.Location = New System.Drawing.Point(13, 59)
        Me.rbtnManual.Name = "rbtnManual"
        Me.rbtnManual.Size = New System.Drawing.Size(125, 17)
        Me.rbtnManual.TabIndex = 3
        Me.rbtnManual.Text = "&Manually select fields"
        Me.rbtnManual.UseVisualStyleBackColor = True
        '
        'rbtnAutomatic
        '
        Me.rbtnAutomatic.AutoSize = True
        Me.rbtnAutomatic.Location = New System.Drawing.Point(13, 36)
        Me.rbtnAutomatic.Name = "rbtnAutomatic"
        Me.rbtnAutomatic.Size = New System.Drawing.Size(269, 17)
        Me.rbtnAutomatic.TabIndex = 1
        Me.rbtnAutomatic.Text = "&Automatically determine fields on application runtime"
        Me.rbtnAutomatic.UseVisualStyleBackColor = True
        '
        'btnRemove
        '
        Me.btnRemove.Image = CType(resources.GetObject("btnRemove.Image"), System.Drawing.Image)
        Me.btnRemove.Location = New System.Drawing.Point(230, 119)
        Me.btnRemove.Name = "btnRemove"
        Me.btnRemove.Size = New System.Drawing.Size(24, 23)
        Me.btnRemove.TabIndex = 27
        '
        'btnAdd
        '
        Me.btnAdd.Image = CType(resources.GetObject("btnAdd.Image"), System.Drawing.Image)
        Me.btnAdd.Location = New System.Drawing.Point(230, 73)
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.Size = New System.Drawing.Size(24, 23)
        Me.btnAdd.TabIndex = 3
        '
        'lbRight
        '
        Me.lbRight.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lbRight.HorizontalScrollbar = True
        Me.lbRight.Location = New System.Drawing.Point(260, 29)
        Me.lbRight.Name = "lbRight"
        Me.lbRight.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.lbRight.Size = New System.Drawing.Size(645, 433)
        Me.lbRight.Sorted = True
        Me.lbRight.TabIndex = 2
        '
        'lbLeft
        '
        Me.lbLeft.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lbLeft.HorizontalScrollbar = True
        Me.lbLeft.Location = New System.Drawing.Point(11, 29)
        Me.lbLeft.Name = "lbLeft"
        Me.lbLeft.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.lbLeft.Size = New System.Drawing.Size(213, 433)
        Me.lbLeft.Sorted = True
        Me.lbLeft.TabIndex = 1
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.Controls.Add(Me.lbLeft)
        Me.Panel1.Controls.Add(Me.lbRight)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.btnRemove)
        Me.Panel1.Controls.Add(Me.btnAdd)
        Me.Panel1.Location = New System.Drawing.Point(0, 82)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(919, 483)
        Me.Panel1.TabIndex = 4
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(257, 14)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(78, 13)
        Me.Label2.TabIndex = 32
        Me.Label2.Text = "In&cluded fields:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(8, 14)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(80, 13)
        Me.Label1.TabIndex = 30
        Me.Label1.Text = "A&vailable fields:"
        '
        'TableQueryPanel
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.rbtnAll)
        Me.Controls.Add(Me.rbtnManual)
        Me.Controls.Add(Me.rbtnAutomatic)
        Me.Controls.Add(Me.Panel1)
        Me.Name = "TableQueryPanel"
        Me.Size = New System.Drawing.Size(919, 565)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents rbtnAll As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnManual As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnAutomatic As System.Windows.Forms.RadioButton
    Friend WithEvents btnRemove As System.Windows.Forms.Button
    Friend WithEvents btnAdd As System.Windows.Forms.Button
    Friend WithEvents lbRight As System.Windows.Forms.ListBox
    Friend WithEvents lbLeft As System.Windows.Forms.ListBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label

End Class
End Namespace
