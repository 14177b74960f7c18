' Finds dropdown-list and list-box field controls in component definitions and converts the ones
' the user selects to the QuickSelector display style. SearchFile runs once per scanned file, and
' each match adds a grid row tagged with a payload holding the file path and the control name.
' PocessUpdateForSelectedItem later receives that same payload, finds the control by name and
' rewrites its attributes in memory; the caller saves the file.
Imports GalvaVik.Designer

Namespace DesignerUI.IXVIVAN
<System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
Friend Class ConvertToQS
    Inherits GalvaVik.DesignerUI.IXVIVAN.GenericSelectStep

    Private Const dropdownList As String = "Dropdown List"
    Private Const listBox As String = "List Box"

    ''' <summary>
    ''' Adds two read-only columns to the result grid, with Control Type filling the remaining
    ''' width. The filter items pair the labels shown to the user with the stored FieldDisplayStyle
    ''' values, so matching is done against the stored value.
    ''' </summary>
    Sub New()
        InitializeComponent()

        Dim colControlName As New Windows.Forms.DataGridViewTextBoxColumn()
        Dim colControlType As New Windows.Forms.DataGridViewTextBoxColumn()

        colControlName.HeaderText = "Control Name"
        colControlName.Name = "ControlName"
        colControlName.ReadOnly = True

        colControlType.AutoSizeMode = Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        colControlType.HeaderText = "Control Type"
        colControlType.Name = "Control Type"
        colControlType.ReadOnly = True

        dgvResult.Columns.AddRange(New Windows.Forms.DataGridViewColumn() {colControlName, colControlType})

        ControlTypeFilter.AddItem(dropdownList, "DropDownList")
        ControlTypeFilter.AddItem(listBox, "ListBox")
    End Sub

    Friend Overrides Sub SearchFile(ByVal cbf As Cdf.ComponentDefinition)
        If cbf.IsSelfAttributeExisting("MasterLayout") Then
            ' The layout path is given backslashes before being passed to GetMasterPageDeviceSize.
            ' A result equal to 0 ends the search of this file before any controls are examined.
            Dim sizeString As String = PageBuilder.PageUtils.GetMasterPageDeviceSize(cbf.GetSelfAttribute("MasterLayout", Nothing).Replace("/", "\"), False)
            If sizeString = 0 Then
                Return
            End If
        End If
        Dim compGroups() As Cdf.ComponentAttributeGroup = cbf.GetCompositors("")
        For Each compGroup As Cdf.ComponentAttributeGroup In compGroups
            If Match(ControlNameFilter, compGroup.Name) Then
                ' Only FieldValue and FieldFilter groups are considered, and among those only the
                ' ones whose stored display style passes the type filter.
                If compGroup.Type = "FieldValue" OrElse compGroup.Type = "FieldFilter" Then
                    Dim fieldDisplayStyle As String = compGroup.GetAttribute("FieldDisplayStyle", "")
                    If Match(ControlTypeFilter, fieldDisplayStyle) Then
                        Dim payload As New BMWpayload(cbf.GetCdfPath(), compGroup.Name)
                        ' The label shown in the grid is chosen from the stored value. A style
                        ' that passes the filter but is neither ListBox nor DropDownList adds no
                        ' row.
                        If fieldDisplayStyle = "ListBox" Then
                            AddRow(cbf, payload, compGroup.Name, listBox)
                        ElseIf fieldDisplayStyle = "DropDownList" Then
                            AddRow(cbf, payload, compGroup.Name, dropdownList)
                        End If
                    End If
                End If
            End If
        Next
    End Sub

    Friend Overrides Sub PocessUpdateForSelectedItem(ByVal cbf As Cdf.ComponentDefinition, ByVal payload As BMWpayload)
        ' The control is looked up again by the name saved in the payload. If it has since been
        ' removed, the row is skipped and the file is left unchanged.
        Dim compGroup As Cdf.ComponentAttributeGroup = cbf.GetCompositor(payload.ControlName, True)
        If compGroup Is Nothing Then
            Return
        End If

        compGroup.CreateOrUpdateAttribute("FieldDisplayStyle", "QuickSelector")
        compGroup.RemoveProperty("onkeypress", False)
        compGroup.RemoveProperty("CssClass", True)
        ' MaxGeneratedItems is added only to FieldFilter controls, and only when no such property
        ' exists yet, so a value set earlier is not overwritten with 500.
        If compGroup.Type = "FieldFilter" AndAlso Not compGroup.IsPropertyExists("MaxGeneratedItems", False) Then
            compGroup.CreateOrUpdatePassthroughAttribute("MaxGeneratedItems", "500")
        End If
    End Sub

End Class
End Namespace
