Namespace DesignerUI
Partial Class ProximityEditor

    Inherits System.Windows.Forms.Form

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ProximityEditor))
        Me.lblRadius = New System.Windows.Forms.Label
        Me.lblOrigin = New System.Windows.Forms.Label
        Me.txtOriginFormula = New System.Windows.Forms.TextBox
        Me.lblHelpLink = New System.Windows.Forms.LinkLabel
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnHelp = New System.Windows.Forms.Button
        Me.btnVideo = New System.Windows.Forms.Button
        Me.txtRadiusFormula = New System.Windows.Forms.TextBox
        Me.InfoTip1 = New InfoTip
        Me.SuspendLayout()
        '
        'lblOrigin
        '
        Me.lblOrigin.AutoSize = True
        Me.lblOrigin.Location = New System.Drawing.Point(18, 14)
        Me.lblOrigin.Name = "lblOrigin"
        Me.lblOrigin.Size = New System.Drawing.Size(51, 13)
        Me.lblOrigin.TabIndex = 1
        Me.lblOrigin.Text = "&Origin:"
        Me.lblOrigin.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtOriginFormula
        '
        Me.txtOriginFormula.Location = New System.Drawing.Point(18, 31)
        Me.txtOriginFormula.Multiline = True
        Me.txtOriginFormula.Name = "txtOriginFormula"
        Me.txtOriginFormula.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtOriginFormula.Size = New System.Drawing.Size(267, 104)
        Me.txtOriginFormula.TabIndex = 2
        '
        'lblRadius
        '
        Me.lblRadius.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRadius.Location = New System.Drawing.Point(300, 14)
        Me.lblRadius.Name = "lblRadius"
        Me.lblRadius.Size = New System.Drawing.Size(217, 15)
        Me.lblRadius.TabIndex = 3
        Me.lblRadius.Text = "Radius (miles):"
        Me.lblRadius.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtRadiusFormula
        '
        Me.txtRadiusFormula.Location = New System.Drawing.Point(300, 31)
        Me.txtRadiusFormula.Multiline = True
        Me.txtRadiusFormula.Name = "txtRadiusFormula"
        Me.txtRadiusFormula.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtRadiusFormula.Size = New System.Drawing.Size(267, 104)
        Me.txtRadiusFormula.TabIndex = 4
        '
        'lblHelpLink
        '
        Me.lblHelpLink.AutoSize = True
        Me.lblHelpLink.LinkArea = New System.Windows.Forms.LinkArea(32, 4)
        Me.lblHelpLink.Location = New System.Drawing.Point(18, 147)
        Me.lblHelpLink.Name = "lblHelpLink"
        Me.lblHelpLink.Size = New System.Drawing.Size(165, 17)
        Me.lblHelpLink.TabIndex = 6
        Me.lblHelpLink.TabStop = True
        Me.lblHelpLink.Text = "Right-click for function list.  Help"
        Me.lblHelpLink.UseCompatibleTextRendering = True
        '
        'btnOK
        '
        Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOK.Location = New System.Drawing.Point(254, 172)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 22)
        Me.btnOK.TabIndex = 11
        Me.btnOK.Text = "OK"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(334, 172)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 22)
        Me.btnCancel.TabIndex = 12
        Me.btnCancel.Text = "Cancel"
        '
        'btnHelp
        '
        Me.btnHelp.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnHelp.Location = New System.Drawing.Point(414, 172)
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Size = New System.Drawing.Size(75, 22)
        Me.btnHelp.TabIndex = 13
        Me.btnHelp.Text = "Help"
        '
        'btnVideo
        '
        Me.btnVideo.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnVideo.Location = New System.Drawing.Point(494, 172)
        Me.btnVideo.Name = "btnVideo"
        Me.btnVideo.Size = New System.Drawing.Size(75, 22)
        Me.btnVideo.TabIndex = 14
        Me.btnVideo.Text = "Video Demo"
        '
        'ProximityEditor
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(589, 207)
        Me.Controls.Add(Me.txtRadiusFormula)
        Me.Controls.Add(Me.lblHelpLink)
        Me.Controls.Add(Me.txtOriginFormula)
        Me.Controls.Add(Me.InfoTip1)
        Me.Controls.Add(Me.btnVideo)
        Me.Controls.Add(Me.btnHelp)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.lblOrigin)
        Me.Controls.Add(Me.lblRadius)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ProximityEditor"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Add Geographic Proximity Clause"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents InfoTip1 As InfoTip
    Friend WithEvents lblRadius As System.Windows.Forms.Label
    Friend WithEvents lblOrigin As System.Windows.Forms.Label
    Friend WithEvents txtOriginFormula As System.Windows.Forms.TextBox
    Friend WithEvents txtRadiusFormula As System.Windows.Forms.TextBox
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnHelp As System.Windows.Forms.Button
    Friend WithEvents btnVideo As System.Windows.Forms.Button
    Friend WithEvents lblHelpLink As System.Windows.Forms.LinkLabel

End Class
End Namespace
