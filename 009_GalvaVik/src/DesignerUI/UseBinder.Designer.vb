Namespace DesignerUI
Partial Class UseBinder

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents lblType As System.Windows.Forms.Label
    Friend WithEvents cmbType As System.Windows.Forms.ComboBox
    Friend WithEvents pnlUseContent As System.Windows.Forms.Panel
    Friend WithEvents gbxProperties As ClippedGroupBox
    Friend WithEvents pnlTable As System.Windows.Forms.Panel
    Friend WithEvents cmbTableCompositor As System.Windows.Forms.ComboBox
    Friend WithEvents ttpTableSettings As InfoTip
    Friend WithEvents lblTableLabel As System.Windows.Forms.Label
    Friend WithEvents ButtonPropertiesPanel1 As ButtonPropertiesPanel
    Friend WithEvents pnlMenuHighlightSettings As System.Windows.Forms.Panel
    Friend WithEvents ttpHighlightInstructions As InfoTip
    Friend WithEvents lblHighlightSettings As System.Windows.Forms.Label
    Friend WithEvents ttpTable As InfoTip
    Friend WithEvents cmbMenuHighlightSetting As System.Windows.Forms.ComboBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblType = New System.Windows.Forms.Label
        Me.cmbType = New System.Windows.Forms.ComboBox
        Me.pnlUseContent = New System.Windows.Forms.Panel
        Me.pnlMenuHighlightSettings = New System.Windows.Forms.Panel
        Me.ttpHighlightInstructions = New InfoTip
        Me.lblHighlightSettings = New System.Windows.Forms.Label
        Me.pnlTable = New System.Windows.Forms.Panel
        Me.ttpTable = New InfoTip
        Me.cmbTableCompositor = New System.Windows.Forms.ComboBox
        Me.ttpTableSettings = New InfoTip
        Me.lblTableLabel = New System.Windows.Forms.Label
        Me.gbxProperties = New ClippedGroupBox
        Me.ButtonPropertiesPanel1 = New ButtonPropertiesPanel
        Me.cmbMenuHighlightSetting = New System.Windows.Forms.ComboBox
        Me.pnlUseContent.SuspendLayout()
        Me.pnlMenuHighlightSettings.SuspendLayout()
        Me.pnlTable.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblType
        '
        Me.lblType.Location = New System.Drawing.Point(10, 6)
        Me.lblType.Name = "lblType"
        Me.lblType.Size = New System.Drawing.Size(40, 16)
        Me.lblType.TabIndex = 2
        Me.lblType.Text = "Type:"
        Me.lblType.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmbType
        '
        Me.cmbType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbType.Location = New System.Drawing.Point(151, 4)
        Me.cmbType.Name = "cmbType"
        Me.cmbType.Size = New System.Drawing.Size(128, 21)
        Me.cmbType.TabIndex = 0
        '
        'pnlUseContent
        '
        Me.pnlUseContent.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlUseContent.Controls.Add(Me.pnlMenuHighlightSettings)
        Me.pnlUseContent.Controls.Add(Me.pnlTable)
        Me.pnlUseContent.Controls.Add(Me.gbxProperties)
        Me.pnlUseContent.Controls.Add(Me.ButtonPropertiesPanel1)
        Me.pnlUseContent.Location = New System.Drawing.Point(-2, 29)
        Me.pnlUseContent.Name = "pnlUseContent"
        Me.pnlUseContent.Size = New System.Drawing.Size(588, 589)
        Me.pnlUseContent.TabIndex = 4
        '
        'pnlMenuHighlightSettings
        '
        Me.pnlMenuHighlightSettings.Controls.Add(Me.cmbMenuHighlightSetting)
        Me.pnlMenuHighlightSettings.Controls.Add(Me.ttpHighlightInstructions)
        Me.pnlMenuHighlightSettings.Controls.Add(Me.lblHighlightSettings)
        Me.pnlMenuHighlightSettings.Location = New System.Drawing.Point(1, 19)
        Me.pnlMenuHighlightSettings.Name = "pnlMenuHighlightSettings"
        Me.pnlMenuHighlightSettings.Size = New System.Drawing.Size(482, 43)
        Me.pnlMenuHighlightSettings.TabIndex = 2
        '
        'ttpHighlightInstructions
        '
        Me.ttpHighlightInstructions.AutomaticDelay = 500
        Me.ttpHighlightInstructions.AutoPopDelay = 5000
        Me.ttpHighlightInstructions.InfoText = "Select the Menu Item component in the Menu layout file to highlight for this page" & _
            "." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & " Examples: ""Orders"", ""Buy Now"""
        Me.ttpHighlightInstructions.InitialDelay = 500
        Me.ttpHighlightInstructions.Location = New System.Drawing.Point(468, 8)
        Me.ttpHighlightInstructions.Name = "ttpHighlightInstructions"
        Me.ttpHighlightInstructions.Size = New System.Drawing.Size(16, 16)
        Me.ttpHighlightInstructions.TabIndex = 2
        '
        'lblHighlightSettings
        '
        Me.lblHighlightSettings.AutoSize = True
        Me.lblHighlightSettings.Location = New System.Drawing.Point(12, 12)
        Me.lblHighlightSettings.Name = "lblHighlightSettings"
        Me.lblHighlightSettings.Size = New System.Drawing.Size(118, 16)
        Me.lblHighlightSettings.TabIndex = 0
        Me.lblHighlightSettings.Text = "&Menu item to highlight:"
        Me.lblHighlightSettings.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pnlTable
        '
        Me.pnlTable.Controls.Add(Me.ttpTable)
        Me.pnlTable.Controls.Add(Me.cmbTableCompositor)
        Me.pnlTable.Controls.Add(Me.ttpTableSettings)
        Me.pnlTable.Controls.Add(Me.lblTableLabel)
        Me.pnlTable.Location = New System.Drawing.Point(4, 19)
        Me.pnlTable.Name = "pnlTable"
        Me.pnlTable.Size = New System.Drawing.Size(486, 33)
        Me.pnlTable.TabIndex = 0
        '
        'ttpTable
        '
        Me.ttpTable.AutomaticDelay = 500
        Me.ttpTable.AutoPopDelay = 5000
        Me.ttpTable.InfoText = "Select the Table Control with which this tag is associated."
        Me.ttpTable.InitialDelay = 500
        Me.ttpTable.Location = New System.Drawing.Point(470, 8)
        Me.ttpTable.Name = "ttpTable"
        Me.ttpTable.Size = New System.Drawing.Size(16, 16)
        Me.ttpTable.TabIndex = 4
        '
        'cmbTableCompositor
        '
        Me.cmbTableCompositor.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTableCompositor.Location = New System.Drawing.Point(149, 8)
        Me.cmbTableCompositor.MaxDropDownItems = 22
        Me.cmbTableCompositor.Name = "cmbTableCompositor"
        Me.cmbTableCompositor.Size = New System.Drawing.Size(320, 21)
        Me.cmbTableCompositor.TabIndex = 0
        '
        'ttpTableSettings
        '
        Me.ttpTableSettings.AutomaticDelay = 500
        Me.ttpTableSettings.AutoPopDelay = 5000
        Me.ttpTableSettings.InfoText = "Select the name of the Table compositor this control should "
        Me.ttpTableSettings.InitialDelay = 500
        Me.ttpTableSettings.Location = New System.Drawing.Point(272, -64)
        Me.ttpTableSettings.Name = "ttpTableSettings"
        Me.ttpTableSettings.Size = New System.Drawing.Size(16, 16)
        Me.ttpTableSettings.TabIndex = 2
        '
        'lblTableLabel
        '
        Me.lblTableLabel.Location = New System.Drawing.Point(8, 11)
        Me.lblTableLabel.Name = "lblTableLabel"
        Me.lblTableLabel.Size = New System.Drawing.Size(118, 16)
        Me.lblTableLabel.TabIndex = 0
        Me.lblTableLabel.Text = "<table label>"
        Me.lblTableLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'gbxProperties
        '
        Me.gbxProperties.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbxProperties.LineText = "Properties"
        Me.gbxProperties.Location = New System.Drawing.Point(4, 6)
        Me.gbxProperties.Name = "gbxProperties"
        Me.gbxProperties.Size = New System.Drawing.Size(618, 14)
        Me.gbxProperties.TabIndex = 23
        '
        'ButtonPropertiesPanel1
        '
        Me.ButtonPropertiesPanel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonPropertiesPanel1.AutoScroll = True
        Me.ButtonPropertiesPanel1.ButtonType = Nothing
        Me.ButtonPropertiesPanel1.Location = New System.Drawing.Point(4, 7)
        Me.ButtonPropertiesPanel1.Name = "ButtonPropertiesPanel1"
        Me.ButtonPropertiesPanel1.Size = New System.Drawing.Size(579, 572)
        Me.ButtonPropertiesPanel1.TabIndex = 1
        '
        'cmbMenuHighlightSetting
        '
        Me.cmbMenuHighlightSetting.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbMenuHighlightSetting.Location = New System.Drawing.Point(150, 11)
        Me.cmbMenuHighlightSetting.Name = "cmbMenuHighlightSetting"
        Me.cmbMenuHighlightSetting.Size = New System.Drawing.Size(191, 21)
        Me.cmbMenuHighlightSetting.TabIndex = 3
        '
        'UseBinder
        '
        Me.AutoScroll = False
        Me.Controls.Add(Me.pnlUseContent)
        Me.Controls.Add(Me.cmbType)
        Me.Controls.Add(Me.lblType)
        Me.Name = "UseBinder"
        Me.Size = New System.Drawing.Size(588, 621)
        Me.pnlUseContent.ResumeLayout(False)
        Me.pnlMenuHighlightSettings.ResumeLayout(False)
        Me.pnlTable.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
