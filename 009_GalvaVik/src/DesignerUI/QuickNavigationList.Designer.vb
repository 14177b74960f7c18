Namespace DesignerUI
Partial Class QuickNavigationList
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents tbxSelectedItem As System.Windows.Forms.TextBox
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(QuickNavigationList))
        Me.tbxSelectedItem = New System.Windows.Forms.TextBox()
        Me.btnDropDown = New System.Windows.Forms.Button()
        Me.trvCurrentTree = New System.Windows.Forms.TreeView()
        Me.lnkWhatsThis = New System.Windows.Forms.LinkLabel()
        Me.SuspendLayout()
        '
        'tbxSelectedItem
        '
        Me.tbxSelectedItem.BackColor = System.Drawing.SystemColors.Window
        Me.tbxSelectedItem.Location = New System.Drawing.Point(0, 2)
        Me.tbxSelectedItem.Name = "tbxSelectedItem"
        Me.tbxSelectedItem.ReadOnly = True
        Me.tbxSelectedItem.Size = New System.Drawing.Size(178, 20)
        Me.tbxSelectedItem.TabIndex = 0
        Me.tbxSelectedItem.TextAlign = System.Windows.Forms.HorizontalAlignment.Left
        '
        'btnDropDown
        '
        Me.btnDropDown.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDropDown.Image = CType(resources.GetObject("btnDropDown.Image"), System.Drawing.Image)
        Me.btnDropDown.Location = New System.Drawing.Point(180, 2)
        Me.btnDropDown.Name = "btnDropDown"
        Me.btnDropDown.Size = New System.Drawing.Size(20, 21)
        Me.btnDropDown.TabIndex = 1
        Me.btnDropDown.UseVisualStyleBackColor = True
        '
        'lnkWhatsThis
        '
        Me.lnkWhatsThis.Location = New System.Drawing.Point(202, 2)
        Me.lnkWhatsThis.Name = "lnkWhatsThis"
        Me.lnkWhatsThis.Size = New System.Drawing.Size(92, 21)
        Me.lnkWhatsThis.TabIndex = 2
        Me.lnkWhatsThis.TabStop = True
        Me.lnkWhatsThis.Text = "What's This"
        Me.lnkWhatsThis.Visible = False
        '
        'trvCurrentTree
        '
        Me.trvCurrentTree.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.trvCurrentTree.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.trvCurrentTree.Location = New System.Drawing.Point(0, 23)
        Me.trvCurrentTree.Name = "trvCurrentTree"
        Me.trvCurrentTree.TabIndex = 2
        Me.trvCurrentTree.Visible = False
        '
        'QuickNavigationList
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.CausesValidation = False
        Me.Controls.Add(Me.trvCurrentTree)
        Me.Controls.Add(Me.btnDropDown)
        Me.Controls.Add(Me.tbxSelectedItem)
        Me.Controls.Add(Me.lnkWhatsThis)
        Me.Name = "QuickNavigationList"
        Me.Size = New System.Drawing.Size(200, 400)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents btnDropDown As System.Windows.Forms.Button
    Friend WithEvents trvCurrentTree As System.Windows.Forms.TreeView
    Friend WithEvents lnkWhatsThis As System.Windows.Forms.LinkLabel

End Class
End Namespace
