Namespace DesignerUI

    Partial Friend Class RoleStoreConnectionDialog
        Inherits System.Windows.Forms.Form

        Friend WithEvents tbxRoleStoreStringName As System.Windows.Forms.TextBox
        Friend WithEvents lblConnectionString As System.Windows.Forms.Label
        Friend WithEvents tbxConnectionString As System.Windows.Forms.TextBox
        Friend WithEvents btnClear As System.Windows.Forms.Button
        Friend WithEvents btnCancel As System.Windows.Forms.Button
        Friend WithEvents btnOK As System.Windows.Forms.Button
        Friend WithEvents lblExample1 As System.Windows.Forms.Label
        Friend WithEvents lblExample1Explanation As System.Windows.Forms.Label
        Friend WithEvents lblExample2Explanation As System.Windows.Forms.Label
        Friend WithEvents lblExample2 As System.Windows.Forms.Label
        Friend WithEvents roleInfoTipRolesConnectionString As AAAAAAW
        Friend WithEvents rbtnFileBasedStore As System.Windows.Forms.RadioButton
        Friend WithEvents rbtnADStore As System.Windows.Forms.RadioButton
        Friend WithEvents cbxFileStore As System.Windows.Forms.ComboBox
        Friend WithEvents btnBrowse As System.Windows.Forms.Button
        Friend WithEvents cbxADStore As System.Windows.Forms.ComboBox
        Friend WithEvents gbxPolicyStore As System.Windows.Forms.GroupBox
        Friend WithEvents gbxConnectionString As System.Windows.Forms.GroupBox
        Friend WithEvents btnPopulateADString As System.Windows.Forms.Button
        Friend components As System.ComponentModel.IContainer
        Friend WithEvents lblAddName As System.Windows.Forms.Label

    End Class

End Namespace
