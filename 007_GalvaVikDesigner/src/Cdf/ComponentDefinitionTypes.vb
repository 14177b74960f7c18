' Holds the parsed form of a query's filter: numbered where clauses (attribute dictionaries), the
' AND/OR operators between them, nested clause blocks and table aliases, all kept in SortedLists
' keyed by position strings. QueryDefinition keeps each item twice. One copy is in a flat list
' covering every nesting level (whereClauses, Operators). The other is in its place in the tree
' (top-level lists and each WhereClauseBlock's own lists), and every add, update or remove walks
' both. Removing an item shifts every higher position down by one through UpdateSequence and
' UpdateOperatorSequence, and a block left with one item is dissolved into its parent.
' SetOfWhereClauses, in the query and in each block, merges the clauses and blocks of one level in
' key order and is rebuilt or patched after each change, while FormulateQueryString and GroupCheck
' turn clause text and operators into output pieces and group numbers.
Namespace Cdf


    ''' <summary>
    ''' Serves only as a container for the nested types below; it has no members of its own.
    ''' </summary>
    Public Class ComponentDefinitionTypes

        ''' <summary>
        ''' The operator at key n joins clause n and clause n + 1, as AddWhereClause shows when it
        ''' stores the default AND at position - 1. Keys are position strings, so a SortedList
        ''' orders them as strings, placing "10" before "2"; several methods compare keys
        ''' numerically through Convert.ToInt32 instead.
        ''' </summary>
        Public Class QueryDefinition

            Public Description As String  ' eventually, search strings will be made up of the subsections
            ''' <summary>
            ''' Every clause at any depth, keyed by position; the clauses of blocks are copied in by
            ''' ExtractwhereClauses when a block is added.
            ''' </summary>
            Public whereClauses As New SortedList
            ''' <summary>
            ''' Every operator at any depth, keyed by the position of the clause it follows.
            ''' </summary>
            Public Operators As New SortedList
            ''' <summary>
            ''' Only the clauses that sit at the top level, outside any block.
            ''' </summary>
            Public whereClausesList As New SortedList
            ''' <summary>
            ''' Top-level blocks only, keyed by BlockPosition; nested blocks live inside their
            ''' parent's WhereClauseBlocks.
            ''' </summary>
            Public whereClauseBlocks As New SortedList
            ''' <summary>
            ''' Operators recorded at the top level; AddOperator puts every new operator here as
            ''' well as in Operators.
            ''' </summary>
            Public OperatorsList As New SortedList
            ''' <summary>
            ''' Top-level clauses and blocks together, rebuilt by UpdateSortedList; when a clause
            ''' and a block share a key, the clause is kept.
            ''' </summary>
            Public SetOfWhereClauses As New SortedList
            ''' <summary>
            ''' Maps alias name to table name.
            ''' </summary>
            Public tableAliases As New SortedList

            ''' <summary>
            ''' Set by every constructor call, so Instance returns the most recently constructed
            ''' QueryDefinition, or Nothing before the first one.
            ''' </summary>
            Private Shared _instance As QueryDefinition

            ''' <summary>
            ''' Looks up aliases by key only, so passing a table name returns False.
            ''' </summary>
            Public Function TableAliasExists(ByVal aliasName As String) As Boolean
                If (tableAliases.ContainsKey(aliasName)) Then
                    Return True
                End If
                Return False
            End Function


            Public Shared ReadOnly Property Instance() As QueryDefinition
                Get
                    Return _instance
                End Get
            End Property

            ''' <summary>
            ''' An existing alias keeps its first table name; a repeated call with another table is
            ''' ignored without error.
            ''' </summary>
            Public Sub AddTableAlias(ByVal aliasName As String, ByVal tableName As String)
                If (Not tableAliases.ContainsKey(aliasName)) Then tableAliases(aliasName) = tableName
            End Sub

            ''' <summary>
            ''' Unlike AddTableAlias, which ignores a repeated alias, a missing alias is an error
            ''' here.
            ''' </summary>
            Public Sub RemoveTableAlias(ByVal aliasName As String)
                If (Not tableAliases.ContainsKey(aliasName)) Then
                    Throw New ArgumentException("Table alias " & aliasName & " does not exist in list")
                End If
                tableAliases.Remove(aliasName)
            End Sub

            ''' <summary>
            ''' Merges another query into this one. Aliases come first, so the alias check in
            ''' AddWhereClause can pass for the merged clauses. Then each clause not already matched
            ''' by IsWhereClauseExist is appended after the current last position. Operators and
            ''' blocks of the other query are not carried over. The same dictionary objects are
            ''' stored, and an appended clause keeps any Position attribute it already carries.
            ''' </summary>
            Public Sub AppendQueryDefinition(ByVal query As QueryDefinition)
                If (query Is Nothing) Then Return
                Dim DctEmrtr As IDictionaryEnumerator

                'Append table aliases
                If (Not query.tableAliases Is Nothing) Then
                    DctEmrtr = query.tableAliases.GetEnumerator
                    While DctEmrtr.MoveNext
                        AddTableAlias(DctEmrtr.Key.ToString, DctEmrtr.Value.ToString)
                    End While
                End If

                'Append where clauses
                If (Not query.whereClauses Is Nothing) Then
                    DctEmrtr = query.whereClauses.GetEnumerator
                    While DctEmrtr.MoveNext
                        Dim oAttributes As IDictionary = DctEmrtr.Value
                        If (Not IsWhereClauseExist(oAttributes)) Then
                            ' Count + 1 places the clause after the highest position when
                            ' positions run 1..Count without gaps; with three clauses the next
                            ' goes to 4, and AddWhereClause stores an AND at key 3 unless one is
                            ' already there.
                            AddWhereClause(whereClauses.Count + 1, oAttributes)
                        End If
                    End While
                End If

                'Update the sortedList
                UpdateSortedList()
            End Sub

            'Properties of whereclause 
            'Used in Parse Routine to store where clauses , operators & where clause blocks 
            Public Sub UpdateSortedList()
                ' Rebuilds SetOfWhereClauses from the top-level clauses first and then the
                ' top-level blocks, so a block whose key is already used by a clause is left out.
                ' Nested contents are not touched, since each block keeps its own
                ' SetOfWhereClauses.
                Dim WCItem, WCBItem As DictionaryEntry
                'SetOfWhereClauses should be empty before adding every item
                SetOfWhereClauses.Clear()
                Dim wcItr As System.Collections.IDictionaryEnumerator = whereClausesList.GetEnumerator
                While wcItr.MoveNext
                    WCItem = CType(wcItr.Current, DictionaryEntry)
                    If Not SetOfWhereClauses.ContainsKey(WCItem.Key) Then
                        SetOfWhereClauses.Add(WCItem.Key, WCItem.Value)
                    End If
                End While
                Dim wcbItr As System.Collections.IDictionaryEnumerator = whereClauseBlocks.GetEnumerator
                While wcbItr.MoveNext
                    WCBItem = CType(wcbItr.Current, DictionaryEntry)
                    If Not SetOfWhereClauses.ContainsKey(WCBItem.Key) Then
                        SetOfWhereClauses.Add(WCBItem.Key, WCBItem.Value)
                    End If
                End While
            End Sub
            ''' <summary>
            ''' Copies every clause held by a block into the given flat list, going depth first
            ''' through nested blocks; keys already present keep their existing entry. Entries that
            ''' are not blocks are ignored, and a block is recognised by its class name rather than
            ''' by TypeOf.
            ''' </summary>
            Public Sub ExtractwhereClauses(ByRef whereClause As SortedList, ByVal WCItem As DictionaryEntry)
                Dim WCBItem, WclauseItem As DictionaryEntry
                If WCItem.Value.GetType.Name = "WhereClauseBlock" Then
                    Dim wcbDctEmrtr As IDictionaryEnumerator
                    wcbDctEmrtr = CType(WCItem.Value, WhereClauseBlock).WhereClauseBlocks.GetEnumerator
                    While wcbDctEmrtr.MoveNext
                        WCBItem = CType(wcbDctEmrtr.Current, DictionaryEntry)
                        ExtractwhereClauses(whereClause, WCBItem)
                    End While
                    Dim wcDctEmrtr As IDictionaryEnumerator
                    wcDctEmrtr = CType(WCItem.Value, WhereClauseBlock).WhereClauses.GetEnumerator
                    While wcDctEmrtr.MoveNext
                        WclauseItem = CType(wcDctEmrtr.Current, DictionaryEntry)
                        If Not whereClause.ContainsKey(WclauseItem.Key.ToString) Then
                            whereClause.Add(WclauseItem.Key.ToString, WclauseItem.Value)
                        End If
                    End While
                End If
            End Sub
            'To add new whereClause
            Public Sub AddWhereClause(ByVal position As Integer, ByVal clauseAttributes As IDictionary, Optional ByVal SkipOperand As Boolean = False)
                ' Adds a top-level clause at the given position. A Position attribute supplied by
                ' the caller is kept, so it may differ from the key, and existing keys in
                ' whereClauses or whereClausesList are not overwritten. Example: adding at 1
                ' creates no operator; adding at 2 then finds two clauses and no operator "2", so
                ' AND is stored at key 1, between clause 1 and clause 2.
                Dim sPosition As String = position.ToString

                If Not clauseAttributes.Contains("Position") Then
                    clauseAttributes.Add("Position", sPosition)
                End If
                ' The alias must be registered first. When the value is not an alias key but
                ' equals a table name stored as an alias value, the method returns quietly without
                ' storing the clause; any other unknown alias throws.
                If clauseAttributes.Contains("TableAlias") Then
                    Dim AliasName As String = clauseAttributes("TableAlias").ToString
                    If (Not tableAliases.ContainsKey(AliasName)) Then
                        If tableAliases.ContainsValue(AliasName) Then Return
                        Throw New ArgumentException("Table alias " & AliasName & " does not exist in list")
                    End If
                End If
                If (Not whereClauses.ContainsKey(sPosition)) Then
                    whereClauses.Add(sPosition, clauseAttributes)
                End If
                If (Not whereClausesList.ContainsKey(sPosition)) Then
                    whereClausesList.Add(sPosition, clauseAttributes)
                End If
                ' SkipOperand lets a caller that supplies its own operators suppress the default
                ' AND.
                If (whereClauses.Count > 1 And SkipOperand = False) Then
                    If (Not Operators.ContainsKey(sPosition)) Then
                        AddOperator(position - 1, "AND")   ' always default to 'and'
                    End If
                End If
                UpdateSortedList()

            End Sub
            ''' <summary>
            ''' Replaces the attributes of a clause stored inside a block, searching nested blocks
            ''' first and then the block's own clauses. Both the block's WhereClauses and its
            ''' SetOfWhereClauses receive the new dictionary, so the two stay in step; a key that no
            ''' block holds changes nothing.
            ''' </summary>
            Public Sub UpdateInnerWhereClauseList(ByRef Key As String, ByVal clauseAttr As IDictionary, ByVal WCItem As DictionaryEntry)
                Dim WCBItem As DictionaryEntry
                If WCItem.Value.GetType.Name = "WhereClauseBlock" Then
                    Dim wcbDctEmrtr As IDictionaryEnumerator
                    wcbDctEmrtr = CType(WCItem.Value, WhereClauseBlock).WhereClauseBlocks.GetEnumerator
                    While wcbDctEmrtr.MoveNext
                        WCBItem = CType(wcbDctEmrtr.Current, DictionaryEntry)
                        UpdateInnerWhereClauseList(Key, clauseAttr, WCBItem)
                    End While
                    If CType(WCItem.Value, WhereClauseBlock).WhereClauses.ContainsKey(Key) Then
                        CType(WCItem.Value, WhereClauseBlock).WhereClauses(Key) = clauseAttr
                        CType(WCItem.Value, WhereClauseBlock).SetOfWhereClauses(Key) = clauseAttr
                    End If
                End If
            End Sub
            ''' <summary>
            ''' Removes a clause from whichever block holds it and renumbers that block's contents
            ''' above the removed key. A block left with exactly one item is reported two ways. Its
            ''' position is added to RmvWhereClauseGroupPosition, which RemoveWhereClause reads
            ''' afterwards. It also goes through GrpPosition to the enclosing call, which records it
            ''' in RmvWhereClauseParents with the removed key as value.
            ''' </summary>
            Public Sub RemoveInnerWhereClauseList(ByRef Key As String, ByVal WCItem As DictionaryEntry, ByRef RemoveOperand As Boolean, ByRef RmvWhereClauseGroupPosition As SortedList, ByRef RmvWhereClauseParents As SortedList, ByRef PresentInBlock As WhereClauseBlock, ByRef GrpPosition As Integer)
                Dim WCBItem As DictionaryEntry
                If WCItem.Value.GetType.Name = "WhereClauseBlock" Then

                    Dim wcbDctEmrtr As IDictionaryEnumerator
                    wcbDctEmrtr = CType(WCItem.Value, WhereClauseBlock).WhereClauseBlocks.GetEnumerator
                    While wcbDctEmrtr.MoveNext
                        WCBItem = CType(wcbDctEmrtr.Current, DictionaryEntry)
                        ' Reset before each nested call so that a position reported by an earlier
                        ' sibling is not recorded again for this one.
                        GrpPosition = 0
                        RemoveInnerWhereClauseList(Key, WCBItem, RemoveOperand, RmvWhereClauseGroupPosition, RmvWhereClauseParents, PresentInBlock, GrpPosition)
                        If (GrpPosition <> 0) Then
                            ' SortedList.Add throws if the same block position is reported twice.
                            RmvWhereClauseParents.Add(GrpPosition.ToString(), Key)
                            GrpPosition = 0
                        End If
                    End While

                    If CType(WCItem.Value, WhereClauseBlock).WhereClauses.ContainsKey(Key) Then

                        CType(WCItem.Value, WhereClauseBlock).WhereClauses.Remove(Key)
                        CType(WCItem.Value, WhereClauseBlock).SetOfWhereClauses.Remove(Key)
                        ' With RemoveOperand False the clause leaves the block but the block's
                        ' positions are not renumbered, matching RemoveWhereClause, which then
                        ' leaves the flat lists unshifted too.
                        If RemoveOperand = True Then

                            ' Only the block's clause list and its merged list are renumbered.
                            ' With SkipInseq True, blocks inside SetOfWhereClauses get a new key
                            ' and BlockPosition there, but their own contents are not walked.
                            UpdateSequence(WCItem.Value, CType(WCItem.Value, WhereClauseBlock).WhereClauses, Key)
                            UpdateSequence(WCItem.Value, CType(WCItem.Value, WhereClauseBlock).SetOfWhereClauses, Key, True)
                            'if 2nd destructive dictionary count is 1 then remove WhereClauseBlock & where clause block id
                            If CType(WCItem.Value, WhereClauseBlock).SetOfWhereClauses.Count = 1 Then
                                Dim GrpPositionVal As Integer
                                ' The count is read after renumbering: a block at 4 holding
                                ' clauses 4 and 5 that loses 4 now holds a single item under key
                                ' 4, so 4 is recorded for RemoveWhereClause to dissolve.
                                GrpPositionVal = Convert.ToInt32(CType(WCItem.Value, WhereClauseBlock).BlockPosition)
                                GrpPosition = GrpPositionVal
                                ' Keys here are Integers, so this list sorts numerically; a
                                ' position reported twice makes Add throw.
                                RmvWhereClauseGroupPosition.Add(GrpPositionVal, GrpPositionVal)
                            End If
                        End If
                    Else
                        ' Blocks that do not hold the clause still shift their higher keys down,
                        ' even when RemoveOperand is False.
                        UpdateSequence(WCItem.Value, CType(WCItem.Value, WhereClauseBlock).WhereClauses, Key)
                        UpdateSequence(WCItem.Value, CType(WCItem.Value, WhereClauseBlock).SetOfWhereClauses, Key, True)
                    End If
                End If
            End Sub
            ''' <summary>
            ''' Finds the block whose own clauses contain the position, searching nested blocks
            ''' first. It returns the 1-based place of that position in the block's
            ''' SetOfWhereClauses, counting clauses and nested blocks alike in key order. Example: a
            ''' block whose SetOfWhereClauses has keys 3, 4, 5 gives 1 for "3" and 2 for "4". The
            ''' result is also written to the ByRef i, which RemoveWhereClause reads.
            ''' </summary>
            Public Function InternlPositn(ByVal WCItem As DictionaryEntry, ByVal position As String, ByRef i As Integer) As Integer
                i = 0
                Dim WCBItem, wcEntry As DictionaryEntry
                Dim wcbDctEmrtr As IDictionaryEnumerator
                wcbDctEmrtr = CType(WCItem.Value, WhereClauseBlock).WhereClauseBlocks.GetEnumerator
                While wcbDctEmrtr.MoveNext
                    WCBItem = CType(wcbDctEmrtr.Current, DictionaryEntry)
                    ' Each nested call starts by zeroing i, so a non-zero i after it means that
                    ' branch already found the position.
                    InternlPositn(WCBItem, position, i)
                    If i <> 0 Then
                        Return i
                    End If
                End While
                ' When no block holds the position, the function reaches its end without a Return
                ' and yields the Integer default 0.
                If CType(WCItem.Value, WhereClauseBlock).WhereClauses.ContainsKey(position) Then
                    Dim wcDctEmrtr As IDictionaryEnumerator
                    wcDctEmrtr = CType(WCItem.Value, WhereClauseBlock).SetOfWhereClauses.GetEnumerator
                    While wcDctEmrtr.MoveNext
                        wcEntry = CType(wcDctEmrtr.Current, DictionaryEntry)
                        i += 1
                        If (CType(wcEntry.Key, String).Equals(position)) Then
                            Return i
                        End If
                    End While
                End If
            End Function
            'To update  whereClause
            Public Sub UpdateWhereClause(ByVal position As Integer, ByVal clauseAttributes As IDictionary)
                ' Replaces the attributes of a clause both in the flat list and in its place in
                ' the tree: the top-level list when it is there, otherwise every block that holds
                ' the key. The Position attribute is forced to the key, overriding any value the
                ' caller set, and a position not in whereClauses throws before anything changes.
                Dim sPosition As String = position.ToString

                If (Not whereClauses.Contains(sPosition)) Then
                    Throw New ArgumentException("Cannot update clause since position " & sPosition & " is not existing")
                End If
                clauseAttributes("Position") = sPosition
                whereClauses(sPosition) = clauseAttributes
                Dim nblkDctEmrtr As IDictionaryEnumerator
                Dim WCBItem As DictionaryEntry
                If whereClausesList.Contains(sPosition) Then
                    whereClausesList(sPosition) = clauseAttributes
                Else
                    nblkDctEmrtr = whereClauseBlocks.GetEnumerator
                    While nblkDctEmrtr.MoveNext
                        WCBItem = CType(nblkDctEmrtr.Current, DictionaryEntry)
                        UpdateInnerWhereClauseList(sPosition, clauseAttributes, WCBItem)
                    End While
                End If

                'Update the SortedList
                UpdateSortedList()
            End Sub

            'To remove whereClause 
            ''' <param name="position"></param>
            ''' <param name="RemoveOperand">Can be true if we want to remove the operand specified</param>
            ''' <param name="ShouldupdateSrtList">SortedList Generation can be set to true.</param>
            ''' <param name="RmvWhereClauseParents">If the operand to be removed is a part of Group then the Group Position is returned through this parameter. </param>
            ''' <param name="PresentInBlock">Indicates in which block the whereclause is present.</param>
            Public Sub RemoveWhereClause(ByVal position As Integer, Optional ByVal RemoveOperand As Boolean = True, Optional ByVal ShouldupdateSrtList As Boolean = True, Optional ByRef RmvWhereClauseParents As SortedList = Nothing, Optional ByRef PresentInBlock As WhereClauseBlock = Nothing)

                ' Removes a clause at any depth. With RemoveOperand True it also removes the
                ' operator joining the clause to a neighbour and shifts every higher clause,
                ' operator and block position down by one. With False the clause leaves the tree
                ' only: whereClauses keeps it and the top-level lists are not renumbered. Blocks
                ' left with a single item are then dissolved into their parent. The ByRef
                ' RmvWhereClauseParents is always replaced by a new list, and an unknown position
                ' throws before any change.
                Dim sPosition As String = position.ToString
                RmvWhereClauseParents = New SortedList
                Dim RmvWhereClauseGroupPosition As New SortedList
                If (Not whereClauses.Contains(sPosition)) Then
                    Throw New ArgumentException("Clause at position " & sPosition & " is missing")
                End If
                If RemoveOperand Then

                    If whereClausesList.Contains(sPosition) Then
                        ' The first top-level clause has no operator before it, so the one after
                        ' it, at key 1, goes instead, and a lone clause has none to remove. For
                        ' clause 3, the operator at key 2, between clauses 2 and 3, is removed.
                        If position = 1 Then
                            If whereClauses.Count > 1 Then
                                RemoveOperator(1)
                            End If
                        Else
                            RemoveOperator(position - 1)
                        End If
                    Else
                        ' For a clause inside a block, its place in that block decides. The first
                        ' item takes the operator after it, at its own position, and any later
                        ' item takes the one before it. Example: in a block holding clauses 3, 4
                        ' and 5, removing 3 removes operator 3, and removing 4 also removes
                        ' operator 3.
                        Dim perationrem As Integer = 0
                        Dim blkDctEmrtr As IDictionaryEnumerator
                        Dim WCBItem As DictionaryEntry
                        blkDctEmrtr = whereClauseBlocks.GetEnumerator
                        While blkDctEmrtr.MoveNext
                            WCBItem = CType(blkDctEmrtr.Current, DictionaryEntry)
                            InternlPositn(WCBItem, sPosition, perationrem)
                            If perationrem <> 0 Then
                                Exit While
                            End If
                        End While
                        If perationrem = 1 Then
                            RemoveOperator(position)
                        Else
                            RemoveOperator(position - 1)
                        End If

                    End If

                    whereClauses.Remove(sPosition)
                    UpdateSequence(Me, whereClauses, sPosition)

                End If

                If whereClausesList.Contains(sPosition) Then
                    whereClausesList.Remove(sPosition)
                    ' The merged list is patched here rather than rebuilt, because it is
                    ' renumbered just below and rebuilt at the end.
                    SetOfWhereClauses.Remove(sPosition)
                Else
                    Dim blkDctEmrtr As IDictionaryEnumerator
                    Dim WCBItem As DictionaryEntry
                    blkDctEmrtr = whereClauseBlocks.GetEnumerator
                    While blkDctEmrtr.MoveNext
                        WCBItem = CType(blkDctEmrtr.Current, DictionaryEntry)
                        ' The literal 0 means positions reported through GrpPosition are not read
                        ' here. Collapsed blocks arrive through RmvWhereClauseGroupPosition
                        ' instead. Blocks above the position cannot hold the clause and are
                        ' renumbered with their contents below.
                        If Convert.ToInt32(WCBItem.Key) <= position Then RemoveInnerWhereClauseList(sPosition, WCBItem, RemoveOperand, RmvWhereClauseGroupPosition, RmvWhereClauseParents, PresentInBlock, 0)
                    End While
                End If
                If RemoveOperand Then
                    ' Block contents are renumbered once, through whereClauseBlocks; the merged
                    ' list holds the same block objects and is renumbered with SkipInseq, so they
                    ' are not walked again.
                    UpdateSequence(Me, whereClauseBlocks, sPosition)
                    UpdateSequence(Me, SetOfWhereClauses, sPosition, True)
                    UpdateSequence(Me, whereClausesList, sPosition)
                End If
                Dim InnerItr As IDictionaryEnumerator
                Dim InnerWCBItem As DictionaryEntry
                ' Blocks left with a single item are dropped here, after renumbering. Their
                ' recorded keys are still valid: a block holding the removed clause sits at or
                ' below its position, and only keys above it move.
                ' The single item left in such a block moves up to the block's parent.
                InnerItr = RmvWhereClauseGroupPosition.GetEnumerator
                While InnerItr.MoveNext
                    InnerWCBItem = CType(InnerItr.Current, DictionaryEntry)
                    Dim LoneParent As WhereClauseBlock = Nothing
                    ' The block and its parent are looked up before removal, because the block can
                    ' no longer be found afterwards. LoneParent stays Nothing for a top-level
                    ' block, and MoveLoneItem then puts the item at the top level.
                    Dim LoneBlock As WhereClauseBlock = GetwhereClauseBlock(Convert.ToInt32(InnerWCBItem.Key), LoneParent)
                    ' With Check True and PermanentRmv False, no block positions are renumbered,
                    ' since the lone item keeps its key when it moves up.
                    RemovewhereClauseBlock(Convert.ToInt32(InnerWCBItem.Key), True, False)
                    MoveLoneItem(LoneBlock, LoneParent)
                End While
                If ShouldupdateSrtList Then UpdateSortedList()

            End Sub
            ''' <summary>
            ''' Places the items of a dropped block in its parent, or at the top level when it has
            ''' no parent, under the same keys.
            ''' </summary>
            Private Sub MoveLoneItem(ByVal LoneBlock As WhereClauseBlock, ByVal Parent As WhereClauseBlock)
                Dim LoneItem As DictionaryEntry
                ' The item is added by reference, so a moved block keeps its contents and
                ' BlockPosition. SortedList.Add throws if the target already uses the item's key.
                ' The merged list is updated together with the typed list so the two agree.
                For Each LoneItem In LoneBlock.SetOfWhereClauses
                    If Parent Is Nothing Then
                        If TypeOf LoneItem.Value Is WhereClauseBlock Then
                            whereClauseBlocks.Add(LoneItem.Key, LoneItem.Value)
                        Else
                            whereClausesList.Add(LoneItem.Key, LoneItem.Value)
                        End If
                        SetOfWhereClauses.Add(LoneItem.Key, LoneItem.Value)
                    Else
                        If TypeOf LoneItem.Value Is WhereClauseBlock Then
                            Parent.WhereClauseBlocks.Add(LoneItem.Key, LoneItem.Value)
                        Else
                            Parent.WhereClauses.Add(LoneItem.Key, LoneItem.Value)
                        End If
                        Parent.SetOfWhereClauses.Add(LoneItem.Key, LoneItem.Value)
                    End If
                Next
            End Sub
            ''' <summary>
            ''' Closes the gap left by a removed key. It builds a new list in which every key above
            ''' the given one is one lower and the rest are unchanged, then hands it back through
            ''' the ByRef list parameter. Clause dictionaries get their Position attribute rewritten
            ''' and blocks their BlockPosition. Example: keys 1, 3, 4 with key 2 become 1, 2, 3. The
            ''' removed key must already be gone, or the entry moving down from key + 1 collides
            ''' with it and SortedList.Add throws.
            ''' </summary>
            Public Sub UpdateSequence(ByRef CurrDE As Object, ByRef CurrentWCList As SortedList, ByVal key As String, Optional ByVal SkipInseq As Boolean = False)
                Dim WCItem As DictionaryEntry
                Dim inputKey As String
                Dim position As Integer = Convert.ToInt32(key)
                Dim newWCList As New SortedList
                Dim wcbInner As WhereClauseBlock
                Dim wc As IDictionary
                Dim itr As IDictionaryEnumerator = CurrentWCList.GetEnumerator

                While itr.MoveNext
                    WCItem = CType(itr.Current, DictionaryEntry)
                    If WCItem.Value.GetType.Name = "WhereClauseBlock" Then
                        wcbInner = CType(WCItem.Value, WhereClauseBlock)
                        ' Unless SkipInseq is set, a shifted block renumbers its own clauses,
                        ' nested blocks, merged list and operators with its new key as the pivot,
                        ' so its contents drop too. Example: removing 2 moves a block at 5 holding
                        ' clauses 5 and 6 to key 4, and the inner pass with pivot 4 turns 5 and 6
                        ' into 4 and 5.
                        If Convert.ToInt32(WCItem.Key) > position Then
                            wcbInner.BlockPosition = (Convert.ToInt32(WCItem.Key) - 1).ToString
                            inputKey = (Convert.ToInt32(WCItem.Key) - 1).ToString
                            If (SkipInseq = False) Then
                                UpdateSequence(wcbInner, wcbInner.WhereClauses, inputKey)
                                UpdateSequence(wcbInner, wcbInner.WhereClauseBlocks, inputKey)
                                UpdateSequence(wcbInner, wcbInner.SetOfWhereClauses, inputKey, True)
                                UpdateOperatorSequence(wcbInner.Operators, inputKey)
                            End If
                        Else
                            ' Blocks at or below the key keep their key and contents here; a block
                            ' holding the removed clause is renumbered by
                            ' RemoveInnerWhereClauseList instead.
                            wcbInner.BlockPosition = WCItem.Key.ToString
                            inputKey = WCItem.Key.ToString
                        End If
                        newWCList.Add(inputKey, wcbInner)
                    Else
                        wc = CType(WCItem.Value, IDictionary)
                        If Convert.ToInt32(WCItem.Key) > position Then
                            wc("Position") = (Convert.ToInt32(WCItem.Key) - 1).ToString
                            inputKey = (Convert.ToInt32(WCItem.Key) - 1).ToString
                        Else
                            wc("Position") = WCItem.Key.ToString
                            inputKey = WCItem.Key.ToString
                        End If
                        newWCList.Add(inputKey, wc)
                    End If
                End While
                CurrentWCList = newWCList
            End Sub
            'To get whereClause 
            Public Function GetWhereClause(ByVal position As Integer) As IDictionary
                ' Reads the flat list, so clauses inside blocks are found too; a missing position
                ' throws rather than returning Nothing.
                Dim sPosition As String = position.ToString

                If (Not whereClauses.Contains(sPosition)) Then
                    Throw New ArgumentException("Clause at position " & sPosition & " is missing")
                End If
                Return CType(whereClauses(sPosition), IDictionary)
            End Function

            'To remove whereClause with given formula 
            Public Sub RemoveWhereClauseWithFormula(ByVal formula As String)
                ' Removes every clause whose Operand.Type is "Formula" and whose Operand.Value
                ' equals the given formula, ignoring case. Each match goes through
                ' RemoveWhereClause, which also removes its operator and renumbers. A final pass
                ' then numbers whereClauses again from 1 in key order, rewrites each Position and
                ' leaves out any match still present.
                Dim cnt As Integer = 1
                Dim WCItem As DictionaryEntry
                Dim operand As String
                Dim FinalWhereClauses As New SortedList
                Dim WhereClause As IDictionary
                Dim FormulaPositions As New ArrayList
                Dim fmItr As IDictionaryEnumerator = whereClauses.GetEnumerator
                While fmItr.MoveNext
                    WhereClause = CType(fmItr.Value, IDictionary)
                    ' Both attributes must be present; AndAlso stops before ToString is called on
                    ' a missing one.
                    If (WhereClause("Operand.Type") IsNot Nothing AndAlso WhereClause("Operand.Type").ToString = "Formula" AndAlso _
                        WhereClause("Operand.Value") IsNot Nothing AndAlso WhereClause("Operand.Value").ToString.ToLower = formula.ToLower) Then
                        FormulaPositions.Add(Convert.ToInt32(fmItr.Key))
                    End If
                End While
                ' Matching clauses are removed from the highest position down, so lower
                ' positions stay valid, and every list is updated.
                FormulaPositions.Sort()
                For idx As Integer = FormulaPositions.Count - 1 To 0 Step -1
                    RemoveWhereClause(CInt(FormulaPositions(idx)))
                Next
                ' Example: clauses 1, 2, 3 with 2 matching: RemoveWhereClause(2) leaves 1 and 2
                ' (formerly 3), and this pass numbers them 1 and 2 again. Only whereClauses is
                ' rebuilt here; the other lists keep the numbering RemoveWhereClause gave them.
                Dim wcItr As IDictionaryEnumerator = whereClauses.GetEnumerator
                While wcItr.MoveNext
                    WCItem = CType(wcItr.Current, DictionaryEntry)
                    WhereClause = CType(WCItem.Value, IDictionary)
                    If Not WhereClause("Operand.Type") Is Nothing Then
                        operand = WhereClause("Operand.Type").ToString
                        If (operand = "Formula") Then
                            Dim operandValue As Object = WhereClause("Operand.Value")
                            If (Not operandValue Is Nothing) Then
                                If (operandValue.ToString.ToLower = formula.ToLower) Then
                                    Continue While ' do not include this whereclause in the final list (which means that it gets removed)
                                End If
                            End If
                        End If
                    End If
                    WhereClause("Position") = cnt.ToString
                    FinalWhereClauses.Add(cnt.ToString, WhereClause)
                    cnt += 1
                End While
                whereClauses = FinalWhereClauses
                UpdateSortedList()

            End Sub

            'To check whether whereClause already exists.
            Public Function IsWhereClauseExist(ByVal whereclause As IDictionary) As Boolean
                ' Returns True when some stored clause has every one of its attributes present in
                ' the candidate with an equal value, compared as strings through InvariantEquals.
                ' The candidate may carry extra attributes, but each stored attribute, Position
                ' included, must match. A stored clause with no attributes matches any candidate,
                ' and a Nothing candidate returns False.
                Dim bNotfound As Boolean
                If whereclause Is Nothing OrElse whereClauses Is Nothing Then
                    Return False
                End If
                Dim attItem As IDictionaryEnumerator
                Dim attrname As System.String
                Dim attrvalue As System.String
                Dim newWhereClauses As IDictionary
                Dim wcItr As IDictionaryEnumerator = whereClauses.GetEnumerator
                While wcItr.MoveNext
                    newWhereClauses = CType(wcItr.Value, IDictionary)
                    attItem = newWhereClauses.GetEnumerator
                    ' Starts True for each stored clause and turns False at the first attribute
                    ' that is missing or different, staying False for the rest of that clause.
                    bNotfound = True
                    While attItem.MoveNext
                        attrname = attItem.Key.ToString
                        attrvalue = attItem.Value.ToString
                        If (whereclause.Contains(attrname) AndAlso _
                            BaseClasses.Utils.StringUtils.InvariantEquals(whereclause(attrname).ToString, attrvalue, False)) Then
                        Else
                            bNotfound = False
                        End If
                    End While
                    If (bNotfound) Then
                        Return True
                    End If
                End While
                Return False
            End Function

            'Properties of operators
            'Used in Parse Routine to store where clauses, operators & where clause blocks 
            Public Sub ExtractOperators(ByRef Operators As SortedList, ByVal WCItem As DictionaryEntry)
                ' Operator counterpart of ExtractwhereClauses: it copies a block's operators into
                ' the flat list, nested blocks first, without overwriting keys already there.
                Dim WCBItem, WclauseItem As DictionaryEntry
                If WCItem.Value.GetType.Name = "WhereClauseBlock" Then
                    Dim wcbDctEmrtr As IDictionaryEnumerator
                    wcbDctEmrtr = CType(WCItem.Value,
                                        WhereClauseBlock).WhereClauseBlocks.GetEnumerator
                    While wcbDctEmrtr.MoveNext
                        WCBItem = CType(wcbDctEmrtr.Current, DictionaryEntry)
                        ExtractOperators(Operators, WCBItem)
                    End While
                    Dim wcDctEmrtr As IDictionaryEnumerator
                    wcDctEmrtr = CType(WCItem.Value,
                                        WhereClauseBlock).Operators.GetEnumerator
                    While wcDctEmrtr.MoveNext
                        WclauseItem = CType(wcDctEmrtr.Current, DictionaryEntry)
                        If Not Operators.ContainsKey(WclauseItem.Key.ToString) Then
                            Operators.Add(WclauseItem.Key.ToString, WclauseItem.Value)
                        End If
                    End While
                End If
            End Sub
            ''' <summary>
            ''' Stores the operator in both the flat list and OperatorsList. An existing key in
            ''' either list keeps its old value, so this never changes an operator; UpdateOperator
            ''' does that.
            ''' </summary>
            Public Sub AddOperator(ByVal position As Integer, ByVal operatorvalue As String)
                Dim sPosition As String = position.ToString

                If (Not Operators.ContainsKey(sPosition)) Then
                    Operators.Add(sPosition, operatorvalue)
                End If
                If (Not OperatorsList.ContainsKey(sPosition)) Then
                    OperatorsList.Add(sPosition, operatorvalue)
                End If
            End Sub

            ''' <summary>
            ''' Removes the operator at a position. With PermanentDelete True the flat list and
            ''' OperatorsList are renumbered so higher keys drop by one, e.g. operators 1, 2, 3
            ''' become 1, 2 after removing 2. With False, Operators keeps the entry and only the
            ''' tree copy is removed, though blocks that do not hold it still renumber. A position
            ''' missing from Operators throws.
            ''' </summary>
            Public Sub RemoveOperator(ByVal position As Integer, Optional ByVal ShouldupdateSrtList As Boolean = True, Optional ByVal PermanentDelete As Boolean = True)
                Dim sPosition As String = position.ToString

                If (Not Operators.Contains(sPosition)) Then
                    Throw New ArgumentException("Operator at position " & sPosition & " is missing")
                End If
                If PermanentDelete = True Then
                    Operators.Remove(sPosition)
                    UpdateOperatorSequence(Operators, sPosition)
                End If
                Dim nblkDctEmrtr As IDictionaryEnumerator
                Dim WCBItem As DictionaryEntry

                If OperatorsList.Contains(sPosition) Then
                    OperatorsList.Remove(sPosition)
                Else
                    nblkDctEmrtr = whereClauseBlocks.GetEnumerator
                    While nblkDctEmrtr.MoveNext
                        WCBItem = CType(nblkDctEmrtr.Current, DictionaryEntry)
                        RemoveInnerOperands(sPosition, WCBItem, PermanentDelete)
                    End While
                End If

                If PermanentDelete Then UpdateOperatorSequence(OperatorsList, sPosition)

            End Sub

            'To update operator 
            Public Sub UpdateOperator(ByVal position As Integer, ByVal operatorvalue As String)
                ' Changes the value of an existing operator in the flat list, then in its tree
                ' copy: OperatorsList when it is there, otherwise every block that holds the key.
                ' It throws if the position is not in Operators, and no key is added or moved.
                Dim sPosition As String = position.ToString

                If (Not Operators.Contains(sPosition)) Then
                    Throw New ArgumentException("Cannot update operator since position " & sPosition & " is not existing")
                End If
                If Operators.Contains(sPosition) Then
                    Operators(sPosition) = operatorvalue
                End If
                Dim nblkDctEmrtr As IDictionaryEnumerator
                Dim WCBItem As DictionaryEntry
                If OperatorsList.Contains(sPosition) Then
                    OperatorsList(sPosition) = operatorvalue
                Else
                    nblkDctEmrtr = whereClauseBlocks.GetEnumerator
                    While nblkDctEmrtr.MoveNext
                        WCBItem = CType(nblkDctEmrtr.Current, DictionaryEntry)
                        UpdateInnerOperands(sPosition, operatorvalue, WCBItem)
                    End While
                End If

            End Sub

            ''' <summary>
            ''' Sets the operator in every block, at any depth, whose Operators holds the key,
            ''' visiting nested blocks first.
            ''' </summary>
            Public Sub UpdateInnerOperands(ByRef Key As String, ByVal operatorvalue As String, ByVal WCItem As DictionaryEntry)
                Dim WCBItem As DictionaryEntry
                If WCItem.Value.GetType.Name = "WhereClauseBlock" Then
                    Dim wcbDctEmrtr As IDictionaryEnumerator
                    wcbDctEmrtr = CType(WCItem.Value, WhereClauseBlock).WhereClauseBlocks.GetEnumerator
                    While wcbDctEmrtr.MoveNext
                        WCBItem = CType(wcbDctEmrtr.Current, DictionaryEntry)
                        UpdateInnerOperands(Key, operatorvalue, WCBItem)
                    End While
                    If CType(WCItem.Value, WhereClauseBlock).Operators.ContainsKey(Key) Then
                        CType(WCItem.Value, WhereClauseBlock).Operators(Key) = operatorvalue
                    End If
                End If
            End Sub

            ''' <summary>
            ''' Removes the operator from each block that holds the key, at any depth, and renumbers
            ''' the rest of that block's operators only when PermanentDelete is True. A block that
            ''' does not hold the key renumbers its operators above it regardless.
            ''' </summary>
            Public Sub RemoveInnerOperands(ByRef Key As String, ByVal WCItem As DictionaryEntry, ByRef PermanentDelete As Boolean)
                Dim WCBItem As DictionaryEntry
                If WCItem.Value.GetType.Name = "WhereClauseBlock" Then
                    Dim wcbDctEmrtr As IDictionaryEnumerator
                    wcbDctEmrtr = CType(WCItem.Value, WhereClauseBlock).WhereClauseBlocks.GetEnumerator

                    While wcbDctEmrtr.MoveNext
                        WCBItem = CType(wcbDctEmrtr.Current, DictionaryEntry)
                        RemoveInnerOperands(Key, WCBItem, PermanentDelete)
                    End While

                    If CType(WCItem.Value, WhereClauseBlock).Operators.ContainsKey(Key) Then
                        CType(WCItem.Value, WhereClauseBlock).Operators.Remove(Key)
                        If PermanentDelete = True Then UpdateOperatorSequence(CType(WCItem.Value, WhereClauseBlock).Operators, Key)
                    Else
                        UpdateOperatorSequence(CType(WCItem.Value, WhereClauseBlock).Operators, Key)
                    End If


                End If

            End Sub

            'To get operator 
            Public Function GetOperator(ByVal position As Integer) As String
                ' Reads the flat list, so nested operators are found too; a missing position
                ' throws.
                Dim sPosition As String = position.ToString

                If (Not Operators.Contains(sPosition)) Then
                    Throw New ArgumentException("Operator at position " & sPosition & " is missing")
                End If
                Return CType(Operators(sPosition), String)
            End Function

            'To update sequence of operator position while deleting the operand 
            Public Sub UpdateOperatorSequence(ByRef CurrentWCList As SortedList, ByVal key As String)
                ' Applies the same renumbering as UpdateSequence to an operator list, without
                ' nested lists: keys above the given one drop by one, and the new list replaces
                ' the caller's through ByRef. Example: keys 1, 3, 4 with key 2 become 1, 2, 3. The
                ' removed key must already be gone, or the entry from key + 1 collides with it and
                ' SortedList.Add throws.
                Dim [OperaTor] As DictionaryEntry
                Dim inputKey As String
                Dim position As Integer = Convert.ToInt32(key)
                Dim newWCList As New SortedList
                Dim opr As String
                Dim itr As IDictionaryEnumerator = CurrentWCList.GetEnumerator
                While itr.MoveNext
                    [OperaTor] = CType(itr.Current, DictionaryEntry)
                    opr = [OperaTor].Value
                    If Convert.ToInt32([OperaTor].Key) > position Then
                        inputKey = (Convert.ToInt32([OperaTor].Key) - 1).ToString
                    Else
                        inputKey = [OperaTor].Key.ToString
                    End If
                    newWCList.Add(inputKey, opr)
                End While

                CurrentWCList = newWCList
            End Sub
            'Properties of whereClauseBlock

            Public Sub AddwhereClauseBlock(ByVal position As Integer, ByVal WhereClauseBlockvalue As WhereClauseBlock, Optional ByVal ShouldupdateSrtList As Boolean = True, Optional ByVal GeneratewhereClause As Boolean = False)
                ' Adds a block at the given position. AppendwhereClauseBlock first tries to nest
                ' it inside an existing block whose range covers the position. Only when that
                ' fails is it added to the top-level blocks, where an existing key throws.
                ' Afterwards the clauses and operators of all top-level blocks, at any depth, are
                ' copied into the flat whereClauses and Operators lists, keeping entries already
                ' there.
                Dim sPosition As String = position.ToString
                Dim aldExts As Boolean = False

                WhereClauseBlockvalue.BlockPosition = sPosition

                ' If xml is modified manually then we need to set the 
                ' whereClauseblock position of unspecified block and 
                ' all its inner Block position

                If GeneratewhereClause = True Then
                    SetInnerBlockPosition(WhereClauseBlockvalue.WhereClauseBlocks)
                End If

                ' The search runs over SetOfWhereClauses, so that list must be current. A nested
                ' block lands in its parent's lists, while a new top-level block reaches the
                ' merged list only through UpdateSortedList.
                AppendwhereClauseBlock(sPosition, WhereClauseBlockvalue, aldExts, SetOfWhereClauses)

                If aldExts = False Then whereClauseBlocks.Add(sPosition, WhereClauseBlockvalue)
                'Update the SortedList
                If ShouldupdateSrtList Then UpdateSortedList()
                'To update the WhereClauses
                Dim wcBItem As DictionaryEntry
                Dim WhereClauBlock As System.Collections.IDictionaryEnumerator
                WhereClauBlock = whereClauseBlocks.GetEnumerator
                While WhereClauBlock.MoveNext
                    wcBItem = CType(WhereClauBlock.Current, DictionaryEntry)
                    ExtractwhereClauses(whereClauses, wcBItem)
                End While
                'To update the Operators
                Dim wcWCListItr As IDictionaryEnumerator
                wcWCListItr = whereClauseBlocks.GetEnumerator
                While wcWCListItr.MoveNext
                    Dim atOp As DictionaryEntry
                    atOp = CType(wcWCListItr.Current, DictionaryEntry)
                    ExtractOperators(Operators, atOp)
                End While

            End Sub

            ''' <summary>
            ''' Walks the blocks depth first and gives each block without a BlockPosition its key in
            ''' the parent list; blocks that already have one keep it. Each value is cast to
            ''' WhereClauseBlock before the type check, so the list is expected to hold only blocks.
            ''' </summary>
            Public Sub SetInnerBlockPosition(ByRef WhereClauseBlocks As SortedList)
                Dim WclauseItem As DictionaryEntry
                Dim wcInDctEmrtr As System.Collections.IDictionaryEnumerator
                wcInDctEmrtr = WhereClauseBlocks.GetEnumerator
                While (wcInDctEmrtr.MoveNext)
                    WclauseItem = CType(wcInDctEmrtr.Current, DictionaryEntry)
                    SetInnerBlockPosition(CType(WclauseItem.Value, WhereClauseBlock).WhereClauseBlocks)

                    If (WclauseItem.Value.GetType.Name = "WhereClauseBlock" _
                           AndAlso (CType(WclauseItem.Value, WhereClauseBlock).BlockPosition Is Nothing)) Then
                        CType(WclauseItem.Value, WhereClauseBlock).BlockPosition = CType(WclauseItem.Key, String)
                    End If
                End While

            End Sub
            ''' <summary>
            ''' Finds the innermost existing block that should hold the new key and adds the new
            ''' block to that block's WhereClauseBlocks and SetOfWhereClauses, setting Success. Each
            ''' list is walked in key order. A block whose key is at or below the new key becomes
            ''' the candidate and is searched in turn. The first item with a higher key ends the
            ''' search and places the new block in the current candidate. Example: new key 5 goes
            ''' into a block with items 3 and 7. With no candidate the search stops and Success
            ''' stays as passed in.
            ''' </summary>
            Public Sub AppendwhereClauseBlock(ByRef key As String, ByVal WhereClauseBlockvalue As WhereClauseBlock, ByRef Success As Boolean, ByVal SetOfWC As SortedList, Optional ByRef FinalWCB As WhereClauseBlock = Nothing)
                Dim cnt As Integer = 1
                Dim WCBItem As DictionaryEntry
                Dim wcbItr As IDictionaryEnumerator = SetOfWC.GetEnumerator
                While wcbItr.MoveNext
                    WCBItem = CType(wcbItr.Current, DictionaryEntry)
                    'nested checking
                    If WCBItem.Value.GetType.Name = "WhereClauseBlock" AndAlso Convert.ToInt32(WCBItem.Key) <= Convert.ToInt32(key) Then
                        FinalWCB = CType(WCBItem.Value, WhereClauseBlock)
                        AppendwhereClauseBlock(key, WhereClauseBlockvalue, Success, CType(WCBItem.Value, WhereClauseBlock).SetOfWhereClauses, FinalWCB)
                    ElseIf Convert.ToInt32(WCBItem.Key) > Convert.ToInt32(key) Then
                        If FinalWCB Is Nothing Then Exit While
                        FinalWCB.WhereClauseBlocks.Add(key, WhereClauseBlockvalue)
                        FinalWCB.SetOfWhereClauses.Add(key, WhereClauseBlockvalue)
                        Success = True
                        'If the item is Added Successfully no need to go for next iteration
                        Return
                    End If
                    ' The candidate is cleared after a list's last item, so a key beyond every
                    ' item of a block is not placed in that block.
                    If cnt = SetOfWC.Count Then FinalWCB = Nothing
                    cnt += 1
                End While
            End Sub

            ''' <summary>
            ''' Searches nested blocks, depth first, for the block whose WhereClauseBlocks holds the
            ''' key, and removes the key from that block's two lists, setting Success. With Check
            ''' True the removal only happens when the containing block has at most one item;
            ''' otherwise the search goes on into its children. A top-level key is handled by
            ''' RemovewhereClauseBlock, not here.
            ''' </summary>
            Public Sub RemoveInnerwhereClauseBlock(ByRef key As String, ByRef Success As Boolean, ByRef SetOfWC As SortedList, Optional ByVal Check As Boolean = False)
                Dim WCBItem As DictionaryEntry
                Dim wcbItr As IDictionaryEnumerator = SetOfWC.GetEnumerator
                While wcbItr.MoveNext
                    WCBItem = CType(wcbItr.Current, DictionaryEntry)
                    If WCBItem.Value.GetType.Name = "WhereClauseBlock" Then
                        If CType(WCBItem.Value, WhereClauseBlock).WhereClauseBlocks.ContainsKey(key) Then
                            If Check Then
                                If CType(WCBItem.Value, WhereClauseBlock).SetOfWhereClauses.Count <= 1 Then
                                    CType(WCBItem.Value, WhereClauseBlock).WhereClauseBlocks.Remove(key)
                                    CType(WCBItem.Value, WhereClauseBlock).SetOfWhereClauses.Remove(key)
                                    Success = True
                                    Return
                                End If
                            Else
                                CType(WCBItem.Value, WhereClauseBlock).WhereClauseBlocks.Remove(key)
                                CType(WCBItem.Value, WhereClauseBlock).SetOfWhereClauses.Remove(key)
                                Success = True
                                Return
                            End If
                        End If
                        RemoveInnerwhereClauseBlock(key, Success, CType(WCBItem.Value, WhereClauseBlock).SetOfWhereClauses, Check)

                    End If
                End While
            End Sub

            ''' <summary>
            ''' Depth-first search of the merged lists for a block whose key equals the given one
            ''' numerically. On success FinalWCB holds the block and PresentInBlock holds the block
            ''' that encloses it. A failed branch restores PresentInBlock to its earlier value, so a
            ''' block found in the outermost list leaves it as the caller passed it.
            ''' </summary>
            Public Sub GetInnerwhereClauseBlock(ByRef key As String, ByVal SetOfWC As SortedList, ByRef FinalWCB As WhereClauseBlock, ByRef PresentInBlock As WhereClauseBlock)
                Dim WCBItem As DictionaryEntry
                Dim wcbItr As IDictionaryEnumerator = SetOfWC.GetEnumerator
                While wcbItr.MoveNext
                    WCBItem = CType(wcbItr.Current, DictionaryEntry)
                    If WCBItem.Value.GetType.Name = "WhereClauseBlock" Then
                        If Convert.ToInt32(WCBItem.Key) = Convert.ToInt32(key) Then
                            FinalWCB = CType(WCBItem.Value, WhereClauseBlock)
                            Return
                        End If
                        Dim PrevBlock As WhereClauseBlock = PresentInBlock
                        PresentInBlock = CType(WCBItem.Value, WhereClauseBlock)
                        GetInnerwhereClauseBlock(key, CType(WCBItem.Value, WhereClauseBlock).SetOfWhereClauses,
                                                 FinalWCB, PresentInBlock)
                        If FinalWCB IsNot Nothing Then Return
                        PresentInBlock = PrevBlock
                    End If
                End While
            End Sub

            ''' <summary>
            ''' Removes a block from the top-level list or, failing that, from wherever it is
            ''' nested, and throws if neither finds it; a top-level removal ignores Check. Only the
            ''' block entry goes, and its clauses and operators stay in the flat lists. PermanentRmv
            ''' True then shifts the top-level blocks above the position down, together with their
            ''' contents.
            ''' </summary>
            Public Sub RemovewhereClauseBlock(ByVal position As Integer, Optional ByVal Check As Boolean = False, Optional ByVal PermanentRmv As Boolean = True)
                Dim sPosition As String = position.ToString
                Dim makeSuccess As Boolean = False
                If whereClauseBlocks.ContainsKey(sPosition) Then
                    whereClauseBlocks.Remove(sPosition)
                    makeSuccess = True
                Else
                    RemoveInnerwhereClauseBlock(sPosition, makeSuccess, SetOfWhereClauses, Check)
                End If
                If makeSuccess = False Then
                    Throw New ArgumentException("WhereClauseBlock at position " & sPosition & " is missing")
                End If
                If PermanentRmv = True Then
                    UpdateSequence(Me, whereClauseBlocks, sPosition)
                End If

                'Update the SortedList
                UpdateSortedList()
            End Sub

            ''' <summary>
            ''' Checks the top-level blocks first, which leaves PresentInBlock as passed, then
            ''' searches nested ones so PresentInBlock names the enclosing block. A missing position
            ''' clears PresentInBlock and throws. RemoveWhereClause uses this pair to know where a
            ''' dissolved block's item must go.
            ''' </summary>
            Public Function GetwhereClauseBlock(ByVal position As Integer, Optional ByRef PresentInBlock As WhereClauseBlock = Nothing) As WhereClauseBlock
                Dim sPosition As String = position.ToString
                Dim makeSuccess As Boolean = False
                Dim FinalWCB As WhereClauseBlock = Nothing
                If whereClauseBlocks.ContainsKey(sPosition) Then
                    Return CType(whereClauseBlocks(sPosition), WhereClauseBlock)
                End If

                GetInnerwhereClauseBlock(sPosition, SetOfWhereClauses, FinalWCB, PresentInBlock)
                If FinalWCB IsNot Nothing Then
                    Return FinalWCB
                End If
                PresentInBlock = Nothing
                Throw New ArgumentException("WhereClauseBlock at position " & sPosition & " is missing")
            End Function

            ''' <summary>
            ''' Called once per clause key with the same ByRef variables, it tracks changes between
            ''' AND and OR and returns a group counter. An AND after an OR opens a group, clears
            ''' UsedIncrement and raises CurrentCount. If an OR after an AND has set IncreaseCount,
            ''' that flag is used up instead. Keys without an operator leave the state unchanged.
            ''' Example from count 0: OR, AND, OR, AND at keys 1 to 4 return 0, 1, 1, 1. Omitted
            ''' ByRef arguments start fresh on each call.
            ''' </summary>
            Public Function GroupCheck(ByVal WCItem As DictionaryEntry, Optional ByRef prevOperator As String = "",
                  Optional ByRef CreateGroup As Boolean = False, Optional ByRef CurrentCount As Integer = 0,
                  Optional ByRef UsedIncrement As Boolean = True, Optional ByRef IncreaseCount As Boolean = False) As Integer
                Dim keyPosition As Integer = 1

                Dim GroupPresent As Boolean = False
                Dim sPosition As String = WCItem.Key.ToString
                Dim keyIntPos As Integer = Convert.ToInt32(WCItem.Key)
                If (Operators.Contains(sPosition)) Then
                    If Operators(sPosition).ToString.Trim = "AND" Then
                        If prevOperator = "OR" Then
                            CreateGroup = True
                        End If
                        prevOperator = "AND"
                    ElseIf Operators(sPosition).ToString.Trim = "OR" Then
                        If prevOperator = "AND" Then
                            IncreaseCount = True
                        End If
                        prevOperator = "OR"
                    End If
                End If

                If CreateGroup Then
                    If IncreaseCount = False Then
                        CurrentCount = CurrentCount + 1
                    Else
                        IncreaseCount = False
                    End If
                    UsedIncrement = False
                    CreateGroup = False
                End If
                Return CurrentCount
            End Function

            ''' <summary>
            ''' Builds output pieces into FinalOutPut from a nested list of clause strings. It walks
            ''' each list from its last item to its first and recurses into inner ArrayLists with
            ''' the same output, operand stack and counter. count holds how many strings have been
            ''' handled so far. At an odd count, while OuterOperands is not empty, it closes a
            ''' bracket (")" for VB, ");" otherwise), writes a clause and opens ".iOR(" or ".iAND("
            ''' with the operand taken from the end of OuterOperands.
            ''' </summary>
            Public Function FormulateQueryString(ByVal ClauseList As ArrayList, ByVal OuterOperands As ArrayList, _
                  ByRef FinalOutPut As ArrayList, ByRef count As Integer, Optional ByRef FirstClause As String = "", Optional ByVal CodeLang As String = "") As ArrayList
                Dim MultiDimen As Boolean

                For i = (ClauseList.Count - 1) To 0 Step -1
                    ' Mod 2 converts to True for any odd count; MultiDimen is reset after each
                    ' item.
                    If count Mod 2 Then MultiDimen = True
                    If ClauseList(i).GetType.Name = "String" Then
                        If MultiDimen AndAlso OuterOperands.Count > 0 Then
                            If count > 2 Then

                                If CodeLang = "VB" Then
                                    FinalOutPut.Add(")")
                                Else
                                    FinalOutPut.Add(");")
                                End If
                                ' Once count is above 2, the item that follows in the list is
                                ' written again when it is a string; otherwise the remembered
                                ' FirstClause is written.
                                If ClauseList.Count > (i + 1) Then
                                    If ClauseList(i + 1).GetType.Name = "String" Then
                                        FinalOutPut.Add(ClauseList(i + 1).ToString)
                                    Else
                                        FinalOutPut.Add(FirstClause)
                                    End If
                                Else
                                    FinalOutPut.Add(FirstClause)
                                End If
                                If OuterOperands(OuterOperands.Count - 1).ToString = "OR" Then
                                    FinalOutPut.Add(".iOR(")
                                ElseIf OuterOperands(OuterOperands.Count - 1).ToString = "AND" Then
                                    FinalOutPut.Add(".iAND(")
                                End If
                                OuterOperands.RemoveAt(OuterOperands.Count - 1)
                                FinalOutPut.Add(ClauseList(i).ToString)
                            End If
                            ' Example with VB, count 0, OuterOperands holding OR and the list A,
                            ' B, C: C is written plainly at count 0; B at count 1 gives ")", "B",
                            ' ".iOR(" and uses up OR; A at count 2 is written plainly.
                            If (i <> 0 OrElse ClauseList.Count = 1) AndAlso OuterOperands.Count > 0 Then

                                If CodeLang = "VB" Then
                                    FinalOutPut.Add(")")
                                Else
                                    FinalOutPut.Add(");")
                                End If

                                FinalOutPut.Add(ClauseList(i).ToString)
                                If OuterOperands(OuterOperands.Count - 1).ToString = "OR" Then
                                    FinalOutPut.Add(".iOR(")
                                ElseIf OuterOperands(OuterOperands.Count - 1).ToString = "AND" Then
                                    FinalOutPut.Add(".iAND(")
                                End If
                                OuterOperands.RemoveAt(OuterOperands.Count - 1)
                            End If
                        Else
                            FinalOutPut.Add(ClauseList(i).ToString)
                        End If
                        If i = 0 Then
                            FirstClause = ClauseList(i).ToString
                        End If

                        count += 1
                    Else
                        FormulateQueryString(CType(ClauseList(i), ArrayList), OuterOperands, FinalOutPut, count, FirstClause, CodeLang)
                    End If
                    MultiDimen = False
                Next

            End Function

            ''' <summary>
            ''' Returns the live alias list, so changes made through it change this query's aliases.
            ''' </summary>
            Public Function GetAllTableAliases() As IDictionary
                Return tableAliases
            End Function

            ''' <summary>
            ''' Each new QueryDefinition replaces the shared Instance.
            ''' </summary>
            Public Sub New()
                _instance = Me
            End Sub
        End Class
        ''' <summary>
        ''' A bracketed group of clauses, nested blocks and the operators between them. WhereClauses
        ''' and WhereClauseBlocks hold the two kinds separately, and SetOfWhereClauses holds both in
        ''' one key order; QueryDefinition keeps the three in step as it edits them.
        ''' </summary>
        Public Class WhereClauseBlock
            Public WhereClauses As New SortedList
            Public WhereClauseBlocks As New SortedList
            Public Operators As New SortedList
            Public SetOfWhereClauses As New SortedList
            Private _blockPosition As String

            ''' <summary>
            ''' The given lists are stored as they are, and SetOfWhereClauses is filled from them; a
            ''' key used by both a clause and a block makes SortedList.Add throw.
            ''' </summary>
            Public Sub New(ByVal newWhereClause As SortedList, ByVal newOperators As SortedList, ByVal newWhereClauseBlock As SortedList)

                WhereClauses = newWhereClause
                Operators = newOperators
                WhereClauseBlocks = newWhereClauseBlock

                CreateSortedList()

            End Sub

            ''' <summary>
            ''' The block's key in its parent list, as a string; UpdateSequence and
            ''' SetInnerBlockPosition keep it equal to that key.
            ''' </summary>
            Public Property BlockPosition() As String
                Get
                    Return _blockPosition
                End Get
                Set(ByVal Value As String)
                    _blockPosition = Value
                End Set
            End Property
            Private _startIndex As Integer
            Private _EndIndex As Integer

            ''' <summary>
            ''' Adds to SetOfWhereClauses without clearing it first, so calling this again on a
            ''' filled block throws on the repeated keys.
            ''' </summary>
            Public Sub CreateSortedList()
                Dim WCItem As DictionaryEntry
                Dim WCBItem As DictionaryEntry
                Dim wcDctEmrtr As IDictionaryEnumerator = WhereClauses.GetEnumerator
                While wcDctEmrtr.MoveNext
                    WCItem = CType(wcDctEmrtr.Current, DictionaryEntry)
                    SetOfWhereClauses.Add(WCItem.Key, WCItem.Value)
                End While
                Dim wcbDctEmrtr As IDictionaryEnumerator = WhereClauseBlocks.GetEnumerator
                While wcbDctEmrtr.MoveNext
                    WCBItem = CType(wcbDctEmrtr.Current, DictionaryEntry)
                    SetOfWhereClauses.Add(WCBItem.Key, WCBItem.Value)
                End While
            End Sub
        End Class
        ''' <summary>
        ''' Holds a name and a value exactly as given.
        ''' </summary>
        Public Class NameValuePair
            Public Name As String
            Public Value As String

            Public Sub New(ByVal n As String, ByVal v As String)
                Name = n
                Value = v
            End Sub

        End Class

        ''' <summary>
        ''' Holds two strings as given; nothing here checks or links them.
        ''' </summary>
        Public Class ProducerConsumerPair
            Public Producer As String
            Public Consumer As String

            Public Sub New(ByVal p As String, ByVal c As String)
                Producer = p
                Consumer = c
            End Sub
        End Class

        ''' <summary>
        ''' Wraps one SortedList, created empty along with the object.
        ''' </summary>
        Public Class Querys
            Public query As New SortedList
        End Class

    End Class

End Namespace
