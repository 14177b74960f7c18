Namespace DesignerUI
Partial Class SelectionBinder
    Inherits TagBinderBase

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents lblDisplayStyle As System.Windows.Forms.Label
    Friend WithEvents pnlDisplayStyleGroup As System.Windows.Forms.Panel
    Friend WithEvents rbtnDropDownList As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnCheckBox As System.Windows.Forms.RadioButton
    Friend WithEvents gbxUI As GalvaVik.DesignerUI.ClippedGroupBox
    Friend WithEvents lblSelectionLabel As System.Windows.Forms.Label

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblSelectionLabel = New System.Windows.Forms.Label
        Me.lblDisplayStyle = New System.Windows.Forms.Label
        Me.pnlDisplayStyleGroup = New System.Windows.Forms.Panel
        Me.rbtnDropDownList = New System.Windows.Forms.RadioButton
        Me.rbtnCheckBox = New System.Windows.Forms.RadioButton
        Me.gbxUI = New GalvaVik.DesignerUI.ClippedGroupBox
        Me.pnlDisplayStyleGroup.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblSelectionLabel
        '
        Me.lblSelectionLabel.AutoSize = True
        Me.lblSelectionLabel.Location = New System.Drawing.Point(8, 32)
        Me.lblSelectionLabel.Name = "lblSelectionLabel"
        Me.lblSelectionLabel.Size = New System.Drawing.Size(263, 13)
        Me.lblSelectionLabel.TabIndex = 1
        Me.lblSelectionLabel.Text = "This selection control will be rendered as a check box."
        Me.lblSelectionLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblDisplayStyle
        '
        Me.lblDisplayStyle.AutoSize = True
        Me.lblDisplayStyle.Location = New System.Drawing.Point(8, 34)
        Me.lblDisplayStyle.Name = "lblDisplayStyle"
        Me.lblDisplayStyle.Size = New System.Drawing.Size(68, 13)
        Me.lblDisplayStyle.TabIndex = 10
        Me.lblDisplayStyle.Text = "&Display style:"
        '
        'pnlDisplayStyleGroup
        '
        Me.pnlDisplayStyleGroup.Controls.Add(Me.rbtnDropDownList)
        Me.pnlDisplayStyleGroup.Controls.Add(Me.rbtnCheckBox)
        Me.pnlDisplayStyleGroup.Location = New System.Drawing.Point(128, 26)
        Me.pnlDisplayStyleGroup.Name = "pnlDisplayStyleGroup"
        Me.pnlDisplayStyleGroup.Size = New System.Drawing.Size(224, 56)
        Me.pnlDisplayStyleGroup.TabIndex = 1
        '
        'rbtnDropDownList
        '
        Me.rbtnDropDownList.AutoSize = True
        Me.rbtnDropDownList.Location = New System.Drawing.Point(0, 30)
        Me.rbtnDropDownList.Name = "rbtnDropDownList"
        Me.rbtnDropDownList.Size = New System.Drawing.Size(93, 17)
        Me.rbtnDropDownList.TabIndex = 1
        Me.rbtnDropDownList.TabStop = True
        Me.rbtnDropDownList.Text = "Dropdown List"
        Me.rbtnDropDownList.UseVisualStyleBackColor = True
        '
        'rbtnCheckBox
        '
        Me.rbtnCheckBox.AutoSize = True
        Me.rbtnCheckBox.Location = New System.Drawing.Point(0, 4)
        Me.rbtnCheckBox.Name = "rbtnCheckBox"
        Me.rbtnCheckBox.Size = New System.Drawing.Size(77, 17)
        Me.rbtnCheckBox.TabIndex = 0
        Me.rbtnCheckBox.TabStop = True
        Me.rbtnCheckBox.Text = "Check Box"
        Me.rbtnCheckBox.UseVisualStyleBackColor = True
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
        'SelectionBinder
        '
        Me.Controls.Add(Me.gbxUI)
        Me.Controls.Add(Me.pnlDisplayStyleGroup)
        Me.Controls.Add(Me.lblDisplayStyle)
        Me.Controls.Add(Me.lblSelectionLabel)
        Me.Name = "SelectionBinder"
        Me.pnlDisplayStyleGroup.ResumeLayout(False)
        Me.pnlDisplayStyleGroup.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
End Namespace
