' TableJoin describes one join between a left and a right column, with optional table aliases, a
' join type and a comparison operator. Equal treats a join and its mirror image as the same join,
' and Compare says whether one join depends on another's table. Sort uses Compare to reorder a
' list so that joins come after the joins that introduce their tables. ProcessCustomQueriesInJoins
' swaps columns of virtual tables for their inner columns and splices in the custom query's own
' joins built by GetJoinsListForCustomQuery. After each splice it re-sorts and restarts its pass,
' then drops joins of a table to itself; GetUniqueName supplies numbered aliases that avoid names
' already in the running table list.
Namespace Data
Public Class TableJoin

    ''' <summary>
    ''' Copied by Clone, but Equal, EqualJoinTables and Compare take their own ignoreCase argument
    ''' and do not read this flag.
    ''' </summary>
    Private _bIsCaseSensitive As Boolean = False

    Public Property bIsCaseSensitive() As Boolean
        Get
            Return _bIsCaseSensitive
        End Get
        Set(ByVal value As Boolean)
            _bIsCaseSensitive = value
        End Set
    End Property

    Private _LeftColumn As BaseColumn
    Public Property LeftColumn() As BaseColumn
        Get
            Return _LeftColumn
        End Get
        Set(ByVal value As BaseColumn)
            _LeftColumn = value
        End Set
    End Property

    ''' <summary>
    ''' Passed to GetJoinsListForCustomQuery as the query whose inner filter supplies the joins of a
    ''' virtual left table.
    ''' </summary>
    Private _LeftTableInstance As BaseTable
    Public Property LeftTableInstance() As BaseTable
        Get
            Return _LeftTableInstance
        End Get
        Set(ByVal value As BaseTable)
            _LeftTableInstance = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing means the left table is used without an alias; Equal matches Nothing only against
    ''' Nothing.
    ''' </summary>
    Private _LeftAlias As IdentifierAliasInfo

    Public Property LeftAlias() As IdentifierAliasInfo
        Get
            Return _LeftAlias
        End Get
        Set(ByVal value As IdentifierAliasInfo)
            _LeftAlias = value
        End Set
    End Property

    Private _RightAlias As IdentifierAliasInfo
    Public Property RightAlias() As IdentifierAliasInfo
        Get
            Return _RightAlias
        End Get
        Set(ByVal value As IdentifierAliasInfo)
            _RightAlias = value
        End Set
    End Property

    Private _RightColumn As BaseColumn
    Public Property RightColumn() As BaseColumn
        Get
            Return _RightColumn
        End Get
        Set(ByVal value As BaseColumn)
            _RightColumn = value
        End Set
    End Property

    Private _RightTableInstance As BaseTable
    ''' <summary>
    ''' Passed to GetJoinsListForCustomQuery when the virtual right table is in the last join of the
    ''' list.
    ''' </summary>
    Public Property RightTableInstance() As BaseTable
        Get
            Return _RightTableInstance
        End Get
        Set(ByVal value As BaseTable)
            _RightTableInstance = value
        End Set
    End Property

    Private _JoinType As BaseFilter.JoinType
    Public Property JoinType() As BaseFilter.JoinType
        Get
            Return _JoinType
        End Get
        Set(ByVal value As BaseFilter.JoinType)
            _JoinType = value
        End Set
    End Property

    Private _JoinOperation As BaseFilter.ComparisonOperator
    Public Property JoinOperation() As BaseFilter.ComparisonOperator
        Get
            Return _JoinOperation
        End Get
        Set(ByVal value As BaseFilter.ComparisonOperator)
            _JoinOperation = value
        End Set
    End Property

    ''' <summary>
    ''' Both joins must have LeftColumn and RightColumn set, because their TableDefinition is read
    ''' without null checks; the first test matches side to side, the second matches this join
    ''' against the mirror of j.
    ''' </summary>
    Public Function Equal(ByVal j As TableJoin, Optional ByVal ignoreCase As Boolean = True) As Boolean
        If JoinType = j.JoinType AndAlso _
           String.Compare(LeftColumn.TableDefinition.TableCodeName, j.LeftColumn.TableDefinition.TableCodeName, ignoreCase) = 0 AndAlso _
           String.Compare(LeftColumn.CodeName, j.LeftColumn.CodeName, ignoreCase) = 0 AndAlso _
           String.Compare(RightColumn.TableDefinition.TableCodeName, j.RightColumn.TableDefinition.TableCodeName, ignoreCase) = 0 AndAlso _
           String.Compare(RightColumn.CodeName, j.RightColumn.CodeName, ignoreCase) = 0 AndAlso _
           JoinOperation = j.JoinOperation AndAlso _
           ((LeftAlias Is Nothing AndAlso j.LeftAlias Is Nothing) OrElse (Not LeftAlias Is Nothing AndAlso Not j.LeftAlias Is Nothing AndAlso LeftAlias.Equals(j.LeftAlias))) AndAlso _
           ((RightAlias Is Nothing AndAlso j.RightAlias Is Nothing) OrElse (Not _RightAlias Is Nothing AndAlso Not j.RightAlias Is Nothing AndAlso RightAlias.Equals(j.RightAlias))) Then
            Return True
        End If

        ' Mirrored match: A.x = B.y equals B.y = A.x when the join type and operator are the same
        ' and each alias matches the alias on the opposite side of j.
        If JoinType = j.JoinType AndAlso _
         String.Compare(LeftColumn.TableDefinition.TableCodeName, j.RightColumn.TableDefinition.TableCodeName, ignoreCase) = 0 AndAlso _
         String.Compare(LeftColumn.CodeName, j.RightColumn.CodeName, ignoreCase) = 0 AndAlso _
         String.Compare(RightColumn.TableDefinition.TableCodeName, j.LeftColumn.TableDefinition.TableCodeName, ignoreCase) = 0 AndAlso _
         String.Compare(RightColumn.CodeName, j.LeftColumn.CodeName, ignoreCase) = 0 AndAlso _
         JoinOperation = j.JoinOperation AndAlso _
         ((LeftAlias Is Nothing AndAlso j.RightAlias Is Nothing) OrElse (Not LeftAlias Is Nothing AndAlso Not j.RightAlias Is Nothing AndAlso LeftAlias.Equals(j.RightAlias))) AndAlso _
         ((RightAlias Is Nothing AndAlso j.LeftAlias Is Nothing) OrElse (Not RightAlias Is Nothing AndAlso Not j.LeftAlias Is Nothing AndAlso RightAlias.Equals(j.LeftAlias))) Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Shallow copy: the new join refers to the same column, alias and table objects as this one,
    ''' so changing a column through either join shows in both.
    ''' </summary>
    Public Function Clone() As TableJoin
        Dim join As New TableJoin
        join.bIsCaseSensitive = bIsCaseSensitive
        join.JoinOperation = JoinOperation
        join.JoinType = JoinType
        join.LeftAlias = LeftAlias
        join.LeftColumn = LeftColumn
        join.RightAlias = RightAlias
        join.RightColumn = RightColumn
        join.LeftTableInstance = LeftTableInstance
        join.RightTableInstance = RightTableInstance
        Return join
    End Function

    ''' <summary>
    ''' Compares only the right tables. They match when the code names match and either neither side
    ''' has a usable alias (Nothing or an empty CurrentTableAlias) or both aliases have the same
    ''' CurrentTableAlias.
    ''' </summary>
    Public Function EqualJoinTables(ByVal j As TableJoin, Optional ByVal ignoreCase As Boolean = True) As Boolean
        If String.Compare(RightColumn.TableDefinition.TableCodeName, j.RightColumn.TableDefinition.TableCodeName, ignoreCase) = 0 AndAlso _
           ((RightAlias Is Nothing OrElse String.IsNullOrEmpty(RightAlias.CurrentTableAlias)) AndAlso (j.RightAlias Is Nothing OrElse String.IsNullOrEmpty(j.RightAlias.CurrentTableAlias)) _
            OrElse (Not RightAlias Is Nothing AndAlso Not j.RightAlias Is Nothing AndAlso String.Compare(RightAlias.CurrentTableAlias, j.RightAlias.CurrentTableAlias, ignoreCase) = 0)) Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Returns 0 for equal joins, 1 when this join's left table (with its alias) is j's right
    ''' table, so this join must follow j, and -1 when this join's right table is j's left table.
    ''' Example: this = B.id = C.bid and j = A.id = B.aid gives 1, because B is on the left here and
    ''' on the right in j.
    ''' </summary>
    Public Function Compare(ByVal j As TableJoin, Optional ByVal ignoreCase As Boolean = True) As Integer
        ' Stays 0 when neither table link holds, so unrelated joins compare as 0.
        Dim compResult As Integer = 0

        If Equal(j, ignoreCase) Then
            Return 0
        End If

        If String.Compare(LeftColumn.TableDefinition.TableCodeName, j.RightColumn.TableDefinition.TableCodeName, ignoreCase) = 0 AndAlso _
           ((LeftAlias Is Nothing OrElse String.IsNullOrEmpty(LeftAlias.CurrentTableAlias)) AndAlso (j.RightAlias Is Nothing OrElse String.IsNullOrEmpty(j.RightAlias.CurrentTableAlias)) _
            OrElse (Not LeftAlias Is Nothing AndAlso Not j.RightAlias Is Nothing AndAlso String.Compare(LeftAlias.CurrentTableAlias, j.RightAlias.CurrentTableAlias, ignoreCase) = 0)) Then
            Return 1
        End If

        If String.Compare(RightColumn.TableDefinition.TableCodeName, j.LeftColumn.TableDefinition.TableCodeName, ignoreCase) = 0 AndAlso _
           ((RightAlias Is Nothing OrElse String.IsNullOrEmpty(RightAlias.CurrentTableAlias)) AndAlso (j.LeftAlias Is Nothing OrElse String.IsNullOrEmpty(j.LeftAlias.CurrentTableAlias)) _
           OrElse (Not RightAlias Is Nothing AndAlso Not j.LeftAlias Is Nothing AndAlso String.Compare(RightAlias.CurrentTableAlias, j.LeftAlias.CurrentTableAlias, ignoreCase) = 0)) Then
            Return -1
        End If

        Return compResult
    End Function

    ''' <summary>
    ''' Not a general comparison sort. For each position i it looks for a later join that item i
    ''' must follow. When it finds one, it moves item i just after it, shifts the items in between
    ''' one place left, and re-examines position i. It advances only after a scan that makes no
    ''' move.
    ''' </summary>
    Public Shared Sub Sort(ByRef jList As List(Of TableJoin))
        If jList Is Nothing OrElse jList.Count = 0 Then
            Return
        End If
        Dim i As Integer = 0
        While (i < (jList.Count - 1))
            Dim sorted As Boolean = False
            For j As Integer = i + 1 To jList.Count - 1
                ' The second test stops a move when the two joins each claim to follow the other.
                ' Example: [B=C, A=B] at i=0, j=1 gives 1 and -1, so B=C moves to index 1, giving
                ' [A=B, B=C]. The next check gives -1, so i advances and the loop ends.
                If jList(i).Compare(jList(j)) > 0 AndAlso jList(j).Compare(jList(i)) <= 0 Then
                    ' The moved entry is a clone, so a reference held elsewhere to the original
                    ' join no longer points into the list.
                    Dim temp As TableJoin = jList(i).Clone
                    For k As Integer = i To j - 1
                        jList(k) = jList(k + 1)
                    Next
                    jList(j) = temp
                    sorted = True
                    Exit For
                End If
            Next
            If Not sorted Then
                i += 1
            End If
        End While
    End Sub

    ''' <summary>
    ''' Called when instantiating a Custom Query as a Join or only when fetching the data
    ''' </summary>
    Public Shared Sub ProcessCustomQueriesInJoins(ByRef jList As List(Of TableJoin), Optional ByVal fromDataSource As Boolean = True)
        ' Changes the joins inside the list in place and may insert or remove entries.
        If jList Is Nothing OrElse jList.Count = 0 Then
            Return
        End If

        ' Indices of joins from a table to itself, found during the last full pass.
        Dim duplicateJoins As New List(Of Integer)
        Dim jTables As List(Of String)

        Dim bContinue As Boolean = False
        ' Each pass starts over with a fresh table list. A pass that inserts a custom query's
        ' joins sorts the list and exits early with bContinue False, so the loop ends only after a
        ' pass runs to the end without inserting anything.
        While Not bContinue
            bContinue = True
            duplicateJoins.Clear()
            ' Names of tables already joined. Every alias made below is appended, so later
            ' GetUniqueName calls do not reuse it.
            jTables = DataSource.GetAllJoinedTables(jList, False, fromDataSource)
            For i As Integer = 0 To jList.Count - 1
                ' A virtual left column is replaced by a clone of its inner column that keeps the
                ' outer CodeName. Outside the data source path it also takes the virtual table's
                ' from-clause alias.
                If jList(i).LeftColumn.TableDefinition.TableType = TableDefinition.TableTypes.Virtual Then
                    Dim leftTableName As String = jList(i).LeftColumn.CodeName
                    Dim leftTableAlias As String = jList(i).LeftColumn.TableDefinition.VirtualFromClauseTableAlias
                    jList(i).LeftColumn = CType(jList(i).LeftColumn.InnerColumn.Clone(), BaseColumn)
                    jList(i).LeftColumn.CodeName = leftTableName
                    If Not fromDataSource Then
                        jList(i).LeftAlias = New IdentifierAliasInfo(leftTableAlias, "")
                        jTables.Add(leftTableAlias)
                    End If
                End If
                ' Same replacement for the right side. This is also the point where the custom
                ' query's own joins get spliced in.
                If jList(i).RightColumn.TableDefinition.TableType = TableDefinition.TableTypes.Virtual Then
                    Dim rightTableName As String = jList(i).RightColumn.CodeName
                    Dim rightTableAlias As String = jList(i).RightColumn.TableDefinition.VirtualFromClauseTableAlias
                    jList(i).RightColumn = CType(jList(i).RightColumn.InnerColumn.Clone(), BaseColumn)
                    ' On the data source path the alias is a fresh name built from the inner
                    ' table's code name. Example: inner table Orders with Orders already in
                    ' jTables gives Orders1.
                    If fromDataSource Then
                        rightTableAlias = GetUniqueName(jList(i).RightColumn.TableDefinition.TableCodeName, jTables)
                    End If
                    ' On the data source path an alias is set only when the unique name differs
                    ' from the table code name. Otherwise the virtual table's from-clause alias is
                    ' always set.
                    If Not String.Equals(rightTableAlias, jList(i).RightColumn.TableDefinition.TableCodeName, StringComparison.InvariantCultureIgnoreCase) OrElse Not fromDataSource Then
                        jList(i).RightAlias = New IdentifierAliasInfo(rightTableAlias, "")
                    End If
                    ' Added even when no alias was set, so later unique names skip it.
                    jTables.Add(rightTableAlias)
                    jList(i).RightColumn.CodeName = rightTableName
                    ' When the next join also starts from a virtual table over a different inner
                    ' table, the custom query must link this join's right table to that inner
                    ' table. A non-empty rightTable makes GetJoinsListForCustomQuery return
                    ' Nothing if the link is not reached.
                    If i < jList.Count - 1 Then
                        If jList(i + 1).LeftColumn.TableDefinition.TableType = TableDefinition.TableTypes.Virtual AndAlso _
                           jList(i + 1).LeftColumn.InnerColumn.TableDefinition.TableCodeName <> jList(i).RightColumn.TableDefinition.TableCodeName Then
                            Dim jListCustom As List(Of TableJoin) = GetJoinsListForCustomQuery(jList(i).RightColumn.TableDefinition.TableCodeName, _
                                                              jList(i + 1).LeftColumn.InnerColumn.TableDefinition.TableCodeName, jList(i + 1).LeftTableInstance, jTables)
                            If Not jListCustom Is Nothing AndAlso jListCustom.Count > 0 Then
                                ' Keeps the column's visible name while swapping in the inner
                                ' column.
                                Dim leftColumnName As String = jList(i + 1).LeftColumn.CodeName
                                ' The next join now points at a copy of the underlying column.
                                jList(i + 1).LeftColumn = CType(jList(i + 1).LeftColumn.InnerColumn.Clone(), BaseColumn)
                                jList(i + 1).LeftColumn.CodeName = leftColumnName
                                ' Looks for the custom join that reaches the next join's left
                                ' table. If that join reaches it on its right side with a
                                ' non-empty alias, the next join adopts the alias, so both joins
                                ' refer to the same table instance.
                                For Each jC As TableJoin In jListCustom
                                    If String.Equals(jC.LeftColumn.TableDefinition.TableCodeName, jList(i + 1).LeftColumn.TableDefinition.TableCodeName, StringComparison.InvariantCultureIgnoreCase) Then
                                        Exit For
                                    ElseIf String.Equals(jC.RightColumn.TableDefinition.TableCodeName, jList(i + 1).LeftColumn.TableDefinition.TableCodeName, StringComparison.InvariantCultureIgnoreCase) Then
                                        If jC.RightAlias Is Nothing OrElse String.IsNullOrEmpty(jC.RightAlias.CurrentTableAlias) Then
                                            Exit For
                                        Else
                                            jList(i + 1).LeftAlias = jC.RightAlias
                                            Exit For
                                        End If
                                    End If
                                Next
                                ' The custom joins go straight after the current join, and the
                                ' list is then re-sorted. The For loop's indices no longer hold
                                ' after this, so the pass restarts.
                                jList.InsertRange(i + 1, jListCustom)
                                Sort(jList)
                                bContinue = False
                                Exit For
                            End If
                        End If
                    Else
                        ' Last join in the list: rightTable is empty, so the custom joins are not
                        ' checked for reaching a particular table.
                        Dim jListCustom As List(Of TableJoin) = GetJoinsListForCustomQuery(jList(i).RightColumn.TableDefinition.TableCodeName, _
                                                                  String.Empty, jList(i).RightTableInstance, jTables)
                        If Not jListCustom Is Nothing AndAlso jListCustom.Count > 0 Then
                            For Each jC As TableJoin In jListCustom
                                ' The custom join that starts from this right table inherits its
                                ' alias, so it joins onto the same instance.
                                If String.Equals(jC.LeftColumn.TableDefinition.TableCodeName, jList(i).RightColumn.TableDefinition.TableCodeName, StringComparison.InvariantCultureIgnoreCase) Then
                                    If jList(i).RightAlias Is Nothing OrElse String.IsNullOrEmpty(jList(i).RightAlias.CurrentTableAlias) Then
                                        Exit For
                                    Else
                                        jC.LeftAlias = jList(i).RightAlias
                                        Exit For
                                    End If
                                End If
                            Next
                            jList.InsertRange(i + 1, jListCustom)
                            Sort(jList)
                            bContinue = False
                            Exit For
                        End If
                    End If
                End If
                ' Removed only when both aliases are Nothing or both have the same
                ' CurrentTableAlias ignoring case; a join with one alias and not the other is
                ' kept.
                If jList(i).LeftColumn.TableDefinition.TableCodeName = jList(i).RightColumn.TableDefinition.TableCodeName Then
                    ' Self Join - mark it for removal
                    If (jList(i).LeftAlias Is Nothing AndAlso jList(i).RightAlias Is Nothing) OrElse _
                            (Not jList(i).LeftAlias Is Nothing AndAlso Not jList(i).RightAlias Is Nothing AndAlso String.Equals(jList(i).LeftAlias.CurrentTableAlias, jList(i).RightAlias.CurrentTableAlias, StringComparison.InvariantCultureIgnoreCase)) Then
                        duplicateJoins.Add(i)
                    End If
                End If
            Next
        End While

        If duplicateJoins.Count > 0 Then
            ' Removes from the highest index down so the indices still waiting to be removed keep
            ' pointing at the right entries.
            For ii As Integer = duplicateJoins.Count - 1 To 0 Step -1
                jList.RemoveAt(duplicateJoins(ii))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Removes every join whose right table code name matches tableName ignoring case. Matches are
    ''' collected first because removing items while a For Each runs over the same list throws.
    ''' </summary>
    Public Shared Sub RemoveJoinsToTable(ByRef jList As List(Of TableJoin), ByVal tableName As String)
        If jList Is Nothing OrElse jList.Count = 0 Then
            Return
        End If

        Dim jListRemove As New List(Of TableJoin)
        For Each j As TableJoin In jList
            If String.Equals(j.RightColumn.TableDefinition.TableCodeName, tableName, StringComparison.InvariantCultureIgnoreCase) Then
                jListRemove.Add(j)
            End If
        Next
        If jListRemove.Count > 0 Then
            For Each j As TableJoin In jListRemove
                jList.Remove(j)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns name when no entry in jTables matches it ignoring case. Otherwise it appends 1, 2
    ''' and so on. Example: with Orders and Orders1 taken, it tries Orders1 and then Orders2 and
    ''' returns Orders2. It does not add the result to jTables; callers do.
    ''' </summary>
    Private Shared Function GetUniqueName(ByVal name As String, ByVal jTables As List(Of String)) As String
        If jTables Is Nothing OrElse jTables.Count = 0 Then
            Return name
        End If
        Dim ii As Integer = 0
        Dim bFound As Boolean = True
        Dim newName As String = name
        ' The count bound stops the loop after at most jTables.Count + 1 tries.
        While ii <= jTables.Count AndAlso bFound <> False
            bFound = False
            ii += 1
            For Each temp As String In jTables
                If String.Equals(temp, newName, StringComparison.InvariantCultureIgnoreCase) Then
                    newName = name & ii
                    bFound = True
                    Exit For
                End If
            Next
        End While
        Return newName
    End Function

    ''' <summary>
    ''' Builds inner equality joins from the ColumnJoinFilter entries of the query's inner filter,
    ''' which is cast directly to CompoundFilter. It then orders them into a chain starting at
    ''' leftTable. Returns Nothing when there is no query or inner filter, or when rightTable is
    ''' given but not reached, and an empty list when no joins can be built.
    ''' </summary>
    Private Shared Function GetJoinsListForCustomQuery(ByVal leftTable As String, ByVal rightTable As String, ByVal query As BaseTable, ByVal jTables As List(Of String)) As List(Of TableJoin)
        Dim jListCustom As New List(Of TableJoin)

        If query Is Nothing OrElse query.InnerFilter Is Nothing Then
            Return Nothing
        End If

        Dim filters As BaseFilter() = DirectCast(query.InnerFilter, CompoundFilter).GetFilters()

        If Not filters Is Nothing AndAlso filters.Length > 0 Then
            Dim joinList As New List(Of TableJoin)
            ' Build the join list
            For Each filter As BaseFilter In filters
                If TypeOf filter Is ColumnJoinFilter Then
                    Dim c1 As BaseColumn = DirectCast(filter, ColumnJoinFilter).Column.InnerColumn
                    Dim c2 As BaseColumn = DirectCast(filter, ColumnJoinFilter).Column2.InnerColumn
                    Dim j As New TableJoin()
                    j.JoinType = BaseFilter.JoinType.Inner
                    j.JoinOperation = BaseFilter.ComparisonOperator.EqualsTo
                    j.LeftColumn = c1
                    j.RightColumn = c2
                    ' Arrange unique names for tables
                    Dim rightTableName As String = GetUniqueName(c2.TableDefinition.TableCodeName, jTables)
                    If String.Equals(rightTableName, c2.TableDefinition.TableCodeName, StringComparison.InvariantCultureIgnoreCase) Then
                    Else
                        j.RightAlias = New IdentifierAliasInfo(rightTableName, "")
                        jTables.Add(rightTableName)
                    End If
                    joinList.Add(j)
                End If
            Next
            ' Sort the query to a list that can be added in From Clause
            If joinList.Count > 0 Then
                Dim orderedDataTables As New List(Of String)
                Dim counter As Integer = 0
                Dim lastCounter As Integer = -1

                orderedDataTables.Add(leftTable)

                ' Each pass places one join that touches a table already placed. Joins that do
                ' not connect to leftTable through the others are left out. Table names are matched
                ' case-sensitively here.
                While joinList.Count > 0 AndAlso counter <> lastCounter
                    ' counter is the number of joins placed so far; a pass that places none ends
                    ' the loop, leaving any unconnected joins out.
                    lastCounter = counter
                    For i As Integer = 0 To joinList.Count - 1
                        If orderedDataTables.Contains(joinList(i).LeftColumn.TableDefinition.TableCodeName) Then
                            jListCustom.Insert(counter, joinList(i))
                            orderedDataTables.Add(joinList(i).RightColumn.TableDefinition.TableCodeName)
                            counter += 1
                            joinList.RemoveAt(i)
                            Exit For
                        ElseIf orderedDataTables.Contains(joinList(i).RightColumn.TableDefinition.TableCodeName) Then
                            ' The join's sides are swapped so that its left table is one already
                            ' placed. Only the columns, join type and operator are set on this
                            ' reversed join.
                            Dim tempjoin As New TableJoin
                            tempjoin.RightColumn = joinList(i).LeftColumn
                            tempjoin.LeftColumn = joinList(i).RightColumn
                            tempjoin.JoinType = BaseFilter.JoinType.Inner
                            tempjoin.JoinOperation = BaseFilter.ComparisonOperator.EqualsTo
                            jListCustom.Insert(counter, tempjoin)
                            orderedDataTables.Add(tempjoin.RightColumn.TableDefinition.TableCodeName)
                            counter += 1
                            joinList.RemoveAt(i)
                            Exit For
                        End If
                    Next
                End While

                ' When a target table was asked for, the chain is useless unless it reached that
                ' table.
                If Not String.IsNullOrEmpty(rightTable) AndAlso Not orderedDataTables.Contains(rightTable) Then
                    Return Nothing
                End If
            End If
        End If
        Return jListCustom
    End Function
End Class
End Namespace
