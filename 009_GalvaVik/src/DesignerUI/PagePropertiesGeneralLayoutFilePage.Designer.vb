Namespace DesignerUI
    Partial Friend Class PagePropertiesGeneralLayoutFilePage
        Inherits System.Windows.Forms.UserControl

        'Form overrides dispose to clean up the component list.
        Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                If Not (Me.components Is Nothing) Then
                    Me.components.Dispose()
                End If
            End If
            MyBase.Dispose(disposing)
        End Sub

        'Required by the Windows Form Designer
        Private components As System.ComponentModel.IContainer

        Friend WithEvents pnlLayoutFilePageArea As System.Windows.Forms.Panel
        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.
        'Do not modify it using the code editor.
        <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            Me.pnlLayoutFilePageArea = New System.Windows.Forms.Panel
            Me.SuspendLayout()
            '
            'pnlLayoutFilePageArea
            '
            Me.pnlLayoutFilePageArea.Dock = System.Windows.Forms.DockStyle.Fill
            Me.pnlLayoutFilePageArea.Location = New System.Drawing.Point(0, 0)
            Me.pnlLayoutFilePageArea.Name = "pnlLayoutFilePageArea"
            Me.pnlLayoutFilePageArea.Size = New System.Drawing.Size(456, 304)
            Me.pnlLayoutFilePageArea.TabIndex = 0
            '
            'PagePropertiesGeneralLayoutFilePage
            '
            Me.Controls.Add(Me.pnlLayoutFilePageArea)
            Me.Name = "PagePropertiesGeneralLayoutFilePage"
            Me.Size = New System.Drawing.Size(456, 304)
            Me.ResumeLayout(False)

        End Sub

    End Class

End Namespace
