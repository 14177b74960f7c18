Namespace DesignerUI
Partial Class FieldSettingsForm
    Inherits System.Windows.Forms.Form

    Friend components As System.ComponentModel.IContainer

End Class
End Namespace
