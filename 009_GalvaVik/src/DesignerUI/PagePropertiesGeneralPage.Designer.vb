Namespace DesignerUI
    Partial Class PagePropertiesGeneralPage
        Inherits System.Windows.Forms.UserControl

        'UserControl overrides dispose to clean up the component list.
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

        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.  
        'Do not modify it using the code editor.
        Friend WithEvents pnlShortcutToWebPage As ShortcutToWebPagePage
        Friend WithEvents pnlPagePropertiesGeneralArea As System.Windows.Forms.Panel
        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
            Me.pnlPagePropertiesGeneralArea = New System.Windows.Forms.Panel()
            Me.SuspendLayout()
            '
            'pnlPagePropertiesGeneralArea
            '
            Me.pnlPagePropertiesGeneralArea.Dock = System.Windows.Forms.DockStyle.Fill
            Me.pnlPagePropertiesGeneralArea.DockPadding.Top = 6
            Me.pnlPagePropertiesGeneralArea.Location = New System.Drawing.Point(0, 0)
            Me.pnlPagePropertiesGeneralArea.Name = "pnlPagePropertiesGeneralArea"
            Me.pnlPagePropertiesGeneralArea.Size = New System.Drawing.Size(24, 24)
            Me.pnlPagePropertiesGeneralArea.TabIndex = 2
            '
            'PagePropertiesGeneralPage
            '
            Me.Controls.Add(Me.pnlPagePropertiesGeneralArea)
            Me.Name = "PagePropertiesGeneralPage"
            Me.Size = New System.Drawing.Size(24, 24)
            Me.ResumeLayout(False)

        End Sub

    End Class
End Namespace
