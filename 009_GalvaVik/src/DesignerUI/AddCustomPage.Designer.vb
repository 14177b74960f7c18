Namespace DesignerUI
    Partial Class AddCustomPage
        Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

        'Clean up any resources being used.
        Protected Overloads Overrides Sub Dispose(ByVal disposing As [Boolean])
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
            MyBase.Dispose(disposing)
        End Sub

        'Required by the Windows Form Designer
        Private components As System.ComponentModel.IContainer

        '   Note: The following procedure is required by the Windows Form Designer
        '   It can be modified using the Windows Form Designer.  
        '   Do not modify it using the code editor.
        Friend WithEvents lblDescription As System.Windows.Forms.Label
        Friend WithEvents lblAspx As System.Windows.Forms.Label
        Friend WithEvents tbxPageName As System.Windows.Forms.TextBox
        Friend WithEvents btnBrowseFolder As System.Windows.Forms.Button
        Friend WithEvents tbxPageFolder As System.Windows.Forms.TextBox
        Friend WithEvents lblPageFolder As System.Windows.Forms.Label
        Friend WithEvents lblPageName As System.Windows.Forms.Label
        Friend WithEvents btnOk As System.Windows.Forms.Button
        Friend WithEvents btnCancel As System.Windows.Forms.Button
        Friend WithEvents pnlTemplatesSelection As System.Windows.Forms.Panel
        Friend WithEvents btnHelp As System.Windows.Forms.Button

        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
            Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(AddCustomPage))
            Me.lblDescription = New System.Windows.Forms.Label
            Me.lblAspx = New System.Windows.Forms.Label
            Me.tbxPageName = New System.Windows.Forms.TextBox
            Me.btnBrowseFolder = New System.Windows.Forms.Button
            Me.tbxPageFolder = New System.Windows.Forms.TextBox
            Me.lblPageFolder = New System.Windows.Forms.Label
            Me.lblPageName = New System.Windows.Forms.Label
            Me.btnOk = New System.Windows.Forms.Button
            Me.btnCancel = New System.Windows.Forms.Button
            Me.pnlTemplatesSelection = New System.Windows.Forms.Panel
            Me.btnHelp = New System.Windows.Forms.Button
            Me.SuspendLayout()
            '
            'lblDescription
            '
            Me.lblDescription.Location = New System.Drawing.Point(8, 8)
            Me.lblDescription.Name = "lblDescription"
            Me.lblDescription.Size = New System.Drawing.Size(336, 23)
            Me.lblDescription.TabIndex = 1
            Me.lblDescription.Text = "Select the page &type to create. (Ctrl+Letter to search by name)"
            '
            'lblAspx
            '
            Me.lblAspx.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
            Me.lblAspx.Location = New System.Drawing.Point(216, 414)
            Me.lblAspx.Name = "lblAspx"
            Me.lblAspx.Size = New System.Drawing.Size(32, 23)
            Me.lblAspx.TabIndex = 5
            Me.lblAspx.Text = ".aspx"
            Me.lblAspx.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            '
            'tbxPageName
            '
            Me.tbxPageName.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
            Me.tbxPageName.Location = New System.Drawing.Point(96, 416)
            Me.tbxPageName.Name = "tbxPageName"
            Me.tbxPageName.Size = New System.Drawing.Size(120, 20)
            Me.tbxPageName.TabIndex = 4
            Me.tbxPageName.Text = ""
            '
            'btnBrowseFolder
            '
            Me.btnBrowseFolder.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
            Me.btnBrowseFolder.FlatStyle = System.Windows.Forms.FlatStyle.System
            Me.btnBrowseFolder.Location = New System.Drawing.Point(488, 440)
            Me.btnBrowseFolder.Name = "btnBrowseFolder"
            Me.btnBrowseFolder.Size = New System.Drawing.Size(80, 23)
            Me.btnBrowseFolder.TabIndex = 8
            Me.btnBrowseFolder.Text = "B&rowse..."
            '
            'tbxPageFolder
            '
            Me.tbxPageFolder.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
            Me.tbxPageFolder.Location = New System.Drawing.Point(96, 440)
            Me.tbxPageFolder.Name = "tbxPageFolder"
            Me.tbxPageFolder.Size = New System.Drawing.Size(384, 20)
            Me.tbxPageFolder.TabIndex = 7
            Me.tbxPageFolder.Text = ""
            '
            'lblPageFolder
            '
            Me.lblPageFolder.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
            Me.lblPageFolder.Location = New System.Drawing.Point(16, 438)
            Me.lblPageFolder.Name = "lblPageFolder"
            Me.lblPageFolder.Size = New System.Drawing.Size(80, 23)
            Me.lblPageFolder.TabIndex = 6
            Me.lblPageFolder.Text = "Page &folder:"
            Me.lblPageFolder.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            '
            'lblPageName
            '
            Me.lblPageName.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
            Me.lblPageName.Location = New System.Drawing.Point(16, 414)
            Me.lblPageName.Name = "lblPageName"
            Me.lblPageName.Size = New System.Drawing.Size(80, 23)
            Me.lblPageName.TabIndex = 3
            Me.lblPageName.Text = "Page &name:"
            Me.lblPageName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            '
            'btnOk
            '
            Me.btnOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.System
            Me.btnOk.Location = New System.Drawing.Point(320, 472)
            Me.btnOk.Name = "btnOk"
            Me.btnOk.Size = New System.Drawing.Size(80, 23)
            Me.btnOk.TabIndex = 20
            Me.btnOk.Text = "OK"
            '
            'btnCancel
            '
            Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
            Me.btnCancel.Location = New System.Drawing.Point(408, 472)
            Me.btnCancel.Name = "btnCancel"
            Me.btnCancel.TabIndex = 21
            Me.btnCancel.Text = "Cancel"
            '
            'pnlTemplatesSelection
            '
            Me.pnlTemplatesSelection.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                        Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.pnlTemplatesSelection.AutoScroll = True
            Me.pnlTemplatesSelection.BackColor = System.Drawing.SystemColors.Control
            Me.pnlTemplatesSelection.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
            Me.pnlTemplatesSelection.Location = New System.Drawing.Point(8, 27)
            Me.pnlTemplatesSelection.Name = "pnlTemplatesSelection"
            Me.pnlTemplatesSelection.Size = New System.Drawing.Size(560, 381)
            Me.pnlTemplatesSelection.TabIndex = 2
            Me.pnlTemplatesSelection.TabStop = True
            '
            'btnHelp
            '
            Me.btnHelp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.btnHelp.FlatStyle = System.Windows.Forms.FlatStyle.System
            Me.btnHelp.Location = New System.Drawing.Point(488, 472)
            Me.btnHelp.Name = "btnHelp"
            Me.btnHelp.Size = New System.Drawing.Size(80, 23)
            Me.btnHelp.TabIndex = 23
            Me.btnHelp.Text = "Help"
            '
            'AddCustomPage
            '
            Me.AcceptButton = Me.btnOk
            Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
            Me.AutoScroll = True
            Me.CancelButton = Me.btnCancel
            Me.ClientSize = New System.Drawing.Size(578, 510)
            Me.Controls.Add(Me.btnHelp)
            Me.Controls.Add(Me.pnlTemplatesSelection)
            Me.Controls.Add(Me.btnCancel)
            Me.Controls.Add(Me.btnOk)
            Me.Controls.Add(Me.lblAspx)
            Me.Controls.Add(Me.tbxPageName)
            Me.Controls.Add(Me.tbxPageFolder)
            Me.Controls.Add(Me.btnBrowseFolder)
            Me.Controls.Add(Me.lblPageFolder)
            Me.Controls.Add(Me.lblPageName)
            Me.Controls.Add(Me.lblDescription)
            Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
            Me.MinimizeBox = False
            Me.MinimumSize = New System.Drawing.Size(586, 544)
            Me.Name = "AddCustomPage"
            Me.ShowInTaskbar = False
            Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
            Me.Text = "New Page"
            Me.ResumeLayout(False)

        End Sub

#End Region

    End Class
End Namespace
