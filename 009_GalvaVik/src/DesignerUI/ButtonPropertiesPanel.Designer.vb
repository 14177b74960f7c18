Option Explicit On
Option Strict On
Namespace DesignerUI
Partial Class ButtonPropertiesPanel
    Inherits TagBinderControlBase

    'Control overrides dispose to clean up the component list.

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Control Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents rbtnExpandCollapseRow As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnUpdatePanels As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnResetFilters As System.Windows.Forms.RadioButton

    Friend WithEvents rbtnReportDataFromTable As System.Windows.Forms.RadioButton

    Friend WithEvents rbtnWordReportFromTable As System.Windows.Forms.RadioButton

    Friend WithEvents rbtnExportDataExcelFromTable As System.Windows.Forms.RadioButton

    Friend WithEvents tableListBox As System.Windows.Forms.ListBox

    Friend WithEvents rbtnImportData As System.Windows.Forms.RadioButton
    Friend WithEvents btnAddActionAfterCommand As System.Windows.Forms.Button
    Friend WithEvents lstbxActionAfterCommand As System.Windows.Forms.ListBox
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents btnEditActionAfterCommand As System.Windows.Forms.Button
    Friend WithEvents btnDeleteActionAfterCommand As System.Windows.Forms.Button
    Friend WithEvents cbxCausesValidation As System.Windows.Forms.CheckBox
    Friend WithEvents gbxButtonAction As GalvaVik.DesignerUI.ClippedGroupBox
    Friend WithEvents gbxGoToPage As GalvaVik.DesignerUI.ClippedGroupBox
    Friend WithEvents fileAspxPageSelector As System.Windows.Forms.OpenFileDialog
    Friend WithEvents pbxGoToPageHelp As System.Windows.Forms.PictureBox
    Friend WithEvents pbxButtonActionHelp As System.Windows.Forms.PictureBox
    Friend WithEvents rbtnLogOut As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnRedirect As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnSearch As System.Windows.Forms.RadioButton
    Friend WithEvents pnlButtonAction As System.Windows.Forms.Panel
    Friend WithEvents rbtnSaveData As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnAddRecordToTable As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnDeleteRecord As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnExportDataFromTable As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnDeleteRecordFromTable As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnRefreshData As System.Windows.Forms.RadioButton
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents lblTableControl As System.Windows.Forms.Label
    Friend WithEvents lblRecordControl As System.Windows.Forms.Label
    Friend WithEvents recordListBox As System.Windows.Forms.ListBox
    Friend WithEvents rbtnSaveDataTableAndRecord As System.Windows.Forms.RadioButton
    Friend WithEvents lblCustomCmdInfo As System.Windows.Forms.Label

    Friend WithEvents rbtnCustom As System.Windows.Forms.RadioButton

    Friend WithEvents pnlPagination As System.Windows.Forms.Panel
    Friend WithEvents rbtnPaginationFirstPage As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnPaginationLastPage As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnPaginationNextPage As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnPaginationPageSize As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnPaginationPreviousPage As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnPagination As System.Windows.Forms.RadioButton

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ButtonPropertiesPanel))
        Me.pbxGoToPageHelp = New System.Windows.Forms.PictureBox
        Me.cbxCausesValidation = New System.Windows.Forms.CheckBox
        Me.gbxButtonAction = New GalvaVik.DesignerUI.ClippedGroupBox
        Me.gbxGoToPage = New GalvaVik.DesignerUI.ClippedGroupBox
        Me.fileAspxPageSelector = New System.Windows.Forms.OpenFileDialog
        Me.pnlButtonAction = New System.Windows.Forms.Panel
        Me.rbtnImportData = New System.Windows.Forms.RadioButton
        Me.rbtnPagination = New System.Windows.Forms.RadioButton
        Me.rbtnExpandCollapseRow = New System.Windows.Forms.RadioButton
        Me.rbtnCustom = New System.Windows.Forms.RadioButton
        Me.rbtnSaveDataTableAndRecord = New System.Windows.Forms.RadioButton
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.pnlPagination = New System.Windows.Forms.Panel
        Me.rbtnPaginationPreviousPage = New System.Windows.Forms.RadioButton
        Me.rbtnPaginationPageSize = New System.Windows.Forms.RadioButton
        Me.rbtnPaginationNextPage = New System.Windows.Forms.RadioButton
        Me.rbtnPaginationLastPage = New System.Windows.Forms.RadioButton
        Me.rbtnPaginationFirstPage = New System.Windows.Forms.RadioButton
        Me.lblCustomCmdInfo = New System.Windows.Forms.Label
        Me.recordListBox = New System.Windows.Forms.ListBox
        Me.lblRecordControl = New System.Windows.Forms.Label
        Me.tableListBox = New System.Windows.Forms.ListBox
        Me.lblTableControl = New System.Windows.Forms.Label
        Me.rbtnRefreshData = New System.Windows.Forms.RadioButton
        Me.rbtnExportDataExcelFromTable = New System.Windows.Forms.RadioButton
        Me.rbtnReportDataFromTable = New System.Windows.Forms.RadioButton
        Me.rbtnWordReportFromTable = New System.Windows.Forms.RadioButton
        Me.rbtnExportDataFromTable = New System.Windows.Forms.RadioButton
        Me.rbtnDeleteRecord = New System.Windows.Forms.RadioButton
        Me.rbtnRedirect = New System.Windows.Forms.RadioButton
        Me.rbtnUpdatePanels = New System.Windows.Forms.RadioButton
        Me.rbtnLogOut = New System.Windows.Forms.RadioButton
        Me.rbtnSaveData = New System.Windows.Forms.RadioButton
        Me.pbxButtonActionHelp = New System.Windows.Forms.PictureBox
        Me.rbtnDeleteRecordFromTable = New System.Windows.Forms.RadioButton
        Me.rbtnAddRecordToTable = New System.Windows.Forms.RadioButton
        Me.rbtnSearch = New System.Windows.Forms.RadioButton
        Me.btnAddActionAfterCommand = New System.Windows.Forms.Button
        Me.lstbxActionAfterCommand = New System.Windows.Forms.ListBox
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.btnDeleteActionAfterCommand = New System.Windows.Forms.Button
        Me.btnEditActionAfterCommand = New System.Windows.Forms.Button
        Me.rbtnResetFilters = New System.Windows.Forms.RadioButton
        CType(Me.pbxGoToPageHelp, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlButtonAction.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.pnlPagination.SuspendLayout()
        CType(Me.pbxButtonActionHelp, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel3.SuspendLayout()
        Me.SuspendLayout()
        '
        'pbxGoToPageHelp
        '
        Me.pbxGoToPageHelp.Image = CType(resources.GetObject("pbxGoToPageHelp.Image"), System.Drawing.Image)
        Me.pbxGoToPageHelp.Location = New System.Drawing.Point(579, 380)
        Me.pbxGoToPageHelp.Name = "pbxGoToPageHelp"
        Me.pbxGoToPageHelp.Size = New System.Drawing.Size(17, 16)
        Me.pbxGoToPageHelp.TabIndex = 49
        Me.pbxGoToPageHelp.TabStop = False
        '
        'cbxCausesValidation
        '
        Me.cbxCausesValidation.Dock = System.Windows.Forms.DockStyle.Top
        Me.cbxCausesValidation.Location = New System.Drawing.Point(0, 0)
        Me.cbxCausesValidation.Name = "cbxCausesValidation"
        Me.cbxCausesValidation.Size = New System.Drawing.Size(266, 18)
        Me.cbxCausesValidation.TabIndex = 0
        Me.cbxCausesValidation.Text = "&Enable client-side validation"
        '
        'gbxButtonAction
        '
        Me.gbxButtonAction.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbxButtonAction.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbxButtonAction.LineText = "Actions"
        Me.gbxButtonAction.Location = New System.Drawing.Point(0, 5)
        Me.gbxButtonAction.Name = "gbxButtonAction"
        Me.gbxButtonAction.Size = New System.Drawing.Size(579, 14)
        Me.gbxButtonAction.TabIndex = 2
        Me.gbxButtonAction.TabStop = False
        '
        'gbxGoToPage
        '
        Me.gbxGoToPage.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbxGoToPage.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbxGoToPage.LineText = "Redirect and Send Email Actions"
        Me.gbxGoToPage.Location = New System.Drawing.Point(0, 359)
        Me.gbxGoToPage.Name = "gbxGoToPage"
        Me.gbxGoToPage.Size = New System.Drawing.Size(635, 15)
        Me.gbxGoToPage.TabIndex = 24
        Me.gbxGoToPage.TabStop = False
        '
        'pnlButtonAction
        '
        Me.pnlButtonAction.Controls.Add(Me.rbtnResetFilters)
        Me.pnlButtonAction.Controls.Add(Me.rbtnImportData)
        Me.pnlButtonAction.Controls.Add(Me.rbtnPagination)
        Me.pnlButtonAction.Controls.Add(Me.rbtnExpandCollapseRow)
        Me.pnlButtonAction.Controls.Add(Me.rbtnCustom)
        Me.pnlButtonAction.Controls.Add(Me.rbtnSaveDataTableAndRecord)
        Me.pnlButtonAction.Controls.Add(Me.Panel2)
        Me.pnlButtonAction.Controls.Add(Me.rbtnRefreshData)
        Me.pnlButtonAction.Controls.Add(Me.rbtnExportDataExcelFromTable)
        Me.pnlButtonAction.Controls.Add(Me.rbtnReportDataFromTable)
        Me.pnlButtonAction.Controls.Add(Me.rbtnWordReportFromTable)
        Me.pnlButtonAction.Controls.Add(Me.rbtnExportDataFromTable)
        Me.pnlButtonAction.Controls.Add(Me.rbtnDeleteRecord)
        Me.pnlButtonAction.Controls.Add(Me.rbtnRedirect)
        Me.pnlButtonAction.Controls.Add(Me.rbtnUpdatePanels)
        Me.pnlButtonAction.Controls.Add(Me.rbtnLogOut)
        Me.pnlButtonAction.Controls.Add(Me.rbtnSaveData)
        Me.pnlButtonAction.Controls.Add(Me.pbxButtonActionHelp)
        Me.pnlButtonAction.Controls.Add(Me.rbtnDeleteRecordFromTable)
        Me.pnlButtonAction.Controls.Add(Me.rbtnAddRecordToTable)
        Me.pnlButtonAction.Controls.Add(Me.rbtnSearch)
        Me.pnlButtonAction.Location = New System.Drawing.Point(15, 23)
        Me.pnlButtonAction.Name = "pnlButtonAction"
        Me.pnlButtonAction.Size = New System.Drawing.Size(523, 330)
        Me.pnlButtonAction.TabIndex = 0
        '
        'rbtnImportData
        '
        Me.rbtnImportData.Location = New System.Drawing.Point(8, 170)
        Me.rbtnImportData.Name = "rbtnImportData"
        Me.rbtnImportData.Size = New System.Drawing.Size(182, 18)
        Me.rbtnImportData.TabIndex = 80
        Me.rbtnImportData.Text = "Import data"
        Me.rbtnImportData.UseVisualStyleBackColor = True
        '
        'rbtnPagination
        '
        Me.rbtnPagination.Location = New System.Drawing.Point(8, 187)
        Me.rbtnPagination.Name = "rbtnPagination"
        Me.rbtnPagination.Size = New System.Drawing.Size(182, 18)
        Me.rbtnPagination.TabIndex = 79
        Me.rbtnPagination.Text = "Pagination"
        '
        'rbtnExpandCollapseRow
        '
        Me.rbtnExpandCollapseRow.Location = New System.Drawing.Point(8, 85)
        Me.rbtnExpandCollapseRow.Name = "rbtnExpandCollapseRow"
        Me.rbtnExpandCollapseRow.Size = New System.Drawing.Size(182, 18)
        Me.rbtnExpandCollapseRow.TabIndex = 78
        Me.rbtnExpandCollapseRow.Text = "Expand / collapse table row"
        '
        'rbtnCustom
        '
        Me.rbtnCustom.Location = New System.Drawing.Point(8, 34)
        Me.rbtnCustom.Name = "rbtnCustom"
        Me.rbtnCustom.Size = New System.Drawing.Size(182, 18)
        Me.rbtnCustom.TabIndex = 78
        Me.rbtnCustom.Text = "Custom"
        '
        'rbtnSaveDataTableAndRecord
        '
        Me.rbtnSaveDataTableAndRecord.Location = New System.Drawing.Point(8, 271)
        Me.rbtnSaveDataTableAndRecord.Name = "rbtnSaveDataTableAndRecord"
        Me.rbtnSaveDataTableAndRecord.Size = New System.Drawing.Size(182, 18)
        Me.rbtnSaveDataTableAndRecord.TabIndex = 77
        Me.rbtnSaveDataTableAndRecord.Text = "Save data on table or record"
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.pnlPagination)
        Me.Panel2.Controls.Add(Me.lblCustomCmdInfo)
        Me.Panel2.Controls.Add(Me.recordListBox)
        Me.Panel2.Controls.Add(Me.lblRecordControl)
        Me.Panel2.Controls.Add(Me.tableListBox)
        Me.Panel2.Controls.Add(Me.lblTableControl)
        Me.Panel2.Controls.Add(Me.cbxCausesValidation)
        Me.Panel2.Location = New System.Drawing.Point(192, 9)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(310, 328)
        Me.Panel2.TabIndex = 76
        '
        'pnlPagination
        '
        Me.pnlPagination.Controls.Add(Me.rbtnPaginationPreviousPage)
        Me.pnlPagination.Controls.Add(Me.rbtnPaginationPageSize)
        Me.pnlPagination.Controls.Add(Me.rbtnPaginationNextPage)
        Me.pnlPagination.Controls.Add(Me.rbtnPaginationLastPage)
        Me.pnlPagination.Controls.Add(Me.rbtnPaginationFirstPage)
        Me.pnlPagination.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlPagination.Location = New System.Drawing.Point(0, 230)
        Me.pnlPagination.Name = "pnlPagination"
        Me.pnlPagination.Size = New System.Drawing.Size(266, 98)
        Me.pnlPagination.TabIndex = 10
        '
        'rbtnPaginationPreviousPage
        '
        Me.rbtnPaginationPreviousPage.Location = New System.Drawing.Point(0, 64)
        Me.rbtnPaginationPreviousPage.Name = "rbtnPaginationPreviousPage"
        Me.rbtnPaginationPreviousPage.Size = New System.Drawing.Size(182, 18)
        Me.rbtnPaginationPreviousPage.TabIndex = 63
        Me.rbtnPaginationPreviousPage.Text = "Previous page"
        '
        'rbtnPaginationPageSize
        '
        Me.rbtnPaginationPageSize.Location = New System.Drawing.Point(0, 48)
        Me.rbtnPaginationPageSize.Name = "rbtnPaginationPageSize"
        Me.rbtnPaginationPageSize.Size = New System.Drawing.Size(182, 18)
        Me.rbtnPaginationPageSize.TabIndex = 62
        Me.rbtnPaginationPageSize.Text = "Page size"
        '
        'rbtnPaginationNextPage
        '
        Me.rbtnPaginationNextPage.Location = New System.Drawing.Point(0, 32)
        Me.rbtnPaginationNextPage.Name = "rbtnPaginationNextPage"
        Me.rbtnPaginationNextPage.Size = New System.Drawing.Size(182, 18)
        Me.rbtnPaginationNextPage.TabIndex = 61
        Me.rbtnPaginationNextPage.Text = "Next page"
        '
        'rbtnPaginationLastPage
        '
        Me.rbtnPaginationLastPage.Location = New System.Drawing.Point(0, 16)
        Me.rbtnPaginationLastPage.Name = "rbtnPaginationLastPage"
        Me.rbtnPaginationLastPage.Size = New System.Drawing.Size(182, 18)
        Me.rbtnPaginationLastPage.TabIndex = 60
        Me.rbtnPaginationLastPage.Text = "Last page"
        '
        'rbtnPaginationFirstPage
        '
        Me.rbtnPaginationFirstPage.Location = New System.Drawing.Point(0, 0)
        Me.rbtnPaginationFirstPage.Name = "rbtnPaginationFirstPage"
        Me.rbtnPaginationFirstPage.Size = New System.Drawing.Size(182, 18)
        Me.rbtnPaginationFirstPage.TabIndex = 59
        Me.rbtnPaginationFirstPage.Text = "First page"
        '
        'lblCustomCmdInfo
        '
        Me.lblCustomCmdInfo.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblCustomCmdInfo.Location = New System.Drawing.Point(0, 176)
        Me.lblCustomCmdInfo.Name = "lblCustomCmdInfo"
        Me.lblCustomCmdInfo.Size = New System.Drawing.Size(310, 54)
        Me.lblCustomCmdInfo.TabIndex = 9
        Me.lblCustomCmdInfo.Text = "Add your custom code to ${ButtonName}_Click event handler which will be created t" & _
            "he next time you build."
        '
        'recordListBox
        '
        Me.recordListBox.Dock = System.Windows.Forms.DockStyle.Top
        Me.recordListBox.Location = New System.Drawing.Point(0, 120)
        Me.recordListBox.Name = "recordListBox"
        Me.recordListBox.ScrollAlwaysVisible = True
        Me.recordListBox.Size = New System.Drawing.Size(266, 56)
        Me.recordListBox.TabIndex = 8
        '
        'lblRecordControl
        '
        Me.lblRecordControl.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblRecordControl.Location = New System.Drawing.Point(0, 97)
        Me.lblRecordControl.Name = "lblRecordControl"
        Me.lblRecordControl.Size = New System.Drawing.Size(266, 23)
        Me.lblRecordControl.TabIndex = 7
        Me.lblRecordControl.Text = "Select record controls"
        Me.lblRecordControl.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'tableListBox
        '
        Me.tableListBox.Dock = System.Windows.Forms.DockStyle.Top
        Me.tableListBox.Location = New System.Drawing.Point(0, 41)
        Me.tableListBox.Name = "tableListBox"
        Me.tableListBox.ScrollAlwaysVisible = True
        Me.tableListBox.Size = New System.Drawing.Size(266, 56)
        Me.tableListBox.TabIndex = 2
        '
        'lblTableControl
        '
        Me.lblTableControl.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblTableControl.Location = New System.Drawing.Point(0, 18)
        Me.lblTableControl.Name = "lblTableControl"
        Me.lblTableControl.Size = New System.Drawing.Size(266, 23)
        Me.lblTableControl.TabIndex = 1
        Me.lblTableControl.Text = "Select table control"
        Me.lblTableControl.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'rbtnRefreshData
        '
        Me.rbtnRefreshData.Location = New System.Drawing.Point(8, 221)
        Me.rbtnRefreshData.Name = "rbtnRefreshData"
        Me.rbtnRefreshData.Size = New System.Drawing.Size(182, 18)
        Me.rbtnRefreshData.TabIndex = 75
        Me.rbtnRefreshData.Text = "Refresh page"
        '
        'rbtnExportDataExcelFromTable
        '
        Me.rbtnExportDataExcelFromTable.Location = New System.Drawing.Point(8, 119)
        Me.rbtnExportDataExcelFromTable.Name = "rbtnExportDataExcelFromTable"
        Me.rbtnExportDataExcelFromTable.Size = New System.Drawing.Size(243, 18)
        Me.rbtnExportDataExcelFromTable.TabIndex = 64
        Me.rbtnExportDataExcelFromTable.Text = "Export data to Excel from"
        '
        'rbtnReportDataFromTable
        '
        Me.rbtnReportDataFromTable.Location = New System.Drawing.Point(8, 102)
        Me.rbtnReportDataFromTable.Name = "rbtnReportDataFromTable"
        Me.rbtnReportDataFromTable.Size = New System.Drawing.Size(226, 18)
        Me.rbtnReportDataFromTable.TabIndex = 64
        Me.rbtnReportDataFromTable.Text = "Export data to PDF from"
        '
        'rbtnWordReportFromTable
        '
        Me.rbtnWordReportFromTable.Location = New System.Drawing.Point(8, 153)
        Me.rbtnWordReportFromTable.Name = "rbtnWordReportFromTable"
        Me.rbtnWordReportFromTable.Size = New System.Drawing.Size(226, 18)
        Me.rbtnWordReportFromTable.TabIndex = 64
        Me.rbtnWordReportFromTable.Text = "Export data to Word from"
        '
        'rbtnExportDataFromTable
        '
        Me.rbtnExportDataFromTable.Location = New System.Drawing.Point(8, 136)
        Me.rbtnExportDataFromTable.Name = "rbtnExportDataFromTable"
        Me.rbtnExportDataFromTable.Size = New System.Drawing.Size(217, 18)
        Me.rbtnExportDataFromTable.TabIndex = 64
        Me.rbtnExportDataFromTable.Text = "Export data to CSV from"
        '
        'rbtnDeleteRecord
        '
        Me.rbtnDeleteRecord.Location = New System.Drawing.Point(8, 69)
        Me.rbtnDeleteRecord.Name = "rbtnDeleteRecord"
        Me.rbtnDeleteRecord.Size = New System.Drawing.Size(182, 18)
        Me.rbtnDeleteRecord.TabIndex = 63
        Me.rbtnDeleteRecord.Text = "Delete current record"
        '
        'rbtnRedirect
        '
        Me.rbtnRedirect.Location = New System.Drawing.Point(8, 204)
        Me.rbtnRedirect.Name = "rbtnRedirect"
        Me.rbtnRedirect.Size = New System.Drawing.Size(182, 18)
        Me.rbtnRedirect.TabIndex = 55
        Me.rbtnRedirect.Text = "Redirect"
        '
        'rbtnUpdatePanels
        '
        Me.rbtnUpdatePanels.Location = New System.Drawing.Point(8, 303)
        Me.rbtnUpdatePanels.Name = "rbtnUpdatePanels"
        Me.rbtnUpdatePanels.Size = New System.Drawing.Size(182, 18)
        Me.rbtnUpdatePanels.TabIndex = 54
        Me.rbtnUpdatePanels.Text = "Update related panel(s)"
        '
        'rbtnLogOut
        '
        Me.rbtnLogOut.Location = New System.Drawing.Point(8, 287)
        Me.rbtnLogOut.Name = "rbtnLogOut"
        Me.rbtnLogOut.Size = New System.Drawing.Size(182, 18)
        Me.rbtnLogOut.TabIndex = 54
        Me.rbtnLogOut.Text = "Sign out"
        '
        'rbtnSaveData
        '
        Me.rbtnSaveData.Location = New System.Drawing.Point(8, 255)
        Me.rbtnSaveData.Name = "rbtnSaveData"
        Me.rbtnSaveData.Size = New System.Drawing.Size(182, 18)
        Me.rbtnSaveData.TabIndex = 58
        Me.rbtnSaveData.Text = "Save data on page"
        '
        'pbxButtonActionHelp
        '
        Me.pbxButtonActionHelp.Image = CType(resources.GetObject("pbxButtonActionHelp.Image"), System.Drawing.Image)
        Me.pbxButtonActionHelp.Location = New System.Drawing.Point(503, 0)
        Me.pbxButtonActionHelp.Name = "pbxButtonActionHelp"
        Me.pbxButtonActionHelp.Size = New System.Drawing.Size(16, 16)
        Me.pbxButtonActionHelp.TabIndex = 51
        Me.pbxButtonActionHelp.TabStop = False
        '
        'rbtnDeleteRecordFromTable
        '
        Me.rbtnDeleteRecordFromTable.Location = New System.Drawing.Point(8, 52)
        Me.rbtnDeleteRecordFromTable.Name = "rbtnDeleteRecordFromTable"
        Me.rbtnDeleteRecordFromTable.Size = New System.Drawing.Size(182, 18)
        Me.rbtnDeleteRecordFromTable.TabIndex = 2
        Me.rbtnDeleteRecordFromTable.Text = "Delete selected row(s) from"
        '
        'rbtnAddRecordToTable
        '
        Me.rbtnAddRecordToTable.Location = New System.Drawing.Point(8, 0)
        Me.rbtnAddRecordToTable.Name = "rbtnAddRecordToTable"
        Me.rbtnAddRecordToTable.Size = New System.Drawing.Size(182, 18)
        Me.rbtnAddRecordToTable.TabIndex = 0
        Me.rbtnAddRecordToTable.Text = "Add row to"
        '
        'rbtnSearch
        '
        Me.rbtnSearch.Location = New System.Drawing.Point(8, 17)
        Me.rbtnSearch.Name = "rbtnSearch"
        Me.rbtnSearch.Size = New System.Drawing.Size(182, 18)
        Me.rbtnSearch.TabIndex = 57
        Me.rbtnSearch.Text = "Apply search and filter to"
        '
        'btnAddActionAfterCommand
        '
        Me.btnAddActionAfterCommand.Location = New System.Drawing.Point(3, 1)
        Me.btnAddActionAfterCommand.Name = "btnAddActionAfterCommand"
        Me.btnAddActionAfterCommand.Size = New System.Drawing.Size(50, 23)
        Me.btnAddActionAfterCommand.TabIndex = 50
        Me.btnAddActionAfterCommand.Text = "&Add..."
        Me.btnAddActionAfterCommand.UseVisualStyleBackColor = True
        '
        'lstbxActionAfterCommand
        '
        Me.lstbxActionAfterCommand.FormattingEnabled = True
        Me.lstbxActionAfterCommand.Location = New System.Drawing.Point(22, 381)
        Me.lstbxActionAfterCommand.Name = "lstbxActionAfterCommand"
        Me.lstbxActionAfterCommand.Size = New System.Drawing.Size(488, 82)
        Me.lstbxActionAfterCommand.TabIndex = 51
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.btnDeleteActionAfterCommand)
        Me.Panel3.Controls.Add(Me.btnEditActionAfterCommand)
        Me.Panel3.Controls.Add(Me.btnAddActionAfterCommand)
        Me.Panel3.Location = New System.Drawing.Point(516, 380)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(57, 82)
        Me.Panel3.TabIndex = 52
        '
        'btnDeleteActionAfterCommand
        '
        Me.btnDeleteActionAfterCommand.Enabled = False
        Me.btnDeleteActionAfterCommand.Location = New System.Drawing.Point(3, 53)
        Me.btnDeleteActionAfterCommand.Name = "btnDeleteActionAfterCommand"
        Me.btnDeleteActionAfterCommand.Size = New System.Drawing.Size(50, 23)
        Me.btnDeleteActionAfterCommand.TabIndex = 52
        Me.btnDeleteActionAfterCommand.Text = "&Delete"
        Me.btnDeleteActionAfterCommand.UseVisualStyleBackColor = True
        '
        'btnEditActionAfterCommand
        '
        Me.btnEditActionAfterCommand.Location = New System.Drawing.Point(3, 27)
        Me.btnEditActionAfterCommand.Name = "btnEditActionAfterCommand"
        Me.btnEditActionAfterCommand.Size = New System.Drawing.Size(50, 23)
        Me.btnEditActionAfterCommand.TabIndex = 51
        Me.btnEditActionAfterCommand.Text = "Edi&t..."
        Me.btnEditActionAfterCommand.UseVisualStyleBackColor = True
        '
        'rbtnResetFilters
        '
        Me.rbtnResetFilters.Location = New System.Drawing.Point(8, 239)
        Me.rbtnResetFilters.Name = "rbtnResetFilters"
        Me.rbtnResetFilters.Size = New System.Drawing.Size(182, 18)
        Me.rbtnResetFilters.TabIndex = 81
        Me.rbtnResetFilters.Text = "Reset filters"
        '
        'ButtonPropertiesPanel
        '
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.lstbxActionAfterCommand)
        Me.Controls.Add(Me.pnlButtonAction)
        Me.Controls.Add(Me.gbxGoToPage)
        Me.Controls.Add(Me.gbxButtonAction)
        Me.Controls.Add(Me.pbxGoToPageHelp)
        Me.Name = "ButtonPropertiesPanel"
        Me.Size = New System.Drawing.Size(541, 481)
        CType(Me.pbxGoToPageHelp, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlButtonAction.ResumeLayout(False)
        Me.pnlButtonAction.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.pnlPagination.ResumeLayout(False)
        CType(Me.pbxButtonActionHelp, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel3.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
