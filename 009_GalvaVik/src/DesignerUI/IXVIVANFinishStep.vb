Namespace DesignerUI
    Partial Friend Class IXVIVANFinishStep

        ''' <summary>
        ''' InitializeComponent follows MyBase.New because it sets up the base step's description
        ''' panel.
        ''' </summary>
        Friend Sub New()
            MyBase.New()

            'This call is required by the Windows Form Designer.
            InitializeComponent()

        End Sub

    End Class
End Namespace
