Namespace DesignerUI
Partial Class RoleManagerConfigStep
    Inherits TSWizards.BaseStep

    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents roleInfoTipDefaultProvider As InfoTip
    Friend WithEvents btnAddProvider As System.Windows.Forms.Button
    Friend WithEvents btnEditRoleProvider As System.Windows.Forms.Button
    Friend WithEvents btnDeleteRoleProvider As System.Windows.Forms.Button
    Friend WithEvents btnDefaultProvider As System.Windows.Forms.Button
    Friend WithEvents roleInfoTipPerformanceTuning As InfoTip
    Friend WithEvents btnPerformanceTuning As System.Windows.Forms.Button
    Friend WithEvents lblConnectionStringsHeader As System.Windows.Forms.Label
    Friend WithEvents lbxRoleProviderConnectionStrings As System.Windows.Forms.ListBox
    Friend WithEvents roleInfoTipRolesConnectionStrings As InfoTip
    Friend WithEvents btnAddRole As System.Windows.Forms.Button
    Friend WithEvents btnEditRole As System.Windows.Forms.Button
    Friend WithEvents btnDeleteRole As System.Windows.Forms.Button
    Friend WithEvents lblRoleProviders As System.Windows.Forms.Label
    Friend WithEvents lbxRoleProviders As System.Windows.Forms.ListBox
    Private components As System.ComponentModel.IContainer

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Required method for Designer support - do not modify
    ''' the contents of this method with the code editor.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(RoleManagerConfigStep))
        Me.errProvider = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.btnDefaultProvider = New System.Windows.Forms.Button
        Me.btnDeleteRoleProvider = New System.Windows.Forms.Button
        Me.btnEditRoleProvider = New System.Windows.Forms.Button
        Me.btnAddProvider = New System.Windows.Forms.Button
        Me.lbxRoleProviders = New System.Windows.Forms.ListBox
        Me.btnPerformanceTuning = New System.Windows.Forms.Button
        Me.lblConnectionStringsHeader = New System.Windows.Forms.Label
        Me.lbxRoleProviderConnectionStrings = New System.Windows.Forms.ListBox
        Me.btnAddRole = New System.Windows.Forms.Button
        Me.btnEditRole = New System.Windows.Forms.Button
        Me.btnDeleteRole = New System.Windows.Forms.Button
        Me.lblRoleProviders = New System.Windows.Forms.Label
        Me.roleInfoTipRolesConnectionStrings = New InfoTip
        Me.roleInfoTipPerformanceTuning = New InfoTip
        Me.roleInfoTipDefaultProvider = New InfoTip
        Me.pnlStepDescription.SuspendLayout()
        CType(Me.errProvider, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlStepDescription
        '
        Me.pnlStepDescription.AutoSize = True
        '
        'lblStepDescription
        '
        Me.lblStepDescription.AutoSize = True
        Me.lblStepDescription.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStepDescription.Text = "Configure Role Manager and Role Provider(s)"
        '
        'errProvider
        '
        Me.errProvider.ContainerControl = Me
        Me.errProvider.Icon = CType(resources.GetObject("errProvider.Icon"), System.Drawing.Icon)
        '
        'ImageList1
        '
        Me.ImageList1.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.ImageList1.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        '
        'btnDefaultProvider
        '
        Me.btnDefaultProvider.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDefaultProvider.Location = New System.Drawing.Point(476, 268)
        Me.btnDefaultProvider.Name = "btnDefaultProvider"
        Me.btnDefaultProvider.Size = New System.Drawing.Size(131, 23)
        Me.btnDefaultProvider.TabIndex = 19
        Me.btnDefaultProvider.Text = "&Set Default"
        Me.btnDefaultProvider.UseVisualStyleBackColor = True
        '
        'btnDeleteRoleProvider
        '
        Me.btnDeleteRoleProvider.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDeleteRoleProvider.Location = New System.Drawing.Point(476, 239)
        Me.btnDeleteRoleProvider.Name = "btnDeleteRoleProvider"
        Me.btnDeleteRoleProvider.Size = New System.Drawing.Size(131, 23)
        Me.btnDeleteRoleProvider.TabIndex = 18
        Me.btnDeleteRoleProvider.Text = "De&lete"
        Me.btnDeleteRoleProvider.UseVisualStyleBackColor = True
        '
        'btnEditRoleProvider
        '
        Me.btnEditRoleProvider.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnEditRoleProvider.Location = New System.Drawing.Point(476, 210)
        Me.btnEditRoleProvider.Name = "btnEditRoleProvider"
        Me.btnEditRoleProvider.Size = New System.Drawing.Size(131, 23)
        Me.btnEditRoleProvider.TabIndex = 17
        Me.btnEditRoleProvider.Text = "&Edit..."
        Me.btnEditRoleProvider.UseVisualStyleBackColor = True
        '
        'btnAddProvider
        '
        Me.btnAddProvider.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddProvider.Location = New System.Drawing.Point(476, 181)
        Me.btnAddProvider.Name = "btnAddProvider"
        Me.btnAddProvider.Size = New System.Drawing.Size(131, 23)
        Me.btnAddProvider.TabIndex = 16
        Me.btnAddProvider.Text = "&Add..."
        Me.btnAddProvider.UseVisualStyleBackColor = True
        '
        'lbxRoleProviders
        '
        Me.lbxRoleProviders.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lbxRoleProviders.FormattingEnabled = True
        Me.lbxRoleProviders.HorizontalScrollbar = True
        Me.lbxRoleProviders.Location = New System.Drawing.Point(18, 181)
        Me.lbxRoleProviders.Name = "lbxRoleProviders"
        Me.lbxRoleProviders.Size = New System.Drawing.Size(442, 134)
        Me.lbxRoleProviders.TabIndex = 15
        '
        'btnPerformanceTuning
        '
        Me.btnPerformanceTuning.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnPerformanceTuning.Location = New System.Drawing.Point(476, 297)
        Me.btnPerformanceTuning.Name = "btnPerformanceTuning"
        Me.btnPerformanceTuning.Size = New System.Drawing.Size(131, 23)
        Me.btnPerformanceTuning.TabIndex = 20
        Me.btnPerformanceTuning.Text = "&Performance Tuning..."
        Me.btnPerformanceTuning.UseVisualStyleBackColor = True
        '
        'lblConnectionStringsHeader
        '
        Me.lblConnectionStringsHeader.AutoSize = True
        Me.lblConnectionStringsHeader.Location = New System.Drawing.Point(15, 35)
        Me.lblConnectionStringsHeader.Name = "lblConnectionStringsHeader"
        Me.lblConnectionStringsHeader.Size = New System.Drawing.Size(249, 13)
        Me.lblConnectionStringsHeader.TabIndex = 69
        Me.lblConnectionStringsHeader.Text = "Add role provider’s policy store connection string(s)."
        '
        'lbxRoleProviderConnectionStrings
        '
        Me.lbxRoleProviderConnectionStrings.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lbxRoleProviderConnectionStrings.FormattingEnabled = True
        Me.lbxRoleProviderConnectionStrings.HorizontalScrollbar = True
        Me.lbxRoleProviderConnectionStrings.Location = New System.Drawing.Point(18, 54)
        Me.lbxRoleProviderConnectionStrings.Name = "lbxRoleProviderConnectionStrings"
        Me.lbxRoleProviderConnectionStrings.Size = New System.Drawing.Size(442, 82)
        Me.lbxRoleProviderConnectionStrings.TabIndex = 10
        '
        'btnAddRole
        '
        Me.btnAddRole.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddRole.Location = New System.Drawing.Point(476, 54)
        Me.btnAddRole.Name = "btnAddRole"
        Me.btnAddRole.Size = New System.Drawing.Size(131, 23)
        Me.btnAddRole.TabIndex = 11
        Me.btnAddRole.Text = "A&dd..."
        Me.btnAddRole.UseVisualStyleBackColor = True
        '
        'btnEditRole
        '
        Me.btnEditRole.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnEditRole.Location = New System.Drawing.Point(476, 83)
        Me.btnEditRole.Name = "btnEditRole"
        Me.btnEditRole.Size = New System.Drawing.Size(131, 23)
        Me.btnEditRole.TabIndex = 13
        Me.btnEditRole.Text = "Ed&it..."
        Me.btnEditRole.UseVisualStyleBackColor = True
        '
        'btnDeleteRole
        '
        Me.btnDeleteRole.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDeleteRole.Location = New System.Drawing.Point(476, 112)
        Me.btnDeleteRole.Name = "btnDeleteRole"
        Me.btnDeleteRole.Size = New System.Drawing.Size(131, 23)
        Me.btnDeleteRole.TabIndex = 14
        Me.btnDeleteRole.Text = "Dele&te"
        Me.btnDeleteRole.UseVisualStyleBackColor = True
        '
        'lblRoleProviders
        '
        Me.lblRoleProviders.AutoSize = True
        Me.lblRoleProviders.Location = New System.Drawing.Point(15, 164)
        Me.lblRoleProviders.Name = "lblRoleProviders"
        Me.lblRoleProviders.Size = New System.Drawing.Size(169, 13)
        Me.lblRoleProviders.TabIndex = 75
        Me.lblRoleProviders.Text = "Add and configure role provider(s)."
        '
        'roleInfoTipRolesConnectionStrings
        '
        Me.roleInfoTipRolesConnectionStrings.AutomaticDelay = 500
        Me.roleInfoTipRolesConnectionStrings.AutoPopDelay = 5000
        Me.roleInfoTipRolesConnectionStrings.InfoText = "These Connection String(s) point(s) to policy store(s)."
        Me.roleInfoTipRolesConnectionStrings.InitialDelay = 500
        Me.roleInfoTipRolesConnectionStrings.Location = New System.Drawing.Point(270, 32)
        Me.roleInfoTipRolesConnectionStrings.Name = "roleInfoTipRolesConnectionStrings"
        Me.roleInfoTipRolesConnectionStrings.Size = New System.Drawing.Size(16, 16)
        Me.roleInfoTipRolesConnectionStrings.TabIndex = 71
        Me.roleInfoTipRolesConnectionStrings.TabStop = False
        '
        'roleInfoTipPerformanceTuning
        '
        Me.roleInfoTipPerformanceTuning.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.roleInfoTipPerformanceTuning.AutomaticDelay = 500
        Me.roleInfoTipPerformanceTuning.AutoPopDelay = 5000
        Me.roleInfoTipPerformanceTuning.InfoText = "Cookie configuration allows user roles validation from stored cookie prior to usin" & _
            "g the role provider policy store."
        Me.roleInfoTipPerformanceTuning.InitialDelay = 500
        Me.roleInfoTipPerformanceTuning.Location = New System.Drawing.Point(610, 297)
        Me.roleInfoTipPerformanceTuning.Name = "roleInfoTipPerformanceTuning"
        Me.roleInfoTipPerformanceTuning.Size = New System.Drawing.Size(16, 16)
        Me.roleInfoTipPerformanceTuning.TabIndex = 68
        Me.roleInfoTipPerformanceTuning.TabStop = False
        '
        'roleInfoTipDefaultProvider
        '
        Me.roleInfoTipDefaultProvider.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.roleInfoTipDefaultProvider.AutomaticDelay = 500
        Me.roleInfoTipDefaultProvider.AutoPopDelay = 5000
        Me.roleInfoTipDefaultProvider.InfoText = resources.GetString("roleInfoTipDefaultProvider.InfoText")
        Me.roleInfoTipDefaultProvider.InitialDelay = 500
        Me.roleInfoTipDefaultProvider.Location = New System.Drawing.Point(610, 268)
        Me.roleInfoTipDefaultProvider.Name = "roleInfoTipDefaultProvider"
        Me.roleInfoTipDefaultProvider.Size = New System.Drawing.Size(16, 16)
        Me.roleInfoTipDefaultProvider.TabIndex = 56
        Me.roleInfoTipDefaultProvider.TabStop = False
        '
        'RoleManagerConfigStep
        '
        Me.Controls.Add(Me.lblRoleProviders)
        Me.Controls.Add(Me.btnDeleteRole)
        Me.Controls.Add(Me.btnEditRole)
        Me.Controls.Add(Me.btnAddRole)
        Me.Controls.Add(Me.roleInfoTipRolesConnectionStrings)
        Me.Controls.Add(Me.lbxRoleProviderConnectionStrings)
        Me.Controls.Add(Me.lblConnectionStringsHeader)
        Me.Controls.Add(Me.roleInfoTipPerformanceTuning)
        Me.Controls.Add(Me.roleInfoTipDefaultProvider)
        Me.Controls.Add(Me.btnPerformanceTuning)
        Me.Controls.Add(Me.btnDeleteRoleProvider)
        Me.Controls.Add(Me.btnDefaultProvider)
        Me.Controls.Add(Me.lbxRoleProviders)
        Me.Controls.Add(Me.btnEditRoleProvider)
        Me.Controls.Add(Me.btnAddProvider)
        Me.MinimumSize = New System.Drawing.Size(350, 330)
        Me.Name = "RoleManagerConfigStep"
        Me.NextStep = "Step3"
        Me.Size = New System.Drawing.Size(629, 330)
        Me.StepDescription = "Configure Role Manager and Role Provider(s)"
        Me.StepTitle = "ADConnectionString"
        Me.Controls.SetChildIndex(Me.btnAddProvider, 0)
        Me.Controls.SetChildIndex(Me.btnEditRoleProvider, 0)
        Me.Controls.SetChildIndex(Me.lbxRoleProviders, 0)
        Me.Controls.SetChildIndex(Me.btnDefaultProvider, 0)
        Me.Controls.SetChildIndex(Me.btnDeleteRoleProvider, 0)
        Me.Controls.SetChildIndex(Me.btnPerformanceTuning, 0)
        Me.Controls.SetChildIndex(Me.roleInfoTipDefaultProvider, 0)
        Me.Controls.SetChildIndex(Me.pnlStepDescription, 0)
        Me.Controls.SetChildIndex(Me.roleInfoTipPerformanceTuning, 0)
        Me.Controls.SetChildIndex(Me.lblConnectionStringsHeader, 0)
        Me.Controls.SetChildIndex(Me.lbxRoleProviderConnectionStrings, 0)
        Me.Controls.SetChildIndex(Me.roleInfoTipRolesConnectionStrings, 0)
        Me.Controls.SetChildIndex(Me.btnAddRole, 0)
        Me.Controls.SetChildIndex(Me.btnEditRole, 0)
        Me.Controls.SetChildIndex(Me.btnDeleteRole, 0)
        Me.Controls.SetChildIndex(Me.lblRoleProviders, 0)
        Me.pnlStepDescription.ResumeLayout(False)
        CType(Me.errProvider, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

#End Region

    Friend WithEvents errProvider As System.Windows.Forms.ErrorProvider
End Class

End Namespace
