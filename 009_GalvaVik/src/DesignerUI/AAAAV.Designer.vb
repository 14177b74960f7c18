Namespace DesignerUI
Partial Class AAAAV
    Inherits UserControl

    Friend WithEvents htmlSyntaxEditor As ActiproSoftware.SyntaxEditor.SyntaxEditor
    Friend components As System.ComponentModel.IContainer
    Friend WithEvents pnlWebBrowserPanel As Panel
    Friend WithEvents Splitter1 As Splitter
    Friend WithEvents pnlSourcePanel As Panel
End Class

End Namespace
