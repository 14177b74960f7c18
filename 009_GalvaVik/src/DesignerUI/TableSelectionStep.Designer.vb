Namespace DesignerUI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TableSelectionStep
    Inherits GalvaVik.DesignerUI.BaseAppWizardStep

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents pbxBulp As System.Windows.Forms.PictureBox
    Friend WithEvents userDatabaseTableSelection As GalvaVik.DesignerUI.DatabaseTableSelectionAW

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(TableSelectionStep))
        Me.pbxBulp = New System.Windows.Forms.PictureBox()
        Me.userDatabaseTableSelection = New GalvaVik.DesignerUI.DatabaseTableSelectionAW()
        Me.pnlStepDescription.SuspendLayout()
        CType(Me.pbxBulp, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlStepDescription
        '
        Me.pnlStepDescription.Controls.Add(Me.pbxBulp)
        Me.pnlStepDescription.Size = New System.Drawing.Size(0, 0)
        Me.pnlStepDescription.Controls.SetChildIndex(Me.pbxBulp, 0)
        Me.pnlStepDescription.Controls.SetChildIndex(Me.lblStepDescription, 0)
        '
        'lblStepDescription
        '
        Me.lblStepDescription.AutoSize = True
        Me.lblStepDescription.Size = New System.Drawing.Size(0, 16)
        Me.lblStepDescription.Text = ""
        Me.lblStepDescription.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pbxBulp
        '
        Me.pbxBulp.Image = CType(resources.GetObject("pbxBulp.Image"), System.Drawing.Image)
        Me.pbxBulp.Location = New System.Drawing.Point(0, 0)
        Me.pbxBulp.Name = "pbxBulp"
        Me.pbxBulp.Size = New System.Drawing.Size(16, 16)
        Me.pbxBulp.TabIndex = 10
        Me.pbxBulp.TabStop = False
        '
        'userDatabaseTableSelection
        '
        Me.userDatabaseTableSelection.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.userDatabaseTableSelection.Location = New System.Drawing.Point(3, 3)
        Me.userDatabaseTableSelection.Name = "userDatabaseTableSelection"
        Me.userDatabaseTableSelection.Size = New System.Drawing.Size(1114, 440)
        Me.userDatabaseTableSelection.TabIndex = 1
        '
        'TableSelectionStep
        '
        Me.Controls.Add(Me.userDatabaseTableSelection)
        Me.Name = "TableSelectionStep"
        Me.Size = New System.Drawing.Size(1120, 443)
        Me.StepDescription = ""
        Me.StepTitle = "Tables"
        Me.Controls.SetChildIndex(Me.userDatabaseTableSelection, 0)
        Me.Controls.SetChildIndex(Me.pnlStepDescription, 0)
        Me.pnlStepDescription.ResumeLayout(False)
        Me.pnlStepDescription.PerformLayout()
        CType(Me.pbxBulp, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
