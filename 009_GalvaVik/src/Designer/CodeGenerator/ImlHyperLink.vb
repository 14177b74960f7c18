' Renders a HyperLink with the base component's rendering unchanged. Only the control type is set.
Namespace Designer.CodeGenerator
Friend Class ImlHyperLink
    Inherits ImlBaseComponent

    Friend Sub New()
        MyBase.New()
        Me.BaseClassType = "HyperLink"
    End Sub

End Class
End Namespace
