' Holds an update flag, a passthrough value and two property name strings for the literal
' properties panel.
Namespace DesignerUI

    Partial Friend Class LiteralPropertiesPanel

        Friend _isUpdating As Boolean
        Friend _passthroughValue As GalvaVik.Designer.Cdf.PassthroughValue
        Friend Const HtmlEncodeWhiteSpaceProperty As String = "HtmlEncodeWhiteSpace"
        Friend Const AllowWrappingProperty As String = "AllowWrapping"

    End Class

End Namespace
