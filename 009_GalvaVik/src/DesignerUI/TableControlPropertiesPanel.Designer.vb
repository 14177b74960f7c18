Namespace DesignerUI

    Partial Friend Class TableControlPropertiesPanel
        Inherits PropertyPanelBase

        'Required by the Windows Form Designer
        Friend components As System.ComponentModel.IContainer
        Friend WithEvents lblType As System.Windows.Forms.Label
        Friend WithEvents cmbType As System.Windows.Forms.ComboBox
        Friend WithEvents pnlUseContent As System.Windows.Forms.Panel
        Friend WithEvents gbxProperties As CustomGroupBox
        Friend WithEvents pnlTable As System.Windows.Forms.Panel
        Friend WithEvents cmbTableCompositor As System.Windows.Forms.ComboBox
        Friend WithEvents ttpTableSettings As CustomToolTip
        Friend WithEvents lblTableLabel As System.Windows.Forms.Label
        Friend WithEvents ButtonPropertiesPanel1 As ButtonPropertiesPanel
        Friend WithEvents pnlMenuHighlightSettings As System.Windows.Forms.Panel
        Friend WithEvents ttpHighlightInstructions As CustomToolTip
        Friend WithEvents lblHighlightSettings As System.Windows.Forms.Label
        Friend WithEvents ttpTable As CustomToolTip
        Friend WithEvents cmbMenuHighlightSetting As System.Windows.Forms.ComboBox

    End Class

End Namespace
