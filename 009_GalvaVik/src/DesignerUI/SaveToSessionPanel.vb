' Sets up a formula panel that saves a component's computed value into a named session variable.
' It gives the attribute names for the apply flag, the formula and the variable name, plus their
' defaults. The default formula is borrowed from the database-save panel, so both start from the
' same expression. A right click on the formula box builds its context menu from the block
' editor's current panel.
Namespace DesignerUI
<System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> Friend Class SaveToSessionPanel

    Inherits GenericFormulaPanel1

    Public Sub New()
        ' Reuses the base panel's target label for the session variable name.
        Label1.Text = "Session variable name:"
    End Sub

    Public Overrides ReadOnly Property ApplyAttributeName() As String
        Get
            Return "InternalUse:ApplySaveToSession"
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultTargetValue() As String
        Get
            ' A component named Total gives "MyTotalSessionVariable"; _Comp must already be set
            ' when this is read.
            Return "My" + _Comp.Name + "SessionVariable"
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultFormulaValue() As String
        Get
            Return SaveToDatabasePanel.GetDefaultSaveFormula(_Comp)
        End Get
    End Property

    Public Overrides ReadOnly Property FormulaName() As String
        Get
            Return "InternalUse:SaveToSessionFormula"
        End Get
    End Property

    Public Overrides ReadOnly Property TargetName() As String
        Get
            Return "InternalUse:SaveToSessionName"
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultValueOfApply() As Boolean
        Get
            ' New components start with saving to session switched off.
            Return False
        End Get
    End Property

    Private Sub tbFormula_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles tbFormula.MouseDown
        ' Acts only on a right click while the box has no context menu yet.
        If (e.Button = MouseButtons.Right AndAlso tbFormula.ContextMenuStrip Is Nothing) Then
            Dim blockEditorCompDef As Designer.Cdf.ComponentDefinition = Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CompDef
            Dim compositor As Designer.Cdf.ComponentAttributeGroup = blockEditorCompDef.GetCompositor(Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CurrentPanelName, False)

            ' Tables, fields and grids stay out of the menu; computed columns go in.
            Dim areTablesIncluded As Boolean = False
            Dim areFieldsIncluded As Boolean = False
            Dim areGridsIncluded As Boolean = False
            Dim excludeTablesWithValueBinds As Boolean = True
            Dim includeComputedFields As Boolean = False

            Dim isScopeFieldsOnly As Boolean = False
            Dim includeComputedColumns As Boolean = True

            ' The menu is scoped to the table of the panel now open in the block editor.
            FormulaTabInPagesTab.SetContextMenu(tbFormula, compositor.TableName, Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CompDef, _Comp, areTablesIncluded, areFieldsIncluded, areGridsIncluded, excludeTablesWithValueBinds, includeComputedFields, isScopeFieldsOnly, includeComputedColumns)
        End If
    End Sub
End Class
End Namespace
