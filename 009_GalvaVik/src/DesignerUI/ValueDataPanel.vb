' Configures a formula panel for a component's value-data formula, stored under Formula:ValueData
' and switched by Formula:ApplyValueData. GenericFormulaPanel reads these overrides and starts
' from an empty formula with the switch on. A right-click on the formula box builds its context
' menu once, against the compositor of the component's data source. IndexLabelPanel reuses all of
' this and changes only the attribute names.
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.DesignerUI.Main
Imports ActiproSoftware.SyntaxEditor

Namespace DesignerUI
<System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
Friend Class ValueDataPanel
    Inherits GenericFormulaPanel

    Public Overrides ReadOnly Property ApplyAttributeName() As String
        Get
            Return "Formula:ApplyValueData"
        End Get
    End Property

    Public Overrides ReadOnly Property FormulaName() As String
        Get
            Return "Formula:ValueData"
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
            ' The menu is built only while tbFormula has no strip, so a menu attached earlier is
            ' kept and not rebuilt on later right-clicks.
            If tbFormula.ContextMenuStrip Is Nothing Then
                Dim compDef As ComponentDefinition = MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CompDef
                Dim datasource As String = _Comp.GetPropertyString("DataSourceName", True, Nothing)
                ' The scope is the compositor found by the DataSourceName value, not _Comp itself,
                ' unlike the value-title and visibility panels.
                Dim datasourceCompositor As ComponentAttributeGroup = compDef.GetCompositor(datasource, True)
                FormulaTabInPagesTab.SetContextMenu(tbFormula, "", MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CompDef, datasourceCompositor, _
                                                    False, True, False, False, False, False, False)
            End If
        End If
    End Sub
End Class
' The chart's index label, the column of its data source whose values label the points: Formula:IndexLabel (which the build
' reads), switched by Formula:ApplyIndexLabel.
<System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> Friend Class IndexLabelPanel
    Inherits ValueDataPanel
    Public Overrides ReadOnly Property ApplyAttributeName() As String
        Get
            ' Derives the switch name from FormulaName, so "Formula:IndexLabel" becomes
            ' "Formula:ApplyIndexLabel". Replace acts on every colon, so a name with two colons
            ' would gain two Apply insertions.
            Return FormulaName.Replace(":", ":Apply")
        End Get
    End Property
    Public Overrides ReadOnly Property FormulaName() As String
        Get
            Return "Formula:IndexLabel"
        End Get
    End Property
End Class
End Namespace
