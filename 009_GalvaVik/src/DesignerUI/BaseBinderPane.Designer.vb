Namespace DesignerUI
Partial Class BaseBinderPane
    Inherits System.Windows.Forms.UserControl

End Class
End Namespace
