Namespace DesignerUI
Partial Class RoleManagementPanel
    Inherits ConfigurationPanelBase

    Friend components As System.ComponentModel.IContainer
    Friend WithEvents mstvRoles As GalvaVik.CSharpUtilities.CustomControls.TreeViewMultiSelectVer2

End Class
End Namespace
