Namespace DesignerUI
''' <summary>The info tip (InfoTip) under the obfuscated name the property panels and dialogs declare their tips with.</summary>
Friend Class AAAAAAW
    Inherits InfoTip
End Class
End Namespace
