' Configures a formula panel for a component's value title, stored under Formula:ValueTitle and
' switched by Formula:ApplyValueTitle. GenericFormulaPanel reads these overrides and starts from
' an empty formula with the switch on. Right-clicking the formula box builds its context menu
' once, against the current block editor's component definition.
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.DesignerUI.Main
Imports ActiproSoftware.SyntaxEditor

Namespace DesignerUI
<System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
Class ValueTitlePanel
    Inherits GenericFormulaPanel

    Public Overrides ReadOnly Property ApplyAttributeName() As String
        Get
            Return "Formula:ApplyValueTitle"
        End Get
    End Property

    Public Overrides ReadOnly Property FormulaName() As String
        Get
            Return "Formula:ValueTitle"
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultFormulaValue() As String
        Get
            Return ""
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultValueOfApply() As Boolean
        Get
            Return True
        End Get
    End Property

    Private Sub tbFormula_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tbFormula.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            ' Skips the build whenever tbFormula already carries a strip, so a menu attached
            ' earlier is reused.
            If tbFormula.ContextMenuStrip Is Nothing Then
                Dim compDef As ComponentDefinition = MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CompDef

                ' Passes _Comp itself as the scope, with every flag False, whereas ValueDataPanel
                ' passes its data source's compositor.
                FormulaTabInPagesTab.SetContextMenu(tbFormula, "", MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CompDef, _Comp, _
                                                    False, False, False, False, False, False, False)
            End If
        End If
    End Sub
End Class
End Namespace
