' Supplies the "GEN" constant, which is also how AAAAW.GENERATED_PREFIX begins.
Namespace DesignerUI
Friend Class AAAAAk

#Region "Constants"

    Friend Const GEN_PREFIX As String = "GEN"

#End Region

End Class

End Namespace
