Namespace DesignerUI
Partial Class FinishStep
    Inherits BaseAppWizardStep

    Friend WithEvents lblAppName As System.Windows.Forms.Label
    Friend WithEvents txtAppName As System.Windows.Forms.TextBox
    Friend WithEvents lblAppNamespace As System.Windows.Forms.Label
    Friend WithEvents txtAppNamespace As System.Windows.Forms.TextBox
    Friend WithEvents lblAppDirectory As System.Windows.Forms.Label
    Friend WithEvents txtAppDirectory As System.Windows.Forms.TextBox
    Friend WithEvents btnBrowse As System.Windows.Forms.Button
    Friend WithEvents lblAppVirtualDirectory As System.Windows.Forms.Label
    Friend WithEvents txtAppVirtualDirectory As System.Windows.Forms.TextBox
    Friend WithEvents lblCreatePagesIn As System.Windows.Forms.Label
    Friend WithEvents cmbCreatePagesIn As System.Windows.Forms.ComboBox
    Friend WithEvents cbxRESTful As System.Windows.Forms.CheckBox

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.SuspendLayout()
        Me.lblAppName = New System.Windows.Forms.Label
        Me.lblAppName.AutoSize = True
        Me.lblAppName.Location = New System.Drawing.Point(24, 51)
        Me.lblAppName.Name = "lblAppName"
        Me.lblAppName.Text = "Application &name:"
        Me.txtAppName = New System.Windows.Forms.TextBox
        Me.txtAppName.Location = New System.Drawing.Point(170, 48)
        Me.txtAppName.Name = "txtAppName"
        Me.txtAppName.Size = New System.Drawing.Size(440, 21)
        Me.txtAppName.TabIndex = 0
        Me.lblAppNamespace = New System.Windows.Forms.Label
        Me.lblAppNamespace.AutoSize = True
        Me.lblAppNamespace.Location = New System.Drawing.Point(24, 83)
        Me.lblAppNamespace.Name = "lblAppNamespace"
        Me.lblAppNamespace.Text = "Name&space:"
        Me.txtAppNamespace = New System.Windows.Forms.TextBox
        Me.txtAppNamespace.Location = New System.Drawing.Point(170, 80)
        Me.txtAppNamespace.Name = "txtAppNamespace"
        Me.txtAppNamespace.Size = New System.Drawing.Size(440, 21)
        Me.txtAppNamespace.TabIndex = 1
        Me.lblAppDirectory = New System.Windows.Forms.Label
        Me.lblAppDirectory.AutoSize = True
        Me.lblAppDirectory.Location = New System.Drawing.Point(24, 115)
        Me.lblAppDirectory.Name = "lblAppDirectory"
        Me.lblAppDirectory.Text = "Application &folder:"
        Me.txtAppDirectory = New System.Windows.Forms.TextBox
        Me.txtAppDirectory.Location = New System.Drawing.Point(170, 112)
        Me.txtAppDirectory.Name = "txtAppDirectory"
        Me.txtAppDirectory.Size = New System.Drawing.Size(360, 21)
        Me.txtAppDirectory.TabIndex = 2
        Me.btnBrowse = New System.Windows.Forms.Button
        Me.btnBrowse.Location = New System.Drawing.Point(535, 111)
        Me.btnBrowse.Name = "btnBrowse"
        Me.btnBrowse.Size = New System.Drawing.Size(75, 23)
        Me.btnBrowse.TabIndex = 3
        Me.btnBrowse.Text = "&Browse..."

        Me.lblAppVirtualDirectory = New System.Windows.Forms.Label
        Me.lblAppVirtualDirectory.AutoSize = True
        Me.lblAppVirtualDirectory.Location = New System.Drawing.Point(24, 147)
        Me.lblAppVirtualDirectory.Name = "lblAppVirtualDirectory"
        Me.lblAppVirtualDirectory.Text = "&Virtual directory:"
        Me.txtAppVirtualDirectory = New System.Windows.Forms.TextBox
        Me.txtAppVirtualDirectory.Location = New System.Drawing.Point(170, 144)
        Me.txtAppVirtualDirectory.Name = "txtAppVirtualDirectory"
        Me.txtAppVirtualDirectory.Size = New System.Drawing.Size(440, 21)
        Me.txtAppVirtualDirectory.TabIndex = 4
        Me.lblCreatePagesIn = New System.Windows.Forms.Label
        Me.lblCreatePagesIn.AutoSize = True
        Me.lblCreatePagesIn.Location = New System.Drawing.Point(24, 179)
        Me.lblCreatePagesIn.Name = "lblCreatePagesIn"
        Me.lblCreatePagesIn.Text = "Create &pages in:"
        Me.cmbCreatePagesIn = New System.Windows.Forms.ComboBox
        Me.cmbCreatePagesIn.Location = New System.Drawing.Point(170, 176)
        Me.cmbCreatePagesIn.Name = "cmbCreatePagesIn"
        Me.cmbCreatePagesIn.Size = New System.Drawing.Size(440, 21)
        Me.cmbCreatePagesIn.TabIndex = 5
        Me.cmbCreatePagesIn.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxRESTful = New System.Windows.Forms.CheckBox
        Me.cbxRESTful.AutoSize = True
        Me.cbxRESTful.Location = New System.Drawing.Point(170, 208)
        Me.cbxRESTful.Name = "cbxRESTful"
        Me.cbxRESTful.TabIndex = 6
        ' Enabled by the type step's RESTful API node (ApplicationType), which keeps the box in step with it.
        Me.cbxRESTful.Enabled = False
        Me.cbxRESTful.Text = "Serve a &RESTful API"

        '
        'FinishStep
        '
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblAppName, Me.txtAppName, Me.lblAppNamespace, Me.txtAppNamespace, Me.lblAppDirectory, Me.txtAppDirectory, Me.btnBrowse, Me.lblAppVirtualDirectory, Me.txtAppVirtualDirectory, Me.lblCreatePagesIn, Me.cmbCreatePagesIn, Me.cbxRESTful})
        Me.Name = "FinishStep"
        Me.NextStep = "Step7"
        Me.PreviousStep = "Step5"
        Me.Size = New System.Drawing.Size(1003, 520)
        Me.StepDescription = "Name the application and choose its folder and virtual directory."
        Me.StepTitle = "Application"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

End Class
End Namespace
