Namespace DesignerUI
Partial Class FieldSelectorDialog
    Inherits System.Windows.Forms.Form

    Friend components As System.ComponentModel.IContainer
    Friend WithEvents PageBuilderOrderedFieldSelector1 As PageBuilderOrderedFieldSelector
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button

End Class
End Namespace
