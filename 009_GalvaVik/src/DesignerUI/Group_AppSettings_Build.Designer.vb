Namespace DesignerUI
Partial Class Group_AppSettings_Build

    '''<summary>
    '''treeView control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents treeView As Global.System.Windows.Forms.TreeView

    '''<summary>
    '''proformaPnl control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents proformaPnl As Global.System.Windows.Forms.Panel

    '''<summary>
    '''proformaLbl control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents proformaLbl As Global.System.Windows.Forms.LinkLabel

    '''<summary>
    '''noSelectionPnl control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents noSelectionPnl As Global.System.Windows.Forms.Panel

    '''<summary>
    '''noSelectionLbl control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents noSelectionLbl As Global.System.Windows.Forms.Label
End Class
End Namespace
