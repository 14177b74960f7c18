' Specialises the generic formula panel for validation formulas. It supplies the attribute names
' under which the formula and its apply flag are stored, sets the apply flag's default to False,
' and offers a sample formula as the default value. GetValidationFormula builds that sample from
' the component's display style and its linked column type. The sample is an IF expression that
' returns an error message when the control's value meets a sample condition and an empty string
' otherwise. A right-click on the formula editor attaches a context menu tied to the current
' panel's table, but only while the editor has no menu yet.
Imports ActiproSoftware.SyntaxEditor
Imports GalvaVik.DesignerUI.Controls
Imports GalvaVik.DesignerUI.Main
Imports GalvaVik.Designer
Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.Designer.SchemaManagement.Common
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.Cdf.Constants

Namespace DesignerUI
    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
    Friend Class ValidationFormulaPanel
        Inherits GenericFormulaPanel

        Public Sub New(Optional ByVal ShouldInit As Boolean = True)
            MyBase.New(ShouldInit)
        End Sub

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
                ' _Comp is the component being edited; when it is Nothing, the default formula is
                ' empty.
                Return GetValidationFormula(_Comp)
            End Get
        End Property

        Public Overrides ReadOnly Property DefaultValueOfApply() As Boolean
            Get
                Return False
            End Get
        End Property
        ''' <summary>
        ''' Override to add context menu to SC editor
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Private Sub tbFormula_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tbFormula.MouseDown

            ' Only right clicks do anything, and the menu setup runs only while the editor's
            ' ContextMenuStrip is Nothing.
            If e.Button = Windows.Forms.MouseButtons.Right Then

                'Set context menu in sc editor
                If Me.tbFormula.ContextMenuStrip Is Nothing Then
                    'Get Compositor 
                    Dim cDef As ComponentDefinition = MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CompDef
                    ' The compositor found for the current panel name supplies the table name
                    ' passed to SetContextMenu.
                    Dim comp As ComponentAttributeGroup = cDef.GetCompositor(MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CurrentPanelName, False)

                    ' SetContextMenu receives these flags: functions, control properties,
                    ' multiple-select-only options and column expressions are off, while date,
                    ' aggregate and spec expressions are on.
                    Dim AllowFormulaFunctions As Boolean = False
                    Dim AllowFormulaControlProperties As Boolean = False
                    Dim AllowFormulaMultipleSelectOptionsOnly As Boolean = False
                    Dim AllowFormulaDateExpressions As Boolean = True
                    Dim AllowFormulaColumnExpressions As Boolean = False
                    Dim AllowFormulaForAggregateExpressions As Boolean = True
                    Dim AllowFormulaForSpec As Boolean = True

                    FormulaTabInPagesTab.SetContextMenu(Me.tbFormula, comp.TableName, MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CompDef, Me._Comp, AllowFormulaFunctions, AllowFormulaControlProperties, AllowFormulaMultipleSelectOptionsOnly, AllowFormulaDateExpressions, AllowFormulaColumnExpressions, AllowFormulaForAggregateExpressions, AllowFormulaForSpec)

                End If
            End If

        End Sub

        ''' <summary>
        ''' Function to return the error message when the value is Bad.
        ''' </summary>
        ''' <param name="comp"></param>
        ''' <returns>For Ex: "Error: Must not be 1" </returns>
        ''' <remarks></remarks>
        Friend Shared Function GetValidationFormula(ByVal comp As ComponentAttributeGroup) As String

            If comp Is Nothing Then
                Return ""
            End If

            ' cd is checked for Nothing before each use. Without it, text boxes keep the quoted
            ' text sample and list controls use "Some Value".
            Dim cd As ColumnDefinition = SchemaMgr.GetCurrentlyLinkedColumnDefinition(comp.TableName, comp.FieldName)
            Dim fieldDisplayStyle As String = comp.GetAttribute("FieldDisplayStyle", "")

            ' A template whose placeholders are all replaced at the end, giving IF(property
            ' operator value, "message", "").
            Dim validationFormula As String = "IF({Property} {Operator} {Value}, ""{Error}"", """")"

            Dim controlID As String = comp.InsideControl
            ' A control inside an item template is reached through its row, so Row is appended to
            ' the container ID. For example, container OrdersTable and control Amount give
            ' OrdersTableRow.Amount.
            If comp.InsideItemTemplate Then
                controlID = controlID & "Row"
            End If
            Dim property_ As String = controlID + "." + comp.Name + "."
            Dim operator_ As String = "="
            Dim value As String = ""

            Select Case fieldDisplayStyle
                Case "TextBox"
                    ' Editor variants read the value through different properties: FCKEditor uses
                    ' Value, HTML Editor uses Content, and every other result, including Nothing,
                    ' uses Text.
                    Dim IsFCKEditor As String = PropertyGridUtils.IsFCKEditor(comp.Name, MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CompDef)
                    If Not IsFCKEditor Is Nothing Then
                        If IsFCKEditor.Equals("FCKEditor") Then
                            'The value of the property is the containerID + TBPSuffix + FCK.Value
                            property_ = property_ & "Value"
                        ElseIf IsFCKEditor.Equals("HTML Editor") Then
                            'The value of the property is the containerID + TBPSuffix + HTMLEditor.Value
                            property_ = property_ & "Content"
                        ElseIf IsFCKEditor.Equals("Cute Editor") Then
                            'The value of the property is the containerID + TBPSuffix + Cute.Text
                            property_ = property_ & "Text"
                        ElseIf IsFCKEditor.Equals("CKEditor") Then
                            property_ = property_ & "Text"
                        Else
                            property_ = property_ & "Text"
                        End If
                    Else
                        property_ = property_ & "Text"
                    End If

                    ' Date columns compare the parsed date with TODAY(), and numeric-style columns
                    ' test whether the parsed decimal is below 100. Any other text box compares
                    ' with the quoted text. For example, a Number column Amount in container
                    ' Panel1 gives IF(ParseDecimal(Panel1.Amount.Text) < 100, "Error: Must be over
                    ' 100", "").
                    value = """Some Value"""
                    If Not cd Is Nothing Then
                        If cd.Type.Equals("Date", StringComparison.InvariantCultureIgnoreCase) Then
                            'Currently is today's date or if is stored above today's date
                            property_ = "ParseDate(" + property_ + ")"
                            value = "TODAY()"
                        ElseIf cd.Type.Equals("Currency", StringComparison.InvariantCultureIgnoreCase) OrElse _
                        cd.Type.Equals("Percentage", StringComparison.InvariantCultureIgnoreCase) OrElse _
                        cd.Type.Equals("Number", StringComparison.InvariantCultureIgnoreCase) OrElse _
                        cd.Type.Equals("Latitude", StringComparison.InvariantCultureIgnoreCase) OrElse _
                        cd.Type.Equals("Longitude", StringComparison.InvariantCultureIgnoreCase) Then
                            property_ = "ParseDecimal(" + property_ + ")"
                            operator_ = "<"
                            value = "100"
                        End If
                    End If

                Case "CheckBox"
                    property_ = property_ + "Checked"
                    value = "True"

                Case "ListBox", "DropDownList", "RadioButtonList"
                    ' The property path is built again with SelectedValue. Number columns get the
                    ' quoted sample "37"; all other columns get "Some Value".
                    property_ = controlID & "." & comp.Name & ".SelectedValue"
                    If Not cd Is Nothing AndAlso cd.Type.Equals("Number", StringComparison.InvariantCultureIgnoreCase) Then
                        value = """37"""
                    Else
                        value = """Some Value"""
                    End If
                Case Else
                    ' Any other display style, including a missing FieldDisplayStyle attribute,
                    ' gives no sample formula.
                    Return ""
            End Select

            Dim Error_ As String = ""
            ' The message comes from the operator and the value with its quotes removed. For
            ' example, a Date text box gives "Error: Must not be TODAY()".
            If operator_ = "=" Then
                Error_ = "Error: Must not be " + value.Replace("""", "")
            ElseIf operator_ = "<" Then
                Error_ = "Error: Must be over " + value.Replace("""", "")
            Else
                Error_ = "Error"
            End If

            ' A complete CheckBox example: IF(Panel1.Agree.Checked = True, "Error: Must not be
            ' True", "").
            validationFormula = validationFormula.Replace("{Property}", property_).Replace("{Operator}", operator_).Replace("{Value}", value).Replace("{Error}", Error_)

            Return validationFormula
        End Function

    End Class
End Namespace
