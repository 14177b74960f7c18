' Supplies the settings for a data point URL formula panel built on GenericFormulaPanel. The
' read-only overrides give the attribute names for the formula and its apply flag, an empty
' default formula, and an apply flag that starts on. A right-click handler on the formula editor
' works out whether the component counts as a static list. It passes that, with the current block
' editor's component definition, to FormulaTabInPagesTab.SetContextMenu.
Namespace DesignerUI
    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
    Friend Class DataPointURLPanel
        Inherits GenericFormulaPanel

        Public Overrides ReadOnly Property ApplyAttributeName() As String
            Get
                Return "Formula:ApplyDataPointURL"
            End Get
        End Property

        Public Overrides ReadOnly Property FormulaName() As String
            Get
                Return "Formula:DataPointURL"
            End Get
        End Property

        Public Overrides ReadOnly Property DefaultFormulaValue() As String
            Get
                ' An empty string means a new data point URL starts with no formula text.
                Return ""
            End Get
        End Property

        Public Overrides ReadOnly Property DefaultValueOfApply() As Boolean
            Get
                Return True
            End Get
        End Property

        Private Sub tbFormula_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tbFormula.MouseDown
            ' Only right-clicks on an editor with no context menu strip attached get past this
            ' check, so a strip already in place is left as it is.
            If e.Button = System.Windows.Forms.MouseButtons.Right AndAlso tbFormula.ContextMenuStrip Is Nothing Then
                Dim compDef As Designer.Cdf.ComponentDefinition = Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CompDef
                Dim isStaticList As Boolean = False
                ' With no panel prototype, isStaticList stays False. A table panel counts as
                ' static only when the component sits inside its item template, and any other
                ' panel type is always static.
                If Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.PanelProtoType IsNot Nothing Then
                    If Designer.PanelTemplateManager.IsTablePanel(Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.PanelProtoType.PanelType) Then
                        If _Comp.InsideItemTemplate Then
                            isStaticList = True
                        End If
                    Else
                        isStaticList = True 'URL formula is also static in Grid column
                    End If
                End If

                ' The remaining flags are all passed as False, so none of those special cases
                ' applies to a URL formula.
                Dim isGridColumnDefault As Boolean = False
                Dim isDayOfWeekFormula As Boolean = False
                Dim isMonth As Boolean = False
                Dim isDayOfMonth As Boolean = False
                Dim isHour As Boolean = False
                Dim isDimension As Boolean = False
                FormulaTabInPagesTab.SetContextMenu(tbFormula, "", _
                    Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CompDef, _Comp, _
                    isStaticList, isGridColumnDefault, isDayOfWeekFormula, isMonth, _
                    isDayOfMonth, isHour, isDimension)
            End If
        End Sub

    End Class
End Namespace
