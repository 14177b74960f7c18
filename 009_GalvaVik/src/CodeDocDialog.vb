Friend Class CodeDocDialog

    ''' <summary>
    ''' InitializeComponent is never called, so the about-box controls stay Nothing.
    ''' </summary>
    Friend Sub New(ByVal sqlUser As GalvaVik.DesignerUI.codeTelescopeUserControl)

        InitializeComponentCodeTelescope()
        sqlUser.Dock = DockStyle.Fill
        panel.Controls.Add(sqlUser)              '-- Since Panel is added to form's controls collection, in form's Dispose() method, its Dispose()
        ' method will be called.  So, no risk of memoryleak.

    End Sub


    Private Sub InitializeComponentCodeTelescope()
        Me.Width = 900
        Me.Height = 750
        panel = New Panel()
        panel.Dock = DockStyle.Fill
        Controls.Add(panel)
    End Sub

End Class
