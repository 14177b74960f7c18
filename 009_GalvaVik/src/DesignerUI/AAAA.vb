' Holds one reference, the ero field of type AAAB, and no behaviour.
Namespace DesignerUI
Friend Class AAAA

    Friend ero As AAAB

End Class
End Namespace
