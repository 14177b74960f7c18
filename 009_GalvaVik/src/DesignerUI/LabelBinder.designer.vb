Namespace DesignerUI
Partial Class LabelBinder
    Inherits DesignerUI.TagBinderBase

    'UserControl1 overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not components Is Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents lblTextBoxLabel As System.Windows.Forms.Label
    Friend WithEvents txtTextBox As System.Windows.Forms.TextBox
    Friend WithEvents gbxUI As ClippedGroupBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblTextBoxLabel = New System.Windows.Forms.Label()
        Me.txtTextBox = New System.Windows.Forms.TextBox()
        Me.gbxUI = New ClippedGroupBox()
        Me.SuspendLayout()
        '
        'lblTextBoxLabel
        '
        Me.lblTextBoxLabel.AutoSize = True
        Me.lblTextBoxLabel.Location = New System.Drawing.Point(8, 32)
        Me.lblTextBoxLabel.Name = "lblTextBoxLabel"
        Me.lblTextBoxLabel.Size = New System.Drawing.Size(60, 13)
        Me.lblTextBoxLabel.TabIndex = 8
        Me.lblTextBoxLabel.Text = "&Label Text:"
        '
        'txtTextBox
        '
        Me.txtTextBox.Location = New System.Drawing.Point(152, 32)
        Me.txtTextBox.Multiline = True
        Me.txtTextBox.Name = "txtTextBox"
        Me.txtTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtTextBox.Size = New System.Drawing.Size(288, 164)
        Me.txtTextBox.TabIndex = 6
        '
        'gbxUI
        '
        Me.gbxUI.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbxUI.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbxUI.LineText = "Display Properties"
        Me.gbxUI.Location = New System.Drawing.Point(0, 8)
        Me.gbxUI.Name = "gbxUI"
        Me.gbxUI.Size = New System.Drawing.Size(472, 14)
        Me.gbxUI.TabIndex = 9
        '
        'LabelBinder
        '
        Me.Controls.Add(Me.gbxUI)
        Me.Controls.Add(Me.lblTextBoxLabel)
        Me.Controls.Add(Me.txtTextBox)
        Me.Name = "LabelBinder"
        Me.Size = New System.Drawing.Size(472, 216)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
End Namespace
