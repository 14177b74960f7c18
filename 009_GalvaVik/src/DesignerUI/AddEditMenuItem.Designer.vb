Namespace DesignerUI

    Partial Class AddEditMenuItem

        Inherits System.Windows.Forms.Form

        ' Form overrides dispose to clean up the component list.
        Protected Overrides Overloads Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
            MyBase.Dispose(disposing)
        End Sub

        ' Required by the Windows Form Designer
        Private components As System.ComponentModel.IContainer

        Friend WithEvents txtMenuName As System.Windows.Forms.TextBox
        Friend WithEvents txtRedirectURL As System.Windows.Forms.TextBox
        Friend WithEvents btnHelp As System.Windows.Forms.Button
        Friend WithEvents btnCancel As System.Windows.Forms.Button
        Friend WithEvents btnOK As System.Windows.Forms.Button
        Friend WithEvents lblMenuName As System.Windows.Forms.Label
        Friend WithEvents lblURL As System.Windows.Forms.Label
        Friend WithEvents userFiles As Genghis.Windows.Forms.CustomStateTreeView
        Friend WithEvents lblFiles As System.Windows.Forms.Label
        Friend WithEvents lblFileDescription As System.Windows.Forms.Label


        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.  
        'Do not modify it using the code editor.
        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
            Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(AddEditMenuItem))
            Me.lblMenuName = New System.Windows.Forms.Label
            Me.txtMenuName = New System.Windows.Forms.TextBox
            Me.txtRedirectURL = New System.Windows.Forms.TextBox
            Me.btnHelp = New System.Windows.Forms.Button
            Me.btnCancel = New System.Windows.Forms.Button
            Me.btnOK = New System.Windows.Forms.Button
            Me.lblURL = New System.Windows.Forms.Label
            Me.userFiles = New Genghis.Windows.Forms.CustomStateTreeView
            Me.lblFiles = New System.Windows.Forms.Label
            Me.lblFileDescription = New System.Windows.Forms.Label
            Me.SuspendLayout()
            '
            'lblMenuName
            '
            Me.lblMenuName.Location = New System.Drawing.Point(8, 8)
            Me.lblMenuName.Name = "lblMenuName"
            Me.lblMenuName.Size = New System.Drawing.Size(96, 23)
            Me.lblMenuName.TabIndex = 0
            Me.lblMenuName.Text = "Menu item &name:"
            Me.lblMenuName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            '
            'txtMenuName
            '
            Me.txtMenuName.Location = New System.Drawing.Point(96, 8)
            Me.txtMenuName.Name = "txtMenuName"
            Me.txtMenuName.Size = New System.Drawing.Size(304, 20)
            Me.txtMenuName.TabIndex = 1
            Me.txtMenuName.Text = ""
            '
            'txtRedirectURL
            '
            Me.txtRedirectURL.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
            Me.txtRedirectURL.Location = New System.Drawing.Point(96, 296)
            Me.txtRedirectURL.Name = "txtRedirectURL"
            Me.txtRedirectURL.Size = New System.Drawing.Size(304, 20)
            Me.txtRedirectURL.TabIndex = 14
            Me.txtRedirectURL.Text = ""
            '
            'btnHelp
            '
            Me.btnHelp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
            Me.btnHelp.FlatStyle = System.Windows.Forms.FlatStyle.System
            Me.btnHelp.Location = New System.Drawing.Point(320, 328)
            Me.btnHelp.Name = "btnHelp"
            Me.btnHelp.TabIndex = 17
            Me.btnHelp.Text = "Help"
            '
            'btnCancel
            '
            Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
            Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
            Me.btnCancel.Location = New System.Drawing.Point(240, 328)
            Me.btnCancel.Name = "btnCancel"
            Me.btnCancel.TabIndex = 16
            Me.btnCancel.Text = "Cancel"
            '
            'btnOK
            '
            Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
            Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System
            Me.btnOK.Location = New System.Drawing.Point(160, 328)
            Me.btnOK.Name = "btnOK"
            Me.btnOK.TabIndex = 15
            Me.btnOK.Text = "OK"
            '
            'lblURL
            '
            Me.lblURL.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
            Me.lblURL.Location = New System.Drawing.Point(8, 296)
            Me.lblURL.Name = "lblURL"
            Me.lblURL.Size = New System.Drawing.Size(48, 23)
            Me.lblURL.TabIndex = 13
            Me.lblURL.Text = "&URL:"
            Me.lblURL.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            '
            'userFiles
            '
            Me.userFiles.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                        Or System.Windows.Forms.AnchorStyles.Left)), System.Windows.Forms.AnchorStyles)
            Me.userFiles.CheckStateImageList = Nothing
            Me.userFiles.HideSelection = False
            Me.userFiles.ImageIndex = -1
            Me.userFiles.Location = New System.Drawing.Point(96, 56)
            Me.userFiles.Name = "userFiles"
            Me.userFiles.SelectedImageIndex = -1
            Me.userFiles.Size = New System.Drawing.Size(304, 224)
            Me.userFiles.Sorted = True
            Me.userFiles.TabIndex = 12
            '
            'lblFiles
            '
            Me.lblFiles.Location = New System.Drawing.Point(8, 56)
            Me.lblFiles.Name = "lblFiles"
            Me.lblFiles.Size = New System.Drawing.Size(48, 23)
            Me.lblFiles.TabIndex = 11
            Me.lblFiles.Text = "&Page:"
            '
            'lblFileDescription
            '
            Me.lblFileDescription.Location = New System.Drawing.Point(96, 32)
            Me.lblFileDescription.Name = "lblFileDescription"
            Me.lblFileDescription.Size = New System.Drawing.Size(312, 24)
            Me.lblFileDescription.TabIndex = 13
            Me.lblFileDescription.Text = "Select the page to appear when the menu item is selected."
            Me.lblFileDescription.TextAlign = System.Drawing.ContentAlignment.BottomLeft
            '
            'AddEditMenuItem
            '
            Me.AcceptButton = Me.btnOK
            Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
            Me.CancelButton = Me.btnCancel
            Me.ClientSize = New System.Drawing.Size(412, 360)
            Me.Controls.Add(Me.lblFileDescription)
            Me.Controls.Add(Me.lblFiles)
            Me.Controls.Add(Me.userFiles)
            Me.Controls.Add(Me.txtRedirectURL)
            Me.Controls.Add(Me.txtMenuName)
            Me.Controls.Add(Me.lblURL)
            Me.Controls.Add(Me.btnOK)
            Me.Controls.Add(Me.btnCancel)
            Me.Controls.Add(Me.btnHelp)
            Me.Controls.Add(Me.lblMenuName)
            Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
            Me.MaximizeBox = False
            Me.MaximumSize = New System.Drawing.Size(420, 800)
            Me.MinimizeBox = False
            Me.MinimumSize = New System.Drawing.Size(420, 394)
            Me.Name = "AddEditMenuItem"
            Me.ShowInTaskbar = False
            Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
            Me.Text = "Application Wizard"
            Me.ResumeLayout(False)

        End Sub

    End Class

End Namespace
