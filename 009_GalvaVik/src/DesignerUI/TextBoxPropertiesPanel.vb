Namespace DesignerUI

    Partial Friend Class TextBoxPropertiesPanel

    End Class

End Namespace
