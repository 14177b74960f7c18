' Declares an empty wizard step whose behavior comes from PageBuilderBaseWizardStep.
Imports GalvaVik.Designer
Namespace DesignerUI
Friend Class InitialStep
        Inherits PageBuilderBaseWizardStep

    Public Sub New()
    End Sub

End Class
End Namespace
