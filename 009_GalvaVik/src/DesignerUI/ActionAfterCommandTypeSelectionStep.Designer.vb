Namespace DesignerUI
    Partial Class ActionAfterCommandTypeSelectionStep
        Inherits ActionAfterCommandWizardBaseStep

        Friend WithEvents pnlGoToPageButtons As System.Windows.Forms.Panel
        Friend WithEvents rbtnGoToURL As System.Windows.Forms.RadioButton
        Friend WithEvents rbtnCloseWindow As System.Windows.Forms.RadioButton
        Friend WithEvents rbtnGoBackRefresh As System.Windows.Forms.RadioButton
        Friend WithEvents rbtnGoBack As System.Windows.Forms.RadioButton
        Friend WithEvents rbtnStay As System.Windows.Forms.RadioButton
        Friend WithEvents rbtnSendEmail As System.Windows.Forms.RadioButton
        Friend WithEvents rbtnNewWindow As System.Windows.Forms.RadioButton
        Friend WithEvents rbtnPopup As System.Windows.Forms.RadioButton
        Friend WithEvents pnlCtrlToUpdate As System.Windows.Forms.Panel
        Friend WithEvents cmbCtrlToUpdate As System.Windows.Forms.ComboBox
        Friend WithEvents Label1 As System.Windows.Forms.Label
        '''<summary> 
        '''Required designer variable.
        '''</summary>
        Private components As System.ComponentModel.IContainer

        'Form overrides dispose to clean up the component list.
        <System.Diagnostics.DebuggerNonUserCode()> _
        Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
            Try
                If disposing Then
                    If Not (components Is Nothing) Then
                        components.Dispose()
                    End If
                End If
            Finally
                MyBase.Dispose(disposing)
            End Try
        End Sub


        'Required by the Windows Form Designer
        'Do not modify the following code.  Doing so may cause unpredictable results.
        'This method can be modified using the code editor.
        <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            Me.pnlGoToPageButtons = New System.Windows.Forms.Panel
            Me.rbtnNewWindow = New System.Windows.Forms.RadioButton
            Me.rbtnPopup = New System.Windows.Forms.RadioButton
            Me.rbtnSendEmail = New System.Windows.Forms.RadioButton
            Me.rbtnGoToURL = New System.Windows.Forms.RadioButton
            Me.rbtnCloseWindow = New System.Windows.Forms.RadioButton
            Me.rbtnGoBackRefresh = New System.Windows.Forms.RadioButton
            Me.rbtnGoBack = New System.Windows.Forms.RadioButton
            Me.rbtnStay = New System.Windows.Forms.RadioButton
            Me.pnlCtrlToUpdate = New System.Windows.Forms.Panel
            Me.cmbCtrlToUpdate = New System.Windows.Forms.ComboBox
            Me.Label1 = New System.Windows.Forms.Label
            Me.pnlStepDescription.SuspendLayout()
            Me.pnlGoToPageButtons.SuspendLayout()
            Me.pnlCtrlToUpdate.SuspendLayout()
            Me.SuspendLayout()
            '
            'pnlStepDescription
            '
            Me.pnlStepDescription.Location = New System.Drawing.Point(0, -1)
            Me.pnlStepDescription.Size = New System.Drawing.Size(520, 29)
            '
            'lblStepDescription
            '
            Me.lblStepDescription.AutoSize = True
            Me.lblStepDescription.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.lblStepDescription.Size = New System.Drawing.Size(219, 25)
            Me.lblStepDescription.Text = "Select the action to take"
            '
            'pnlGoToPageButtons
            '
            Me.pnlGoToPageButtons.Controls.Add(Me.rbtnNewWindow)
            Me.pnlGoToPageButtons.Controls.Add(Me.rbtnPopup)
            Me.pnlGoToPageButtons.Controls.Add(Me.rbtnSendEmail)
            Me.pnlGoToPageButtons.Controls.Add(Me.rbtnGoToURL)
            Me.pnlGoToPageButtons.Controls.Add(Me.rbtnCloseWindow)
            Me.pnlGoToPageButtons.Controls.Add(Me.rbtnGoBackRefresh)
            Me.pnlGoToPageButtons.Controls.Add(Me.rbtnGoBack)
            Me.pnlGoToPageButtons.Controls.Add(Me.rbtnStay)
            Me.pnlGoToPageButtons.Location = New System.Drawing.Point(27, 30)
            Me.pnlGoToPageButtons.Name = "pnlGoToPageButtons"
            Me.pnlGoToPageButtons.Size = New System.Drawing.Size(331, 185)
            Me.pnlGoToPageButtons.TabIndex = 27
            '
            'rbtnNewWindow
            '
            Me.rbtnNewWindow.Enabled = False
            Me.rbtnNewWindow.Location = New System.Drawing.Point(0, 105)
            Me.rbtnNewWindow.Name = "rbtnNewWindow"
            Me.rbtnNewWindow.Size = New System.Drawing.Size(330, 20)
            Me.rbtnNewWindow.TabIndex = 8
            Me.rbtnNewWindow.Text = "Navigate to a specific URL within a &new window"
            '
            'rbtnPopup
            '
            Me.rbtnPopup.Enabled = False
            Me.rbtnPopup.Location = New System.Drawing.Point(0, 84)
            Me.rbtnPopup.Name = "rbtnPopup"
            Me.rbtnPopup.Size = New System.Drawing.Size(330, 20)
            Me.rbtnPopup.TabIndex = 7
            Me.rbtnPopup.Text = "Navigate to a specific URL within a &modal pop-up"
            '
            'rbtnSendEmail
            '
            Me.rbtnSendEmail.Checked = True
            Me.rbtnSendEmail.Location = New System.Drawing.Point(0, 146)
            Me.rbtnSendEmail.Name = "rbtnSendEmail"
            Me.rbtnSendEmail.Size = New System.Drawing.Size(118, 20)
            Me.rbtnSendEmail.TabIndex = 6
            Me.rbtnSendEmail.TabStop = True
            Me.rbtnSendEmail.Text = "Send &email"
            '
            'rbtnGoToURL
            '
            Me.rbtnGoToURL.Enabled = False
            Me.rbtnGoToURL.Location = New System.Drawing.Point(0, 125)
            Me.rbtnGoToURL.Name = "rbtnGoToURL"
            Me.rbtnGoToURL.Size = New System.Drawing.Size(330, 20)
            Me.rbtnGoToURL.TabIndex = 4
            Me.rbtnGoToURL.Text = "Redirect to a specific &URL"
            '
            'rbtnCloseWindow
            '
            Me.rbtnCloseWindow.Enabled = False
            Me.rbtnCloseWindow.Location = New System.Drawing.Point(0, 64)
            Me.rbtnCloseWindow.Name = "rbtnCloseWindow"
            Me.rbtnCloseWindow.Size = New System.Drawing.Size(330, 20)
            Me.rbtnCloseWindow.TabIndex = 3
            Me.rbtnCloseWindow.Text = "Close the &browser window"
            '
            'rbtnGoBackRefresh
            '
            Me.rbtnGoBackRefresh.Enabled = False
            Me.rbtnGoBackRefresh.Location = New System.Drawing.Point(0, 43)
            Me.rbtnGoBackRefresh.Name = "rbtnGoBackRefresh"
            Me.rbtnGoBackRefresh.Size = New System.Drawing.Size(330, 20)
            Me.rbtnGoBackRefresh.TabIndex = 2
            Me.rbtnGoBackRefresh.Text = "Go back to the previous page and &refresh its data"
            '
            'rbtnGoBack
            '
            Me.rbtnGoBack.Enabled = False
            Me.rbtnGoBack.Location = New System.Drawing.Point(0, 22)
            Me.rbtnGoBack.Name = "rbtnGoBack"
            Me.rbtnGoBack.Size = New System.Drawing.Size(330, 20)
            Me.rbtnGoBack.TabIndex = 1
            Me.rbtnGoBack.Text = "Go back to the &previous page"
            '
            'rbtnStay
            '
            Me.rbtnStay.Enabled = False
            Me.rbtnStay.Location = New System.Drawing.Point(0, 1)
            Me.rbtnStay.Name = "rbtnStay"
            Me.rbtnStay.Size = New System.Drawing.Size(330, 20)
            Me.rbtnStay.TabIndex = 0
            Me.rbtnStay.Text = "Stay on the &current page"
            '
            'pnlCtrlToUpdate
            '
            Me.pnlCtrlToUpdate.Controls.Add(Me.cmbCtrlToUpdate)
            Me.pnlCtrlToUpdate.Controls.Add(Me.Label1)
            Me.pnlCtrlToUpdate.Location = New System.Drawing.Point(19, 241)
            Me.pnlCtrlToUpdate.Name = "pnlCtrlToUpdate"
            Me.pnlCtrlToUpdate.Size = New System.Drawing.Size(339, 157)
            Me.pnlCtrlToUpdate.TabIndex = 30
            '
            'cmbCtrlToUpdate
            '
            Me.cmbCtrlToUpdate.FormattingEnabled = True
            Me.cmbCtrlToUpdate.Location = New System.Drawing.Point(8, 29)
            Me.cmbCtrlToUpdate.Name = "cmbCtrlToUpdate"
            Me.cmbCtrlToUpdate.Size = New System.Drawing.Size(255, 21)
            Me.cmbCtrlToUpdate.TabIndex = 31
            '
            'Label1
            '
            Me.Label1.AutoSize = True
            Me.Label1.Location = New System.Drawing.Point(5, 13)
            Me.Label1.Name = "Label1"
            Me.Label1.Size = New System.Drawing.Size(150, 13)
            Me.Label1.TabIndex = 30
            Me.Label1.Text = "Select a control to be updated"
            '
            'ActionAfterCommandTypeSelectionStep
            '
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.Controls.Add(Me.pnlCtrlToUpdate)
            Me.Controls.Add(Me.pnlGoToPageButtons)
            Me.Name = "ActionAfterCommandTypeSelectionStep"
            Me.NextStep = "ActionAfterComandFinishStep"
            Me.StepDescription = "Select the action to take"
            Me.Controls.SetChildIndex(Me.pnlGoToPageButtons, 0)
            Me.Controls.SetChildIndex(Me.pnlCtrlToUpdate, 0)
            Me.Controls.SetChildIndex(Me.pnlStepDescription, 0)
            Me.pnlStepDescription.ResumeLayout(False)
            Me.pnlStepDescription.PerformLayout()
            Me.pnlGoToPageButtons.ResumeLayout(False)
            Me.pnlCtrlToUpdate.ResumeLayout(False)
            Me.pnlCtrlToUpdate.PerformLayout()
            Me.ResumeLayout(False)

        End Sub

    End Class

End Namespace
