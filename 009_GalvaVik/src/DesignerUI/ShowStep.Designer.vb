Namespace DesignerUI
    Partial Class ShowStep
        Inherits PageBuilderBaseWizardStep

        Private components As System.ComponentModel.IContainer

        Friend WithEvents pnlRecordsToShow As Panel
        Friend WithEvents Label3 As Label
        Friend WithEvents tbFirstRecord As TextBox
        Friend WithEvents rbtnFirst As RadioButton
        Friend WithEvents rbtnAllRecords As RadioButton
        Friend WithEvents lblRecordsdToShow As Label
        Friend WithEvents ttpMoveButtons As InfoTip

        ''' <summary>
        ''' Forms Dispose method dispose of the Step's Controls.
        ''' </summary>
        ''' <param name="disposing">True if disposing, False otherwise.</param>
        ''' <remarks>Windows Forms Method.</remarks>
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If

            MyBase.Dispose(disposing)
        End Sub

        ''' <summary>
        ''' This method initializes the controls of the step.  WARNING: This method is required by the Windows Form
        ''' Designer.  Do not use the code editor to modify it.
        '''
        ''' NOTE: The following procedure is required by the Windows Form Designer
        ''' It can be modified using the Windows Form Designer.
        ''' Do not modify it using the code editor.
        ''' </summary>
        ''' <remarks></remarks>
        <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            Me.pnlRecordsToShow = New System.Windows.Forms.Panel
            Me.Label3 = New System.Windows.Forms.Label
            Me.tbFirstRecord = New System.Windows.Forms.TextBox
            Me.rbtnFirst = New System.Windows.Forms.RadioButton
            Me.rbtnAllRecords = New System.Windows.Forms.RadioButton
            Me.lblRecordsdToShow = New System.Windows.Forms.Label
            Me.pnlStepDescription.SuspendLayout()
            Me.pnlRecordsToShow.SuspendLayout()
            Me.SuspendLayout()
            '
            'pnlStepDescription
            '
            Me.Controls.Remove(pbxBulb)
            Me.pnlStepDescription.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
            Me.pnlStepDescription.Location = New System.Drawing.Point(0, 0)
            Me.pnlStepDescription.Size = New System.Drawing.Size(264, 16)
            '
            'lblStepDescription
            '
            Me.lblStepDescription.Text = "Restrict the records to retrieve"
            Me.lblStepDescription.Location = New System.Drawing.Point(0, 0)
            Me.lblStepDescription.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.lblStepDescription.Size = New System.Drawing.Size(437, 25)
            '
            'pnlRecordsToShow
            '
            Me.pnlRecordsToShow.Controls.Add(Me.Label3)
            Me.pnlRecordsToShow.Controls.Add(Me.tbFirstRecord)
            Me.pnlRecordsToShow.Controls.Add(Me.rbtnFirst)
            Me.pnlRecordsToShow.Controls.Add(Me.rbtnAllRecords)
            Me.pnlRecordsToShow.Controls.Add(Me.lblRecordsdToShow)
            Me.pnlRecordsToShow.Location = New System.Drawing.Point(0, 25)
            Me.pnlRecordsToShow.Name = "pnlRecordsToShow"
            Me.pnlRecordsToShow.Size = New System.Drawing.Size(299, 94)
            Me.pnlRecordsToShow.TabIndex = 31
            '
            'Label3
            '
            Me.Label3.AutoSize = True
            Me.Label3.Location = New System.Drawing.Point(110, 62)
            Me.Label3.Name = "Label3"
            Me.Label3.Size = New System.Drawing.Size(42, 13)
            Me.Label3.TabIndex = 30
            Me.Label3.Text = "records"
            '
            'tbFirstRecord
            '
            Me.tbFirstRecord.Location = New System.Drawing.Point(56, 60)
            Me.tbFirstRecord.Name = "tbFirstRecord"
            Me.tbFirstRecord.Size = New System.Drawing.Size(50, 20)
            Me.tbFirstRecord.TabIndex = 3
            '
            'rbtnFirst
            '
            Me.rbtnFirst.AutoSize = True
            Me.rbtnFirst.Location = New System.Drawing.Point(11, 60)
            Me.rbtnFirst.Name = "rbtnFirst"
            Me.rbtnFirst.Size = New System.Drawing.Size(44, 17)
            Me.rbtnFirst.TabIndex = 2
            Me.rbtnFirst.TabStop = True
            Me.rbtnFirst.Text = "&Top"
            Me.rbtnFirst.UseVisualStyleBackColor = True
            '
            'rbtnAllRecords
            '
            Me.rbtnAllRecords.AutoSize = True
            Me.rbtnAllRecords.Location = New System.Drawing.Point(11, 34)
            Me.rbtnAllRecords.Name = "rbtnAllRecords"
            Me.rbtnAllRecords.Size = New System.Drawing.Size(36, 17)
            Me.rbtnAllRecords.TabIndex = 1
            Me.rbtnAllRecords.TabStop = True
            Me.rbtnAllRecords.Text = "&All"
            Me.rbtnAllRecords.UseVisualStyleBackColor = True
            '
            'lblRecordsdToShow
            '
            Me.lblRecordsdToShow.AutoSize = True
            Me.lblRecordsdToShow.Location = New System.Drawing.Point(8, 11)
            Me.lblRecordsdToShow.Name = "lblRecordsdToShow"
            Me.lblRecordsdToShow.Size = New System.Drawing.Size(90, 13)
            Me.lblRecordsdToShow.TabIndex = 0
            Me.lblRecordsdToShow.Text = "Records to show:"
            '
            'ShowStep
            '
            Me.Controls.Add(Me.pnlRecordsToShow)
            Me.Name = "ShowStep"
            Me.NextStep = "QueryStep"
            Me.PreviousStep = "FieldStep"
            Me.Size = New System.Drawing.Size(593, 546)
            Me.StepDescription = Me.lblStepDescription.Text
            Me.StepTitle = "Fields"
            Me.Controls.SetChildIndex(Me.pnlStepDescription, 0)
            Me.Controls.SetChildIndex(Me.pnlRecordsToShow, 0)
            Me.pnlStepDescription.ResumeLayout(False)
            Me.pnlRecordsToShow.ResumeLayout(False)
            Me.pnlRecordsToShow.PerformLayout()
            Me.ResumeLayout(False)

        End Sub

    End Class
End Namespace
