Namespace DesignerUI
Partial Class FilterClauseEditor
    Inherits System.Windows.Forms.Form

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#Region " Windows Form Designer generated code "

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents lblTableViewQueryLabel As System.Windows.Forms.Label
    Friend WithEvents lblOperator As System.Windows.Forms.Label
    Friend WithEvents cmbOperator As System.Windows.Forms.ComboBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents rbtnTableField As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnFormula As System.Windows.Forms.RadioButton
    Friend WithEvents txtFormula As System.Windows.Forms.TextBox
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnHelp As System.Windows.Forms.Button
    Friend WithEvents dbTblFieldGrpLHS As DatabaseTableFieldGroup
    Friend WithEvents dbTblFieldGrpRHS As DatabaseTableFieldGroup
    Friend WithEvents btnVideo As System.Windows.Forms.Button
    Friend WithEvents cbCmpDFKA As System.Windows.Forms.CheckBox
    Friend WithEvents cbIgnoreBlankStr As System.Windows.Forms.CheckBox
    Friend WithEvents InfoTip1 As InfoTip
    Friend WithEvents lblHelpLink As System.Windows.Forms.LinkLabel

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FilterClauseEditor))
        Me.lblTableViewQueryLabel = New System.Windows.Forms.Label()
        Me.lblOperator = New System.Windows.Forms.Label()
        Me.cmbOperator = New System.Windows.Forms.ComboBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.InfoTip1 = New InfoTip()
        Me.txtFormula = New System.Windows.Forms.TextBox()
        Me.rbtnFormula = New System.Windows.Forms.RadioButton()
        Me.rbtnTableField = New System.Windows.Forms.RadioButton()
        Me.lblHelpLink = New System.Windows.Forms.LinkLabel()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnHelp = New System.Windows.Forms.Button()
        Me.btnVideo = New System.Windows.Forms.Button()
        Me.cbCmpDFKA = New System.Windows.Forms.CheckBox()
        Me.cbIgnoreBlankStr = New System.Windows.Forms.CheckBox()
        Me.dbTblFieldGrpLHS = New DatabaseTableFieldGroup()
        Me.dbTblFieldGrpRHS = New DatabaseTableFieldGroup()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblTableViewQueryLabel
        '
        Me.lblTableViewQueryLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTableViewQueryLabel.Location = New System.Drawing.Point(10, 9)
        Me.lblTableViewQueryLabel.Name = "lblTableViewQueryLabel"
        Me.lblTableViewQueryLabel.Size = New System.Drawing.Size(140, 17)
        Me.lblTableViewQueryLabel.TabIndex = 1
        Me.lblTableViewQueryLabel.Text = "&Table, view or query:"
        Me.lblTableViewQueryLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'InfoTip1
        '
        Me.InfoTip1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.InfoTip1.Location = New System.Drawing.Point(38, 382)
        Me.InfoTip1.Name = "InfoTip1"
        Me.InfoTip1.Size = New System.Drawing.Size(24, 13)
        Me.InfoTip1.TabIndex = 2
        '
        'lblOperator
        '
        Me.lblOperator.AutoSize = True
        Me.lblOperator.Location = New System.Drawing.Point(231, 10)
        Me.lblOperator.Name = "lblOperator"
        Me.lblOperator.Size = New System.Drawing.Size(64, 16)
        Me.lblOperator.TabIndex = 3
        Me.lblOperator.Text = "&Operator:"
        Me.lblOperator.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmbOperator
        '
        Me.cmbOperator.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbOperator.Location = New System.Drawing.Point(233, 29)
        Me.cmbOperator.MaxDropDownItems = 22
        Me.cmbOperator.Name = "cmbOperator"
        Me.cmbOperator.Size = New System.Drawing.Size(177, 24)
        Me.cmbOperator.TabIndex = 4
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.dbTblFieldGrpRHS)
        Me.Panel1.Controls.Add(Me.txtFormula)
        Me.Panel1.Controls.Add(Me.rbtnFormula)
        Me.Panel1.Controls.Add(Me.rbtnTableField)
        Me.Panel1.Controls.Add(Me.lblHelpLink)
        Me.Panel1.Location = New System.Drawing.Point(416, 24)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(373, 277)
        Me.Panel1.TabIndex = 100
        '
        'dbTblFieldGrpRHS
        '
        Me.dbTblFieldGrpRHS.Location = New System.Drawing.Point(29, 5)
        Me.dbTblFieldGrpRHS.Name = "dbTblFieldGrpRHS"
        Me.dbTblFieldGrpRHS.Size = New System.Drawing.Size(469, 110)
        Me.dbTblFieldGrpRHS.TabIndex = 55
        '
        'txtFormula
        '
        Me.txtFormula.Location = New System.Drawing.Point(38, 153)
        Me.txtFormula.Multiline = True
        Me.txtFormula.Name = "txtFormula"
        Me.txtFormula.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtFormula.Size = New System.Drawing.Size(321, 121)
        Me.txtFormula.TabIndex = 8
        '
        'rbtnFormula
        '
        Me.rbtnFormula.AutoSize = True
        Me.rbtnFormula.Location = New System.Drawing.Point(10, 127)
        Me.rbtnFormula.Name = "rbtnFormula"
        Me.rbtnFormula.Size = New System.Drawing.Size(87, 20)
        Me.rbtnFormula.TabIndex = 16
        Me.rbtnFormula.Text = "   &Formula:"
        '
        'rbtnTableField
        '
        Me.rbtnTableField.Location = New System.Drawing.Point(10, 9)
        Me.rbtnTableField.Name = "rbtnTableField"
        Me.rbtnTableField.Size = New System.Drawing.Size(153, 21)
        Me.rbtnTableField.TabIndex = 8
        '
        'lblHelpLink
        '
        Me.lblHelpLink.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblHelpLink.AutoSize = True
        Me.lblHelpLink.LinkArea = New System.Windows.Forms.LinkArea(32, 4)
        Me.lblHelpLink.Location = New System.Drawing.Point(164, 129)
        Me.lblHelpLink.Name = "lblHelpLink"
        Me.lblHelpLink.Size = New System.Drawing.Size(195, 20)
        Me.lblHelpLink.TabIndex = 7
        Me.lblHelpLink.TabStop = True
        Me.lblHelpLink.Text = "Right-click for function list.  Help"
        Me.lblHelpLink.UseCompatibleTextRendering = True
        '
        'btnOK
        '
        Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOK.Location = New System.Drawing.Point(411, 378)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(90, 26)
        Me.btnOK.TabIndex = 11
        Me.btnOK.Text = "OK"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(507, 378)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(90, 26)
        Me.btnCancel.TabIndex = 12
        Me.btnCancel.Text = "Cancel"
        '
        'btnHelp
        '
        Me.btnHelp.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnHelp.Location = New System.Drawing.Point(603, 378)
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Size = New System.Drawing.Size(90, 26)
        Me.btnHelp.TabIndex = 13
        Me.btnHelp.Text = "Help"
        '
        'btnVideo
        '
        Me.btnVideo.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnVideo.Location = New System.Drawing.Point(699, 378)
        Me.btnVideo.Name = "btnVideo"
        Me.btnVideo.Size = New System.Drawing.Size(90, 26)
        Me.btnVideo.TabIndex = 14
        Me.btnVideo.Text = "Video Demo"
        '
        'cbCmpDFKA
        '
        Me.cbCmpDFKA.AutoSize = True
        Me.cbCmpDFKA.Location = New System.Drawing.Point(426, 306)
        Me.cbCmpDFKA.Name = "cbCmpDFKA"
        Me.cbCmpDFKA.Size = New System.Drawing.Size(287, 20)
        Me.cbCmpDFKA.TabIndex = 9
        Me.cbCmpDFKA.Text = "Compare with Display Foreign Key As value"
        Me.cbCmpDFKA.UseVisualStyleBackColor = True
        '
        'cbIgnoreBlankStr
        '
        Me.cbIgnoreBlankStr.AutoSize = True
        Me.cbIgnoreBlankStr.Location = New System.Drawing.Point(426, 335)
        Me.cbIgnoreBlankStr.Name = "cbIgnoreBlankStr"
        Me.cbIgnoreBlankStr.Size = New System.Drawing.Size(376, 20)
        Me.cbIgnoreBlankStr.TabIndex = 10
        Me.cbIgnoreBlankStr.Text = "Ignore WHERE clause if formula evaluates to a blank string"
        Me.cbIgnoreBlankStr.UseVisualStyleBackColor = True
        '
        'dbTblFieldGrpLHS
        '
        Me.dbTblFieldGrpLHS.Location = New System.Drawing.Point(4, 28)
        Me.dbTblFieldGrpLHS.Name = "dbTblFieldGrpLHS"
        Me.dbTblFieldGrpLHS.Size = New System.Drawing.Size(223, 110)
        Me.dbTblFieldGrpLHS.TabIndex = 2
        '
        'FilterClauseEditor
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 15)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(798, 416)
        Me.Controls.Add(Me.InfoTip1)
        Me.Controls.Add(Me.dbTblFieldGrpLHS)
        Me.Controls.Add(Me.btnVideo)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.cbCmpDFKA)
        Me.Controls.Add(Me.cbIgnoreBlankStr)
        Me.Controls.Add(Me.btnHelp)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.cmbOperator)
        Me.Controls.Add(Me.lblOperator)
        Me.Controls.Add(Me.lblTableViewQueryLabel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FilterClauseEditor"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Add/Edit WHERE Clause"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

#End Region

End Class
End Namespace
