Option Strict Off
Option Explicit On
Namespace DesignerUI
Partial Class TypeStep
    Inherits GalvaVik.DesignerUI.PageBuilderBaseWizardStep

    'Required by the Wizard Form Designer
    Private components As System.ComponentModel.IContainer

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not components Is Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents pbxThumbnail As System.Windows.Forms.PictureBox
    Friend WithEvents lblPrimaryKey As System.Windows.Forms.Label
    Friend WithEvents btnPrimaryKey As System.Windows.Forms.Button
    Friend WithEvents trPanelTypes As System.Windows.Forms.TreeView

    'NOTE: The following procedure is required by the Wizard Form Designer
    'It can be modified using the Wizard Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.trPanelTypes = New System.Windows.Forms.TreeView()
        Me.pbxThumbnail = New System.Windows.Forms.PictureBox()
        Me.lblPrimaryKey = New System.Windows.Forms.Label()
        Me.btnPrimaryKey = New System.Windows.Forms.Button()
        Me.pnlStepDescription.SuspendLayout()
        CType(Me.pbxThumbnail, System.ComponentModel.ISupportInitialize).BeginInit()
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
        '
        'lblStepDescription
        '
        Me.lblStepDescription.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStepDescription.Size = New System.Drawing.Size(247, 25)
        Me.lblStepDescription.Text = "Select a panel type"
        '
        'trPanelTypes
        '
        Me.trPanelTypes.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.trPanelTypes.Location = New System.Drawing.Point(12, 30)
        Me.trPanelTypes.Name = "trPanelTypes"
        Me.trPanelTypes.Size = New System.Drawing.Size(284, 407)
        Me.trPanelTypes.TabIndex = 1
        '
        'pbxThumbnail
        '
        Me.pbxThumbnail.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pbxThumbnail.Location = New System.Drawing.Point(308, 30)
        Me.pbxThumbnail.Name = "pbxThumbnail"
        Me.pbxThumbnail.Size = New System.Drawing.Size(387, 407)
        Me.pbxThumbnail.TabIndex = 26
        Me.pbxThumbnail.TabStop = False
        '
        'lblPrimaryKey
        '
        Me.lblPrimaryKey.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblPrimaryKey.AutoSize = True
        Me.lblPrimaryKey.Location = New System.Drawing.Point(12, 431)
        Me.lblPrimaryKey.Name = "lblPrimaryKey"
        Me.lblPrimaryKey.Size = New System.Drawing.Size(257, 13)
        Me.lblPrimaryKey.TabIndex = 27
        Me.lblPrimaryKey.Text = "** Panel type requires creation of a virtual primary key"
        Me.lblPrimaryKey.Visible = False
        '
        'btnPrimaryKey
        '
        Me.btnPrimaryKey.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnPrimaryKey.Location = New System.Drawing.Point(301, 427)
        Me.btnPrimaryKey.Name = "btnPrimaryKey"
        Me.btnPrimaryKey.Size = New System.Drawing.Size(160, 23)
        Me.btnPrimaryKey.TabIndex = 28
        Me.btnPrimaryKey.Text = "Create Virtual &Primary Key..."
        Me.btnPrimaryKey.UseVisualStyleBackColor = True
        Me.btnPrimaryKey.Visible = False
        '
        'TypeStep
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.Controls.Add(Me.trPanelTypes)
        Me.Controls.Add(Me.btnPrimaryKey)
        Me.Controls.Add(Me.lblPrimaryKey)
        Me.Controls.Add(Me.pbxThumbnail)
        Me.Name = "TypeStep"
        Me.NextStep = "StyleStep"
        Me.Size = New System.Drawing.Size(622, 451)
        Me.StepDescription = "Select a panel type"
        Me.StepTitle = "Type"
        Me.Controls.SetChildIndex(Me.trPanelTypes, 1)
        Me.Controls.SetChildIndex(Me.pnlStepDescription, 2)
        Me.Controls.SetChildIndex(Me.pbxThumbnail, 3)
        Me.Controls.SetChildIndex(Me.lblPrimaryKey, 4)
        Me.Controls.SetChildIndex(Me.btnPrimaryKey, 5)
        Me.pnlStepDescription.ResumeLayout(False)
        CType(Me.pbxThumbnail, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
End Namespace
