Namespace DesignerUI
	Partial Class FilterStep
		Inherits PageBuilderBaseWizardStep

		'Form overrides dispose to clean up the component list.
		Protected Overrides Sub Dispose(ByVal disposing As Boolean)
			If disposing Then
				If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
			MyBase.Dispose(disposing)
		End Sub

		'Required by the Windows Form Designer
        Private components As System.ComponentModel.IContainer

		Friend WithEvents Panel1 As System.Windows.Forms.Panel
		Friend WithEvents Label3 As System.Windows.Forms.Label
		Friend WithEvents Label2 As System.Windows.Forms.Label
		Friend WithEvents Label6 As System.Windows.Forms.Label
		Friend WithEvents InfoTip2 As InfoTip
		Friend WithEvents cbxSortableAll As System.Windows.Forms.CheckBox
        Friend WithEvents lblAboveTable As System.Windows.Forms.Label
        Friend WithEvents lblAboveColumn As System.Windows.Forms.Label
        Friend WithEvents cbxFilterableAllTable As System.Windows.Forms.CheckBox
        Friend WithEvents cbxFilterableAllColumn As System.Windows.Forms.CheckBox
        Friend WithEvents ttpAboveColumn As InfoTip
        Friend WithEvents ttpAboveTable As InfoTip
        Friend WithEvents pnlOuterScroll As System.Windows.Forms.Panel
        Friend WithEvents pnlFieldRows As System.Windows.Forms.Panel

        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.  
        'Do not modify it using the code editor.
        <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FilterStep))
            Me.Panel1 = New System.Windows.Forms.Panel()
            Me.lblAboveColumn = New System.Windows.Forms.Label()
            Me.lblAboveTable = New System.Windows.Forms.Label()
            Me.ttpAboveColumn = New GalvaVik.DesignerUI.InfoTip()
            Me.cbxFilterableAllColumn = New System.Windows.Forms.CheckBox()
            Me.InfoTip2 = New GalvaVik.DesignerUI.InfoTip()
            Me.ttpAboveTable = New GalvaVik.DesignerUI.InfoTip()
            Me.cbxSortableAll = New System.Windows.Forms.CheckBox()
            Me.cbxFilterableAllTable = New System.Windows.Forms.CheckBox()
            Me.Label3 = New System.Windows.Forms.Label()
            Me.Label2 = New System.Windows.Forms.Label()
            Me.Label6 = New System.Windows.Forms.Label()
            Me.pnlOuterScroll = New System.Windows.Forms.Panel()
            Me.pnlFieldRows = New System.Windows.Forms.Panel()
            Me.pnlStepDescription.SuspendLayout()
            Me.Panel1.SuspendLayout()
            Me.pnlOuterScroll.SuspendLayout()
            Me.SuspendLayout()
            '
            'pnlStepDescription
            '
            Me.Controls.Remove(Me.pbxBulb)
            Me.pnlStepDescription.Location = New System.Drawing.Point(0, 0)
            Me.pnlStepDescription.Size = New System.Drawing.Size(520, 29)
            '
            'lblStepDescription
            '
            Me.lblStepDescription.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.lblStepDescription.Size = New System.Drawing.Size(406, 25)
            Me.lblStepDescription.Text = "Select one or more fields to add a filter control or enable column sorting."
            '
            'Panel1
            '
            Me.Panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
            Me.Panel1.Controls.Add(Me.lblAboveColumn)
            Me.Panel1.Controls.Add(Me.lblAboveTable)
            Me.Panel1.Controls.Add(Me.ttpAboveColumn)
            Me.Panel1.Controls.Add(Me.cbxFilterableAllColumn)
            Me.Panel1.Controls.Add(Me.InfoTip2)
            Me.Panel1.Controls.Add(Me.ttpAboveTable)
            Me.Panel1.Controls.Add(Me.cbxSortableAll)
            Me.Panel1.Controls.Add(Me.cbxFilterableAllTable)
            Me.Panel1.Controls.Add(Me.Label3)
            Me.Panel1.Controls.Add(Me.Label2)
            Me.Panel1.Controls.Add(Me.Label6)
            Me.Panel1.Location = New System.Drawing.Point(28, 35)
            Me.Panel1.Name = "Panel1"
            Me.Panel1.Size = New System.Drawing.Size(523, 70)
            Me.Panel1.TabIndex = 13
            '
            'lblAboveColumn
            '
            Me.lblAboveColumn.AutoSize = True
            Me.lblAboveColumn.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.lblAboveColumn.Location = New System.Drawing.Point(91, 23)
            Me.lblAboveColumn.Name = "lblAboveColumn"
            Me.lblAboveColumn.Size = New System.Drawing.Size(76, 13)
            Me.lblAboveColumn.TabIndex = 16
            Me.lblAboveColumn.Text = "Above Column"
            '
            'lblAboveTable
            '
            Me.lblAboveTable.AutoSize = True
            Me.lblAboveTable.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.lblAboveTable.Location = New System.Drawing.Point(5, 23)
            Me.lblAboveTable.Name = "lblAboveTable"
            Me.lblAboveTable.Size = New System.Drawing.Size(68, 13)
            Me.lblAboveTable.TabIndex = 15
            Me.lblAboveTable.Text = "Above Table"
            '
            'ttpAboveColumn
            '
            Me.ttpAboveColumn.InfoText = "Selected fields will have a filter control generated for them in their column head" & _
                "er cell."
            Me.ttpAboveColumn.Location = New System.Drawing.Point(138, 41)
            Me.ttpAboveColumn.Name = "ttpAboveColumn"
            Me.ttpAboveColumn.Size = New System.Drawing.Size(17, 16)
            Me.ttpAboveColumn.TabIndex = 14
            '
            'cbxFilterableAllColumn
            '
            Me.cbxFilterableAllColumn.Location = New System.Drawing.Point(118, 38)
            Me.cbxFilterableAllColumn.Name = "cbxFilterableAllColumn"
            Me.cbxFilterableAllColumn.Size = New System.Drawing.Size(24, 24)
            Me.cbxFilterableAllColumn.TabIndex = 13
            '
            'InfoTip2
            '
            Me.InfoTip2.InfoText = "Selected fields will have sortable column headings."
            Me.InfoTip2.Location = New System.Drawing.Point(234, 41)
            Me.InfoTip2.Name = "InfoTip2"
            Me.InfoTip2.Size = New System.Drawing.Size(16, 16)
            Me.InfoTip2.TabIndex = 11
            '
            'ttpAboveTable
            '
            Me.ttpAboveTable.InfoText = "Selected fields will have a filter control generated for them in the area above t" & _
                "he table."
            Me.ttpAboveTable.Location = New System.Drawing.Point(53, 41)
            Me.ttpAboveTable.Name = "ttpAboveTable"
            Me.ttpAboveTable.Size = New System.Drawing.Size(17, 16)
            Me.ttpAboveTable.TabIndex = 10
            '
            'cbxSortableAll
            '
            Me.cbxSortableAll.Location = New System.Drawing.Point(203, 38)
            Me.cbxSortableAll.Name = "cbxSortableAll"
            Me.cbxSortableAll.Size = New System.Drawing.Size(24, 24)
            Me.cbxSortableAll.TabIndex = 9
            '
            'cbxFilterableAllTable
            '
            Me.cbxFilterableAllTable.Location = New System.Drawing.Point(33, 38)
            Me.cbxFilterableAllTable.Name = "cbxFilterableAllTable"
            Me.cbxFilterableAllTable.Size = New System.Drawing.Size(24, 24)
            Me.cbxFilterableAllTable.TabIndex = 8
            '
            'Label3
            '
            Me.Label3.AutoSize = True
            Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.Label3.Location = New System.Drawing.Point(177, 23)
            Me.Label3.Name = "Label3"
            Me.Label3.Size = New System.Drawing.Size(84, 13)
            Me.Label3.TabIndex = 7
            Me.Label3.Text = "Sortable Column"
            '
            'Label2
            '
            Me.Label2.AutoSize = True
            Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.Label2.Location = New System.Drawing.Point(53, 8)
            Me.Label2.Name = "Label2"
            Me.Label2.Size = New System.Drawing.Size(59, 13)
            Me.Label2.TabIndex = 6
            Me.Label2.Text = "Show Filter"
            '
            'Label6
            '
            Me.Label6.AutoSize = True
            Me.Label6.Location = New System.Drawing.Point(271, 41)
            Me.Label6.Name = "Label6"
            Me.Label6.Size = New System.Drawing.Size(109, 13)
            Me.Label6.TabIndex = 0
            Me.Label6.Text = "Database Field Name"
            Me.Label6.TextAlign = System.Drawing.ContentAlignment.BottomLeft
            '
            'pnlOuterScroll
            '
            Me.pnlOuterScroll.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                        Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.pnlOuterScroll.AutoScroll = True
            Me.pnlOuterScroll.Controls.Add(Me.pnlFieldRows)
            Me.pnlOuterScroll.Location = New System.Drawing.Point(28, 105)
            Me.pnlOuterScroll.Name = "pnlOuterScroll"
            Me.pnlOuterScroll.Size = New System.Drawing.Size(523, 358)
            Me.pnlOuterScroll.TabIndex = 25
            '
            'pnlFieldRows
            '
            Me.pnlFieldRows.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                        Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.pnlFieldRows.AutoScroll = True
            Me.pnlFieldRows.Location = New System.Drawing.Point(0, 0)
            Me.pnlFieldRows.Name = "pnlFieldRows"
            Me.pnlFieldRows.Size = New System.Drawing.Size(523, 358)
            Me.pnlFieldRows.TabIndex = 26
            '
            'FilterStep
            '
            Me.AutoScroll = True
            Me.Controls.Add(Me.pnlOuterScroll)
            Me.Controls.Add(Me.Panel1)
            Me.Name = "FilterStep"
            Me.NextStep = "TotalsStep"
            Me.PreviousStep = "SearchStep"
            Me.Size = New System.Drawing.Size(622, 448)
            Me.StepDescription = "Select one or more fields to add a filter control or enable column sorting."
            Me.StepTitle = "Filters"
            Me.Controls.SetChildIndex(Me.Panel1, 0)
            Me.Controls.SetChildIndex(Me.pnlOuterScroll, 0)
            Me.Controls.SetChildIndex(Me.pnlStepDescription, 0)
            Me.pnlStepDescription.ResumeLayout(False)
            Me.Panel1.ResumeLayout(False)
            Me.Panel1.PerformLayout()
            Me.pnlOuterScroll.ResumeLayout(False)
            Me.ResumeLayout(False)

        End Sub

    End Class
End Namespace
