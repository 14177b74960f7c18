Namespace DesignerUI

    Partial Friend Class PropertiesBinderRow

        Inherits System.Windows.Forms.UserControl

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

        Friend WithEvents tbxName As System.Windows.Forms.TextBox
        Friend WithEvents tbxValue As System.Windows.Forms.TextBox
        Friend WithEvents cmbType As System.Windows.Forms.ComboBox
        Friend WithEvents btnDelete As System.Windows.Forms.Button
        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.  
        'Do not modify it using the code editor.
        <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(PropertiesBinderRow))
            Me.tbxName = New System.Windows.Forms.TextBox
            Me.tbxValue = New System.Windows.Forms.TextBox
            Me.cmbType = New System.Windows.Forms.ComboBox
            Me.btnDelete = New System.Windows.Forms.Button
            Me.SuspendLayout()
            '
            'tbxName
            '
            Me.tbxName.Location = New System.Drawing.Point(28, 1)
            Me.tbxName.Name = "tbxName"
            Me.tbxName.Size = New System.Drawing.Size(220, 20)
            Me.tbxName.TabIndex = 2
            Me.tbxName.Text = ""
            '
            'tbxValue
            '
            Me.tbxValue.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.tbxValue.Location = New System.Drawing.Point(252, 1)
            Me.tbxValue.Name = "tbxValue"
            Me.tbxValue.Size = New System.Drawing.Size(68, 20)
            Me.tbxValue.TabIndex = 3
            Me.tbxValue.Text = ""
            '
            'cmbType
            '
            Me.cmbType.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.cmbType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
            Me.cmbType.Items.AddRange(New Object() {"HTML Encoded", "Unencoded", "Resource Key"})
            Me.cmbType.Location = New System.Drawing.Point(324, 1)
            Me.cmbType.Name = "cmbType"
            Me.cmbType.Size = New System.Drawing.Size(112, 21)
            Me.cmbType.TabIndex = 4
            '
            'btnDelete
            '
            Me.btnDelete.Image = CType(resources.GetObject("btnDelete.Image"), System.Drawing.Image)
            Me.btnDelete.Location = New System.Drawing.Point(4, 1)
            Me.btnDelete.Name = "btnDelete"
            Me.btnDelete.Size = New System.Drawing.Size(20, 20)
            Me.btnDelete.TabIndex = 1
            '
            'PropertiesBinderRow
            '
            Me.Controls.Add(Me.btnDelete)
            Me.Controls.Add(Me.cmbType)
            Me.Controls.Add(Me.tbxValue)
            Me.Controls.Add(Me.tbxName)
            Me.Name = "PropertiesBinderRow"
            Me.Size = New System.Drawing.Size(440, 24)
            Me.ResumeLayout(False)

        End Sub
   
    End Class

End Namespace
