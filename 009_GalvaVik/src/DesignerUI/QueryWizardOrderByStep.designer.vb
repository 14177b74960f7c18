Namespace DesignerUI
Partial Class QueryWizardOrderByStep

End Class

End Namespace
