Namespace DesignerUI

    Partial Friend Class ComponentBindingFileControl
        Inherits System.Windows.Forms.UserControl

        Friend components As System.ComponentModel.IContainer
        Friend WithEvents pnlComponenBindingFileArea As System.Windows.Forms.Panel
        Friend WithEvents lblFilename As System.Windows.Forms.Label
        Friend WithEvents lblModifiedDate As System.Windows.Forms.Label
        Friend WithEvents tbxModifiedDate As System.Windows.Forms.TextBox
        Friend WithEvents btnBind As Genghis.Windows.Forms.ThemedButton
        Friend WithEvents tbxFile As System.Windows.Forms.TextBox

    End Class

End Namespace
