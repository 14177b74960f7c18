Namespace DesignerUI.CustomConfig
Partial Class CustomConfigFinishStep
    Inherits CustomConfigWizardBaseStep

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not (components Is Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents custConfigFinshStepSyntaxEditor As ActiproSoftware.SyntaxEditor.SyntaxEditor

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.lblFinishDescription = New System.Windows.Forms.Label()
        Me.lblFileName = New System.Windows.Forms.Label()
        Me.pnlStepDescription.SuspendLayout()
        Me.custConfigFinshStepSyntaxEditor = New ActiproSoftware.SyntaxEditor.SyntaxEditor()
        Me.SuspendLayout()
        '
        'pbxBulb
        '
        Me.Controls.Remove(Me.pbxBulb)
        '
        'pnlStepDescription
        '
        Me.pnlStepDescription.Location = New System.Drawing.Point(0, 0)
        Me.pnlStepDescription.Size = New System.Drawing.Size(520, 29)
        Me.pnlStepDescription.Name = "pnlStepDescription"
        '
        'lblStepDescription
        '
        Me.lblStepDescription.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStepDescription.Location = New System.Drawing.Point(8, 0)
        Me.lblStepDescription.Size = New System.Drawing.Size(498, 30)
        Me.lblStepDescription.Name = "lblStepDescription"
        Me.lblStepDescription.Text = "Click ""Finish"" to apply your configurations"
        '
        'custConfigFinshStepSyntaxEditor
        '
        Me.custConfigFinshStepSyntaxEditor.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.custConfigFinshStepSyntaxEditor.Location = New System.Drawing.Point(0, 75)
        Me.custConfigFinshStepSyntaxEditor.Size = New System.Drawing.Size(544, 267)
        Me.custConfigFinshStepSyntaxEditor.Document.ReadOnly = True
        '
        'lblFinishDescription
        '
        Me.lblFinishDescription.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblFinishDescription.Location = New System.Drawing.Point(3, 30)
        Me.lblFinishDescription.Name = "lblFinishDescription"
        Me.lblFinishDescription.Size = New System.Drawing.Size(538, 45)
        Me.lblFinishDescription.TabIndex = 16
        Me.lblFinishDescription.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblFileName
        '
        Me.lblFileName.AutoSize = True
        Me.lblFileName.Location = New System.Drawing.Point(3, 74)
        Me.lblFileName.Name = "lblFileName"
        Me.lblFileName.Size = New System.Drawing.Size(0, 16)
        Me.lblFileName.TabIndex = 27
        Me.lblFileName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'CustomConfigFinishStep
        '
        Me.Controls.Add(Me.lblFileName)
        Me.Controls.Add(Me.lblFinishDescription)
        Me.Controls.Add(Me.custConfigFinshStepSyntaxEditor)
        Me.IsFinish = True
        Me.Name = "CustomConfigFinishStep"
        Me.PreviousStep = "CustomConfigParameterSubstitutionStep"
        Me.Size = New System.Drawing.Size(552, 344)
        Me.StepDescription = "Click ""Finish"" to apply your configurations"
        Me.Controls.SetChildIndex(Me.pnlStepDescription, 0)
        Me.Controls.SetChildIndex(Me.custConfigFinshStepSyntaxEditor, 0)
        Me.Controls.SetChildIndex(Me.lblFinishDescription, 0)
        Me.Controls.SetChildIndex(Me.lblFileName, 0)
        Me.pnlStepDescription.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblFinishDescription As System.Windows.Forms.Label
    Friend WithEvents lblFileName As System.Windows.Forms.Label
End Class
End Namespace
