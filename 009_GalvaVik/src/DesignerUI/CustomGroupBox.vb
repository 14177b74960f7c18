Namespace DesignerUI
''' <summary>The group box with a header line (ClippedGroupBox) under the name the property panels declare it with.</summary>
Friend Class CustomGroupBox
    Inherits ClippedGroupBox
End Class
End Namespace
