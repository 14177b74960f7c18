Namespace DesignerUI
Partial Class ButtonStyleBinder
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

    Friend WithEvents ButtonStylesPanel1 As DesignerUI.ButtonStylesPanel

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ButtonStylesPanel1 = New DesignerUI.ButtonStylesPanel()
        Me.SuspendLayout()
        '
        'ButtonStylesPanel1
        '
        Me.ButtonStylesPanel1.ButtonType = Nothing
        Me.ButtonStylesPanel1.Location = New System.Drawing.Point(0, 0)
        Me.ButtonStylesPanel1.Name = "ButtonStylesPanel1"
        Me.ButtonStylesPanel1.Size = New System.Drawing.Size(488, 200)
        Me.ButtonStylesPanel1.TabIndex = 0
        '
        'ButtonStyleBinder
        '
        Me.AutoScroll = False
        Me.Controls.Add(Me.ButtonStylesPanel1)
        Me.Name = "ButtonStyleBinder"
        Me.Size = New System.Drawing.Size(488, 180)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
