Friend Class ContactTechnicalSupport

    Friend Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    ''' <summary>
    ''' Reuses the Help menu's technical support action instead of opening a target itself.
    ''' </summary>
    Private Sub lnkSupport_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkSupport.LinkClicked
        GalvaVik.DesignerUI.HelpMenuHandler.TechnicalSupport()
    End Sub

End Class
