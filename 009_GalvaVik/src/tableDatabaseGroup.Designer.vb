Partial Class tableDatabaseGroup
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents cmbDatabase As GalvaVik.Designer.ComboBoxToolTip
    Friend WithEvents lblDatabase As System.Windows.Forms.Label
    Friend WithEvents InfoTipTable As GalvaVik.DesignerUI.InfoTip
    Friend WithEvents cmbTable As GalvaVik.Designer.ComboBoxToolTip
    Friend WithEvents lblTable As System.Windows.Forms.Label
    Friend WithEvents btnMore As System.Windows.Forms.Button
    Friend WithEvents cmbServers As GalvaVik.Designer.ComboBoxToolTip
    Friend WithEvents lblServers As System.Windows.Forms.Label

    'UserControl overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
            AddSvrDlg = Nothing
        End If
        MyBase.Dispose(disposing)
    End Sub
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.cmbDatabase = New GalvaVik.Designer.ComboBoxToolTip
        Me.lblDatabase = New System.Windows.Forms.Label
        Me.InfoTipTable = New GalvaVik.DesignerUI.InfoTip
        Me.cmbTable = New GalvaVik.Designer.ComboBoxToolTip
        Me.lblTable = New System.Windows.Forms.Label
        Me.btnMore = New System.Windows.Forms.Button
        Me.cmbServers = New GalvaVik.Designer.ComboBoxToolTip
        Me.lblServers = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'cmbDatabase
        '
        Me.cmbDatabase.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDatabase.Location = New System.Drawing.Point(145, 24)
        Me.cmbDatabase.MaxDropDownItems = 22
        Me.cmbDatabase.Name = "cmbDatabase"
        Me.cmbDatabase.Size = New System.Drawing.Size(190, 24)
        Me.cmbDatabase.TabIndex = 5
        '
        'lblDatabase
        '
        Me.lblDatabase.AutoSize = True
        Me.lblDatabase.Location = New System.Drawing.Point(8, 24)
        Me.lblDatabase.Name = "lblDatabase"
        Me.lblDatabase.Size = New System.Drawing.Size(71, 16)
        Me.lblDatabase.TabIndex = 4
        Me.lblDatabase.Text = "&Database:"
        Me.lblDatabase.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'InfoTipTable
        '
        Me.InfoTipTable.Location = New System.Drawing.Point(340, 48)
        Me.InfoTipTable.Name = "InfoTipTable"
        Me.InfoTipTable.Size = New System.Drawing.Size(16, 16)
        Me.InfoTipTable.TabIndex = 9
        Me.InfoTipTable.TabStop = False
        '
        'cmbTable
        '
        Me.cmbTable.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTable.Location = New System.Drawing.Point(145, 48)
        Me.cmbTable.MaxDropDownItems = 22
        Me.cmbTable.Name = "cmbTable"
        Me.cmbTable.Size = New System.Drawing.Size(190, 24)
        Me.cmbTable.TabIndex = 8
        '
        'lblTable
        '
        Me.lblTable.AutoSize = True
        Me.lblTable.Location = New System.Drawing.Point(8, 48)
        Me.lblTable.Name = "lblTable"
        Me.lblTable.Size = New System.Drawing.Size(139, 16)
        Me.lblTable.TabIndex = 7
        Me.lblTable.Text = "&Table or View:"
        Me.lblTable.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btnMore
        '
        Me.btnMore.AutoSize = True
        Me.btnMore.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnMore.Location = New System.Drawing.Point(340, 0)
        Me.btnMore.Name = "btnMore"
        Me.btnMore.Size = New System.Drawing.Size(62, 25)
        Me.btnMore.TabIndex = 2
        Me.btnMore.Text = "&More..."
        '
        'cmbServers
        '
        Me.cmbServers.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbServers.Location = New System.Drawing.Point(145, 0)
        Me.cmbServers.MaxDropDownItems = 22
        Me.cmbServers.Name = "cmbServers"
        Me.cmbServers.Size = New System.Drawing.Size(190, 24)
        Me.cmbServers.TabIndex = 1
        '
        'lblServers
        '
        Me.lblServers.AutoSize = True
        Me.lblServers.Location = New System.Drawing.Point(8, 0)
        Me.lblServers.Name = "lblServers"
        Me.lblServers.Size = New System.Drawing.Size(51, 16)
        Me.lblServers.TabIndex = 0
        Me.lblServers.Text = "&Server:"
        Me.lblServers.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tableDatabaseGroup
        '
        Me.Controls.Add(Me.cmbServers)
        Me.Controls.Add(Me.lblServers)
        Me.Controls.Add(Me.btnMore)
        Me.Controls.Add(Me.cmbDatabase)
        Me.Controls.Add(Me.lblDatabase)
        Me.Controls.Add(Me.InfoTipTable)
        Me.Controls.Add(Me.cmbTable)
        Me.Controls.Add(Me.lblTable)
        Me.Name = "tableDatabaseGroup"
        Me.Size = New System.Drawing.Size(428, 72)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
