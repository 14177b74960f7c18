Namespace DesignerUI
Partial Class SelectChartTypeStep
    Inherits TSWizards.BaseStep

    'Form overrides dispose to clean up the component list.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SelectChartTypeStep))
        Me.lblPieChart = New System.Windows.Forms.Label
        Me.lblLineChart = New System.Windows.Forms.Label
        Me.lblBarChart = New System.Windows.Forms.Label
        Me.lblColumnChart = New System.Windows.Forms.Label
        Me.BarChart = New System.Windows.Forms.CheckBox
        Me.ColumnChart = New System.Windows.Forms.CheckBox
        Me.LineChart = New System.Windows.Forms.CheckBox
        Me.PieChart = New System.Windows.Forms.CheckBox
        Me.pnlStepDescription.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlStepDescription
        '
        Me.pnlStepDescription.Margin = New System.Windows.Forms.Padding(4)
        Me.pnlStepDescription.Size = New System.Drawing.Size(619, 20)
        '
        'lblStepDescription
        '
        Me.lblStepDescription.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblStepDescription.Size = New System.Drawing.Size(565, 20)
        Me.lblStepDescription.Text = ""
        '
        'lblPieChart
        '
        Me.lblPieChart.AutoSize = True
        Me.lblPieChart.Location = New System.Drawing.Point(626, 327)
        Me.lblPieChart.Name = "lblPieChart"
        Me.lblPieChart.Size = New System.Drawing.Size(50, 13)
        Me.lblPieChart.TabIndex = 16
        Me.lblPieChart.Text = "Pie Chart"
        '
        'lblLineChart
        '
        Me.lblLineChart.AutoSize = True
        Me.lblLineChart.Location = New System.Drawing.Point(213, 327)
        Me.lblLineChart.Name = "lblLineChart"
        Me.lblLineChart.Size = New System.Drawing.Size(55, 13)
        Me.lblLineChart.TabIndex = 15
        Me.lblLineChart.Text = "Line Chart"
        '
        'lblBarChart
        '
        Me.lblBarChart.AutoSize = True
        Me.lblBarChart.Location = New System.Drawing.Point(626, 154)
        Me.lblBarChart.Name = "lblBarChart"
        Me.lblBarChart.Size = New System.Drawing.Size(51, 13)
        Me.lblBarChart.TabIndex = 14
        Me.lblBarChart.Text = "Bar Chart"
        '
        'lblColumnChart
        '
        Me.lblColumnChart.AutoSize = True
        Me.lblColumnChart.Location = New System.Drawing.Point(213, 154)
        Me.lblColumnChart.Name = "lblColumnChart"
        Me.lblColumnChart.Size = New System.Drawing.Size(70, 13)
        Me.lblColumnChart.TabIndex = 13
        Me.lblColumnChart.Text = "Column Chart"
        '
        'BarChart
        '
        Me.BarChart.Appearance = System.Windows.Forms.Appearance.Button
        Me.BarChart.Image = CType(resources.GetObject("BarChart.Image"), System.Drawing.Image)
        Me.BarChart.Location = New System.Drawing.Point(512, 0)
        Me.BarChart.Name = "BarChart"
        Me.BarChart.Size = New System.Drawing.Size(300, 184)
        Me.BarChart.TabIndex = 2
        Me.BarChart.Tag = "Bar"
        Me.BarChart.TabStop = True
        Me.BarChart.UseVisualStyleBackColor = True
        '
        'ColumnChart
        '
        Me.ColumnChart.Appearance = System.Windows.Forms.Appearance.Button
        Me.ColumnChart.Image = CType(resources.GetObject("ColumnChart.Image"), System.Drawing.Image)
        Me.ColumnChart.Location = New System.Drawing.Point(119, 0)
        Me.ColumnChart.Name = "ColumnChart"
        Me.ColumnChart.Size = New System.Drawing.Size(300, 184)
        Me.ColumnChart.TabIndex = 1
        Me.ColumnChart.TabStop = True
        Me.ColumnChart.Tag = "Column"
        Me.ColumnChart.UseVisualStyleBackColor = True
        '
        'LineChart
        '
        Me.LineChart.Appearance = System.Windows.Forms.Appearance.Button
        Me.LineChart.Image = CType(resources.GetObject("LineChart.Image"), System.Drawing.Image)
        Me.LineChart.Location = New System.Drawing.Point(119, 190)
        Me.LineChart.Name = "LineChart"
        Me.LineChart.Size = New System.Drawing.Size(300, 184)
        Me.LineChart.TabIndex = 3
        Me.LineChart.TabStop = True
        Me.LineChart.Tag = "Line"
        Me.LineChart.UseVisualStyleBackColor = True
        '
        'PieChart
        '
        Me.PieChart.Appearance = System.Windows.Forms.Appearance.Button
        Me.PieChart.Image = CType(resources.GetObject("PieChart.Image"), System.Drawing.Image)
        Me.PieChart.Location = New System.Drawing.Point(512, 190)
        Me.PieChart.Name = "PieChart"
        Me.PieChart.Size = New System.Drawing.Size(300, 184)
        Me.PieChart.TabIndex = 4
        Me.PieChart.TabStop = True
        Me.PieChart.Tag = "Pie"
        Me.PieChart.UseVisualStyleBackColor = True
        '
        'SelectChartTypeStep
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.PieChart)
        Me.Controls.Add(Me.LineChart)
        Me.Controls.Add(Me.ColumnChart)
        Me.Controls.Add(Me.BarChart)
        Me.Controls.Add(Me.lblPieChart)
        Me.Controls.Add(Me.lblLineChart)
        Me.Controls.Add(Me.lblBarChart)
        Me.Controls.Add(Me.lblColumnChart)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "SelectChartTypeStep"
        Me.Size = New System.Drawing.Size(972, 488)
        Me.StepDescription = ""
        Me.Controls.SetChildIndex(Me.pnlStepDescription, 0)
        Me.Controls.SetChildIndex(Me.lblColumnChart, 0)
        Me.Controls.SetChildIndex(Me.lblBarChart, 0)
        Me.Controls.SetChildIndex(Me.lblLineChart, 0)
        Me.Controls.SetChildIndex(Me.lblPieChart, 0)
        Me.Controls.SetChildIndex(Me.BarChart, 0)
        Me.Controls.SetChildIndex(Me.ColumnChart, 0)
        Me.Controls.SetChildIndex(Me.LineChart, 0)
        Me.Controls.SetChildIndex(Me.PieChart, 0)
        Me.pnlStepDescription.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblPieChart As System.Windows.Forms.Label
    Friend WithEvents lblLineChart As System.Windows.Forms.Label
    Friend WithEvents lblBarChart As System.Windows.Forms.Label
    Friend WithEvents lblColumnChart As System.Windows.Forms.Label
    Friend WithEvents BarChart As System.Windows.Forms.CheckBox
    Friend WithEvents ColumnChart As System.Windows.Forms.CheckBox
    Friend WithEvents LineChart As System.Windows.Forms.CheckBox
    Friend WithEvents PieChart As System.Windows.Forms.CheckBox
End Class
End Namespace
