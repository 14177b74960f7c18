Namespace DesignerUI
    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Friend Class BlockEditor
        Inherits System.Windows.Forms.UserControl

        Friend Sub New()
            MyBase.New()

            'This call is required by the Windows Form Designer.
            InitializeComponent()

            'The toolbox tabs RefreshTabs puts on TabControl1.
            InitializeTabs()
        End Sub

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
        'TabControl1 and PropertySheet are not placed here: the page's docking manager hosts them
        '(DesignAndPreviewPage.InitializeDockingManager).
        <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            Me.TabControl1 = New ComponentFactory.Krypton.Navigator.KryptonNavigator()
            Me.DataGridEditor1 = New GalvaVik.Designer.CustomDataGrid.DataGridEditor()
            Me.PropertySheet = New GalvaVik.DesignerUI.PropertySheet()
            Me.SuspendLayout()
            '
            'TabControl1
            '
            Me.TabControl1.Location = New System.Drawing.Point(0, 0)
            Me.TabControl1.Name = "TabControl1"
            Me.TabControl1.Size = New System.Drawing.Size(260, 528)
            Me.TabControl1.TabIndex = 1
            '
            'DataGridEditor1
            '
            Me.DataGridEditor1.Dock = System.Windows.Forms.DockStyle.Fill
            Me.DataGridEditor1.Location = New System.Drawing.Point(0, 0)
            Me.DataGridEditor1.Name = "DataGridEditor1"
            Me.DataGridEditor1.Size = New System.Drawing.Size(760, 528)
            Me.DataGridEditor1.TabIndex = 0
            '
            'PropertySheet
            '
            Me.PropertySheet.Location = New System.Drawing.Point(0, 0)
            Me.PropertySheet.Name = "PropertySheet"
            Me.PropertySheet.Size = New System.Drawing.Size(260, 528)
            Me.PropertySheet.TabIndex = 2
            '
            'BlockEditor
            '
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.Controls.Add(Me.DataGridEditor1)
            Me.Dock = System.Windows.Forms.DockStyle.Fill
            Me.Name = "BlockEditor"
            Me.Size = New System.Drawing.Size(760, 528)
            Me.ResumeLayout(False)

        End Sub

    End Class
End Namespace
