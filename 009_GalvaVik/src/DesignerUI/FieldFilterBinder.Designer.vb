Namespace DesignerUI
Partial Class FieldFilterBinder
#Region "Windows Form Designer generated code "
    Friend WithEvents gbxFilterData As ClippedGroupBox
    Friend WithEvents cmbField As System.Windows.Forms.ComboBox
    Friend WithEvents cmbTableViewQuery As System.Windows.Forms.ComboBox
    Friend WithEvents lblFieldLabel As System.Windows.Forms.Label
    Friend WithEvents lblTableViewQueryLabel As System.Windows.Forms.Label
    Friend WithEvents cbxIgnoreTimesInDates As System.Windows.Forms.CheckBox
    Friend WithEvents lblOperator As System.Windows.Forms.Label
    Friend WithEvents cmbOperator As System.Windows.Forms.ComboBox
    Friend WithEvents lbxConsumers As System.Windows.Forms.ListBox
    Friend WithEvents lblConsumers As System.Windows.Forms.Label
    Friend WithEvents gbxEventNotification As ClippedGroupBox

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.gbxFilterData = New GalvaVik.DesignerUI.ClippedGroupBox()
        Me.cmbField = New System.Windows.Forms.ComboBox()
        Me.cmbTableViewQuery = New System.Windows.Forms.ComboBox()
        Me.lblFieldLabel = New System.Windows.Forms.Label()
        Me.lblTableViewQueryLabel = New System.Windows.Forms.Label()
        Me.cbxIgnoreTimesInDates = New System.Windows.Forms.CheckBox()
        Me.lblOperator = New System.Windows.Forms.Label()
        Me.cmbOperator = New System.Windows.Forms.ComboBox()
        Me.lbxConsumers = New System.Windows.Forms.ListBox()
        Me.lblConsumers = New System.Windows.Forms.Label()
        Me.gbxEventNotification = New GalvaVik.DesignerUI.ClippedGroupBox()
        Me.SuspendLayout()
        '
        'gbxFilterData
        '
        Me.gbxFilterData.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbxFilterData.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbxFilterData.LineText = "Filter Data"
        Me.gbxFilterData.Location = New System.Drawing.Point(0, 8)
        Me.gbxFilterData.Name = "gbxFilterData"
        Me.gbxFilterData.Size = New System.Drawing.Size(491, 14)
        Me.gbxFilterData.TabIndex = 7
        Me.gbxFilterData.TabStop = False
        '
        'cmbField
        '
        Me.cmbField.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbField.Location = New System.Drawing.Point(148, 56)
        Me.cmbField.MaxDropDownItems = 22
        Me.cmbField.Name = "cmbField"
        Me.cmbField.Size = New System.Drawing.Size(320, 21)
        Me.cmbField.TabIndex = 1
        '
        'cmbTableViewQuery
        '
        Me.cmbTableViewQuery.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTableViewQuery.Location = New System.Drawing.Point(148, 32)
        Me.cmbTableViewQuery.MaxDropDownItems = 22
        Me.cmbTableViewQuery.Name = "cmbTableViewQuery"
        Me.cmbTableViewQuery.Size = New System.Drawing.Size(320, 21)
        Me.cmbTableViewQuery.TabIndex = 0
        '
        'lblFieldLabel
        '
        Me.lblFieldLabel.AutoSize = True
        Me.lblFieldLabel.Location = New System.Drawing.Point(8, 56)
        Me.lblFieldLabel.Name = "lblFieldLabel"
        Me.lblFieldLabel.Size = New System.Drawing.Size(32, 16)
        Me.lblFieldLabel.TabIndex = 17
        Me.lblFieldLabel.Text = "&Field:"
        '
        'lblTableViewQueryLabel
        '
        Me.lblTableViewQueryLabel.AutoSize = True
        Me.lblTableViewQueryLabel.Location = New System.Drawing.Point(8, 33)
        Me.lblTableViewQueryLabel.Name = "lblTableViewQueryLabel"
        Me.lblTableViewQueryLabel.Size = New System.Drawing.Size(112, 16)
        Me.lblTableViewQueryLabel.TabIndex = 16
        Me.lblTableViewQueryLabel.Text = "&Table, view, or query:"
        '
        'cbxIgnoreTimesInDates
        '
        Me.cbxIgnoreTimesInDates.Location = New System.Drawing.Point(149, 104)
        Me.cbxIgnoreTimesInDates.Name = "cbxIgnoreTimesInDates"
        Me.cbxIgnoreTimesInDates.Size = New System.Drawing.Size(237, 24)
        Me.cbxIgnoreTimesInDates.TabIndex = 3
        Me.cbxIgnoreTimesInDates.Text = "&Ignore time when filtering dates"
        '
        'lblOperator
        '
        Me.lblOperator.AutoSize = True
        Me.lblOperator.Location = New System.Drawing.Point(8, 80)
        Me.lblOperator.Name = "lblOperator"
        Me.lblOperator.Size = New System.Drawing.Size(52, 16)
        Me.lblOperator.TabIndex = 21
        Me.lblOperator.Text = "&Operator:"
        Me.lblOperator.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmbOperator
        '
        Me.cmbOperator.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbOperator.Location = New System.Drawing.Point(148, 80)
        Me.cmbOperator.MaxDropDownItems = 22
        Me.cmbOperator.Name = "cmbOperator"
        Me.cmbOperator.Size = New System.Drawing.Size(152, 21)
        Me.cmbOperator.TabIndex = 2
        '
        'lbxConsumers
        '
        Me.lbxConsumers.Location = New System.Drawing.Point(144, 160)
        Me.lbxConsumers.Name = "lbxConsumers"
        Me.lbxConsumers.SelectionMode = System.Windows.Forms.SelectionMode.MultiSimple
        Me.lbxConsumers.Size = New System.Drawing.Size(322, 69)
        Me.lbxConsumers.TabIndex = 23
        Me.lbxConsumers.Visible = False
        '
        'lblConsumers
        '
        Me.lblConsumers.AutoSize = True
        Me.lblConsumers.Location = New System.Drawing.Point(6, 163)
        Me.lblConsumers.Name = "lblConsumers"
        Me.lblConsumers.Size = New System.Drawing.Size(110, 16)
        Me.lblConsumers.TabIndex = 22
        Me.lblConsumers.Text = "&Table control to filter:"
        Me.lblConsumers.Visible = False
        '
        'gbxEventNotification
        '
        Me.gbxEventNotification.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbxEventNotification.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbxEventNotification.LineText = "Event Notification"
        Me.gbxEventNotification.Location = New System.Drawing.Point(-2, 138)
        Me.gbxEventNotification.Name = "gbxEventNotification"
        Me.gbxEventNotification.Size = New System.Drawing.Size(491, 14)
        Me.gbxEventNotification.TabIndex = 24
        Me.gbxEventNotification.TabStop = False
        '
        'FieldFilterBinder
        '
        Me.AutoScroll = False
        Me.Controls.Add(Me.gbxEventNotification)
        Me.Controls.Add(Me.lbxConsumers)
        Me.Controls.Add(Me.lblConsumers)
        Me.Controls.Add(Me.cbxIgnoreTimesInDates)
        Me.Controls.Add(Me.lblOperator)
        Me.Controls.Add(Me.cmbOperator)
        Me.Controls.Add(Me.cmbField)
        Me.Controls.Add(Me.cmbTableViewQuery)
        Me.Controls.Add(Me.lblFieldLabel)
        Me.Controls.Add(Me.lblTableViewQueryLabel)
        Me.Controls.Add(Me.gbxFilterData)
        Me.Name = "FieldFilterBinder"
        Me.Size = New System.Drawing.Size(475, 232)
        Me.ResumeLayout(False)

    End Sub
#End Region
End Class
End Namespace
