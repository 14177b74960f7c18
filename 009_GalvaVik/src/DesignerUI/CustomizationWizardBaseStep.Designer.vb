Namespace DesignerUI
Partial Class CustomizationWizardBaseStep
    Inherits TSWizards.BaseStep

    'UserControl overrides dispose to clean up the component list.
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

    Friend WithEvents pbxBulb As System.Windows.Forms.PictureBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(CustomizationWizardBaseStep))
        Me.pbxBulb = New System.Windows.Forms.PictureBox
        Me.SuspendLayout()
        '
        'pnlStepDescription
        '
        Me.pnlStepDescription.Name = "pnlStepDescription"
        '
        'lblStepDescription
        '
        Me.lblStepDescription.Location = New System.Drawing.Point(0, 0)
        Me.pnlStepDescription.Size = New System.Drawing.Size(800, 32)
        Me.lblStepDescription.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStepDescription.Location = New System.Drawing.Point(0, 0)
        Me.lblStepDescription.Size = New System.Drawing.Size(800, 31)
        Me.lblStepDescription.Name = "lblStepDescription"
        '
        'pbxBulb
        '
        Me.pbxBulb.Image = CType(resources.GetObject("pbxBulb.Image"), System.Drawing.Image)
        Me.pbxBulb.Location = New System.Drawing.Point(8, -1)
        Me.pbxBulb.Name = "pbxBulb"
        Me.pbxBulb.Size = New System.Drawing.Size(16, 16)
        Me.pbxBulb.TabIndex = 26
        Me.pbxBulb.TabStop = False
        '
        'CustomizationWizardBaseStep
        '
        Me.Controls.Add(Me.pbxBulb)
        Me.Name = "CustomizationWizardBaseStep"
        Me.Controls.SetChildIndex(Me.pnlStepDescription, 0)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
