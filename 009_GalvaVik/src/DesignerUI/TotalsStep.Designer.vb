Namespace DesignerUI
Partial Class TotalsStep
    Inherits PageBuilderBaseWizardStep

    'Form overrides dispose to clean up the component list.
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

    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cbxPageTotalAll As System.Windows.Forms.CheckBox
    Friend WithEvents cbxGrandTotalAll As System.Windows.Forms.CheckBox
    Friend WithEvents pbxTotalsExample As System.Windows.Forms.PictureBox
    Friend WithEvents ttpTotalDescriptions As GalvaVik.DesignerUI.InfoTip
    Friend WithEvents pnlFieldRows As System.Windows.Forms.Panel
    Friend WithEvents lblShow As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Win Form Designer
    'It can be modified using the Win Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(TotalsStep))
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.lblShow = New System.Windows.Forms.Label
        Me.pbxTotalsExample = New System.Windows.Forms.PictureBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.cbxPageTotalAll = New System.Windows.Forms.CheckBox
        Me.cbxGrandTotalAll = New System.Windows.Forms.CheckBox
        Me.ttpTotalDescriptions = New GalvaVik.DesignerUI.InfoTip
        Me.pnlFieldRows = New System.Windows.Forms.Panel
        Me.pnlStepDescription.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.pbxTotalsExample, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pbxBulb
        '
        Me.Controls.Remove(Me.pbxBulb)
        '
        'pnlStepDescription
        '
        Me.pnlStepDescription.Location = New System.Drawing.Point(0, 0)
        Me.pnlStepDescription.Size = New System.Drawing.Size(328, 16)
        '
        'lblStepDescription
        '
        Me.lblStepDescription.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStepDescription.Size = New System.Drawing.Size(336, 25)
        Me.lblStepDescription.Text = "Select page totals and grand totals for the table panel"
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.lblShow)
        Me.Panel1.Controls.Add(Me.pbxTotalsExample)
        Me.Panel1.Controls.Add(Me.Label4)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.cbxPageTotalAll)
        Me.Panel1.Controls.Add(Me.cbxGrandTotalAll)
        Me.Panel1.Location = New System.Drawing.Point(16, 35)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(498, 90)
        Me.Panel1.TabIndex = 8
        '
        'lblShow
        '
        Me.lblShow.AutoSize = True
        Me.lblShow.Location = New System.Drawing.Point(65, 18)
        Me.lblShow.Name = "lblShow"
        Me.lblShow.Size = New System.Drawing.Size(34, 13)
        Me.lblShow.TabIndex = 22
        Me.lblShow.Text = "Show"
        Me.lblShow.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'pbxTotalsExample
        '
        Me.pbxTotalsExample.Image = CType(resources.GetObject("pbxTotalsExample.Image"), System.Drawing.Image)
        Me.pbxTotalsExample.Location = New System.Drawing.Point(181, 12)
        Me.pbxTotalsExample.Name = "pbxTotalsExample"
        Me.pbxTotalsExample.Size = New System.Drawing.Size(128, 30)
        Me.pbxTotalsExample.TabIndex = 21
        Me.pbxTotalsExample.TabStop = False
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(178, 62)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(109, 13)
        Me.Label4.TabIndex = 16
        Me.Label4.Text = "Database Field Name"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(89, 62)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(63, 13)
        Me.Label3.TabIndex = 18
        Me.Label3.Text = "Grand Total"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(14, 62)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(59, 13)
        Me.Label2.TabIndex = 17
        Me.Label2.Text = "Page Total"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'cbxPageTotalAll
        '
        Me.cbxPageTotalAll.Location = New System.Drawing.Point(38, 40)
        Me.cbxPageTotalAll.Name = "cbxPageTotalAll"
        Me.cbxPageTotalAll.Size = New System.Drawing.Size(24, 24)
        Me.cbxPageTotalAll.TabIndex = 19
        '
        'cbxGrandTotalAll
        '
        Me.cbxGrandTotalAll.Location = New System.Drawing.Point(112, 40)
        Me.cbxGrandTotalAll.Name = "cbxGrandTotalAll"
        Me.cbxGrandTotalAll.Size = New System.Drawing.Size(24, 24)
        Me.cbxGrandTotalAll.TabIndex = 20
        '
        'ttpTotalDescriptions
        '
        Me.ttpTotalDescriptions.Name = "ttpTotalDescriptions"
        Me.ttpTotalDescriptions.Size = New System.Drawing.Size(16, 16)
        Me.ttpTotalDescriptions.TabIndex = 25
        Me.ttpTotalDescriptions.Visible = False
        '
        'pnlFieldRows
        '
        Me.pnlFieldRows.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlFieldRows.AutoScroll = True
        Me.pnlFieldRows.Location = New System.Drawing.Point(16, 125)
        Me.pnlFieldRows.Name = "pnlFieldRows"
        Me.pnlFieldRows.Size = New System.Drawing.Size(498, 342)
        Me.pnlFieldRows.TabIndex = 26
        '
        'TotalsStep
        '
        Me.AutoScroll = True
        Me.Controls.Add(Me.pnlFieldRows)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.ttpTotalDescriptions)
        Me.Name = "TotalsStep"
        Me.PreviousStep = "FilterStep"
        Me.Size = New System.Drawing.Size(546, 454)
        Me.StepDescription = "Select page totals and grand totals for the table panel"
        Me.StepTitle = "Page/Grand Totals"
        Me.Controls.SetChildIndex(Me.ttpTotalDescriptions, 0)
        Me.Controls.SetChildIndex(Me.pnlStepDescription, 0)
        Me.Controls.SetChildIndex(Me.Panel1, 0)
        Me.Controls.SetChildIndex(Me.pnlFieldRows, 0)
        Me.pnlStepDescription.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.pbxTotalsExample, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
