Namespace DesignerUI
Partial Class SubstitutionDialog
#Region " Windows Form Designer generate code "
    Private components As System.ComponentModel.IContainer

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents DatabaseLabel As System.Windows.Forms.Label
    Friend WithEvents TableFieldSelectorPanel As System.Windows.Forms.Panel
    Friend WithEvents BrowseButton As System.Windows.Forms.Button
    Friend WithEvents DatabaseComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents TableComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents FieldComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents FieldLabelLabel As System.Windows.Forms.Label
    Friend WithEvents AdditionalDescLabel As System.Windows.Forms.Label
    Friend WithEvents SubstitutionsLabel As System.Windows.Forms.Label
    Friend WithEvents RightPanel As System.Windows.Forms.Panel
    Friend WithEvents SubVarLabelMiddlePanel As System.Windows.Forms.Panel
    Friend WithEvents SubVarLabelLeftPanel As System.Windows.Forms.Panel
    Friend WithEvents LeftBottomPanel As System.Windows.Forms.Panel
    Friend WithEvents OpenFileDialogPanel As System.Windows.Forms.Panel
    Friend WithEvents RightBottomPanel As System.Windows.Forms.Panel
    Friend WithEvents RegularSubstitutionsPanel As System.Windows.Forms.Panel
    Friend WithEvents RightTopPanel As System.Windows.Forms.Panel
    Friend WithEvents DescLabelRightPanel As System.Windows.Forms.Panel
    Friend WithEvents ParentControlLabel As System.Windows.Forms.Label
    Friend WithEvents DatabaseTableFieldGroupPanel As System.Windows.Forms.Panel
    Friend WithEvents DescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents DescLabelLeftPanel As System.Windows.Forms.Panel
    Friend WithEvents SubstitutionValuesListPanel As System.Windows.Forms.Panel
    Friend WithEvents SubstitutionValuesListBox As System.Windows.Forms.ListBox
    Friend WithEvents TableLabel As System.Windows.Forms.Label
    Friend WithEvents BrowsedFileInfoLabel As System.Windows.Forms.Label
    Friend WithEvents ParentControlComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents ChildControlLabel As System.Windows.Forms.Label
    Friend WithEvents ControlsSelectorPanel As System.Windows.Forms.Panel
    Friend WithEvents ChildControlComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents SubVarLabelRightPanel As System.Windows.Forms.Panel
    Friend WithEvents SubstitutionPanel As System.Windows.Forms.Panel
    Friend WithEvents TableFieldGroupControl As Global.TableFieldGroup
    Friend WithEvents OpenFileDialogControl As System.Windows.Forms.OpenFileDialog
    Friend WithEvents PreviewLabel As System.Windows.Forms.Label
    Friend WithEvents MainTopPanel As System.Windows.Forms.Panel
    Friend WithEvents CodePreviewLabelMiddlePanel As System.Windows.Forms.Panel
    Friend WithEvents CodePreviewLabelLeftPanel As System.Windows.Forms.Panel
    Friend WithEvents SubstitutionsListBox As System.Windows.Forms.ListBox
    Friend WithEvents SubstitutionVarLabelPanel As System.Windows.Forms.Panel
    Friend WithEvents LeftPanel As System.Windows.Forms.Panel
    Friend WithEvents VarListPanel As System.Windows.Forms.Panel
    Friend WithEvents CustomParamSyntaxEditor As ActiproSoftware.SyntaxEditor.SyntaxEditor
    Friend WithEvents SubstitutionAndCodeSplitter As System.Windows.Forms.Splitter
    Friend WithEvents CodePanel As System.Windows.Forms.Panel
    Friend WithEvents CodeSyntaxBoxPanel As System.Windows.Forms.Panel
    Friend WithEvents CodePreviewLabelPanel As System.Windows.Forms.Panel
    Friend WithEvents CodePreviewLabelRightPanel As System.Windows.Forms.Panel
    Friend WithEvents MainPanel As System.Windows.Forms.Panel
    Friend WithEvents MainBottomPanel As System.Windows.Forms.Panel
#End Region
End Class
End Namespace
