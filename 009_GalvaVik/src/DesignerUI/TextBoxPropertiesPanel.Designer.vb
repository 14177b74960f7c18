Namespace DesignerUI

    Partial Friend Class TextBoxPropertiesPanel
        Inherits PropertyPanelBase

        'Required by the Windows Form Designer
        Friend components As System.ComponentModel.IContainer
        Friend WithEvents lblTextBoxLabel As System.Windows.Forms.Label
        Friend WithEvents gbxUI As CustomGroupBox
        Friend WithEvents txtTextBox As System.Windows.Forms.TextBox

    End Class

End Namespace
