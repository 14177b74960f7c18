Namespace DesignerUI
    Partial Class VPKPromptDialog
        Inherits System.Windows.Forms.Form

        Friend WithEvents PageBuilderOrderedFieldSelector1 As PageBuilderOrderedFieldSelector
        Friend WithEvents btnCancel As System.Windows.Forms.Button
        Friend WithEvents btnOK As System.Windows.Forms.Button

        'Form overrides dispose to clean up the component list.
        Protected Overrides Overloads Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                If Not components Is Nothing Then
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
        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
            Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(VPKPromptDialog))
            Me.PageBuilderOrderedFieldSelector1 = New PageBuilderOrderedFieldSelector
            Me.btnCancel = New System.Windows.Forms.Button
            Me.btnOK = New System.Windows.Forms.Button
            Me.SuspendLayout()
            '
            'PageBuilderOrderedFieldSelector1
            '
            Me.PageBuilderOrderedFieldSelector1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                        Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
            Me.PageBuilderOrderedFieldSelector1.Location = New System.Drawing.Point(0, 0)
            Me.PageBuilderOrderedFieldSelector1.Name = "PageBuilderOrderedFieldSelector1"
            Me.PageBuilderOrderedFieldSelector1.Size = New System.Drawing.Size(496, 160)
            Me.PageBuilderOrderedFieldSelector1.TabIndex = 0
            '
            'btnCancel
            '
            Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
            Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
            Me.btnCancel.Location = New System.Drawing.Point(240, 160)
            Me.btnCancel.Name = "btnCancel"
            Me.btnCancel.TabIndex = 24
            Me.btnCancel.Text = "Cancel"
            '
            'btnOK
            '
            Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
            Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System
            Me.btnOK.Location = New System.Drawing.Point(152, 160)
            Me.btnOK.Name = "btnOK"
            Me.btnOK.TabIndex = 23
            Me.btnOK.Text = "OK"
            '
            'VPKPromptDialog
            '
            Me.AcceptButton = Me.btnOK
            Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
            Me.CancelButton = Me.btnCancel
            Me.ClientSize = New System.Drawing.Size(496, 190)
            Me.Controls.Add(Me.btnCancel)
            Me.Controls.Add(Me.btnOK)
            Me.Controls.Add(Me.PageBuilderOrderedFieldSelector1)
            Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.Name = "VPKPromptDialog"
            Me.ShowInTaskbar = False
            Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
            Me.Text = "Select Virtual Primary Key"
            Me.ResumeLayout(False)

        End Sub

    End Class
End Namespace
