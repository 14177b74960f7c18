Namespace DesignerUI
Partial Class StyleStep
    Inherits GalvaVik.DesignerUI.PageBuilderBaseWizardStep

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents pnlTableButtons As System.Windows.Forms.Panel

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.pnlTableButtons = New System.Windows.Forms.Panel
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.styleFromLbl = New System.Windows.Forms.Label
        Me.PropertySheet = New GalvaVik.Designer.PropertyGridControl
        Me.pnlStepDescription.SuspendLayout()
        Me.pnlTableButtons.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlStepDescription
        '
        Me.pnlStepDescription.Location = New System.Drawing.Point(0, 0)
        Me.pnlStepDescription.Size = New System.Drawing.Size(520, 29)
        '
        'lblStepDescription
        '
        Me.lblStepDescription.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStepDescription.Size = New System.Drawing.Size(247, 25)
        Me.lblStepDescription.Text = "Select the features to include in this panel"
        '
        'pnlTableButtons
        '
        Me.pnlTableButtons.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlTableButtons.Controls.Add(Me.PropertySheet)
        Me.pnlTableButtons.Location = New System.Drawing.Point(0, 30)
        Me.pnlTableButtons.Name = "pnlTableButtons"
        Me.pnlTableButtons.Size = New System.Drawing.Size(560, 391)
        Me.pnlTableButtons.TabIndex = 5
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.styleFromLbl)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 361)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(560, 30)
        Me.Panel1.TabIndex = 1
        '
        'styleFromLbl
        '
        Me.styleFromLbl.AutoSize = True
        Me.styleFromLbl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.styleFromLbl.Location = New System.Drawing.Point(0, 0)
        Me.styleFromLbl.Name = "styleFromLbl"
        Me.styleFromLbl.Size = New System.Drawing.Size(0, 13)
        Me.styleFromLbl.TabIndex = 0
        '
        'PropertySheet
        '
        Me.PropertySheet.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PropertySheet.LeftColumnWidthRatio = 0.5! 'Note: Setting it less than 0.45 causes a weird UI issue with OptionGroup property values.
        Me.PropertySheet.Location = New System.Drawing.Point(0, 3)
        Me.PropertySheet.Name = "PropertySheet"
        Me.PropertySheet.PropertySort = System.Windows.Forms.PropertySort.NoSort
        Me.PropertySheet.Size = New System.Drawing.Size(557, 380)
        Me.PropertySheet.TabIndex = 0
        Me.PropertySheet.ToolbarVisible = False
        '
        'StyleStep
        '
        Me.Controls.Add(Me.pnlTableButtons)
        Me.Name = "StyleStep"
        Me.NextStep = "MasterDetailStep"
        Me.PreviousStep = "QueryStep"
        Me.Size = New System.Drawing.Size(560, 413)
        Me.StepDescription = "Select the features to include in this panel"
        Me.StepTitle = "Buttons"
        Me.Controls.SetChildIndex(Me.pnlStepDescription, 0)
        Me.Controls.SetChildIndex(Me.pnlTableButtons, 0)
        Me.pnlStepDescription.ResumeLayout(False)
        Me.pnlTableButtons.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PropertySheet As GalvaVik.Designer.PropertyGridControl
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents styleFromLbl As System.Windows.Forms.Label
End Class
End Namespace
