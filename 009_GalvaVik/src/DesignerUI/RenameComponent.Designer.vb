Namespace DesignerUI
Partial Friend Class RenameComponent
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    Friend WithEvents lblOldName As System.Windows.Forms.Label
    Friend WithEvents lblOldNameValue As System.Windows.Forms.Label
    Friend WithEvents lblNewName As System.Windows.Forms.Label
    Friend WithEvents txtNewNameValue As System.Windows.Forms.TextBox
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents lblWarning As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(RenameComponent))
        Me.lblOldName = New System.Windows.Forms.Label
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.lblOldNameValue = New System.Windows.Forms.Label
        Me.lblNewName = New System.Windows.Forms.Label
        Me.txtNewNameValue = New System.Windows.Forms.TextBox
        Me.lblWarning = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'lblOldName
        '
        Me.lblOldName.Location = New System.Drawing.Point(14, 64)
        Me.lblOldName.Name = "lblOldName"
        Me.lblOldName.Size = New System.Drawing.Size(82, 16)
        Me.lblOldName.TabIndex = 0
        Me.lblOldName.Text = "Current name:"
        '
        'btnOK
        '
        Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOK.Location = New System.Drawing.Point(216, 120)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.TabIndex = 3
        Me.btnOK.Text = "OK"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(296, 120)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.TabIndex = 4
        Me.btnCancel.Text = "Cancel"
        '
        'lblOldNameValue
        '
        Me.lblOldNameValue.Location = New System.Drawing.Point(96, 64)
        Me.lblOldNameValue.Name = "lblOldNameValue"
        Me.lblOldNameValue.Size = New System.Drawing.Size(280, 16)
        Me.lblOldNameValue.TabIndex = 3
        Me.lblOldNameValue.Text = "Old Name"
        '
        'lblNewName
        '
        Me.lblNewName.Location = New System.Drawing.Point(14, 90)
        Me.lblNewName.Name = "lblNewName"
        Me.lblNewName.Size = New System.Drawing.Size(64, 16)
        Me.lblNewName.TabIndex = 1
        Me.lblNewName.Text = "New name:"
        '
        'txtNewNameValue
        '
        Me.txtNewNameValue.Location = New System.Drawing.Point(96, 88)
        Me.txtNewNameValue.Name = "txtNewNameValue"
        Me.txtNewNameValue.Size = New System.Drawing.Size(280, 20)
        Me.txtNewNameValue.TabIndex = 2
        Me.txtNewNameValue.Text = ""
        '
        'lblWarning
        '
        Me.lblWarning.Location = New System.Drawing.Point(14, 8)
        Me.lblWarning.Name = "lblWarning"
        Me.lblWarning.Size = New System.Drawing.Size(362, 48)
        Me.lblWarning.TabIndex = 6
        Me.lblWarning.Text = "Warning: Renaming a control will cause code customizations referencing the contro" & _
            "l to break.  You must manually update these code customizations for your applica" & _
            "tion to compile properly."
        '
        'RenameComponent
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(386, 148)
        Me.Controls.Add(Me.lblWarning)
        Me.Controls.Add(Me.txtNewNameValue)
        Me.Controls.Add(Me.lblNewName)
        Me.Controls.Add(Me.lblOldNameValue)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.lblOldName)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "RenameComponent"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Rename "
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
