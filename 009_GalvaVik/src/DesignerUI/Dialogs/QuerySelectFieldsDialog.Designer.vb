Imports GalvaVik.Designer
Imports GalvaVik.CSharpUtilities.CustomControls
Imports GalvaVik.DesignerUI.DatabasePages
Imports GalvaVik.Designer.SchemaManagement

Namespace DesignerUI.Dialogs
Partial Class QuerySelectFieldsDialog
    Inherits System.Windows.Forms.Form

    'Overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Win Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Win Form Designer
    'It can be modified using the Win Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnHelp As System.Windows.Forms.Button
    Friend WithEvents bntCancel As System.Windows.Forms.Button
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents pnlBasic As System.Windows.Forms.Panel
    Friend WithEvents pnlButtons As System.Windows.Forms.Panel
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(QuerySelectFieldsDialog))
        Me.pnlBasic = New System.Windows.Forms.Panel()
        Me.tableStepInfo = New GalvaVik.DesignerUI.InfoTip()
        Me.tvSelectedFields = New GalvaVik.CSharpUtilities.CustomControls.MultiSelectTreeView()
        Me.tvAvailableTables = New GalvaVik.CSharpUtilities.CustomControls.MultiSelectTreeView()
        Me.btnDeleteAlias = New System.Windows.Forms.Button()
        Me.lblSelectedTables = New System.Windows.Forms.Label()
        Me.btnNewAlias = New System.Windows.Forms.Button()
        Me.lbAvailableFields = New System.Windows.Forms.ListBox()
        Me.btnRemove = New System.Windows.Forms.Button()
        Me.btnAdd = New System.Windows.Forms.Button()
        Me.lblAvailableTables = New System.Windows.Forms.Label()
        Me.lblDatabases = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.pnlButtons = New System.Windows.Forms.Panel()
        Me.btnHelp = New System.Windows.Forms.Button()
        Me.bntCancel = New System.Windows.Forms.Button()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.pnlBasic.SuspendLayout()
        Me.pnlButtons.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlBasic
        '
        Me.pnlBasic.Controls.Add(Me.tableStepInfo)
        Me.pnlBasic.Controls.Add(Me.tvSelectedFields)
        Me.pnlBasic.Controls.Add(Me.tvAvailableTables)
        Me.pnlBasic.Controls.Add(Me.btnDeleteAlias)
        Me.pnlBasic.Controls.Add(Me.lblSelectedTables)
        Me.pnlBasic.Controls.Add(Me.btnNewAlias)
        Me.pnlBasic.Controls.Add(Me.lbAvailableFields)
        Me.pnlBasic.Controls.Add(Me.btnRemove)
        Me.pnlBasic.Controls.Add(Me.btnAdd)
        Me.pnlBasic.Controls.Add(Me.lblAvailableTables)
        Me.pnlBasic.Controls.Add(Me.lblDatabases)
        Me.pnlBasic.Controls.Add(Me.Label1)
        Me.pnlBasic.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlBasic.Location = New System.Drawing.Point(0, 0)
        Me.pnlBasic.Name = "pnlBasic"
        Me.pnlBasic.Size = New System.Drawing.Size(644, 400)
        Me.pnlBasic.TabIndex = 28
        '
        'tableStepInfo
        '
        Me.tableStepInfo.AutomaticDelay = 100
        Me.tableStepInfo.AutoPopDelay = 30000
        Me.tableStepInfo.InfoText = "First select a table on the left, then select the fields to add and press the >> " & _
            "button."
        Me.tableStepInfo.InitialDelay = 100
        Me.tableStepInfo.Location = New System.Drawing.Point(160, 16)
        Me.tableStepInfo.Name = "tableStepInfo"
        Me.tableStepInfo.Size = New System.Drawing.Size(16, 16)
        Me.tableStepInfo.TabIndex = 41
        '
        'tvSelectedFields
        '
        Me.tvSelectedFields.HideSelection = False
        Me.tvSelectedFields.ImageIndex = -1
        Me.tvSelectedFields.Location = New System.Drawing.Point(424, 56)
        Me.tvSelectedFields.Name = "tvSelectedFields"
        Me.tvSelectedFields.SelectedImageIndex = -1
        Me.tvSelectedFields.Size = New System.Drawing.Size(208, 277)
        Me.tvSelectedFields.Sorted = True
        Me.tvSelectedFields.TabIndex = 40
        '
        'tvAvailableTables
        '
        Me.tvAvailableTables.HideSelection = False
        Me.tvAvailableTables.ImageIndex = -1
        Me.tvAvailableTables.Location = New System.Drawing.Point(16, 56)
        Me.tvAvailableTables.Name = "tvAvailableTables"
        Me.tvAvailableTables.SelectedImageIndex = -1
        Me.tvAvailableTables.Size = New System.Drawing.Size(208, 277)
        Me.tvAvailableTables.Sorted = True
        Me.tvAvailableTables.TabIndex = 33
        '
        'btnDeleteAlias
        '
        Me.btnDeleteAlias.Image = CType(resources.GetObject("btnDeleteAlias.Image"), System.Drawing.Image)
        Me.btnDeleteAlias.Location = New System.Drawing.Point(104, 340)
        Me.btnDeleteAlias.Name = "btnDeleteAlias"
        Me.btnDeleteAlias.Size = New System.Drawing.Size(24, 20)
        Me.btnDeleteAlias.TabIndex = 35
        Me.btnDeleteAlias.TextAlign = System.Drawing.ContentAlignment.TopLeft
        '
        'lblSelectedTables
        '
        Me.lblSelectedTables.AutoSize = True
        Me.lblSelectedTables.Location = New System.Drawing.Point(424, 40)
        Me.lblSelectedTables.Name = "lblSelectedTables"
        Me.lblSelectedTables.Size = New System.Drawing.Size(85, 16)
        Me.lblSelectedTables.TabIndex = 38
        Me.lblSelectedTables.Text = "&Selected Fields:"
        '
        'btnNewAlias
        '
        Me.btnNewAlias.Image = CType(resources.GetObject("btnNewAlias.Image"), System.Drawing.Image)
        Me.btnNewAlias.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnNewAlias.Location = New System.Drawing.Point(16, 340)
        Me.btnNewAlias.Name = "btnNewAlias"
        Me.btnNewAlias.Size = New System.Drawing.Size(80, 20)
        Me.btnNewAlias.TabIndex = 34
        Me.btnNewAlias.Text = "New A&lias"
        Me.btnNewAlias.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lbAvailableFields
        '
        Me.lbAvailableFields.Location = New System.Drawing.Point(240, 56)
        Me.lbAvailableFields.Name = "lbAvailableFields"
        Me.lbAvailableFields.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.lbAvailableFields.Size = New System.Drawing.Size(144, 277)
        Me.lbAvailableFields.Sorted = True
        Me.lbAvailableFields.TabIndex = 37
        Me.lbAvailableFields.HorizontalScrollbar = True
        '
        'btnRemove
        '
        Me.btnRemove.Image = CType(resources.GetObject("btnRemove.Image"), System.Drawing.Image)
        Me.btnRemove.Location = New System.Drawing.Point(392, 152)
        Me.btnRemove.Name = "btnRemove"
        Me.btnRemove.Size = New System.Drawing.Size(24, 23)
        Me.btnRemove.TabIndex = 39
        '
        'btnAdd
        '
        Me.btnAdd.Image = CType(resources.GetObject("btnAdd.Image"), System.Drawing.Image)
        Me.btnAdd.Location = New System.Drawing.Point(392, 128)
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.Size = New System.Drawing.Size(24, 23)
        Me.btnAdd.TabIndex = 38
        '
        'lblAvailableTables
        '
        Me.lblAvailableTables.AutoSize = True
        Me.lblAvailableTables.Location = New System.Drawing.Point(240, 40)
        Me.lblAvailableTables.Name = "lblAvailableTables"
        Me.lblAvailableTables.Size = New System.Drawing.Size(87, 16)
        Me.lblAvailableTables.TabIndex = 36
        Me.lblAvailableTables.Text = "Ava&ilable Fields:"
        '
        'lblDatabases
        '
        Me.lblDatabases.AutoSize = True
        Me.lblDatabases.Location = New System.Drawing.Point(16, 40)
        Me.lblDatabases.Name = "lblDatabases"
        Me.lblDatabases.Size = New System.Drawing.Size(124, 16)
        Me.lblDatabases.TabIndex = 32
        Me.lblDatabases.Text = "Availa&ble Tables/Views:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(9, 14)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(138, 16)
        Me.Label1.TabIndex = 28
        Me.Label1.Text = "Select fields for your query"
        '
        'pnlButtons
        '
        Me.pnlButtons.Controls.Add(Me.btnHelp)
        Me.pnlButtons.Controls.Add(Me.bntCancel)
        Me.pnlButtons.Controls.Add(Me.btnOk)
        Me.pnlButtons.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlButtons.Location = New System.Drawing.Point(0, 360)
        Me.pnlButtons.Name = "pnlButtons"
        Me.pnlButtons.Size = New System.Drawing.Size(644, 40)
        Me.pnlButtons.TabIndex = 30
        '
        'btnHelp
        '
        Me.btnHelp.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnHelp.Location = New System.Drawing.Point(560, 8)
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.TabIndex = 43
        Me.btnHelp.Text = "Help"
        '
        'bntCancel
        '
        Me.bntCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.bntCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.bntCancel.Location = New System.Drawing.Point(480, 8)
        Me.bntCancel.Name = "bntCancel"
        Me.bntCancel.TabIndex = 42
        Me.bntCancel.Text = "Cancel"
        '
        'btnOk
        '
        Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOk.Location = New System.Drawing.Point(400, 8)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.TabIndex = 41
        Me.btnOk.Text = "OK"
        '
        'QuerySelectFieldsDialog
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.bntCancel
        Me.ClientSize = New System.Drawing.Size(644, 400)
        Me.Controls.Add(Me.pnlButtons)
        Me.Controls.Add(Me.pnlBasic)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "QuerySelectFieldsDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Tables and Fields"
        Me.pnlBasic.ResumeLayout(False)
        Me.pnlButtons.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnDeleteAlias As System.Windows.Forms.Button
    Friend WithEvents lblSelectedTables As System.Windows.Forms.Label
    Friend WithEvents btnNewAlias As System.Windows.Forms.Button
    Friend WithEvents lbAvailableFields As System.Windows.Forms.ListBox
    Friend WithEvents btnRemove As System.Windows.Forms.Button
    Friend WithEvents btnAdd As System.Windows.Forms.Button
    Friend WithEvents lblAvailableTables As System.Windows.Forms.Label
    Friend WithEvents lblDatabases As System.Windows.Forms.Label
    Friend WithEvents tvSelectedFields As MultiSelectTreeView
    Friend WithEvents tvAvailableTables As MultiSelectTreeView
    Friend WithEvents tableStepInfo As GalvaVik.DesignerUI.InfoTip
End Class
End Namespace
