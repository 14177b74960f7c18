Namespace DesignerUI
Partial Class RolesTableStep
  Inherits TSWizards.BaseStep

  'UserControl overrides dispose to clean up the component list.
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing Then
      If Not (components Is Nothing) Then
        components.Dispose()
      End If
    End If
    MyBase.Dispose(disposing)
  End Sub

  'Required by the Windows Form Designer
  Private components As System.ComponentModel.IContainer

  Friend WithEvents lblInstructions As System.Windows.Forms.Label
  Friend WithEvents usrInfoTipRoleID As GalvaVik.DesignerUI.InfoTip
  Friend WithEvents cmbRoleIDField As System.Windows.Forms.ComboBox
  Friend WithEvents lblRoleIDField As System.Windows.Forms.Label
  Friend WithEvents usrInfoTipUserID As GalvaVik.DesignerUI.InfoTip
  Friend WithEvents cmbUserIDField As System.Windows.Forms.ComboBox
  Friend WithEvents lblUserIDField As System.Windows.Forms.Label
  Friend WithEvents errProvider As System.Windows.Forms.ErrorProvider
  Friend WithEvents tblDBGroup As tableDatabaseGroup

  'NOTE: The following procedure is required by the Windows Form Designer
  'It can be modified using the Windows Form Designer.  
  'Do not modify it using the code editor.
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(RolesTableStep))
    Me.usrInfoTipRoleID = New GalvaVik.DesignerUI.InfoTip()
    Me.lblInstructions = New System.Windows.Forms.Label()
    Me.cmbRoleIDField = New System.Windows.Forms.ComboBox()
    Me.lblRoleIDField = New System.Windows.Forms.Label()
    Me.usrInfoTipUserID = New GalvaVik.DesignerUI.InfoTip()
    Me.cmbUserIDField = New System.Windows.Forms.ComboBox()
    Me.lblUserIDField = New System.Windows.Forms.Label()
    Me.errProvider = New System.Windows.Forms.ErrorProvider()
    Me.tblDBGroup = New tableDatabaseGroup()
    Me.pnlStepDescription.SuspendLayout()
    Me.SuspendLayout()
    '
    'pnlStepDescription
    '
    Me.pnlStepDescription.AutoSize = True
    Me.pnlStepDescription.Name = "pnlStepDescription"
    '
    'lblStepDescription
    '
    Me.lblStepDescription.AutoSize = True
    Me.lblStepDescription.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblStepDescription.Name = "lblStepDescription"
    Me.lblStepDescription.Text = "Select table containing user roles"
    '
    'lblInstructions
    '
    Me.lblInstructions.Location = New System.Drawing.Point(0, 126)
    Me.lblInstructions.Name = "lblInstructions"
    Me.lblInstructions.Size = New System.Drawing.Size(408, 16)
    Me.lblInstructions.TabIndex = 1
    Me.lblInstructions.Text = "Select the fields that identify roles and users"
    '
    'cmbRoleIDField
    '
    Me.cmbRoleIDField.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
    Me.cmbRoleIDField.Location = New System.Drawing.Point(140, 150)
    Me.cmbRoleIDField.MaxDropDownItems = 22
    Me.cmbRoleIDField.Name = "cmbRoleIDField"
    Me.cmbRoleIDField.Size = New System.Drawing.Size(192, 21)
    Me.cmbRoleIDField.TabIndex = 3
    '
    'lblRoleIDField
    '
    Me.lblRoleIDField.Location = New System.Drawing.Point(8, 150)
    Me.lblRoleIDField.Name = "lblRoleIDField"
    Me.lblRoleIDField.Size = New System.Drawing.Size(127, 23)
    Me.lblRoleIDField.TabIndex = 2
    Me.lblRoleIDField.Text = "Role &ID field:"
    Me.lblRoleIDField.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    '
    'cmbUserIDField
    '
    Me.cmbUserIDField.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
    Me.cmbUserIDField.Location = New System.Drawing.Point(140, 175)
    Me.cmbUserIDField.MaxDropDownItems = 22
    Me.cmbUserIDField.Name = "cmbUserIDField"
    Me.cmbUserIDField.Size = New System.Drawing.Size(192, 21)
    Me.cmbUserIDField.TabIndex = 6
    '
    'lblUserIDField
    '
    Me.lblUserIDField.Location = New System.Drawing.Point(8, 175)
    Me.lblUserIDField.Name = "lblUserIDField"
    Me.lblUserIDField.Size = New System.Drawing.Size(127, 23)
    Me.lblUserIDField.TabIndex = 5
    Me.lblUserIDField.Text = "&User ID field:"
    Me.lblUserIDField.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    '
    'errProvider
    '
    Me.errProvider.ContainerControl = Me
    Me.errProvider.Icon = CType(resources.GetObject("errProvider.Icon"), System.Drawing.Icon)
    '
    'tblDBGroup
    '
    Me.tblDBGroup.Cursor = System.Windows.Forms.Cursors.Default
    Me.tblDBGroup.Location = New System.Drawing.Point(0, 36)
    Me.tblDBGroup.Name = "tblDBGroup"
    Me.tblDBGroup.Size = New System.Drawing.Size(448, 80)
    Me.tblDBGroup.TabIndex = 0
    '
    'RolesTableStep
    '
    Me.Controls.Add(Me.tblDBGroup)
    Me.Controls.Add(Me.cmbUserIDField)
    Me.Controls.Add(Me.lblUserIDField)
    Me.Controls.Add(Me.lblInstructions)
    Me.Controls.Add(Me.cmbRoleIDField)
    Me.Controls.Add(Me.lblRoleIDField)
    Me.Name = "RolesTableStep"
    Me.StepDescription = "Select table containing user roles"
    Me.StepTitle = "Roles"
    Me.Controls.SetChildIndex(Me.lblRoleIDField, 0)
    Me.Controls.SetChildIndex(Me.cmbRoleIDField, 0)
    Me.Controls.SetChildIndex(Me.lblInstructions, 0)
    Me.Controls.SetChildIndex(Me.lblUserIDField, 0)
    Me.Controls.SetChildIndex(Me.cmbUserIDField, 0)
    Me.Controls.SetChildIndex(Me.tblDBGroup, 0)
    Me.Controls.SetChildIndex(Me.pnlStepDescription, 0)
    Me.pnlStepDescription.ResumeLayout(False)
    Me.ResumeLayout(False)

  End Sub

End Class

End Namespace
