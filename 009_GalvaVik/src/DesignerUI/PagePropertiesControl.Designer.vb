Namespace DesignerUI

    Partial Friend Class PagePropertiesControl
        Inherits System.Windows.Forms.UserControl

        Friend WithEvents tabctrlPageProperties As AAAAAW
        Friend components As System.ComponentModel.IContainer
        Friend WithEvents tabpageGeneral As Crownwood.DotNetMagic.Controls.TabPage
        Friend WithEvents pnlPageProperties As System.Windows.Forms.Panel
        Friend WithEvents imagelistTabImages As System.Windows.Forms.ImageList

    End Class

End Namespace
