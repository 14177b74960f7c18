Namespace DesignerUI
Partial Class AssemblyInfoDialog
    Inherits System.Windows.Forms.Form

    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents lblProduct As System.Windows.Forms.Label
    Friend WithEvents lblVersion As System.Windows.Forms.Label
    Friend WithEvents lblCompany As System.Windows.Forms.Label
    Friend WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents lblCopyright As System.Windows.Forms.Label
    Friend WithEvents lblTrademark As System.Windows.Forms.Label
    Friend WithEvents tbxProduct As System.Windows.Forms.TextBox
    Friend WithEvents tbxVersion As System.Windows.Forms.TextBox
    Friend WithEvents tbxCompany As System.Windows.Forms.TextBox
    Friend WithEvents tbxDescription As System.Windows.Forms.TextBox
    Friend WithEvents tbxCopyright As System.Windows.Forms.TextBox
    Friend WithEvents tbxTrademark As System.Windows.Forms.TextBox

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
    Friend WithEvents lblInstructions As System.Windows.Forms.Label
    Friend WithEvents infoTipVersion As InfoTip

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnHelp As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AssemblyInfoDialog))
        Me.lblInstructions = New System.Windows.Forms.Label
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnHelp = New System.Windows.Forms.Button
        Me.btnOk = New System.Windows.Forms.Button
        Me.lblProduct = New System.Windows.Forms.Label
        Me.lblVersion = New System.Windows.Forms.Label
        Me.lblCompany = New System.Windows.Forms.Label
        Me.lblDescription = New System.Windows.Forms.Label
        Me.lblCopyright = New System.Windows.Forms.Label
        Me.lblTrademark = New System.Windows.Forms.Label
        Me.tbxProduct = New System.Windows.Forms.TextBox
        Me.tbxVersion = New System.Windows.Forms.TextBox
        Me.tbxCompany = New System.Windows.Forms.TextBox
        Me.tbxDescription = New System.Windows.Forms.TextBox
        Me.tbxCopyright = New System.Windows.Forms.TextBox
        Me.tbxTrademark = New System.Windows.Forms.TextBox
        Me.SuspendLayout()
        '
        'lblInstructions
        '
        Me.lblInstructions.Location = New System.Drawing.Point(10, 9)
        Me.lblInstructions.Name = "lblInstructions"
        Me.lblInstructions.Size = New System.Drawing.Size(432, 78)
        Me.lblInstructions.TabIndex = 0
        Me.lblInstructions.Text = "Modify your application's assembly information. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "This may also be done by editing y" & _
            "our application's AssemblyInfo <name> file."
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(256, 294)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(90, 27)
        Me.btnCancel.TabIndex = 14
        Me.btnCancel.Text = "Cancel"
        '
        'btnHelp
        '
        Me.btnHelp.Location = New System.Drawing.Point(352, 294)
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Size = New System.Drawing.Size(90, 27)
        Me.btnHelp.TabIndex = 15
        Me.btnHelp.Text = "Help"
        '
        'btnOk
        '
        Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOk.Location = New System.Drawing.Point(158, 294)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(90, 27)
        Me.btnOk.TabIndex = 13
        Me.btnOk.Text = "OK"
        Me.btnOk.UseVisualStyleBackColor = True
        '
        'lblProduct
        '
        Me.lblProduct.Location = New System.Drawing.Point(9, 91)
        Me.lblProduct.Name = "lblProduct"
        Me.lblProduct.Size = New System.Drawing.Size(125, 26)
        Me.lblProduct.TabIndex = 1
        Me.lblProduct.Text = "&Product name:"
        Me.lblProduct.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblVersion
        '
        Me.lblVersion.Location = New System.Drawing.Point(9, 126)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Size = New System.Drawing.Size(125, 27)
        Me.lblVersion.TabIndex = 3
        Me.lblVersion.Text = "&Version:"
        Me.lblVersion.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblCompany
        '
        Me.lblCompany.Location = New System.Drawing.Point(9, 157)
        Me.lblCompany.Name = "lblCompany"
        Me.lblCompany.Size = New System.Drawing.Size(125, 27)
        Me.lblCompany.TabIndex = 5
        Me.lblCompany.Text = "Company &name:"
        Me.lblCompany.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblDescription
        '
        Me.lblDescription.Location = New System.Drawing.Point(9, 188)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Size = New System.Drawing.Size(137, 26)
        Me.lblDescription.TabIndex = 7
        Me.lblDescription.Text = "Product &description:"
        Me.lblDescription.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblCopyright
        '
        Me.lblCopyright.Location = New System.Drawing.Point(9, 218)
        Me.lblCopyright.Name = "lblCopyright"
        Me.lblCopyright.Size = New System.Drawing.Size(125, 27)
        Me.lblCopyright.TabIndex = 9
        Me.lblCopyright.Text = "Copy&right:"
        Me.lblCopyright.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblTrademark
        '
        Me.lblTrademark.Location = New System.Drawing.Point(9, 249)
        Me.lblTrademark.Name = "lblTrademark"
        Me.lblTrademark.Size = New System.Drawing.Size(125, 27)
        Me.lblTrademark.TabIndex = 11
        Me.lblTrademark.Text = "&Trademark:"
        Me.lblTrademark.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tbxProduct
        '
        Me.tbxProduct.Location = New System.Drawing.Point(140, 95)
        Me.tbxProduct.Name = "tbxProduct"
        Me.tbxProduct.Size = New System.Drawing.Size(295, 22)
        Me.tbxProduct.TabIndex = 2
        '
        'tbxVersion
        '
        Me.tbxVersion.Location = New System.Drawing.Point(140, 126)
        Me.tbxVersion.Name = "tbxVersion"
        Me.tbxVersion.Size = New System.Drawing.Size(96, 22)
        Me.tbxVersion.TabIndex = 4
        InitializaInfoTip()
        '
        'tbxCompany
        '
        Me.tbxCompany.Location = New System.Drawing.Point(140, 157)
        Me.tbxCompany.Name = "tbxCompany"
        Me.tbxCompany.Size = New System.Drawing.Size(295, 22)
        Me.tbxCompany.TabIndex = 6
        '
        'tbxDescription
        '
        Me.tbxDescription.Location = New System.Drawing.Point(140, 188)
        Me.tbxDescription.Name = "tbxDescription"
        Me.tbxDescription.Size = New System.Drawing.Size(295, 22)
        Me.tbxDescription.TabIndex = 8
        '
        'tbxCopyright
        '
        Me.tbxCopyright.Location = New System.Drawing.Point(140, 218)
        Me.tbxCopyright.Name = "tbxCopyright"
        Me.tbxCopyright.Size = New System.Drawing.Size(295, 22)
        Me.tbxCopyright.TabIndex = 10
        '
        'tbxTrademark
        '
        Me.tbxTrademark.Location = New System.Drawing.Point(140, 249)
        Me.tbxTrademark.Name = "tbxTrademark"
        Me.tbxTrademark.Size = New System.Drawing.Size(295, 22)
        Me.tbxTrademark.TabIndex = 12
        '
        'AssemblyInfoDialog
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 15)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(447, 327)
        Me.Controls.Add(Me.tbxTrademark)
        Me.Controls.Add(Me.tbxCopyright)
        Me.Controls.Add(Me.tbxDescription)
        Me.Controls.Add(Me.tbxCompany)
        Me.Controls.Add(Me.tbxVersion)
        Me.Controls.Add(Me.tbxProduct)
        Me.Controls.Add(Me.lblTrademark)
        Me.Controls.Add(Me.lblCopyright)
        Me.Controls.Add(Me.lblDescription)
        Me.Controls.Add(Me.lblCompany)
        Me.Controls.Add(Me.lblVersion)
        Me.Controls.Add(Me.lblProduct)
        Me.Controls.Add(Me.btnOk)
        Me.Controls.Add(Me.btnHelp)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.lblInstructions)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AssemblyInfoDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Assembly Information"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
End Namespace
