Namespace DesignerUI
Partial Class ButtonBinder
    Inherits DesignerUI.TagBinderBase

    'UserControl1 overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not components Is Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents ButtonPropertiesPanel1 As DesignerUI.ButtonPropertiesPanel

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ButtonPropertiesPanel1 = New DesignerUI.ButtonPropertiesPanel()
        Me.SuspendLayout()
        '
        'ButtonPropertiesPanel1
        '
        Me.ButtonPropertiesPanel1.ButtonType = Nothing
        Me.ButtonPropertiesPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ButtonPropertiesPanel1.HashItemTemplateID = Nothing
        Me.ButtonPropertiesPanel1.IsDataValid = False
        Me.ButtonPropertiesPanel1.Location = New System.Drawing.Point(0, 0)
        Me.ButtonPropertiesPanel1.Name = "ButtonPropertiesPanel1"
        Me.ButtonPropertiesPanel1.PassThroughConsumerList = Nothing
        Me.ButtonPropertiesPanel1.Size = New System.Drawing.Size(536, 536)
        Me.ButtonPropertiesPanel1.TabIndex = 7
        '
        'ButtonBinder
        '
        Me.Controls.Add(Me.ButtonPropertiesPanel1)
        Me.Name = "ButtonBinder"
        Me.Size = New System.Drawing.Size(636, 536)
        Me.ResumeLayout(False)

    End Sub


End Class
End Namespace
