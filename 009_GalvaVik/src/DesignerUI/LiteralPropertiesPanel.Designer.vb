Namespace DesignerUI

    Partial Friend Class LiteralPropertiesPanel
        Inherits PropertyPanelBase

        'Required by the Windows Form Designer
        Friend components As System.ComponentModel.IContainer
        Friend WithEvents txtTextBox As System.Windows.Forms.TextBox
        Friend WithEvents gbxUI As CustomGroupBox
        Friend WithEvents ResourcePickerDropDownList1 As ResourcePickerDropDownList
        Friend WithEvents rbtnUseText As System.Windows.Forms.RadioButton
        Friend WithEvents rbtnUseResource As System.Windows.Forms.RadioButton

    End Class

End Namespace
