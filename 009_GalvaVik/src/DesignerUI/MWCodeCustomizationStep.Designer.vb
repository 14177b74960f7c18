Namespace DesignerUI

Partial Class MWCodeCustomizationStep

#Region "Windows Form Designer generated code "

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

    Friend WithEvents errProvider As System.Windows.Forms.ErrorProvider
    Friend WithEvents _mvCodeCustStepSyntaxEditor As ActiproSoftware.SyntaxEditor.SyntaxEditor
    Friend WithEvents lblCompleted As System.Windows.Forms.Label
    Friend WithEvents pCompletedCheck As System.Windows.Forms.PictureBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(MWCodeCustomizationStep))
        Me.errProvider = New System.Windows.Forms.ErrorProvider
        Me._mvCodeCustStepSyntaxEditor = New ActiproSoftware.SyntaxEditor.SyntaxEditor
        Me.lblCompleted = New System.Windows.Forms.Label
        Me.pCompletedCheck = New System.Windows.Forms.PictureBox
        Me.pnlStepDescription.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlStepDescription
        '
        Me.pnlStepDescription.Name = "pnlStepDescription"
        '
        'lblStepDescription
        '
        Me.lblStepDescription.Name = "lblStepDescription"
        Me.lblStepDescription.Size = New System.Drawing.Size(464, 16)
        Me.lblStepDescription.Text = "Press Next to migrate your code customizations."
        '
        'errProvider
        '
        Me.errProvider.ContainerControl = Me
        Me.errProvider.Icon = CType(resources.GetObject("errProvider.Icon"), System.Drawing.Icon)
        '
        '_mvCodeCustStepSyntaxEditor
        '
        Me._mvCodeCustStepSyntaxEditor.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me._mvCodeCustStepSyntaxEditor.Location = New System.Drawing.Point(0, 16)
        Me._mvCodeCustStepSyntaxEditor.Size = New System.Drawing.Size(472, 200)
        Me._mvCodeCustStepSyntaxEditor.Document.ReadOnly = True
        '
        'lblCompleted
        '
        Me.lblCompleted.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblCompleted.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCompleted.Location = New System.Drawing.Point(32, 218)
        Me.lblCompleted.Name = "lblCompleted"
        Me.lblCompleted.Size = New System.Drawing.Size(112, 16)
        Me.lblCompleted.TabIndex = 18
        Me.lblCompleted.Text = "Step completed"
        Me.lblCompleted.Visible = False
        '
        'pCompletedCheck
        '
        Me.pCompletedCheck.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.pCompletedCheck.Image = CType(resources.GetObject("pCompletedCheck.Image"), System.Drawing.Image)
        Me.pCompletedCheck.Location = New System.Drawing.Point(8, 218)
        Me.pCompletedCheck.Name = "pCompletedCheck"
        Me.pCompletedCheck.Size = New System.Drawing.Size(16, 16)
        Me.pCompletedCheck.TabIndex = 17
        Me.pCompletedCheck.TabStop = False
        Me.pCompletedCheck.Visible = False
        '
        'MWCodeCustomizationStep
        '
        Me.Controls.Add(Me.lblCompleted)
        Me.Controls.Add(Me.pCompletedCheck)
        Me.Controls.Add(Me._mvCodeCustStepSyntaxEditor)
        Me.Name = "MWCodeCustomizationStep"
        Me.NextStep = "Step5"
        Me.PreviousStep = "Step3"
        Me.StepDescription = "Press Next to migrate your code customizations."
        Me.StepTitle = "User"
        Me.Controls.SetChildIndex(Me.pnlStepDescription, 0)
        Me.Controls.SetChildIndex(Me._mvCodeCustStepSyntaxEditor, 0)
        Me.Controls.SetChildIndex(Me.pCompletedCheck, 0)
        Me.Controls.SetChildIndex(Me.lblCompleted, 0)
        Me.pnlStepDescription.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class

End Namespace
