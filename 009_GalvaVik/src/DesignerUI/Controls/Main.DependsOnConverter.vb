' Supplies the drop-down list for a property-grid string property that names which other control
' the selected control depends on. GetStandardValues reads the selected control from the main
' form's current block editor, applies type-specific query settings, and lists "No dependency"
' followed by the keys from GetAvailableItems. GetAvailableItems resolves the selected control's
' column, walks the controls returned by FormulaTabInPagesTab.GetDependsOnText, and keeps each
' list-like or field control whose column shares that table or is linked to it by an explicit
' foreign key. GetDependOnPayLoad and IstDependOnValid rebuild the same dictionary to resolve or
' check a stored DependOn name, so nothing is cached between calls.
Imports System.ComponentModel

Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.DesignerUI.Main
Imports System.Windows.Forms

Namespace DesignerUI.Controls
Public Class DependsOnConverter
    Inherits StringConverter

    ''' <summary>
    ''' Added first in every list, even when no candidate controls qualify.
    ''' </summary>
    Public Const NoDependConst As String = "No dependency"

    Public Overrides Function GetStandardValuesSupported(ByVal context As ITypeDescriptorContext) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Exclusive means the grid offers only a closed drop-down, so the user cannot type a name that
    ''' is not in the list.
    ''' </summary>
    Public Overrides Function GetStandardValuesExclusive(ByVal context As ITypeDescriptorContext) As Boolean
        Return True
    End Function


    ''' <summary>
    ''' Describes one candidate: DependOn is the other control's name, LHSTable and LHSField are the
    ''' table and column name the relationship is matched on, and RHSText is that control's value
    ''' from GetDependsOnText.
    ''' </summary>
    Public Class ItemPayload
        Sub New(ByVal dependOnName As String, ByVal lhsTableName As String, ByVal lhsFieldName As String, ByVal formula As String)
            Me._DependOn = dependOnName
            Me._LHSTable = lhsTableName
            Me._LHSField = lhsFieldName
            Me._RHSText = formula
        End Sub

        ReadOnly Property DependOn() As String
            Get
                Return Me._DependOn
            End Get
        End Property
        ReadOnly Property LHSTable() As String
            Get
                Return Me._LHSTable
            End Get
        End Property
        ReadOnly Property LHSField() As String
            Get
                Return Me._LHSField
            End Get
        End Property
        ReadOnly Property RHSText() As String
            Get
                Return Me._RHSText
            End Get
        End Property

        Private _DependOn As String
        Private _LHSTable As String
        Private _LHSField As String
        Private _RHSText As String
    End Class


    Public Overrides Function GetStandardValues(ByVal context As ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
        ' Goes through the MainForm singleton's current design page, so a page with a block editor
        ' must be open when the grid asks for values.
        Dim editor As BlockEditor = MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor

        Dim cbf As ComponentDefinition = editor.CompDef
        Dim cag = cbf.GetCompositor(editor.PropertySheet.SelectedControlName, False)
        Dim availableItems = GetAvailableItems(cbf, editor.PropertySheet.SelectedControlName, False)
        Dim ret As New List(Of String)

        ret.Add(NoDependConst)

        'For Aspx Dropdown later - check "Apply Query to Choice Values" and "Only Display Matchable Values".
        '  If not set, don't show it in dependOn choices.
        Dim ok = True
        ' FieldValue and FieldFilter controls list candidates unless ApplyQuery is false (default
        ' True); a FieldFilter is also excluded when OnlyDisplayMatchableValues is true (default
        ' False). An Aspx control needs ApplyQuery explicitly true (default False), so an Aspx
        ' control with no such property shows only "No dependency". Other types are never filtered
        ' here.
        If cag.Type = "FieldValue" OrElse cag.Type = "FieldFilter" Then
            If Not Convert.ToBoolean(cag.GetPropertyString("InternalUse:ApplyQuery", True, "True")) Then
                ok = False
            End If
            If cag.Type = "FieldFilter" Then
                If Convert.ToBoolean(cag.GetPropertyString("OnlyDisplayMatchableValues", True, "False")) Then
                    ok = False
                End If
            End If
        ElseIf cag.Type = "Aspx" Then
            If Not Convert.ToBoolean(cag.GetPropertyString("InternalUse:ApplyQuery", True, "False")) Then
                ok = False
            End If
        End If

        If ok Then
            ' Names are added in the dictionary's enumeration order.
            Dim ie = availableItems.GetEnumerator
            While ie.MoveNext
                ret.Add(ie.Current.Key)
            End While
        End If

        Return New StandardValuesCollection(ret.ToArray)
    End Function

    ''' <summary>
    ''' Returns an empty dictionary when cbf is Nothing, ctrl is empty, or no column can be resolved
    ''' for ctrl. Otherwise the keys are control names and each payload records how that control
    ''' relates to ctrl's column.
    ''' </summary>
    Private Shared Function GetAvailableItems(ByVal cbf As ComponentDefinition, ByVal ctrl As String, ByVal getFormula As Boolean) As Dictionary(Of String, ItemPayload)
        Dim ret As New Dictionary(Of String, ItemPayload)
        If cbf Is Nothing OrElse ctrl = "" Then Return ret

        'Get the LHS .. Piggy back on DependsOn convert code in Formula Tab.
        Dim comp = cbf.GetCompositor(ctrl, True)
        ' Keys are the names of other controls and become dictionary keys. Values become each
        ' payload's RHSText, and getFormula is passed through to shape them.
        Dim LHS As Dictionary(Of String, String) = FormulaTabInPagesTab.GetDependsOnText(cbf, comp, comp.InsideItemTemplate, getFormula)

        Dim populateFromTable = comp.GetPropertyString("InternalUse:PopulateFrom", True, "")
        Dim populateFromField = comp.GetPropertyString("InternalUse:PopulateValue", True, "")

        Dim curColumn As ColumnDefinition
        ' The PopulateFrom/PopulateValue pair takes priority over the bound field. For a bound
        ' field with an explicit foreign key, the parent column of the first key's first column is
        ' used instead of the bound column itself.
        If Not populateFromTable = "" AndAlso Not populateFromField = "" Then
            curColumn = SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedColumnDefinition(populateFromTable, populateFromField)
        ElseIf Not comp.TableName = "" AndAlso Not comp.FieldName = "" Then
            Dim cd = SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedColumnDefinition(comp.TableName, comp.FieldName)
            If Not cd Is Nothing AndAlso cd.GetForeignKeys(False, ForeignKey.ForeignKeyType.Explicit) IsNot Nothing AndAlso cd.GetForeignKeys(False, ForeignKey.ForeignKeyType.Explicit).Count > 0 Then
                Dim fk As ForeignKey = cd.GetForeignKeys(False, ForeignKey.ForeignKeyType.Explicit)(0)
                If Not fk.Columns Is Nothing AndAlso fk.Columns.Count > 0 Then
                    curColumn = SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedColumnDefinition(fk.ParentTable, CType(fk.Columns(0), ForeignKeyColumn).ParentName)
                End If
            Else
                curColumn = cd
            End If
        End If

        ' Without a resolved column there is no table to compare against, so nothing qualifies.
        If curColumn Is Nothing Then Return ret

        Dim ie = LHS.GetEnumerator
        While ie.MoveNext()
            If (ie.Current.Key = comp.Name) Then Continue While 'skip yourself
            Dim fcomp As ComponentAttributeGroup = cbf.GetCompositor(ie.Current.Key, True)
            If fcomp Is Nothing Then Continue While

            'For DropDownList, RadioButtonList, and ListBox Aspx controls - if treated as Field Value or Field Filter, look at that instead.
            If fcomp.Type = "Aspx" AndAlso (fcomp.GetAttribute("ControlClass", "") = "System.Web.UI.WebControls.DropDownList" OrElse fcomp.GetAttribute("ControlClass", "") = "System.Web.UI.WebControls.RadioButtonList" OrElse fcomp.GetAttribute("ControlClass", "") = "System.Web.UI.WebControls.ListBox") Then
                If fcomp.GetPropertyString("InternalUse:TreatAs", True, "") = "FieldValue" OrElse fcomp.GetPropertyString("InternalUse:TreatAs", True, "") = "FieldFilter" Then
                    GoTo CheckDataSource
                End If
                Continue While
            End If
            If fcomp.Type = "FieldValue" Then
                If fcomp.GetAttribute("FieldDisplayStyle", "") = "DropDownList" OrElse fcomp.GetAttribute("FieldDisplayStyle", "") = "ListBox" OrElse fcomp.GetAttribute("FieldDisplayStyle", "") = "RadioButtonList" OrElse fcomp.GetAttribute("FieldDisplayStyle", "") = "QuickSelector" OrElse fcomp.GetAttribute("FieldDisplayStyle", "") = "Literal" OrElse fcomp.GetAttribute("FieldDisplayStyle", "") = "Label" OrElse fcomp.GetAttribute("FieldDisplayStyle", "") = "TextBox" Then
                    GoTo CheckDataSource
                End If
                Continue While
            End If
            If fcomp.Type = "FieldFilter" Then
                If fcomp.GetAttribute("FieldDisplayStyle", "") = "DropDownList" OrElse fcomp.GetAttribute("FieldDisplayStyle", "") = "ListBox" OrElse fcomp.GetAttribute("FieldDisplayStyle", "") = "RadioButtonList" OrElse fcomp.GetAttribute("FieldDisplayStyle", "") = "QuickSelector" OrElse fcomp.GetAttribute("FieldDisplayStyle", "") = "TextBox" Then
                    GoTo CheckDataSource
                End If
                Continue While
            End If
            Continue While

CheckDataSource:
            ' Candidate order matters because the first match ends the search for this control.
            ' With populate properties present, the populate column comes before the bound column;
            ' otherwise a foreign-key parent column comes before the bound column.
            Dim possibleItems As New List(Of ColumnDefinition)

            'Both datafield and popullate are given in a composite control, but the populateValue column exists for a control in the same table as the primary key table.
            If fcomp.IsPropertyExists("InternalUse:PopulateFrom", True) AndAlso fcomp.IsPropertyExists("InternalUse:PopulateValue", True) Then
                Dim tblName = fcomp.GetPropertyString("InternalUse:PopulateFrom", True, "")
                Dim colName = fcomp.GetPropertyString("InternalUse:PopulateValue", True, "")
                Dim cd As ColumnDefinition = SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedColumnDefinition(tblName, colName)
                If Not cd Is Nothing Then possibleItems.Add(cd)
                cd = SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedColumnDefinition(fcomp.TableName, fcomp.FieldName)
                If Not cd Is Nothing Then possibleItems.Add(cd)
            ElseIf Not fcomp.TableName = "" AndAlso Not fcomp.FieldName = "" Then
                Dim cd = SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedColumnDefinition(fcomp.TableName, fcomp.FieldName)
                If Not cd Is Nothing Then
                    If Not cd Is Nothing AndAlso cd.GetForeignKeys(False, ForeignKey.ForeignKeyType.Explicit) IsNot Nothing AndAlso cd.GetForeignKeys(False, ForeignKey.ForeignKeyType.Explicit).Count > 0 Then
                        Dim fk As ForeignKey = cd.GetForeignKeys(False, ForeignKey.ForeignKeyType.Explicit)(0)
                        If Not fk.Columns Is Nothing AndAlso fk.Columns.Count > 0 Then
                            Dim cd2 = SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedColumnDefinition(fk.ParentTable, CType(fk.Columns(0), ForeignKeyColumn).ParentName)
                            If Not cd2 Is Nothing Then possibleItems.Add(cd2)
                        End If
                    End If
                    possibleItems.Add(cd)
                End If
            End If

            For Each cd In possibleItems
                Dim candidateTableName As String = cd.TableDef.TableName
                Dim candidateName As String = cd.UniqueName
                ' Same-table match: for example, if the current column and the candidate are both
                ' in one table, the payload carries that table and the candidate's unique name.
                ' Continue While moves to the next control, so each control gets at most one entry
                ' and later candidates are ignored.
                If candidateTableName = curColumn.TableDef.TableName AndAlso Not candidateName = "" Then
                    Dim payload As New ItemPayload(fcomp.Name, candidateTableName, candidateName, ie.Current.Value)
                    ret.Add(fcomp.Name, payload)
                    Continue While
                ElseIf Not candidateTableName = curColumn.TableDef.TableName AndAlso Not candidateName = "" Then
                    ' Different table: explicit foreign keys on the current column and on its
                    ' table are searched for one whose parent table and parent column equal the
                    ' candidate. The payload then names the child side, which is the current
                    ' control's table and column.
                    Dim ary As New ArrayList
                    ary.AddRange(curColumn.GetForeignKeys(False, ForeignKey.ForeignKeyType.Explicit))
                    ary.AddRange(curColumn.TableDef.GetForeignKeys(False, ForeignKey.ForeignKeyType.Explicit))

                    For Each fk As ForeignKey In ary
                        For Each fkc As ForeignKeyColumn In fk.Columns
                            ' The ContainsKey check keeps Dictionary.Add from throwing on a
                            ' duplicate name.
                            If Not ret.ContainsKey(fcomp.Name) AndAlso fk.ParentTable = candidateTableName AndAlso fkc.ParentName = candidateName Then
                                'If this relationship came about because our current column is in a different table than the other control's column, we have to pass the name of that current column (the child column in the relationship) into the DependsOn.
                                Dim payload As New ItemPayload(fcomp.Name, fk.ChildTableName, fkc.Name, ie.Current.Value)
                                ret.Add(fcomp.Name, payload)
                                Continue While
                            End If
                        Next
                    Next
                End If
            Next
        End While
        Return ret
    End Function

    ''' <summary>
    ''' Looks up the control's stored DependOn value among the current candidates. It returns
    ''' Nothing when the value is empty, is "No dependency", or names a control that no longer
    ''' qualifies.
    ''' </summary>
    Public Shared Function GetDependOnPayLoad(ByVal cbf As ComponentDefinition, ByVal ctrl As String, ByVal getFormula As Boolean) As ItemPayload
        If cbf Is Nothing OrElse ctrl = "" Then Return Nothing
        Dim cag = cbf.GetCompositor(ctrl, False)
        Dim dependOn = cag.GetPropertyString("DependOn", True, "")
        Dim availableItems = GetAvailableItems(cbf, ctrl, getFormula)
        If availableItems.ContainsKey(dependOn) Then
            Return availableItems(dependOn)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Always rebuilds the candidates with getFormula True. Return Nothing converts to False in a
    ''' Boolean function, so any name not among the candidates yields False.
    ''' </summary>
    Public Shared Function IstDependOnValid(ByVal cbf As ComponentDefinition, ByVal ctrl As String, ByVal dependOn As String) As Boolean
        If cbf Is Nothing OrElse ctrl = "" OrElse dependOn = "" Then Return False
        Dim availableItems = GetAvailableItems(cbf, ctrl, True)
        If availableItems.ContainsKey(dependOn) Then
            Return True
        End If
        Return Nothing
    End Function
End Class
End Namespace
