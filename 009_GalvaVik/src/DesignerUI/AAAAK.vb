' A form keeping an AAN reference per instance and one Shared _s_clicked_yes value.
Namespace DesignerUI
Partial Friend Class AAAAK
    Inherits System.Windows.Forms.Form
    Friend _application As GalvaVik.Designer.AAN
    Friend Shared _s_clicked_yes As X

End Class
End Namespace
