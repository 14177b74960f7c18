Namespace DesignerUI
Partial Class DatabaseServerSelection
    Inherits System.Windows.Forms.UserControl

    'UserControl1 overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents btnMultDb As System.Windows.Forms.Button
    Friend WithEvents pnlServers As System.Windows.Forms.Panel
    Friend WithEvents gbxServers As System.Windows.Forms.GroupBox
    Friend WithEvents btnAdd As System.Windows.Forms.Button
    Friend WithEvents btnRemove As System.Windows.Forms.Button
    Friend WithEvents lstConnectedServers As System.Windows.Forms.ListBox
    Friend WithEvents pnlHelpLinks As System.Windows.Forms.Panel
    Friend WithEvents lnkDatabaseRequirements As System.Windows.Forms.LinkLabel
    Friend WithEvents lnkSystemRequirements As System.Windows.Forms.LinkLabel
    Friend WithEvents lnkProductionServer As System.Windows.Forms.LinkLabel
    Friend WithEvents pnlServerType As System.Windows.Forms.Panel
    Friend WithEvents rbtnOracle As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnMicrosoftAccess As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnSqlServer As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnSqlAzure As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnSqlServerCE As System.Windows.Forms.RadioButton
    Friend WithEvents pnlConnectionInformation As System.Windows.Forms.Panel
    Friend WithEvents rbtnMySql As System.Windows.Forms.RadioButton

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.pnlServers = New System.Windows.Forms.Panel()
        Me.pnlHelpLinks = New System.Windows.Forms.Panel()
        Me.lnkDatabaseRequirements = New System.Windows.Forms.LinkLabel()
        Me.lnkSystemRequirements = New System.Windows.Forms.LinkLabel()
        Me.lnkProductionServer = New System.Windows.Forms.LinkLabel()
        Me.gbxServers = New System.Windows.Forms.GroupBox()
        Me.btnAdd = New System.Windows.Forms.Button()
        Me.btnRemove = New System.Windows.Forms.Button()
        Me.lstConnectedServers = New System.Windows.Forms.ListBox()
        Me.pnlServerType = New System.Windows.Forms.Panel()
        Me.btnMultDb = New System.Windows.Forms.Button()
        Me.rbtnMySql = New System.Windows.Forms.RadioButton()
        Me.rbtnOracle = New System.Windows.Forms.RadioButton()
        Me.rbtnMicrosoftAccess = New System.Windows.Forms.RadioButton()
        Me.rbtnSqlServer = New System.Windows.Forms.RadioButton()
        Me.rbtnSqlAzure = New System.Windows.Forms.RadioButton()
        Me.rbtnSqlServerCE = New System.Windows.Forms.RadioButton()
        Me.pnlConnectionInformation = New System.Windows.Forms.Panel()
        Me.pnlServers.SuspendLayout()
        Me.pnlHelpLinks.SuspendLayout()
        Me.gbxServers.SuspendLayout()
        Me.pnlServerType.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlServers
        '
        Me.pnlServers.AutoSize = True
        Me.pnlServers.Controls.Add(Me.pnlHelpLinks)
        Me.pnlServers.Controls.Add(Me.gbxServers)
        Me.pnlServers.Controls.Add(Me.pnlServerType)
        Me.pnlServers.Dock = System.Windows.Forms.DockStyle.Left
        Me.pnlServers.Location = New System.Drawing.Point(0, 0)
        Me.pnlServers.Name = "pnlServers"
        Me.pnlServers.Size = New System.Drawing.Size(316, 500)
        Me.pnlServers.TabIndex = 24
        '
        'pnlHelpLinks
        '
        Me.pnlHelpLinks.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlHelpLinks.AutoSize = True
        Me.pnlHelpLinks.Controls.Add(Me.lnkDatabaseRequirements)
        Me.pnlHelpLinks.Controls.Add(Me.lnkSystemRequirements)
        Me.pnlHelpLinks.Controls.Add(Me.lnkProductionServer)
        Me.pnlHelpLinks.Location = New System.Drawing.Point(8, 210)
        Me.pnlHelpLinks.Name = "pnlHelpLinks"
        Me.pnlHelpLinks.Size = New System.Drawing.Size(295, 65)
        Me.pnlHelpLinks.TabIndex = 21
        '
        'lnkDatabaseRequirements
        '
        Me.lnkDatabaseRequirements.AutoSize = True
        Me.lnkDatabaseRequirements.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.lnkDatabaseRequirements.LinkColor = System.Drawing.Color.Black
        Me.lnkDatabaseRequirements.Location = New System.Drawing.Point(8, 4)
        Me.lnkDatabaseRequirements.Name = "lnkDatabaseRequirements"
        Me.lnkDatabaseRequirements.Size = New System.Drawing.Size(116, 13)
        Me.lnkDatabaseRequirements.TabIndex = 28
        Me.lnkDatabaseRequirements.TabStop = True
        Me.lnkDatabaseRequirements.Text = "Database requirements"
        '
        'lnkSystemRequirements
        '
        Me.lnkSystemRequirements.AutoSize = True
        Me.lnkSystemRequirements.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.lnkSystemRequirements.LinkColor = System.Drawing.Color.Black
        Me.lnkSystemRequirements.Location = New System.Drawing.Point(8, 28)
        Me.lnkSystemRequirements.Name = "lnkSystemRequirements"
        Me.lnkSystemRequirements.Size = New System.Drawing.Size(104, 13)
        Me.lnkSystemRequirements.TabIndex = 29
        Me.lnkSystemRequirements.TabStop = True
        Me.lnkSystemRequirements.Text = "System requirements"
        '
        'lnkProductionServer
        '
        Me.lnkProductionServer.AutoSize = True
        Me.lnkProductionServer.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.lnkProductionServer.LinkColor = System.Drawing.Color.Black
        Me.lnkProductionServer.Location = New System.Drawing.Point(8, 52)
        Me.lnkProductionServer.Name = "lnkProductionServer"
        Me.lnkProductionServer.Size = New System.Drawing.Size(154, 13)
        Me.lnkProductionServer.TabIndex = 32
        Me.lnkProductionServer.TabStop = True
        Me.lnkProductionServer.Text = "Configuring a production server"
        '
        'gbxServers
        '
        Me.gbxServers.Controls.Add(Me.btnAdd)
        Me.gbxServers.Controls.Add(Me.btnRemove)
        Me.gbxServers.Controls.Add(Me.lstConnectedServers)
        Me.gbxServers.Location = New System.Drawing.Point(8, 8)
        Me.gbxServers.Name = "gbxServers"
        Me.gbxServers.Size = New System.Drawing.Size(215, 181)
        Me.gbxServers.TabIndex = 20
        Me.gbxServers.TabStop = False
        Me.gbxServers.Text = "&Database Servers"
        '
        'btnAdd
        '
        Me.btnAdd.AutoSize = True
        Me.btnAdd.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnAdd.Location = New System.Drawing.Point(10, 141)
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.Size = New System.Drawing.Size(90, 26)
        Me.btnAdd.TabIndex = 3
        Me.btnAdd.Text = "&Add..."
        '
        'btnRemove
        '
        Me.btnRemove.AutoSize = True
        Me.btnRemove.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnRemove.Location = New System.Drawing.Point(117, 141)
        Me.btnRemove.Name = "btnRemove"
        Me.btnRemove.Size = New System.Drawing.Size(90, 26)
        Me.btnRemove.TabIndex = 2
        Me.btnRemove.Text = "&Remove"
        '
        'lstConnectedServers
        '
        Me.lstConnectedServers.DisplayMember = "DatabaseServerDisplayName"
        Me.lstConnectedServers.HorizontalScrollbar = True
        Me.lstConnectedServers.Location = New System.Drawing.Point(10, 16)
        Me.lstConnectedServers.Name = "lstConnectedServers"
        Me.lstConnectedServers.Size = New System.Drawing.Size(197, 95)
        Me.lstConnectedServers.TabIndex = 1
        '
        'pnlServerType
        '
        Me.pnlServerType.AutoSize = True
        Me.pnlServerType.Controls.Add(Me.btnMultDb)
        Me.pnlServerType.Controls.Add(Me.rbtnMySql)
        Me.pnlServerType.Controls.Add(Me.rbtnOracle)
        Me.pnlServerType.Controls.Add(Me.rbtnMicrosoftAccess)
        Me.pnlServerType.Controls.Add(Me.rbtnSqlServer)
        Me.pnlServerType.Controls.Add(Me.rbtnSqlAzure)
        Me.pnlServerType.Controls.Add(Me.rbtnSqlServerCE)
        Me.pnlServerType.Location = New System.Drawing.Point(8, 239)
        Me.pnlServerType.Name = "pnlServerType"
        Me.pnlServerType.Size = New System.Drawing.Size(218, 200)
        Me.pnlServerType.TabIndex = 0
        '
        'btnMultDb
        '
        Me.btnMultDb.AutoSize = True
        Me.btnMultDb.Location = New System.Drawing.Point(16, 152)
        Me.btnMultDb.Name = "btnMultDb"
        Me.btnMultDb.Size = New System.Drawing.Size(174, 27)
        Me.btnMultDb.TabIndex = 22
        Me.btnMultDb.Text = "&Add Additional Servers..."
        Me.btnMultDb.UseVisualStyleBackColor = True
        '
        'rbtnMySql
        '
        Me.rbtnMySql.AutoSize = True
        Me.rbtnMySql.Location = New System.Drawing.Point(16, 96)
        Me.rbtnMySql.Name = "rbtnMySql"
        Me.rbtnMySql.Size = New System.Drawing.Size(60, 17)
        Me.rbtnMySql.TabIndex = 4
        Me.rbtnMySql.Text = "M&ySQL"
        '
        'rbtnOracle
        '
        Me.rbtnOracle.AutoSize = True
        Me.rbtnOracle.Location = New System.Drawing.Point(16, 120)
        Me.rbtnOracle.Name = "rbtnOracle"
        Me.rbtnOracle.Size = New System.Drawing.Size(56, 17)
        Me.rbtnOracle.TabIndex = 5
        Me.rbtnOracle.Text = "&Oracle"
        '
        'rbtnMicrosoftAccess
        '
        Me.rbtnMicrosoftAccess.AutoSize = True
        Me.rbtnMicrosoftAccess.Checked = True
        Me.rbtnMicrosoftAccess.Location = New System.Drawing.Point(16, 0)
        Me.rbtnMicrosoftAccess.Name = "rbtnMicrosoftAccess"
        Me.rbtnMicrosoftAccess.Size = New System.Drawing.Size(106, 17)
        Me.rbtnMicrosoftAccess.TabIndex = 0
        Me.rbtnMicrosoftAccess.TabStop = True
        Me.rbtnMicrosoftAccess.Text = "&Microsoft Access"
        '
        'rbtnSqlServer
        '
        Me.rbtnSqlServer.AutoSize = True
        Me.rbtnSqlServer.Location = New System.Drawing.Point(16, 48)
        Me.rbtnSqlServer.Name = "rbtnSqlServer"
        Me.rbtnSqlServer.Size = New System.Drawing.Size(126, 17)
        Me.rbtnSqlServer.TabIndex = 2
        Me.rbtnSqlServer.TabStop = True
        Me.rbtnSqlServer.Text = "Microsoft S&QL Server"
        '
        'rbtnSqlAzure
        '
        Me.rbtnSqlAzure.AutoSize = True
        Me.rbtnSqlAzure.Location = New System.Drawing.Point(16, 24)
        Me.rbtnSqlAzure.Name = "rbtnSqlAzure"
        Me.rbtnSqlAzure.Size = New System.Drawing.Size(122, 17)
        Me.rbtnSqlAzure.TabIndex = 1
        Me.rbtnSqlAzure.TabStop = True
        Me.rbtnSqlAzure.Text = "Microsoft SQL A&zure"
        '
        'rbtnSqlServerCE
        '
        Me.rbtnSqlServerCE.AutoSize = True
        Me.rbtnSqlServerCE.Location = New System.Drawing.Point(16, 72)
        Me.rbtnSqlServerCE.Name = "rbtnSqlServerCE"
        Me.rbtnSqlServerCE.Size = New System.Drawing.Size(143, 17)
        Me.rbtnSqlServerCE.TabIndex = 3
        Me.rbtnSqlServerCE.TabStop = True
        Me.rbtnSqlServerCE.Text = "Microsoft SQL Server &CE"
        '
        'pnlConnectionInformation
        '
        Me.pnlConnectionInformation.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlConnectionInformation.Location = New System.Drawing.Point(316, 0)
        Me.pnlConnectionInformation.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlConnectionInformation.Name = "pnlConnectionInformation"
        Me.pnlConnectionInformation.Size = New System.Drawing.Size(735, 500)
        Me.pnlConnectionInformation.TabIndex = 25
        '
        'DatabaseServerSelection
        '
        Me.Controls.Add(Me.pnlConnectionInformation)
        Me.Controls.Add(Me.pnlServers)
        Me.Name = "DatabaseServerSelection"
        Me.Size = New System.Drawing.Size(1051, 500)
        Me.pnlServers.ResumeLayout(False)
        Me.pnlServers.PerformLayout()
        Me.pnlHelpLinks.ResumeLayout(False)
        Me.pnlHelpLinks.PerformLayout()
        Me.gbxServers.ResumeLayout(False)
        Me.gbxServers.PerformLayout()
        Me.pnlServerType.ResumeLayout(False)
        Me.pnlServerType.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
End Namespace
