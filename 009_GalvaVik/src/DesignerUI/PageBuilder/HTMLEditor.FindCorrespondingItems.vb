' Finds the page items that belong with a bound field value, and rewrites the page when the HTML
' of one item is edited by hand. Each finder walks every item in _lookupTable and resolves an
' item's "NAME" to its compositor through PagePropertiesPageUtils.GetCompositor(ComponentBinding,
' name). It reads the table and field from that compositor and keeps an item only when both match
' and its RecordPanelID is the same object as the panel's. Some finders chain: the field-label
' search asks the filter-label search, which asks the filter search. SaveHTMLForItemID runs
' between BeginEdit and EndEdit, repairs cell markup, rebuilds the layout text, reloads it and
' reselects the item by its ID.
#Region " Imports "

Imports System.Text
Imports System.Globalization

Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.DesignerUI.Main
#End Region

Namespace DesignerUI.PageBuilder
    Partial Friend Class HTMLEditor
        Implements HTMLUpdator

#Region " Methods "
#Region " Const "
        '** Initial capacity of the layout builder.
        Private Const DefaultLayoutBuilderSize As Integer = 50000
        '** The GEN tags whose simple close tags are dropped and whose open tags are made
        '** self-closing, each between ";" so that ";" & tagName & ";" finds one whole name.
        Friend Const TagsToConsolidate As String = ";GEN:FIELDLABEL;GEN:FIELDVALUE;GEN:BUTTON;GEN:LINKBUTTON;GEN:IMAGEBUTTON;GEN:PUSHBUTTON;GEN:RECORD;GEN:TABLE;GEN:FIELDSTATISTIC;GEN:FIELDFILTER;GEN:SEARCHFILTER;GEN:TEMPLATE;GEN:IMAGE;GEN:INSERT;GEN:HEADER;GEN:FOOTER;GEN:MENU;GEN:PAGINGCONTROL;GEN:PAGINATION;GEN:HTML;GEN:TEXT;GEN:CATEGORYFILTER;GEN:SELECTION;GEN:LITERAL;GEN:USE;GEN:LABEL;GEN:HYPERLINK;"
#End Region

#Region " Find Corresponding Items "
        ''' <summary>
        ''' Returns the first GEN:FIELDVALUE in the lookup table's enumeration order whose
        ''' compositor names tableName and fieldName and whose RecordPanelID is the same object as
        ''' the panel's; returns Nothing for a Nothing panel or when no item matches.
        ''' </summary>
        Private Function FindCorrespondingFieldValue(ByVal panel As RecordInfo, ByVal tableName As String, ByVal fieldName As String) As HTMLEditor.HTMLItem
            If IsNothing(panel) Then
                Return Nothing
            End If
            Dim currentItem As BaseItem
            ' Scans every item, so the cost grows with page size, and when several values qualify
            ' the enumeration order decides which one is returned.
            For Each de As DictionaryEntry In _lookupTable
                'Compare to the one with the right table and field 
                'and return if there any further links.
                currentItem = CType(de.Value, BaseItem)
                If currentItem.TagName = "GEN:FIELDVALUE" Then
                    Dim fieldValue As HTMLItem
                    fieldValue = CType(currentItem, HTMLItem)
                    Dim name As String
                    ' In VB a Nothing string equals "", so an item with no NAME attribute also
                    ' fails the test below and is skipped.
                    name = fieldValue("NAME")
                    If name <> "" Then
                        Dim compositor As ComponentAttributeGroup
                        compositor = PagePropertiesPageUtils.GetCompositor(ComponentBinding, name)
                        If Not IsNothing(compositor) Then
                            ' Both names start empty, so a compositor with no table source
                            ' compares "" against tableName and matches only when the caller also
                            ' passed "".
                            Dim tblName As String = ""
                            Dim fldName As String = ""
                            '** if not exist, skip this item.
                            If compositor.IsPropertyExists("Table", False) Then
                                ' Source order for the table name is the "Table" property, then
                                ' the "InternalUse:Table" property, then the "Table" attribute;
                                ' the first one present wins, even if its value is empty.
                                tblName = compositor.GetPropertyString("Table", False, Nothing)
                            ElseIf compositor.IsPropertyExists("InternalUse:Table", False) Then
                                tblName = compositor.GetPropertyString("InternalUse:Table", False, Nothing)
                            ElseIf compositor.IsAttributePresent("Table") Then
                                tblName = compositor.GetAttribute("Table", Nothing)
                            End If
                            If compositor.IsPropertyExists("Field", False) Then
                                fldName = compositor.GetPropertyString("Field", False, Nothing)
                            ElseIf compositor.IsPropertyExists("InternalUse:Field", False) Then
                                fldName = compositor.GetPropertyString("InternalUse:Field", False, Nothing)
                            ElseIf compositor.IsAttributePresent("Field") Then
                                fldName = compositor.GetAttribute("Field", Nothing)
                            End If
                            ' RecordPanelID is compared with Is, by object reference, so two
                            ' equal-looking IDs held in separate objects do not match.
                            If tblName = tableName AndAlso _
                               fldName = fieldName AndAlso _
                               fieldValue.RecordPanelID Is panel.Item.RecordPanelID Then
                                Return fieldValue
                            End If
                        End If
                    End If
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Reads the value's table and field from the compositor's attributes only, and gives up
        ''' unless a filter of the requested format exists for this value; then it looks for that
        ''' filter's label through the overload below.
        ''' </summary>
        Private Function FindCorrespondingFilterFieldLabel(ByVal panel As RecordInfo, _
                                                           ByVal fieldValue As HTMLItem, _
                                                           ByVal filterFormat As FilterInfo.FilterFormatType) _
                                                           As HTMLItem
            Dim name As String
            name = fieldValue("NAME")
            If name = "" Then
                Return Nothing
            End If
            Dim compositor As ComponentAttributeGroup
            compositor = PagePropertiesPageUtils.GetCompositor(ComponentBinding, name)
            If IsNothing(compositor) Then
                Return Nothing
            End If
            ' FindCorrespondingFilter is passed Nothing as the label, so no label cell takes part
            ' in the search; a Nothing result means the field has no filter with filterFormat on
            ' this panel.
            Dim filterItem As BaseItem = FindCorrespondingFilter(panel, _
                                                                 fieldValue, _
                                                                 Nothing, _
                                                                 filterFormat)
            If IsNothing(filterItem) Then
                Return Nothing
            End If
            Dim tblName As String
            tblName = ""
            Dim fldName As String
            fldName = ""
            ' Unlike the label search, this side needs the "Table" and "Field" attributes
            ' themselves; a compositor with only the properties makes the method return Nothing.
            If compositor.IsAttributePresent("Table") Then
                tblName = compositor.GetAttribute("Table", Nothing)
            Else
                Return Nothing
            End If
            If compositor.IsAttributePresent("Field") Then
                fldName = compositor.GetAttribute("Field", Nothing)
            Else
                Return Nothing
            End If
            Return FindCorrespondingFilterFieldLabel(panel, _
                                                     filterItem, _
                                                     tblName, _
                                                     fldName)
        End Function

        ''' <summary>
        ''' Finds the GEN:FIELDLABEL whose compositor names tableName and fieldName, whose
        ''' RecordPanelID is the panel's, and whose nearest table is the same object as the filter's
        ''' nearest table. filterItem is used only for that table check.
        ''' </summary>
        Private Function FindCorrespondingFilterFieldLabel(ByVal panel As RecordInfo, _
                                                           ByVal filterItem As BaseItem, _
                                                           ByVal tableName As String, _
                                                           ByVal fieldName As String) _
                                                           As HTMLItem
            If IsNothing(panel) Then
                Return Nothing
            End If
            If IsNothing(filterItem) Then
                Return Nothing
            End If

            Dim currentItem As BaseItem
            For Each de As DictionaryEntry In _lookupTable
                'Compare to the one with the right table and field 
                'and return if there any further links.
                currentItem = CType(de.Value, BaseItem)

                If currentItem.TagName = "GEN:FIELDLABEL" Then
                    Dim fieldLabel As HTMLItem
                    fieldLabel = CType(currentItem, HTMLItem)

                    Dim name As String
                    name = fieldLabel("NAME")
                    If name <> "" Then
                        'Make sure we are in the same table as the filter
                        If Not currentItem.FindNearestTable Is filterItem.FindNearestTable Then
                            ' Labels in any other table are skipped before their compositor is
                            ' fetched, so a label for the same field placed next to the grid is
                            ' never taken for the filter's label.
                            Continue For
                        End If
                        Dim compositor As ComponentAttributeGroup
                        compositor = PagePropertiesPageUtils.GetCompositor(ComponentBinding, name)
                        If Not IsNothing(compositor) Then
                            Dim tblName As String = ""
                            Dim fldName As String = ""
                            '** if not exist, skip this item.
                            If compositor.IsPropertyExists("Table", False) Then
                                ' Only the "Table" and "InternalUse:Table" properties are read
                                ' here, with no fallback to the attribute. A label that has only
                                ' the attribute keeps an empty table name and matches only an
                                ' empty tableName.
                                tblName = compositor.GetPropertyString("Table", False, Nothing)
                            ElseIf compositor.IsPropertyExists("InternalUse:Table", False) Then
                                tblName = compositor.GetPropertyString("InternalUse:Table", False, Nothing)
                            End If
                            If compositor.IsPropertyExists("Field", False) Then
                                fldName = compositor.GetPropertyString("Field", False, Nothing)
                            ElseIf compositor.IsPropertyExists("InternalUse:Field", False) Then
                                fldName = compositor.GetPropertyString("InternalUse:Field", False, Nothing)
                            End If
                            If tblName = tableName AndAlso _
                               fldName = fieldName AndAlso _
                               fieldLabel.RecordPanelID Is panel.Item.RecordPanelID Then
                                Return fieldLabel
                            End If
                        End If
                    End If
                End If

            Next

            Return Nothing
        End Function

        ''' <summary>
        ''' Finds the label for a field value in two passes. The first returns a GEN:FIELDLABEL
        ''' bound to the same table and field in the value's row or column. The second looks in the
        ''' value's own table for the item at the offset that panel.FieldValueFormat sets. Returns
        ''' Nothing when the value has no nearest table, the panel is Nothing, or the value's
        ''' compositor lacks a "Table" or "Field" attribute.
        ''' </summary>
        Private Function FindCorrespondingFieldValueFieldLabel(ByVal panel As RecordInfo, _
                                                               ByVal fieldValue As HTMLItem) _
                                                               As BaseItem
            'firstly the table associated with the fieldValue
            Dim fldTable As NestedHTMLItem = fieldValue.FindNearestTable
            If IsNothing(fldTable) Then
                Return Nothing
            End If
            'secondly check the name and panel
            If IsNothing(panel) Then
                Return Nothing
            End If
            Dim name As String
            name = fieldValue("NAME")
            If name = "" Then
                Return Nothing
            End If
            'acquire the compositor
            Dim cp As ComponentAttributeGroup
            cp = PagePropertiesPageUtils.GetCompositor(ComponentBinding, name)
            If IsNothing(cp) Then
                Return Nothing
            End If
            'check table & field
            Dim tableName As String = ""
            Dim fieldName As String = ""
            If cp.IsAttributePresent("Table") Then
                tableName = cp.GetAttribute("Table", Nothing)
            Else
                Return Nothing
            End If
            If cp.IsAttributePresent("Field") Then
                fieldName = cp.GetAttribute("Field", Nothing)
            Else
                Return Nothing
            End If

            ' The value's row and column are the reference points for the row-or-column test in
            ' the first pass and the offset test in the second.
            Dim row As Integer = fieldValue.RowIndex()
            Dim leftColumn As Integer = fieldValue.ColumnIndex()

            'Find fieldlabels first.
            Dim labelName As String
            Dim fieldlabel As HTMLItem
            Dim currentItem As BaseItem
            ' First pass: GEN:FIELDLABEL items whose compositor is bound to the same table and
            ' field.
            For Each de As DictionaryEntry In _lookupTable
                currentItem = CType(de.Value, BaseItem)
                If currentItem.TagName = "GEN:FIELDLABEL" Then
                    fieldlabel = CType(currentItem, HTMLItem)

                    'Skip a label outside the field's table when the
                    'filter label of the field sits in the label's table.
                    Dim fieldFilter As HTMLItem
                    ' The result depends only on panel and fieldValue, so every label in the loop
                    ' sees the same filter label, or Nothing when the field has no filter placed
                    ' above the table.
                    fieldFilter = FindCorrespondingFilterFieldLabel(panel, fieldValue, FilterInfo.FilterFormatType.AboveTable)
                    ' A label in another table is dropped only when that other table also holds
                    ' the filter label above the table, so that filter label is not returned as
                    ' the field's caption.
                    If (Not fieldlabel.FindNearestTable Is fldTable) Then
                        If Not IsNothing(fieldFilter) AndAlso fieldFilter.FindNearestTable Is currentItem.FindNearestTable Then
                            'Try another label
                            Continue For
                        End If
                    End If

                    labelName = fieldlabel("NAME")
                    If labelName = "" Then
                        Continue For
                    End If

                    ' Both tests must fail for a skip, so a label in the same row or the same
                    ' column passes. For a value at row 3, column 2, a label at row 1, column 2 is
                    ' kept and one at row 1, column 4 is skipped.
                    If fieldlabel.RowIndex() <> row AndAlso fieldlabel.ColumnIndex <> leftColumn Then
                        Continue For
                    End If
                    Dim compositor As ComponentAttributeGroup
                    compositor = PagePropertiesPageUtils.GetCompositor(ComponentBinding, labelName)
                    If IsNothing(compositor) Then
                        Continue For
                    End If
                    Dim tblName As String = ""
                    Dim fldName As String = ""
                    '** if not exist, skip this item.
                    If compositor.IsAttributePresent("Table") Then
                        ' Here the "Table" attribute is read first, then the "Table" property,
                        ' then "InternalUse:Table", which is the reverse of the order used in
                        ' FindCorrespondingFieldValue.
                        tblName = compositor.GetAttribute("Table", Nothing)
                    ElseIf compositor.IsPropertyExists("Table", False) Then
                        tblName = compositor.GetPropertyString("Table", False, Nothing)
                    ElseIf compositor.IsPropertyExists("InternalUse:Table", False) Then
                        tblName = compositor.GetPropertyString("InternalUse:Table", False, Nothing)
                    End If
                    If compositor.IsAttributePresent("Field") Then
                        fldName = compositor.GetAttribute("Field", Nothing)
                    ElseIf compositor.IsPropertyExists("Field", False) Then
                        fldName = compositor.GetPropertyString("Field", False, Nothing)
                    ElseIf compositor.IsPropertyExists("InternalUse:Field", False) Then
                        fldName = compositor.GetPropertyString("InternalUse:Field", False, Nothing)
                    End If
                    ' The first label that matches table, field and panel ends the search, so the
                    ' second pass runs only when no bound label sits in the value's row or column.
                    If tblName = tableName AndAlso _
                       fldName = fieldName AndAlso _
                       fieldlabel.RecordPanelID Is panel.Item.RecordPanelID Then
                        Return fieldlabel
                    End If
                End If
            Next

            '**
            '** otherwise look for a label next to the field value
            '**
            Dim newTable As NestedHTMLItem
            ' Second pass: candidates must have this same table object as their nearest table;
            ' items in nested or sibling tables are ignored.
            newTable = fieldValue.FindNearestTable
            ' Keeps the most recent candidate at the right offset. A candidate marked preferred is
            ' returned as soon as it is found, so preferredLabel is returned only when none of
            ' them is preferred.
            Dim preferredLabel As BaseItem
            preferredLabel = Nothing
            For Each de As DictionaryEntry In _lookupTable
                'Compare to the one with the right table and field 
                'and return if there any further links.
                currentItem = CType(de.Value, BaseItem)

                If currentItem.FindNearestTable Is newTable Then
                    Dim retItem As BaseItem
                    retItem = Nothing
                    ' A candidate is preferred when its text or name ties it to this field, and
                    ' such a candidate at the expected position ends the search at once.
                    Dim preferred As Boolean = False
                    Select Case currentItem.TagName
                        Case "TEXT"
                            ' Plain text inside a layout box is never a candidate; any other TEXT
                            ' item in the table is a candidate, and it is preferred when its text
                            ' reads as the field's caption.
                            If Not currentItem.IsInsideLayoutBox Then
                                retItem = currentItem
                                Dim textEntry As TextItem
                                textEntry = CType(currentItem, TextItem)
                                Dim fllbl As String
                                ' The field name goes through CommonUtils.ConvertDBNameToUIName
                                ' and then both sides are uppercased with the invariant culture,
                                ' so the match ignores case. If the UI name were "Order Date", the
                                ' texts "order date", "Order Date:" and "ORDER DATE ID:" would all
                                ' be preferred.
                                fllbl = CommonUtils.ConvertDBNameToUIName(fieldName, True).ToUpper(CultureInfo.InvariantCulture)
                                Dim txtlbl As String
                                txtlbl = textEntry.Text.ToUpper(CultureInfo.InvariantCulture)
                                If (txtlbl = fllbl) OrElse _
                                   (txtlbl = fllbl + ":") OrElse _
                                   (txtlbl = fllbl + " ID") OrElse _
                                   (txtlbl = fllbl + " ID:") Then
                                    preferred = True
                                End If
                            End If
                        ' Literals and labels become candidates by position only and are never
                        ' preferred, so one wins only as the fallback preferredLabel.
                        Case "GEN:LITERAL", "GEN:LABEL"
                            retItem = currentItem
                        Case "GEN:FIELDLABEL"
                            Dim fl As HTMLItem
                            Dim ffl As HTMLItem
                            fl = CType(currentItem, HTMLItem)
                            ' The same filter-label exclusion as in the first pass, so a field
                            ' label that belongs to a filter above the table cannot become the
                            ' caption here either.
                            ffl = FindCorrespondingFilterFieldLabel(panel, fieldValue, FilterInfo.FilterFormatType.AboveTable)
                            If (Not fl.FindNearestTable Is fldTable) Then
                                If Not IsNothing(ffl) AndAlso ffl.FindNearestTable Is currentItem.FindNearestTable Then
                                    Continue For
                                End If
                            End If
                            labelName = fl("NAME")
                            If labelName = "" Then
                                Continue For
                            End If
                            ' Same row-or-column condition as in the first pass: a label is
                            ' skipped only when both its row and its column differ from the
                            ' value's.
                            If fl.RowIndex() <> row AndAlso fl.ColumnIndex <> leftColumn Then
                                Continue For
                            End If
                            Dim compositor As ComponentAttributeGroup
                            compositor = PagePropertiesPageUtils.GetCompositor(ComponentBinding, labelName)
                            If IsNothing(compositor) Then
                                Continue For
                            End If
                            Dim tblName As String = ""
                            Dim fldName As String = ""
                            '** if not exist, skip this item.
                            If compositor.IsAttributePresent("Table") Then
                                tblName = compositor.GetAttribute("Table", Nothing)
                            ElseIf compositor.IsPropertyExists("Table", False) Then
                                tblName = compositor.GetPropertyString("Table", False, Nothing)
                            ElseIf compositor.IsPropertyExists("InternalUse:Table", False) Then
                                tblName = compositor.GetPropertyString("InternalUse:Table", False, Nothing)
                            End If
                            If compositor.IsAttributePresent("Field") Then
                                fldName = compositor.GetAttribute("Field", Nothing)
                            ElseIf compositor.IsPropertyExists("Field", False) Then
                                fldName = compositor.GetPropertyString("Field", False, Nothing)
                            ElseIf compositor.IsPropertyExists("InternalUse:Field", False) Then
                                fldName = compositor.GetPropertyString("InternalUse:Field", False, Nothing)
                            End If
                            ' Only labels missing a table or a field binding are taken here. Fully
                            ' bound labels in the value's row or column were already handled by
                            ' the first pass and would have been returned there if they matched.
                            If tblName = "" OrElse fldName = "" Then
                                '**
                                '** In this case, we have to make sure literal exist with it
                                '**
                                If fl.RecordPanelID Is panel.Item.RecordPanelID Then
                                    ' The unbound label becomes a candidate as soon as it shares
                                    ' the panel, and the name checks below decide only whether it
                                    ' is preferred.
                                    retItem = fl
                                    Dim lhs As String, rhs As String
                                    ' Only the digits 0 to 3 are stripped. For a value named
                                    ' "Amount1" and a label named "Amount2Label", lhs becomes
                                    ' "Amount" and rhs becomes "AmountLabel", which starts with
                                    ' lhs, so the label is preferred; a "4" in either name would
                                    ' stay.
                                    lhs = name.Replace("0", "").Replace("1", "").Replace("2", "").Replace("3", "")
                                    rhs = labelName.Replace("0", "").Replace("1", "").Replace("2", "").Replace("3", "")
                                    'the same name for two items means that the labels belong together
                                    If rhs.StartsWith(lhs) Then
                                        preferred = True
                                    Else
                                        Dim allcap As String
                                        ' When the names do not line up, the label's
                                        ' PrefixTextDateFilter property text is compared,
                                        ' uppercased, to the field's UI caption with or without a
                                        ' trailing colon.
                                        allcap = CommonUtils.ConvertDBNameToUIName(fieldName, True).ToUpper(CultureInfo.InvariantCulture)
                                        compositor = PagePropertiesPageUtils.GetCompositor(ComponentBinding, labelName)
                                        If Not IsNothing(compositor) Then
                                            If compositor.IsPropertyExists(PrefixTextDateFilter, True) Then
                                                Dim pf As String = compositor.GetPropertyString(PrefixTextDateFilter, False, Nothing).ToUpper(CultureInfo.InvariantCulture)
                                                If pf = allcap OrElse pf = allcap + ":" Then
                                                    preferred = True
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                    End Select
                    ' Every candidate, preferred or not, must also stand at the offset set by the
                    ' panel's field-value orientation to count.
                    If Not IsNothing(retItem) Then
                        Dim xoff As Integer = 0
                        Dim yoff As Integer = 0
                        ' The offset points from the value to where its label should sit. For a
                        ' value at row 5, column 3 in AboveAndBelowHorizontal the label must be at
                        ' row 4, column 3; in SideBySide it must be at row 5, column 2; in
                        ' SingleCell it must be in the same cell. Any other format leaves both
                        ' offsets at 0.
                        Select Case panel.FieldValueFormat
                            Case RecordInfo.FieldValueOrientationType.AboveAndBelowHorizontal
                                xoff = 0
                                yoff = -1
                            Case RecordInfo.FieldValueOrientationType.AboveAndBelowVertical
                                xoff = 0
                                yoff = -1
                            Case RecordInfo.FieldValueOrientationType.SideBySide
                                xoff = -1
                                yoff = 0
                            Case RecordInfo.FieldValueOrientationType.SingleCell
                                xoff = 0
                                yoff = 0
                        End Select
                        ' A candidate at any other position is dropped, even when its text is the
                        ' field's caption.
                        If retItem.ColumnIndex = fieldValue.ColumnIndex + xoff AndAlso _
                           retItem.RowIndex = fieldValue.RowIndex + yoff Then
                            ' A later well-placed candidate overwrites an earlier one, so the last
                            ' one in enumeration order is the one kept.
                            preferredLabel = retItem
                            If preferred Then
                                Return retItem
                            End If
                        End If

                    End If
                End If
            Next

            ' Nothing when no candidate in the value's table stood at the expected offset.
            Return preferredLabel
        End Function

        ''' <summary>
        ''' Returns the GEN:FIELDFILTER bound to the same table and field as fieldValue on this
        ''' panel, but only when the panel's filter list holds that item with the requested format.
        ''' Returns Nothing when the panel is Nothing, the value has no name or compositor, or its
        ''' compositor lacks a "Table" or "Field" attribute.
        ''' </summary>
        Private Function FindCorrespondingFilter(ByVal panel As RecordInfo, _
                                                 ByVal fieldValue As HTMLItem, _
                                                 ByVal fieldLabel As BaseItem, _
                                                 ByVal filterFormat As FilterInfo.FilterFormatType) _
                                                 As HTMLItem
            ' fldCell is taken from fieldLabel's nearest cell when a label is given, but nothing
            ' below reads it, so the label does not change the result.
            Dim fldCell As NestedHTMLItem = Nothing
            'firstly check the panel
            If IsNothing(panel) Then
                Return Nothing
            End If
            If Not IsNothing(fieldLabel) Then
                fldCell = fieldLabel.FindNearestCell()
            End If

            Dim name As String
            name = fieldValue("NAME")
            If name = "" Then
                Return Nothing
            End If
            'acquire the compositor
            Dim cp As ComponentAttributeGroup
            ' The value's table and field must come from compositor attributes; a value bound only
            ' through properties ends the search here.
            cp = PagePropertiesPageUtils.GetCompositor(ComponentBinding, name)
            If IsNothing(cp) Then
                Return Nothing
            End If

            'check table & field
            Dim tableName As String = ""
            Dim fieldName As String = ""
            If cp.IsAttributePresent("Table") Then
                tableName = cp.GetAttribute("Table", Nothing)
            Else
                Return Nothing
            End If
            If cp.IsAttributePresent("Field") Then
                fieldName = cp.GetAttribute("Field", Nothing)
            Else
                Return Nothing
            End If

            ' row and column are set from the value but are not used in the match below.
            Dim row As Integer = fieldValue.RowIndex()
            Dim column As Integer = fieldValue.ColumnIndex()
            Dim currentItem As BaseItem
            For Each de As DictionaryEntry In _lookupTable
                currentItem = CType(de.Value, BaseItem)

                If currentItem.TagName = "GEN:FIELDFILTER" Then
                    Dim fieldFilter As HTMLItem
                    fieldFilter = CType(currentItem, HTMLItem)

                    ' The name variable is reused for each filter's NAME, so after the loop it no
                    ' longer holds the value's name.
                    name = fieldFilter("NAME")
                    If name = "" Then
                        Continue For
                    End If

                    Dim compositor As ComponentAttributeGroup
                    compositor = PagePropertiesPageUtils.GetCompositor(ComponentBinding, name)
                    If IsNothing(compositor) Then
                        Continue For
                    End If

                    ' Filters take the same attribute-first, then property, then InternalUse order
                    ' as the field-label passes.
                    Dim tblName As String = ""
                    Dim fldName As String = ""
                    '** if not exist, skip this item.
                    If compositor.IsAttributePresent("Table") Then
                        tblName = compositor.GetAttribute("Table", Nothing)
                    ElseIf compositor.IsPropertyExists("Table", False) Then
                        tblName = compositor.GetPropertyString("Table", False, Nothing)
                    ElseIf compositor.IsPropertyExists("InternalUse:Table", False) Then
                        tblName = compositor.GetPropertyString("InternalUse:Table", False, Nothing)
                    End If
                    If compositor.IsAttributePresent("Field") Then
                        fldName = compositor.GetAttribute("Field", Nothing)
                    ElseIf compositor.IsPropertyExists("Field", False) Then
                        fldName = compositor.GetPropertyString("Field", False, Nothing)
                    ElseIf compositor.IsPropertyExists("InternalUse:Field", False) Then
                        fldName = compositor.GetPropertyString("InternalUse:Field", False, Nothing)
                    End If
                    If tblName = tableName AndAlso _
                       fldName = fieldName AndAlso _
                       fieldFilter.RecordPanelID Is panel.Item.RecordPanelID Then

                        ' panel.GetFilter is walked by index from 0 and stops at the first
                        ' Nothing, which ends the panel's list. 9999 only caps the number of
                        ' indexes read.
                        Dim filter As Integer

                        For filter = 0 To 9999
                            Dim currentFilter As FilterInfo = panel.GetFilter(filter)
                            If IsNothing(currentFilter) Then
                                Exit For
                            End If
                            ' Filter entries are matched to the page item by reference. Once this
                            ' item is found, a different format ends the inner loop without a
                            ' result and the outer scan goes on to the next item.
                            If fieldFilter Is currentFilter.Item Then
                                If filterFormat <> currentFilter.Format Then
                                    Exit For
                                End If
                                Return fieldFilter
                            End If
                        Next
                    End If
                End If

            Next

            Return Nothing
        End Function


        ''' <summary>
        ''' Reads the value's table and field from its compositor attributes and delegates to the
        ''' overload below, which finds the GEN:FIELDSTATISTIC of the requested scope for that
        ''' field.
        ''' </summary>
        Private Function FindCorrespondingTotal(ByVal panel As RecordInfo, _
                                                ByVal fieldValue As HTMLItem, _
                                                ByVal isPageTotal As Boolean) _
                                                As HTMLItem
            Dim name As String
            name = fieldValue("NAME")
            If name = "" Then
                Return Nothing
            End If
            Dim compositor As ComponentAttributeGroup
            compositor = PagePropertiesPageUtils.GetCompositor(ComponentBinding, name)
            If IsNothing(compositor) Then
                Return Nothing
            End If
            Dim tblName As String
            tblName = ""
            Dim fldName As String
            fldName = ""
            ' A value bound only through properties, with no "Table" or "Field" attribute, gets no
            ' total.
            If compositor.IsAttributePresent("Table") Then
                tblName = compositor.GetAttribute("Table", Nothing)
            Else
                Return Nothing
            End If
            If compositor.IsAttributePresent("Field") Then
                fldName = compositor.GetAttribute("Field", Nothing)
            Else
                Return Nothing
            End If
            Return FindCorrespondingTotal(panel, _
                                          tblName, _
                                          fldName, _
                                          isPageTotal)
        End Function

        ''' <summary>
        ''' Returns the first GEN:FIELDSTATISTIC whose SCOPE matches the flag, whose compositor
        ''' names tableName and fieldName, and whose RecordPanelID is the panel's; Nothing if the
        ''' panel is Nothing or none match.
        ''' </summary>
        Private Function FindCorrespondingTotal(ByVal panel As RecordInfo, _
                                                ByVal tableName As String, _
                                                ByVal fieldName As String, _
                                                ByVal isPageTotal As Boolean) _
                                                As HTMLItem
            ' isPageTotal True looks for SCOPE "CurrentPage" and False looks for "AllPages"; a
            ' statistic with any other or no SCOPE is never returned.
            Dim filter As String = "AllPages"
            If isPageTotal Then
                filter = "CurrentPage"
            End If
            If IsNothing(panel) Then
                Return Nothing
            End If

            Dim currentItem As BaseItem
            For Each de As DictionaryEntry In _lookupTable
                'Compare to the one with the right table and field 
                'and return if there any further links.
                currentItem = CType(de.Value, BaseItem)
                If currentItem.TagName = "GEN:FIELDSTATISTIC" Then
                    Dim fieldTotal As HTMLItem
                    fieldTotal = CType(currentItem, HTMLItem)
                    Dim name As String
                    name = fieldTotal("NAME")
                    If name <> "" AndAlso fieldTotal("SCOPE") = filter Then
                        Dim compositor As ComponentAttributeGroup
                        compositor = PagePropertiesPageUtils.GetCompositor(ComponentBinding, name)
                        If Not IsNothing(compositor) Then
                            Dim tblName As String = ""
                            Dim fldName As String = ""
                            '** if not exist, skip this item.
                            If compositor.IsPropertyExists("Table", False) Then
                                tblName = compositor.GetPropertyString("Table", False, Nothing)
                            ElseIf compositor.IsPropertyExists("InternalUse:Table", False) Then
                                tblName = compositor.GetPropertyString("InternalUse:Table", False, Nothing)
                            End If
                            If compositor.IsPropertyExists("Field", False) Then
                                fldName = compositor.GetPropertyString("Field", False, Nothing)
                            ElseIf compositor.IsPropertyExists("InternalUse:Field", False) Then
                                fldName = compositor.GetPropertyString("InternalUse:Field", False, Nothing)
                            End If
                            If tblName = tableName AndAlso _
                               fldName = fieldName AndAlso _
                               fieldTotal.RecordPanelID Is panel.Item.RecordPanelID Then
                                Return fieldTotal
                            End If
                        End If
                    End If
                End If
            Next

            Return Nothing
        End Function

        ''' <summary>
        ''' Returns the first GEN start tag in the lookup table's enumeration order whose NAME
        ''' equals name, or Nothing for an empty name or no match. Closing tags and non-HTML items
        ''' are passed over.
        ''' </summary>
        Friend Function FindGENItemByName(ByVal name As String) As HTMLItem
            If name = "" Then
                Return Nothing
            End If

            Dim currentItem As BaseItem
            Dim genItem As HTMLItem
            For Each de As DictionaryEntry In _lookupTable
                currentItem = CType(de.Value, BaseItem)
                ' The prefix test is on the tag name as stored, so only tags stored with the
                ' uppercase "GEN:" prefix are found.
                If currentItem.IsStartTag AndAlso currentItem.IsHTML AndAlso currentItem.TagName.StartsWith("GEN:") Then
                    genItem = CType(currentItem, HTMLItem)
                    If genItem("NAME") = name Then
                        Return genItem
                    End If
                End If
            Next

            Return Nothing
        End Function

        ''' <summary>
        ''' Replaces the HTML of the item with ID itemID by htmlSrc and reloads the whole page from
        ''' the result. itemID must be in the lookup table, since the item is read without a Nothing
        ''' check. Table cells get repaired markup, and a panel has its contents deleted first.
        ''' </summary>
        Friend Sub SaveHTMLForItemID(ByVal itemID As String, ByVal htmlSrc As String)
            Dim isDataSaved As Boolean = False
            ' BeginEdit is called before the Try, so the EndEdit in Finally is reached only once
            ' the edit has begun.
            BeginEdit(False)
            Try
                UpdateStatusBar("Updating HTML...")
                Dim builder As System.Text.StringBuilder
                builder = New System.Text.StringBuilder(DefaultLayoutBuilderSize)
                Dim item As BaseItem
                ' An uppercased copy is used for the tag tests so that "<td", "<Td" and "<TD" are
                ' all seen as a cell start.
                Dim uppserHtmlSrc As String = htmlSrc.ToUpper(CultureInfo.InvariantCulture)
                item = CType(Me.LookupTable(itemID), BaseItem)
                Dim isPanel As Boolean

                ' A panel whose group is a hidden special one is handled like an ordinary item, so
                ' its contents are not deleted below.
                isPanel = item.IsAPanel AndAlso Not item.IsGroupAHiddenSpecialOne

                ' Cell edits are checked so that the text spliced back in is still a single
                ' well-formed cell.
                If item.TagName = "TD" OrElse item.TagName = "TH" Then
                    Dim cellItem As HTMLItem
                    cellItem = CType(item, HTMLItem)
                    Dim invalidUserHTMLCells As Boolean = False

                    ' In some cases the td is lost when the <td> content is touched.

                    If item.TagName = "TD" AndAlso Not (uppserHtmlSrc.Trim().StartsWith("<TD")) Then
                        ' Source without an opening cell tag gets a plain one added in front. The
                        ' uppercased copy is not refreshed at this point, so the closing-tag test
                        ' below still runs on the original text.
                        htmlSrc = "<td>" + htmlSrc.Trim()
                    ElseIf item.TagName = "TH" AndAlso Not (uppserHtmlSrc.Trim().StartsWith("<TH")) Then
                        htmlSrc = "<th>" + htmlSrc.Trim()
                    Else
                        ' check for more than one start tag.
                        Dim indexOfStartChar As Integer
                        Dim nextIndexOfStartChar As Integer
                        Dim indexOfEndCellChar As Integer
                        ' The first "<" is taken as the start of the cell tag and the first ">" as
                        ' its end. For "<td class=a<b>" the next "<" is at 11 and the first ">" is
                        ' at 13, so a second "<" falls inside the tag and the source counts as
                        ' invalid.
                        indexOfStartChar = uppserHtmlSrc.IndexOf("<", StringComparison.InvariantCulture)
                        nextIndexOfStartChar = uppserHtmlSrc.IndexOf("<" _
                                                                      , indexOfStartChar + 1 _
                                                                      , StringComparison.InvariantCulture)
                        indexOfEndCellChar = uppserHtmlSrc.IndexOf(">", StringComparison.InvariantCulture)

                        ' missing > at the end of <td>
                        ' or more than one < in the td.
                        If indexOfEndCellChar < 0 OrElse (nextIndexOfStartChar >= 0 AndAlso nextIndexOfStartChar < indexOfEndCellChar) Then
                            ' Invalid cell source is replaced by the cell's own current start tag
                            ' and a non-breaking space, with the text the user typed kept inside
                            ' an HTML comment and so not rendered.
                            htmlSrc = cellItem.TagHTML + "&nbsp;<!-- INVALID td or th TAG: " + htmlSrc.Trim() + "-->"
                            invalidUserHTMLCells = True
                        End If
                    End If

                    ' A missing closing tag is appended, and marks the source as corrected so the
                    ' source view is updated to match.
                    If item.TagName = "TD" AndAlso Not uppserHtmlSrc.Trim().EndsWith("</TD>") Then
                        htmlSrc = htmlSrc.Trim() + "</td>"
                        invalidUserHTMLCells = True
                    ElseIf item.TagName = "TH" AndAlso Not uppserHtmlSrc.Trim().EndsWith("</TH>") Then
                        htmlSrc = htmlSrc.Trim() + "</th>"
                        invalidUserHTMLCells = True
                    End If

                    'When the cell html was corrected, keep the source view in sync
                    If invalidUserHTMLCells Then
                        uppserHtmlSrc = htmlSrc.ToUpper(CultureInfo.InvariantCulture)
                        MainForm.Instance.CurrentPageBuilderPanel.SourceText = htmlSrc
                    End If

                End If

                ' For a panel, the items between its start and end tag IDs are deleted before the
                ' layout is built, so the panel's old contents are replaced rather than added to.
                If isPanel Then
                    ' Get the indices of the start and end taggid
                    Dim panelIndex As Integer
                    Dim startPanelId, endPanelId As String
                    panelIndex = GetPanelIndex(item)
                    ' Nothing is deleted when no tag ID range is found for the panel index.
                    If GetPanelTagIDRange(panelIndex, startPanelId, endPanelId) Then

                        ' If this is a panel, then delete all the items
                        Dim itemList As ArrayList = LookupList()
                        ' The +1 keeps the panel's start tag. The loop runs up to and including
                        ' endIndex, so the item at the end ID is deleted along with everything
                        ' between.
                        Dim startIndex As Integer = FindItemIndexInLookupList(itemList, startPanelId) + 1
                        Dim endIndex As Integer = FindItemIndexInLookupList(itemList, endPanelId)
                        Dim index As Integer
                        For index = startIndex To endIndex
                            Dim deleteItem As Object = itemList(index)
                            CType(deleteItem, BaseItem).Delete()
                        Next
                    End If
                End If

                ' The page layout text is built into builder by _HTML.AppendLayoutHTML, given the
                ' item ID and the new source; that text is what ReloadHTML parses next.
                _HTML.AppendLayoutHTML(builder, itemID, htmlSrc)

                'reload after having changed HTML source.
                ReloadHTML(builder.ToString())

                '** use id to fetch the item again
                item = CType(Me.LookupTable(itemID), BaseItem)
                ' The item is looked up by ID again after the reload, so selection goes to the
                ' item that now carries this ID, and none is selected if the new HTML has no such
                ' item.
                If Not IsNothing(item) Then
                    ' Only cells and GEN items are selected; any other tag is left unselected
                    ' after the edit.
                    If item.TagName = "TD" OrElse item.TagName = "TH" OrElse item.TagName.StartsWith("GEN:") Then
                        item.Selected = True
                    End If
                End If
                ' Set only when every step above completed without an exception.
                isDataSaved = True
            Catch e As System.Exception
                Throw
            Finally
                ' This runs on success and on failure, before the exception passes on, so it
                ' always pairs with the BeginEdit above the Try.
                EndEdit(True, True)
            End Try
        End Sub

        Friend Function RestoreRecordInfo(ByVal record As RecordInfo) As RecordInfo
            Return Nothing
        End Function

        ''' <summary>
        ''' Implements HTMLUpdator.RestoreRecordInfo by forwarding to the Friend method, so calls
        ''' through the interface and calls within the assembly get the same result.
        ''' </summary>
        Private Function HTMLUpdator_RestoreRecordInfo(ByVal record As RecordInfo) As RecordInfo Implements HTMLUpdator.RestoreRecordInfo
            Return Me.RestoreRecordInfo(record)
        End Function

#End Region 'Find Corresponding Items


#End Region 'Methods

#Region " Variables "
        ' Lookup table for each item in the HTML
#End Region 'Variables
    End Class
End Namespace
