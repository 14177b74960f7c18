Namespace DesignerUI
    Partial Class UseStyleBinder

        'UserControl overrides dispose to clean up the component list.
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub

        'Required by the Windows Form Designer
        Private components As System.ComponentModel.IContainer

        Friend WithEvents lblType As System.Windows.Forms.Label
        Friend WithEvents cmbType As System.Windows.Forms.ComboBox
        Friend WithEvents pnlUseContent As System.Windows.Forms.Panel
        Friend WithEvents ButtonStylesPanel1 As GalvaVik.DesignerUI.ButtonStylesPanel
        Friend WithEvents LayoutPanel1 As GalvaVik.DesignerUI.LayoutPanel

        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.  
        'Do not modify it using the code editor.
        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
            Me.lblType = New System.Windows.Forms.Label()
            Me.cmbType = New System.Windows.Forms.ComboBox()
            Me.pnlUseContent = New System.Windows.Forms.Panel()
            Me.LayoutPanel1 = New GalvaVik.DesignerUI.LayoutPanel()
            Me.ButtonStylesPanel1 = New GalvaVik.DesignerUI.ButtonStylesPanel()
            Me.pnlUseContent.SuspendLayout()
            Me.SuspendLayout()
            '
            'lblType
            '
            Me.lblType.Location = New System.Drawing.Point(10, 8)
            Me.lblType.Name = "lblType"
            Me.lblType.Size = New System.Drawing.Size(40, 16)
            Me.lblType.TabIndex = 2
            Me.lblType.Text = "Type:"
            Me.lblType.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            '
            'cmbType
            '
            Me.cmbType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
            Me.cmbType.Location = New System.Drawing.Point(130, 6)
            Me.cmbType.Name = "cmbType"
            Me.cmbType.Size = New System.Drawing.Size(128, 21)
            Me.cmbType.TabIndex = 0
            '
            'pnlUseContent
            '
            Me.pnlUseContent.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.pnlUseContent.Controls.Add(Me.LayoutPanel1)
            Me.pnlUseContent.Controls.Add(Me.ButtonStylesPanel1)
            Me.pnlUseContent.Location = New System.Drawing.Point(-1, 30)
            Me.pnlUseContent.Name = "pnlUseContent"
            Me.pnlUseContent.Size = New System.Drawing.Size(539, 244)
            Me.pnlUseContent.TabIndex = 4
            '
            'LayoutPanel1
            '
            Me.LayoutPanel1.Cursor = System.Windows.Forms.Cursors.IBeam
            Me.LayoutPanel1.Location = New System.Drawing.Point(-2, 159)
            Me.LayoutPanel1.Name = "LayoutPanel1"
            Me.LayoutPanel1.Size = New System.Drawing.Size(532, 78)
            Me.LayoutPanel1.TabIndex = 2
            '
            'ButtonStylesPanel1
            '
            Me.ButtonStylesPanel1.ButtonType = Nothing
            Me.ButtonStylesPanel1.Location = New System.Drawing.Point(0, 0)
            Me.ButtonStylesPanel1.Name = "ButtonStylesPanel1"
            Me.ButtonStylesPanel1.Size = New System.Drawing.Size(533, 160)
            Me.ButtonStylesPanel1.TabIndex = 1
            '
            'UseStyleBinder
            '
            Me.AutoScroll = False
            Me.Controls.Add(Me.pnlUseContent)
            Me.Controls.Add(Me.lblType)
            Me.Controls.Add(Me.cmbType)
            Me.Name = "UseStyleBinder"
            Me.Size = New System.Drawing.Size(538, 272)
            Me.pnlUseContent.ResumeLayout(False)
            Me.ResumeLayout(False)

        End Sub

    End Class
End Namespace
