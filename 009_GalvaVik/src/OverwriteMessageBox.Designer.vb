Partial Friend Class OverwriteMessageBox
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents lblToDo As System.Windows.Forms.Label
    Friend WithEvents tbxFiles As System.Windows.Forms.TextBox
    Friend WithEvents gbxButtons As System.Windows.Forms.Panel
    Friend WithEvents textPanel As System.Windows.Forms.Panel
    Friend WithEvents lblWarningText As System.Windows.Forms.Label
    Friend WithEvents lnkURL As System.Windows.Forms.LinkLabel
    Friend WithEvents btnOverwrite_Yes As System.Windows.Forms.Button
    Friend WithEvents btnNo As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.textPanel = New System.Windows.Forms.Panel
        Me.lblToDo = New System.Windows.Forms.Label
        Me.tbxFiles = New System.Windows.Forms.TextBox
        Me.lnkURL = New System.Windows.Forms.LinkLabel
        Me.lblWarningText = New System.Windows.Forms.Label
        Me.btnOverwrite_Yes = New System.Windows.Forms.Button
        Me.btnNo = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.gbxButtons = New System.Windows.Forms.Panel
        Me.cbxDoNotAsk = New System.Windows.Forms.CheckBox
        Me.textPanel.SuspendLayout()
        Me.gbxButtons.SuspendLayout()
        Me.SuspendLayout()
        '
        'textPanel
        '
        Me.textPanel.AutoScroll = True
        Me.textPanel.AutoSize = True
        Me.textPanel.Controls.Add(Me.lblToDo)
        Me.textPanel.Controls.Add(Me.tbxFiles)
        Me.textPanel.Controls.Add(Me.lnkURL)
        Me.textPanel.Controls.Add(Me.lblWarningText)
        Me.textPanel.Location = New System.Drawing.Point(0, 0)
        Me.textPanel.Margin = New System.Windows.Forms.Padding(4)
        Me.textPanel.Name = "textPanel"
        Me.textPanel.Size = New System.Drawing.Size(711, 109)
        Me.textPanel.TabIndex = 0
        '
        'lblToDo
        '
        Me.lblToDo.AutoSize = True
        Me.lblToDo.Location = New System.Drawing.Point(15, 81)
        Me.lblToDo.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblToDo.Name = "lblToDo"
        Me.lblToDo.Size = New System.Drawing.Size(76, 17)
        Me.lblToDo.TabIndex = 3
        Me.lblToDo.Text = "Overwrite?"
        '
        'tbxFiles
        '
        Me.tbxFiles.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbxFiles.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tbxFiles.Location = New System.Drawing.Point(19, 52)
        Me.tbxFiles.Margin = New System.Windows.Forms.Padding(4)
        Me.tbxFiles.MaximumSize = New System.Drawing.Size(750, 500)
        Me.tbxFiles.Multiline = True
        Me.tbxFiles.Name = "tbxFiles"
        Me.tbxFiles.ReadOnly = True
        Me.tbxFiles.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.tbxFiles.Size = New System.Drawing.Size(678, 25)
        Me.tbxFiles.TabIndex = 2
        '
        'lnkURL
        '
        Me.lnkURL.AutoSize = True
        Me.lnkURL.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lnkURL.Location = New System.Drawing.Point(15, 56)
        Me.lnkURL.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lnkURL.Name = "lnkURL"
        Me.lnkURL.Size = New System.Drawing.Size(111, 17)
        Me.lnkURL.TabIndex = 2
        Me.lnkURL.TabStop = True
        Me.lnkURL.Text = "See Online Help"
        '
        'lblWarningText
        '
        Me.lblWarningText.AutoSize = True
        Me.lblWarningText.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWarningText.Location = New System.Drawing.Point(15, 32)
        Me.lblWarningText.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblWarningText.Name = "lblWarningText"
        Me.lblWarningText.Size = New System.Drawing.Size(171, 17)
        Me.lblWarningText.TabIndex = 1
        Me.lblWarningText.Text = "Do you want to overwrite?"
        '
        'btnOverwrite_Yes
        '
        Me.btnOverwrite_Yes.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOverwrite_Yes.DialogResult = System.Windows.Forms.DialogResult.Yes
        Me.btnOverwrite_Yes.Location = New System.Drawing.Point(400, 14)
        Me.btnOverwrite_Yes.Margin = New System.Windows.Forms.Padding(4)
        Me.btnOverwrite_Yes.Name = "btnOverwrite_Yes"
        Me.btnOverwrite_Yes.Size = New System.Drawing.Size(94, 29)
        Me.btnOverwrite_Yes.TabIndex = 1
        Me.btnOverwrite_Yes.Text = "Recreate Page"
        Me.btnOverwrite_Yes.UseVisualStyleBackColor = True
        '
        'btnNo
        '
        Me.btnNo.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnNo.DialogResult = System.Windows.Forms.DialogResult.No
        Me.btnNo.Location = New System.Drawing.Point(501, 14)
        Me.btnNo.Margin = New System.Windows.Forms.Padding(4)
        Me.btnNo.Name = "btnNo"
        Me.btnNo.Size = New System.Drawing.Size(94, 29)
        Me.btnNo.TabIndex = 2
        Me.btnNo.Text = "No"
        Me.btnNo.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(602, 14)
        Me.btnCancel.Margin = New System.Windows.Forms.Padding(4)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(94, 29)
        Me.btnCancel.TabIndex = 3
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'gbxButtons
        '
        Me.gbxButtons.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbxButtons.Controls.Add(Me.cbxDoNotAsk)
        Me.gbxButtons.Controls.Add(Me.btnCancel)
        Me.gbxButtons.Controls.Add(Me.btnOverwrite_Yes)
        Me.gbxButtons.Controls.Add(Me.btnNo)
        Me.gbxButtons.Location = New System.Drawing.Point(0, 116)
        Me.gbxButtons.Margin = New System.Windows.Forms.Padding(4)
        Me.gbxButtons.Name = "gbxButtons"
        Me.gbxButtons.Size = New System.Drawing.Size(711, 54)
        Me.gbxButtons.TabIndex = 4
        '
        'cbxDoNotAsk
        '
        Me.cbxDoNotAsk.AutoSize = True
        Me.cbxDoNotAsk.Enabled = False
        Me.cbxDoNotAsk.Location = New System.Drawing.Point(18, 19)
        Me.cbxDoNotAsk.Name = "cbxDoNotAsk"
        Me.cbxDoNotAsk.Size = New System.Drawing.Size(174, 21)
        Me.cbxDoNotAsk.TabIndex = 4
        Me.cbxDoNotAsk.Text = "Don't ask me this again"
        Me.cbxDoNotAsk.UseVisualStyleBackColor = True
        Me.cbxDoNotAsk.Visible = False
        '
        'OverwriteMessageBox
        '
        Me.AcceptButton = Me.btnOverwrite_Yes
        Me.AutoScaleDimensions = New System.Drawing.SizeF(120.0!, 120.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.AutoSize = True
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(726, 171)
        Me.ControlBox = False
        Me.Controls.Add(Me.gbxButtons)
        Me.Controls.Add(Me.textPanel)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "OverwriteMessageBox"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Save Changes?"
        Me.textPanel.ResumeLayout(False)
        Me.textPanel.PerformLayout()
        Me.gbxButtons.ResumeLayout(False)
        Me.gbxButtons.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cbxDoNotAsk As System.Windows.Forms.CheckBox
End Class
