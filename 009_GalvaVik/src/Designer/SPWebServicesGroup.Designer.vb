Namespace Designer
Partial Class SPWebServicesGroup
    Inherits System.Windows.Forms.UserControl

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows Form Designer requires the following procedure
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SPWebServicesGroup))
        Me.cbxUrls = New System.Windows.Forms.ListBox
        Me.btnAdd = New System.Windows.Forms.Button
        Me.btnEdit = New System.Windows.Forms.Button
        Me.btnDelete = New System.Windows.Forms.Button
        Me.lblTop = New System.Windows.Forms.Label
        Me.lblSPServer = New System.Windows.Forms.Label
        Me.tbxSPServer = New System.Windows.Forms.TextBox
        Me.lblUserName = New System.Windows.Forms.Label
        Me.tbxUserName = New System.Windows.Forms.TextBox
        Me.tbxPassword = New System.Windows.Forms.TextBox
        Me.tbxDomain = New System.Windows.Forms.TextBox
        Me.lblPassword = New System.Windows.Forms.Label
        Me.lblDomain = New System.Windows.Forms.Label
        Me.rbtnAuthGroup = New System.Windows.Forms.RadioButton
        Me.rbthDefaultAuth = New System.Windows.Forms.RadioButton
        Me.SuspendLayout()
        '
        'cbxUrls
        '
        resources.ApplyResources(Me.cbxUrls, "cbxUrls")
        Me.cbxUrls.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.cbxUrls.FormattingEnabled = True
        Me.cbxUrls.Name = "cbxUrls"
        Me.cbxUrls.SelectionMode = System.Windows.Forms.SelectionMode.MultiSimple
        '
        'btnAdd
        '
        resources.ApplyResources(Me.btnAdd, "btnAdd")
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.UseVisualStyleBackColor = True
        '
        'btnEdit
        '
        resources.ApplyResources(Me.btnEdit, "btnEdit")
        Me.btnEdit.Name = "btnEdit"
        Me.btnEdit.UseVisualStyleBackColor = True
        '
        'btnDelete
        '
        resources.ApplyResources(Me.btnDelete, "btnDelete")
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.UseVisualStyleBackColor = True
        '
        'lblTop
        '
        resources.ApplyResources(Me.lblTop, "lblTop")
        Me.lblTop.Name = "lblTop"
        '
        'lblSPServer
        '
        resources.ApplyResources(Me.lblSPServer, "lblSPServer")
        Me.lblSPServer.Name = "lblSPServer"
        '
        'tbxSPServer
        '
        resources.ApplyResources(Me.tbxSPServer, "tbxSPServer")
        Me.tbxSPServer.Name = "tbxSPServer"
        '
        'lblUserName
        '
        resources.ApplyResources(Me.lblUserName, "lblUserName")
        Me.lblUserName.Name = "lblUserName"
        '
        'tbxUserName
        '
        resources.ApplyResources(Me.tbxUserName, "tbxUserName")
        Me.tbxUserName.Name = "tbxUserName"
        '
        'tbxPassword
        '
        resources.ApplyResources(Me.tbxPassword, "tbxPassword")
        Me.tbxPassword.Name = "tbxPassword"
        Me.tbxPassword.UseSystemPasswordChar = True
        '
        'tbxDomain
        '
        resources.ApplyResources(Me.tbxDomain, "tbxDomain")
        Me.tbxDomain.Name = "tbxDomain"
        '
        'lblPassword
        '
        resources.ApplyResources(Me.lblPassword, "lblPassword")
        Me.lblPassword.Name = "lblPassword"
        '
        'lblDomain
        '
        resources.ApplyResources(Me.lblDomain, "lblDomain")
        Me.lblDomain.Name = "lblDomain"
        '
        'rbtnAuthGroup
        '
        resources.ApplyResources(Me.rbtnAuthGroup, "rbtnAuthGroup")
        Me.rbtnAuthGroup.Name = "rbtnAuthGroup"
        Me.rbtnAuthGroup.TabStop = True
        Me.rbtnAuthGroup.UseVisualStyleBackColor = True
        '
        'rbthDefaultAuth
        '
        resources.ApplyResources(Me.rbthDefaultAuth, "rbthDefaultAuth")
        Me.rbthDefaultAuth.Name = "rbthDefaultAuth"
        Me.rbthDefaultAuth.TabStop = True
        Me.rbthDefaultAuth.UseVisualStyleBackColor = True
        '
        'SPWebServicesGroup
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.rbthDefaultAuth)
        Me.Controls.Add(Me.rbtnAuthGroup)
        Me.Controls.Add(Me.lblDomain)
        Me.Controls.Add(Me.lblPassword)
        Me.Controls.Add(Me.tbxDomain)
        Me.Controls.Add(Me.tbxPassword)
        Me.Controls.Add(Me.tbxUserName)
        Me.Controls.Add(Me.lblUserName)
        Me.Controls.Add(Me.tbxSPServer)
        Me.Controls.Add(Me.lblSPServer)
        Me.Controls.Add(Me.lblTop)
        Me.Controls.Add(Me.btnDelete)
        Me.Controls.Add(Me.btnEdit)
        Me.Controls.Add(Me.btnAdd)
        Me.Controls.Add(Me.cbxUrls)
        Me.Name = "SPWebServicesGroup"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cbxUrls As System.Windows.Forms.ListBox
    Friend WithEvents btnAdd As System.Windows.Forms.Button
    Friend WithEvents btnEdit As System.Windows.Forms.Button
    Friend WithEvents btnDelete As System.Windows.Forms.Button
    Friend WithEvents lblTop As System.Windows.Forms.Label
    Friend WithEvents lblSPServer As System.Windows.Forms.Label
    Friend WithEvents tbxSPServer As System.Windows.Forms.TextBox
    Friend WithEvents lblUserName As System.Windows.Forms.Label
    Friend WithEvents tbxUserName As System.Windows.Forms.TextBox
    Friend WithEvents tbxPassword As System.Windows.Forms.TextBox
    Friend WithEvents tbxDomain As System.Windows.Forms.TextBox
    Friend WithEvents lblPassword As System.Windows.Forms.Label
    Friend WithEvents lblDomain As System.Windows.Forms.Label
    Friend WithEvents rbtnAuthGroup As System.Windows.Forms.RadioButton
    Friend WithEvents rbthDefaultAuth As System.Windows.Forms.RadioButton

End Class
End Namespace
