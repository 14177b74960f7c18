Imports System.ComponentModel
Namespace DesignerUI
Partial Class CustomizationParameterSubstitutionStep
    Inherits CustomizationWizardBaseStep

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If (disposing AndAlso components IsNot Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents OpenFileDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents pnlSubstitution As System.Windows.Forms.Panel
    Friend WithEvents DatabaseTableFieldGroup1 As DatabaseTableFieldGroup
    Friend WithEvents pnlCode As System.Windows.Forms.Panel
    Friend WithEvents pnlCodeSyntaxBox As System.Windows.Forms.Panel
    Friend WithEvents custParamStepSyntaxEditor As ActiproSoftware.SyntaxEditor.SyntaxEditor
    Friend WithEvents splitterSubstitutionAndCode As System.Windows.Forms.Splitter
    Friend WithEvents pnlMain As System.Windows.Forms.Panel
    Friend WithEvents pnlMainBottom As System.Windows.Forms.Panel
    Friend WithEvents pnlCodePreviewLabel As System.Windows.Forms.Panel
    Friend WithEvents pnlCodePreviewLabelRight As System.Windows.Forms.Panel
    Friend WithEvents pnlCodePreviewLabelMiddle As System.Windows.Forms.Panel
    Friend WithEvents pnlCodePreviewLabelLeft As System.Windows.Forms.Panel
    Friend WithEvents lblPreview As System.Windows.Forms.Label
    Friend WithEvents pnlMainTop As System.Windows.Forms.Panel
    Friend WithEvents pnlLeft As System.Windows.Forms.Panel
    Friend WithEvents pnlVarList As System.Windows.Forms.Panel
    Friend WithEvents lstSubstitutions As System.Windows.Forms.ListBox
    Friend WithEvents pnlSubstitutionVarLabel As System.Windows.Forms.Panel
    Friend WithEvents pnlSubVarLblRight As System.Windows.Forms.Panel
    Friend WithEvents pnlSubVarLblMiddle As System.Windows.Forms.Panel
    Friend WithEvents pnlSubVarLblLeft As System.Windows.Forms.Panel
    Friend WithEvents lblSubstitutionsLabel As System.Windows.Forms.Label
    Friend WithEvents pnlRight As System.Windows.Forms.Panel
    Friend WithEvents pnlRightBottom As System.Windows.Forms.Panel
    Friend WithEvents pnlRegularSubstitutions As System.Windows.Forms.Panel
    Friend WithEvents pnlLeftBottom As System.Windows.Forms.Panel
    Friend WithEvents pnlOpenFileDialog As System.Windows.Forms.Panel
    Friend WithEvents lblAdditionalDesc As System.Windows.Forms.Label
    Friend WithEvents btnBrowse As System.Windows.Forms.Button
    Friend WithEvents pnlTableFieldSelector As System.Windows.Forms.Panel
    Friend WithEvents lblDatabase As System.Windows.Forms.Label
    Friend WithEvents cmbDatabase As System.Windows.Forms.ComboBox
    Friend WithEvents cmbField As System.Windows.Forms.ComboBox
    Friend WithEvents cmbTable As System.Windows.Forms.ComboBox
    Friend WithEvents lblFieldLabel As System.Windows.Forms.Label
    Friend WithEvents lblTableLabel As System.Windows.Forms.Label
    Friend WithEvents lblBrowsedFileInfo As System.Windows.Forms.Label
    Friend WithEvents pnlLbxSubstitutionValues As System.Windows.Forms.Panel
    Friend WithEvents lbxSubstitutionValues As System.Windows.Forms.ListBox
    Friend WithEvents pnlControlsSelector As System.Windows.Forms.Panel
    Friend WithEvents cmbChildControl As System.Windows.Forms.ComboBox
    Friend WithEvents cmbParentControl As System.Windows.Forms.ComboBox
    Friend WithEvents lblChildControlLabel As System.Windows.Forms.Label
    Friend WithEvents lblParentControlLabel As System.Windows.Forms.Label
    Friend WithEvents pnlDatabaseTableFieldGrp As System.Windows.Forms.Panel
    Friend WithEvents pnlRightTop As System.Windows.Forms.Panel
    Friend WithEvents pnlDescLblRight As System.Windows.Forms.Panel
    Friend WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents pnlDescLblLeft As System.Windows.Forms.Panel

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim Document1 As ActiproSoftware.SyntaxEditor.Document = New ActiproSoftware.SyntaxEditor.Document
        Me.OpenFileDialog = New System.Windows.Forms.OpenFileDialog
        Me.pnlSubstitution = New System.Windows.Forms.Panel
        Me.pnlMain = New System.Windows.Forms.Panel
        Me.pnlMainTop = New System.Windows.Forms.Panel
        Me.pnlRight = New System.Windows.Forms.Panel
        Me.pnlRightBottom = New System.Windows.Forms.Panel
        Me.pnlRegularSubstitutions = New System.Windows.Forms.Panel
        Me.pnlLeftBottom = New System.Windows.Forms.Panel
        Me.pnlOpenFileDialog = New System.Windows.Forms.Panel
        Me.lblAdditionalDesc = New System.Windows.Forms.Label
        Me.btnBrowse = New System.Windows.Forms.Button
        Me.pnlTableFieldSelector = New System.Windows.Forms.Panel
        Me.lblDatabase = New System.Windows.Forms.Label
        Me.cmbDatabase = New System.Windows.Forms.ComboBox
        Me.cmbField = New System.Windows.Forms.ComboBox
        Me.cmbTable = New System.Windows.Forms.ComboBox
        Me.lblFieldLabel = New System.Windows.Forms.Label
        Me.lblTableLabel = New System.Windows.Forms.Label
        Me.lblBrowsedFileInfo = New System.Windows.Forms.Label
        Me.pnlLbxSubstitutionValues = New System.Windows.Forms.Panel
        Me.lbxSubstitutionValues = New System.Windows.Forms.ListBox
        Me.pnlControlsSelector = New System.Windows.Forms.Panel
        Me.cmbChildControl = New System.Windows.Forms.ComboBox
        Me.cmbParentControl = New System.Windows.Forms.ComboBox
        Me.lblChildControlLabel = New System.Windows.Forms.Label
        Me.lblParentControlLabel = New System.Windows.Forms.Label
        Me.pnlDatabaseTableFieldGrp = New System.Windows.Forms.Panel
        Me.pnlRightTop = New System.Windows.Forms.Panel
        Me.pnlDescLblRight = New System.Windows.Forms.Panel
        Me.lblDescription = New System.Windows.Forms.Label
        Me.pnlDescLblLeft = New System.Windows.Forms.Panel
        Me.pnlLeft = New System.Windows.Forms.Panel
        Me.pnlVarList = New System.Windows.Forms.Panel
        Me.lstSubstitutions = New System.Windows.Forms.ListBox
        Me.pnlSubstitutionVarLabel = New System.Windows.Forms.Panel
        Me.pnlSubVarLblRight = New System.Windows.Forms.Panel
        Me.pnlSubVarLblMiddle = New System.Windows.Forms.Panel
        Me.pnlSubVarLblLeft = New System.Windows.Forms.Panel
        Me.lblSubstitutionsLabel = New System.Windows.Forms.Label
        Me.pnlMainBottom = New System.Windows.Forms.Panel
        Me.pnlCodePreviewLabel = New System.Windows.Forms.Panel
        Me.pnlCodePreviewLabelRight = New System.Windows.Forms.Panel
        Me.pnlCodePreviewLabelMiddle = New System.Windows.Forms.Panel
        Me.pnlCodePreviewLabelLeft = New System.Windows.Forms.Panel
        Me.lblPreview = New System.Windows.Forms.Label
        Me.splitterSubstitutionAndCode = New System.Windows.Forms.Splitter
        Me.pnlCode = New System.Windows.Forms.Panel
        Me.pnlCodeSyntaxBox = New System.Windows.Forms.Panel
        Me.custParamStepSyntaxEditor = New ActiproSoftware.SyntaxEditor.SyntaxEditor
        Me.pnlStepDescription.SuspendLayout()
        Me.pnlSubstitution.SuspendLayout()
        Me.pnlMain.SuspendLayout()
        Me.pnlMainTop.SuspendLayout()
        Me.pnlRight.SuspendLayout()
        Me.pnlRightBottom.SuspendLayout()
        Me.pnlRegularSubstitutions.SuspendLayout()
        Me.pnlLeftBottom.SuspendLayout()
        Me.pnlOpenFileDialog.SuspendLayout()
        Me.pnlTableFieldSelector.SuspendLayout()
        Me.pnlLbxSubstitutionValues.SuspendLayout()
        Me.pnlControlsSelector.SuspendLayout()
        Me.pnlRightTop.SuspendLayout()
        Me.pnlDescLblRight.SuspendLayout()
        Me.pnlLeft.SuspendLayout()
        Me.pnlVarList.SuspendLayout()
        Me.pnlSubstitutionVarLabel.SuspendLayout()
        Me.pnlSubVarLblLeft.SuspendLayout()
        Me.pnlMainBottom.SuspendLayout()
        Me.pnlCodePreviewLabel.SuspendLayout()
        Me.pnlCodePreviewLabelLeft.SuspendLayout()
        Me.pnlCode.SuspendLayout()
        Me.pnlCodeSyntaxBox.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblStepDescription
        '
        Me.lblStepDescription.Text = "Select parameter substitutions for this customization"
        '
        'OpenFileDialog
        '
        Me.OpenFileDialog.RestoreDirectory = True
        '
        'pnlSubstitution
        '
        Me.pnlSubstitution.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlSubstitution.Controls.Add(Me.pnlMain)
        Me.pnlSubstitution.Controls.Add(Me.splitterSubstitutionAndCode)
        Me.pnlSubstitution.Controls.Add(Me.pnlCode)
        Me.pnlSubstitution.Location = New System.Drawing.Point(2, 35)
        Me.pnlSubstitution.Name = "pnlSubstitution"
        Me.pnlSubstitution.Size = New System.Drawing.Size(992, 551)
        Me.pnlSubstitution.TabIndex = 27
        '
        'pnlMain
        '
        Me.pnlMain.Controls.Add(Me.pnlMainTop)
        Me.pnlMain.Controls.Add(Me.pnlMainBottom)
        Me.pnlMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlMain.Location = New System.Drawing.Point(0, 0)
        Me.pnlMain.Name = "pnlMain"
        Me.pnlMain.Size = New System.Drawing.Size(992, 418)
        Me.pnlMain.TabIndex = 19
        '
        'pnlMainTop
        '
        Me.pnlMainTop.Controls.Add(Me.pnlRight)
        Me.pnlMainTop.Controls.Add(Me.pnlLeft)
        Me.pnlMainTop.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlMainTop.Location = New System.Drawing.Point(0, 0)
        Me.pnlMainTop.Name = "pnlMainTop"
        Me.pnlMainTop.Size = New System.Drawing.Size(992, 391)
        Me.pnlMainTop.TabIndex = 6
        '
        'pnlRight
        '
        Me.pnlRight.Controls.Add(Me.pnlRightBottom)
        Me.pnlRight.Controls.Add(Me.pnlRightTop)
        Me.pnlRight.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlRight.Location = New System.Drawing.Point(230, 0)
        Me.pnlRight.Name = "pnlRight"
        Me.pnlRight.Size = New System.Drawing.Size(762, 391)
        Me.pnlRight.TabIndex = 5
        '
        'pnlRightBottom
        '
        Me.pnlRightBottom.Controls.Add(Me.pnlRegularSubstitutions)
        Me.pnlRightBottom.Controls.Add(Me.pnlDatabaseTableFieldGrp)
        Me.pnlRightBottom.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlRightBottom.Location = New System.Drawing.Point(0, 33)
        Me.pnlRightBottom.Name = "pnlRightBottom"
        Me.pnlRightBottom.Size = New System.Drawing.Size(762, 358)
        Me.pnlRightBottom.TabIndex = 2
        '
        'pnlRegularSubstitutions
        '
        Me.pnlRegularSubstitutions.Controls.Add(Me.pnlLeftBottom)
        Me.pnlRegularSubstitutions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlRegularSubstitutions.Location = New System.Drawing.Point(0, 0)
        Me.pnlRegularSubstitutions.Name = "pnlRegularSubstitutions"
        Me.pnlRegularSubstitutions.Size = New System.Drawing.Size(762, 358)
        Me.pnlRegularSubstitutions.TabIndex = 1
        '
        'pnlLeftBottom
        '
        Me.pnlLeftBottom.Controls.Add(Me.pnlOpenFileDialog)
        Me.pnlLeftBottom.Controls.Add(Me.pnlTableFieldSelector)
        Me.pnlLeftBottom.Controls.Add(Me.pnlLbxSubstitutionValues)
        Me.pnlLeftBottom.Controls.Add(Me.pnlControlsSelector)
        Me.pnlLeftBottom.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlLeftBottom.Location = New System.Drawing.Point(0, 0)
        Me.pnlLeftBottom.Name = "pnlLeftBottom"
        Me.pnlLeftBottom.Size = New System.Drawing.Size(762, 358)
        Me.pnlLeftBottom.TabIndex = 7
        '
        'pnlOpenFileDialog
        '
        Me.pnlOpenFileDialog.Controls.Add(Me.lblAdditionalDesc)
        Me.pnlOpenFileDialog.Controls.Add(Me.btnBrowse)
        Me.pnlOpenFileDialog.Location = New System.Drawing.Point(8, 0)
        Me.pnlOpenFileDialog.Name = "pnlOpenFileDialog"
        Me.pnlOpenFileDialog.Size = New System.Drawing.Size(712, 150)
        Me.pnlOpenFileDialog.TabIndex = 17
        Me.pnlOpenFileDialog.Visible = False
        '
        'lblAdditionalDesc
        '
        Me.lblAdditionalDesc.Location = New System.Drawing.Point(8, 7)
        Me.lblAdditionalDesc.Name = "lblAdditionalDesc"
        Me.lblAdditionalDesc.Size = New System.Drawing.Size(237, 42)
        Me.lblAdditionalDesc.TabIndex = 2
        '
        'btnBrowse
        '
        Me.btnBrowse.Location = New System.Drawing.Point(68, 57)
        Me.btnBrowse.Name = "btnBrowse"
        Me.btnBrowse.Size = New System.Drawing.Size(91, 23)
        Me.btnBrowse.TabIndex = 0
        Me.btnBrowse.Text = "Browse"
        '
        'pnlTableFieldSelector
        '
        Me.pnlTableFieldSelector.Controls.Add(Me.lblDatabase)
        Me.pnlTableFieldSelector.Controls.Add(Me.cmbDatabase)
        Me.pnlTableFieldSelector.Controls.Add(Me.cmbField)
        Me.pnlTableFieldSelector.Controls.Add(Me.cmbTable)
        Me.pnlTableFieldSelector.Controls.Add(Me.lblFieldLabel)
        Me.pnlTableFieldSelector.Controls.Add(Me.lblTableLabel)
        Me.pnlTableFieldSelector.Controls.Add(Me.lblBrowsedFileInfo)
        Me.pnlTableFieldSelector.Location = New System.Drawing.Point(8, 0)
        Me.pnlTableFieldSelector.Name = "pnlTableFieldSelector"
        Me.pnlTableFieldSelector.Size = New System.Drawing.Size(712, 150)
        Me.pnlTableFieldSelector.TabIndex = 17
        Me.pnlTableFieldSelector.Visible = False
        '
        'lblDatabase
        '
        Me.lblDatabase.AutoSize = True
        Me.lblDatabase.Location = New System.Drawing.Point(8, 18)
        Me.lblDatabase.Name = "lblDatabase"
        Me.lblDatabase.Size = New System.Drawing.Size(53, 13)
        Me.lblDatabase.TabIndex = 23
        Me.lblDatabase.Text = "&Database"
        '
        'cmbDatabase
        '
        Me.cmbDatabase.Location = New System.Drawing.Point(8, 36)
        Me.cmbDatabase.Name = "cmbDatabase"
        Me.cmbDatabase.Size = New System.Drawing.Size(400, 21)
        Me.cmbDatabase.TabIndex = 22
        '
        'cmbField
        '
        Me.cmbField.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbField.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbField.Location = New System.Drawing.Point(8, 136)
        Me.cmbField.Name = "cmbField"
        Me.cmbField.Size = New System.Drawing.Size(537, 21)
        Me.cmbField.TabIndex = 21
        '
        'cmbTable
        '
        Me.cmbTable.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbTable.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTable.Location = New System.Drawing.Point(8, 87)
        Me.cmbTable.Name = "cmbTable"
        Me.cmbTable.Size = New System.Drawing.Size(537, 21)
        Me.cmbTable.TabIndex = 19
        '
        'lblFieldLabel
        '
        Me.lblFieldLabel.AutoSize = True
        Me.lblFieldLabel.Location = New System.Drawing.Point(8, 117)
        Me.lblFieldLabel.Name = "lblFieldLabel"
        Me.lblFieldLabel.Size = New System.Drawing.Size(32, 13)
        Me.lblFieldLabel.TabIndex = 20
        Me.lblFieldLabel.Text = "F&ield:"
        Me.lblFieldLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblTableLabel
        '
        Me.lblTableLabel.AutoSize = True
        Me.lblTableLabel.Location = New System.Drawing.Point(8, 69)
        Me.lblTableLabel.Name = "lblTableLabel"
        Me.lblTableLabel.Size = New System.Drawing.Size(37, 13)
        Me.lblTableLabel.TabIndex = 18
        Me.lblTableLabel.Text = "&Table:"
        Me.lblTableLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblBrowsedFileInfo
        '
        Me.lblBrowsedFileInfo.Location = New System.Drawing.Point(8, 208)
        Me.lblBrowsedFileInfo.Name = "lblBrowsedFileInfo"
        Me.lblBrowsedFileInfo.Size = New System.Drawing.Size(235, 194)
        Me.lblBrowsedFileInfo.TabIndex = 1
        '
        'pnlLbxSubstitutionValues
        '
        Me.pnlLbxSubstitutionValues.Controls.Add(Me.lbxSubstitutionValues)
        Me.pnlLbxSubstitutionValues.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlLbxSubstitutionValues.Location = New System.Drawing.Point(0, 0)
        Me.pnlLbxSubstitutionValues.Name = "pnlLbxSubstitutionValues"
        Me.pnlLbxSubstitutionValues.Size = New System.Drawing.Size(762, 355)
        Me.pnlLbxSubstitutionValues.TabIndex = 22
        '
        'lbxSubstitutionValues
        '
        Me.lbxSubstitutionValues.HorizontalScrollbar = True
        Me.lbxSubstitutionValues.Location = New System.Drawing.Point(8, 0)
        Me.lbxSubstitutionValues.Name = "lbxSubstitutionValues"
        Me.lbxSubstitutionValues.Size = New System.Drawing.Size(400, 180)
        Me.lbxSubstitutionValues.TabIndex = 12
        '
        'pnlControlsSelector
        '
        Me.pnlControlsSelector.Controls.Add(Me.cmbChildControl)
        Me.pnlControlsSelector.Controls.Add(Me.cmbParentControl)
        Me.pnlControlsSelector.Controls.Add(Me.lblChildControlLabel)
        Me.pnlControlsSelector.Controls.Add(Me.lblParentControlLabel)
        Me.pnlControlsSelector.Location = New System.Drawing.Point(8, 0)
        Me.pnlControlsSelector.Name = "pnlControlsSelector"
        Me.pnlControlsSelector.Size = New System.Drawing.Size(712, 150)
        Me.pnlControlsSelector.TabIndex = 22
        Me.pnlControlsSelector.Visible = False
        '
        'cmbChildControl
        '
        Me.cmbChildControl.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbChildControl.Location = New System.Drawing.Point(8, 72)
        Me.cmbChildControl.Name = "cmbChildControl"
        Me.cmbChildControl.Size = New System.Drawing.Size(400, 21)
        Me.cmbChildControl.TabIndex = 21
        '
        'cmbParentControl
        '
        Me.cmbParentControl.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbParentControl.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbParentControl.DropDownWidth = 545
        Me.cmbParentControl.Location = New System.Drawing.Point(8, 18)
        Me.cmbParentControl.Name = "cmbParentControl"
        Me.cmbParentControl.Size = New System.Drawing.Size(400, 21)
        Me.cmbParentControl.TabIndex = 19
        '
        'lblChildControlLabel
        '
        Me.lblChildControlLabel.AutoSize = True
        Me.lblChildControlLabel.Location = New System.Drawing.Point(8, 55)
        Me.lblChildControlLabel.Name = "lblChildControlLabel"
        Me.lblChildControlLabel.Size = New System.Drawing.Size(69, 13)
        Me.lblChildControlLabel.TabIndex = 20
        Me.lblChildControlLabel.Text = "Child Control:"
        Me.lblChildControlLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblParentControlLabel
        '
        Me.lblParentControlLabel.AutoSize = True
        Me.lblParentControlLabel.Location = New System.Drawing.Point(8, 0)
        Me.lblParentControlLabel.Name = "lblParentControlLabel"
        Me.lblParentControlLabel.Size = New System.Drawing.Size(77, 13)
        Me.lblParentControlLabel.TabIndex = 18
        Me.lblParentControlLabel.Text = "Parent Control:"
        Me.lblParentControlLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pnlDatabaseTableFieldGrp
        '
        Me.pnlDatabaseTableFieldGrp.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlDatabaseTableFieldGrp.Location = New System.Drawing.Point(0, 0)
        Me.pnlDatabaseTableFieldGrp.Name = "pnlDatabaseTableFieldGrp"
        Me.pnlDatabaseTableFieldGrp.Size = New System.Drawing.Size(762, 358)
        Me.pnlDatabaseTableFieldGrp.TabIndex = 0
        Me.pnlDatabaseTableFieldGrp.Visible = False
        '
        'pnlRightTop
        '
        Me.pnlRightTop.Controls.Add(Me.pnlDescLblRight)
        Me.pnlRightTop.Controls.Add(Me.pnlDescLblLeft)
        Me.pnlRightTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlRightTop.Location = New System.Drawing.Point(0, 0)
        Me.pnlRightTop.Name = "pnlRightTop"
        Me.pnlRightTop.Size = New System.Drawing.Size(762, 33)
        Me.pnlRightTop.TabIndex = 0
        '
        'pnlDescLblRight
        '
        Me.pnlDescLblRight.Controls.Add(Me.lblDescription)
        Me.pnlDescLblRight.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlDescLblRight.Location = New System.Drawing.Point(8, 0)
        Me.pnlDescLblRight.Name = "pnlDescLblRight"
        Me.pnlDescLblRight.Size = New System.Drawing.Size(754, 33)
        Me.pnlDescLblRight.TabIndex = 13
        '
        'lblDescription
        '
        Me.lblDescription.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblDescription.Location = New System.Drawing.Point(0, 0)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Size = New System.Drawing.Size(754, 33)
        Me.lblDescription.TabIndex = 12
        Me.lblDescription.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pnlDescLblLeft
        '
        Me.pnlDescLblLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.pnlDescLblLeft.Location = New System.Drawing.Point(0, 0)
        Me.pnlDescLblLeft.Name = "pnlDescLblLeft"
        Me.pnlDescLblLeft.Size = New System.Drawing.Size(8, 33)
        Me.pnlDescLblLeft.TabIndex = 12
        '
        'pnlLeft
        '
        Me.pnlLeft.Controls.Add(Me.pnlVarList)
        Me.pnlLeft.Controls.Add(Me.pnlSubstitutionVarLabel)
        Me.pnlLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.pnlLeft.Location = New System.Drawing.Point(0, 0)
        Me.pnlLeft.Name = "pnlLeft"
        Me.pnlLeft.Size = New System.Drawing.Size(230, 391)
        Me.pnlLeft.TabIndex = 2
        '
        'pnlVarList
        '
        Me.pnlVarList.Controls.Add(Me.lstSubstitutions)
        Me.pnlVarList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlVarList.Location = New System.Drawing.Point(0, 33)
        Me.pnlVarList.Name = "pnlVarList"
        Me.pnlVarList.Size = New System.Drawing.Size(230, 358)
        Me.pnlVarList.TabIndex = 24
        '
        'lstSubstitutions
        '
        Me.lstSubstitutions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lstSubstitutions.HorizontalScrollbar = True
        Me.lstSubstitutions.Location = New System.Drawing.Point(0, 0)
        Me.lstSubstitutions.Name = "lstSubstitutions"
        Me.lstSubstitutions.Size = New System.Drawing.Size(230, 355)
        Me.lstSubstitutions.TabIndex = 24
        '
        'pnlSubstitutionVarLabel
        '
        Me.pnlSubstitutionVarLabel.Controls.Add(Me.pnlSubVarLblRight)
        Me.pnlSubstitutionVarLabel.Controls.Add(Me.pnlSubVarLblMiddle)
        Me.pnlSubstitutionVarLabel.Controls.Add(Me.pnlSubVarLblLeft)
        Me.pnlSubstitutionVarLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlSubstitutionVarLabel.Location = New System.Drawing.Point(0, 0)
        Me.pnlSubstitutionVarLabel.Name = "pnlSubstitutionVarLabel"
        Me.pnlSubstitutionVarLabel.Size = New System.Drawing.Size(230, 33)
        Me.pnlSubstitutionVarLabel.TabIndex = 22
        '
        'pnlSubVarLblRight
        '
        Me.pnlSubVarLblRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.pnlSubVarLblRight.Location = New System.Drawing.Point(166, 0)
        Me.pnlSubVarLblRight.Name = "pnlSubVarLblRight"
        Me.pnlSubVarLblRight.Size = New System.Drawing.Size(64, 33)
        Me.pnlSubVarLblRight.TabIndex = 2
        '
        'pnlSubVarLblMiddle
        '
        Me.pnlSubVarLblMiddle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlSubVarLblMiddle.Location = New System.Drawing.Point(120, 0)
        Me.pnlSubVarLblMiddle.Name = "pnlSubVarLblMiddle"
        Me.pnlSubVarLblMiddle.Size = New System.Drawing.Size(110, 33)
        Me.pnlSubVarLblMiddle.TabIndex = 1
        '
        'pnlSubVarLblLeft
        '
        Me.pnlSubVarLblLeft.Controls.Add(Me.lblSubstitutionsLabel)
        Me.pnlSubVarLblLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.pnlSubVarLblLeft.Location = New System.Drawing.Point(0, 0)
        Me.pnlSubVarLblLeft.Name = "pnlSubVarLblLeft"
        Me.pnlSubVarLblLeft.Size = New System.Drawing.Size(120, 33)
        Me.pnlSubVarLblLeft.TabIndex = 0
        '
        'lblSubstitutionsLabel
        '
        Me.lblSubstitutionsLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblSubstitutionsLabel.Location = New System.Drawing.Point(0, 0)
        Me.lblSubstitutionsLabel.Name = "lblSubstitutionsLabel"
        Me.lblSubstitutionsLabel.Size = New System.Drawing.Size(120, 33)
        Me.lblSubstitutionsLabel.TabIndex = 7
        Me.lblSubstitutionsLabel.Text = "Substitution &Variables:"
        Me.lblSubstitutionsLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pnlMainBottom
        '
        Me.pnlMainBottom.Controls.Add(Me.pnlCodePreviewLabel)
        Me.pnlMainBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlMainBottom.Location = New System.Drawing.Point(0, 391)
        Me.pnlMainBottom.Name = "pnlMainBottom"
        Me.pnlMainBottom.Size = New System.Drawing.Size(992, 27)
        Me.pnlMainBottom.TabIndex = 5
        '
        'pnlCodePreviewLabel
        '
        Me.pnlCodePreviewLabel.Controls.Add(Me.pnlCodePreviewLabelRight)
        Me.pnlCodePreviewLabel.Controls.Add(Me.pnlCodePreviewLabelMiddle)
        Me.pnlCodePreviewLabel.Controls.Add(Me.pnlCodePreviewLabelLeft)
        Me.pnlCodePreviewLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlCodePreviewLabel.Location = New System.Drawing.Point(0, 0)
        Me.pnlCodePreviewLabel.Name = "pnlCodePreviewLabel"
        Me.pnlCodePreviewLabel.Size = New System.Drawing.Size(992, 27)
        Me.pnlCodePreviewLabel.TabIndex = 1
        '
        'pnlCodePreviewLabelRight
        '
        Me.pnlCodePreviewLabelRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.pnlCodePreviewLabelRight.Location = New System.Drawing.Point(972, 0)
        Me.pnlCodePreviewLabelRight.Name = "pnlCodePreviewLabelRight"
        Me.pnlCodePreviewLabelRight.Size = New System.Drawing.Size(20, 27)
        Me.pnlCodePreviewLabelRight.TabIndex = 2
        '
        'pnlCodePreviewLabelMiddle
        '
        Me.pnlCodePreviewLabelMiddle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlCodePreviewLabelMiddle.Location = New System.Drawing.Point(142, 0)
        Me.pnlCodePreviewLabelMiddle.Name = "pnlCodePreviewLabelMiddle"
        Me.pnlCodePreviewLabelMiddle.Size = New System.Drawing.Size(850, 27)
        Me.pnlCodePreviewLabelMiddle.TabIndex = 1
        '
        'pnlCodePreviewLabelLeft
        '
        Me.pnlCodePreviewLabelLeft.Controls.Add(Me.lblPreview)
        Me.pnlCodePreviewLabelLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.pnlCodePreviewLabelLeft.Location = New System.Drawing.Point(0, 0)
        Me.pnlCodePreviewLabelLeft.Name = "pnlCodePreviewLabelLeft"
        Me.pnlCodePreviewLabelLeft.Size = New System.Drawing.Size(142, 27)
        Me.pnlCodePreviewLabelLeft.TabIndex = 0
        '
        'lblPreview
        '
        Me.lblPreview.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblPreview.Location = New System.Drawing.Point(0, 0)
        Me.lblPreview.Name = "lblPreview"
        Me.lblPreview.Size = New System.Drawing.Size(142, 27)
        Me.lblPreview.TabIndex = 9
        Me.lblPreview.Text = "Code Preview:"
        Me.lblPreview.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'splitterSubstitutionAndCode
        '
        Me.splitterSubstitutionAndCode.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.splitterSubstitutionAndCode.Location = New System.Drawing.Point(0, 418)
        Me.splitterSubstitutionAndCode.Name = "splitterSubstitutionAndCode"
        Me.splitterSubstitutionAndCode.Size = New System.Drawing.Size(992, 3)
        Me.splitterSubstitutionAndCode.TabIndex = 18
        Me.splitterSubstitutionAndCode.TabStop = False
        '
        'pnlCode
        '
        Me.pnlCode.Controls.Add(Me.pnlCodeSyntaxBox)
        Me.pnlCode.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlCode.Location = New System.Drawing.Point(0, 421)
        Me.pnlCode.Name = "pnlCode"
        Me.pnlCode.Size = New System.Drawing.Size(992, 130)
        Me.pnlCode.TabIndex = 17
        '
        'pnlCodeSyntaxBox
        '
        Me.pnlCodeSyntaxBox.AutoScroll = True
        Me.pnlCodeSyntaxBox.Controls.Add(Me.custParamStepSyntaxEditor)
        Me.pnlCodeSyntaxBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlCodeSyntaxBox.Location = New System.Drawing.Point(0, 0)
        Me.pnlCodeSyntaxBox.Name = "pnlCodeSyntaxBox"
        Me.pnlCodeSyntaxBox.Size = New System.Drawing.Size(992, 130)
        Me.pnlCodeSyntaxBox.TabIndex = 17
        '
        'custParamStepSyntaxEditor
        '
        Me.custParamStepSyntaxEditor.Dock = System.Windows.Forms.DockStyle.Fill
        Document1.ReadOnly = True
        Me.custParamStepSyntaxEditor.Document = Document1
        Me.custParamStepSyntaxEditor.Location = New System.Drawing.Point(0, 0)
        Me.custParamStepSyntaxEditor.Name = "custParamStepSyntaxEditor"
        Me.custParamStepSyntaxEditor.Size = New System.Drawing.Size(992, 130)
        Me.custParamStepSyntaxEditor.TabIndex = 0
        '
        'CustomizationParameterSubstitutionStep
        '
        Me.Controls.Add(Me.pnlSubstitution)
        Me.Name = "CustomizationParameterSubstitutionStep"
        Me.NextStep = "CustomizationFinishStep"
        Me.PreviousStep = "CustomizationSelectionStep"
        Me.Size = New System.Drawing.Size(1027, 584)
        Me.StepDescription = "Select parameter substitutions for this customization"
        Me.Controls.SetChildIndex(Me.pnlStepDescription, 0)
        Me.Controls.SetChildIndex(Me.pnlSubstitution, 0)
        Me.pnlStepDescription.ResumeLayout(False)
        Me.pnlSubstitution.ResumeLayout(False)
        Me.pnlMain.ResumeLayout(False)
        Me.pnlMainTop.ResumeLayout(False)
        Me.pnlRight.ResumeLayout(False)
        Me.pnlRightBottom.ResumeLayout(False)
        Me.pnlRegularSubstitutions.ResumeLayout(False)
        Me.pnlLeftBottom.ResumeLayout(False)
        Me.pnlOpenFileDialog.ResumeLayout(False)
        Me.pnlTableFieldSelector.ResumeLayout(False)
        Me.pnlTableFieldSelector.PerformLayout()
        Me.pnlLbxSubstitutionValues.ResumeLayout(False)
        Me.pnlControlsSelector.ResumeLayout(False)
        Me.pnlControlsSelector.PerformLayout()
        Me.pnlRightTop.ResumeLayout(False)
        Me.pnlDescLblRight.ResumeLayout(False)
        Me.pnlLeft.ResumeLayout(False)
        Me.pnlVarList.ResumeLayout(False)
        Me.pnlSubstitutionVarLabel.ResumeLayout(False)
        Me.pnlSubVarLblLeft.ResumeLayout(False)
        Me.pnlMainBottom.ResumeLayout(False)
        Me.pnlCodePreviewLabel.ResumeLayout(False)
        Me.pnlCodePreviewLabelLeft.ResumeLayout(False)
        Me.pnlCode.ResumeLayout(False)
        Me.pnlCodeSyntaxBox.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
