Namespace DesignerUI
    Partial Friend Class AddServerDlg
        Inherits Form

        'Form overrides dispose to clean up the component list.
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

        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.  
        'Do not modify it using the code editor.
        Friend WithEvents btnOk As Button
        Friend WithEvents btnCancel As Button
        Friend WithEvents rbtnMicrosoftAccess As RadioButton
        Friend WithEvents rbtnSqlServer As RadioButton
        Friend WithEvents rbtnSqlAzure As RadioButton
        Friend WithEvents rbtnSqlServerCE As RadioButton
        Friend WithEvents gbxServerType As GroupBox
        Friend WithEvents rbtnMySql As RadioButton
        Friend WithEvents rbtnOracle As RadioButton
        <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AddServerDlg))
            Me.btnOk = New System.Windows.Forms.Button()
            Me.btnCancel = New System.Windows.Forms.Button()
            Me.rbtnMicrosoftAccess = New System.Windows.Forms.RadioButton()
            Me.rbtnSqlServer = New System.Windows.Forms.RadioButton()
            Me.rbtnSqlAzure = New System.Windows.Forms.RadioButton()
            Me.rbtnSqlServerCE = New System.Windows.Forms.RadioButton()
            Me.gbxServerType = New System.Windows.Forms.GroupBox()
            Me.rbtnMySql = New System.Windows.Forms.RadioButton()
            Me.rbtnOracle = New System.Windows.Forms.RadioButton()
            Me.gbxServerType.SuspendLayout()
            Me.SuspendLayout()
            '
            'btnOk
            '
            Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.System
            Me.btnOk.Location = New System.Drawing.Point(16, 202)
            Me.btnOk.Name = "btnOk"
            Me.btnOk.Size = New System.Drawing.Size(75, 23)
            Me.btnOk.TabIndex = 1
            Me.btnOk.Text = "OK"
            '
            'btnCancel
            '
            Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
            Me.btnCancel.Location = New System.Drawing.Point(104, 202)
            Me.btnCancel.Name = "btnCancel"
            Me.btnCancel.Size = New System.Drawing.Size(75, 23)
            Me.btnCancel.TabIndex = 2
            Me.btnCancel.Text = "Cancel"
            '
            'rbtnMicrosoftAccess
            '
            Me.rbtnMicrosoftAccess.Checked = True
            Me.rbtnMicrosoftAccess.Location = New System.Drawing.Point(16, 24)
            Me.rbtnMicrosoftAccess.Name = "rbtnMicrosoftAccess"
            Me.rbtnMicrosoftAccess.Size = New System.Drawing.Size(152, 24)
            Me.rbtnMicrosoftAccess.TabIndex = 0
            Me.rbtnMicrosoftAccess.TabStop = True
            Me.rbtnMicrosoftAccess.Text = "Microsoft &Access"
            '
            'rbtnSqlServer
            '
            Me.rbtnSqlServer.Location = New System.Drawing.Point(16, 72)
            Me.rbtnSqlServer.Name = "rbtnSqlServer"
            Me.rbtnSqlServer.Size = New System.Drawing.Size(152, 24)
            Me.rbtnSqlServer.TabIndex = 1
            Me.rbtnSqlServer.Text = "Microsoft &SQL Server"
            '
            'rbtnSqlAzure
            '
            Me.rbtnSqlAzure.Location = New System.Drawing.Point(16, 48)
            Me.rbtnSqlAzure.Name = "rbtnSqlAzure"
            Me.rbtnSqlAzure.Size = New System.Drawing.Size(152, 24)
            Me.rbtnSqlAzure.TabIndex = 1
            Me.rbtnSqlAzure.Text = "Microsoft SQL A&zure"
            '
            'rbtnSqlServerCE
            '
            Me.rbtnSqlServerCE.Location = New System.Drawing.Point(16, 96)
            Me.rbtnSqlServerCE.Name = "rbtnSqlAzure"
            Me.rbtnSqlServerCE.Size = New System.Drawing.Size(152, 24)
            Me.rbtnSqlServerCE.TabIndex = 1
            Me.rbtnSqlServerCE.Text = "Microsoft SQL Server &CE"
            '
            'gbxServerType
            '
            Me.gbxServerType.Controls.Add(Me.rbtnMySql)
            Me.gbxServerType.Controls.Add(Me.rbtnOracle)
            Me.gbxServerType.Controls.Add(Me.rbtnMicrosoftAccess)
            Me.gbxServerType.Controls.Add(Me.rbtnSqlServer)
            Me.gbxServerType.Controls.Add(Me.rbtnSqlAzure)
            Me.gbxServerType.Controls.Add(Me.rbtnSqlServerCE)
            Me.gbxServerType.Location = New System.Drawing.Point(8, 16)
            Me.gbxServerType.Name = "gbxServerType"
            Me.gbxServerType.Size = New System.Drawing.Size(184, 176)
            Me.gbxServerType.TabIndex = 0
            Me.gbxServerType.TabStop = False
            Me.gbxServerType.Text = "Database Server Type"
            '
            'rbtnMySql
            '
            Me.rbtnMySql.Location = New System.Drawing.Point(16, 120)
            Me.rbtnMySql.Name = "rbtnMySql"
            Me.rbtnMySql.Size = New System.Drawing.Size(152, 24)
            Me.rbtnMySql.TabIndex = 2
            Me.rbtnMySql.Text = "&MySQL"
            '
            'rbtnOracle
            '
            Me.rbtnOracle.Location = New System.Drawing.Point(16, 144)
            Me.rbtnOracle.Name = "rbtnOracle"
            Me.rbtnOracle.Size = New System.Drawing.Size(152, 24)
            Me.rbtnOracle.TabIndex = 3
            Me.rbtnOracle.Text = "&Oracle"
            '
            'AddServerDlg
            '
            Me.AcceptButton = Me.btnOk
            Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
            Me.CancelButton = Me.btnCancel
            Me.ClientSize = New System.Drawing.Size(202, 240)
            Me.Controls.Add(Me.btnCancel)
            Me.Controls.Add(Me.btnOk)
            Me.Controls.Add(Me.gbxServerType)
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
            Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.Name = "AddServerDlg"
            Me.ShowInTaskbar = False
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
            Me.Text = "Add Database Server"
            Me.gbxServerType.ResumeLayout(False)
            Me.ResumeLayout(False)

        End Sub
    End Class
End Namespace
