Namespace DesignerUI

    Partial Friend Class ButtonControlPropertiesPanel
        Inherits PropertyPanelBase

        'Required by the Windows Form Designer
        Friend components As System.ComponentModel.IContainer
        Friend WithEvents lblType As System.Windows.Forms.Label
        Friend WithEvents cmbType As System.Windows.Forms.ComboBox
        Friend WithEvents pnlUseContent As System.Windows.Forms.Panel
        Friend WithEvents ButtonStylesPanel1 As ButtonStylesPanel
        Friend WithEvents LayoutPanel1 As LayoutPanel

    End Class

End Namespace
