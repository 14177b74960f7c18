Namespace DesignerUI
Partial Class SelectIndexFieldsStep
    Inherits TSWizards.BaseStep

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.pnlTableField = New System.Windows.Forms.Panel
        Me.lblField = New System.Windows.Forms.Label
        Me.lblTable = New System.Windows.Forms.Label
        Me.cbxField = New System.Windows.Forms.ComboBox
        Me.cbxTable = New System.Windows.Forms.ComboBox
        Me.pnlChart = New System.Windows.Forms.Panel
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.lblField2 = New System.Windows.Forms.Label
        Me.lblTable2 = New System.Windows.Forms.Label
        Me.cbxField2 = New System.Windows.Forms.ComboBox
        Me.cbxTable2 = New System.Windows.Forms.ComboBox
        Me.lblSelect2nd = New System.Windows.Forms.Label
        Me.rbtnCount = New System.Windows.Forms.RadioButton
        Me.rbtnSum = New System.Windows.Forms.RadioButton
        Me.rbtnAvg = New System.Windows.Forms.RadioButton
        Me.lblValueSelect = New System.Windows.Forms.Label
        Me.pnlLabelSettings = New System.Windows.Forms.Panel
        Me.Label1 = New System.Windows.Forms.Label
        Me.rbtnUseInterval = New System.Windows.Forms.RadioButton
        Me.rbtnUseActualValue = New System.Windows.Forms.RadioButton
        Me.pnlTimeIntervalSettings = New System.Windows.Forms.Panel
        Me.dtpStartDate = New System.Windows.Forms.DateTimePicker
        Me.tbPeriodsShown = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.cbxInterval = New System.Windows.Forms.ComboBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.pnlStepDescription.SuspendLayout()
        Me.pnlTableField.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.pnlLabelSettings.SuspendLayout()
        Me.pnlTimeIntervalSettings.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlStepDescription
        '
        Me.pnlStepDescription.Location = New System.Drawing.Point(0, 24)
        Me.pnlStepDescription.Margin = New System.Windows.Forms.Padding(4)
        Me.pnlStepDescription.Size = New System.Drawing.Size(299, 20)
        '
        'lblStepDescription
        '
        Me.lblStepDescription.Location = New System.Drawing.Point(2, 0)
        Me.lblStepDescription.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblStepDescription.Size = New System.Drawing.Size(252, 20)
        Me.lblStepDescription.Text = "Chart:"
        '
        'pnlTableField
        '
        Me.pnlTableField.Controls.Add(Me.lblField)
        Me.pnlTableField.Controls.Add(Me.lblTable)
        Me.pnlTableField.Controls.Add(Me.cbxField)
        Me.pnlTableField.Controls.Add(Me.cbxTable)
        Me.pnlTableField.Location = New System.Drawing.Point(1, 200)
        Me.pnlTableField.Margin = New System.Windows.Forms.Padding(2)
        Me.pnlTableField.Name = "pnlTableField"
        Me.pnlTableField.Size = New System.Drawing.Size(284, 58)
        Me.pnlTableField.TabIndex = 1
        '
        'lblField
        '
        Me.lblField.AutoSize = True
        Me.lblField.Location = New System.Drawing.Point(0, 29)
        Me.lblField.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblField.Name = "lblField"
        Me.lblField.Size = New System.Drawing.Size(32, 13)
        Me.lblField.TabIndex = 4
        Me.lblField.Text = "Fiel&d:"
        '
        'lblTable
        '
        Me.lblTable.AutoSize = True
        Me.lblTable.Location = New System.Drawing.Point(0, 5)
        Me.lblTable.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblTable.Name = "lblTable"
        Me.lblTable.Size = New System.Drawing.Size(37, 13)
        Me.lblTable.TabIndex = 3
        Me.lblTable.Text = "Tab&le:"
        '
        'cbxField
        '
        Me.cbxField.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxField.FormattingEnabled = True
        Me.cbxField.Location = New System.Drawing.Point(80, 27)
        Me.cbxField.Margin = New System.Windows.Forms.Padding(2)
        Me.cbxField.Name = "cbxField"
        Me.cbxField.Size = New System.Drawing.Size(184, 21)
        Me.cbxField.TabIndex = 11
        '
        'cbxTable
        '
        Me.cbxTable.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxTable.FormattingEnabled = True
        Me.cbxTable.Location = New System.Drawing.Point(80, 2)
        Me.cbxTable.Margin = New System.Windows.Forms.Padding(2)
        Me.cbxTable.Name = "cbxTable"
        Me.cbxTable.Size = New System.Drawing.Size(184, 21)
        Me.cbxTable.TabIndex = 10
        '
        'pnlChart
        '
        Me.pnlChart.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlChart.Location = New System.Drawing.Point(314, 24)
        Me.pnlChart.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlChart.Name = "pnlChart"
        Me.pnlChart.Size = New System.Drawing.Size(350, 350)
        Me.pnlChart.TabIndex = 46
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.lblField2)
        Me.Panel1.Controls.Add(Me.lblTable2)
        Me.Panel1.Controls.Add(Me.cbxField2)
        Me.Panel1.Controls.Add(Me.cbxTable2)
        Me.Panel1.Location = New System.Drawing.Point(1, 126)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(2)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(284, 57)
        Me.Panel1.TabIndex = 5
        '
        'lblField2
        '
        Me.lblField2.AutoSize = True
        Me.lblField2.Location = New System.Drawing.Point(0, 29)
        Me.lblField2.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblField2.Name = "lblField2"
        Me.lblField2.Size = New System.Drawing.Size(32, 13)
        Me.lblField2.TabIndex = 4
        Me.lblField2.Text = "F&ield:"
        '
        'lblTable2
        '
        Me.lblTable2.AutoSize = True
        Me.lblTable2.Location = New System.Drawing.Point(0, 5)
        Me.lblTable2.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblTable2.Name = "lblTable2"
        Me.lblTable2.Size = New System.Drawing.Size(37, 13)
        Me.lblTable2.TabIndex = 3
        Me.lblTable2.Text = "&Table:"
        '
        'cbxField2
        '
        Me.cbxField2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxField2.FormattingEnabled = True
        Me.cbxField2.Location = New System.Drawing.Point(80, 27)
        Me.cbxField2.Margin = New System.Windows.Forms.Padding(2)
        Me.cbxField2.Name = "cbxField2"
        Me.cbxField2.Size = New System.Drawing.Size(184, 21)
        Me.cbxField2.TabIndex = 51
        '
        'cbxTable2
        '
        Me.cbxTable2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxTable2.FormattingEnabled = True
        Me.cbxTable2.Location = New System.Drawing.Point(80, 2)
        Me.cbxTable2.Margin = New System.Windows.Forms.Padding(2)
        Me.cbxTable2.Name = "cbxTable2"
        Me.cbxTable2.Size = New System.Drawing.Size(184, 21)
        Me.cbxTable2.TabIndex = 50
        '
        'lblSelect2nd
        '
        Me.lblSelect2nd.AutoSize = True
        Me.lblSelect2nd.Location = New System.Drawing.Point(2, 185)
        Me.lblSelect2nd.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblSelect2nd.Name = "lblSelect2nd"
        Me.lblSelect2nd.Size = New System.Drawing.Size(37, 13)
        Me.lblSelect2nd.TabIndex = 100
        Me.lblSelect2nd.Text = "Select"
        '
        'rbtnCount
        '
        Me.rbtnCount.AutoSize = True
        Me.rbtnCount.Location = New System.Drawing.Point(5, 42)
        Me.rbtnCount.Margin = New System.Windows.Forms.Padding(2)
        Me.rbtnCount.Name = "rbtnCount"
        Me.rbtnCount.Size = New System.Drawing.Size(53, 17)
        Me.rbtnCount.TabIndex = 2
        Me.rbtnCount.TabStop = True
        Me.rbtnCount.Text = "&Count"
        Me.rbtnCount.UseVisualStyleBackColor = True
        '
        'rbtnSum
        '
        Me.rbtnSum.AutoSize = True
        Me.rbtnSum.Location = New System.Drawing.Point(5, 63)
        Me.rbtnSum.Margin = New System.Windows.Forms.Padding(2)
        Me.rbtnSum.Name = "rbtnSum"
        Me.rbtnSum.Size = New System.Drawing.Size(46, 17)
        Me.rbtnSum.TabIndex = 3
        Me.rbtnSum.TabStop = True
        Me.rbtnSum.Text = "&Sum"
        Me.rbtnSum.UseVisualStyleBackColor = True
        '
        'rbtnAvg
        '
        Me.rbtnAvg.AutoSize = True
        Me.rbtnAvg.Location = New System.Drawing.Point(5, 84)
        Me.rbtnAvg.Margin = New System.Windows.Forms.Padding(2)
        Me.rbtnAvg.Name = "rbtnAvg"
        Me.rbtnAvg.Size = New System.Drawing.Size(65, 17)
        Me.rbtnAvg.TabIndex = 4
        Me.rbtnAvg.TabStop = True
        Me.rbtnAvg.Text = "&Average"
        Me.rbtnAvg.UseVisualStyleBackColor = True
        '
        'lblValueSelect
        '
        Me.lblValueSelect.AutoSize = True
        Me.lblValueSelect.Location = New System.Drawing.Point(2, 111)
        Me.lblValueSelect.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblValueSelect.Name = "lblValueSelect"
        Me.lblValueSelect.Size = New System.Drawing.Size(66, 13)
        Me.lblValueSelect.TabIndex = 101
        Me.lblValueSelect.Text = "Select value"
        '
        'pnlLabelSettings
        '
        Me.pnlLabelSettings.Controls.Add(Me.Label1)
        Me.pnlLabelSettings.Controls.Add(Me.rbtnUseInterval)
        Me.pnlLabelSettings.Controls.Add(Me.rbtnUseActualValue)
        Me.pnlLabelSettings.Controls.Add(Me.pnlTimeIntervalSettings)
        Me.pnlLabelSettings.Enabled = False
        Me.pnlLabelSettings.Location = New System.Drawing.Point(2, 260)
        Me.pnlLabelSettings.Name = "pnlLabelSettings"
        Me.pnlLabelSettings.Size = New System.Drawing.Size(286, 133)
        Me.pnlLabelSettings.TabIndex = 102
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(104, 13)
        Me.Label1.TabIndex = 15
        Me.Label1.Text = "Select label settings:"
        '
        'rbtnUseInterval
        '
        Me.rbtnUseInterval.AutoSize = True
        Me.rbtnUseInterval.Location = New System.Drawing.Point(2, 40)
        Me.rbtnUseInterval.Name = "rbtnUseInterval"
        Me.rbtnUseInterval.Size = New System.Drawing.Size(103, 17)
        Me.rbtnUseInterval.TabIndex = 1
        Me.rbtnUseInterval.TabStop = True
        Me.rbtnUseInterval.Text = "U&se time interval"
        Me.rbtnUseInterval.UseVisualStyleBackColor = True
        '
        'rbtnUseActualValue
        '
        Me.rbtnUseActualValue.AutoSize = True
        Me.rbtnUseActualValue.Checked = True
        Me.rbtnUseActualValue.Location = New System.Drawing.Point(2, 17)
        Me.rbtnUseActualValue.Name = "rbtnUseActualValue"
        Me.rbtnUseActualValue.Size = New System.Drawing.Size(105, 17)
        Me.rbtnUseActualValue.TabIndex = 1
        Me.rbtnUseActualValue.TabStop = True
        Me.rbtnUseActualValue.Text = "&Use actual value"
        Me.rbtnUseActualValue.UseVisualStyleBackColor = True
        '
        'pnlTimeIntervalSettings
        '
        Me.pnlTimeIntervalSettings.Controls.Add(Me.dtpStartDate)
        Me.pnlTimeIntervalSettings.Controls.Add(Me.tbPeriodsShown)
        Me.pnlTimeIntervalSettings.Controls.Add(Me.Label4)
        Me.pnlTimeIntervalSettings.Controls.Add(Me.Label3)
        Me.pnlTimeIntervalSettings.Controls.Add(Me.Label2)
        Me.pnlTimeIntervalSettings.Controls.Add(Me.cbxInterval)
        Me.pnlTimeIntervalSettings.Enabled = False
        Me.pnlTimeIntervalSettings.Location = New System.Drawing.Point(-2, 53)
        Me.pnlTimeIntervalSettings.Name = "pnlTimeIntervalSettings"
        Me.pnlTimeIntervalSettings.Size = New System.Drawing.Size(286, 109)
        Me.pnlTimeIntervalSettings.TabIndex = 14
        '
        'dtpStartDate
        '
        Me.dtpStartDate.Checked = False
        Me.dtpStartDate.CustomFormat = "M/dd/yyyy"
        Me.dtpStartDate.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpStartDate.Location = New System.Drawing.Point(82, 49)
        Me.dtpStartDate.Name = "dtpStartDate"
        Me.dtpStartDate.ShowCheckBox = True
        Me.dtpStartDate.Size = New System.Drawing.Size(183, 20)
        Me.dtpStartDate.TabIndex = 19
        Me.dtpStartDate.Value = New Date(2011, 6, 28, 0, 0, 0, 0)
        '
        'tbPeriodsShown
        '
        Me.tbPeriodsShown.Location = New System.Drawing.Point(83, 29)
        Me.tbPeriodsShown.Name = "tbPeriodsShown"
        Me.tbPeriodsShown.Size = New System.Drawing.Size(184, 20)
        Me.tbPeriodsShown.TabIndex = 18
        Me.tbPeriodsShown.Text = "5"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(2, 55)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(56, 13)
        Me.Label4.TabIndex = 16
        Me.Label4.Text = "Sta&rt date:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(2, 32)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(79, 13)
        Me.Label3.TabIndex = 15
        Me.Label3.Text = "&Periods shown:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(2, 9)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(45, 13)
        Me.Label2.TabIndex = 14
        Me.Label2.Text = "&Interval:"
        '
        'cbxInterval
        '
        Me.cbxInterval.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxInterval.FormattingEnabled = True
        Me.cbxInterval.Items.AddRange(New Object() {"Year", "Quarter", "Month", "Week", "Day"})
        Me.cbxInterval.Location = New System.Drawing.Point(83, 6)
        Me.cbxInterval.Margin = New System.Windows.Forms.Padding(2)
        Me.cbxInterval.Name = "cbxInterval"
        Me.cbxInterval.Size = New System.Drawing.Size(184, 21)
        Me.cbxInterval.TabIndex = 17
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(-2, 396)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(301, 13)
        Me.Label5.TabIndex = 14
        Me.Label5.Text = "Uncheck the start date to be blank to display most recent data"
        '
        'SelectIndexFieldsStep
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.lblValueSelect)
        Me.Controls.Add(Me.pnlChart)
        Me.Controls.Add(Me.pnlLabelSettings)
        Me.Controls.Add(Me.pnlTableField)
        Me.Controls.Add(Me.rbtnAvg)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.lblSelect2nd)
        Me.Controls.Add(Me.rbtnCount)
        Me.Controls.Add(Me.rbtnSum)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "SelectIndexFieldsStep"
        Me.Size = New System.Drawing.Size(729, 415)
        Me.StepDescription = "Chart:"
        Me.Controls.SetChildIndex(Me.rbtnSum, 0)
        Me.Controls.SetChildIndex(Me.rbtnCount, 0)
        Me.Controls.SetChildIndex(Me.lblSelect2nd, 0)
        Me.Controls.SetChildIndex(Me.Panel1, 0)
        Me.Controls.SetChildIndex(Me.rbtnAvg, 0)
        Me.Controls.SetChildIndex(Me.pnlTableField, 0)
        Me.Controls.SetChildIndex(Me.pnlLabelSettings, 0)
        Me.Controls.SetChildIndex(Me.pnlChart, 0)
        Me.Controls.SetChildIndex(Me.lblValueSelect, 0)
        Me.Controls.SetChildIndex(Me.pnlStepDescription, 0)
        Me.Controls.SetChildIndex(Me.Label5, 0)
        Me.pnlStepDescription.ResumeLayout(False)
        Me.pnlTableField.ResumeLayout(False)
        Me.pnlTableField.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.pnlLabelSettings.ResumeLayout(False)
        Me.pnlLabelSettings.PerformLayout()
        Me.pnlTimeIntervalSettings.ResumeLayout(False)
        Me.pnlTimeIntervalSettings.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents pnlTableField As System.Windows.Forms.Panel
    Friend WithEvents cbxTable As System.Windows.Forms.ComboBox
    Friend WithEvents cbxField As System.Windows.Forms.ComboBox
    Friend WithEvents lblField As System.Windows.Forms.Label
    Friend WithEvents lblTable As System.Windows.Forms.Label
    Friend WithEvents pnlChart As System.Windows.Forms.Panel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents lblField2 As System.Windows.Forms.Label
    Friend WithEvents lblTable2 As System.Windows.Forms.Label
    Friend WithEvents cbxField2 As System.Windows.Forms.ComboBox
    Friend WithEvents cbxTable2 As System.Windows.Forms.ComboBox
    Friend WithEvents lblSelect2nd As System.Windows.Forms.Label
    Friend WithEvents rbtnCount As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnSum As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnAvg As System.Windows.Forms.RadioButton
    Friend WithEvents lblValueSelect As System.Windows.Forms.Label
    Friend WithEvents pnlLabelSettings As System.Windows.Forms.Panel
    Friend WithEvents rbtnUseActualValue As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnUseInterval As System.Windows.Forms.RadioButton
    Friend WithEvents pnlTimeIntervalSettings As System.Windows.Forms.Panel
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents tbPeriodsShown As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cbxInterval As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents dtpStartDate As System.Windows.Forms.DateTimePicker

End Class
End Namespace
