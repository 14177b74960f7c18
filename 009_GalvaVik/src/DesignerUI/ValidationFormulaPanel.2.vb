' Supplies the validation variant of the generic formula panel: the attribute names under which
' the formula and its apply flag are stored, an apply default of False, and a default formula
' generated from the component. Right-clicking the formula box builds a context menu once, from
' the current panel's table. GetValidationFormula fills an IF template with a property, an
' operator, a sample value and an error text chosen from the component's display style and column
' type.
Imports System.Reflection
Imports GalvaVik.Designer
Imports GalvaVik.DesignerUI.Main

Namespace DesignerUI
<System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
Friend Class ValidationFormulaPanel
    Inherits GenericFormulaPanel

    Public Overrides ReadOnly Property ApplyAttributeName() As String
        Get
            Return "InternalUse:ApplyValidationFormula"
        End Get
    End Property

    Public Overrides ReadOnly Property FormulaName() As String
        Get
            Return "InternalUse:ValidationFormula"
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultFormulaValue() As String
        Get
            Return GetValidationFormula(Me._Comp)
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultValueOfApply() As Boolean
        Get
            Return False
        End Get
    End Property

    Private Sub tbFormula_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tbFormula.MouseDown
        If e.Button = MouseButtons.Right Then
            ' The menu is built only on the first right-click; later clicks reuse the strip
            ' already attached to the box.
            If tbFormula.ContextMenuStrip Is Nothing Then
                Dim compDef As Cdf.ComponentDefinition = MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CompDef
                Dim comp = compDef.GetCompositor(MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CurrentPanelName, False)

                Dim addTable As Boolean = False
                Dim citation As Boolean = False
                Dim addUI As Boolean = False

                Dim uiOnly As Boolean = True
                Dim isLookup As Boolean = False
                Dim updateable As Boolean = True
                Dim showAllAttributes As Boolean = True

                FormulaTabInPagesTab.SetContextMenu(tbFormula, comp.TableName, Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CompDef, Me._Comp, _
                                                   addTable, citation, addUI, uiOnly, isLookup, updateable, showAllAttributes)

            End If
        End If
    End Sub

#Region "Forumla Calculation "
    ''' <summary>
    ''' Returns an empty string for a Nothing component or an unhandled display style, so those get
    ''' no default formula. A TextBox in an item template named Amount inside Panel1, bound to a
    ''' Currency column, yields: IF(ParseDecimal(Panel1Row.Amount.Text) &lt; 100, "Error: Must be
    ''' over 100", "").
    ''' </summary>
    Friend Shared Function GetValidationFormula(ByVal comp As Cdf.ComponentAttributeGroup) As String
        If comp Is Nothing Then Return ""
        Dim col As GalvaVik.Designer.SchemaManagement.ColumnDefinition = GalvaVik.Designer.SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedColumnDefinition(comp.TableName, comp.FieldName)
        Dim typeStr As String = comp.GetAttribute("FieldDisplayStyle", "")
        Dim defaultFormula As String = "IF({Property} {Operator} {Value}, ""{Error}"", """")"
        Dim master As String = comp.InsideControl
        ' Controls inside an item template are reached through the row, so "Row" is appended:
        ' Panel1 becomes Panel1Row.
        If comp.InsideItemTemplate Then master = master & "Row"
        Dim prop As String = master & "." & comp.Name & "."
        Dim op As String = "="
        Dim value As String = ""
        Select Case typeStr
            Case "TextBox"
                ' Rich editors expose their content under different members: Value for one and
                ' Content for another, with Text used for all other editors and for plain text
                ' boxes.
                Dim fckType As String = Controls.PropertyGridUtils.IsFCKEditor(comp.Name, MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CompDef)
                If Not fckType Is Nothing Then
                    If fckType.Equals("FCKEditor") Then
                        prop &= "Value"
                    ElseIf fckType.Equals("HTML Editor") Then
                        prop &= "Content"
                    ElseIf fckType.Equals("Cute Editor") Then
                        prop &= "Text"
                    ElseIf fckType.Equals("CKEditor") Then
                        prop &= "Text"
                    Else
                        prop &= "Text"
                    End If
                Else
                    prop &= "Text"
                End If
                value = """Some Value"""
                ' Without a linked column, the text is compared with a quoted sample string. Date
                ' columns compare the parsed date with TODAY(). Numeric-like types compare the
                ' parsed decimal with 100 using "<".
                If Not col Is Nothing Then
                    If col.Type.Equals("Date", StringComparison.InvariantCultureIgnoreCase) Then
                        prop = "ParseDate(" & prop & ")"
                        value = "TODAY()"
                    ElseIf col.Type.Equals("Currency", StringComparison.InvariantCultureIgnoreCase) _
                OrElse col.Type.Equals("Percentage", StringComparison.InvariantCultureIgnoreCase) _
                OrElse col.Type.Equals("Number", StringComparison.InvariantCultureIgnoreCase) _
                OrElse col.Type.Equals("Latitude", StringComparison.InvariantCultureIgnoreCase) _
                OrElse col.Type.Equals("Longitude", StringComparison.InvariantCultureIgnoreCase) Then
                        prop = "ParseDecimal(" & prop & ")"
                        op = "<"
                        value = "100"
                    End If
                End If
            Case "CheckBox"
                prop = prop & "Checked"
                value = "True"
            Case "ListBox", "DropDownList", "RadioButtonList"
                ' List-style controls are tested on SelectedValue. Number columns get the quoted
                ' sample "37" and others "Some Value".
                prop = master & "." & comp.Name & ".SelectedValue"
                If Not col Is Nothing AndAlso col.Type.Equals("Number", StringComparison.InvariantCultureIgnoreCase) Then
                    value = """37"""
                Else
                    value = """Some Value"""
                End If
            Case Else
                Return ""
        End Select
        Dim err As String = ""
        ' The error text reuses the sample value with its quotes removed. For a CheckBox this
        ' gives "Error: Must not be True".
        If op = "=" Then
            err = "Error: Must not be " & value.Replace("""", "")
        ElseIf op = "<" Then
            err = "Error: Must be over " & value.Replace("""", "")
        Else
            err = "Error"
        End If
        defaultFormula = defaultFormula.Replace("{Property}", prop).Replace("{Operator}", op).Replace("{Value}", value).Replace("{Error}", err)
        Return defaultFormula
    End Function

#End Region

End Class
End Namespace
