Namespace DesignerUI
Partial Class AAAAW
    Inherits UserControl

    Friend components As System.ComponentModel.IContainer
    Friend WithEvents pnlWhereClauses As Panel
    Friend WithEvents pnlSelectRecords As Panel
    Friend WithEvents lblWhere As Label
    Friend WithEvents lblSelectRecordsTableName As Label
    Friend WithEvents lblSelectRecordsFromText As Label
    Friend WithEvents lblRecordOrRecords As Label
    Friend WithEvents lblSelectRecordsText As Label
    Friend WithEvents pnlQueryInfo As Panel
    Friend WithEvents btnRenameQuery As Button
    Friend WithEvents lblQueryName As Label
    Friend WithEvents btnVPKPrompt As Button
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents pbxVPKHelp As PictureBox
End Class

End Namespace
