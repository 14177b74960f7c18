Namespace DesignerUI
Partial Class AAAAU
    Inherits UserControl

    Friend components As System.ComponentModel.IContainer
    Friend WithEvents lbxFields As ListBox
    Friend WithEvents lbxSelectedFields As ListBox
    Friend WithEvents lblSelectedFields As Label
    Friend WithEvents btnAddFields As Genghis.Windows.Forms.ThemedButton
    Friend WithEvents btnRemoveFields As Genghis.Windows.Forms.ThemedButton
    Friend WithEvents btnMoveUp As Button
    Friend WithEvents btnMoveDown As Button
    Friend WithEvents lblAvailableFields As Label
    Friend WithEvents InfoTip1 As AAAAAAW
    Friend WithEvents lblWarning As Label
End Class

End Namespace
