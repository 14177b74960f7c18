' Builds default attribute groups for new compositors, classifies tag, command and use-type names,
' and reads or sets the selection of a Windows Forms combo box holding RichListItem or web
' ListItem objects. FindTableCompositorNames only reads a Cdf.ComponentDefinition, while
' DeleteEventBindingFromSelf writes that definition's self event bindings back. Tag, command and
' use-type names are lower-cased with InvariantLCase on both sides, so their case does not matter.
' FindTableCompositorNames instead matches "Table" exactly.
Imports System.Collections
Imports System.Web.UI.WebControls
Imports BaseClasses.Data
Imports GalvaVik.Designer.Cdf.Constants

Namespace Designer
Friend Class BinderUtils

    Friend Shared Function CreateDefaultCompositor(ByVal name As String, ByVal type As String, ByVal deviceSize As DeviceSizeEnum) As Cdf.ComponentAttributeGroup

        ' Only DeviceSizeEnum.Small adds "Mobile" to the layout control name, so Small yields
        ' ..\Shared\ThemeButtonMobile.ascx and every other size yields ..\Shared\ThemeButton.ascx.
        Dim mobilePostfix As String = ""
        Select Case deviceSize
            Case DeviceSizeEnum.Small
                mobilePostfix = "Mobile"
            Case Else
        End Select

        Dim attributeGroup As New Cdf.ComponentAttributeGroup(name, type)

        ' Add layout attribute for compositor of type button
        If BaseClasses.Utils.StringUtils.InvariantEquals(type, "Button", True) Then
            attributeGroup.CreateOrUpdateAttribute("Layout", "..\Shared\ThemeButton" & mobilePostfix & ".ascx")
            attributeGroup.CreateOrUpdatePassthroughAttribute("Button-Text", "Button")
            attributeGroup.CreateOrUpdatePassthroughAttribute("Button-ToolTip", "Button")
        End If

        ' Causes validation is a passthrough property so we need to create the attribute group with this value.
        If BaseClasses.Utils.StringUtils.InvariantEquals(type, "Button", True) Then
            ' Button uses the prefixed "Button-CausesValidation" passthrough key, while
            ' LinkButton, PushButton and ImageButton use plain "CausesValidation". Any other type
            ' gets no validation attribute, so a new button-like type needs its own branch here.
            attributeGroup.CreateOrUpdatePassthroughAttribute("Button-CausesValidation", "false")
        ElseIf BaseClasses.Utils.StringUtils.InvariantEquals(type, "LinkButton", True) OrElse _
           BaseClasses.Utils.StringUtils.InvariantEquals(type, "PushButton", True) OrElse _
           BaseClasses.Utils.StringUtils.InvariantEquals(type, "ImageButton", True) Then
            attributeGroup.CreateOrUpdatePassthroughAttribute("CausesValidation", "false")
        End If

        Return attributeGroup

    End Function

    ' Can tableName have a table block declaration of tagTypeName.
    Friend Shared Function TagTypeIsBindable(ByVal tagTypeName As String) As Boolean

        ' Any name outside the listed template, Group and Page tags returns True, including
        ' unknown or misspelled names.
        Select Case BaseClasses.Utils.StringUtils.InvariantLCase(tagTypeName)
            Case BaseClasses.Utils.StringUtils.InvariantLCase("AlternatingItemTemplate"), _
                 BaseClasses.Utils.StringUtils.InvariantLCase("FooterTemplate"), _
                 BaseClasses.Utils.StringUtils.InvariantLCase("Group"), _
                 BaseClasses.Utils.StringUtils.InvariantLCase("HeaderTemplate"), _
                 BaseClasses.Utils.StringUtils.InvariantLCase("ItemTemplate"), _
                 BaseClasses.Utils.StringUtils.InvariantLCase("SeparatorTemplate"), _
                 BaseClasses.Utils.StringUtils.InvariantLCase("Page")
                Return False
        End Select

        Return True
    End Function

    ''' <summary>
    ''' Any selected item that is not a RichListItem is cast to ListItem, so other item types make
    ''' CType throw. Returns Nothing when nothing is selected.
    ''' </summary>
    Friend Shared Function GetSelectedItemValue(ByVal comboList As System.Windows.Forms.ComboBox) As String
        If Not (comboList.SelectedItem Is Nothing) Then
            If TypeOf comboList.SelectedItem Is RichListItem Then
                Return DirectCast(comboList.SelectedItem, RichListItem).Value
            Else
                Return CType(comboList.SelectedItem, ListItem).Value
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Mirrors GetSelectedItemValue but returns Text, with the same two accepted item types and
    ''' Nothing for no selection.
    ''' </summary>
    Friend Shared Function GetSelectedItemText(ByVal comboList As System.Windows.Forms.ComboBox) As String
        If Not (comboList.SelectedItem Is Nothing) Then
            If TypeOf comboList.SelectedItem Is RichListItem Then
                Return DirectCast(comboList.SelectedItem, RichListItem).Text
            Else
                Return CType(comboList.SelectedItem, ListItem).Text
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Counts positions while walking the items and selects the first one whose Value equals val.
    ''' If none matches, SelectedIndex is left as it was. The flag must match the actual item type,
    ''' because each item is cast to the typed loop variable.
    ''' </summary>
    Friend Shared Sub SetSelectedItemValue(ByRef comboList As System.Windows.Forms.ComboBox, ByVal val As String, Optional ByVal itemTypeIsRichListItem As Boolean = False)
        If Not itemTypeIsRichListItem Then
            Dim pos As Integer = 0
            Dim listItem As ListItem
            For Each listItem In comboList.Items
                If listItem.Value = val Then
                    comboList.SelectedIndex = pos
                    Return
                End If
                pos += 1
            Next
        Else
            Dim pos As Integer = 0
            Dim listItem As RichListItem
            For Each listItem In comboList.Items
                If listItem.Value = val Then
                    comboList.SelectedIndex = pos
                    Return
                End If
                pos += 1
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns the keys of attribute groups whose Type attribute is exactly "Table", case-sensitive
    ''' unlike the other helpers here. Groups without a Type attribute yield Nothing, which never
    ''' equals "Table". The result is an empty list when no group matches.
    ''' </summary>
    Friend Shared Function FindTableCompositorNames(ByVal cbf As Cdf.ComponentDefinition) As ArrayList
        Dim tableKeys As New ArrayList
        For Each de As DictionaryEntry In cbf.GetAttributeGroups()
            Dim cag As Cdf.ComponentAttributeGroup = de.Value
            Dim type As String = cag.GetAttribute("Type", Nothing)
            If type = "Table" Then
                tableKeys.Add(de.Key)
            End If
        Next
        FindTableCompositorNames = tableKeys
    End Function

    ''' <summary>
    ''' Drops every pair whose producer and consumer string forms both match, so duplicate bindings
    ''' all go. Surviving pairs are rebuilt from their strings, and the new list replaces the
    ''' definition's self bindings as a whole.
    ''' </summary>
    Friend Shared Sub DeleteEventBindingFromSelf(ByVal cbf As Cdf.ComponentDefinition, ByVal pName As String, ByVal cName As String)
        Dim eventBindings As ArrayList = cbf.GetEventBindingsForSelf()
        Dim newEventBindings As New ArrayList
        For Each pair As Cdf.ComponentDefinitionTypes.ProducerConsumerPair In eventBindings
            If pair.Producer.ToString() = pName AndAlso pair.Consumer.ToString() = cName Then
                ' Skip this event binding (which deletes it!)
            Else
                newEventBindings.Add(New Cdf.ComponentDefinitionTypes.ProducerConsumerPair(pair.Producer.ToString(), pair.Consumer.ToString()))
            End If
        Next
        cbf.setEventBindingsInSelf(newEventBindings)
    End Sub

    ''' <summary>
    ''' IsBuiltInCommand reads these member names through Enum.GetNames, so adding, renaming or
    ''' removing a member changes which command names count as built-in.
    ''' </summary>
    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
    Friend Enum EventTypes
        Custom
        AddRecord
        DataChanged
        DataReaderCreated
        DeleteRecord
        ExportData
        ImportCSV
        ReportData
        ExportToWord
        ExportDataExcel
        FilterData
        LogOut
        Redirect
        ResetData
        ResetFilters
        Search
        UpdateData
        UpdatePanels
        ExpandCollapseRow
    End Enum

    ''' <summary>
    ''' Custom is rejected first even though it is a member, so it is never built-in. Other names
    ''' match the member names case-insensitively, e.g. "updatedata" returns True and "Custom"
    ''' returns False.
    ''' </summary>
    Friend Shared Function IsBuiltInCommand(ByVal commandName As String) As Boolean
        If BaseClasses.Utils.StringUtils.InvariantLCase(commandName) = BaseClasses.Utils.StringUtils.InvariantLCase("Custom") Then
            Return False
        End If
        Dim names As String() = System.Enum.GetNames(GetType(EventTypes))
        Dim name As String
        For Each name In names
            If BaseClasses.Utils.StringUtils.InvariantLCase(name) = BaseClasses.Utils.StringUtils.InvariantLCase(commandName) Then
                Return True
            End If
        Next name
        Return False
    End Function

    ''' <summary>
    ''' Each recognised use type maps to the compositor type of the same name, except "Any", which
    ''' maps to "UserControl". Unrecognised or empty use types also fall back to "UserControl".
    ''' </summary>
    Friend Shared Function ConvertUseTypeToCompositorType(ByVal useType As String) As String
        Select Case BaseClasses.Utils.StringUtils.InvariantLCase(useType)
            Case BaseClasses.Utils.StringUtils.InvariantLCase("Any")
                Return "UserControl"
            Case BaseClasses.Utils.StringUtils.InvariantLCase("Button")
                Return "Button"
            Case BaseClasses.Utils.StringUtils.InvariantLCase("Footer")
                Return "Footer"
            Case BaseClasses.Utils.StringUtils.InvariantLCase("Header")
                Return "Header"
            Case BaseClasses.Utils.StringUtils.InvariantLCase("Menu")
                Return "Menu"
            Case BaseClasses.Utils.StringUtils.InvariantLCase("Pagination")
                Return "Pagination"
            Case BaseClasses.Utils.StringUtils.InvariantLCase("RangeFilter")
                Return "RangeFilter"
            Case BaseClasses.Utils.StringUtils.InvariantLCase("Search")
                Return "Search"
            Case BaseClasses.Utils.StringUtils.InvariantLCase("UserControl")
                Return "UserControl"
            Case Else
                Return "UserControl"
        End Select
    End Function

    ''' <summary>
    ''' Returns "" both for an empty name and when GetTableData finds no definition. Callers
    ''' therefore cannot tell a missing table from no table. An empty name skips the lookup
    ''' entirely.
    ''' </summary>
    Friend Shared Function GetDBConnectionNameFromGivenTable(ByVal tableName As String) As String
        If tableName = "" Then
            Return ""
        End If

        Dim xmlTdef As SchemaManagement.XmlTableDefinition = ApplicationFunctions.GetTableData(tableName, False)
        If IsNothing(xmlTdef) Then
            Return ""
        End If
        Return xmlTdef.ConnectionName
    End Function
End Class
End Namespace
