Option Strict Off
Option Explicit On


Imports System.Collections
Imports System.Runtime.InteropServices
Imports GalvaVik.Designer.StaticReferences
Imports System.Text.RegularExpressions
Imports GalvaVik.Designer.Cdf.ComponentDefinition
Imports GalvaVik.Common

Namespace Designer
    Partial Class MigrationUtils

        'Old layout files GEN tags


#Region "5_0_2 migrate routines"

        'MigrateTDTags replaces every table cell that starts with the tdTagExpression pattern (or, after that,
        'with the altTDTagExpression pattern) up to its end td tag with the newTDTag content.
        Private Function MigrateTDTags(ByRef layoutFileContent As String, ByVal tdTagExpression As String, ByVal altTDTagExpression As String, ByVal newTDTag As String) As Boolean

            ' Both passes rewrite layoutFileContent in place. The method returns True if at least
            ' one cell was replaced in either pass. The alternate pass runs on content already
            ' rewritten by the first pass, and is skipped when altTDTagExpression is empty.
            Dim i, len As Integer
            Dim tempAltIndex, tempAltLen As Integer
            Dim isFound As Boolean = False
            Dim isMatchFound As Boolean = False
            Dim tempIndex As Integer

            ' we are going to search for the occurence of a specific td tag pattern and and also for its 
            'alternate if a match for its td tag pattern is not found
            i = GetIndex(layoutFileContent, tdTagExpression, 0)
            ' This is the length of the opening tag match. The search for "</td>" starts after it,
            ' so the cell's own closing tag is the first one found.
            len = GetLength(layoutFileContent, tdTagExpression, 0)
            tempAltIndex = -1
            tempAltLen = -1
            tempIndex = -1

            ' When tdTagExpression has no match, the method goes straight to the alternate pass.
            If i >= 0 Then
                'set the initial condition of the loop
                isFound = True
            End If

            While (isFound)
                'We want to find all occurrences of a particular
                'pattern. Hence, when a match is found for the first time,
                'we again resume our search for new occurrences of the same pattern
                'thereby setting up a loop.

                'find the end td tag after the matched tag
                tempIndex = GetIndex(layoutFileContent, "<\s*/td\s*>", i + len)
                'We cannot just subtract the indexes of two different patterns and 
                'expect the difference to be the length of a pattern as
                'the regex matching is intelligent.
                'GetLength method returns the length starting at the index of the pattern.
                'So we could add the index of the pattern and the length of the pattern 
                'to get the total length of that pattern.

                'remove the content between the td tags
                layoutFileContent = layoutFileContent.Remove(i, tempIndex + GetLength(layoutFileContent, "<\s*/td\s*>", i) - i)

                'insert the replaced content between the td tags
                layoutFileContent = layoutFileContent.Insert(i, newTDTag)
                ' The next search starts only after the inserted text, so newTDTag itself is never
                ' matched, even when it fits tdTagExpression. The loop therefore cannot rewrite
                ' its own output.
                isMatchFound = True
                'have to continue searching through the string.
                len = GetLength(layoutFileContent, tdTagExpression, i + newTDTag.Length)
                i = GetIndex(layoutFileContent, tdTagExpression, i + newTDTag.Length)
                If (i >= 0) Then
                    isFound = True
                Else
                    isFound = False
                End If
            End While

            'setting up looping condition variable
            isFound = False

            'search the altTDTagExpression if it exists
            If altTDTagExpression <> "" Then
                tempAltIndex = GetIndex(layoutFileContent, altTDTagExpression, 0)
                If tempAltIndex >= 0 Then
                    tempAltLen = GetLength(layoutFileContent, altTDTagExpression, 0)
                    isFound = True
                End If
            End If

            'loop condition
            While isFound
                ' converting the altTDTagExpression to look like a td tag pattern 
                'i.e., the end tag of this should be a td tag
                tempIndex = GetIndex(layoutFileContent, "<\s*/td\s*>", tempAltIndex + tempAltLen)
                ' The removed span runs from the matched opening tag through the end of the first
                ' "</td>" after it, as in the first pass. For example, with the tag at 10 and a
                ' five-character "</td>" at 40, 35 characters go: positions 10 through 44.
                layoutFileContent = layoutFileContent.Remove(tempAltIndex, tempIndex + GetLength(layoutFileContent, "<\s*/td\s*>", tempAltIndex) - tempAltIndex)
                layoutFileContent = layoutFileContent.Insert(tempAltIndex, newTDTag)
                isMatchFound = True
                'find the occurences of tempAltIndex
                tempAltIndex = GetIndex(layoutFileContent, altTDTagExpression, tempAltIndex + newTDTag.Length)
                If tempAltIndex >= 0 Then
                    tempAltLen = GetLength(layoutFileContent, altTDTagExpression, tempAltIndex)
                    isFound = True
                Else
                    isFound = False
                End If

            End While

            Return isMatchFound

        End Function

        ''' <summary>
        ''' Returns the markup of one GEN:Table block, from the start of its opening tag match
        ''' through the end of its closing "&lt;/GEN:Table&gt;", and writes back where the block was
        ''' found. The search starts at startTableIndex and counts nesting: pivotCount is the depth
        ''' of the tag just seen, and tableCount is the depth whose block is wanted. While
        ''' isFirstTime is True, every opening tag moves the start and the first closing tag ends
        ''' the search. So the innermost block that closes first is returned, and tableCount becomes
        ''' its depth. For example, with "&lt;GEN:Table A&gt;&lt;GEN:Table B&gt;&lt;/GEN:Table&gt;"
        ''' the first call returns block B, sets tableCount to 2 and sets isFirstTime to False.
        ''' </summary>
        Private Function GetGenTableContents_5_0_0(ByVal htmlContent As String, ByRef startTableIndex As Integer, ByRef endTableIndex As Integer, ByRef headTableStartIndex As Integer, ByRef tableCount As Integer, ByRef isFirstTime As Boolean) As String

            ' Null or empty content, or a negative start, gives an empty result and leaves every
            ' ByRef argument unchanged.
            If IsNothing(htmlContent) OrElse htmlContent.Equals("") OrElse startTableIndex < 0 Then Return ""

            'take in to account the Gen tables within the gen table tags themselves

            Dim pivotCount As Integer = 1

            ' The pattern can take in whitespace before the tag, so the index and the returned
            ' markup may begin with that whitespace.
            Dim startPossibleTableIndex As Integer = GetIndex(htmlContent, "\s*<\s*GEN:TABLE\s+", startTableIndex)
            Dim endTableCounter As Integer = -1

            If startPossibleTableIndex >= 0 Then

                ' Searching from the same start gives the same match as above, so this is the
                ' length of that opening tag match.
                Dim startGenTableLen As Integer = GetLength(htmlContent, "\s*<\s*GEN:TABLE\s+", startTableIndex)

                Dim keepLooking As Boolean = True
                Dim tempComputeIndex As Integer
                Dim genTag As String
                Dim tempLoopIndex As Integer
                tempComputeIndex = startPossibleTableIndex
                tempLoopIndex = tempComputeIndex + startGenTableLen

                While (keepLooking)

                    ' The loop walks the GEN:Table tags one by one from tempLoopIndex.
                    ' tempComputeIndex is then used as the position of genTag.
                    genTag = GetNextGenTableTag(htmlContent, tempLoopIndex, tempComputeIndex)

                    ' Any result other than an opening or closing GEN:Table tag ends the method
                    ' with an empty string.
                    If BaseClasses.Utils.StringUtils.InvariantUCase(genTag).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(beginGenTable)) Then
                        'If the current index is past required tableCount then    
                        'Keep the first index of the new gen table
                        If (pivotCount < tableCount Or isFirstTime) Then
                            ' An opening tag becomes the start of the returned block only at a
                            ' depth below tableCount, or on a first call. Deeper ones are passed
                            ' over.
                            startPossibleTableIndex = tempComputeIndex
                        End If

                        pivotCount += 1

                    ElseIf BaseClasses.Utils.StringUtils.InvariantUCase(genTag).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(endGenTable)) Then
                        'if the pivotCount is equal to tableCount (or less) then  
                        'Then update to tableCount as current pivotCount
                        If (pivotCount <= tableCount Or isFirstTime) Then
                            ' The first closing tag at or above the wanted depth ends the search.
                            ' tableCount is set to that depth so a later call with isFirstTime
                            ' False aims at the same level.
                            tableCount = pivotCount                     'Initiailly table count is 1 (single table)
                            endTableCounter = tempComputeIndex
                            keepLooking = False
                            isFirstTime = False
                        End If

                        pivotCount -= 1

                    Else
                        'this is when the last end gen table tag did not find the beginning one
                        Return ""

                    End If

                    ' Resuming one character past the tag keeps the same tag from being found
                    ' again.
                    tempLoopIndex = tempComputeIndex + 1

                End While
                startTableIndex = startPossibleTableIndex

                If endTableCounter <> -1 Then
                    endTableIndex = endTableCounter
                End If

                ' The length adds the 12 characters of "</GEN:Table>" so the closing tag is part
                ' of the result. Upper-casing does not change that length.
                Return htmlContent.Substring(startPossibleTableIndex, (endTableCounter - startPossibleTableIndex + BaseClasses.Utils.StringUtils.InvariantUCase(endGenTable).Length))

            End If

            Return ""

        End Function

        ''' <summary>
        ''' Moves this table's row edit and view button cells out of the item template row and puts
        ''' them back, together with any new row copy and delete buttons, right after the row's
        ''' opening tr tag. Header and totals colspans then grow by the number of copy and delete
        ''' entries in rowButtonsList. rowButtonsList receives both the cut cells and the new button
        ''' names. Any exception ends the method with False.
        ''' </summary>
        Private Function MigrateRecordRowButtons(ByRef tableContents As String, ByRef tableControl As String, ByRef tableType As String, ByRef rowButtonsList As ArrayList, ByRef cbf As GalvaVik.Designer.Cdf.ComponentDefinition) As Boolean
            Try
                Dim itemTemplateStartIndex As Integer = GetIndex(tableContents, "\s*<\s*GEN:ITEMTEMPLATE\s*", 0)
                Dim isMigrateSuccess As Boolean = False
                ' InsertButtonTags appends the button name and the end tag """/></td>" to this.
                ' The result looks like <td class="tic" scope="row"><GEN:ImageButton
                ' NAME="OrdersRecordRowCopyButton"/></td>.
                Dim currentContent As String = "<td class=""tic"" scope=""row""><GEN:ImageButton NAME="""

                'Find Record row buttons and take the tags out. So that after we call InsertButtonTags, these 
                'tags will get inserted in their proper places.
                Dim filterableActionList As ArrayList = New ArrayList()
                ' Cells are inserted in this order: view, edit, copy, delete.
                filterableActionList.Add(PanelTemplate.ButtonActionTypes.RowViewButton.ToString())
                filterableActionList.Add(PanelTemplate.ButtonActionTypes.RowEditButton.ToString())
                filterableActionList.Add(PanelTemplate.ButtonActionTypes.RowCopyButton.ToString())
                filterableActionList.Add(PanelTemplate.ButtonActionTypes.RowDeleteButton.ToString())

                Dim imageButtonsStartIndex As Integer
                Dim tdTagContinued As Integer
                Dim tdImageButtonEndIndex As Integer
                Dim tdImageButtonEndLength As Integer
                Dim nameStartIndex As Integer
                Dim nameLength As Integer
                Dim nameEndIndex As Integer
                Dim imageButtonName, imageButtonActionType As String
                Dim copyDeleteButtonsCount As Integer
                Dim startColspanIndex As Integer
                Dim colspanLength As Integer
                'varibles required for the totals compositor
                Dim tempAttrGroup As Cdf.ComponentAttributeGroup
                Dim componentAttributeGroups As IList
                Dim tempTotalsStartIndex As Integer

                ' Without a GEN:ItemTemplate, or without a tr tag after it, nothing is changed and
                ' False is returned.
                If itemTemplateStartIndex > -1 Then
                    Dim endItemTemplateIndex As Integer = GetIndex(tableContents, "\s*</\s*GEN:ITEMTEMPLATE\s*", itemTemplateStartIndex)
                    Dim trStartIndex As Integer = GetIndex(tableContents, "\s*<\s*tr\s*\S*>", itemTemplateStartIndex)

                    ' The InsertButtonTags call below inserts right after the opening tr tag found
                    ' from the item template, so the row buttons become the first cells of the
                    ' row. Its result replaces the flag set while cutting cells.
                    If trStartIndex > -1 Then
                        imageButtonsStartIndex = GetIndex(tableContents, "\s*<\s*GEN:IMAGEBUTTON\s*", trStartIndex)
                        ' Only image buttons before the end of the item template are examined.
                        ' Each cell start is searched backward from its button, and the cell end
                        ' forward.
                        While imageButtonsStartIndex > -1 And imageButtonsStartIndex < endItemTemplateIndex
                            '<td>
                            tdTagContinued = GetIndex(tableContents, "\s*<\s*td\s*", imageButtonsStartIndex, True)
                            '</td>
                            tdImageButtonEndIndex = GetIndex(tableContents, "\s*</\s*td\s*>", imageButtonsStartIndex)
                            tdImageButtonEndLength = GetLength(tableContents, "\s*</\s*td\s*>", imageButtonsStartIndex)

                            nameStartIndex = GetIndex(tableContents, "\s*NAME\s*=\s*""", imageButtonsStartIndex)
                            ' Patterns are matched ignoring case, so "Name" here finds the same
                            ' attribute as "NAME" above.
                            nameLength = GetLength(tableContents, "\s*Name\s*=\s*""", imageButtonsStartIndex)
                            nameEndIndex = GetIndex(tableContents, """", nameStartIndex + nameLength)
                            imageButtonName = tableContents.Substring(nameStartIndex + nameLength, nameEndIndex - (nameStartIndex + nameLength))
                            imageButtonActionType = CommonUtils.GetButtonActionType(imageButtonName)

                            ' tableControl must contain "tableControl" in any case, or Substring
                            ' throws and the method returns False. A button counts as this table's
                            ' only when the part of its name before "RecordRow" equals the part of
                            ' tableControl before that text. For example, "OrdersTableControl" and
                            ' "OrdersRecordRowEditButton" both give "Orders".
                            Dim strBefore As String = tableControl.Substring(0, tableControl.IndexOf("tableControl", 0, System.StringComparison.InvariantCultureIgnoreCase))
                            Dim strButtonTable As String = ""

                            If imageButtonName.IndexOf("RecordRow", 0, System.StringComparison.InvariantCultureIgnoreCase) > -1 Then
                                strButtonTable = imageButtonName.Substring(0, imageButtonName.IndexOf("RecordRow", 0, System.StringComparison.InvariantCultureIgnoreCase))
                            End If
                            ' Only row edit and view buttons are cut out here. Copy and delete
                            ' buttons stay where they are.
                            If (Not imageButtonActionType.Equals("false") And (imageButtonActionType.Equals(PanelTemplate.ButtonActionTypes.RowEditButton.ToString) Or imageButtonActionType.Equals(PanelTemplate.ButtonActionTypes.RowViewButton.ToString)) AndAlso strBefore = strButtonTable) Then
                                ' The whole cell, from its <td through its </td>, is saved. It can
                                ' then be reinserted unchanged, since InsertButtonTags is called
                                ' with isFullText True.
                                rowButtonsList.Add(tableContents.Substring(tdTagContinued, tdImageButtonEndIndex + tdImageButtonEndLength - tdTagContinued))
                                tableContents = tableContents.Remove(tdTagContinued, tdImageButtonEndIndex + tdImageButtonEndLength - tdTagContinued)
                                endItemTemplateIndex -= tdImageButtonEndIndex + tdImageButtonEndLength - tdTagContinued
                                isMigrateSuccess = True
                                ' After the removal, the text that followed the cell starts at
                                ' tdTagContinued, so the search resumes there.
                                imageButtonsStartIndex = GetIndex(tableContents, "\s*<\s*GEN:IMAGEBUTTON\s*", tdTagContinued)
                            Else
                                imageButtonsStartIndex = GetIndex(tableContents, "\s*<\s*GEN:IMAGEBUTTON\s*", imageButtonsStartIndex + 1)
                            End If
                        End While

                        'for copy and delete buttons, if it is a new button add the buttons and also change the colsPan count
                        'in the totals's tableheader tag only if it is not already totaled
                        'for edit and view buttons, just add the buttons and also increase the colSpan
                        isMigrateSuccess = InsertButtonTags(tableContents, tableControl, tableType, currentContent, trStartIndex + GetLength(tableContents, "\s*<\s*tr\s*\S*>", itemTemplateStartIndex), rowButtonsList, filterableActionList, cbf, True)

                        ' Only entries holding "RowCopyButton" or "RowDeleteButton" are counted.
                        ' Edit and view entries are left out because their cells were already in
                        ' the row. Each counted button adds one to the colspans below, so
                        ' colspan="5" with two such buttons becomes colspan="7".
                        copyDeleteButtonsCount = 0
                        For Each imageButtonTag As String In rowButtonsList
                            If ((imageButtonTag.Contains(PanelTemplate.ButtonActionTypes.RowCopyButton.ToString()))) Then
                                copyDeleteButtonsCount = copyDeleteButtonsCount + 1
                            ElseIf ((imageButtonTag.Contains(PanelTemplate.ButtonActionTypes.RowDeleteButton.ToString()))) Then
                                copyDeleteButtonsCount = copyDeleteButtonsCount + 1
                            End If
                        Next

                        ' Only the first header cell with a colspan is adjusted, with class "thc"
                        ' or else "header_cell".
                        startColspanIndex = GetIndex(tableContents, "<th \s*class\s*=\s*""thc""\s*\S*\s*colspan=""", 0)
                        colspanLength = GetLength(tableContents, "<th \s*class\s*=\s*""thc""\s*\S*\s*colspan=""", 0)

                        If (startColspanIndex <= -1) Then
                            'fall back to the header_cell class.
                            startColspanIndex = GetIndex(tableContents, "<th \s*class\s*=\s*""header_cell""\s*\S*\s*colspan=""", 0)
                            colspanLength = GetLength(tableContents, "<th \s*class\s*=\s*""header_cell""\s*\S*\s*colspan=""", 0)
                        End If

                        If (startColspanIndex > -1) Then
                            ChangeColspan(tableContents, startColspanIndex, colspanLength, copyDeleteButtonsCount)
                            isMigrateSuccess = True
                        End If

                        Dim parameters As ArrayList = New ArrayList(2)
                        parameters.Add(New Cdf.ComponentDefinitionTypes.NameValuePair("Type", "FieldStatistic"))
                        parameters.Add(New Cdf.ComponentDefinitionTypes.NameValuePair("InsideControl", tableControl))

                        'gets all the available totals compositor 
                        componentAttributeGroups = cbf.SelectCompositors(parameters)

                        Dim totalSpanIndex As New ArrayList()

                        'retrieving the index of all available field statistic
                        For Each tempAttrGroup In componentAttributeGroups
                            ' Each FieldStatistic compositor name is located first. The nearest
                            ' totals cell with a colspan before it is then found, with class
                            ' "tpttc" or else "totals_cell".
                            tempTotalsStartIndex = GetIndex(tableContents, tempAttrGroup.GetAttribute("Name", Nothing), 0)
                            startColspanIndex = GetIndex(tableContents, "<td \s*class\s*=\s*""tpttc""\s*\S*\s*colspan=""", tempTotalsStartIndex, True)
                            colspanLength = GetLength(tableContents, "<td \s*class\s*=\s*""tpttc""\s*\S*\s*colspan=""", tempTotalsStartIndex, True)

                            If (startColspanIndex <= -1) Then
                                'fall back to the totals_cell class.
                                startColspanIndex = GetIndex(tableContents, "<td \s*class\s*=\s*""totals_cell""\s*\S*\s*colspan=""", tempTotalsStartIndex, True)
                                colspanLength = GetLength(tableContents, "<td \s*class\s*=\s*""totals_cell""\s*\S*\s*colspan=""", tempTotalsStartIndex, True)
                            End If

                            ' Several statistics can resolve to the same totals cell. Recording
                            ' its index keeps that colspan from being increased more than once.
                            If (startColspanIndex > -1 AndAlso Not totalSpanIndex.Contains(startColspanIndex)) Then
                                ChangeColspan(tableContents, startColspanIndex, colspanLength, copyDeleteButtonsCount)
                                'adding the totals index so that it does not get parsed twice.
                                totalSpanIndex.Add(startColspanIndex)
                                isMigrateSuccess = True
                            End If
                        Next

                    End If
                End If

                Return isMigrateSuccess

            Catch ex As Exception

            End Try

        End Function

        Private Function ChangeColspan(ByRef tableContents As String, ByVal tagIndex As Integer, ByVal tagLength As Integer, ByVal count As Integer)

            If tagIndex > -1 Then
                Dim endIndex As Integer
                Dim colSpanValueLength As Integer
                Dim colspan As Integer

                endIndex = GetIndex(tableContents, """", tagIndex + tagLength)
                colSpanValueLength = endIndex - (tagIndex + tagLength)
                colspan = CInt(tableContents.Substring(tagIndex + tagLength, colSpanValueLength))
                tableContents = tableContents.Remove(tagIndex + tagLength, colSpanValueLength)
                tableContents = tableContents.Insert(tagIndex + tagLength, (colspan + count).ToString())
            End If

        End Function

        ''' <summary>
        ''' Removes every GEN:Button tag found from genGroupIndex up to endGenGroupIndex. Add,
        ''' Delete, Edit, Export, New and Save buttons leave only their name in
        ''' designerGenButtonNames. Any other button leaves its full markup in customButtonTags.
        ''' </summary>
        Private Function RemoveButtonTags(ByRef tableContents As String, ByVal genGroupIndex As Integer, ByVal endGenGroupIndex As Integer, ByRef designerGenButtonNames As ArrayList, ByRef customButtonTags As ArrayList) As Integer

            Try
                'either its CRUD button tag, Sort button tag, Filter button tag, Custom button tag
                'this method returns the last index into the buffer till the end gen table tag
                'This is the place where the next set of button tags could be inserted.
                Dim i As Integer
                Dim endOfButtonTagIndex As Integer
                Dim alternateEndOfButtonTagIndex As Integer = -1
                Dim currentIndex As Integer
                Dim endOfButtonValueIndex As Integer
                Dim endTdTagIndex As Integer
                Dim endOfTdTagLength As Integer
                Dim startTdTagIndex As Integer
                Dim startOfButtonValueIndex As Integer
                Dim buttonTextLength As Integer
                Dim buttonName As String
                Dim goldParserButtonAction As String

                'find the start button tag which is the one that may not be present if list of compositing fails 
                'i.e., the start button tag or none of them
                i = GetIndex(tableContents, "<\s*GEN:BUTTON\s*", genGroupIndex)

                ' The result stays -1 when the first button found lies outside the range.
                currentIndex = -1

                'if there is a button tag within the given start and end boundaries of gen table tag
                If (i > -1 And i < endGenGroupIndex) Then
                    currentIndex = i
                End If

                ' Each cell start is found by searching backward from the button tag.
                While (i > -1 And i < endGenGroupIndex)

                    'find the table data tag inside of which is button tag is. We can check this
                    'by parsing back to search a table tag. We check this by parsing back from the 
                    'start gen button tag that was found
                    startTdTagIndex = GetIndex(tableContents, "\s*<\s*td\s*", i, True)

                    'as the button tag can span to many lines we cannot be doing anything about it in just replacing.
                    'the name attribute. So we rather seek to end button tag at this time and hold it.
                    'We seek the end td tag ie search for the first occurence of </td> in the string 
                    'starting at the index of start gen button tag.
                    endTdTagIndex = GetIndex(tableContents, "</\s*td\s*>\s*", i)
                    endOfTdTagLength = GetLength(tableContents, "</\s*td\s*>\s*", i)

                    'we find the name attribute of the button tag from its start index till the end index
                    'of the end option tag
                    startOfButtonValueIndex = GetIndex(tableContents, "\s*NAME\s*=\s*""", i)
                    buttonTextLength = GetLength(tableContents, "\s*NAME\s*=\s*""", i)
                    endOfButtonValueIndex = GetIndex(tableContents, """", startOfButtonValueIndex + buttonTextLength) ' find endOfValueIndex

                    buttonName = tableContents.Substring(startOfButtonValueIndex + buttonTextLength, endOfButtonValueIndex - (startOfButtonValueIndex + buttonTextLength))      ' get the button name.

                    'find the end tag of the button tag - </GEN:BUTTON>
                    endOfButtonTagIndex = GetIndex(tableContents, "</\s*GEN:BUTTON\s*", i)
                    If (GetIndex(tableContents, "<\s*GEN:BUTTON[^>]*/>", i) = i) Then
                        endOfButtonTagIndex = -1
                    End If

                    'If the end gen button end tag is found to be less than zero then we search for /> pattern which suggests it does not
                    'end in the former pattern of </gen:button> tag. 
                    If (endOfButtonTagIndex < 0) Then
                        ' A button without a "</GEN:Button" closing tag is taken to end at the
                        ' first "/>" after it.
                        alternateEndOfButtonTagIndex = GetIndex(tableContents, "/>", i)
                    End If

                    ' The action type comes from the button name alone.
                    goldParserButtonAction = CommonUtils.GetButtonActionType(buttonName)

                    'This check is made to check whether we have found a button tag of CRUD/Sort/Filter type or a custom one.
                    If (Not goldParserButtonAction.Equals("false") And (goldParserButtonAction.Equals(PanelTemplate.ButtonActionTypes.AddButton.ToString()) Or goldParserButtonAction.Equals(PanelTemplate.ButtonActionTypes.DeleteButton.ToString()) Or goldParserButtonAction.Equals(PanelTemplate.ButtonActionTypes.EditButton.ToString()) Or goldParserButtonAction.Equals(PanelTemplate.ButtonActionTypes.ExportButton.ToString()) Or goldParserButtonAction.Equals(PanelTemplate.ButtonActionTypes.NewButton.ToString()) Or goldParserButtonAction.Equals(PanelTemplate.ButtonActionTypes.SaveButton.ToString()))) Then
                        'add the button name to the list of designer generated buttons.
                        'Then remove the button from the data buffer
                        designerGenButtonNames.Add(buttonName)

                        'If only the button tags were the one's between the specified td tags then we only remove 
                        'the td tags and not the button tag between them.
                        If (startTdTagIndex > genGroupIndex And startTdTagIndex < i And endTdTagIndex < endGenGroupIndex) Then
                            ' we remove the td tag in such a case. 
                            tableContents = tableContents.Remove(startTdTagIndex, endTdTagIndex + endOfTdTagLength - startTdTagIndex)
                            'if sub case found, we store that index to be used to find further button tags
                            currentIndex = startTdTagIndex
                        Else
                            'if sub-case is not found, then we just remove only the button tags.
                            If (endOfButtonTagIndex > 0) Then
                                tableContents = tableContents.Remove(i, (endOfButtonTagIndex + GetLength(tableContents, "</\s*GEN:BUTTON\s*", i)) - i)
                            Else
                                tableContents = tableContents.Remove(i, (alternateEndOfButtonTagIndex + GetLength(tableContents, "/>", i)) - i)
                            End If
                            ' After the removal, the text that followed starts here, so the next
                            ' search continues from this position.
                            currentIndex = i
                        End If

                    Else
                        'we hold the content of the custom button tags that we find first and then get rid of them.
                        Dim buttonContent As String
                        ' When the cell around the button starts after genGroupIndex and ends
                        ' before endGenGroupIndex, the whole cell is removed; otherwise only the
                        ' button tag is. Designer buttons above follow the same rule.
                        If (startTdTagIndex > genGroupIndex And startTdTagIndex < i And endTdTagIndex < endGenGroupIndex) Then
                            buttonContent = tableContents.Substring(startTdTagIndex, endTdTagIndex + endOfTdTagLength - startTdTagIndex)      ' get the button tag.
                            tableContents = tableContents.Remove(startTdTagIndex, endTdTagIndex + endOfTdTagLength - startTdTagIndex)
                        Else
                            If (endOfButtonTagIndex > 0) Then
                                buttonContent = tableContents.Substring(i, (endOfButtonTagIndex + GetLength(tableContents, "</\s*GEN:BUTTON\s*", i)) - i)      ' get the button tag.
                                tableContents = tableContents.Remove(i, (endOfButtonTagIndex + GetLength(tableContents, "</\s*GEN:BUTTON\s*", i)) - i)
                            Else
                                buttonContent = tableContents.Substring(i, (alternateEndOfButtonTagIndex + GetLength(tableContents, "/>", i)) - i)
                                tableContents = tableContents.Remove(i, (alternateEndOfButtonTagIndex + GetLength(tableContents, "/>", i)) - i)
                            End If
                        End If
                        customButtonTags.Add(buttonContent)
                    End If

                    'we continue searching for other button tags.
                    i = GetIndex(tableContents, "<\s*GEN:BUTTON\s*", currentIndex)
                End While

                ' The result is the place where the last designer button was removed. If only
                ' custom buttons were removed, it is where the first button was found. It is -1
                ' when no button lies in the range.
                Return currentIndex

            Catch ex As Exception
                'Do  nothing
            End Try

        End Function

        'The purpose of this function is to return the index of the regex pattern in the document.
        'With rightToLeft set, the pattern is created with RegexOptions.RightToLeft and the search goes
        'from startIndex back to the beginning of the document.
        Private Function GetIndex(ByRef tableContents As String, ByVal regExpression As String, ByVal startIndex As Integer, Optional ByVal rightToLeft As Boolean = False) As Integer
            ' Returns -1 when the pattern does not match. The pattern is built on each call and
            ' matched ignoring case.
            Try
                Dim returnIndex As Integer = -1
                If (rightToLeft) Then
                    ' With RightToLeft, the match found is the nearest one before startIndex.
                    ' Callers use this to find the <td that encloses a button.
                    Dim pattern As New Regex(regExpression, RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)
                    If (pattern.IsMatch(tableContents, startIndex)) Then
                        returnIndex = pattern.Match(tableContents, startIndex).Index
                    End If
                Else
                    Dim pattern As New Regex(regExpression, RegexOptions.IgnoreCase)
                    If (pattern.IsMatch(tableContents, startIndex)) Then
                        returnIndex = pattern.Match(tableContents, startIndex).Index
                    End If
                End If
                Return returnIndex
            Catch ex As Exception
                'Do nothing
                Return -1
            End Try

        End Function

        ''' <summary>
        ''' Runs the same search as GetIndex but returns the match length, or 0 when there is no
        ''' match. Callers pair it with GetIndex using the same pattern and start so both describe
        ''' one match.
        ''' </summary>
        Private Function GetLength(ByRef tableContents As String, ByVal regExpression As String, ByVal startIndex As Integer, Optional ByVal rightToLeft As Boolean = False) As Integer
            Try
                Dim returnLength As Integer = 0
                If (rightToLeft) Then
                    Dim pattern As New Regex(regExpression, RegexOptions.IgnoreCase Or RegexOptions.RightToLeft)
                    If (pattern.IsMatch(tableContents, startIndex)) Then
                        returnLength = pattern.Match(tableContents, startIndex).Length
                    End If
                Else
                    Dim pattern As New Regex(regExpression, RegexOptions.IgnoreCase)
                    If (pattern.IsMatch(tableContents, startIndex)) Then
                        returnLength = pattern.Match(tableContents, startIndex).Length
                    End If
                End If

                Return returnLength
            Catch ex As Exception
                'Do Nothing
            End Try
        End Function

        ''' <summary>
        ''' Inserts one button per entry of newButtons, in list order, at insertLocation.
        ''' insertLocation is advanced past each insert so the caller can keep inserting after them.
        ''' Returns True if anything was inserted; any exception ends the method with False.
        ''' </summary>
        Private Function InsertButtonTags(ByRef tableContents As String, ByVal tableControl As String, ByVal tableType As String, ByVal startButtonTag As String, ByRef insertLocation As Integer, ByRef designerGenButtonNames As ArrayList, ByRef newButtons As ArrayList, ByRef cbf As GalvaVik.Designer.Cdf.ComponentDefinition, ByVal isFullText As Boolean) As Boolean
            'startButtonTag contains the complete string to be inserted with appropriate tags.            

            'if there are already one or more designer generated button tags, use those tags(names) and insert 
            'them into the layout. Otherwise new tags are inserted only if the button is eligible to be added.
            Try
                Dim designerGenButtonTag As String
                Dim buttonEndTag As String
                Dim inCompositingGroup As Boolean = False
                Dim isInserted As Boolean = False
                buttonEndTag = """/></td>"
                Dim tableName As String
                Dim startButtonName As String

                'form the table name without the string table for the current table before appending the button tag.
                Dim strIndex As Integer = tableControl.IndexOf("TableControl", 0, System.StringComparison.InvariantCultureIgnoreCase)
                If (strIndex > -1) Then
                    tableName = tableControl.Substring(0, strIndex)
                Else
                    strIndex = tableControl.IndexOf("Table", 0, System.StringComparison.InvariantCultureIgnoreCase)
                    If (strIndex > -1) Then
                        tableName = tableControl.Substring(0, strIndex)
                    Else
                        tableName = tableControl
                    End If
                End If

                For Each startButtonName In newButtons
                    'If one of the designer generated buttons is of the current action type
                    'then add its tag into the layout
                    If (designerGenButtonNames IsNot Nothing) Then
                        For Each designerGenButtonTag In designerGenButtonNames
                            ' An existing entry is reused when it contains the action name
                            ' anywhere, using a case-sensitive match. Only the first such entry is
                            ' inserted.
                            If (designerGenButtonTag.Contains(startButtonName)) Then
                                ' With isFullText set, the entry is already a complete cell and
                                ' goes in unchanged. Otherwise it is a name and is wrapped in
                                ' startButtonTag and buttonEndTag.
                                If (isFullText) Then
                                    tableContents = tableContents.Insert(insertLocation, vbCrLf & designerGenButtonTag)
                                    insertLocation = insertLocation + vbCrLf.Length + designerGenButtonTag.Length
                                Else
                                    tableContents = tableContents.Insert(insertLocation, vbCrLf & startButtonTag & designerGenButtonTag & buttonEndTag)
                                    insertLocation = insertLocation + vbCrLf.Length + startButtonTag.Length + designerGenButtonTag.Length + buttonEndTag.Length
                                End If

                                'Signifies at least one button has be added to the layout
                                isInserted = True

                                'hold this so that we dont insert the same button again below
                                inCompositingGroup = True

                                GoTo InLoop
                            End If
                        Next
                    End If

InLoop:
                    'If no existing button tag was inserted for the current action above, add a new one
                    'when the button is eligible to be added.
                    Dim tempButtonName As String = ""
                    ' A new button is made only when no existing entry was reused and
                    ' IsButtonEligibleToAdd allows it.
                    If (inCompositingGroup = False AndAlso IsButtonEligibleToAdd(startButtonName, tableControl, tableType, cbf) = True) Then
                        If (startButtonName = PanelTemplate.ButtonActionTypes.RowCopyButton.ToString() Or startButtonName = PanelTemplate.ButtonActionTypes.RowDeleteButton.ToString()) Then
                            ' Row copy and delete names get "Record" after the table name. For
                            ' example, "Orders" and RowCopyButton give "OrdersRecordRowCopyButton"
                            ' as the base passed to GetUniqueName.
                            tempButtonName = GetUniqueName(tableName & "Record" & startButtonName, 1, cbf)
                            tableContents = tableContents.Insert(insertLocation, vbCrLf & startButtonTag & tempButtonName & buttonEndTag)
                            insertLocation = insertLocation + vbCrLf.Length + startButtonTag.Length + tempButtonName.Length + buttonEndTag.Length
                            designerGenButtonNames.Add(tempButtonName)
                        Else
                            tempButtonName = GetUniqueName(tableName & startButtonName, 1, cbf)
                            tableContents = tableContents.Insert(insertLocation, vbCrLf & startButtonTag & tempButtonName & buttonEndTag)
                            insertLocation = insertLocation + vbCrLf.Length + startButtonTag.Length + tempButtonName.Length + buttonEndTag.Length
                            ' The new name joins designerGenButtonNames, so the caller sees it
                            ' alongside any reused entries.
                            designerGenButtonNames.Add(tempButtonName)
                        End If

                        isInserted = True

                    End If
                    ' The reuse flag is reset so each action in newButtons is decided on its own.
                    inCompositingGroup = False

                Next
                Return isInserted

            Catch ex As Exception
                'Do nothing.
            End Try
        End Function

        ''' <summary>
        ''' Builds a button bar at insertLocation in this order: left edge and divider cells, the
        ''' bar buttons, right divider and edge cells, then the saved custom button cells. Returns
        ''' True once everything is inserted, whether or not any bar button was added. An exception
        ''' ends the method with False.
        ''' </summary>
        Private Function InsertNavigationBar(ByRef tableContents As String, ByVal insertLocation As Integer, ByVal genTableIndex As Integer, ByVal tableControl As String, ByVal tableType As String, ByRef designerGenButtonNames As ArrayList, ByRef customButtonTags As ArrayList, ByRef cbf As GalvaVik.Designer.Cdf.ComponentDefinition) As Boolean

            Try
                Dim endGenTableIndex As Integer
                Dim finalStr As String
                Dim availableButtons As ArrayList
                Dim currentContent As String
                Dim migrationSuccess As Object
                Dim currentButton As String

                ' The buttons appear in the bar in the order of this list.
                availableButtons = New ArrayList()
                availableButtons.Add(PanelTemplate.ButtonActionTypes.NewButton.ToString())
                availableButtons.Add(PanelTemplate.ButtonActionTypes.AddButton.ToString)
                availableButtons.Add(PanelTemplate.ButtonActionTypes.EditButton.ToString)
                availableButtons.Add(PanelTemplate.ButtonActionTypes.CopyButton.ToString)
                availableButtons.Add(PanelTemplate.ButtonActionTypes.DeleteButton.ToString)
                availableButtons.Add(PanelTemplate.ButtonActionTypes.SaveButton.ToString)
                availableButtons.Add(PanelTemplate.ButtonActionTypes.PDFButton.ToString)
                availableButtons.Add(PanelTemplate.ButtonActionTypes.ExportExcelButton.ToString)
                availableButtons.Add(PanelTemplate.ButtonActionTypes.ExportButton.ToString)
                availableButtons.Add(PanelTemplate.ButtonActionTypes.RefreshButton.ToString)
                availableButtons.Add(PanelTemplate.ButtonActionTypes.ResetButton.ToString)
                migrationSuccess = False

                ' Bar buttons are wrapped as <td class="prbbc"><GEN:ImageButton
                ' NAME="name"/></td>.
                currentContent = "<td class=""prbbc""><GEN:ImageButton NAME="""

                endGenTableIndex = GetIndex(tableContents, "\s*</\s*GEN:TABLE\s*", genTableIndex)

                finalStr = "<td class=""prbbc""><img src=""../Images/ButtonBarEdgeL.gif""></td><td class=""prbbc""><img src=""../Images/ButtonBarDividerL.gif""></td>"

                tableContents = tableContents.Insert(insertLocation, vbCrLf & finalStr)
                insertLocation = insertLocation + vbCrLf.Length + finalStr.Length

                ' insertLocation is passed by reference and advanced past the inserted buttons, so
                ' the right edge cells below land after them.
                migrationSuccess = InsertButtonTags(tableContents, tableControl, tableType, currentContent, insertLocation, designerGenButtonNames, availableButtons, cbf, False)

                Dim buttonEndTag As String
                buttonEndTag = "<td class=""prbbc""><img src=""../Images/ButtonBarDividerR.gif""></td><td class=""prbbc""><img src=""../Images/ButtonBarEdgeR.gif""></td>"
                tableContents = tableContents.Insert(insertLocation, vbCrLf & buttonEndTag)
                insertLocation = insertLocation + vbCrLf.Length + buttonEndTag.Length

                ' Custom buttons keep their original markup and follow the bar in the order
                ' RemoveButtonTags found them.
                For Each currentButton In customButtonTags
                    tableContents = tableContents.Insert(insertLocation, vbCrLf & currentButton)
                    insertLocation = insertLocation + vbCrLf.Length + currentButton.Length

                Next

                migrationSuccess = True
                Return CBool(migrationSuccess)

            Catch ex As System.Exception
                Dim errorMessage As String = ex.Message
            End Try
        End Function

#End Region

    End Class

End Namespace
