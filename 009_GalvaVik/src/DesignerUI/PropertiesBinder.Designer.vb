Imports System.Windows.Forms

Namespace DesignerUI
Partial Class PropertiesBinder
    Inherits GalvaVik.DesignerUI.BaseBinderPane

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PropertiesBinder))
        Me.pnlProperties = New System.Windows.Forms.Panel
        Me.LinkLblHelp = New System.Windows.Forms.LinkLabel
        Me.lblValueCol = New System.Windows.Forms.Label
        Me.lblTypeCol = New System.Windows.Forms.Label
        Me.lblNameCol = New System.Windows.Forms.Label
        Me.pnlInactive = New System.Windows.Forms.Panel
        Me.lblTagUnbindable = New System.Windows.Forms.Label
        Me.lblTagHasNoProperties = New System.Windows.Forms.Label
        Me.lblInfoHeader = New System.Windows.Forms.Label
        Me.pnlHeader = New System.Windows.Forms.Panel
        Me.pnlProperties.SuspendLayout()
        Me.pnlInactive.SuspendLayout()
        Me.pnlHeader.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlProperties
        '
        Me.pnlProperties.AutoScroll = True
        Me.pnlProperties.AutoScrollMinSize = New System.Drawing.Size(450, 50)
        Me.pnlProperties.Controls.Add(Me.LinkLblHelp)
        Me.pnlProperties.Controls.Add(Me.lblValueCol)
        Me.pnlProperties.Controls.Add(Me.lblTypeCol)
        Me.pnlProperties.Controls.Add(Me.lblNameCol)
        Me.pnlProperties.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlProperties.Location = New System.Drawing.Point(0, 32)
        Me.pnlProperties.Name = "pnlProperties"
        Me.pnlProperties.Padding = New System.Windows.Forms.Padding(0, 20, 0, 0)
        Me.pnlProperties.Size = New System.Drawing.Size(600, 352)
        Me.pnlProperties.TabIndex = 5
        '
        'LinkLblHelp
        '
        Me.LinkLblHelp.AutoSize = True
        Me.LinkLblHelp.Location = New System.Drawing.Point(91, 0)
        Me.LinkLblHelp.Name = "LinkLblHelp"
        Me.LinkLblHelp.Size = New System.Drawing.Size(70, 13)
        Me.LinkLblHelp.TabIndex = 5
        Me.LinkLblHelp.TabStop = True
        Me.LinkLblHelp.Text = "Property list..."
        '
        'lblValueCol
        '
        Me.lblValueCol.Location = New System.Drawing.Point(252, 0)
        Me.lblValueCol.Name = "lblValueCol"
        Me.lblValueCol.Size = New System.Drawing.Size(40, 16)
        Me.lblValueCol.TabIndex = 3
        Me.lblValueCol.Text = "Value:"
        '
        'lblTypeCol
        '
        Me.lblTypeCol.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTypeCol.Location = New System.Drawing.Point(484, 0)
        Me.lblTypeCol.Name = "lblTypeCol"
        Me.lblTypeCol.Size = New System.Drawing.Size(40, 16)
        Me.lblTypeCol.TabIndex = 4
        Me.lblTypeCol.Text = "Type:"
        '
        'lblNameCol
        '
        Me.lblNameCol.Location = New System.Drawing.Point(28, 0)
        Me.lblNameCol.Name = "lblNameCol"
        Me.lblNameCol.Size = New System.Drawing.Size(62, 16)
        Me.lblNameCol.TabIndex = 2
        Me.lblNameCol.Text = "Property:"
        '
        'pnlInactive
        '
        Me.pnlInactive.AutoScroll = True
        Me.pnlInactive.AutoScrollMinSize = New System.Drawing.Size(450, 50)
        Me.pnlInactive.Controls.Add(Me.lblTagUnbindable)
        Me.pnlInactive.Controls.Add(Me.lblTagHasNoProperties)
        Me.pnlInactive.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlInactive.Location = New System.Drawing.Point(0, 32)
        Me.pnlInactive.Name = "pnlInactive"
        Me.pnlInactive.Padding = New System.Windows.Forms.Padding(0, 20, 0, 0)
        Me.pnlInactive.Size = New System.Drawing.Size(600, 352)
        Me.pnlInactive.TabIndex = 5
        '
        'lblTagUnbindable
        '
        Me.lblTagUnbindable.AutoSize = True
        Me.lblTagUnbindable.Location = New System.Drawing.Point(16, 16)
        Me.lblTagUnbindable.Name = "lblTagUnbindable"
        Me.lblTagUnbindable.Size = New System.Drawing.Size(132, 13)
        Me.lblTagUnbindable.TabIndex = 6
        Me.lblTagUnbindable.Text = "This tag cannot be bound."
        Me.lblTagUnbindable.Visible = False
        '
        'lblTagHasNoProperties
        '
        Me.lblTagHasNoProperties.AutoSize = True
        Me.lblTagHasNoProperties.Location = New System.Drawing.Point(16, 16)
        Me.lblTagHasNoProperties.Name = "lblTagHasNoProperties"
        Me.lblTagHasNoProperties.Size = New System.Drawing.Size(169, 13)
        Me.lblTagHasNoProperties.TabIndex = 5
        Me.lblTagHasNoProperties.Text = "This tag has no settable attributes."
        '
        'lblInfoHeader
        '
        Me.lblInfoHeader.AutoSize = True
        Me.lblInfoHeader.Location = New System.Drawing.Point(16, 8)
        Me.lblInfoHeader.Name = "lblInfoHeader"
        Me.lblInfoHeader.Size = New System.Drawing.Size(350, 13)
        Me.lblInfoHeader.TabIndex = 0
        Me.lblInfoHeader.Text = "Properties are used to set server control properties in the generated code."
        '
        'pnlHeader
        '
        Me.pnlHeader.BackColor = System.Drawing.SystemColors.Control
        Me.pnlHeader.Controls.Add(Me.lblInfoHeader)
        Me.pnlHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlHeader.Location = New System.Drawing.Point(0, 0)
        Me.pnlHeader.Name = "pnlHeader"
        Me.pnlHeader.Size = New System.Drawing.Size(600, 32)
        Me.pnlHeader.TabIndex = 1
        '
        'PropertiesBinder
        '
        Me.Controls.Add(Me.pnlProperties)
        Me.Controls.Add(Me.pnlInactive)
        Me.Controls.Add(Me.pnlHeader)
        Me.Name = "PropertiesBinder"
        Me.Size = New System.Drawing.Size(600, 384)
        Me.pnlProperties.ResumeLayout(False)
        Me.pnlProperties.PerformLayout()
        Me.pnlInactive.ResumeLayout(False)
        Me.pnlInactive.PerformLayout()
        Me.pnlHeader.ResumeLayout(False)
        Me.pnlHeader.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents lblInfoHeader As System.Windows.Forms.Label
    Friend WithEvents lblNameCol As System.Windows.Forms.Label
    Friend WithEvents lblValueCol As System.Windows.Forms.Label
    Friend WithEvents lblTypeCol As System.Windows.Forms.Label
    Friend WithEvents pnlProperties As System.Windows.Forms.Panel
    Friend WithEvents pnlInactive As System.Windows.Forms.Panel
    Friend WithEvents pnlHeader As System.Windows.Forms.Panel
    Friend WithEvents lblTagHasNoProperties As System.Windows.Forms.Label
    Friend WithEvents lblTagUnbindable As System.Windows.Forms.Label
    Friend WithEvents LinkLblHelp As System.Windows.Forms.LinkLabel
End Class
End Namespace
