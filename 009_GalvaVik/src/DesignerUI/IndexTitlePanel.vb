' Four small formula panels each tell the inherited GenericFormulaPanel which component attributes
' hold their formula and its apply flag, and what defaults to use. Each also builds the formula
' text box's right-click menu through FormulaTabInPagesTab.SetContextMenu. The flags passed to
' that call come from the block editor of the current design page, reached through
' MainForm.Instance, and from the inherited _Comp. The menu is built only while tbFormula has no
' ContextMenuStrip, so later right-clicks use whatever strip is already attached. The panels
' differ only in attribute names, the default apply flag and the menu flags they pass.
Imports System.Windows.Forms
Imports GalvaVik.Designer
Imports GalvaVik.DesignerUI.Main

Namespace DesignerUI
    <Global.System.Reflection.Obfuscation(ApplyToMembers:=True, Exclude:=True)> _
    Friend Class IndexTitlePanel
        Inherits GenericFormulaPanel

        ''' <summary>
        ''' These overrides point the inherited panel at the index-title attributes, with an empty
        ''' formula as the default.
        ''' </summary>
        Public Overrides ReadOnly Property ApplyAttributeName() As String
            Get
                Return "Formula:ApplyIndexTitle"
            End Get
        End Property

        Public Overrides ReadOnly Property FormulaName() As String
            Get
                Return "Formula:IndexTitle"
            End Get
        End Property

        Public Overrides ReadOnly Property DefaultFormulaValue() As String
            Get
                Return ""
            End Get
        End Property

        ''' <summary>
        ''' The apply flag defaults to True here, while InitializeFormulaPanel defaults it to False.
        ''' </summary>
        Public Overrides ReadOnly Property DefaultValueOfApply() As Boolean
            Get
                Return True
            End Get
        End Property

        Private Sub tbFormula_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tbFormula.MouseDown
            ' Only a right click builds the menu, and only if no ContextMenuStrip is attached yet.
            If e.Button = MouseButtons.Right Then
                If tbFormula.ContextMenuStrip Is Nothing Then
                    Dim CompDef As GalvaVik.Designer.Cdf.ComponentDefinition = MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CompDef
                    ' If the block editor has no panel prototype, the flag stays False. On a table
                    ' panel it becomes True only when the component sits inside the item template.
                    ' On any other panel type it is True.
                    Dim onInsideControl As Boolean = False
                    If Not (MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.PanelProtoType Is Nothing) Then
                        If PanelTemplateManager.IsTablePanel(MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.PanelProtoType.PanelType) Then
                            If _Comp.InsideItemTemplate Then
                                onInsideControl = True
                            End If
                        Else
                            onInsideControl = True
                        End If
                    End If

                    ' Every other context flag is False and the table name is empty, so the menu
                    ' gets no table, panel or API context.
                    Dim onInsidePanel As Boolean = False
                    Dim considerPanelProps As Boolean = False
                    Dim onItemTemplate As Boolean = False
                    Dim onInsideFieldFilter As Boolean = False
                    Dim dataAccessor As Boolean = False
                    Dim showAPIs As Boolean = False
                    FormulaTabInPagesTab.SetContextMenu(tbFormula, "", MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CompDef, _Comp, onInsideControl, onInsidePanel, considerPanelProps, onItemTemplate, onInsideFieldFilter, dataAccessor, showAPIs)
                End If
            End If
        End Sub
    End Class

    <Global.System.Reflection.Obfuscation(ApplyToMembers:=True, Exclude:=True)> _
       Friend Class InitializeFormulaPanel
        Inherits GenericFormulaPanel

        ''' <summary>
        ''' This panel keeps its formula under the InternalUse prefix, not the Formula prefix, and
        ''' its apply flag defaults to False.
        ''' </summary>
        Public Overrides ReadOnly Property ApplyAttributeName() As String
            Get
                Return "InternalUse:ApplyInitializeFormula"
            End Get
        End Property

        Public Overrides ReadOnly Property FormulaName() As String
            Get
                Return "InternalUse:InitializeFormula"
            End Get
        End Property

        Public Overrides ReadOnly Property DefaultFormulaValue() As String
            Get
                Return ""
            End Get
        End Property

        Public Overrides ReadOnly Property DefaultValueOfApply() As Boolean
            Get
                Return False
            End Get
        End Property

        Private Sub tbFormula_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tbFormula.MouseDown
            If e.Button = MouseButtons.Right Then
                If tbFormula.ContextMenuStrip Is Nothing Then

                    Dim CompDef As GalvaVik.Designer.Cdf.ComponentDefinition = MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CompDef
                    ' The compositor of the block editor's current panel supplies the table name
                    ' that the menu call receives.
                    Dim compositor As Designer.Cdf.ComponentAttributeGroup = CompDef.GetCompositor( _
                        MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CurrentPanelName, False)
                    Dim onInsideControl As Boolean = False
                    Dim onInsidePanel As Boolean = False
                    If Not (MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.PanelProtoType Is Nothing) Then
                        If PanelTemplateManager.IsTablePanel(MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.PanelProtoType.PanelType) Then
                            If _Comp.InsideItemTemplate Then
                                onInsideControl = True
                            End If
                        Else
                            onInsideControl = True
                        End If
                    End If

                    Dim considerPanelProps As Boolean = False
                    ' Unlike the other three panels, this one turns on the item-template,
                    ' field-filter and API flags for its menu.
                    Dim onItemTemplate As Boolean = True
                    Dim onInsideFieldFilter As Boolean = True
                    Dim dataAccessor As Boolean = False
                    Dim showAPIs As Boolean = True
                    FormulaTabInPagesTab.SetContextMenu(tbFormula, compositor.TableName, _
                         MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CompDef, _Comp, _
                         onInsideControl, onInsidePanel, considerPanelProps, onItemTemplate, onInsideFieldFilter, _
                         dataAccessor, showAPIs)

                End If
            End If
        End Sub
    End Class

    <Global.System.Reflection.Obfuscation(ApplyToMembers:=True, Exclude:=True)> _
    Friend Class LegendURLPanel
        Inherits GenericFormulaPanel

        ''' <summary>
        ''' These overrides point the inherited panel at the legend URL attributes, with an empty
        ''' formula and the apply flag on by default.
        ''' </summary>
        Public Overrides ReadOnly Property ApplyAttributeName() As String
            Get
                Return "Formula:ApplyLegendURL"
            End Get
        End Property

        Public Overrides ReadOnly Property FormulaName() As String
            Get
                Return "Formula:LegendURL"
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

        Private Sub tbFormula_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tbFormula.MouseDown
            If e.Button = MouseButtons.Right Then
                If tbFormula.ContextMenuStrip Is Nothing Then
                    Dim CompDef As GalvaVik.Designer.Cdf.ComponentDefinition = MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CompDef
                    Dim onInsideControl As Boolean = False
                    ' This works like the index title panel: True off table panels, and True on
                    ' table panels only inside the item template.
                    If Not (MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.PanelProtoType Is Nothing) Then
                        If PanelTemplateManager.IsTablePanel(MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.PanelProtoType.PanelType) Then
                            If _Comp.InsideItemTemplate Then
                                onInsideControl = True
                            End If
                        Else
                            onInsideControl = True
                        End If
                    End If

                    Dim onInsidePanel As Boolean = False
                    Dim considerPanelProps As Boolean = False
                    Dim onItemTemplate As Boolean = False
                    Dim onInsideFieldFilter As Boolean = False
                    Dim dataAccessor As Boolean = False
                    Dim showAPIs As Boolean = False
                    FormulaTabInPagesTab.SetContextMenu(tbFormula, "", MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CompDef, _Comp, onInsideControl, onInsidePanel, considerPanelProps, onItemTemplate, onInsideFieldFilter, dataAccessor, showAPIs)
                End If
            End If
        End Sub
    End Class

    <Global.System.Reflection.Obfuscation(ApplyToMembers:=True, Exclude:=True)> _
    Friend Class RemainderLabelPanel
        Inherits GenericFormulaPanel

        ''' <summary>
        ''' These overrides point the inherited panel at the remainder label attributes, with an
        ''' empty formula and the apply flag on by default.
        ''' </summary>
        Public Overrides ReadOnly Property ApplyAttributeName() As String
            Get
                Return "Formula:ApplyRemainderLabel"
            End Get
        End Property

        Public Overrides ReadOnly Property FormulaName() As String
            Get
                Return "Formula:RemainderLabel"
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

        Private Sub tbFormula_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tbFormula.MouseDown
            If e.Button = MouseButtons.Right Then
                If tbFormula.ContextMenuStrip Is Nothing Then
                    Dim CompDef As GalvaVik.Designer.Cdf.ComponentDefinition = MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CompDef
                    ' This panel skips the panel-prototype check and passes every flag as False.
                    Dim onInsideControl As Boolean = False
                    Dim onInsidePanel As Boolean = False
                    Dim considerPanelProps As Boolean = False
                    Dim onItemTemplate As Boolean = False
                    Dim onInsideFieldFilter As Boolean = False
                    Dim dataAccessor As Boolean = False
                    Dim showAPIs As Boolean = False
                    FormulaTabInPagesTab.SetContextMenu(tbFormula, "", MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CompDef, _Comp, onInsideControl, onInsidePanel, considerPanelProps, onItemTemplate, onInsideFieldFilter, dataAccessor, showAPIs)
                End If
            End If
        End Sub
    End Class
End Namespace
