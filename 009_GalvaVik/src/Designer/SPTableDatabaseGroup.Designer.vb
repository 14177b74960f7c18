Namespace Designer

    Partial Class SPTableDatabaseGroup
        Inherits System.Windows.Forms.UserControl

#Region " Windows Form Designer generated code "

        'UserControl overrides dispose to clean up the component list.
        Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
                Me.AddSvrDlg = Nothing
            End If
            MyBase.Dispose(disposing)
        End Sub

        'Required by the Windows Form Designer
        Private components As System.ComponentModel.IContainer

        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.  
        'Do not modify it using the code editor.
        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
            Me.cmbDatabase = New GalvaVik.Designer.ComboBoxToolTip()
            Me.lblDatabase = New System.Windows.Forms.Label()
            Me.InfoTipWebsTable = New GalvaVik.DesignerUI.InfoTip()
            Me.cmbWebsTable = New GalvaVik.Designer.ComboBoxToolTip()
            Me.lblWebsTable = New System.Windows.Forms.Label()
            Me.InfoTipGroupsTable = New GalvaVik.DesignerUI.InfoTip()
            Me.cmbGroupsTable = New GalvaVik.Designer.ComboBoxToolTip()
            Me.lblGroupsTable = New System.Windows.Forms.Label()
            Me.btnMore = New System.Windows.Forms.Button()
            Me.cmbServers = New GalvaVik.Designer.ComboBoxToolTip()
            Me.lblServers = New System.Windows.Forms.Label()
            Me.SuspendLayout()
            '
            'cmbDatabase
            '
            Me.cmbDatabase.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
            Me.cmbDatabase.Location = New System.Drawing.Point(170, 24)
            Me.cmbDatabase.MaxDropDownItems = 22
            Me.cmbDatabase.Name = "cmbDatabase"
            Me.cmbDatabase.Size = New System.Drawing.Size(492, 21)
            Me.cmbDatabase.TabIndex = 5
            '
            'lblDatabase
            '
            Me.lblDatabase.Location = New System.Drawing.Point(8, 24)
            Me.lblDatabase.Name = "lblDatabase"
            Me.lblDatabase.Size = New System.Drawing.Size(157, 30)
            Me.lblDatabase.TabIndex = 4
            Me.lblDatabase.Text = "Web Application/&Database:"
            Me.lblDatabase.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            '
            'InfoTipWebsTable
            '
            Me.InfoTipWebsTable.AutomaticDelay = 500
            Me.InfoTipWebsTable.AutoPopDelay = 5000
            Me.InfoTipWebsTable.InfoText = "Table containing SiteId and FullUrl fields. Usually 'Webs' table."
            Me.InfoTipWebsTable.InitialDelay = 500
            Me.InfoTipWebsTable.Location = New System.Drawing.Point(670, 48)
            Me.InfoTipWebsTable.Name = "InfoTipWebsTable"
            Me.InfoTipWebsTable.Size = New System.Drawing.Size(16, 16)
            Me.InfoTipWebsTable.TabIndex = 9
            Me.InfoTipWebsTable.TabStop = False
            Me.InfoTipWebsTable.Visible = False
            '
            'cmbWebsTable
            '
            Me.cmbWebsTable.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
            Me.cmbWebsTable.Location = New System.Drawing.Point(170, 48)
            Me.cmbWebsTable.MaxDropDownItems = 100
            Me.cmbWebsTable.Name = "cmbWebsTable"
            Me.cmbWebsTable.Size = New System.Drawing.Size(492, 21)
            Me.cmbWebsTable.TabIndex = 8
            Me.cmbWebsTable.Visible = False
            '
            'lblWebsTable
            '
            Me.lblWebsTable.Location = New System.Drawing.Point(8, 48)
            Me.lblWebsTable.Name = "lblWebsTable"
            Me.lblWebsTable.Size = New System.Drawing.Size(150, 23)
            Me.lblWebsTable.TabIndex = 7
            Me.lblWebsTable.Text = "&Webs Table:"
            Me.lblWebsTable.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            Me.lblWebsTable.Visible = False
            '
            'InfoTipGroupsTable
            '
            Me.InfoTipGroupsTable.AutomaticDelay = 500
            Me.InfoTipGroupsTable.AutoPopDelay = 5000
            Me.InfoTipGroupsTable.InfoText = "Table containing Groups names and IDs. Usually 'Groups' table."
            Me.InfoTipGroupsTable.InitialDelay = 500
            Me.InfoTipGroupsTable.Location = New System.Drawing.Point(670, 72)
            Me.InfoTipGroupsTable.Name = "InfoTipGroupsTable"
            Me.InfoTipGroupsTable.Size = New System.Drawing.Size(16, 16)
            Me.InfoTipGroupsTable.TabIndex = 12
            Me.InfoTipGroupsTable.TabStop = False
            Me.InfoTipGroupsTable.Visible = False
            '
            'cmbGroupsTable
            '
            Me.cmbGroupsTable.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
            Me.cmbGroupsTable.Location = New System.Drawing.Point(170, 72)
            Me.cmbGroupsTable.MaxDropDownItems = 100
            Me.cmbGroupsTable.Name = "cmbGroupsTable"
            Me.cmbGroupsTable.Size = New System.Drawing.Size(492, 21)
            Me.cmbGroupsTable.TabIndex = 11
            Me.cmbGroupsTable.Visible = False
            '
            'lblGroupsTable
            '
            Me.lblGroupsTable.Location = New System.Drawing.Point(8, 72)
            Me.lblGroupsTable.Name = "lblGroupsTable"
            Me.lblGroupsTable.Size = New System.Drawing.Size(150, 23)
            Me.lblGroupsTable.TabIndex = 10
            Me.lblGroupsTable.Text = "&Groups Table:"
            Me.lblGroupsTable.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            Me.lblGroupsTable.Visible = False
            '
            'btnMore
            '
            Me.btnMore.FlatStyle = System.Windows.Forms.FlatStyle.System
            Me.btnMore.Location = New System.Drawing.Point(670, 0)
            Me.btnMore.Name = "btnMore"
            Me.btnMore.Size = New System.Drawing.Size(60, 23)
            Me.btnMore.TabIndex = 2
            Me.btnMore.Text = "&Add..."
            Me.btnMore.Enabled = True
            '
            'cmbServers
            '
            Me.cmbServers.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
            Me.cmbServers.Location = New System.Drawing.Point(170, 0)
            Me.cmbServers.MaxDropDownItems = 22
            Me.cmbServers.Name = "cmbServers"
            Me.cmbServers.Size = New System.Drawing.Size(492, 21)
            Me.cmbServers.TabIndex = 1
            '
            'lblServers
            '
            Me.lblServers.Location = New System.Drawing.Point(8, 0)
            Me.lblServers.Name = "lblServers"
            Me.lblServers.Size = New System.Drawing.Size(150, 23)
            Me.lblServers.TabIndex = 0
            Me.lblServers.Text = "&SQL Server:"
            Me.lblServers.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            '
            'tableDatabaseGroup
            '
            Me.Controls.Add(Me.cmbServers)
            Me.Controls.Add(Me.lblServers)
            Me.Controls.Add(Me.btnMore)
            Me.Controls.Add(Me.cmbDatabase)
            Me.Controls.Add(Me.lblDatabase)
            Me.Controls.Add(Me.InfoTipWebsTable)
            Me.Controls.Add(Me.cmbWebsTable)
            Me.Controls.Add(Me.lblWebsTable)
            Me.Controls.Add(Me.InfoTipGroupsTable)
            Me.Controls.Add(Me.cmbGroupsTable)
            Me.Controls.Add(Me.lblGroupsTable)
            Me.Name = "tableDatabaseGroup"
            Me.Size = New System.Drawing.Size(780, 210)
            Me.ResumeLayout(False)

        End Sub

#End Region

        Friend WithEvents cmbDatabase As GalvaVik.Designer.ComboBoxToolTip
        Friend WithEvents lblDatabase As System.Windows.Forms.Label
        Friend WithEvents InfoTipWebsTable As GalvaVik.DesignerUI.InfoTip
        Friend WithEvents cmbWebsTable As GalvaVik.Designer.ComboBoxToolTip
        Friend WithEvents lblWebsTable As System.Windows.Forms.Label
        Friend WithEvents InfoTipGroupsTable As GalvaVik.DesignerUI.InfoTip
        Friend WithEvents cmbGroupsTable As GalvaVik.Designer.ComboBoxToolTip
        Friend WithEvents lblGroupsTable As System.Windows.Forms.Label
        Friend WithEvents btnMore As System.Windows.Forms.Button
        Friend WithEvents cmbServers As GalvaVik.Designer.ComboBoxToolTip
        Friend WithEvents lblServers As System.Windows.Forms.Label

    End Class

End Namespace
