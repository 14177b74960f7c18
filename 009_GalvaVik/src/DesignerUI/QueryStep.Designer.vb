Namespace DesignerUI
    Partial Class QueryStep
        Inherits PageBuilderBaseWizardStep

        'UserControl overrides dispose to clean up the component list.
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing AndAlso Not components Is Nothing Then
                components.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub

        Friend WithEvents PageBuilderQueryPanel1 As PageBuilderQueryPanel = New PageBuilderQueryPanel

        'Required by the Windows Form Designer
        Private components As System.ComponentModel.IContainer

        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.  
        'Do not modify it using the code editor.
        <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(QueryStep))
            Me.pnlStepDescription.SuspendLayout()
            Me.SuspendLayout()
            '
            'pnlStepDescription
            '
            Me.pnlStepDescription.Dock = System.Windows.Forms.DockStyle.Top
            Me.pnlStepDescription.Location = New System.Drawing.Point(0, 0)
            Me.pnlStepDescription.Size = New System.Drawing.Size(677, 18)
            '
            'lblStepDescription
            '
            Me.lblStepDescription.AutoSize = True
            Me.lblStepDescription.Dock = System.Windows.Forms.DockStyle.Left
            Me.lblStepDescription.Image = CType(resources.GetObject("lblStepDescription.Image"), System.Drawing.Image)
            Me.lblStepDescription.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
            Me.lblStepDescription.Size = New System.Drawing.Size(437, 13)
            Me.lblStepDescription.Text = "     Add additional conditions to restrict the data."
            Me.lblStepDescription.TextAlign = System.Drawing.ContentAlignment.TopCenter
            '
            'PageBuilderQueryPanel1
            '
            Me.PageBuilderQueryPanel1.AutoScroll = True
            Me.PageBuilderQueryPanel1.Dock = System.Windows.Forms.DockStyle.Fill
            Me.PageBuilderQueryPanel1.Location = New System.Drawing.Point(0, 0)
            Me.PageBuilderQueryPanel1.Name = "PageBuilderQueryPanel1"
            Me.PageBuilderQueryPanel1.Size = New System.Drawing.Size(677, 367)
            Me.PageBuilderQueryPanel1.TabIndex = 11
            '
            'QueryStep
            '
            Me.BackColor = System.Drawing.SystemColors.Control
            Me.Controls.Add(Me.PageBuilderQueryPanel1)
            Me.Name = "QueryStep"
            Me.NextStep = "ButtonStep"
            Me.PreviousStep = "ShowStep"
            Me.Size = New System.Drawing.Size(677, 367)
            Me.StepDescription = "     The following query determines which records will be included in this panel."
            Me.StepTitle = "Record Selection"
            Me.Controls.SetChildIndex(Me.PageBuilderQueryPanel1, 0)
            Me.Controls.SetChildIndex(Me.pnlStepDescription, 0)
            Me.pnlStepDescription.ResumeLayout(False)
            Me.pnlStepDescription.PerformLayout()
            Me.ResumeLayout(False)

        End Sub

    End Class
End Namespace
