Imports System.Resources
Imports System.Windows.Forms
Imports TSWizards

Namespace DesignerUI
Partial Class CustomizationIntroductionStep
    Inherits CustomizationWizardBaseStep

    Friend WithEvents pnlPictureBox As System.Windows.Forms.Panel
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents pnlHyperLink As System.Windows.Forms.Panel
    Friend WithEvents lblViewOnline As System.Windows.Forms.LinkLabel

    'UserControl overrides Dispose to clean up the component list.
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CustomizationIntroductionStep))
        Me.pnlPictureBox = New System.Windows.Forms.Panel()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.pnlHyperLink = New System.Windows.Forms.Panel()
        Me.lblViewOnline = New System.Windows.Forms.LinkLabel()
        Me.pnlStepDescription.SuspendLayout()
        Me.pnlPictureBox.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlHyperLink.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlStepDescription
        '
        Me.pnlStepDescription.Location = New System.Drawing.Point(24, 0)
        Me.pnlStepDescription.Size = New System.Drawing.Size(424, 16)
        '
        'lblStepDescription
        '
        Me.lblStepDescription.Location = New System.Drawing.Point(8, 0)
        Me.lblStepDescription.Text = "Welcome to the Code Customization Wizard."
        '
        'pnlPictureBox
        '
        Me.pnlPictureBox.Controls.Add(Me.PictureBox1)
        Me.pnlPictureBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlPictureBox.Location = New System.Drawing.Point(0, 0)
        Me.pnlPictureBox.Name = "pnlPictureBox"
        Me.pnlPictureBox.Size = New System.Drawing.Size(648, 384)
        Me.pnlPictureBox.TabIndex = 30
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.SystemColors.Window
        Me.PictureBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(0, 0)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(648, 384)
        Me.PictureBox1.TabIndex = 30
        Me.PictureBox1.TabStop = False
        '
        'pnlHyperLink
        '
        Me.pnlHyperLink.BackColor = System.Drawing.SystemColors.Window
        Me.pnlHyperLink.Controls.Add(Me.lblViewOnline)
        Me.pnlHyperLink.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlHyperLink.Location = New System.Drawing.Point(0, 352)
        Me.pnlHyperLink.Name = "pnlHyperLink"
        Me.pnlHyperLink.Size = New System.Drawing.Size(648, 32)
        Me.pnlHyperLink.TabIndex = 31
        '
        'lblViewOnline
        '
        Me.lblViewOnline.Dock = System.Windows.Forms.DockStyle.Right
        Me.lblViewOnline.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblViewOnline.Location = New System.Drawing.Point(548, 0)
        Me.lblViewOnline.Name = "lblViewOnline"
        Me.lblViewOnline.Size = New System.Drawing.Size(100, 32)
        Me.lblViewOnline.TabIndex = 0
        Me.lblViewOnline.TabStop = True
        Me.lblViewOnline.Text = "View Online..."
        Me.lblViewOnline.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'CustomizationIntroductionStep
        '
        Me.Controls.Add(Me.pnlHyperLink)
        Me.Controls.Add(Me.pnlPictureBox)
        Me.Name = "CustomizationIntroductionStep"
        Me.NextStep = "CustomizationSelectionStep"
        Me.Size = New System.Drawing.Size(648, 384)
        Me.StepDescription = "Welcome to the Code Customization Wizard."
        Me.Controls.SetChildIndex(Me.pnlStepDescription, 0)
        Me.Controls.SetChildIndex(Me.pnlPictureBox, 0)
        Me.Controls.SetChildIndex(Me.pnlHyperLink, 0)
        Me.pnlStepDescription.ResumeLayout(False)
        Me.pnlPictureBox.ResumeLayout(False)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlHyperLink.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
