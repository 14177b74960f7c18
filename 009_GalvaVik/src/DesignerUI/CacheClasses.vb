' Keeps two in-memory, string-keyed collections for the designer: one of global WHERE clauses and
' one of audit-trail formulas. Each is held in a Hashtable whose key is built from the item's own
' fields. Both classes work the same way: Add derives the key through the GetHashCode overload and
' replaces any entry already under that key, and the default indexer and Remove take that same key
' string. Values exposes the stored objects for display, and IsUpdated is a flag that callers set,
' which nothing in either class sets or clears.
Namespace DesignerUI
    Friend Class GlobalWhereClauseCache

        ''' <summary>
        ''' Keyed by the string from GetHashCode, so two clauses with equal LHS, Operand and RHS
        ''' share one slot; 100 is only the initial capacity.
        ''' </summary>
        Private Cache As Hashtable = New Hashtable(100)
        Private _isUpdated As Boolean = False

        ''' <summary>
        ''' Dirty flag owned by callers; Add, Remove and Clear leave it untouched.
        ''' </summary>
        Public Property IsUpdated() As Boolean
            Get
                Return _isUpdated
            End Get
            Set(ByVal value As Boolean)
                _isUpdated = value
            End Set
        End Property

        Friend Sub Add(ByVal obj As GalvaVik.Designer.WebConfigDataAccessLayerWhereClauseSection.WhereClause)
            Dim index As String = GetHashCode(obj)
            ' Remove-then-add turns Add into an upsert, since Hashtable.Add throws on a duplicate
            ' key; a clause with the same text replaces the old object.
            If Cache.ContainsKey(index) Then
                Cache.Remove(index)
            End If
            Cache.Add(index, obj)
        End Sub

        Friend Sub Clear()
            Cache.Clear()
        End Sub

        Friend Function Values() As ICollection
            Return Cache.Values
        End Function

        Default Public ReadOnly Property [GetObject](ByVal key As String) As GalvaVik.Designer.WebConfigDataAccessLayerWhereClauseSection.WhereClause
            Get
                ' Hashtable.Item returns Nothing for a missing key, so an unknown key yields
                ' Nothing rather than an exception.
                Return (CType(Cache.Item(key), GalvaVik.Designer.WebConfigDataAccessLayerWhereClauseSection.WhereClause))
            End Get
        End Property

        Friend Sub Remove(ByVal key As String)
            If Cache.ContainsKey(key) Then
                Cache.Remove(key)
            End If
        End Sub

        ''' <summary>
        ''' Builds the cache key from the raw fields: LHS Status, Operand Eq and RHS 'A' give
        ''' "Status Eq 'A'". This overloads rather than overrides Object.GetHashCode, and it returns
        ''' a string.
        ''' </summary>
        Friend Overloads Function GetHashCode(ByVal obj As GalvaVik.Designer.WebConfigDataAccessLayerWhereClauseSection.WhereClause) As String
            Dim returnValue As String
            returnValue = obj.LHS + " " & obj.Operand & " " & obj.RHS
            Return returnValue
        End Function

        Public Overloads Function Equals(ByVal obj1 As GalvaVik.Designer.WebConfigDataAccessLayerWhereClauseSection.WhereClause, ByVal obj2 As GalvaVik.Designer.WebConfigDataAccessLayerWhereClauseSection.WhereClause) As Boolean
            ' Both Nothing gives True, and only obj1 Nothing gives False; if obj2 or any compared
            ' field is Nothing, the member call throws and the Catch turns that into False.
            Try
                If IsNothing(obj1) AndAlso IsNothing(obj2) Then
                    Return True
                End If
                If IsNothing(obj1) Then
                    Return False
                End If
                Dim result As Boolean = obj1.LHS.Equals(obj2.LHS) AndAlso obj1.Operand.Equals(obj2.Operand) AndAlso obj1.RHS.Equals(obj2.RHS)
                Return result
            Catch
                Return False
            End Try
        End Function
    End Class

    Friend Class AuditTrailFormulaCache

        Private Cache As Hashtable = New Hashtable(100)
        Private _isUpdated As Boolean = False

        Public Property IsUpdated() As Boolean
            Get
                Return _isUpdated
            End Get
            Set(ByVal value As Boolean)
                _isUpdated = value
            End Set
        End Property

        Friend Sub Add(ByVal obj As GalvaVik.Designer.WebConfigDataAccessLayerWhereClauseSection.Formula)
            Dim index As String = GetHashCode(obj)
            If Cache.ContainsKey(index) Then
                Cache.Remove(index)
            End If
            Cache.Add(index, obj)
        End Sub

        Friend Sub Clear()
            Cache.Clear()
        End Sub

        Friend Function Values() As ICollection
            Return Cache.Values
        End Function

        Default Public ReadOnly Property [GetObject](ByVal key As String) As GalvaVik.Designer.WebConfigDataAccessLayerWhereClauseSection.Formula
            Get
                Return (CType(Cache.Item(key), GalvaVik.Designer.WebConfigDataAccessLayerWhereClauseSection.Formula))
            End Get
        End Property

        Friend Sub Remove(ByVal key As String)
            If Cache.ContainsKey(key) Then
                Cache.Remove(key)
            End If
        End Sub

        Friend Overloads Function GetHashCode(ByVal obj As GalvaVik.Designer.WebConfigDataAccessLayerWhereClauseSection.Formula) As String
            Dim returnValue As String
            ' Event Insert, ColumnName Modified and Value Now give "Insert Modified = Now", so
            ' formulas differing in any of the three fields are stored separately.
            returnValue = obj.Event & " " & obj.ColumnName & " = " & obj.Value
            Return returnValue
        End Function

        Public Overloads Function Equals(ByVal obj1 As GalvaVik.Designer.WebConfigDataAccessLayerWhereClauseSection.Formula, ByVal obj2 As GalvaVik.Designer.WebConfigDataAccessLayerWhereClauseSection.Formula) As Boolean
            Try
                If IsNothing(obj1) AndAlso IsNothing(obj2) Then
                    Return True
                End If
                If IsNothing(obj1) Then
                    Return False
                End If
                Dim result As Boolean = obj1.Event.Equals(obj2.Event) AndAlso obj1.ColumnName.Equals(obj2.ColumnName) AndAlso obj1.Value.Equals(obj2.Value)
                Return result
            Catch
                Return False
            End Try
        End Function
    End Class
End Namespace
