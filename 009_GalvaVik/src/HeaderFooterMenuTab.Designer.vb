Partial Class HeaderFooterMenuTab
    Inherits BaseToolBoxTab

    Private Sub InitializeComponent()
        Me.Location = New System.Drawing.Point(0, 22)
        Name = "Header, Footer && Menu"
        Padding = New Padding(0) ' we need the tree view to take the entire space of the tab

        TabIndex = 1
        Text = "Headers, Footers && Menus"
        Me.trFields = New TreeView
        Me.trFields.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.trFields.Dock = DockStyle.Fill
        Me.trFields.LineColor = System.Drawing.Color.Empty
        Me.trFields.Location = New System.Drawing.Point(0, 0)
        Me.trFields.Name = "trFields"
        Me.trFields.TabIndex = 0
        Me.Controls.Add(trFields)


    End Sub

End Class
