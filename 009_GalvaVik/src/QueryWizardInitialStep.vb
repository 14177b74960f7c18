''' <summary>
''' Initial step of the query wizard.
''' </summary>
Friend Class QueryWizardInitialStep

    ''' <summary>
    ''' Required for Windows Form Designer support.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

End Class
