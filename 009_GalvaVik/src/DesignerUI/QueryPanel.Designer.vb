Namespace DesignerUI
Partial Class QueryPanel
    Inherits TagBinderControlBase

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If components IsNot Nothing Then
                components.Dispose()
            End If
        End If

        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    Friend WithEvents rbtnAddRecord As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnSelectRecords As System.Windows.Forms.RadioButton
    Friend WithEvents pnlAddRecord As System.Windows.Forms.Panel
    Friend WithEvents lblAddRecordText1 As System.Windows.Forms.Label
    Friend WithEvents lblAddRecordText2 As System.Windows.Forms.Label
    Friend WithEvents lblAddRecordText3 As System.Windows.Forms.Label
    Friend WithEvents ttpAddRecord As GalvaVik.DesignerUI.InfoTip
    Friend WithEvents pnlWhereClauses As System.Windows.Forms.Panel
    Friend WithEvents pnlAddOrSelect As System.Windows.Forms.Panel
    Friend WithEvents pnlSelectRecords As System.Windows.Forms.Panel
    Friend WithEvents lblWhere As System.Windows.Forms.Label
    Friend WithEvents lblSelectRecordsFromText As System.Windows.Forms.Label
    Friend WithEvents lblRecordOrRecords As System.Windows.Forms.Label
    Friend WithEvents lblSelectRecordsText1 As System.Windows.Forms.Label
    Friend WithEvents tblDBGrp As tableDatabaseGroup
    Friend WithEvents dbTblGrpAdd As tableDatabaseGroup

#Region "winglue designer"

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.pnlAddOrSelect = New System.Windows.Forms.Panel()
        Me.ttpAddRecord = New GalvaVik.DesignerUI.InfoTip()
        Me.pnlAddRecord = New System.Windows.Forms.Panel()
        Me.dbTblGrpAdd = New tableDatabaseGroup()
        Me.lblAddRecordText3 = New System.Windows.Forms.Label()
        Me.lblAddRecordText2 = New System.Windows.Forms.Label()
        Me.lblAddRecordText1 = New System.Windows.Forms.Label()
        Me.rbtnSelectRecords = New System.Windows.Forms.RadioButton()
        Me.rbtnAddRecord = New System.Windows.Forms.RadioButton()
        Me.pnlWhereClauses = New System.Windows.Forms.Panel()
        Me.pnlSelectRecords = New System.Windows.Forms.Panel()
        Me.tblDBGrp = New tableDatabaseGroup()
        Me.lblWhere = New System.Windows.Forms.Label()
        Me.lblSelectRecordsFromText = New System.Windows.Forms.Label()
        Me.lblRecordOrRecords = New System.Windows.Forms.Label()
        Me.lblSelectRecordsText1 = New System.Windows.Forms.Label()
        Me.pnlAddOrSelect.SuspendLayout()
        Me.pnlAddRecord.SuspendLayout()
        Me.pnlSelectRecords.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlAddOrSelect
        '
        Me.pnlAddOrSelect.Controls.Add(Me.ttpAddRecord)
        Me.pnlAddOrSelect.Controls.Add(Me.pnlAddRecord)
        Me.pnlAddOrSelect.Controls.Add(Me.rbtnSelectRecords)
        Me.pnlAddOrSelect.Controls.Add(Me.rbtnAddRecord)
        Me.pnlAddOrSelect.Location = New System.Drawing.Point(11, 10)
        Me.pnlAddOrSelect.Name = "pnlAddOrSelect"
        Me.pnlAddOrSelect.Size = New System.Drawing.Size(544, 160)
        Me.pnlAddOrSelect.TabIndex = 1
        '
        'ttpAddRecord
        '
        Me.ttpAddRecord.Location = New System.Drawing.Point(136, 4)
        Me.ttpAddRecord.Name = "ttpAddRecord"
        Me.ttpAddRecord.Size = New System.Drawing.Size(16, 16)
        Me.ttpAddRecord.TabIndex = 2
        '
        'pnlAddRecord
        '
        Me.pnlAddRecord.BackColor = System.Drawing.Color.White
        Me.pnlAddRecord.Controls.Add(Me.dbTblGrpAdd)
        Me.pnlAddRecord.Controls.Add(Me.lblAddRecordText3)
        Me.pnlAddRecord.Controls.Add(Me.lblAddRecordText2)
        Me.pnlAddRecord.Controls.Add(Me.lblAddRecordText1)
        Me.pnlAddRecord.Location = New System.Drawing.Point(16, 20)
        Me.pnlAddRecord.Name = "pnlAddRecord"
        Me.pnlAddRecord.Size = New System.Drawing.Size(520, 115)
        Me.pnlAddRecord.TabIndex = 3
        '
        'dbTblGrpAdd
        '
        Me.dbTblGrpAdd.Cursor = System.Windows.Forms.Cursors.Default
        Me.dbTblGrpAdd.Location = New System.Drawing.Point(59, 36)
        Me.dbTblGrpAdd.Name = "dbTblGrpAdd"
        Me.dbTblGrpAdd.Size = New System.Drawing.Size(440, 69)
        Me.dbTblGrpAdd.TabIndex = 9
        '
        'lblAddRecordText3
        '
        Me.lblAddRecordText3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAddRecordText3.Location = New System.Drawing.Point(8, 36)
        Me.lblAddRecordText3.Name = "lblAddRecordText3"
        Me.lblAddRecordText3.Size = New System.Drawing.Size(43, 23)
        Me.lblAddRecordText3.TabIndex = 3
        Me.lblAddRecordText3.Text = "INTO"
        Me.lblAddRecordText3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblAddRecordText2
        '
        Me.lblAddRecordText2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAddRecordText2.Location = New System.Drawing.Point(65, 5)
        Me.lblAddRecordText2.Name = "lblAddRecordText2"
        Me.lblAddRecordText2.Size = New System.Drawing.Size(62, 23)
        Me.lblAddRecordText2.TabIndex = 2
        Me.lblAddRecordText2.Text = "one record"
        Me.lblAddRecordText2.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'lblAddRecordText1
        '
        Me.lblAddRecordText1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAddRecordText1.Location = New System.Drawing.Point(8, 5)
        Me.lblAddRecordText1.Name = "lblAddRecordText1"
        Me.lblAddRecordText1.Size = New System.Drawing.Size(55, 23)
        Me.lblAddRecordText1.TabIndex = 1
        Me.lblAddRecordText1.Text = "INSERT"
        Me.lblAddRecordText1.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'rbtnSelectRecords
        '
        Me.rbtnSelectRecords.Location = New System.Drawing.Point(0, 135)
        Me.rbtnSelectRecords.Name = "rbtnSelectRecords"
        Me.rbtnSelectRecords.Size = New System.Drawing.Size(127, 24)
        Me.rbtnSelectRecords.TabIndex = 4
        Me.rbtnSelectRecords.Text = "Select record(s)"
        '
        'rbtnAddRecord
        '
        Me.rbtnAddRecord.Location = New System.Drawing.Point(0, 0)
        Me.rbtnAddRecord.Name = "rbtnAddRecord"
        Me.rbtnAddRecord.Size = New System.Drawing.Size(129, 24)
        Me.rbtnAddRecord.TabIndex = 1
        Me.rbtnAddRecord.Text = "Add new record"
        '
        'pnlWhereClauses
        '
        Me.pnlWhereClauses.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlWhereClauses.Location = New System.Drawing.Point(11, 291)
        Me.pnlWhereClauses.Name = "pnlWhereClauses"
        Me.pnlWhereClauses.Size = New System.Drawing.Size(628, 66)
        Me.pnlWhereClauses.TabIndex = 24
        '
        'pnlSelectRecords
        '
        Me.pnlSelectRecords.BackColor = System.Drawing.Color.White
        Me.pnlSelectRecords.Controls.Add(Me.tblDBGrp)
        Me.pnlSelectRecords.Controls.Add(Me.lblWhere)
        Me.pnlSelectRecords.Controls.Add(Me.lblSelectRecordsFromText)
        Me.pnlSelectRecords.Controls.Add(Me.lblRecordOrRecords)
        Me.pnlSelectRecords.Controls.Add(Me.lblSelectRecordsText1)
        Me.pnlSelectRecords.Location = New System.Drawing.Point(27, 164)
        Me.pnlSelectRecords.Name = "pnlSelectRecords"
        Me.pnlSelectRecords.Size = New System.Drawing.Size(520, 115)
        Me.pnlSelectRecords.TabIndex = 5
        '
        'tblDBGrp
        '
        Me.tblDBGrp.Cursor = System.Windows.Forms.Cursors.Default
        Me.tblDBGrp.Location = New System.Drawing.Point(59, 36)
        Me.tblDBGrp.Name = "tblDBGrp"
        Me.tblDBGrp.Size = New System.Drawing.Size(440, 72)
        Me.tblDBGrp.TabIndex = 8
        '
        'lblWhere
        '
        Me.lblWhere.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWhere.Location = New System.Drawing.Point(8, 112)
        Me.lblWhere.Name = "lblWhere"
        Me.lblWhere.Size = New System.Drawing.Size(49, 23)
        Me.lblWhere.TabIndex = 7
        Me.lblWhere.Text = "WHERE"
        Me.lblWhere.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblSelectRecordsFromText
        '
        Me.lblSelectRecordsFromText.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSelectRecordsFromText.Location = New System.Drawing.Point(8, 36)
        Me.lblSelectRecordsFromText.Name = "lblSelectRecordsFromText"
        Me.lblSelectRecordsFromText.Size = New System.Drawing.Size(43, 23)
        Me.lblSelectRecordsFromText.TabIndex = 5
        Me.lblSelectRecordsFromText.Text = "FROM"
        Me.lblSelectRecordsFromText.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblRecordOrRecords
        '
        Me.lblRecordOrRecords.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRecordOrRecords.Location = New System.Drawing.Point(67, 5)
        Me.lblRecordOrRecords.Name = "lblRecordOrRecords"
        Me.lblRecordOrRecords.Size = New System.Drawing.Size(200, 23)
        Me.lblRecordOrRecords.TabIndex = 4
        Me.lblRecordOrRecords.Text = "one record"
        Me.lblRecordOrRecords.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'lblSelectRecordsText1
        '
        Me.lblSelectRecordsText1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSelectRecordsText1.Location = New System.Drawing.Point(8, 5)
        Me.lblSelectRecordsText1.Name = "lblSelectRecordsText1"
        Me.lblSelectRecordsText1.Size = New System.Drawing.Size(55, 23)
        Me.lblSelectRecordsText1.TabIndex = 3
        Me.lblSelectRecordsText1.Text = "SELECT"
        Me.lblSelectRecordsText1.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'QueryPanel
        '
        Me.Controls.Add(Me.pnlSelectRecords)
        Me.Controls.Add(Me.pnlAddOrSelect)
        Me.Controls.Add(Me.pnlWhereClauses)
        Me.Name = "QueryPanel"
        Me.Size = New System.Drawing.Size(661, 366)
        Me.pnlAddOrSelect.ResumeLayout(False)
        Me.pnlAddRecord.ResumeLayout(False)
        Me.pnlSelectRecords.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
End Namespace
