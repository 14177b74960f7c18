Namespace DesignerUI

    Partial Friend Class ShortcutToWebPageControl
        Inherits System.Windows.Forms.UserControl

        Friend components As System.ComponentModel.IContainer
        Friend WithEvents pnlMain As System.Windows.Forms.Panel
        Friend WithEvents ttpToolTip As System.Windows.Forms.ToolTip
        Friend WithEvents btnTutorial As Genghis.Windows.Forms.ThemedButton
        Friend WithEvents btnDocumentation As Genghis.Windows.Forms.ThemedButton
        Friend WithEvents btnCCW As Genghis.Windows.Forms.ThemedButton
        Friend WithEvents imglistTabImages As System.Windows.Forms.ImageList
        Friend WithEvents imgLock As System.Windows.Forms.PictureBox

    End Class

End Namespace
