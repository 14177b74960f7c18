Namespace DesignerUI
''' <summary>The info tip (InfoTip) under the name the pages security dialog declares its tips with.</summary>
Friend Class csInfoTip
    Inherits InfoTip
End Class
End Namespace
