' Sets up the page builder wizard's final step, enabling Finish and disabling Next once the
' designer-built controls exist.
Imports System.Windows.Forms

Imports GalvaVik.Designer.ScrollableDataGrid
Imports GalvaVik.Logging

Namespace DesignerUI
Class PageBuilderWizardFinishStep
    Inherits PageBuilderBaseWizardStep

    Friend Sub New()
        MyBase.New()

        InitializeComponent()
        Me.CurrentWizard.FinishEnabled = True
        Me.CurrentWizard.NextEnabled = False
    End Sub

End Class
End Namespace
