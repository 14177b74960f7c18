Namespace DesignerUI
Partial Class MenuItemRow
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents pnlContent As System.Windows.Forms.Panel
    Friend WithEvents lblPageName As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents pnlRowSelection As System.Windows.Forms.Panel
    Friend WithEvents chkRowSelection As System.Windows.Forms.CheckBox
    Friend WithEvents lblMenuName As System.Windows.Forms.Label
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.pnlContent = New System.Windows.Forms.Panel
        Me.lblMenuName = New System.Windows.Forms.Label
        Me.chkRowSelection = New System.Windows.Forms.CheckBox
        Me.lblPageName = New System.Windows.Forms.Label
        Me.pnlRowSelection = New System.Windows.Forms.Panel
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.pnlContent.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlContent
        '
        Me.pnlContent.BackColor = System.Drawing.SystemColors.Control
        Me.pnlContent.Controls.Add(Me.lblMenuName)
        Me.pnlContent.Controls.Add(Me.chkRowSelection)
        Me.pnlContent.Controls.Add(Me.lblPageName)
        Me.pnlContent.Controls.Add(Me.pnlRowSelection)
        Me.pnlContent.Location = New System.Drawing.Point(0, 0)
        Me.pnlContent.Name = "pnlContent"
        Me.pnlContent.Size = New System.Drawing.Size(688, 24)
        Me.pnlContent.TabIndex = 1
        '
        'lblMenuName
        '
        Me.lblMenuName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMenuName.ForeColor = System.Drawing.Color.Blue
        Me.lblMenuName.Location = New System.Drawing.Point(24, 4)
        Me.lblMenuName.Name = "lblMenuName"
        Me.lblMenuName.Size = New System.Drawing.Size(184, 13)
        Me.lblMenuName.TabIndex = 10
        Me.lblMenuName.Text = "Label1"
        '
        'chkRowSelection
        '
        Me.chkRowSelection.Location = New System.Drawing.Point(0, 4)
        Me.chkRowSelection.Name = "chkRowSelection"
        Me.chkRowSelection.Size = New System.Drawing.Size(15, 13)
        Me.chkRowSelection.TabIndex = 8
        '
        'lblPageName
        '
        Me.lblPageName.AutoSize = True
        Me.lblPageName.Location = New System.Drawing.Point(208, 5)
        Me.lblPageName.Name = "lblPageName"
        Me.lblPageName.Size = New System.Drawing.Size(64, 16)
        Me.lblPageName.TabIndex = 1
        Me.lblPageName.Text = "Page Name"
        Me.lblPageName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pnlRowSelection
        '
        Me.pnlRowSelection.Location = New System.Drawing.Point(0, 5)
        Me.pnlRowSelection.Name = "pnlRowSelection"
        Me.pnlRowSelection.Size = New System.Drawing.Size(16, 13)
        Me.pnlRowSelection.TabIndex = 7
        '
        'ToolTip1
        '
        Me.ToolTip1.AutomaticDelay = 100
        Me.ToolTip1.AutoPopDelay = 10000
        Me.ToolTip1.InitialDelay = 100
        Me.ToolTip1.ReshowDelay = 20
        '
        'MenuItemRow
        '
        Me.Controls.Add(Me.pnlContent)
        Me.Name = "MenuItemRow"
        Me.Size = New System.Drawing.Size(640, 24)
        Me.pnlContent.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
