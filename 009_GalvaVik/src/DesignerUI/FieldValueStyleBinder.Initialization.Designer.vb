Namespace DesignerUI
Partial Class FieldValueStyleBinder
    Inherits TagBinderBase

End Class
End Namespace
