Option Explicit On
Option Strict Off

Namespace DesignerUI

    Partial Friend Class ChartPropertiesDialog
        Inherits System.Windows.Forms.Form

        'Required by the Windows Form Designer
        Friend components As System.ComponentModel.IContainer

    End Class

End Namespace
