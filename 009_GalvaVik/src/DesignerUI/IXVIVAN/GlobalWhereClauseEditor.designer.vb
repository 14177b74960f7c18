Namespace DesignerUI.IXVIVAN
	Partial Class GlobalWhereClauseEditor
		Inherits System.Windows.Forms.Form

        'Form overrides dispose to clean up the component list.
        Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
            MyBase.Dispose(disposing)
        End Sub

        Private components As System.ComponentModel.IContainer

        Friend WithEvents lblFormula As System.Windows.Forms.Label
        Friend WithEvents btnVideo As System.Windows.Forms.Button
        Friend WithEvents btnHelp As System.Windows.Forms.Button
        Friend WithEvents cbCmpDFKA As System.Windows.Forms.CheckBox
        Friend WithEvents cbIgnoreBlankStr As System.Windows.Forms.CheckBox
        Friend WithEvents cmbColumnName As System.Windows.Forms.ComboBox
        Friend WithEvents lstOperator As System.Windows.Forms.ListBox
        Friend WithEvents lblColumnName As System.Windows.Forms.Label
        Friend WithEvents lblOperator As System.Windows.Forms.Label
        Friend WithEvents cmbOperator As System.Windows.Forms.ComboBox
        Friend WithEvents Panel1 As System.Windows.Forms.Panel
        Friend WithEvents txtFormula As System.Windows.Forms.TextBox
        Friend WithEvents btnOK As System.Windows.Forms.Button
        Friend WithEvents btnCancel As System.Windows.Forms.Button
        Friend WithEvents lblHelpLink As System.Windows.Forms.LinkLabel

        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(GlobalWhereClauseEditor))
            Me.lblColumnName = New System.Windows.Forms.Label()
            Me.lblOperator = New System.Windows.Forms.Label()
            Me.cmbOperator = New System.Windows.Forms.ComboBox()
            Me.Panel1 = New System.Windows.Forms.Panel()
            Me.lblFormula = New System.Windows.Forms.Label()
            Me.txtFormula = New System.Windows.Forms.TextBox()
            Me.lblHelpLink = New System.Windows.Forms.LinkLabel()
            Me.btnOK = New System.Windows.Forms.Button()
            Me.btnCancel = New System.Windows.Forms.Button()
            Me.btnVideo = New System.Windows.Forms.Button()
            Me.btnHelp = New System.Windows.Forms.Button()
            Me.cbCmpDFKA = New System.Windows.Forms.CheckBox()
            Me.cbIgnoreBlankStr = New System.Windows.Forms.CheckBox()
            Me.cmbColumnName = New System.Windows.Forms.ComboBox()
            Me.lstOperator = New System.Windows.Forms.ListBox()
            Me.Panel1.SuspendLayout()
            Me.SuspendLayout()
            '
            'lblColumnName
            '
            Me.lblColumnName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.lblColumnName.Location = New System.Drawing.Point(20, 20)
            Me.lblColumnName.Name = "lblColumnName"
            Me.lblColumnName.Size = New System.Drawing.Size(117, 15)
            Me.lblColumnName.TabIndex = 1
            Me.lblColumnName.Text = "&Field:"
            Me.lblColumnName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            '
            'lblOperator
            '
            Me.lblOperator.AutoSize = True
            Me.lblOperator.Location = New System.Drawing.Point(259, 20)
            Me.lblOperator.Name = "lblOperator"
            Me.lblOperator.Size = New System.Drawing.Size(51, 13)
            Me.lblOperator.TabIndex = 3
            Me.lblOperator.Text = "&Operator:"
            Me.lblOperator.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            '
            'cmbOperator
            '
            Me.cmbOperator.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
            Me.cmbOperator.Location = New System.Drawing.Point(262, 39)
            Me.cmbOperator.MaxDropDownItems = 22
            Me.cmbOperator.Name = "cmbOperator"
            Me.cmbOperator.Size = New System.Drawing.Size(159, 21)
            Me.cmbOperator.TabIndex = 4
            Me.cmbOperator.Visible = False
            '
            'Panel1
            '
            Me.Panel1.Controls.Add(Me.lblFormula)
            Me.Panel1.Controls.Add(Me.txtFormula)
            Me.Panel1.Controls.Add(Me.lblHelpLink)
            Me.Panel1.Location = New System.Drawing.Point(441, 12)
            Me.Panel1.Name = "Panel1"
            Me.Panel1.Size = New System.Drawing.Size(352, 196)
            Me.Panel1.TabIndex = 100
            '
            'lblFormula
            '
            Me.lblFormula.AutoSize = True
            Me.lblFormula.Location = New System.Drawing.Point(10, 7)
            Me.lblFormula.Name = "lblFormula"
            Me.lblFormula.Size = New System.Drawing.Size(47, 13)
            Me.lblFormula.TabIndex = 5
            Me.lblFormula.Text = "For&mula:"
            Me.lblFormula.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            '
            'txtFormula
            '
            Me.txtFormula.Location = New System.Drawing.Point(13, 27)
            Me.txtFormula.Multiline = True
            Me.txtFormula.Name = "txtFormula"
            Me.txtFormula.ScrollBars = System.Windows.Forms.ScrollBars.Both
            Me.txtFormula.Size = New System.Drawing.Size(332, 152)
            Me.txtFormula.TabIndex = 6
            '
            'lblHelpLink
            '
            Me.lblHelpLink.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.lblHelpLink.AutoSize = True
            Me.lblHelpLink.LinkArea = New System.Windows.Forms.LinkArea(32, 4)
            Me.lblHelpLink.Location = New System.Drawing.Point(180, 8)
            Me.lblHelpLink.Name = "lblHelpLink"
            Me.lblHelpLink.Size = New System.Drawing.Size(165, 17)
            Me.lblHelpLink.TabIndex = 7
            Me.lblHelpLink.TabStop = True
            Me.lblHelpLink.Text = "Right-click for function list.  Help"
            Me.lblHelpLink.UseCompatibleTextRendering = True
            '
            'btnOK
            '
            Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System
            Me.btnOK.Location = New System.Drawing.Point(454, 314)
            Me.btnOK.Name = "btnOK"
            Me.btnOK.Size = New System.Drawing.Size(81, 26)
            Me.btnOK.TabIndex = 9
            Me.btnOK.Text = "OK"
            '
            'btnCancel
            '
            Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
            Me.btnCancel.Location = New System.Drawing.Point(541, 314)
            Me.btnCancel.Name = "btnCancel"
            Me.btnCancel.Size = New System.Drawing.Size(81, 26)
            Me.btnCancel.TabIndex = 10
            Me.btnCancel.Text = "Cancel"
            '
            'btnVideo
            '
            Me.btnVideo.FlatStyle = System.Windows.Forms.FlatStyle.System
            Me.btnVideo.Location = New System.Drawing.Point(715, 314)
            Me.btnVideo.Name = "btnVideo"
            Me.btnVideo.Size = New System.Drawing.Size(81, 26)
            Me.btnVideo.TabIndex = 12
            Me.btnVideo.Text = "Video Demo"
            '
            'btnHelp
            '
            Me.btnHelp.FlatStyle = System.Windows.Forms.FlatStyle.System
            Me.btnHelp.Location = New System.Drawing.Point(628, 314)
            Me.btnHelp.Name = "btnHelp"
            Me.btnHelp.Size = New System.Drawing.Size(81, 26)
            Me.btnHelp.TabIndex = 11
            Me.btnHelp.Text = "Help"
            '
            'cbCmpDFKA
            '
            Me.cbCmpDFKA.AutoSize = True
            Me.cbCmpDFKA.Location = New System.Drawing.Point(454, 246)
            Me.cbCmpDFKA.Name = "cbCmpDFKA"
            Me.cbCmpDFKA.Size = New System.Drawing.Size(230, 17)
            Me.cbCmpDFKA.TabIndex = 8
            Me.cbCmpDFKA.Text = "&Compare with Display Foreign Key As value"
            Me.cbCmpDFKA.UseVisualStyleBackColor = True
            '
            'cbIgnoreBlankStr
            '
            Me.cbIgnoreBlankStr.AutoSize = True
            Me.cbIgnoreBlankStr.Location = New System.Drawing.Point(454, 214)
            Me.cbIgnoreBlankStr.Name = "cbIgnoreBlankStr"
            Me.cbIgnoreBlankStr.Size = New System.Drawing.Size(306, 17)
            Me.cbIgnoreBlankStr.TabIndex = 7
            Me.cbIgnoreBlankStr.Text = "&Ignore WHERE clause if formula evaluates to a blank string"
            Me.cbIgnoreBlankStr.UseVisualStyleBackColor = True
            '
            'cmbColumnName
            '
            Me.cmbColumnName.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
            Me.cmbColumnName.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
            Me.cmbColumnName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
            Me.cmbColumnName.FormattingEnabled = True
            Me.cmbColumnName.Location = New System.Drawing.Point(23, 39)
            Me.cmbColumnName.MaxDropDownItems = 20
            Me.cmbColumnName.Name = "cmbColumnName"
            Me.cmbColumnName.Size = New System.Drawing.Size(202, 21)
            Me.cmbColumnName.TabIndex = 2
            '
            'lstOperator
            '
            Me.lstOperator.FormattingEnabled = True
            Me.lstOperator.Location = New System.Drawing.Point(262, 39)
            Me.lstOperator.Name = "lstOperator"
            Me.lstOperator.Size = New System.Drawing.Size(159, 56)
            Me.lstOperator.TabIndex = 4
            Me.lstOperator.Visible = False
            '
            'GlobalWhereClauseEditor
            '
            Me.AcceptButton = Me.btnOK
            Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
            Me.CancelButton = Me.btnCancel
            Me.ClientSize = New System.Drawing.Size(805, 360)
            Me.Controls.Add(Me.cbCmpDFKA)
            Me.Controls.Add(Me.lstOperator)
            Me.Controls.Add(Me.cmbColumnName)
            Me.Controls.Add(Me.cbIgnoreBlankStr)
            Me.Controls.Add(Me.btnVideo)
            Me.Controls.Add(Me.Panel1)
            Me.Controls.Add(Me.btnHelp)
            Me.Controls.Add(Me.btnCancel)
            Me.Controls.Add(Me.btnOK)
            Me.Controls.Add(Me.cmbOperator)
            Me.Controls.Add(Me.lblOperator)
            Me.Controls.Add(Me.lblColumnName)
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
            Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.Name = "GlobalWhereClauseEditor"
            Me.ShowInTaskbar = False
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
            Me.Text = "Global WHERE Clause"
            Me.Panel1.ResumeLayout(False)
            Me.Panel1.PerformLayout()
            Me.ResumeLayout(False)
            Me.PerformLayout()
        End Sub
    End Class
End Namespace
