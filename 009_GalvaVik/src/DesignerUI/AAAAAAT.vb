Namespace DesignerUI
''' <summary>The group box with a header line (ClippedGroupBox) under the obfuscated name the property panels declare it with.</summary>
Friend Class AAAAAAT
    Inherits ClippedGroupBox
End Class
End Namespace
