Namespace DesignerUI

    Partial Friend Class QueryTablePropertiesPanel
        Inherits PropertyPanelBase

        Friend WithEvents cbxHideUntilSearched As System.Windows.Forms.CheckBox
        Friend WithEvents lblHideUntilSearched As System.Windows.Forms.Label
        Friend WithEvents cmbQueryPanelTable As System.Windows.Forms.ComboBox
        'Required by the Windows Form Designer
        Friend components As System.ComponentModel.IContainer
        Friend WithEvents pnlTableProperties As System.Windows.Forms.Panel
        Friend WithEvents cmbSecondarySortOrder As System.Windows.Forms.ComboBox
        Friend WithEvents cmbSortOrder As System.Windows.Forms.ComboBox
        Friend WithEvents lblSecondarySortOrder As System.Windows.Forms.Label
        Friend WithEvents lblDefaultSortOrder As System.Windows.Forms.Label
        Friend WithEvents lblDefaultTableSize As System.Windows.Forms.Label
        Friend WithEvents gbxTableProperties As CustomGroupBox
        Friend WithEvents pnlSortByOrder As System.Windows.Forms.Panel
        Friend WithEvents rbtnSortByAscending As System.Windows.Forms.RadioButton
        Friend WithEvents rbtnSortByDescending As System.Windows.Forms.RadioButton
        Friend WithEvents pnlAlwaysSortByOrder As System.Windows.Forms.Panel
        Friend WithEvents rbtnAlwaysSortByDescending As System.Windows.Forms.RadioButton
        Friend WithEvents rbtnAlwaysSortByAscending As System.Windows.Forms.RadioButton
        Friend WithEvents txtPageSize As CustomTextBox
        Friend WithEvents lblPKDescription As System.Windows.Forms.Label

    End Class

End Namespace
