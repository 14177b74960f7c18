Namespace DesignerUI

Partial Class AssemblyInfoStep
    Inherits TSWizards.BaseStep

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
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
        Me.infoTipVersion = New GalvaVik.DesignerUI.InfoTip
        Me.pnlStepDescription.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblStepDescription
        '
        Me.lblStepDescription.Size = New System.Drawing.Size(565, 20)
        Me.lblStepDescription.Text = "Update your application’s assembly information."
        '
        'lblProduct
        '
        Me.lblProduct.Location = New System.Drawing.Point(20, 55)
        Me.lblProduct.Name = "lblProduct"
        Me.lblProduct.Size = New System.Drawing.Size(139, 28)
        Me.lblProduct.TabIndex = 1
        Me.lblProduct.Text = "&Product name:"
        Me.lblProduct.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblProduct.AutoSize = True
        '
        'lblVersion
        '
        Me.lblVersion.Location = New System.Drawing.Point(20, 78)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Size = New System.Drawing.Size(139, 28)
        Me.lblVersion.TabIndex = 3
        Me.lblVersion.Text = "&Version:"
        Me.lblVersion.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblVersion.AutoSize = True
        '
        'lblCompany
        '
        Me.lblCompany.Location = New System.Drawing.Point(20, 101)
        Me.lblCompany.Name = "lblCompany"
        Me.lblCompany.Size = New System.Drawing.Size(139, 28)
        Me.lblCompany.TabIndex = 5
        Me.lblCompany.Text = "&Company name:"
        Me.lblCompany.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblCompany.AutoSize = True
        '
        'lblDescription
        '
        Me.lblDescription.Location = New System.Drawing.Point(20, 124)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Size = New System.Drawing.Size(139, 28)
        Me.lblDescription.TabIndex = 7
        Me.lblDescription.Text = "Product &description:"
        Me.lblDescription.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblDescription.AutoSize = True
        '
        'lblCopyright
        '
        Me.lblCopyright.Location = New System.Drawing.Point(20, 147)
        Me.lblCopyright.Name = "lblCopyright"
        Me.lblCopyright.Size = New System.Drawing.Size(139, 28)
        Me.lblCopyright.TabIndex = 9
        Me.lblCopyright.Text = "Copy&right:"
        Me.lblCopyright.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblCopyright.AutoSize = True
        '
        'lblTrademark
        '
        Me.lblTrademark.Location = New System.Drawing.Point(20, 170)
        Me.lblTrademark.Name = "lblTrademark"
        Me.lblTrademark.Size = New System.Drawing.Size(139, 28)
        Me.lblTrademark.TabIndex = 11
        Me.lblTrademark.Text = "&Trademark:"
        Me.lblTrademark.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblTrademark.AutoSize = True
        '
        'tbxProduct
        '
        Me.tbxProduct.Location = New System.Drawing.Point(167, 55)
        Me.tbxProduct.Name = "tbxProduct"
        Me.tbxProduct.Size = New System.Drawing.Size(451, 22)
        Me.tbxProduct.TabIndex = 2
        '
        'tbxVersion
        '
        Me.tbxVersion.Location = New System.Drawing.Point(167, 78)
        Me.tbxVersion.Name = "tbxVersion"
        Me.tbxVersion.Size = New System.Drawing.Size(105, 22)
        Me.tbxVersion.TabIndex = 4
        '
        'tbxCompany
        '
        Me.tbxCompany.Location = New System.Drawing.Point(167, 101)
        Me.tbxCompany.Name = "tbxCompany"
        Me.tbxCompany.Size = New System.Drawing.Size(451, 22)
        Me.tbxCompany.TabIndex = 6
        '
        'tbxDescription
        '
        Me.tbxDescription.Location = New System.Drawing.Point(167, 124)
        Me.tbxDescription.Name = "tbxDescription"
        Me.tbxDescription.Size = New System.Drawing.Size(451, 22)
        Me.tbxDescription.TabIndex = 8
        '
        'tbxCopyright
        '
        Me.tbxCopyright.Location = New System.Drawing.Point(167, 147)
        Me.tbxCopyright.Name = "tbxCopyright"
        Me.tbxCopyright.Size = New System.Drawing.Size(451, 22)
        Me.tbxCopyright.TabIndex = 10
        '
        'tbxTrademark
        '
        Me.tbxTrademark.Location = New System.Drawing.Point(167, 170)
        Me.tbxTrademark.Name = "tbxTrademark"
        Me.tbxTrademark.Size = New System.Drawing.Size(451, 22)
        Me.tbxTrademark.TabIndex = 12
        '
        'infoTipVersion
        '
        Me.infoTipVersion.Location = New System.Drawing.Point(296, 78)
        Me.infoTipVersion.Name = "infoTipVersion"
        Me.infoTipVersion.Size = New System.Drawing.Size(16, 16)
        Me.infoTipVersion.TabIndex = 44
        Me.infoTipVersion.TabStop = False
        '
        'AssemblyInfoStep
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.lblTrademark)
        Me.Controls.Add(Me.tbxDescription)
        Me.Controls.Add(Me.tbxCompany)
        Me.Controls.Add(Me.tbxCopyright)
        Me.Controls.Add(Me.tbxTrademark)
        Me.Controls.Add(Me.lblCopyright)
        Me.Controls.Add(Me.tbxProduct)
        Me.Controls.Add(Me.lblDescription)
        Me.Controls.Add(Me.lblProduct)
        Me.Controls.Add(Me.lblVersion)
        Me.Controls.Add(Me.tbxVersion)
        Me.Controls.Add(Me.lblCompany)
        Me.Controls.Add(Me.infoTipVersion)
        Me.Name = "AssemblyInfoStep"
        Me.Size = New System.Drawing.Size(771, 505)
        Me.StepDescription = "Update your application’s assembly information."
        Me.Controls.SetChildIndex(Me.infoTipVersion, 0)
        Me.Controls.SetChildIndex(Me.lblCompany, 0)
        Me.Controls.SetChildIndex(Me.tbxVersion, 0)
        Me.Controls.SetChildIndex(Me.lblVersion, 0)
        Me.Controls.SetChildIndex(Me.lblProduct, 0)
        Me.Controls.SetChildIndex(Me.lblDescription, 0)
        Me.Controls.SetChildIndex(Me.tbxProduct, 0)
        Me.Controls.SetChildIndex(Me.lblCopyright, 0)
        Me.Controls.SetChildIndex(Me.tbxTrademark, 0)
        Me.Controls.SetChildIndex(Me.tbxCopyright, 0)
        Me.Controls.SetChildIndex(Me.tbxCompany, 0)
        Me.Controls.SetChildIndex(Me.tbxDescription, 0)
        Me.Controls.SetChildIndex(Me.lblTrademark, 0)
        Me.Controls.SetChildIndex(Me.pnlStepDescription, 0)
        Me.pnlStepDescription.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents lblProduct As System.Windows.Forms.Label
    Private WithEvents lblVersion As System.Windows.Forms.Label
    Private WithEvents lblCompany As System.Windows.Forms.Label
    Private WithEvents lblDescription As System.Windows.Forms.Label
    Private WithEvents lblCopyright As System.Windows.Forms.Label
    Private WithEvents lblTrademark As System.Windows.Forms.Label
    Private WithEvents tbxProduct As System.Windows.Forms.TextBox
    Private WithEvents tbxVersion As System.Windows.Forms.TextBox
    Private WithEvents tbxCompany As System.Windows.Forms.TextBox
    Private WithEvents tbxDescription As System.Windows.Forms.TextBox
    Private WithEvents tbxCopyright As System.Windows.Forms.TextBox
    Private WithEvents tbxTrademark As System.Windows.Forms.TextBox
    Private WithEvents infoTipVersion As GalvaVik.DesignerUI.InfoTip
End Class

End Namespace
