Namespace DesignerUI

    Partial Friend Class GeneralPagePropertiesControl
        Inherits System.Windows.Forms.UserControl

        Friend components As System.ComponentModel.IContainer
        Friend WithEvents pnlShortcutToWebPage As ShortcutToWebPageControl
        Friend WithEvents pnlPagePropertiesGeneralArea As System.Windows.Forms.Panel

    End Class

End Namespace
