Namespace DesignerUI
Partial Class FieldLabelStyleBinder
    Inherits TagBinderBase

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents pnlDisplayStyleGroup As System.Windows.Forms.Panel
    Friend WithEvents rbtnLiteral As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnLabel As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnHyperLink As System.Windows.Forms.RadioButton
    Friend WithEvents lblDisplayStyle As System.Windows.Forms.Label
    Friend WithEvents txtLabelText As System.Windows.Forms.TextBox
    Friend WithEvents lblLabelText As System.Windows.Forms.Label
    Friend WithEvents gbxUI As GalvaVik.DesignerUI.ClippedGroupBox

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.pnlDisplayStyleGroup = New System.Windows.Forms.Panel
        Me.rbtnLiteral = New System.Windows.Forms.RadioButton
        Me.rbtnLabel = New System.Windows.Forms.RadioButton
        Me.rbtnHyperLink = New System.Windows.Forms.RadioButton
        Me.lblDisplayStyle = New System.Windows.Forms.Label
        Me.txtLabelText = New System.Windows.Forms.TextBox
        Me.lblLabelText = New System.Windows.Forms.Label
        Me.gbxUI = New GalvaVik.DesignerUI.ClippedGroupBox
        Me.pnlDisplayStyleGroup.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlDisplayStyleGroup
        '
        Me.pnlDisplayStyleGroup.Controls.Add(Me.rbtnLiteral)
        Me.pnlDisplayStyleGroup.Controls.Add(Me.rbtnLabel)
        Me.pnlDisplayStyleGroup.Controls.Add(Me.rbtnHyperLink)
        Me.pnlDisplayStyleGroup.Location = New System.Drawing.Point(128, 26)
        Me.pnlDisplayStyleGroup.Name = "pnlDisplayStyleGroup"
        Me.pnlDisplayStyleGroup.Size = New System.Drawing.Size(224, 80)
        Me.pnlDisplayStyleGroup.TabIndex = 1
        '
        'rbtnLiteral
        '
        Me.rbtnLiteral.Location = New System.Drawing.Point(0, 52)
        Me.rbtnLiteral.Name = "rbtnLiteral"
        Me.rbtnLiteral.Size = New System.Drawing.Size(112, 24)
        Me.rbtnLiteral.TabIndex = 2
        Me.rbtnLiteral.Text = "Literal"
        '
        'rbtnLabel
        '
        Me.rbtnLabel.Location = New System.Drawing.Point(0, 28)
        Me.rbtnLabel.Name = "rbtnLabel"
        Me.rbtnLabel.Size = New System.Drawing.Size(112, 24)
        Me.rbtnLabel.TabIndex = 1
        Me.rbtnLabel.Text = "Label"
        '
        'rbtnHyperLink
        '
        Me.rbtnHyperLink.Location = New System.Drawing.Point(0, 4)
        Me.rbtnHyperLink.Name = "rbtnHyperLink"
        Me.rbtnHyperLink.Size = New System.Drawing.Size(192, 24)
        Me.rbtnHyperLink.TabIndex = 0
        Me.rbtnHyperLink.Text = "Hyperlink (sorts the table)"
        '
        'lblDisplayStyle
        '
        Me.lblDisplayStyle.AutoSize = True
        Me.lblDisplayStyle.Location = New System.Drawing.Point(8, 34)
        Me.lblDisplayStyle.Name = "lblDisplayStyle"
        Me.lblDisplayStyle.Size = New System.Drawing.Size(88, 16)
        Me.lblDisplayStyle.TabIndex = 10
        Me.lblDisplayStyle.Text = "&Display style:"
        '
        'txtLabelText
        '
        Me.txtLabelText.Location = New System.Drawing.Point(82, 120)
        Me.txtLabelText.Name = "txtLabelText"
        Me.txtLabelText.Size = New System.Drawing.Size(328, 22)
        Me.txtLabelText.TabIndex = 0
        '
        'lblLabelText
        '
        Me.lblLabelText.AutoSize = True
        Me.lblLabelText.Location = New System.Drawing.Point(8, 120)
        Me.lblLabelText.Name = "lblLabelText"
        Me.lblLabelText.Size = New System.Drawing.Size(68, 16)
        Me.lblLabelText.TabIndex = 8
        Me.lblLabelText.Text = "&Label text:"
        '
        'gbxUI
        '
        Me.gbxUI.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbxUI.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbxUI.Location = New System.Drawing.Point(0, 8)
        Me.gbxUI.Name = "gbxUI"
        Me.gbxUI.Size = New System.Drawing.Size(429, 14)
        Me.gbxUI.TabIndex = 17
        Me.gbxUI.TabStop = False
        '
        'FieldLabelStyleBinder
        '
        Me.Controls.Add(Me.gbxUI)
        Me.Controls.Add(Me.pnlDisplayStyleGroup)
        Me.Controls.Add(Me.lblDisplayStyle)
        Me.Controls.Add(Me.txtLabelText)
        Me.Controls.Add(Me.lblLabelText)
        Me.Name = "FieldLabelStyleBinder"
        Me.Size = New System.Drawing.Size(429, 149)
        Me.pnlDisplayStyleGroup.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
End Namespace
