' Finds field value and field filter groups shown as QuickSelector and converts each one the user
' selects into a list control. SearchFile adds one grid row per matching group, with a payload
' that carries the definition path and group name. PocessUpdateForSelectedItem then uses that name
' to look the group up again and rewrite its display style and passthrough attributes.
#Region "using"
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports GalvaVik.Designer.Cdf
#End Region 'using

Namespace DesignerUI.IXVIVAN
Partial Friend Class ConvertToListControl
    Inherits GenericSelectStep

    Public Sub New()
        MyBase.New()
        InitializeComponent()

        ' The single read-only column fills the grid width and shows the group name that
        ' SearchFile passes as each row's only string.
        Dim objResultColumn As New DataGridViewTextBoxColumn()
        objResultColumn.HeaderText = "Control Name"
        objResultColumn.Name = "ControlName"
        objResultColumn.ReadOnly = True
        objResultColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill

        dgvResult.Columns.AddRange(New DataGridViewColumn() {objResultColumn})

    End Sub

    Friend Overrides Sub SearchFile(ByVal cbf As GalvaVik.Designer.Cdf.ComponentDefinition)
        Dim cgs(-1) As ComponentAttributeGroup
        cgs = cbf.GetCompositors("")

        ' A group is listed only if its name passes the filter, its type is FieldValue or
        ' FieldFilter, and its FieldDisplayStyle attribute is QuickSelector.
        For Each cg As ComponentAttributeGroup In cgs
            If Match(ControlNameFilter, cg.Name) Then
                If (cg.Type = "FieldValue" OrElse cg.Type = "FieldFilter") Then
                    Dim displayStyle As String = cg.GetAttribute("FieldDisplayStyle", "")
                    If (displayStyle = "QuickSelector") Then
                        Dim payload As New BMWpayload(cbf.GetCdfPath(), cg.Name)
                        AddRow(cbf, payload, New String() {cg.Name})
                    End If
                End If
            End If
        Next
    End Sub

    Friend Overrides Sub PocessUpdateForSelectedItem(ByVal cbf As GalvaVik.Designer.Cdf.ComponentDefinition, ByVal payload As BMWpayload)
        Dim cg As ComponentAttributeGroup = cbf.GetCompositor(payload.ControlName, True)

        ' If the stored name no longer resolves, the assert flags it in debug builds and the
        ' definition is left unchanged.
        If (cg Is Nothing) Then
            Debug.Assert(False)
            Return
        End If

        Dim isMultiSelect As Boolean = (cg.GetPropertyString("SelectionMode", True, "") = "Multiple")

        ' Only a filter whose SelectionMode is Multiple becomes a ListBox with type-ahead on key
        ' press; every other case, including a multi-select field value, becomes a DropDownList.
        If (isMultiSelect AndAlso cg.Type = "FieldFilter") Then
            cg.CreateOrUpdateAttribute("FieldDisplayStyle", "ListBox")
            cg.CreateOrUpdatePassthroughAttribute("onkeypress", "dropDownListTypeAhead(this,false)")
        Else
            cg.CreateOrUpdateAttribute("FieldDisplayStyle", "DropDownList")
        End If

        ' Field values get field_input styling and stop here. Filters get Filter_Input and a
        ' MaxGeneratedItems cap of 500, but only when the property is absent, so an existing limit
        ' is kept.
        If (cg.Type = "FieldValue") Then
            cg.CreateOrUpdatePassthroughAttribute("CssClass", "field_input")
            Return
        Else
            cg.CreateOrUpdatePassthroughAttribute("CssClass", "Filter_Input")
            If (cg.IsPropertyExists("MaxGeneratedItems", False) = False) Then
                cg.CreateOrUpdatePassthroughAttribute("MaxGeneratedItems", "500")
            End If
        End If
    End Sub 'PocessUpdateForSelectedItem

End Class 'ConvertToListControl

End Namespace 'IXVIVAN
