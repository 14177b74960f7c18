Partial Class NoObjectTab
    Inherits BaseToolBoxTab

    Friend WithEvents lblNoObject As System.Windows.Forms.Label

    Private Sub InitializeComponent()
        Me.lblNoObject = New System.Windows.Forms.Label()
        '
        'lblNoObject
        '
        Me.lblNoObject.Location = New System.Drawing.Point(6, 70)
        Me.lblNoObject.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right
        Me.lblNoObject.Name = "NoObject"
        Me.lblNoObject.Text = "There is no objects to drag and drop into this page object."
        Me.lblNoObject.Size = New System.Drawing.Size(230, 100)
        Me.lblNoObject.TabIndex = 6
        '
        'm_tabNoObject
        '
        Me.Location = New System.Drawing.Point(4, 22)
        Me.Name = "NoObject"
        Me.Size = New System.Drawing.Size(242, 582)
        Me.Controls.Add(Me.lblNoObject)
        Me.TabIndex = 4
        Me.Text = "NoObject"
    End Sub

End Class
