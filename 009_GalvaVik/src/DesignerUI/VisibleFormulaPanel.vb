' Configures a formula panel for a component's visibility formula, kept under the
' InternalUse:VisibleFormula attribute and switched by InternalUse:ApplyVisibleFormula.
' GenericFormulaPanel reads these overrides. The right-click handler builds the formula box's
' context menu once, scoped to _Comp, just as ValueTitlePanel does.
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.DesignerUI.Main
Imports ActiproSoftware.SyntaxEditor

Namespace DesignerUI
<System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
Class VisibleFormulaPanel
    Inherits GenericFormulaPanel

    Public Overrides ReadOnly Property ApplyAttributeName() As String
        Get
            Return "InternalUse:ApplyVisibleFormula"
        End Get
    End Property

    Public Overrides ReadOnly Property FormulaName() As String
        Get
            Return "InternalUse:VisibleFormula"
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultFormulaValue() As String
        Get
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' The switch starts off here, while the value-data and value-title panels start it on.
    ''' </summary>
    Public Overrides ReadOnly Property DefaultValueOfApply() As Boolean
        Get
            Return False
        End Get
    End Property

    Private Sub tbFormula_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tbFormula.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            ' Skips the build whenever tbFormula already carries a strip, so a menu attached
            ' earlier is kept, not rebuilt.
            If tbFormula.ContextMenuStrip Is Nothing Then
                Dim compDef As ComponentDefinition = MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CompDef

                FormulaTabInPagesTab.SetContextMenu(tbFormula, "", MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CompDef, _Comp, _
                                                    False, False, False, False, False, False, False)
            End If
        End If
    End Sub
End Class
End Namespace
