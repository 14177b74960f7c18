Namespace DesignerUI

    Partial Friend Class ConnectionStringDialog
        Inherits System.Windows.Forms.Form

        Friend WithEvents tbxConnectionString As System.Windows.Forms.TextBox
        Friend WithEvents btnClear As System.Windows.Forms.Button
        Friend WithEvents btnCancel As System.Windows.Forms.Button
        Friend WithEvents btnOK As System.Windows.Forms.Button
        Friend WithEvents lblFormat As System.Windows.Forms.Label
        Friend WithEvents csInfoTip As AAAAAAW
        Friend WithEvents lblFormatExample As System.Windows.Forms.Label
        Friend components As System.ComponentModel.IContainer

    End Class

End Namespace
