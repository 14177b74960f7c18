Namespace DesignerUI
Partial Class TuningDialog
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents pnlTuning As System.Windows.Forms.Panel
    Friend WithEvents lblDatabase As System.Windows.Forms.Label
    Friend WithEvents btnDatabase As System.Windows.Forms.RadioButton
    Friend WithEvents lblFile As System.Windows.Forms.Label
    Friend WithEvents btnFile As System.Windows.Forms.RadioButton
    Friend WithEvents lblSession As System.Windows.Forms.Label
    Friend WithEvents btnSession As System.Windows.Forms.RadioButton
    Friend WithEvents lblPage As System.Windows.Forms.Label
    Friend WithEvents btnPage As System.Windows.Forms.RadioButton
    Friend WithEvents lblView As System.Windows.Forms.Label
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnHelp As System.Windows.Forms.Button
    Friend WithEvents btnCache As System.Windows.Forms.RadioButton
    Friend WithEvents lblCache As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(TuningDialog))
        Me.pnlTuning = New System.Windows.Forms.Panel
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnHelp = New System.Windows.Forms.Button
        Me.lblDatabase = New System.Windows.Forms.Label
        Me.btnDatabase = New System.Windows.Forms.RadioButton
        Me.lblFile = New System.Windows.Forms.Label
        Me.btnFile = New System.Windows.Forms.RadioButton
        Me.lblCache = New System.Windows.Forms.Label
        Me.btnCache = New System.Windows.Forms.RadioButton
        Me.lblSession = New System.Windows.Forms.Label
        Me.btnSession = New System.Windows.Forms.RadioButton
        Me.lblPage = New System.Windows.Forms.Label
        Me.btnPage = New System.Windows.Forms.RadioButton
        Me.lblView = New System.Windows.Forms.Label
        Me.pnlTuning.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlTuning
        '
        Me.pnlTuning.Controls.Add(Me.btnOK)
        Me.pnlTuning.Controls.Add(Me.btnCancel)
        Me.pnlTuning.Controls.Add(Me.btnHelp)
        Me.pnlTuning.Controls.Add(Me.lblDatabase)
        Me.pnlTuning.Controls.Add(Me.btnDatabase)
        Me.pnlTuning.Controls.Add(Me.lblFile)
        Me.pnlTuning.Controls.Add(Me.btnFile)
        Me.pnlTuning.Controls.Add(Me.lblCache)
        Me.pnlTuning.Controls.Add(Me.btnCache)
        Me.pnlTuning.Controls.Add(Me.lblSession)
        Me.pnlTuning.Controls.Add(Me.btnSession)
        Me.pnlTuning.Controls.Add(Me.lblPage)
        Me.pnlTuning.Controls.Add(Me.btnPage)
        Me.pnlTuning.Controls.Add(Me.lblView)
        Me.pnlTuning.Location = New System.Drawing.Point(0, 0)
        Me.pnlTuning.Name = "pnlTuning"
        Me.pnlTuning.Size = New System.Drawing.Size(416, 296)
        Me.pnlTuning.TabIndex = 27
        '
        'btnOK
        '
        Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOK.Location = New System.Drawing.Point(168, 260)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 44
        Me.btnOK.Text = "OK"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(248, 260)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 45
        Me.btnCancel.Text = "Cancel"
        '
        'btnHelp
        '
        Me.btnHelp.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnHelp.Location = New System.Drawing.Point(328, 260)
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Size = New System.Drawing.Size(75, 23)
        Me.btnHelp.TabIndex = 46
        Me.btnHelp.Text = "Help"
        '
        'lblDatabase
        '
        Me.lblDatabase.BackColor = System.Drawing.Color.Transparent
        Me.lblDatabase.Location = New System.Drawing.Point(32, 224)
        Me.lblDatabase.Name = "lblDatabase"
        Me.lblDatabase.Size = New System.Drawing.Size(376, 24)
        Me.lblDatabase.TabIndex = 43
        Me.lblDatabase.Text = "Slower, but reduces page size.  Must provide database connection string and conf" & _
            "iguration in Web.config."
        Me.lblDatabase.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btnDatabase
        '
        Me.btnDatabase.Location = New System.Drawing.Point(16, 204)
        Me.btnDatabase.Name = "btnDatabase"
        Me.btnDatabase.Size = New System.Drawing.Size(144, 16)
        Me.btnDatabase.TabIndex = 42
        Me.btnDatabase.Text = "&Database"
        '
        'lblFile
        '
        Me.lblFile.Location = New System.Drawing.Point(32, 184)
        Me.lblFile.Name = "lblFile"
        Me.lblFile.Size = New System.Drawing.Size(160, 16)
        Me.lblFile.TabIndex = 41
        Me.lblFile.Text = "Slower, but reduces page size."
        '
        'btnFile
        '
        Me.btnFile.Location = New System.Drawing.Point(16, 164)
        Me.btnFile.Name = "btnFile"
        Me.btnFile.Size = New System.Drawing.Size(144, 16)
        Me.btnFile.TabIndex = 40
        Me.btnFile.Text = "&File"
        '
        'lblCache
        '
        Me.lblCache.Location = New System.Drawing.Point(32, 144)
        Me.lblCache.Name = "lblCache"
        Me.lblCache.Size = New System.Drawing.Size(264, 16)
        Me.lblCache.TabIndex = 39
        Me.lblCache.Text = "Similar to Session, but has more timeout options."
        '
        'btnCache
        '
        Me.btnCache.Location = New System.Drawing.Point(16, 124)
        Me.btnCache.Name = "btnCache"
        Me.btnCache.Size = New System.Drawing.Size(144, 16)
        Me.btnCache.TabIndex = 38
        Me.btnCache.Text = "&Cache"
        '
        'lblSession
        '
        Me.lblSession.BackColor = System.Drawing.Color.Transparent
        Me.lblSession.Location = New System.Drawing.Point(32, 96)
        Me.lblSession.Name = "lblSession"
        Me.lblSession.Size = New System.Drawing.Size(376, 24)
        Me.lblSession.TabIndex = 37
        Me.lblSession.Text = "Better performance, but session data may be timed out or flushed to make room."
        Me.lblSession.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btnSession
        '
        Me.btnSession.Location = New System.Drawing.Point(16, 76)
        Me.btnSession.Name = "btnSession"
        Me.btnSession.Size = New System.Drawing.Size(144, 16)
        Me.btnSession.TabIndex = 36
        Me.btnSession.Text = "&Session"
        '
        'lblPage
        '
        Me.lblPage.Location = New System.Drawing.Point(32, 48)
        Me.lblPage.Name = "lblPage"
        Me.lblPage.Size = New System.Drawing.Size(376, 24)
        Me.lblPage.TabIndex = 35
        Me.lblPage.Text = "Increases page size considerably. Always works, but slower to encrypt, decrypt an" & _
            "d send."
        Me.lblPage.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btnPage
        '
        Me.btnPage.Location = New System.Drawing.Point(16, 28)
        Me.btnPage.Name = "btnPage"
        Me.btnPage.Size = New System.Drawing.Size(144, 16)
        Me.btnPage.TabIndex = 34
        Me.btnPage.Text = "&Page"
        '
        'lblView
        '
        Me.lblView.Location = New System.Drawing.Point(8, 8)
        Me.lblView.Name = "lblView"
        Me.lblView.Size = New System.Drawing.Size(176, 17)
        Me.lblView.TabIndex = 33
        Me.lblView.Text = "Store View State information in:"
        '
        'TuningDialog
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(418, 296)
        Me.Controls.Add(Me.pnlTuning)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "TuningDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Configure Application View State"
        Me.pnlTuning.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
