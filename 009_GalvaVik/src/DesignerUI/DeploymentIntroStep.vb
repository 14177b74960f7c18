Namespace DesignerUI
Partial Public Class DeploymentIntroStep
    Inherits TSWizards.BaseStep

    ''' <summary>
    ''' Friend, so only this assembly creates it; designer sets NextStep "Step0".
    ''' </summary>
    Friend Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
End Namespace
