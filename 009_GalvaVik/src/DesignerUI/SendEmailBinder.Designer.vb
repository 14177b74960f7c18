Namespace DesignerUI
Partial Class SendEmailBinder
    Inherits TagBinderBase

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ButtonPropertiesPanel1 = New GalvaVik.DesignerUI.ButtonPropertiesPanel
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
        'SendEmailBinder
        '
        Me.Controls.Add(Me.ButtonPropertiesPanel1)
        Me.Name = "SendEmailBinder"
        Me.Size = New System.Drawing.Size(636, 536)
        Me.ResumeLayout(False)
        Me.ButtonPropertiesPanel1.SendEmailActionClick()
    End Sub
    Friend WithEvents ButtonPropertiesPanel1 As ButtonPropertiesPanel
End Class
End Namespace
