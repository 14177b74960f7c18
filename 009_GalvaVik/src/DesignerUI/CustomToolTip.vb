Namespace DesignerUI
''' <summary>The info tip (InfoTip) under the name the table properties panel declares its tool tips with.</summary>
Friend Class CustomToolTip
    Inherits InfoTip
End Class
End Namespace
