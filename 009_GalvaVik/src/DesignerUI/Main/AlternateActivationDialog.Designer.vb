Namespace DesignerUI.Main

    Partial Class AlternateActivationDialog

        Inherits System.Windows.Forms.Form

        'Form overrides dispose to clean up the component list.
        Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
            MyBase.Dispose(disposing)
        End Sub

        'Required by the Windows Form Designer
        Private components As System.ComponentModel.IContainer

        Friend WithEvents lblErrorMessage As System.Windows.Forms.Label
        Friend WithEvents lblInstructions As System.Windows.Forms.Label
        Friend WithEvents lblOption1 As System.Windows.Forms.Label
        Friend WithEvents lblOption1Instructions As System.Windows.Forms.Label
        Friend WithEvents btnOnline As System.Windows.Forms.Button
        Friend WithEvents btnOffline As System.Windows.Forms.Button
        Friend WithEvents lblOption2 As System.Windows.Forms.Label
        Friend WithEvents btnCancel As System.Windows.Forms.Button
        Friend WithEvents lblOption2Instructions As System.Windows.Forms.Label
        Friend WithEvents btnHelp As System.Windows.Forms.Button

        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.  
        'Do not modify it using the code editor.
        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
            Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(AlternateActivationDialog))
            Me.lblErrorMessage = New System.Windows.Forms.Label
            Me.lblInstructions = New System.Windows.Forms.Label
            Me.lblOption1 = New System.Windows.Forms.Label
            Me.lblOption1Instructions = New System.Windows.Forms.Label
            Me.btnOnline = New System.Windows.Forms.Button
            Me.btnOffline = New System.Windows.Forms.Button
            Me.lblOption2Instructions = New System.Windows.Forms.Label
            Me.lblOption2 = New System.Windows.Forms.Label
            Me.btnCancel = New System.Windows.Forms.Button
            Me.btnHelp = New System.Windows.Forms.Button
            Me.SuspendLayout()
            '
            'lblErrorMessage
            '
            Me.lblErrorMessage.Location = New System.Drawing.Point(16, 16)
            Me.lblErrorMessage.Name = "lblErrorMessage"
            Me.lblErrorMessage.Size = New System.Drawing.Size(424, 112)
            Me.lblErrorMessage.TabIndex = 0
            Me.lblErrorMessage.Text = "Error message ..."
            '
            'lblInstructions
            '
            Me.lblInstructions.Location = New System.Drawing.Point(16, 136)
            Me.lblInstructions.Name = "lblInstructions"
            Me.lblInstructions.Size = New System.Drawing.Size(424, 32)
            Me.lblInstructions.TabIndex = 1
            Me.lblInstructions.Text = "Instructions ..."
            '
            'lblOption1
            '
            Me.lblOption1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.lblOption1.Location = New System.Drawing.Point(8, 176)
            Me.lblOption1.Name = "lblOption1"
            Me.lblOption1.Size = New System.Drawing.Size(432, 23)
            Me.lblOption1.TabIndex = 2
            Me.lblOption1.Text = "Option 1: Submit Request Online"
            '
            'lblOption1Instructions
            '
            Me.lblOption1Instructions.Location = New System.Drawing.Point(24, 200)
            Me.lblOption1Instructions.Name = "lblOption1Instructions"
            Me.lblOption1Instructions.Size = New System.Drawing.Size(248, 40)
            Me.lblOption1Instructions.TabIndex = 3
            Me.lblOption1Instructions.Text = "Click here ..."
            '
            'btnOnline
            '
            Me.btnOnline.FlatStyle = System.Windows.Forms.FlatStyle.System
            Me.btnOnline.Location = New System.Drawing.Point(280, 208)
            Me.btnOnline.Name = "btnOnline"
            Me.btnOnline.Size = New System.Drawing.Size(160, 24)
            Me.btnOnline.TabIndex = 4
            Me.btnOnline.Text = "Launch Browser"
            '
            'btnOffline
            '
            Me.btnOffline.FlatStyle = System.Windows.Forms.FlatStyle.System
            Me.btnOffline.Location = New System.Drawing.Point(280, 280)
            Me.btnOffline.Name = "btnOffline"
            Me.btnOffline.Size = New System.Drawing.Size(160, 24)
            Me.btnOffline.TabIndex = 7
            Me.btnOffline.Text = "View Instructions"
            '
            'lblOption2Instructions
            '
            Me.lblOption2Instructions.Location = New System.Drawing.Point(24, 272)
            Me.lblOption2Instructions.Name = "lblOption2Instructions"
            Me.lblOption2Instructions.Size = New System.Drawing.Size(248, 40)
            Me.lblOption2Instructions.TabIndex = 6
            Me.lblOption2Instructions.Text = "Click here ..."
            '
            'lblOption2
            '
            Me.lblOption2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.lblOption2.Location = New System.Drawing.Point(8, 248)
            Me.lblOption2.Name = "lblOption2"
            Me.lblOption2.Size = New System.Drawing.Size(432, 23)
            Me.lblOption2.TabIndex = 5
            Me.lblOption2.Text = "Option 2: View Instructions"
            '
            'btnCancel
            '
            Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
            Me.btnCancel.Location = New System.Drawing.Point(280, 328)
            Me.btnCancel.Name = "btnCancel"
            Me.btnCancel.Size = New System.Drawing.Size(160, 24)
            Me.btnCancel.TabIndex = 8
            Me.btnCancel.Text = "Cancel"
            '
            'btnHelp
            '
            Me.btnHelp.FlatStyle = System.Windows.Forms.FlatStyle.System
            Me.btnHelp.Location = New System.Drawing.Point(144, 328)
            Me.btnHelp.Name = "btnHelp"
            Me.btnHelp.Size = New System.Drawing.Size(72, 24)
            Me.btnHelp.TabIndex = 34
            Me.btnHelp.Text = "Help"
            Me.btnHelp.Visible = False
            '
            'AlternateActivationDialog
            '
            Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
            Me.CancelButton = Me.btnCancel
            Me.ClientSize = New System.Drawing.Size(448, 360)
            Me.Controls.Add(Me.btnHelp)
            Me.Controls.Add(Me.btnCancel)
            Me.Controls.Add(Me.btnOffline)
            Me.Controls.Add(Me.lblOption2Instructions)
            Me.Controls.Add(Me.lblOption2)
            Me.Controls.Add(Me.btnOnline)
            Me.Controls.Add(Me.lblOption1Instructions)
            Me.Controls.Add(Me.lblOption1)
            Me.Controls.Add(Me.lblInstructions)
            Me.Controls.Add(Me.lblErrorMessage)
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
            Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.Name = "AlternateActivationDialog"
            Me.ShowInTaskbar = False
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
            Me.Text = "Alternate Activation Options"
            Me.ResumeLayout(False)

        End Sub

    End Class

End Namespace
