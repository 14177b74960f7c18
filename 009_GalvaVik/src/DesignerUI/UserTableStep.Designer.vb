Imports System.Windows.Forms
Imports GalvaVik.DesignerUI

Namespace DesignerUI
Partial Class UserTableStep
    Inherits TSWizards.BaseStep

    'Required by the Control Designer
    Private components As System.ComponentModel.IContainer

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If components IsNot Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Friend WithEvents lblUserNameField As System.Windows.Forms.Label
    Friend WithEvents lblPasswordField As System.Windows.Forms.Label
    Friend WithEvents cmbUserNameField As System.Windows.Forms.ComboBox
    Friend WithEvents cmbPasswordField As System.Windows.Forms.ComboBox
    Friend WithEvents cmbUserIDField As System.Windows.Forms.ComboBox
    Friend WithEvents lblUserIDField As System.Windows.Forms.Label
    Friend WithEvents lblEmailField As System.Windows.Forms.Label
    Friend WithEvents cmbEmailField As System.Windows.Forms.ComboBox
    Friend WithEvents lblInstructions As System.Windows.Forms.Label
    Friend WithEvents usrInfoTipUserName As GalvaVik.DesignerUI.InfoTip
    Friend WithEvents usrInfoTipPassword As GalvaVik.DesignerUI.InfoTip
    Friend WithEvents usrInfoTipUserID As GalvaVik.DesignerUI.InfoTip
    Friend WithEvents usrInfoTipEmail As GalvaVik.DesignerUI.InfoTip
    Friend WithEvents errProvider As System.Windows.Forms.ErrorProvider
    Friend WithEvents tblDBGroup As tableDatabaseGroup
    Friend WithEvents lblWarning As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(UserTableStep))
        Me.cmbUserNameField = New System.Windows.Forms.ComboBox
        Me.lblUserNameField = New System.Windows.Forms.Label
        Me.cmbPasswordField = New System.Windows.Forms.ComboBox
        Me.lblPasswordField = New System.Windows.Forms.Label
        Me.cmbUserIDField = New System.Windows.Forms.ComboBox
        Me.lblUserIDField = New System.Windows.Forms.Label
        Me.lblInstructions = New System.Windows.Forms.Label
        Me.usrInfoTipUserName = New GalvaVik.DesignerUI.InfoTip
        Me.usrInfoTipPassword = New GalvaVik.DesignerUI.InfoTip
        Me.usrInfoTipUserID = New GalvaVik.DesignerUI.InfoTip
        Me.usrInfoTipEmail = New GalvaVik.DesignerUI.InfoTip
        Me.errProvider = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.tblDBGroup = New tableDatabaseGroup
        Me.lblWarning = New System.Windows.Forms.Label
        Me.cmbEmailField = New System.Windows.Forms.ComboBox
        Me.lblEmailField = New System.Windows.Forms.Label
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
        Me.lblStepDescription.Text = "Select table containing user name and password information"
        '
        'cmbUserNameField
        '
        Me.cmbUserNameField.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbUserNameField.Location = New System.Drawing.Point(146, 149)
        Me.cmbUserNameField.MaxDropDownItems = 22
        Me.cmbUserNameField.Name = "cmbUserNameField"
        Me.cmbUserNameField.Size = New System.Drawing.Size(192, 24)
        Me.cmbUserNameField.TabIndex = 3
        '
        'lblUserNameField
        '
        Me.lblUserNameField.Location = New System.Drawing.Point(14, 149)
        Me.lblUserNameField.Name = "lblUserNameField"
        Me.lblUserNameField.Size = New System.Drawing.Size(127, 17)
        Me.lblUserNameField.TabIndex = 2
        Me.lblUserNameField.Text = "&User Name field:"
        Me.lblUserNameField.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmbPasswordField
        '
        Me.cmbPasswordField.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPasswordField.Location = New System.Drawing.Point(146, 173)
        Me.cmbPasswordField.MaxDropDownItems = 22
        Me.cmbPasswordField.Name = "cmbPasswordField"
        Me.cmbPasswordField.Size = New System.Drawing.Size(192, 24)
        Me.cmbPasswordField.TabIndex = 6
        '
        'lblPasswordField
        '
        Me.lblPasswordField.Location = New System.Drawing.Point(14, 173)
        Me.lblPasswordField.Name = "lblPasswordField"
        Me.lblPasswordField.Size = New System.Drawing.Size(127, 17)
        Me.lblPasswordField.TabIndex = 5
        Me.lblPasswordField.Text = "&Password field:"
        Me.lblPasswordField.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmbUserIDField
        '
        Me.cmbUserIDField.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbUserIDField.Location = New System.Drawing.Point(146, 197)
        Me.cmbUserIDField.MaxDropDownItems = 22
        Me.cmbUserIDField.Name = "cmbUserIDField"
        Me.cmbUserIDField.Size = New System.Drawing.Size(192, 24)
        Me.cmbUserIDField.TabIndex = 9
        '
        'lblUserIDField
        '
        Me.lblUserIDField.Location = New System.Drawing.Point(14, 197)
        Me.lblUserIDField.Name = "lblUserIDField"
        Me.lblUserIDField.Size = New System.Drawing.Size(127, 17)
        Me.lblUserIDField.TabIndex = 8
        Me.lblUserIDField.Text = "User &ID field:"
        Me.lblUserIDField.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblInstructions
        '
        Me.lblInstructions.Location = New System.Drawing.Point(0, 112)
        Me.lblInstructions.Name = "lblInstructions"
        Me.lblInstructions.Size = New System.Drawing.Size(747, 38)
        Me.lblInstructions.TabIndex = 1
        Me.lblInstructions.Text = "Select fields to identify User Name, Password, User ID, and Email in the User tab" & _
            "le." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Configure Email field to enable Forgot Password functionali" & _
            "ty." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'usrInfoTipUserName
        '
        Me.usrInfoTipUserName.Location = New System.Drawing.Point(0, 0)
        Me.usrInfoTipUserName.Name = "usrInfoTipUserName"
        Me.usrInfoTipUserName.Size = New System.Drawing.Size(16, 16)
        Me.usrInfoTipUserName.TabIndex = 0
        '
        'usrInfoTipPassword
        '
        Me.usrInfoTipPassword.Location = New System.Drawing.Point(0, 0)
        Me.usrInfoTipPassword.Name = "usrInfoTipPassword"
        Me.usrInfoTipPassword.Size = New System.Drawing.Size(16, 16)
        Me.usrInfoTipPassword.TabIndex = 0
        '
        'usrInfoTipUserID
        '
        Me.usrInfoTipUserID.Location = New System.Drawing.Point(0, 0)
        Me.usrInfoTipUserID.Name = "usrInfoTipUserID"
        Me.usrInfoTipUserID.Size = New System.Drawing.Size(16, 16)
        Me.usrInfoTipUserID.TabIndex = 0
        '
        'usrInfoTipEmail
        '
        Me.usrInfoTipEmail.Location = New System.Drawing.Point(0, 0)
        Me.usrInfoTipEmail.Name = "usrInfoTipEmail"
        Me.usrInfoTipEmail.Size = New System.Drawing.Size(16, 16)
        Me.usrInfoTipEmail.TabIndex = 0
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
        'lblWarning
        '
        Me.lblWarning.AutoSize = True
        Me.lblWarning.Location = New System.Drawing.Point(134, 247)
        Me.lblWarning.Name = "lblWarning"
        Me.lblWarning.Size = New System.Drawing.Size(594, 17)
        Me.lblWarning.TabIndex = 11
        Me.lblWarning.Text = "Note: Not all database field types may be selected as User Name, Password and Emai" & _
            "l fields."
        '
        'cmbEmailField
        '
        Me.cmbEmailField.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEmailField.Location = New System.Drawing.Point(146, 221)
        Me.cmbEmailField.MaxDropDownItems = 22
        Me.cmbEmailField.Name = "cmbEmailField"
        Me.cmbEmailField.Size = New System.Drawing.Size(192, 24)
        Me.cmbEmailField.TabIndex = 12
        '
        'lblEmailField
        '
        Me.lblEmailField.Location = New System.Drawing.Point(14, 221)
        Me.lblEmailField.Name = "lblEmailField"
        Me.lblEmailField.Size = New System.Drawing.Size(127, 17)
        Me.lblEmailField.TabIndex = 11
        Me.lblEmailField.Text = "E&mail field:"
        Me.lblEmailField.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'UserTableStep
        '
        Me.Controls.Add(Me.lblInstructions)
        Me.Controls.Add(Me.lblUserNameField)
        Me.Controls.Add(Me.cmbUserNameField)
        Me.Controls.Add(Me.lblEmailField)
        Me.Controls.Add(Me.cmbEmailField)
        Me.Controls.Add(Me.lblWarning)
        Me.Controls.Add(Me.tblDBGroup)
        Me.Controls.Add(Me.cmbUserIDField)
        Me.Controls.Add(Me.lblUserIDField)
        Me.Controls.Add(Me.cmbPasswordField)
        Me.Controls.Add(Me.lblPasswordField)
        Me.Name = "UserTableStep"
        Me.Size = New System.Drawing.Size(472, 262)
        Me.StepDescription = "Select table containing user name and password"
        Me.StepTitle = "User"
        Me.Controls.SetChildIndex(Me.lblPasswordField, 0)
        Me.Controls.SetChildIndex(Me.cmbPasswordField, 0)
        Me.Controls.SetChildIndex(Me.lblUserIDField, 0)
        Me.Controls.SetChildIndex(Me.cmbUserIDField, 0)
        Me.Controls.SetChildIndex(Me.tblDBGroup, 0)
        Me.Controls.SetChildIndex(Me.lblWarning, 0)
        Me.Controls.SetChildIndex(Me.pnlStepDescription, 0)
        Me.Controls.SetChildIndex(Me.cmbEmailField, 0)
        Me.Controls.SetChildIndex(Me.lblEmailField, 0)
        Me.Controls.SetChildIndex(Me.cmbUserNameField, 0)
        Me.Controls.SetChildIndex(Me.lblUserNameField, 0)
        Me.Controls.SetChildIndex(Me.lblInstructions, 0)
        Me.pnlStepDescription.ResumeLayout(False)
        CType(Me.errProvider, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
End Namespace
