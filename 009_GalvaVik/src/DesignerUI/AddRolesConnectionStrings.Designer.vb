Namespace DesignerUI
Partial Class AddRolesConnectionStrings
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
Protected Overrides Sub Dispose(ByVal disposing As Boolean)

        If Not isChanged Then
            connString.cString = ""
            connString.name = ""
        End If

        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
    Friend WithEvents tbxRoleStoreStringName As System.Windows.Forms.TextBox

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Friend WithEvents lblConnectionString As System.Windows.Forms.Label

    Friend WithEvents tbxConnectionString As System.Windows.Forms.TextBox

    Friend WithEvents btnClear As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents lblExample1 As System.Windows.Forms.Label
    Friend WithEvents lblExample1Explanation As System.Windows.Forms.Label
    Friend WithEvents lblExample2Explanation As System.Windows.Forms.Label
    Friend WithEvents lblExample2 As System.Windows.Forms.Label
    Friend WithEvents roleInfoTipRolesConnectionString As GalvaVik.DesignerUI.InfoTip
    Friend WithEvents rbtnFileBasedStore As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnADStore As System.Windows.Forms.RadioButton
    Friend WithEvents cbxFileStore As System.Windows.Forms.ComboBox
    Friend WithEvents btnBrowse As System.Windows.Forms.Button
    Friend WithEvents cbxADStore As System.Windows.Forms.ComboBox
    Friend WithEvents gbxPolicyStore As System.Windows.Forms.GroupBox
    Friend WithEvents gbxConnectionString As System.Windows.Forms.GroupBox
    Friend WithEvents btnPopulateADString As System.Windows.Forms.Button
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AddRolesConnectionStrings))
        Me.lblAddName = New System.Windows.Forms.Label
        Me.tbxRoleStoreStringName = New System.Windows.Forms.TextBox
        Me.lblConnectionString = New System.Windows.Forms.Label
        Me.tbxConnectionString = New System.Windows.Forms.TextBox
        Me.btnClear = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnOK = New System.Windows.Forms.Button
        Me.lblExample1 = New System.Windows.Forms.Label
        Me.lblExample1Explanation = New System.Windows.Forms.Label
        Me.lblExample2Explanation = New System.Windows.Forms.Label
        Me.lblExample2 = New System.Windows.Forms.Label
        Me.rbtnFileBasedStore = New System.Windows.Forms.RadioButton
        Me.rbtnADStore = New System.Windows.Forms.RadioButton
        Me.cbxFileStore = New System.Windows.Forms.ComboBox
        Me.btnBrowse = New System.Windows.Forms.Button
        Me.cbxADStore = New System.Windows.Forms.ComboBox
        Me.gbxPolicyStore = New System.Windows.Forms.GroupBox
        Me.btnPopulateADString = New System.Windows.Forms.Button
        Me.gbxConnectionString = New System.Windows.Forms.GroupBox
        Me.roleInfoTipRolesConnectionString = New GalvaVik.DesignerUI.InfoTip
        Me.gbxPolicyStore.SuspendLayout()
        Me.gbxConnectionString.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblAddName
        '
        Me.lblAddName.AutoSize = True
        Me.lblAddName.Location = New System.Drawing.Point(5, 22)
        Me.lblAddName.Name = "lblAddName"
        Me.lblAddName.Size = New System.Drawing.Size(121, 13)
        Me.lblAddName.TabIndex = 2
        Me.lblAddName.Text = "Connection string &name:"
        '
        'tbxRoleStoreStringName
        '
        Me.tbxRoleStoreStringName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbxRoleStoreStringName.Location = New System.Drawing.Point(156, 19)
        Me.tbxRoleStoreStringName.MinimumSize = New System.Drawing.Size(274, 4)
        Me.tbxRoleStoreStringName.Name = "tbxRoleStoreStringName"
        Me.tbxRoleStoreStringName.Size = New System.Drawing.Size(287, 20)
        Me.tbxRoleStoreStringName.TabIndex = 3
        '
        'lblConnectionString
        '
        Me.lblConnectionString.AutoSize = True
        Me.lblConnectionString.Location = New System.Drawing.Point(5, 66)
        Me.lblConnectionString.Name = "lblConnectionString"
        Me.lblConnectionString.Size = New System.Drawing.Size(145, 13)
        Me.lblConnectionString.TabIndex = 4
        Me.lblConnectionString.Text = "&Configured connection string:"
        '
        'tbxConnectionString
        '
        Me.tbxConnectionString.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbxConnectionString.Location = New System.Drawing.Point(156, 45)
        Me.tbxConnectionString.MinimumSize = New System.Drawing.Size(4, 21)
        Me.tbxConnectionString.Multiline = True
        Me.tbxConnectionString.Name = "tbxConnectionString"
        Me.tbxConnectionString.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.tbxConnectionString.Size = New System.Drawing.Size(570, 56)
        Me.tbxConnectionString.TabIndex = 9
        '
        'btnClear
        '
        Me.btnClear.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClear.Location = New System.Drawing.Point(500, 307)
        Me.btnClear.Name = "btnClear"
        Me.btnClear.Size = New System.Drawing.Size(75, 23)
        Me.btnClear.TabIndex = 12
        Me.btnClear.Text = "Clear"
        Me.btnClear.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(662, 307)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 11
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(581, 307)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 10
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'lblExample1
        '
        Me.lblExample1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblExample1.AutoSize = True
        Me.lblExample1.Location = New System.Drawing.Point(140, 125)
        Me.lblExample1.Name = "lblExample1"
        Me.lblExample1.Size = New System.Drawing.Size(451, 13)
        Me.lblExample1.TabIndex = 13
        Me.lblExample1.Text = "<add name=""LocalPolicyStore""  connectionString=""msxml://~/RolesData/azmanstore.x" & _
            "ml"" />"
        '
        'lblExample1Explanation
        '
        Me.lblExample1Explanation.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblExample1Explanation.AutoSize = True
        Me.lblExample1Explanation.Location = New System.Drawing.Point(5, 110)
        Me.lblExample1Explanation.Name = "lblExample1Explanation"
        Me.lblExample1Explanation.Size = New System.Drawing.Size(139, 13)
        Me.lblExample1Explanation.TabIndex = 14
        Me.lblExample1Explanation.Text = "Example for file based store:"
        '
        'lblExample2Explanation
        '
        Me.lblExample2Explanation.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblExample2Explanation.AutoSize = True
        Me.lblExample2Explanation.Location = New System.Drawing.Point(5, 140)
        Me.lblExample2Explanation.Name = "lblExample2Explanation"
        Me.lblExample2Explanation.Size = New System.Drawing.Size(201, 13)
        Me.lblExample2Explanation.TabIndex = 15
        Me.lblExample2Explanation.Text = "Example for Active Directory based store:"
        '
        'lblExample2
        '
        Me.lblExample2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblExample2.AutoSize = True
        Me.lblExample2.Location = New System.Drawing.Point(140, 155)
        Me.lblExample2.Name = "lblExample2"
        Me.lblExample2.Size = New System.Drawing.Size(552, 13)
        Me.lblExample2.TabIndex = 16
        Me.lblExample2.Text = "<add name=""DirectoryString"" connectionString=""msldap://CN=MyStore,CN=Program Data" & _
            ",DC=domain,DC=com""/>"
        '
        'rbtnFileBasedStore
        '
        Me.rbtnFileBasedStore.AutoSize = True
        Me.rbtnFileBasedStore.Location = New System.Drawing.Point(6, 21)
        Me.rbtnFileBasedStore.Name = "rbtnFileBasedStore"
        Me.rbtnFileBasedStore.Size = New System.Drawing.Size(76, 17)
        Me.rbtnFileBasedStore.TabIndex = 4
        Me.rbtnFileBasedStore.TabStop = True
        Me.rbtnFileBasedStore.Text = "&File based:"
        Me.rbtnFileBasedStore.UseVisualStyleBackColor = True
        '
        'rbtnADStore
        '
        Me.rbtnADStore.AutoSize = True
        Me.rbtnADStore.Location = New System.Drawing.Point(6, 51)
        Me.rbtnADStore.Name = "rbtnADStore"
        Me.rbtnADStore.Size = New System.Drawing.Size(135, 17)
        Me.rbtnADStore.TabIndex = 5
        Me.rbtnADStore.TabStop = True
        Me.rbtnADStore.Text = "&Active Directory based:"
        Me.rbtnADStore.UseVisualStyleBackColor = True
        '
        'cbxFileStore
        '
        Me.cbxFileStore.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbxFileStore.FormattingEnabled = True
        Me.cbxFileStore.Location = New System.Drawing.Point(145, 20)
        Me.cbxFileStore.Name = "cbxFileStore"
        Me.cbxFileStore.Size = New System.Drawing.Size(497, 21)
        Me.cbxFileStore.TabIndex = 6
        '
        'btnBrowse
        '
        Me.btnBrowse.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnBrowse.Location = New System.Drawing.Point(651, 18)
        Me.btnBrowse.Name = "btnBrowse"
        Me.btnBrowse.Size = New System.Drawing.Size(75, 23)
        Me.btnBrowse.TabIndex = 8
        Me.btnBrowse.Text = "&Browse..."
        Me.btnBrowse.UseVisualStyleBackColor = True
        '
        'cbxADStore
        '
        Me.cbxADStore.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbxADStore.Location = New System.Drawing.Point(145, 50)
        Me.cbxADStore.Name = "cbxADStore"
        Me.cbxADStore.Size = New System.Drawing.Size(497, 21)
        Me.cbxADStore.TabIndex = 7
        '
        'gbxPolicyStore
        '
        Me.gbxPolicyStore.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbxPolicyStore.Controls.Add(Me.btnPopulateADString)
        Me.gbxPolicyStore.Controls.Add(Me.rbtnFileBasedStore)
        Me.gbxPolicyStore.Controls.Add(Me.rbtnADStore)
        Me.gbxPolicyStore.Controls.Add(Me.btnBrowse)
        Me.gbxPolicyStore.Controls.Add(Me.cbxADStore)
        Me.gbxPolicyStore.Controls.Add(Me.cbxFileStore)
        Me.gbxPolicyStore.Location = New System.Drawing.Point(12, 13)
        Me.gbxPolicyStore.Name = "gbxPolicyStore"
        Me.gbxPolicyStore.Size = New System.Drawing.Size(733, 100)
        Me.gbxPolicyStore.TabIndex = 40
        Me.gbxPolicyStore.TabStop = False
        Me.gbxPolicyStore.Text = "Policy store"
        '
        'btnPopulateADString
        '
        Me.btnPopulateADString.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnPopulateADString.Location = New System.Drawing.Point(651, 48)
        Me.btnPopulateADString.Name = "btnPopulateADString"
        Me.btnPopulateADString.Size = New System.Drawing.Size(75, 23)
        Me.btnPopulateADString.TabIndex = 9
        Me.btnPopulateADString.Text = "F&ind..."
        Me.btnPopulateADString.UseVisualStyleBackColor = True
        '
        'gbxConnectionString
        '
        Me.gbxConnectionString.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbxConnectionString.Controls.Add(Me.lblAddName)
        Me.gbxConnectionString.Controls.Add(Me.tbxRoleStoreStringName)
        Me.gbxConnectionString.Controls.Add(Me.lblConnectionString)
        Me.gbxConnectionString.Controls.Add(Me.roleInfoTipRolesConnectionString)
        Me.gbxConnectionString.Controls.Add(Me.lblExample2)
        Me.gbxConnectionString.Controls.Add(Me.tbxConnectionString)
        Me.gbxConnectionString.Controls.Add(Me.lblExample2Explanation)
        Me.gbxConnectionString.Controls.Add(Me.lblExample1Explanation)
        Me.gbxConnectionString.Controls.Add(Me.lblExample1)
        Me.gbxConnectionString.Location = New System.Drawing.Point(12, 119)
        Me.gbxConnectionString.Name = "gbxConnectionString"
        Me.gbxConnectionString.Size = New System.Drawing.Size(733, 182)
        Me.gbxConnectionString.TabIndex = 41
        Me.gbxConnectionString.TabStop = False
        Me.gbxConnectionString.Text = "Policy store connection string"
        '
        'roleInfoTipRolesConnectionString
        '
        Me.roleInfoTipRolesConnectionString.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.roleInfoTipRolesConnectionString.AutomaticDelay = 500
        Me.roleInfoTipRolesConnectionString.AutoPopDelay = 5000
        Me.roleInfoTipRolesConnectionString.InfoText = resources.GetString("roleInfoTipRolesConnectionString.InfoText")
        Me.roleInfoTipRolesConnectionString.InitialDelay = 500
        Me.roleInfoTipRolesConnectionString.Location = New System.Drawing.Point(606, 122)
        Me.roleInfoTipRolesConnectionString.Name = "roleInfoTipRolesConnectionString"
        Me.roleInfoTipRolesConnectionString.Size = New System.Drawing.Size(16, 16)
        Me.roleInfoTipRolesConnectionString.TabIndex = 31
        Me.roleInfoTipRolesConnectionString.TabStop = False
        '
        'AddRolesConnectionStrings
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(756, 341)
        Me.Controls.Add(Me.gbxConnectionString)
        Me.Controls.Add(Me.gbxPolicyStore)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnClear)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(543, 329)
        Me.Name = "AddRolesConnectionStrings"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Policy Store Connection String"
        Me.gbxPolicyStore.ResumeLayout(False)
        Me.gbxPolicyStore.PerformLayout()
        Me.gbxConnectionString.ResumeLayout(False)
        Me.gbxConnectionString.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblAddName As System.Windows.Forms.Label
End Class
End Namespace
