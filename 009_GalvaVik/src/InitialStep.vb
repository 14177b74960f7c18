''' <summary>
''' Its only behaviour is the constructor running InitializeComponent to build the step's controls.
''' </summary>
Friend Class InitialStep

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
