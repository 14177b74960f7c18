Namespace DesignerUI

    '''@hide 
    <Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Friend Class LayoutDesignerControl
        Inherits System.Windows.Forms.UserControl

        'Required by the Windows Form Designer
        Friend components As System.ComponentModel.IContainer
        Friend WithEvents TabControl1 As ComponentFactory.Krypton.Navigator.KryptonNavigator
        Friend WithEvents CustomPalette As ComponentFactory.Krypton.Toolkit.KryptonPalette
        Friend WithEvents DataGridPanel As System.Windows.Forms.Panel

    End Class

End Namespace
