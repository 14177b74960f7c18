' Combines any number of child filters under one AND or OR operator and turns them into a single
' SQL condition. Children are kept by string id in a hashtable, and a parallel list fixes their
' order. Adding or removing a child hooks or unhooks its FilterChanged event, so any change
' bubbles up through RaiseFilterChanged. AddJoin records table joins and, each time it accepts
' one, regenerates one ColumnJoinFilter child per stored join. ToSql asks every child for its
' expression, then CreateCompoundFilterExpression flattens, deduplicates, sorts and joins them;
' the same child list drives XML serialization, resolving, table checks and equality.
Imports BaseClasses.Data.SqlProvider
Imports System.Xml
Imports System.Text


Namespace Data

  ''' <summary>
  ''' A CompoundFilter class 
  ''' </summary>
  <Serializable()> Public Class CompoundFilter
    Inherits BaseFilter

    '_______________________________ constants for XML serialization
    Public Const IML_TAG_COMPOUNDING_OPERATOR As String = "CompOp"
    Public Const IML_TAG_FILTERS As String = "Fils"
    Public Const IML_TAG_FILTER As String = "Fil"
    Public Const IML_ATTRIBUTE_FILTER_ID As String = "FilId"
'________________________________________________________________


    <Serializable()> _
     Public enum CompoundingOperators
      And_Operator
      Or_Operator
    End Enum

    ''' <summary>
    ''' Starts as AND, and the parameterless constructor keeps it that way.
    ''' </summary>
    Private _CompoundingOperator As CompoundingOperators = CompoundingOperators.And_Operator

    Public Property CompoundingOperator() As CompoundingOperators
      Get
        Return _CompoundingOperator
      End Get
      Set(ByVal value As CompoundingOperators)
        ' FilterChanged fires only on an actual change, so assigning the current operator again is
        ' silent.
        If _CompoundingOperator <> value Then

          _CompoundingOperator = value

          RaiseFilterChanged()
        End If
      End Set
    End Property


''' <summary>
''' Compares co with the lowercased constants below, "and_operator" and "or_operator". Any other
''' text, including Nothing, falls back to And_Operator rather than failing.
''' </summary>
Public Shared Function ToCompoundingOperator(co As String) As CompoundFilter.CompoundingOperators
Select Case co
    Case AND_OPERATOR.ToLower()
        Return CompoundingOperators.And_Operator
    Case OR_OPERATOR.ToLower()
        Return CompoundingOperators.Or_Operator
    Case else
        Return CompoundingOperators.And_Operator
End Select
End Function


    Public Const AND_OPERATOR As String = "AND_OPERATOR"
    Public Const OR_OPERATOR As String = "OR_OPERATOR"

    ''' <summary>
    ''' Every join accepted by AddJoin, kept sorted and free of duplicates; the join filters are
    ''' rebuilt from this list.
    ''' </summary>
    Private _Joins As List(Of TableJoin)
    ''' <summary>
    ''' Ids of the ColumnJoinFilter children that AddJoin generated, so the next AddJoin can remove
    ''' exactly those before regenerating them while other children stay untouched.
    ''' </summary>
    Private _ColumnJoinFiltersNames As List(Of String)

    ''' <summary>
    ''' Sets the operator through the property, so passing Or_Operator raises FilterChanged once,
    ''' while And_Operator, already the default, does not.
    ''' </summary>
    Public Sub New(ByVal op As CompoundingOperators)
      MyBase.New()
      _Joins = New List(Of TableJoin)
      _ColumnJoinFiltersNames = New List(Of String)
      Me.CompoundingOperator = op
    End Sub

    Public Sub New()
      Me.New(CompoundingOperators.And_Operator)
    End Sub

    ''' <summary>
    ''' Either subfilter may be Nothing and is then skipped; the ones given receive the generated
    ''' ids Filter0 and Filter1 in that order.
    ''' </summary>
    Public Sub New(ByVal op As CompoundingOperators _
        , ByVal subfilter1 As BaseFilter _
        , ByVal subfilter2 As BaseFilter)

      Me.New(op)

      If Not IsNothing(subfilter1) Then
        AddFilter(subfilter1)
      End If

      If Not IsNothing(subfilter2) Then
        AddFilter(subfilter2)
      End If
    End Sub

    Public Sub new (ByVal op As CompoundingOperators, ByVal subfilters() As BaseFilter)

      Me.New(op)

      If Not IsNothing(subfilters) Then
        Dim i As BaseFilter
        For Each i In subfilters
          AddFilter(i)
        Next
      End If
    End Sub

    ''' <summary>
    ''' Lookup from id to child filter; _FilterOrder holds the same ids in insertion order, which is
    ''' the order children are visited for SQL, XML and equality. AddFilter and RemoveFilter keep
    ''' both in step.
    ''' </summary>
    Private _Filters As New Hashtable()
    Private _FilterOrder As New ArrayList()

    ''' <summary>
    ''' Picks the lowest free id of the form FilterN by probing N = 0, 1, 2 and so on; with Filter0
    ''' and Filter2 present it returns Filter1. Explicitly named ids are checked too, so a generated
    ''' id never collides with them.
    ''' </summary>
    Public Function AddFilter(ByVal filter As BaseFilter) As String

      Dim key As String = Nothing

      Dim i As Long = 0
      While IsNothing(key)

        Dim ikey As String = "Filter" & i
        If Not _FilterOrder.Contains(ikey) Then
          key = ikey
        End If
        i += 1
      End While

      AddFilter(key, filter)
      Return key

    End Function

    ''' <summary>
    ''' A duplicate id is rejected before either collection is touched, so a failed add leaves the
    ''' filter unchanged. The child's FilterChanged is wired to OnInnerFilterChanged, and this
    ''' filter then raises its own FilterChanged.
    ''' </summary>
    Public Sub AddFilter(ByVal filterId As String, ByVal filter As BaseFilter)
      Dim existingIndex As Integer = _FilterOrder.IndexOf(filterId)

      If existingIndex >= 0 Then
        Throw New InvalidOperationException("This compound filter already contains a filter with" & " the id '" & filterId & "'.")
      End If

      _FilterOrder.Add(filterId)
      _Filters.Add(filterId, filter)
      AddHandler filter.FilterChanged, AddressOf OnInnerFilterChanged
      RaiseFilterChanged()
    End Sub

    ''' <summary>
    ''' Shorthand for an inner equality join with bIsCaseSensitive False.
    ''' </summary>
    Public Sub AddJoin(ByVal column1 As BaseColumn, aliasInfo1 As IdentifierAliasInfo, ByVal column2 As BaseColumn, aliasInfo2 As IdentifierAliasInfo)
      AddJoin(column1, aliasInfo1, column2, aliasInfo2, False, BaseFilter.ComparisonOperator.EqualsTo, BaseFilter.JoinType.Inner)
    End Sub
    ''' <summary>
    ''' Builds a TableJoin and ignores it if an equal one is already stored; otherwise it rebuilds
    ''' every generated join filter from the whole join list. Each removal and addition raises
    ''' FilterChanged, so one call can fire many events.
    ''' </summary>
    Public Sub AddJoin(ByVal column1 As BaseColumn, aliasInfo1 As IdentifierAliasInfo, ByVal column2 As BaseColumn, aliasInfo2 As IdentifierAliasInfo, ByVal bIsCaseSensitive As Boolean, ByVal op As BaseFilter.ComparisonOperator, ByVal joinType As BaseFilter.JoinType)

      Dim ajoin As New TableJoin()
      ajoin.JoinType = joinType

      ajoin.LeftColumn = column1
      If aliasInfo1 IsNot nothing then
          ajoin.LeftAlias = aliasInfo1
      End If
      ajoin.RightColumn = column2
      If aliasInfo2 IsNot nothing then
          ajoin.RightAlias = aliasInfo2
      End If
      ajoin.JoinOperation = op
      ajoin.bIsCaseSensitive = bIsCaseSensitive

      If _Joins.Count > 0 Then
        Dim t As TableJoin
        For Each t In _Joins
          ' The new join's case flag is negated and passed to Equal; a match ends the call with
          ' nothing changed.
          If t.Equal(ajoin, (Not bIsCaseSensitive)) Then
            Return
          End If
        Next
      End If

      _Joins.Add(ajoin)

      ' All previously generated join filters are dropped, because the sorting and pruning below
      ' can change which joins survive and in what order.
      Dim oldName As String
      For Each oldName In _ColumnJoinFiltersNames
        Me.RemoveFilter(oldName)
      Next

      _ColumnJoinFiltersNames.Clear()

      Dim finalList As New List(Of TableJoin)

      If _Joins.Count > 1 Then

        TableJoin.Sort(_Joins)

        ' After sorting, any join that EqualJoinTables reports as matching its right neighbour is
        ' marked, so the earlier join of each such pair is removed.
        Dim toRemove As List(Of Integer) = New List(Of Integer)()
        Dim i As Integer
        For i = 0 To _Joins.Count - 2
          If _Joins(i).EqualJoinTables(_Joins(i + 1), True) Then
            toRemove.Add(i)
          End If
        Next

        If toRemove.Count > 0 Then
          ' Indices are collected in ascending order and removed from the highest down, so earlier
          ' indices stay valid; with toRemove = {1, 3}, index 3 goes first, then 1.
          Dim total As Integer = toRemove.Count - 1
          For j = 0 To toRemove.Count - 1
            _Joins.RemoveAt(toRemove(total - j))
          Next
        End If

      End If

      If _Joins.Count > 0 Then

        If (_Joins.Count > 1) Then
          TableJoin.Sort(_Joins)
        End If

        ' The list is sorted both before and after ProcessCustomQueriesInJoins, so the generated
        ' filters follow the final sorted order.
        TableJoin.ProcessCustomQueriesInJoins(_Joins, False)

        If (_Joins.Count > 1) Then
          TableJoin.Sort(_Joins)
        End If

      End If

      Dim tJoin As TableJoin
      For Each tJoin In _Joins

        ' Each side uses the current table alias when one is set, else the table code name, so the
        ' same column pair under different aliases yields a different id.
        Dim lid As String = tJoin.LeftColumn.TableDefinition.TableCodeName
        If tJoin.LeftAlias IsNot nothing AndAlso Not String.IsNullOrEmpty(tJoin.LeftAlias.CurrentTableAlias)
            lid = tJoin.LeftAlias.CurrentTableAlias
        End If
        Dim rid As String = tJoin.RightColumn.TableDefinition.TableCodeName
        If tJoin.RightAlias IsNot nothing AndAlso Not String.IsNullOrEmpty(tJoin.RightAlias.CurrentTableAlias)
            rid = tJoin.RightAlias.CurrentTableAlias
        End If
        ' The id joins each side's table code name, chosen identifier and column name, then
        ' appends "_Join_"; with no aliases, each side's code name appears twice.
        Dim cjname As String =  tJoin.LeftColumn.TableDefinition.TableCodeName + lid + tJoin.LeftColumn.Name + tJoin.RightColumn.TableDefinition.TableCodeName + rid + tJoin.RightColumn.Name + "_Join_"

        ' If the id is taken, a counter is appended, giving name, name1, name2 and so on until a
        ' free one is found.
        Dim uniqueName As String = cjname
        Dim i As Integer = 1
        While GetFilter(uniqueName) IsNot Nothing AndAlso i < Int32.MaxValue
        uniqueName = cjname + i.ToString()
        i+=1
        End While

        If i = Int32.MaxValue - 1 then
            Throw New InvalidOperationException("This compound filter already contains a filter with" & " the id '" & uniqueName & "'.")
        End If

        ' Aliases are copied to the join filter only when they carry a non-empty table alias.
        Dim cjf As New ColumnJoinFilter(tJoin.LeftColumn, tJoin.RightColumn, tJoin.JoinOperation, tJoin.bIsCaseSensitive, tJoin.JoinType)
        if tJoin.LeftAlias IsNot nothing AndAlso not string.IsNullOrEmpty(tJoin.LeftAlias.CurrentTableAlias)
            cjf.AliasInfo = tJoin.LeftAlias
        End If
        if tJoin.RightAlias IsNot nothing AndAlso not string.IsNullOrEmpty(tJoin.RightAlias.CurrentTableAlias)
            cjf.AliasInfo2 = tJoin.RightAlias
        End If

        AddFilter(uniqueName, cjf)
        _ColumnJoinFiltersNames.Add(uniqueName)
      Next

    End Sub

    ''' <summary>
    ''' Unknown ids are ignored and raise no event. The handler is detached, so a removed child's
    ''' later changes no longer reach this filter.
    ''' </summary>
    Public Sub RemoveFilter(ByVal filterId As String)
      Dim filter As BaseFilter = GetFilter(filterId)
      If Not IsNothing(filter) Then
        RemoveHandler filter.FilterChanged, AddressOf OnInnerFilterChanged
        _FilterOrder.Remove(filterId)
        _Filters.Remove(filterId)
        RaiseFilterChanged()
      End If
    End Sub

    ''' <summary>
    ''' A Hashtable lookup returns Nothing for an absent id, so this returns Nothing rather than
    ''' throwing.
    ''' </summary>
    Public Function GetFilter(ByVal filterId As String) As BaseFilter
      Return CType(_Filters(filterId), BaseFilter)
    End Function

    Public Function GetFilterIDs() As String()
      Return _FilterOrder.ToArray(GetType(String))
    End Function


    ''' <summary>
    ''' Children are returned in _FilterOrder order, not in the hashtable's enumeration order.
    ''' </summary>
    Public Function GetFilters() As BaseFilter()
      Dim temp As ArrayList
      Dim ids() As String

      ids = _FilterOrder.ToArray(GetType(String))
      temp = New ArrayList(ids.Length)

      Dim id As String
      For Each id In ids
        temp.Add(GetFilter(id))
      Next

      Return CType(temp.ToArray(GetType(BaseFilter)), BaseFilter())
    End Function

    ''' <summary>
    ''' Every child writes into the same joinList passed by reference, so joins from all children
    ''' accumulate there. Children that return Nothing are skipped.
    ''' </summary>
    Protected Friend Shared Function ConstructExpression(ByVal filters() As BaseFilter, ByVal compoundingOperator As CompoundFilter.CompoundingOperators, ByVal generationArgs As SqlGenerationArgs, ByRef joinList As TableJoinList) As FilterExpression
      Dim subexpressions As New ArrayList(filters.Length)
      Dim thisFilter As BaseFilter
      Dim thisFilterExpression As FilterExpression
      For Each thisFilter In filters
        thisFilterExpression = thisFilter.ToSql(generationArgs, joinList)
        If Not IsNothing(thisFilterExpression) Then
          subexpressions.Add(thisFilterExpression)
        End If
      Next

      Return CreateCompoundFilterExpression(subexpressions, compoundingOperator)
    End Function

    ''' <summary>
    ''' Flattens nested expressions that use the same operator, drops blank and duplicate ones, and
    ''' joins the rest in parentheses. The result keeps its parts and operator, so an enclosing call
    ''' can flatten it in turn.
    ''' </summary>
    Protected Friend Shared Function CreateCompoundFilterExpression(ByVal subexpressions As IList, ByVal compoundingOperator As CompoundingOperators) As FilterExpression
      If (IsNothing(subexpressions)) Then
        Throw New System.ArgumentNullException("subexpressions")
      End If

      If subexpressions.Count > 0 Then

        Dim flattened As Boolean = False
        ' Repeats until a pass merges nothing, so nesting at any depth is lifted; under AND, ((a
        ' AND b) AND c) and d become a, b, c, d, while an OR group stays whole.
        Do Until flattened
          flattened = True

          Dim newSubexpressions As New ArrayList(subexpressions.Count)
          Dim thisFilterExpression As FilterExpression
          For Each thisFilterExpression In subexpressions
            If thisFilterExpression.Subexpressions.Count > 0 AndAlso thisFilterExpression.SubexpressionCompoundingOperator = compoundingOperator Then
              newSubexpressions.AddRange(thisFilterExpression.Subexpressions)
              flattened = False
            Else
              newSubexpressions.Add(thisFilterExpression)
            End If
          Next

          subexpressions = newSubexpressions
        Loop

        ' Only add those subexpressions that actually have content.
        Dim finalSubexpressions As New ArrayList(subexpressions.Count)
        Dim subexpression As FilterExpression
        For Each subexpression In subexpressions
          If (Len(Trim(subexpression.Expression)) > 0) _
              AndAlso (Not finalSubexpressions.Contains(subexpression)) Then
            finalSubexpressions.Add(subexpression)
          End If
        Next

        ' A single survivor is returned as is, without extra parentheses.
        If (finalSubexpressions.Count = 1) Then
          Return CType(finalSubexpressions(0), FilterExpression)
        ElseIf (finalSubexpressions.Count > 1) Then

          ' Parts are sorted by execution speed before joining, so the text order need not match
          ' the child order; three parts give text like (a AND b AND c).
          finalSubexpressions.Sort(New FilterExpression.FilterExpressionExecutionSpeedComparer())
          Dim operatorStr As String = ""
          Select Case compoundingOperator
            Case CompoundingOperators.And_Operator
              operatorStr = " AND "

            Case CompoundingOperators.Or_Operator
              operatorStr = " OR "
          End Select

          Dim buffer As New StringBuilder((256 * finalSubexpressions.Count))
          ' Properties are folded pairwise: the first part's properties are combined in turn with
          ' each later part's through CreateCompoundExpressionProperties.
          Dim properties As FilterExpression.ExpressionProperties = CType(finalSubexpressions(0), FilterExpression).Properties
          Dim numProcessed As Integer = 0
          buffer.Append("(")
          Dim thisFilterExpression3 As FilterExpression
          For Each thisFilterExpression3 In finalSubexpressions
            numProcessed += 1
            If (numProcessed > 1) Then
              buffer.Append(operatorStr)
              properties = FilterExpression.CreateCompoundExpressionProperties(properties, thisFilterExpression3.Properties)
            End If
            buffer.Append(thisFilterExpression3.Expression)
          Next
          buffer.Append(")")

          Return New FilterExpression(buffer.ToString(), properties, CType(finalSubexpressions.ToArray(GetType(FilterExpression)), FilterExpression()), compoundingOperator)
        End If
      End If

      ' Reached when there were no subexpressions, or when all were blank or duplicates.
      Return New FilterExpression()
    End Function

    ''' <summary>
    ''' A disabled filter contributes an empty expression; otherwise the children are combined with
    ''' the current operator.
    ''' </summary>
    Protected Friend Overrides Function ToSql(ByVal generationArgs As SqlGenerationArgs, ByRef joinList As TableJoinList) As FilterExpression
      If Not Enabled Then
        Return New FilterExpression()
      End If

      Return ConstructExpression([GetFilters](), CompoundingOperator, generationArgs, joinList)
    End Function

    ''' <summary>
    ''' Already-resolved or disabled filters are returned as themselves. Otherwise a new
    ''' CompoundFilter with the same operator is built from each child's resolved form; the children
    ''' get fresh FilterN ids, and the join list is not carried over.
    ''' </summary>
    Protected Friend Overrides Function Resolve() As BaseFilter

      If IsResolved() OrElse Not Enabled Then
        Return Me
      End If

      Dim resolvedFilter As New CompoundFilter(CompoundingOperator)
      Dim filter As BaseFilter
      For Each filter In [GetFilters]()
        resolvedFilter.AddFilter(filter.Resolve())
      Next

      Return resolvedFilter
    End Function

    ''' <summary>
    ''' True only when every child is resolved, so an empty filter counts as resolved.
    ''' </summary>
    Protected Friend Overrides Function IsResolved() As Boolean
      Dim filter As BaseFilter
      For Each filter In [GetFilters]()
        If Not filter.IsResolved() Then
          Return False
        End If
      Next

      Return True
    End Function

    Protected Friend Overrides Function IsFilterForTable(ByVal table As TableDefinition) As Boolean
      ' Go through the subfilters.  
      ' If all of them return true, return true, else return false.
      Dim filter As BaseFilter
      For Each filter In [GetFilters]()
        ' The reference check skips a child that is this same filter, avoiding endless recursion;
        ' an empty filter returns True.
        If Not Object.ReferenceEquals(filter, Me) AndAlso (Not filter.IsFilterForTable(table)) Then
          Return False
        End If
      Next

      Return True
    End Function

    ''' <summary>
    ''' Bubbles any child's change up as this filter's own FilterChanged.
    ''' </summary>
    Public Sub OnInnerFilterChanged(ByVal source As Object, ByVal args As EventArgs)
      RaiseFilterChanged()
    End Sub

    ' Serialization methods----------------------------------------------------------
    Public Overloads Shared Function DeSerializeFromXml(ByVal myElementStr As String) As CompoundFilter
      ' Reads the enabled attribute into the field directly, then the operator stored as its enum
      ' integer, then each child under the filters element with its saved id, so ids survive a
      ' round trip. AddJoin bookkeeping is not restored, so join filters come back as ordinary
      ' children.
      Dim myElement As Xml.XmlElement = XmlDataObjectDefinition.MakeXmlElementFromString(myElementStr)
      Dim isEnabled As Boolean = CType(myElement.GetAttribute("enabled"), Boolean)
      Dim compOp As CompoundingOperators

      Dim cf As New CompoundFilter()
      cf._Enabled = isEnabled

      compOp = CType(Integer.Parse(XmlDataObjectDefinition.DeserializeElementNode(myElement, IML_TAG_COMPOUNDING_OPERATOR)), CompoundingOperators)

      cf.CompoundingOperator = compOp

      Dim myChildElement As Xml.XmlElement
      Dim myFiltersElement As Xml.XmlElement = myElement(IML_TAG_FILTERS)
      For Each myChildElement In myFiltersElement.ChildNodes
        If Not IsNothing(myChildElement) Then
          Dim myFilterId As String = myChildElement.GetAttribute(IML_ATTRIBUTE_FILTER_ID)
          cf.AddFilter(myFilterId, BaseFilter.DeSerializeFromXml(myChildElement.OuterXml))

        End If
      Next

      Return cf
    End Function

    ''' <summary>
    ''' Writes the type and enabled attributes, the operator as an integer, and one child element
    ''' per filter in _FilterOrder order, each tagged with its id; DeSerializeFromXml reads this
    ''' same layout.
    ''' </summary>
    Public Overrides Function SerializeToXml(ByVal name As String) As Xml.XmlElement
      Dim myElement As Xml.XmlElement = XmlDataObjectDefinition.MakeXmlElementNode(name)

      myElement.SetAttribute(BaseFilter.IML_ATTRIBUTE_FILTER_TYPE, BaseFilter.FILTER_TYPE_COMPOUND)
      myElement.SetAttribute("enabled", CStr(_Enabled))

      Dim myOperatorElement As Xml.XmlElement = XmlDataObjectDefinition.MakeXmlElementNode(IML_TAG_COMPOUNDING_OPERATOR, CStr(CType(_CompoundingOperator, Integer)))

      Dim myChildElement As Xml.XmlElement
      Dim myFiltersElement As Xml.XmlElement = XmlDataObjectDefinition.MakeXmlElementNode(IML_TAG_FILTERS)
      Dim i As Integer

      For i = 0 To [GetFilterIDs]().Length - 1
        Dim filter As BaseFilter = GetFilter(_FilterOrder(i))
        If Not IsNothing(filter) Then
          myChildElement = filter.SerializeToXml(IML_TAG_FILTER)
          myChildElement.SetAttribute(IML_ATTRIBUTE_FILTER_ID, CType(_FilterOrder(i), String))
          myFiltersElement.AppendChild(myChildElement)
        End If
      Next i

      myElement.AppendChild(myOperatorElement)
      myElement.AppendChild(myFiltersElement)

      Return myElement
    End Function

    ''' <summary>
    ''' Pushes the alias down to every child, including generated join filters.
    ''' </summary>
    Protected Friend Overloads Overrides Sub SetTableAlias(tableAlias As string)
    Dim f As BaseFilter
    For Each f In [GetFilters]()
      f.SetTableAlias(tableAlias)
    Next
End Sub

    ''' <summary>
    ''' Two Nothings are equal, but Nothing and an instance are not, in either order, because the
    ''' instance Equals rejects Nothing.
    ''' </summary>
    Public Shared Overloads Function Equals(ByVal obj1 As CompoundFilter, ByVal obj2 As CompoundFilter) As Boolean
      If IsNothing(obj1) And IsNothing(obj2) Then
        Return True
      End If

      If IsNothing(obj1) Then
        Return False
      End If

      Return obj1.Equals(obj2)
    End Function

    ''' <summary>
    ''' Cheap checks on operator, Enabled and hash run first. Then the XML of both filters is
    ''' compared under the same element name, so the ids, order and content of every child must
    ''' match. Any exception yields False.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
      Try

        If IsNothing(obj) Then
          Return False
        End If

        If Me Is obj Then
          Return True
        End If

        ' obj may be this type or a subclass of it.
        If Not Me.GetType().IsInstanceOfType(obj) Then
          Return False
        End If

        Dim cf As CompoundFilter = CType(obj, CompoundFilter)
        If Me.CompoundingOperator <> cf.CompoundingOperator Then
          Return False
        End If

        If Me.Enabled <> cf.Enabled Then
          Return False
        End If

        If Me.GetHashCode() <> cf.GetHashCode() Then
          Return False
        End If

        Dim xml1 As Xml.XmlElement = Me.SerializeToXml("abc")
        Dim xml2 As Xml.XmlElement = cf.SerializeToXml("abc")

        If xml1.OuterXml <> xml2.OuterXml Then
          Return False
        End If

        Return True
      Catch
        Return False
      End Try

    End Function

    ''' <summary>
    ''' Built only from the operator, Enabled and the child count; And_Operator, enabled, with three
    ''' children gives the string "0True3". Filters that Equals accepts therefore share a hash.
    ''' </summary>
    Public Overrides Function GetHashCode() As Integer
      Try

        Dim str As String = ""
        str = str & ((CType(CompoundingOperator, Integer))) & Enabled & _Filters.Count
        Return str.GetHashCode()
      Catch
        Return -1
      End Try

    End Function

  End Class

End Namespace
