Namespace DesignerUI.V

    Partial Class FieldPropertiesDialog
        Inherits System.Windows.Forms.Form

        'Required by the Windows Form Designer
        Private components As System.ComponentModel.IContainer

    End Class

End Namespace
