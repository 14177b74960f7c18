Namespace DesignerUI.CustomConfig
Partial Class CustomConfigParameterSubstitutionStep
  Inherits CustomConfigWizardBaseStep

  'Form overrides dispose to clean up the component list.
  Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing Then
      If Not (components Is Nothing) Then
        components.Dispose()
      End If
    End If
    MyBase.Dispose(disposing)
  End Sub

  Friend WithEvents lblSubstitutionsLabel As System.Windows.Forms.Label
  Friend WithEvents OpenFileDialog As System.Windows.Forms.OpenFileDialog
  Friend WithEvents pnlMain As System.Windows.Forms.Panel
  Friend WithEvents lblDescription As System.Windows.Forms.Label
  Friend WithEvents pnlLeft As System.Windows.Forms.Panel
  Friend WithEvents lstSubstitutions As System.Windows.Forms.ListBox
  Friend WithEvents splitVertical As System.Windows.Forms.Splitter
  Friend WithEvents pnlRight As System.Windows.Forms.Panel
  Friend WithEvents pnlControlsSelector As System.Windows.Forms.Panel
  Friend WithEvents cmbChildControl As System.Windows.Forms.ComboBox
  Friend WithEvents cmbParentControl As System.Windows.Forms.ComboBox
  Friend WithEvents lblChildControlLabel As System.Windows.Forms.Label
  Friend WithEvents lblParentControlLabel As System.Windows.Forms.Label
  Friend WithEvents pnlTableFieldSelector As System.Windows.Forms.Panel
  Friend WithEvents lbxSubstitutionValues As System.Windows.Forms.ListBox
  Friend WithEvents pnlOpenFileDialog As System.Windows.Forms.Panel
  Friend WithEvents grpDescription As System.Windows.Forms.GroupBox
  Friend WithEvents grpFileSelection As System.Windows.Forms.GroupBox
  Friend WithEvents Label2 As System.Windows.Forms.Label
  Friend WithEvents lblDestinationFile As System.Windows.Forms.Label
  Friend WithEvents Label3 As System.Windows.Forms.Label
  Friend WithEvents lblSelectedFile As System.Windows.Forms.Label
  Friend WithEvents btnBrowse As System.Windows.Forms.Button
  Friend WithEvents lblAdditionalDesc As System.Windows.Forms.TextBox
  Friend WithEvents pnlEnterValue As System.Windows.Forms.Panel
  Friend WithEvents txtValue As System.Windows.Forms.TextBox
  Friend WithEvents pnlEnterResource As System.Windows.Forms.Panel
  Friend WithEvents grpResource As System.Windows.Forms.GroupBox
  Friend WithEvents RadioButton1 As System.Windows.Forms.RadioButton
  Friend WithEvents RadioButton2 As System.Windows.Forms.RadioButton
  Friend WithEvents txtNewvalue As System.Windows.Forms.TextBox
  Friend WithEvents cmbResourceList As System.Windows.Forms.ComboBox
  Friend WithEvents lblShowAs As System.Windows.Forms.Label
  Friend WithEvents DatabaseTableFieldGroup1 As DatabaseTableFieldGroup
  Friend WithEvents grpDescriptionForSvrDBGrp As System.Windows.Forms.GroupBox
  Friend WithEvents txtDescriptionForSvrDBgrp As System.Windows.Forms.TextBox

  'Required by the Windows Form Designer
  Private components As System.ComponentModel.IContainer

  'NOTE: The following procedure is required by the Windows Form Designer
  'It can be modified using the Windows Form Designer.  
  'Do not modify it using the code editor.
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Me.lblSubstitutionsLabel = New System.Windows.Forms.Label
    Me.OpenFileDialog = New System.Windows.Forms.OpenFileDialog
    Me.pnlMain = New System.Windows.Forms.Panel
    Me.pnlRight = New System.Windows.Forms.Panel
    Me.pnlOpenFileDialog = New System.Windows.Forms.Panel
    Me.grpFileSelection = New System.Windows.Forms.GroupBox
    Me.Label2 = New System.Windows.Forms.Label
    Me.lblDestinationFile = New System.Windows.Forms.Label
    Me.Label3 = New System.Windows.Forms.Label
    Me.lblSelectedFile = New System.Windows.Forms.Label
    Me.btnBrowse = New System.Windows.Forms.Button
    Me.grpDescription = New System.Windows.Forms.GroupBox
    Me.lblAdditionalDesc = New System.Windows.Forms.TextBox
    Me.lbxSubstitutionValues = New System.Windows.Forms.ListBox
    Me.pnlTableFieldSelector = New System.Windows.Forms.Panel
    Me.grpDescriptionForSvrDBGrp = New System.Windows.Forms.GroupBox
    Me.txtDescriptionForSvrDBgrp = New System.Windows.Forms.TextBox
    Me.DatabaseTableFieldGroup1 = New DatabaseTableFieldGroup
    Me.pnlEnterValue = New System.Windows.Forms.Panel
    Me.txtValue = New System.Windows.Forms.TextBox
    Me.pnlEnterResource = New System.Windows.Forms.Panel
    Me.grpResource = New System.Windows.Forms.GroupBox
    Me.lblShowAs = New System.Windows.Forms.Label
    Me.cmbResourceList = New System.Windows.Forms.ComboBox
    Me.txtNewvalue = New System.Windows.Forms.TextBox
    Me.RadioButton2 = New System.Windows.Forms.RadioButton
    Me.RadioButton1 = New System.Windows.Forms.RadioButton
    Me.pnlControlsSelector = New System.Windows.Forms.Panel
    Me.cmbChildControl = New System.Windows.Forms.ComboBox
    Me.cmbParentControl = New System.Windows.Forms.ComboBox
    Me.lblChildControlLabel = New System.Windows.Forms.Label
    Me.lblParentControlLabel = New System.Windows.Forms.Label
    Me.splitVertical = New System.Windows.Forms.Splitter
    Me.pnlLeft = New System.Windows.Forms.Panel
    Me.lstSubstitutions = New System.Windows.Forms.ListBox
    Me.lblDescription = New System.Windows.Forms.Label
    Me.pnlStepDescription.SuspendLayout()
    Me.pnlMain.SuspendLayout()
    Me.pnlRight.SuspendLayout()
    Me.pnlOpenFileDialog.SuspendLayout()
    Me.grpFileSelection.SuspendLayout()
    Me.grpDescription.SuspendLayout()
    Me.pnlTableFieldSelector.SuspendLayout()
    Me.grpDescriptionForSvrDBGrp.SuspendLayout()
    Me.pnlEnterValue.SuspendLayout()
    Me.pnlEnterResource.SuspendLayout()
    Me.grpResource.SuspendLayout()
    Me.pnlControlsSelector.SuspendLayout()
    Me.pnlLeft.SuspendLayout()
    Me.SuspendLayout()
    '
    'pbxBulb
    '
    Me.Controls.Remove(Me.pbxBulb)
    '
    'pnlStepDescription
    '
    Me.pnlStepDescription.Name = "pnlStepDescription"
    Me.pnlStepDescription.Location = New System.Drawing.Point(0, 0)
    Me.pnlStepDescription.Size = New System.Drawing.Size(520, 29)
    '
    'lblStepDescription
    '
    Me.lblStepDescription.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.lblStepDescription.Location = New System.Drawing.Point(8, 0)
    Me.lblStepDescription.Name = "lblStepDescription"
    Me.lblStepDescription.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblStepDescription.Size = New System.Drawing.Size(498, 25)
    '
    'lblSubstitutionsLabel
    '
    Me.lblSubstitutionsLabel.AutoSize = True
    Me.lblSubstitutionsLabel.Location = New System.Drawing.Point(6, 30)
    Me.lblSubstitutionsLabel.Name = "lblSubstitutionsLabel"
    Me.lblSubstitutionsLabel.Size = New System.Drawing.Size(55, 16)
    Me.lblSubstitutionsLabel.TabIndex = 3
    Me.lblSubstitutionsLabel.Text = "&Variables:"
    Me.lblSubstitutionsLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    '
    'OpenFileDialog
    '
    Me.OpenFileDialog.RestoreDirectory = True
    '
    'pnlMain
    '
    Me.pnlMain.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.pnlMain.Controls.Add(Me.pnlRight)
    Me.pnlMain.Controls.Add(Me.splitVertical)
    Me.pnlMain.Controls.Add(Me.pnlLeft)
    Me.pnlMain.Location = New System.Drawing.Point(6, 45)
    Me.pnlMain.Name = "pnlMain"
    Me.pnlMain.Size = New System.Drawing.Size(649, 570)
    Me.pnlMain.TabIndex = 27
    '
    'pnlRight
    '
    Me.pnlRight.Controls.Add(Me.pnlEnterResource)
    Me.pnlRight.Controls.Add(Me.pnlControlsSelector)
    Me.pnlRight.Controls.Add(Me.pnlOpenFileDialog)
    Me.pnlRight.Controls.Add(Me.lbxSubstitutionValues)
    Me.pnlRight.Controls.Add(Me.pnlTableFieldSelector)
    Me.pnlRight.Controls.Add(Me.pnlEnterValue)
    Me.pnlRight.Dock = System.Windows.Forms.DockStyle.Fill
    Me.pnlRight.Location = New System.Drawing.Point(187, 0)
    Me.pnlRight.Name = "pnlRight"
    Me.pnlRight.Size = New System.Drawing.Size(462, 584)
    Me.pnlRight.TabIndex = 31
    '
    'pnlOpenFileDialog
    '
    Me.pnlOpenFileDialog.BackColor = System.Drawing.SystemColors.Control
    Me.pnlOpenFileDialog.Controls.Add(Me.grpFileSelection)
    Me.pnlOpenFileDialog.Controls.Add(Me.grpDescription)
    Me.pnlOpenFileDialog.Dock = System.Windows.Forms.DockStyle.Fill
    Me.pnlOpenFileDialog.Location = New System.Drawing.Point(0, 0)
    Me.pnlOpenFileDialog.Name = "pnlOpenFileDialog"
    Me.pnlOpenFileDialog.Size = New System.Drawing.Size(452, 584)
    Me.pnlOpenFileDialog.TabIndex = 41
    Me.pnlOpenFileDialog.Visible = False
    '
    'grpFileSelection
    '
    Me.grpFileSelection.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.grpFileSelection.Controls.Add(Me.Label2)
    Me.grpFileSelection.Controls.Add(Me.lblDestinationFile)
    Me.grpFileSelection.Controls.Add(Me.Label3)
    Me.grpFileSelection.Controls.Add(Me.lblSelectedFile)
    Me.grpFileSelection.Controls.Add(Me.btnBrowse)
    Me.grpFileSelection.Location = New System.Drawing.Point(8, 0)
    Me.grpFileSelection.Name = "grpFileSelection"
    Me.grpFileSelection.Size = New System.Drawing.Size(437, 152)
    Me.grpFileSelection.TabIndex = 10
    Me.grpFileSelection.TabStop = False
    Me.grpFileSelection.Text = "File Selection "
    '
    'Label2
    '
    Me.Label2.BackColor = System.Drawing.SystemColors.Control
    Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.Label2.Location = New System.Drawing.Point(8, 56)
    Me.Label2.Name = "Label2"
    Me.Label2.Size = New System.Drawing.Size(80, 16)
    Me.Label2.TabIndex = 12
    Me.Label2.Text = "Selected File :"
    '
    'lblDestinationFile
    '
    Me.lblDestinationFile.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.lblDestinationFile.BackColor = System.Drawing.SystemColors.Control
    Me.lblDestinationFile.Location = New System.Drawing.Point(96, 104)
    Me.lblDestinationFile.Name = "lblDestinationFile"
    Me.lblDestinationFile.Size = New System.Drawing.Size(333, 40)
    Me.lblDestinationFile.TabIndex = 11
    '
    'Label3
    '
    Me.Label3.BackColor = System.Drawing.SystemColors.Control
    Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.Label3.Location = New System.Drawing.Point(8, 104)
    Me.Label3.Name = "Label3"
    Me.Label3.Size = New System.Drawing.Size(56, 16)
    Me.Label3.TabIndex = 10
    Me.Label3.Text = "Copy To:"
    '
    'lblSelectedFile
    '
    Me.lblSelectedFile.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.lblSelectedFile.BackColor = System.Drawing.SystemColors.Control
    Me.lblSelectedFile.Location = New System.Drawing.Point(96, 56)
    Me.lblSelectedFile.Name = "lblSelectedFile"
    Me.lblSelectedFile.Size = New System.Drawing.Size(333, 40)
    Me.lblSelectedFile.TabIndex = 9
    '
    'btnBrowse
    '
    Me.btnBrowse.BackColor = System.Drawing.SystemColors.Control
    Me.btnBrowse.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.btnBrowse.Location = New System.Drawing.Point(8, 24)
    Me.btnBrowse.Name = "btnBrowse"
    Me.btnBrowse.Size = New System.Drawing.Size(80, 24)
    Me.btnBrowse.TabIndex = 7
    Me.btnBrowse.Text = "B&rowse ..."
    '
    'grpDescription
    '
    Me.grpDescription.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.grpDescription.Controls.Add(Me.lblAdditionalDesc)
    Me.grpDescription.Location = New System.Drawing.Point(8, 152)
    Me.grpDescription.Name = "grpDescription"
    Me.grpDescription.Size = New System.Drawing.Size(438, 424)
    Me.grpDescription.TabIndex = 9
    Me.grpDescription.TabStop = False
    Me.grpDescription.Text = "Description "
    '
    'lblAdditionalDesc
    '
    Me.lblAdditionalDesc.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.lblAdditionalDesc.BackColor = System.Drawing.SystemColors.Control
    Me.lblAdditionalDesc.BorderStyle = System.Windows.Forms.BorderStyle.None
    Me.lblAdditionalDesc.ForeColor = System.Drawing.SystemColors.ControlText
    Me.lblAdditionalDesc.Location = New System.Drawing.Point(8, 15)
    Me.lblAdditionalDesc.Multiline = True
    Me.lblAdditionalDesc.Name = "lblAdditionalDesc"
    Me.lblAdditionalDesc.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
    Me.lblAdditionalDesc.Size = New System.Drawing.Size(424, 389)
    Me.lblAdditionalDesc.TabIndex = 3
    Me.lblAdditionalDesc.TabStop = False
    Me.lblAdditionalDesc.Text = ""
    '
    'lbxSubstitutionValues
    '
    Me.lbxSubstitutionValues.Dock = System.Windows.Forms.DockStyle.Fill
    Me.lbxSubstitutionValues.HorizontalScrollbar = True
    Me.lbxSubstitutionValues.Location = New System.Drawing.Point(0, 0)
    Me.lbxSubstitutionValues.Name = "lbxSubstitutionValues"
    Me.lbxSubstitutionValues.Size = New System.Drawing.Size(452, 576)
    Me.lbxSubstitutionValues.TabIndex = 8
    '
    'pnlTableFieldSelector
    '
    Me.pnlTableFieldSelector.Controls.Add(Me.grpDescriptionForSvrDBGrp)
    Me.pnlTableFieldSelector.Controls.Add(Me.DatabaseTableFieldGroup1)
    Me.pnlTableFieldSelector.Dock = System.Windows.Forms.DockStyle.Fill
    Me.pnlTableFieldSelector.Location = New System.Drawing.Point(0, 0)
    Me.pnlTableFieldSelector.Name = "pnlTableFieldSelector"
    Me.pnlTableFieldSelector.Size = New System.Drawing.Size(462, 584)
    Me.pnlTableFieldSelector.TabIndex = 1
    Me.pnlTableFieldSelector.Visible = False
    '
    'grpDescriptionForSvrDBGrp
    '
    Me.grpDescriptionForSvrDBGrp.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.grpDescriptionForSvrDBGrp.Controls.Add(Me.txtDescriptionForSvrDBgrp)
    Me.grpDescriptionForSvrDBGrp.Location = New System.Drawing.Point(7, 112)
    Me.grpDescriptionForSvrDBGrp.Name = "grpDescriptionForSvrDBGrp"
    Me.grpDescriptionForSvrDBGrp.Size = New System.Drawing.Size(438, 464)
    Me.grpDescriptionForSvrDBGrp.TabIndex = 10
    Me.grpDescriptionForSvrDBGrp.TabStop = False
    Me.grpDescriptionForSvrDBGrp.Text = "Description "
    '
    'txtDescriptionForSvrDBgrp
    '
    Me.txtDescriptionForSvrDBgrp.BackColor = System.Drawing.SystemColors.Control
    Me.txtDescriptionForSvrDBgrp.BorderStyle = System.Windows.Forms.BorderStyle.None
    Me.txtDescriptionForSvrDBgrp.Dock = System.Windows.Forms.DockStyle.Fill
    Me.txtDescriptionForSvrDBgrp.ForeColor = System.Drawing.SystemColors.ControlText
    Me.txtDescriptionForSvrDBgrp.Location = New System.Drawing.Point(3, 16)
    Me.txtDescriptionForSvrDBgrp.Multiline = True
    Me.txtDescriptionForSvrDBgrp.Name = "txtDescriptionForSvrDBgrp"
    Me.txtDescriptionForSvrDBgrp.ScrollBars = System.Windows.Forms.ScrollBars.Both
    Me.txtDescriptionForSvrDBgrp.Size = New System.Drawing.Size(432, 445)
    Me.txtDescriptionForSvrDBgrp.TabIndex = 3
    Me.txtDescriptionForSvrDBgrp.TabStop = False
    Me.txtDescriptionForSvrDBgrp.Text = ""
    '
    'DatabaseTableFieldGroup1
    '
    Me.DatabaseTableFieldGroup1.Location = New System.Drawing.Point(0, 0)
    Me.DatabaseTableFieldGroup1.Name = "DatabaseTableFieldGroup1"
    Me.DatabaseTableFieldGroup1.NeedToAddQuery = True
    Me.DatabaseTableFieldGroup1.Size = New System.Drawing.Size(458, 96)
    Me.DatabaseTableFieldGroup1.TabIndex = 5
    '
    'pnlEnterValue
    '
    Me.pnlEnterValue.Controls.Add(Me.txtValue)
    Me.pnlEnterValue.Dock = System.Windows.Forms.DockStyle.Fill
    Me.pnlEnterValue.Location = New System.Drawing.Point(0, 0)
    Me.pnlEnterValue.Name = "pnlEnterValue"
    Me.pnlEnterValue.Size = New System.Drawing.Size(452, 584)
    Me.pnlEnterValue.TabIndex = 36
    Me.pnlEnterValue.Visible = False
    '
    'txtValue
    '
    Me.txtValue.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.txtValue.Location = New System.Drawing.Point(8, 0)
    Me.txtValue.Multiline = True
    Me.txtValue.Name = "txtValue"
    Me.txtValue.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
    Me.txtValue.Size = New System.Drawing.Size(440, 120)
    Me.txtValue.TabIndex = 19
    Me.txtValue.Text = ""
    '
    'pnlEnterResource
    '
    Me.pnlEnterResource.Controls.Add(Me.grpResource)
    Me.pnlEnterResource.Dock = System.Windows.Forms.DockStyle.Fill
    Me.pnlEnterResource.Location = New System.Drawing.Point(0, 0)
    Me.pnlEnterResource.Name = "pnlEnterResource"
    Me.pnlEnterResource.Size = New System.Drawing.Size(452, 584)
    Me.pnlEnterResource.TabIndex = 37
    Me.pnlEnterResource.Visible = False
    '
    'grpResource
    '
    Me.grpResource.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.grpResource.BackColor = System.Drawing.SystemColors.Control
    Me.grpResource.Controls.Add(Me.lblShowAs)
    Me.grpResource.Controls.Add(Me.cmbResourceList)
    Me.grpResource.Controls.Add(Me.txtNewvalue)
    Me.grpResource.Controls.Add(Me.RadioButton2)
    Me.grpResource.Controls.Add(Me.RadioButton1)
    Me.grpResource.Location = New System.Drawing.Point(8, 0)
    Me.grpResource.Name = "grpResource"
    Me.grpResource.Size = New System.Drawing.Size(440, 248)
    Me.grpResource.TabIndex = 6
    Me.grpResource.TabStop = False
    '
    'lblShowAs
    '
    Me.lblShowAs.AutoSize = True
    Me.lblShowAs.Location = New System.Drawing.Point(32, 48)
    Me.lblShowAs.Name = "lblShowAs"
    Me.lblShowAs.Size = New System.Drawing.Size(68, 16)
    Me.lblShowAs.TabIndex = 2
    Me.lblShowAs.Text = DISPLAYS_AS
    '
    'cmbResourceList
    '
    Me.cmbResourceList.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.cmbResourceList.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
    Me.cmbResourceList.Location = New System.Drawing.Point(24, 24)
    Me.cmbResourceList.MaxDropDownItems = 24
    Me.cmbResourceList.Name = "cmbResourceList"
    Me.cmbResourceList.Size = New System.Drawing.Size(408, 21)
    Me.cmbResourceList.TabIndex = 1
    '
    'txtNewvalue
    '
    Me.txtNewvalue.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.txtNewvalue.Location = New System.Drawing.Point(24, 88)
    Me.txtNewvalue.Multiline = True
    Me.txtNewvalue.Name = "txtNewvalue"
    Me.txtNewvalue.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
    Me.txtNewvalue.Size = New System.Drawing.Size(408, 144)
    Me.txtNewvalue.TabIndex = 4
    Me.txtNewvalue.Text = ""
    '
    'RadioButton2
    '
    Me.RadioButton2.Location = New System.Drawing.Point(8, 72)
    Me.RadioButton2.Name = "RadioButton2"
    Me.RadioButton2.Size = New System.Drawing.Size(160, 16)
    Me.RadioButton2.TabIndex = 3
    Me.RadioButton2.TabStop = True
    Me.RadioButton2.Text = "Enter a &custom value"
    '
    'RadioButton1
    '
    Me.RadioButton1.Location = New System.Drawing.Point(8, 8)
    Me.RadioButton1.Name = "RadioButton1"
    Me.RadioButton1.Size = New System.Drawing.Size(160, 16)
    Me.RadioButton1.TabIndex = 0
    Me.RadioButton1.TabStop = True
    Me.RadioButton1.Text = "Select an &existing resource"
    '
    'pnlControlsSelector
    '
    Me.pnlControlsSelector.Controls.Add(Me.cmbChildControl)
    Me.pnlControlsSelector.Controls.Add(Me.cmbParentControl)
    Me.pnlControlsSelector.Controls.Add(Me.lblChildControlLabel)
    Me.pnlControlsSelector.Controls.Add(Me.lblParentControlLabel)
    Me.pnlControlsSelector.Dock = System.Windows.Forms.DockStyle.Fill
    Me.pnlControlsSelector.Location = New System.Drawing.Point(0, 0)
    Me.pnlControlsSelector.Name = "pnlControlsSelector"
    Me.pnlControlsSelector.Size = New System.Drawing.Size(452, 584)
    Me.pnlControlsSelector.TabIndex = 35
    Me.pnlControlsSelector.Visible = False
    '
    'cmbChildControl
    '
    Me.cmbChildControl.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.cmbChildControl.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
    Me.cmbChildControl.Location = New System.Drawing.Point(0, 76)
    Me.cmbChildControl.Name = "cmbChildControl"
    Me.cmbChildControl.Size = New System.Drawing.Size(448, 21)
    Me.cmbChildControl.TabIndex = 21
    '
    'cmbParentControl
    '
    Me.cmbParentControl.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.cmbParentControl.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
    Me.cmbParentControl.Location = New System.Drawing.Point(0, 22)
    Me.cmbParentControl.Name = "cmbParentControl"
    Me.cmbParentControl.Size = New System.Drawing.Size(447, 21)
    Me.cmbParentControl.TabIndex = 19
    '
    'lblChildControlLabel
    '
    Me.lblChildControlLabel.AutoSize = True
    Me.lblChildControlLabel.Location = New System.Drawing.Point(6, 59)
    Me.lblChildControlLabel.Name = "lblChildControlLabel"
    Me.lblChildControlLabel.Size = New System.Drawing.Size(73, 16)
    Me.lblChildControlLabel.TabIndex = 20
    Me.lblChildControlLabel.Text = "Child Control:"
    Me.lblChildControlLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    '
    'lblParentControlLabel
    '
    Me.lblParentControlLabel.AutoSize = True
    Me.lblParentControlLabel.Location = New System.Drawing.Point(6, 4)
    Me.lblParentControlLabel.Name = "lblParentControlLabel"
    Me.lblParentControlLabel.Size = New System.Drawing.Size(80, 16)
    Me.lblParentControlLabel.TabIndex = 18
    Me.lblParentControlLabel.Text = "Parent Control:"
    Me.lblParentControlLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    '
    'splitVertical
    '
    Me.splitVertical.Location = New System.Drawing.Point(184, 0)
    Me.splitVertical.Name = "splitVertical"
    Me.splitVertical.Size = New System.Drawing.Size(3, 584)
    Me.splitVertical.TabIndex = 30
    Me.splitVertical.TabStop = False
    '
    'pnlLeft
    '
    Me.pnlLeft.Controls.Add(Me.lstSubstitutions)
    Me.pnlLeft.Dock = System.Windows.Forms.DockStyle.Left
    Me.pnlLeft.Location = New System.Drawing.Point(0, 0)
    Me.pnlLeft.Name = "pnlLeft"
    Me.pnlLeft.Size = New System.Drawing.Size(184, 584)
    Me.pnlLeft.TabIndex = 29
    '
    'lstSubstitutions
    '
    Me.lstSubstitutions.Dock = System.Windows.Forms.DockStyle.Fill
    Me.lstSubstitutions.HorizontalScrollbar = True
    Me.lstSubstitutions.Location = New System.Drawing.Point(0, 0)
    Me.lstSubstitutions.Name = "lstSubstitutions"
    Me.lstSubstitutions.Size = New System.Drawing.Size(184, 576)
    Me.lstSubstitutions.TabIndex = 4
    '
    'lblDescription
    '
    Me.lblDescription.Location = New System.Drawing.Point(195, 30)
    Me.lblDescription.Name = "lblDescription"
    Me.lblDescription.Size = New System.Drawing.Size(542, 14)
    Me.lblDescription.TabIndex = 31
    Me.lblDescription.Text = "This is replaced"
    '
    'CustomConfigParameterSubstitutionStep
    '
    Me.Controls.Add(Me.pnlMain)
    Me.Controls.Add(Me.lblSubstitutionsLabel)
    Me.Controls.Add(Me.lblDescription)
    Me.Name = "CustomConfigParameterSubstitutionStep"
    Me.NextStep = "CustomConfigFinishStep"
    Me.Size = New System.Drawing.Size(656, 619)
    Me.Controls.SetChildIndex(Me.lblDescription, 0)
    Me.Controls.SetChildIndex(Me.lblSubstitutionsLabel, 0)
    Me.Controls.SetChildIndex(Me.pnlMain, 0)
    Me.Controls.SetChildIndex(Me.pnlStepDescription, 0)
    Me.pnlStepDescription.ResumeLayout(False)
    Me.pnlMain.ResumeLayout(False)
    Me.pnlRight.ResumeLayout(False)
    Me.pnlOpenFileDialog.ResumeLayout(False)
    Me.grpFileSelection.ResumeLayout(False)
    Me.grpDescription.ResumeLayout(False)
    Me.pnlTableFieldSelector.ResumeLayout(False)
    Me.grpDescriptionForSvrDBGrp.ResumeLayout(False)
    Me.pnlEnterValue.ResumeLayout(False)
    Me.pnlEnterResource.ResumeLayout(False)
    Me.grpResource.ResumeLayout(False)
    Me.pnlControlsSelector.ResumeLayout(False)
    Me.pnlLeft.ResumeLayout(False)
    Me.ResumeLayout(False)

  End Sub
End Class
End Namespace
