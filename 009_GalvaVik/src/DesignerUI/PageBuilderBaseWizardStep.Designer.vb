Namespace DesignerUI
Partial Friend Class PageBuilderBaseWizardStep

#Region "Overrided Methods"

    ' Overrides dispose to clean up the wizard step before
    ' it is closed
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)

        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If

        MyBase.Dispose(disposing)
    End Sub

#End Region

#Region "Windows Form Designer generated code"

    Friend WithEvents pbxBulb As System.Windows.Forms.PictureBox

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PageBuilderBaseWizardStep))
        Me.pbxBulb = New System.Windows.Forms.PictureBox
        Me.pnlStepDescription.SuspendLayout()
        CType(Me.pbxBulb, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlStepDescription
        '
        Me.pnlStepDescription.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlStepDescription.AutoSize = True
        Me.pnlStepDescription.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.pnlStepDescription.Location = New System.Drawing.Point(24, 0)
        Me.pnlStepDescription.Size = New System.Drawing.Size(96, 13)
        '
        'lblStepDescription
        '
        Me.lblStepDescription.AutoSize = True
        Me.lblStepDescription.Location = New System.Drawing.Point(8, 0)
        Me.lblStepDescription.Size = New System.Drawing.Size(85, 13)
        '
        'pbxBulb
        '
        Me.pbxBulb.Image = CType(resources.GetObject("pbxBulb.Image"), System.Drawing.Image)
        Me.pbxBulb.Location = New System.Drawing.Point(8, 0)
        Me.pbxBulb.Name = "pbxBulb"
        Me.pbxBulb.Size = New System.Drawing.Size(16, 16)
        Me.pbxBulb.TabIndex = 24
        Me.pbxBulb.TabStop = False
        '
        'PageBuilderBaseWizardStep
        '
        Me.Controls.Add(Me.pbxBulb)
        Me.Name = "PageBuilderBaseWizardStep"
        Me.Size = New System.Drawing.Size(568, 328)
        Me.Controls.SetChildIndex(Me.pnlStepDescription, 0)
        Me.Controls.SetChildIndex(Me.pbxBulb, 0)
        Me.pnlStepDescription.ResumeLayout(False)
        Me.pnlStepDescription.PerformLayout()
        CType(Me.pbxBulb, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

#End Region

End Class
End Namespace
