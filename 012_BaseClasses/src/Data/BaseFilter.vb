' Turns filter objects into SQL WHERE fragments (FilterExpression values) and join statements, and
' gives filters an XML form for storage and copying. Subclasses supply ToSql, SerializeToXml and
' the resolve routines, and this base class gives them a ladder of ToSqlClause overloads. The key
' overloads split a key into per-column ColumnValue clauses. The ColumnValue overload prepares the
' value text, and the BaseColumn overload checks that value against the column and settles case
' and index handling. The string overload then writes the final comparison, LIKE or CONTAINS text,
' and the column-to-column overload can move its condition into a TableJoinList instead of
' returning it. Clone and DeSerializeFromXml round-trip through XML, choosing the subclass by the
' FilTyp attribute, and FilterChanged is raised through RaiseFilterChanged only while the filter
' is enabled.
Imports System.Globalization
Imports BaseClasses.Utils

Namespace Data

    ''' <summary>
    ''' Provides the base functionality for all filtering including
    ''' searching, drill-down, foreign keys, primary keys, etc.
    ''' </summary>
    <Serializable()> _
    Public MustInherit Class BaseFilter
        Implements ICloneable

        ''' <summary>
        ''' Type tags that DeSerializeFromXml reads from the FilTyp attribute and maps, one to one,
        ''' to the subclass whose DeSerializeFromXml it calls. If a value changes, XML stored with
        ''' the old tag falls into that method's ArgumentOutOfRangeException branch.
        ''' </summary>
        Public Const FILTER_TYPE_COMPOUND As String = "myDRCF"
        Public Const FILTER_TYPE_COLUMN_VALUE As String = "myDRCVF"
        Public Const FILTER_TYPE_DRILL_DOWN As String = "myDRDDF"
        Public Const FILTER_TYPE_SQL As String = "myDRF"
        Public Const FILTER_TYPE_SEARCH As String = "myDRSF"
        Public Const FILTER_TYPE_FOREIGN_KEY_VALUE As String = "myDRFKVF"
        Public Const FILTER_TYPE_PRIMARY_KEY_VALUE As String = "myDRPKVF"
        Public Const FILTER_TYPE_NOT As String = "myDRNF"
        Public Const FILTER_TYPE_SIGNED_ID_USER As String = "myDRSIUF"
        Public Const FILTER_TYPE_COLUMN_JOIN As String = "myDRCJF"
        Public Const FILTER_TYPE_PARAMETER_VALUE As String = "myDRPVF"

        ''' <summary>
        ''' Name of the XML attribute that DeSerializeFromXml reads to choose the subclass parser,
        ''' so it must be the attribute name the subclasses' SerializeToXml writes the type tag
        ''' under.
        ''' </summary>
        Public Const IML_ATTRIBUTE_FILTER_TYPE As String = "FilTyp"

        Public Const IML_TAG_OPERATOR As String = "Op"
        Public Const IML_TAG_COLUMN_ALIAS As String = "Ca"
        Public Const IML_TAG_COLUMN_TABLE_ALIAS As String = "Cta"
        Public Const IML_TAG_CASE_SENSITIVE As String = "Cs"

        ''' <summary>
        ''' Protected, so only subclasses can construct a filter; the base state is just _Enabled
        ''' and the ignore-global-where flag, both set by their initializers.
        ''' </summary>
        Protected Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Serializes this filter into an XML element
        ''' </summary>
        ''' <param name="name">The name for the created element</param>
        ''' <returns>The XML element</returns>
        Public MustOverride Function SerializeToXml(ByVal name As String) As System.Xml.XmlElement

        ''' <summary>
        ''' Occurs whenever any of the properties of this filter are changed.
        ''' </summary>
        Public Event FilterChanged(ByVal source As Object, ByVal args As EventArgs)

        ''' <summary>
        ''' This protected function computes pre-computes the substituted
        ''' parameters and returns the set of joins and the sql clause describing this
        ''' search filter.
        ''' </summary>
        ''' <param name="generationArgs">The SqlGenerationArgs object</param>
        ''' <param name="joinList">The set of joins that must be defined in the FROM clause </param>
        ''' <returns>
        ''' The SQL WHERE clause [x = y AND ...] without the "WHERE"
        ''' </returns>
        Protected Friend MustOverride Function ToSql(ByVal generationArgs As BaseClasses.Data.SqlProvider.SqlGenerationArgs, ByRef joinList As TableJoinList) As FilterExpression

#Region "Filter Logic Routines"
        ''' <summary>
        ''' This updates the report definitions from the rest of a report 
        ''' that is being read from the file which causes the reference
        ''' pointers to change (because the BaseTable object to which
        ''' they point during parsing will change when the actual table
        ''' object is searched and found).
        ''' MUST call this function when loading a report from disk after
        ''' updating the reference pointers in all other objects.
        ''' </summary>
        Protected Friend MustOverride Function Resolve() As BaseFilter

        Protected Friend MustOverride Function IsResolved() As Boolean

        ''' <summary>
        ''' Returns true if this filter is dependent on only the specified table
        ''' </summary>
        ''' <param name="table">The table to test</param>
        Protected Friend MustOverride Function IsFilterForTable(ByVal table As TableDefinition) As Boolean

        ''' <summary>
        ''' No-Op unless this filter is a ColumnValueFilter in which case it sets
        ''' the TableAlias on it so that all output is qualified.
        ''' SearchFilters also propagate the alias to their ColumnValue filters
        ''' </summary>
        ''' <param name="tableALias">The table alias to use</param>
        Protected Friend MustOverride Sub SetTableAlias(ByVal tableALias As String)
#End Region

#Region "Operator Routines"
        ''' <summary>
        ''' The pattern members, Starts_With through Not_Like, take the LIKE or CONTAINS branch of
        ''' the string ToSqlClause, while EqualsTo through Greater_Than_Or_Equal take the plain
        ''' comparison branch. Like_ carries an underscore because Like is a Visual Basic keyword.
        ''' </summary>
        <Serializable()> _
        Public Enum ComparisonOperator
            EqualsTo
            Not_Equals
            Less_Than
            Less_Than_Or_Equal
            Greater_Than
            Greater_Than_Or_Equal
            Starts_With
            Contains
            Ends_With
            Not_Starts_With
            Not_Contains
            Not_Ends_With
            Like_
            Not_Like
        End Enum

        ''' <summary>
        ''' Inner through Cross (values 0 to 3) index joinStrConversion directly, so the member
        ''' order must match that array. None has no entry there, and the column-to-column
        ''' ToSqlClause tests for it before indexing.
        ''' </summary>
        <Serializable()> _
        Public Enum JoinType
            Inner
            LeftOuter
            RightOuter
            Cross
            None
        End Enum

        ''' <summary>
        ''' Lower-cases the input with the invariant culture and first tries symbol and word
        ''' aliases, so "=", "==" and "EQUAL" all give EqualsTo and "!=" gives Not_Equals.
        ''' </summary>
        Public Shared Function ToComparisonOperator(ByVal s As String) As ComparisonOperator
            Select Case Utils.StringUtils.InvariantLCase(s)
                Case "=", "==", "equal"
                    Return ComparisonOperator.EqualsTo
                Case ">", "greater", "greaterthan"
                    Return ComparisonOperator.Greater_Than
                Case ">=", "greaterorequal", "greaterthanorequal"
                    Return ComparisonOperator.Greater_Than_Or_Equal
                Case "<", "less", "lessthan"
                    Return ComparisonOperator.Less_Than
                Case "<=", "lessorequal", "lessthanorequal"
                    Return ComparisonOperator.Less_Than_Or_Equal
                Case "<>", "!=", "notequal"
                    Return ComparisonOperator.Not_Equals
                ' "like" needs its own case because Enum.Parse would look for a member named Like,
                ' while the member is Like_; "not_like" is listed too, though Enum.Parse would
                ' also find Not_Like.
                Case "like"
                    Return ComparisonOperator.Like_
                Case "not_like"
                    Return ComparisonOperator.Not_Like
                Case Else
                    ' Otherwise spaces become underscores and Enum.Parse matches member names
                    ' ignoring case, so "Starts With" gives Starts_With and "not ends with" gives
                    ' Not_Ends_With. Enum.Parse also accepts a digit string, so "3" gives
                    ' Less_Than_Or_Equal. Any parse failure is rethrown as an ArgumentException on
                    ' "s" with the original exception inside.
                    Try
                        Return CType([Enum].Parse(GetType(ComparisonOperator), s.Replace(" ", "_"), True), ComparisonOperator)
                    Catch e As System.Exception
                        Throw New ArgumentException(BaseClasses.Resources.RU.GetErrMsg_InvalidEnumValueString(GetType(ComparisonOperator)), "s", e)
                    End Try
            End Select
        End Function

        ''' <summary>
        ''' Strips both spaces and underscores before a case-insensitive Enum.Parse, so "Left
        ''' Outer", "left_outer" and "LEFTOUTER" all give LeftOuter. A failure becomes an
        ''' ArgumentException, as in ToComparisonOperator.
        ''' </summary>
        Public Shared Function ToJoinType(ByVal s As String) As JoinType
            Try
                Return CType([Enum].Parse(GetType(JoinType), s.Replace(" ", "").Replace("_", ""), True), JoinType)
            Catch e As System.Exception
                Throw New ArgumentException(BaseClasses.Resources.RU.GetErrMsg_InvalidEnumValueString(GetType(JoinType)), "s", e)
            End Try
        End Function

        ''' <summary>
        ''' Indexed by the JoinType value: Inner 0, LeftOuter 1, RightOuter 2, Cross 3.
        ''' JoinType.None (4) would be out of range, so it must never reach this array.
        ''' </summary>
        Public ReadOnly Shared joinStrConversion() As String = _
            New String() {"INNER JOIN", "LEFT OUTER JOIN", "RIGHT OUTER JOIN", "CROSS JOIN"}

#End Region

        ''' <summary>
        ''' Raises the <see cref="FilterChanged"></see> event.
        ''' </summary>
        ''' <remarks>
        ''' Raises the <see cref="FilterChanged"></see> event.
        ''' </remarks>
        Protected Sub RaiseFilterChanged()
            ' Convenience overload that passes EventArgs.Empty, so it is subject to the same
            ' Enabled check as the other overload.
            Me.RaiseFilterChanged(EventArgs.Empty)
        End Sub

        ''' <summary>
        ''' Raises the <see cref="FilterChanged"></see> event.
        ''' </summary>
        ''' <param name="args">An <see cref="EventArgs"></see> that contains the event data.</param>
        Protected Sub RaiseFilterChanged(ByVal args As EventArgs)
            ' While the filter is disabled, changes raise no event. The Enabled setter raises
            ' FilterChanged itself, so switching the filter off is still announced to listeners.
            If Me.Enabled Then
                RaiseEvent FilterChanged(Me, args)
            End If
        End Sub

        ''' <summary>
        ''' Determines if this filter is enabled. If set to false this filter is ignored.
        ''' </summary>
        ''' <remarks>
        ''' Note: This property is always true for raw ColumnValueFilters and SqlFilters. This property is useful
        '''       only for CompoundFilters and drill-downs.
        ''' </remarks>
        Public Property Enabled() As Boolean
            Get
                ' Backed by the protected _Enabled field; a subclass that writes the field
                ' directly changes the state without raising FilterChanged.
                Return _Enabled
            End Get
            Set(ByVal Value As Boolean)
                ' Only a real change raises the event, so setting the same value twice raises it
                ' once.
                If _Enabled <> Value Then
                    _Enabled = Value
                    RaiseEvent FilterChanged(Me, EventArgs.Empty)
                End If
            End Set
        End Property
        ' Note Filters default to being enabled
        <CLSCompliant(False)> _
        Protected _Enabled As Boolean = True


        ' Return a SqlClause with the specified left and right operands. The leftOperand can be a
        ' simple column name (e.g. "LastName"), a multi-column (e.g. "FirstName, LastName") plus
        ' functional expressions (e.g. "(FirstName + LastName)" or even an aliased expression
        ' "(FirstName + LastName) As FullName"). The rightOperand must be an integer, a string in quotes,
        ' a numeric or have a string value in quotes.
        Protected Overridable Overloads Function ToSqlClause( _
                        ByVal leftOperand As String, _
                        ByVal bSqlEncodeLeftOperand As Boolean, _
                        ByVal isLeftOperandColumnIdentifier As Boolean, _
                        ByVal isLeftOperandFullTextSearchable As Boolean, _
                        ByVal clauseOperator As ComparisonOperator, _
                        ByVal bCaseSensitive As Boolean, _
                        ByVal rightOperand As String, _
                        ByVal bSqlEncodeRightOperand As Boolean, _
                        ByVal isRightOperandColumnIdentifier As Boolean, _
                        ByVal encodeAsUnicode As Boolean, _
                        ByVal generationArgs As BaseClasses.Data.SqlProvider.SqlGenerationArgs) As FilterExpression

            ' When the left operand is raw SQL rather than a value to encode, it must have text.
            ' Len of Nothing is 0 in Visual Basic, so Nothing also throws here.
            If Not bSqlEncodeLeftOperand Then
                If Len(leftOperand) < 1 Then
                    Throw New ArgumentNullException("leftOperand")
                End If
            End If

            Dim baseDataTable As BaseClasses.IRelationalDataAdapter
            Dim bIsSearchOperator As Boolean = False

            ' Full-text handling applies only to a searchable column combined with Contains,
            ' Starts_With or their negations; Ends_With and the Like operators always go through
            ' LIKE.
            If isLeftOperandFullTextSearchable AndAlso (clauseOperator = ComparisonOperator.Contains Or _
                   clauseOperator = ComparisonOperator.Not_Contains Or _
                   clauseOperator = ComparisonOperator.Starts_With Or _
                   clauseOperator = ComparisonOperator.Not_Starts_With) Then
                bIsSearchOperator = True
            End If
            ' Same rule for the right operand when it arrives as ready SQL rather than as a value.
            If Not bSqlEncodeRightOperand Then
                If Len(rightOperand) < 1 Then
                    Throw New ArgumentNullException("rightOperand")
                End If
            End If

            Dim encode As IAdapterSqlFragmentEncoder

            ' The Like operators take the right operand as a finished pattern, so the escaping and
            ' wildcard wrapping below leave it alone.
            Dim bIsLikeOperator As Boolean = False
            If clauseOperator = ComparisonOperator.Like_ OrElse clauseOperator = ComparisonOperator.Not_Like Then
                bIsLikeOperator = True
            End If

            ' Adjust for the dbDataTypes
            baseDataTable = generationArgs.Adapter
            ' The adapter and encoder both come from generationArgs, and every quoting, escaping
            ' and case step below depends on that adapter.
            encode = generationArgs.Encoder

            Dim leftFunction As String

            Select Case clauseOperator
                Case ComparisonOperator.Starts_With, ComparisonOperator.Contains, ComparisonOperator.Ends_With, _
                ComparisonOperator.Not_Starts_With, ComparisonOperator.Not_Contains, ComparisonOperator.Not_Ends_With, _
                ComparisonOperator.Like_, ComparisonOperator.Not_Like

                    ' ESCAPE suffix template, applied further down only when escaping changed the
                    ' right operand. MySQL string literals treat the backslash as an escape
                    ' character themselves, so there it has to be written doubled.
                    leftFunction = "{0} ESCAPE '\'"
                    Select Case baseDataTable.AdapterMetaData.AdapterType
                        Case SqlProvider.AdapterMetaData.SQLAdapterType.MySQL
                            leftFunction = "{0} ESCAPE '\\'"
                    End Select

                    ' A left operand given as a value becomes an encoded literal. The
                    ' case-insensitive wrapper is skipped for full-text search because the bare
                    ' column is what goes into CONTAINS.
                    If bSqlEncodeLeftOperand Then
                        leftOperand = encode.Encode(leftOperand, encodeAsUnicode, baseDataTable)
                    End If

                    If Not bCaseSensitive AndAlso Not bIsSearchOperator Then
                        leftOperand = encode.ToCaseInsensitiveSql(leftOperand, baseDataTable)
                    End If

                    Dim adjustedLeftExpression As String
                    Dim adjustedRightExpression As String
                    Dim diff As Boolean = False
                    If Not bIsLikeOperator Then
                        ' A right operand given as a value is upper-cased with the invariant
                        ' culture when the match is case-insensitive, then passed through
                        ' EscapeLikeExpression. If the escaped form differs from the input
                        ' ignoring case, diff is set so the ESCAPE clause is added later. The
                        ' result is then encoded as a literal.
                        If bSqlEncodeRightOperand AndAlso Not bIsSearchOperator Then
                            If Not bCaseSensitive Then
                                rightOperand = rightOperand.ToUpper(System.Globalization.CultureInfo.InvariantCulture)
                            End If
                            adjustedRightExpression = encode.EscapeLikeExpression(rightOperand, True, baseDataTable)

                            If Not StringUtils.InvariantUCase(adjustedRightExpression).Equals(StringUtils.InvariantUCase(rightOperand)) Then
                                diff = True
                                rightOperand = adjustedRightExpression
                            End If
                            rightOperand = encode.Encode(rightOperand, encodeAsUnicode, baseDataTable)
                        ElseIf Not bIsSearchOperator Then
                            ' exact value (from like profile), rightOperand is column identifier and should be
                            ' adjusted to escape any special LIKE characters

                            If isRightOperandColumnIdentifier Then
                                ' A column on the right side is explicitly cast to a VarWChar
                                ' expression before it is escaped and concatenated with the
                                ' wildcards.
                                rightOperand = encode.ExplicitlyCastExpression(rightOperand, OleDb.OleDbType.VarWChar, baseDataTable)
                            End If
                            If Not bCaseSensitive AndAlso Not bIsSearchOperator Then
                                rightOperand = encode.ToCaseInsensitiveSql(rightOperand, baseDataTable)
                            End If
                            ' The right-side SQL expression is escaped with the second argument
                            ' False. If escaping changed it, the escaped form replaces it and diff
                            ' is set; otherwise the expression goes through Encode.
                            adjustedLeftExpression = encode.EscapeLikeExpression(rightOperand, False, baseDataTable)

                            If Not StringUtils.InvariantUCase(adjustedLeftExpression).Equals(rightOperand) Then
                                rightOperand = adjustedLeftExpression
                                diff = True
                            Else
                                rightOperand = encode.Encode(rightOperand, encodeAsUnicode, baseDataTable)
                            End If
                        End If
                    End If

                    ' Full-text path: a blank or whitespace-only term returns the same empty
                    ' FilterExpression that ToSqlTrueClause returns, so the condition drops out.
                    If bIsSearchOperator Then
                        If String.IsNullOrEmpty(rightOperand) OrElse String.IsNullOrEmpty(rightOperand.Trim()) Then
                            Return New FilterExpression()
                        End If

                        If clauseOperator = ComparisonOperator.Starts_With Or clauseOperator = ComparisonOperator.Not_Starts_With Then
                            'For search operators we need to add a wild card on the last word in "Starts with".
                            If Not rightOperand.EndsWith("*") Then
                                ' CONTAINS prefix terms end in "*", so "smi" becomes "smi*"; a
                                ' term already ending in "*" is left as it is.
                                rightOperand = rightOperand & "*"
                            End If
                        ElseIf rightOperand.StartsWith("[") AndAlso rightOperand.IndexOf("]") > 0 AndAlso rightOperand.Length > rightOperand.IndexOf("]") Then
                            ' Only for Contains and Not_Contains, a leading bracketed prefix is
                            ' dropped: in "[Name]smith" the "]" is at index 5, so Substring(6)
                            ' leaves "smith".
                            rightOperand = rightOperand.Substring(rightOperand.IndexOf("]") + 1)
                        End If

                        Dim ftExp As New FullTextExpression
                        ' FullTextExpression turns the term into CONTAINS syntax. An empty result
                        ' falls back to a plain LIKE by calling this method again with full-text
                        ' off and the right operand marked for encoding, so it is then quoted and
                        ' escaped as a value; the "*" added above stays in that text.
                        Dim searchStr As String = ftExp.ToFullTextExpression(rightOperand)
                        If String.IsNullOrEmpty(searchStr) Then
                            Return Me.ToSqlClause(leftOperand, bSqlEncodeLeftOperand, isLeftOperandColumnIdentifier, False, clauseOperator, bCaseSensitive, rightOperand, True, isRightOperandColumnIdentifier, encodeAsUnicode, generationArgs)
                        ElseIf searchStr IsNot Nothing AndAlso searchStr.StartsWith("NOT") Then
                            ' A result that starts with NOT has the word removed and the operator
                            ' negated instead, so the negation is written outside CONTAINS. An
                            ' operator that is already negated stays negated.
                            searchStr = searchStr.Substring("NOT".Length)
                            If clauseOperator = ComparisonOperator.Contains Then
                                clauseOperator = ComparisonOperator.Not_Contains
                            ElseIf clauseOperator = ComparisonOperator.Starts_With Then
                                clauseOperator = ComparisonOperator.Not_Starts_With
                            ElseIf clauseOperator = ComparisonOperator.Like_ Then
                                clauseOperator = ComparisonOperator.Not_Like
                            End If
                        End If

                        Select Case clauseOperator
                            Case ComparisonOperator.Starts_With, ComparisonOperator.Contains
                                ' Positive operators produce CONTAINS(column, ' term '), and
                                ' negated ones, including those flipped by a leading NOT, produce
                                ' NOT CONTAINS(...); both are flagged Indexed.
                                Return New FilterExpression(String.Format("CONTAINS({0}, ' {1} ')", leftOperand, searchStr), FilterExpression.ExpressionProperties.Indexed)
                            Case ComparisonOperator.Not_Starts_With, ComparisonOperator.Not_Contains
                                Return New FilterExpression(String.Format("NOT CONTAINS({0}, ' {1} ')", leftOperand, searchStr), FilterExpression.ExpressionProperties.Indexed)
                            Case ComparisonOperator.Ends_With
                                'This code is not reached because the bIsSearchOperator flag is false for Ends_With
                        End Select
                    Else
                        ' LIKE path: the wildcards are joined to the right operand with the
                        ' adapter's concatenation operator. An operator ending in "()" is a
                        ' function name, so with "F()" Contains builds F('%',  x,  '%'); otherwise
                        ' it is used infix, so with "+" it builds ('%' + x + '%'). Like_ and
                        ' Not_Like match no case here and keep their operand unchanged.
                        Dim concatOp As String = generationArgs.Encoder.GetConcatOperator(generationArgs.Adapter)

                        If Not IsNothing(concatOp) And concatOp.EndsWith("()", StringComparison.InvariantCulture) Then
                            concatOp = concatOp.Substring(0, concatOp.Length - 2)
                            Select Case clauseOperator
                                Case ComparisonOperator.Starts_With, ComparisonOperator.Not_Starts_With
                                    rightOperand = String.Format("{0}({1},  '%')", concatOp, rightOperand)
                                Case ComparisonOperator.Contains, ComparisonOperator.Not_Contains
                                    rightOperand = String.Format("{0}('%',  {1},  '%')", concatOp, rightOperand)
                                Case ComparisonOperator.Ends_With, ComparisonOperator.Not_Ends_With
                                    rightOperand = String.Format("{0}('%',  {1})", concatOp, rightOperand)
                            End Select
                        Else
                            Select Case clauseOperator
                                Case ComparisonOperator.Starts_With, ComparisonOperator.Not_Starts_With
                                    rightOperand = String.Format("({0} " & concatOp & " '%')", rightOperand)
                                Case ComparisonOperator.Contains, ComparisonOperator.Not_Contains
                                    rightOperand = String.Format("('%' " & concatOp & " {0} " & concatOp & " '%')", rightOperand)
                                Case ComparisonOperator.Ends_With, ComparisonOperator.Not_Ends_With
                                    rightOperand = String.Format("('%' " & concatOp & " {0})", rightOperand)
                            End Select
                        End If

                        ' add the function to the right operand
                        If diff AndAlso Not (baseDataTable.AdapterMetaData.AdapterType = BaseClasses.Data.SqlProvider.AdapterMetaData.SQLAdapterType.Access) Then
                            ' Appends the ESCAPE clause to the whole concatenation only when
                            ' escaping altered the operand, and never for the Access adapter type.
                            rightOperand = String.Format(leftFunction, rightOperand)
                        End If

                        Dim properties As FilterExpression.ExpressionProperties
                        If bCaseSensitive Then
                            ' Case-sensitive LIKE is marked SlowExecutionSpeed and
                            ' case-insensitive LIKE VerySlowExecutionSpeed; these are cost hints
                            ' carried on the FilterExpression.
                            properties = FilterExpression.ExpressionProperties.SlowExecutionSpeed
                        Else
                            properties = FilterExpression.ExpressionProperties.VerySlowExecutionSpeed
                        End If

                        Select Case clauseOperator
                            Case ComparisonOperator.Starts_With, ComparisonOperator.Contains, _
                                ComparisonOperator.Ends_With, ComparisonOperator.Like_
                                ' The output is always parenthesised, for example "(Name LIKE ('%'
                                ' + 'abc' + '%'))"; the negated operators write NOT LIKE instead.
                                Return New FilterExpression(String.Format("({0} LIKE {1})", leftOperand, rightOperand), properties)
                            Case ComparisonOperator.Not_Starts_With, ComparisonOperator.Not_Contains, _
                                ComparisonOperator.Not_Ends_With, ComparisonOperator.Not_Like
                                Return New FilterExpression(String.Format("({0} NOT LIKE {1})", leftOperand, rightOperand), properties)
                        End Select
                    End If
                Case Else
                    ' Comparison operators: each side given as a value is upper-cased with the
                    ' invariant culture when case-insensitive and then encoded as a literal, while
                    ' a side given as SQL gets the encoder's case-insensitive wrapper instead.
                    If bSqlEncodeLeftOperand Then
                        If Not bCaseSensitive Then
                            leftOperand = leftOperand.ToUpper(System.Globalization.CultureInfo.InvariantCulture)
                        End If

                        leftOperand = encode.Encode(leftOperand, encodeAsUnicode, baseDataTable)
                    Else
                        If Not bCaseSensitive Then
                            leftOperand = encode.ToCaseInsensitiveSql(leftOperand, baseDataTable)
                        End If
                    End If

                    If bSqlEncodeRightOperand Then
                        If Not bCaseSensitive Then
                            rightOperand = rightOperand.ToUpper(System.Globalization.CultureInfo.InvariantCulture)
                        End If

                        rightOperand = encode.Encode(rightOperand, encodeAsUnicode, baseDataTable)
                    Else
                        If Not bCaseSensitive Then
                            rightOperand = encode.ToCaseInsensitiveSql(rightOperand, baseDataTable)
                        End If
                    End If

                    Dim properties As FilterExpression.ExpressionProperties
                    If bCaseSensitive Then
                        ' Case-sensitive comparisons are marked FastExecutionSpeed and
                        ' case-insensitive ones SlowExecutionSpeed.
                        properties = FilterExpression.ExpressionProperties.FastExecutionSpeed
                    Else
                        properties = FilterExpression.ExpressionProperties.SlowExecutionSpeed
                    End If

                    Select Case clauseOperator
                        Case ComparisonOperator.EqualsTo
                            ' A right operand whose final text is NULL, in any letter case, turns
                            ' "=" into IS, giving "(Col IS NULL)" rather than an equality that SQL
                            ' never makes true.
                            If StringUtils.InvariantUCase(rightOperand) = "NULL" Then
                                Dim ClauseStr As String
                                ClauseStr = String.Format("({0} {1} {2})", leftOperand, "IS", rightOperand)
                                Return New FilterExpression(ClauseStr, properties)
                            Else
                                Dim ClauseStr As String
                                ClauseStr = String.Format("({0} {1} {2})", leftOperand, "=", rightOperand)
                                Return New FilterExpression(ClauseStr, properties)
                            End If
                        Case ComparisonOperator.Not_Equals
                            ' Likewise "<>" becomes IS NOT when the right operand is NULL.
                            If StringUtils.InvariantUCase(rightOperand) = "NULL" Then
                                Dim ClauseStr As String
                                ClauseStr = String.Format("({0} {1} {2})", leftOperand, "IS NOT", rightOperand)
                                Return New FilterExpression(ClauseStr, properties)
                            Else
                                Dim ClauseStr As String
                                ClauseStr = String.Format("({0} {1} {2})", leftOperand, "<>", rightOperand)
                                Return New FilterExpression(ClauseStr, properties)
                            End If

                        Case ComparisonOperator.Greater_Than
                            Dim ClauseStr As String
                            ' The ordering operators map directly to >, >=, < and <=, each written
                            ' in parentheses such as "(Col > 5)".
                            ClauseStr = String.Format("({0} {1} {2})", leftOperand, ">", rightOperand)
                            Return New FilterExpression(ClauseStr, properties)

                        Case ComparisonOperator.Greater_Than_Or_Equal
                            Dim ClauseStr As String
                            ClauseStr = String.Format("({0} {1} {2})", leftOperand, ">=", rightOperand)
                            Return New FilterExpression(ClauseStr, properties)

                        Case ComparisonOperator.Less_Than
                            Dim ClauseStr As String
                            ClauseStr = String.Format("({0} {1} {2})", leftOperand, "<", rightOperand)
                            Return New FilterExpression(ClauseStr, properties)

                        Case ComparisonOperator.Less_Than_Or_Equal
                            Dim ClauseStr As String
                            ClauseStr = String.Format("({0} {1} {2})", leftOperand, "<=", rightOperand)
                            Return New FilterExpression(ClauseStr, properties)
                    End Select
            End Select

            ' Reached when no branch returned, such as Ends_With on the full-text path; the empty
            ' FilterExpression is the same value ToSqlTrueClause gives.
            Return New FilterExpression()
        End Function

        ''' <summary>
        ''' Always-false "(0 = 1)", used when a value cannot match any row. It references no column
        ''' and is flagged Indexed and FastExecutionSpeed. generationArgs is not read.
        ''' </summary>
        Protected Overridable Overloads Function ToSqlFalseClause( _
                  ByRef generationArgs As BaseClasses.Data.SqlProvider.SqlGenerationArgs) As FilterExpression
            Dim ClauseStr As String
            Dim properties As FilterExpression.ExpressionProperties

            properties = FilterExpression.ExpressionProperties.Indexed Or _
                FilterExpression.ExpressionProperties.FastExecutionSpeed
            ClauseStr = "(0 = 1)"
            Return New FilterExpression(ClauseStr, properties)
        End Function

        Protected Overridable Overloads Function ToSqlTrueClause( _
                  ByRef generationArgs As BaseClasses.Data.SqlProvider.SqlGenerationArgs) As FilterExpression
            ' The true clause is an empty FilterExpression rather than SQL text, and
            ' generationArgs is not consulted.
            Return New FilterExpression
        End Function

        ''' <summary>
        ''' Checks a text value against a column before any SQL is built. It decides whether
        ''' full-text search applies, drops conditions that the column's type or size rule out,
        ''' converts non-string columns for pattern matching, hands the text to the string overload,
        ''' then adds an empty-string alternative for NULL and sets the Indexed flag.
        ''' </summary>
        Protected Overridable Overloads Function ToSqlClause( _
                  ByVal leftOperand As BaseColumn, _
                  ByVal leftOperandAliasInfo As IdentifierAliasInfo, _
                  ByVal clauseOperator As ComparisonOperator, _
                  ByVal bCaseSensitive As Boolean, _
                  ByVal rightOperand As String, _
                  ByVal bSqlEncodeRightOperand As Boolean, _
                  ByRef generationArgs As BaseClasses.Data.SqlProvider.SqlGenerationArgs) As FilterExpression

            Dim baseDataTable As BaseClasses.IRelationalDataAdapter
            Dim bIsSearchOperator As Boolean
            Dim encode As IAdapterSqlFragmentEncoder
            bIsSearchOperator = False

            ' Adjust for the dbDataTypes
            baseDataTable = generationArgs.Adapter
            encode = generationArgs.Encoder
            If leftOperand.IsFullTextSearchable AndAlso _
              (clauseOperator = ComparisonOperator.Contains Or _
               clauseOperator = ComparisonOperator.Not_Contains Or _
               clauseOperator = ComparisonOperator.Starts_With Or _
               clauseOperator = ComparisonOperator.Not_Starts_With) Then
                bIsSearchOperator = True
                ' Loads the stop-word list for this column before the string overload uses
                ' FullTextExpression on the term.
                FullTextExpression.InitStopWordList(leftOperand)
            End If
            Dim leftOperandSql As String = leftOperand.ToSQLIdentifier(leftOperandAliasInfo, generationArgs)
            Dim adjustedRightOperand As String = rightOperand
            ' For Like operators, every leading and trailing single quote is stripped and a single
            ' pair is put back, so "''abc'" becomes "'abc'". adjustedRightOperand only feeds the
            ' case test and the NULL test below; the string overload receives the original
            ' rightOperand.
            If clauseOperator = ComparisonOperator.Like_ Or clauseOperator = ComparisonOperator.Not_Like Then
                ' if the value has single quotes at the beginning, remove...
                While adjustedRightOperand.StartsWith("'")
                    If adjustedRightOperand.Length > 0 Then
                        adjustedRightOperand = adjustedRightOperand.Substring(1)
                    Else
                        Exit While
                    End If
                End While
                While adjustedRightOperand.EndsWith("'")
                    If adjustedRightOperand.Length > 0 Then
                        adjustedRightOperand = adjustedRightOperand.Substring(0, adjustedRightOperand.Length - 1)
                    Else
                        Exit While
                    End If
                End While
                adjustedRightOperand = String.Concat("'", adjustedRightOperand, "'")
            Else
                ' Other operators get the value encoded as a literal, as Unicode when the column's
                ' database type is a Unicode string.
                If bSqlEncodeRightOperand Then adjustedRightOperand = encode.Encode(rightOperand, DataTypes.IsDbTypeUnicodeString(leftOperand.DbDataType), baseDataTable)
            End If

            ' A case-insensitive request becomes case-sensitive when the column's stored values
            ' are not case sensitive, or when the encoder's case-insensitive wrapper returns the
            ' operand unchanged, so no wrapper is emitted in either case.
            If Not bCaseSensitive Then
                If Not bCaseSensitive AndAlso Not leftOperand.IsDbValuesCaseSensitive Then
                    bCaseSensitive = True
                End If
                If Not bCaseSensitive AndAlso adjustedRightOperand.Equals(encode.ToCaseInsensitiveSql(adjustedRightOperand, baseDataTable)) Then
                    bCaseSensitive = True
                End If
            End If

            ' trying to validate string values as numeric or within value
            Dim rightOperandIsValidValue As Boolean = False
            ' The text counts as valid only if the column parses it to a non-null ColumnValue that
            ' the column also accepts; any parse exception counts as invalid.
            If bSqlEncodeRightOperand Then
                Try
                    Dim leftOperandColumnValue As ColumnValue = leftOperand.ParseValue(rightOperand)
                    rightOperandIsValidValue = Not IsNothing(leftOperandColumnValue) AndAlso leftOperand.IsValidValue(leftOperandColumnValue)
                Catch ex As Exception
                    rightOperandIsValidValue = False
                End Try
            End If

            ' Check for the exact storage type of the column
            ' if the passed rightOperand is a numeric, we need to make sure
            ' that the string only contain numbers including "+" or "-"
            ' else, we need to determine if the string is too big
            ' In either of the cases, we can not, simply ignore the condition
            ' since there could be possible match
            If bSqlEncodeRightOperand AndAlso rightOperandIsValidValue = False Then
                ' For a numeric column, an invalid value whose length changes under
                ' RemoveInvalidCharsFromString with the digit, sign, comma, period and space set
                ' holds other characters and cannot match. For example, "12a" gives a result of
                ' length 2 against 3, so EqualsTo yields "(0 = 1)" and Not_Equals yields the empty
                ' true clause.
                Dim dbTypeCode As TypeCode = leftOperand.DbDataSystemType
                If DataTypes.IsTypeCodeNumeric(dbTypeCode) Then
                    Dim numericTestString As String = Utils.StringUtils.RemoveInvalidCharsFromString("-., 0123456789".ToCharArray, rightOperand)
                    If Len(numericTestString) <> Len(rightOperand) Then
                        ' this is not a numeric string value
                        ' so, no point searching it in a numeric column
                        Select Case clauseOperator
                            Case BaseFilter.ComparisonOperator.EqualsTo, _
                            BaseFilter.ComparisonOperator.Starts_With, _
                            BaseFilter.ComparisonOperator.Contains, _
                            BaseFilter.ComparisonOperator.Ends_With
                                Return Me.ToSqlFalseClause(generationArgs)
                            Case BaseFilter.ComparisonOperator.Not_Equals, _
                                 BaseFilter.ComparisonOperator.Not_Starts_With, _
                                 BaseFilter.ComparisonOperator.Not_Contains, _
                                 BaseFilter.ComparisonOperator.Not_Ends_With
                                Return Me.ToSqlTrueClause(generationArgs)
                            Case BaseFilter.ComparisonOperator.Less_Than, _
                                 BaseFilter.ComparisonOperator.Less_Than_Or_Equal, _
                                 BaseFilter.ComparisonOperator.Greater_Than, _
                                 BaseFilter.ComparisonOperator.Greater_Than_Or_Equal
                                ' Ordering against such a value has no sensible answer, so it
                                ' throws, naming the column, table, operator and value. Like_ and
                                ' Not_Like match no case and go on to normal generation.
                                Throw New System.InvalidOperationException(String.Format( _
                                    "Invalid comparison:  ""{3}"" is an invalid value for Column ""{0}"" from Table ""{1}"", " & _
                                    "so the ""{2}"" operator cannot be used.", leftOperand.UniqueName, leftOperand.TableDefinition.Name, clauseOperator.ToString, rightOperand))
                        End Select
                    End If
                ElseIf DataTypes.IsTypeCodeString(dbTypeCode) AndAlso TypeOf leftOperand Is StringColumn Then
                    ' For a StringColumn, a value longer than GetSize cannot be stored there. With
                    ' size 10 and a 12-character value, EqualsTo and the positive pattern
                    ' operators give the false clause and their negations the true clause, while
                    ' the ordering operators continue normally.
                    Dim stringLength As Integer = CType(leftOperand, StringColumn).GetSize
                    If stringLength < Len(rightOperand) Then
                        Select Case clauseOperator
                            Case BaseFilter.ComparisonOperator.EqualsTo, _
                            BaseFilter.ComparisonOperator.Starts_With, _
                            BaseFilter.ComparisonOperator.Contains, _
                            BaseFilter.ComparisonOperator.Ends_With
                                Return Me.ToSqlFalseClause(generationArgs)
                            Case BaseFilter.ComparisonOperator.Not_Equals, _
                                 BaseFilter.ComparisonOperator.Not_Starts_With, _
                                 BaseFilter.ComparisonOperator.Not_Contains, _
                                 BaseFilter.ComparisonOperator.Not_Ends_With
                                Return Me.ToSqlTrueClause(generationArgs)
                        End Select
                    End If
                End If
            End If

            Select Case clauseOperator
                Case BaseFilter.ComparisonOperator.Starts_With, _
                     BaseFilter.ComparisonOperator.Contains, _
                     BaseFilter.ComparisonOperator.Ends_With, _
                     BaseFilter.ComparisonOperator.Not_Starts_With, _
                     BaseFilter.ComparisonOperator.Not_Contains, _
                     BaseFilter.ComparisonOperator.Not_Ends_With
                    ' Pattern operators on a column whose database type does not map to a string
                    ' type use the column converted to NVarchar, so LIKE compares text. Full-text
                    ' search keeps the plain identifier for CONTAINS.
                    If Not DataTypes.IsTypeCodeString(DataTypes.DbTypeToSystemTypeCode(leftOperand.DbDataType, generationArgs.Adapter.AdapterMetaData.AdapterType)) Then
                        If Not bIsSearchOperator Then
                            leftOperandSql = leftOperand.SQLIdentifierToSQLNVarchar(leftOperandAliasInfo, generationArgs)
                        End If
                    End If
            End Select

            ' The left side is passed as an already built column identifier, with no encoding, and
            ' full-text use and Unicode are taken from the column.
            Dim clause As FilterExpression = ToSqlClause(leftOperandSql, False, True, leftOperand.IsFullTextSearchable, clauseOperator, bCaseSensitive, rightOperand, bSqlEncodeRightOperand, False, DataTypes.IsDbTypeUnicodeString(leftOperand.DbDataType), generationArgs)
            Select Case clauseOperator
                Case BaseFilter.ComparisonOperator.EqualsTo, BaseFilter.ComparisonOperator.Not_Equals
                    If StringUtils.InvariantUCase(adjustedRightOperand) = "NULL" AndAlso leftOperand.IsColumnValueTypeString AndAlso encode.IsEmptyStringEqualsNull(baseDataTable) Then
                        ' Handling the case where we are searching a string column for Null.
                        ' technically Null = Null
                        ' but in SQL Null <> Null
                        ' since we are storing Nulls as Empty strings we have to check for empty string
                        Dim clause2 As FilterExpression = ToSqlClause(leftOperandSql, False, True, leftOperand.IsFullTextSearchable, clauseOperator, bCaseSensitive, "''", False, False, DataTypes.IsDbTypeUnicodeString(leftOperand.DbDataType), generationArgs)
                        ' The extra clause compares the column with '' passed as ready SQL, and
                        ' the two clauses are joined with OR; for Not_Equals this pairs the IS NOT
                        ' NULL clause with a <> '' clause.
                        clause = CompoundFilter.CreateCompoundFilterExpression(New FilterExpression() {clause, clause2}, CompoundFilter.CompoundingOperators.Or_Operator)
                    End If
            End Select

            Select Case clauseOperator
                Case BaseFilter.ComparisonOperator.EqualsTo, BaseFilter.ComparisonOperator.Not_Equals, _
                             BaseFilter.ComparisonOperator.Less_Than, BaseFilter.ComparisonOperator.Less_Than_Or_Equal, _
                             BaseFilter.ComparisonOperator.Greater_Than, BaseFilter.ComparisonOperator.Greater_Than_Or_Equal
                    ' only these operators can take advantage of the indexed functionality of the column
                    If leftOperand.IsIndexed Then
                        ' Comparison operators on an indexed column mark the clause Indexed. Among
                        ' the pattern operators only the starts-with pair does, since its pattern
                        ' begins with the value rather than a wildcard.
                        clause.Properties = clause.Properties Or FilterExpression.ExpressionProperties.Indexed
                    End If
                Case Else
                    If leftOperand.IsIndexed Then
                        Select Case clauseOperator
                            Case BaseFilter.ComparisonOperator.Starts_With, _
                                 BaseFilter.ComparisonOperator.Not_Starts_With
                                clause.Properties = clause.Properties Or FilterExpression.ExpressionProperties.Indexed
                        End Select
                    End If
            End Select

            Return clause
        End Function

        ''' <summary>
        ''' Compares two columns. With a join type other than None, the condition becomes the ON
        ''' part of a join statement added to joinList and an empty expression is returned;
        ''' otherwise the condition itself is returned.
        ''' </summary>
        Protected Overridable Overloads Function ToSqlClause( _
                  ByVal leftOperand As BaseColumn, _
                  ByVal leftOperandAliasInfo As IdentifierAliasInfo, _
                  ByVal clauseOperator As ComparisonOperator, _
                  ByVal bCaseSensitive As Boolean, _
                  ByVal rightOperand As BaseColumn, _
                  ByVal rightOperandAliasInfo As IdentifierAliasInfo, _
                  ByVal join As JoinType, _
                  ByVal generationArgs As BaseClasses.Data.SqlProvider.SqlGenerationArgs, _
                  ByRef joinList As TableJoinList) As FilterExpression

            If leftOperand Is Nothing Then
                Throw New ArgumentNullException("leftOperand")
            End If
            If rightOperand Is Nothing Then
                Throw New ArgumentNullException("rightOperand")
            End If
            If Not bCaseSensitive Then
                ' If either column's stored values are not case sensitive, a case-insensitive
                ' request becomes case-sensitive, so no wrapper is applied on either side.
                If Not leftOperand.IsDbValuesCaseSensitive OrElse Not rightOperand.IsDbValuesCaseSensitive Then
                    bCaseSensitive = True
                End If
            End If
            Dim ClauseStr As FilterExpression
            Dim leftOperandSql As String = leftOperand.ToSQLIdentifier(leftOperandAliasInfo, generationArgs)
            Dim rightOperandSql As String = rightOperand.ToSQLIdentifier(rightOperandAliasInfo, generationArgs)

            ' Both sides go in as SQL identifiers, with the right side flagged as a column
            ' identifier so the pattern path casts it before escaping.
            ClauseStr = ToSqlClause(leftOperandSql, False, True, leftOperand.IsFullTextSearchable, clauseOperator, bCaseSensitive, rightOperandSql, False, True, DataTypes.IsDbTypeUnicodeString(leftOperand.DbDataType), generationArgs)

            If join <> BaseFilter.JoinType.None Then
                Dim joinStr As New Text.StringBuilder(100)
                ' Builds "<join keyword> <right table> <alias>"; for example, LeftOuter gives
                ' "LEFT OUTER JOIN" followed by the right column's physical table identifier.
                joinStr.Append(joinStrConversion(join))
                joinStr.Append(" ")
                joinStr.Append(rightOperand.PhysicalTableDefinition.ToSQLIdentifier(generationArgs))
                joinStr.Append(" ")

                If Not IsNothing(rightOperandAliasInfo) AndAlso Not IsNothing(rightOperandAliasInfo.CurrentTableAlias) _
                   AndAlso rightOperandAliasInfo.CurrentTableAlias.Trim() <> "" Then
                    ' The alias is the right side's table alias when set, otherwise the left
                    ' side's column alias, otherwise the left column's internal name, each encoded
                    ' as an identifier.
                    joinStr.Append(generationArgs.Encoder.EncodeIdentifier(rightOperandAliasInfo.CurrentTableAlias, DataTypes.IsDbTypeUnicodeString(rightOperand.DbDataType), generationArgs.Adapter))
                ElseIf Not IsNothing(leftOperandAliasInfo) AndAlso Not IsNothing(leftOperandAliasInfo.CurrentColumnAlias) _
                   AndAlso leftOperandAliasInfo.CurrentColumnAlias.Trim() <> "" Then
                    joinStr.Append(generationArgs.Encoder.EncodeIdentifier(leftOperandAliasInfo.CurrentColumnAlias, DataTypes.IsDbTypeUnicodeString(leftOperand.DbDataType), generationArgs.Adapter))
                Else
                    joinStr.Append(generationArgs.Encoder.EncodeIdentifier(leftOperand.InternalName, DataTypes.IsDbTypeUnicodeString(leftOperand.DbDataType), generationArgs.Adapter))
                End If

                If join = BaseFilter.JoinType.Cross Then
                    ' A cross join carries no ON condition, so the clause text is dropped; other
                    ' join types use it as their condition.
                    joinList.AddJoinStatment(joinStr.ToString, "")
                Else
                    joinList.AddJoinStatment(joinStr.ToString, ClauseStr.Expression)
                End If
                ' The condition now lives in the join, so the WHERE part gets an empty expression.
                ' joinList must not be Nothing whenever join is not None.
                ClauseStr = New FilterExpression()
            End If

            Return ClauseStr
        End Function
        ''' <summary>
        ''' Turns a ColumnValue into SQL text, then decides whether the BaseColumn overload should
        ''' treat it as a plain value to validate or as ready SQL.
        ''' </summary>
        Protected Overridable Overloads Function ToSqlClause( _
         ByVal leftOperand As BaseColumn, _
         ByVal leftOperandAliasInfo As IdentifierAliasInfo, _
         ByVal clauseOperator As ComparisonOperator, _
         ByVal bCaseSensitive As Boolean, _
         ByVal rightOperand As ColumnValue, _
         ByRef generationArgs As BaseClasses.Data.SqlProvider.SqlGenerationArgs) As FilterExpression

            Dim baseDataTable As BaseClasses.IRelationalDataAdapter
            Dim bIsSearchOperator As Boolean
            Dim encode As IAdapterSqlFragmentEncoder
            bIsSearchOperator = False

            ' Adjust for the dbDataTypes
            baseDataTable = generationArgs.Adapter
            encode = generationArgs.Encoder
            If leftOperand.IsFullTextSearchable AndAlso _
              (clauseOperator = ComparisonOperator.Contains Or _
               clauseOperator = ComparisonOperator.Not_Contains Or _
               clauseOperator = ComparisonOperator.Starts_With Or _
               clauseOperator = ComparisonOperator.Not_Starts_With) Then
                bIsSearchOperator = True
                FullTextExpression.InitStopWordList(leftOperand)
            End If

            Dim rightOperandSql As String
            Try
                If bIsSearchOperator Then
                    ' Full-text terms only have their single quotes doubled and get no surrounding
                    ' quotes.
                    rightOperandSql = rightOperand.ToString.Replace("'", "''")

                ElseIf clauseOperator = ComparisonOperator.Like_ OrElse clauseOperator = ComparisonOperator.Not_Like Then
                    rightOperandSql = rightOperand.ToString()
                    ' if the value has single quotes at the beginning, remove...
                    While rightOperandSql.StartsWith("'")
                        If rightOperandSql.Length > 0 Then
                            rightOperandSql = rightOperandSql.Substring(1)
                        Else
                            Exit While
                        End If
                    End While
                    While rightOperandSql.EndsWith("'")
                        If rightOperandSql.Length > 0 Then
                            rightOperandSql = rightOperandSql.Substring(0, rightOperandSql.Length - 1)
                        Else
                            Exit While
                        End If
                    End While
                    ' Like values lose their outer quotes, then doubled quotes are collapsed
                    ' before all quotes are doubled, so text that is already escaped is not
                    ' escaped twice: "O''Brien" and "O'Brien" both become "'O''Brien'".
                    rightOperandSql = "'" + rightOperandSql.ToString().Replace("''", "'").Replace("'", "''") + "'"

                Else
                    ' Other operators use the column's own database formatting of the value.
                    rightOperandSql = leftOperand.ToDatabaseString(rightOperand, generationArgs)
                End If

            Catch ex As System.Exception
                ' If formatting throws, the value's text is used in single quotes with its inner
                ' quotes doubled.
                rightOperandSql = "'" + rightOperand.ToString().Replace("'", "''") + "'"
            End Try

            Dim encodedString As String = ""
            ' Like operators leave encodedString empty, so their prepared text is compared with
            ' the encoding of an empty string.
            If Not IsNothing(rightOperand) AndAlso clauseOperator <> ComparisonOperator.Like_ AndAlso clauseOperator <> ComparisonOperator.Not_Like Then
                encodedString = rightOperand.ToString()
            End If
            ' When the prepared text equals a plain encoding of the raw value, the raw text is
            ' passed with encoding on, so the BaseColumn overload validates and size-checks it;
            ' otherwise the prepared SQL is passed with encoding off.
            If rightOperandSql = encode.Encode(encodedString, DataTypes.IsDbTypeUnicodeString(leftOperand.DbDataType), baseDataTable) Then
                Return ToSqlClause(leftOperand, leftOperandAliasInfo, clauseOperator, bCaseSensitive, encodedString, True, generationArgs)
            Else
                Return ToSqlClause(leftOperand, leftOperandAliasInfo, clauseOperator, bCaseSensitive, rightOperandSql, False, generationArgs)
            End If

        End Function

        ''' <summary>
        ''' Foreign-key overload: a Nothing key value gives the always-false clause.
        ''' </summary>
        Protected Overridable Overloads Function ToSqlClause( _
                  ByVal leftOperand As ForeignKey, _
                  ByVal leftOperandAliasInfo As IdentifierAliasInfo, _
                  ByVal clauseOperator As ComparisonOperator, _
                  ByVal bCaseSensitive As Boolean, _
                  ByVal rightOperand As KeyValue, _
                  ByRef generationArgs As BaseClasses.Data.SqlProvider.SqlGenerationArgs) As FilterExpression

            If IsNothing(rightOperand) Then
                Return ToSqlFalseClause(generationArgs)
            End If

            Dim columns As ArrayList = New ArrayList(leftOperand.Columns.Count)
            For Each refColumn As BaseColumn In leftOperand.Columns

                ' Each foreign-key column is paired with its parent column, and the value is
                ' looked up in the key under that parent column.
                Dim lkpColumn As BaseColumn = leftOperand.GetParentColumn(refColumn)
                Dim refValue As ColumnValue = rightOperand.GetColumnValue(lkpColumn)

                Dim Join As FilterExpression = ToSqlClause(refColumn, leftOperandAliasInfo, clauseOperator, bCaseSensitive, refValue, generationArgs)
                columns.Add(Join)
            Next

            ' The per-column clauses, each built by the ColumnValue overload and so formatted and
            ' checked on its own, are combined with AND.
            Return CompoundFilter.CreateCompoundFilterExpression(columns, CompoundFilter.CompoundingOperators.And_Operator)
        End Function

        Protected Overridable Overloads Function ToSqlClause( _
                  ByVal leftOperand As PrimaryKey, _
                  ByVal leftOperandAliasInfo As IdentifierAliasInfo, _
                  ByVal clauseOperator As ComparisonOperator, _
                  ByVal bCaseSensitive As Boolean, _
                  ByVal rightOperand As KeyValue, _
                  ByRef generationArgs As BaseClasses.Data.SqlProvider.SqlGenerationArgs) As FilterExpression

            ' Primary-key overload: a Nothing key value gives the always-false clause, as for
            ' foreign keys.
            If IsNothing(rightOperand) Then
                Return ToSqlFalseClause(generationArgs)
            End If

            Dim columns As ArrayList = New ArrayList(leftOperand.Columns.Count)
            For Each leftRefColumn As BaseColumn In leftOperand.Columns
                ' The value is looked up in the key under the key column itself, with no parent
                ' mapping; the clauses are then combined with AND.
                Dim refValue As ColumnValue = rightOperand.GetColumnValue(leftRefColumn)
                Dim Join As FilterExpression = ToSqlClause(leftRefColumn, leftOperandAliasInfo, clauseOperator, bCaseSensitive, refValue, generationArgs)
                columns.Add(Join)
            Next

            Return CompoundFilter.CreateCompoundFilterExpression(columns, CompoundFilter.CompoundingOperators.And_Operator)
        End Function

#Region "Support for Filter Groups"
        ''' <summary>
        ''' Copies the filter by writing it to XML under the element name "IS" and reading it back.
        ''' The copy therefore holds only what the subclass's SerializeToXml writes, and
        ''' FilterChanged handlers are not carried over.
        ''' </summary>
        Public Function Clone() As Object Implements System.ICloneable.Clone
            Return DeSerializeFromXml(Me.SerializeToXml("IS").OuterXml)
        End Function

        ''' <summary>
        ''' Parses the string, reads the FilTyp attribute and passes the whole element's XML to the
        ''' matching subclass parser.
        ''' </summary>
        Public Shared Function DeSerializeFromXml(ByVal myElementStr As String) As BaseFilter
            Dim myElement As System.Xml.XmlElement
            myElement = XmlDataObjectDefinition.MakeXmlElementFromString(myElementStr)
            Dim myType As String = myElement.GetAttribute(IML_ATTRIBUTE_FILTER_TYPE)

            Select Case myType
                Case FILTER_TYPE_COMPOUND
                    ' Each subclass parser takes a string, so the parsed element is turned back
                    ' into text and parsed a second time.
                    Return CompoundFilter.DeSerializeFromXml(myElement.OuterXml)
                Case FILTER_TYPE_COLUMN_VALUE
                    Return ColumnValueFilter.DeSerializeFromXml(myElement.OuterXml)
                Case FILTER_TYPE_DRILL_DOWN
                    Return DrillDownFilter.DeSerializeFromXml(myElement.OuterXml)
                Case FILTER_TYPE_SQL
                    Return SqlFilter.DeSerializeFromXml(myElement.OuterXml)
                Case FILTER_TYPE_SEARCH
                    Return SearchFilter.DeSerializeFromXml(myElement.OuterXml)
                Case FILTER_TYPE_FOREIGN_KEY_VALUE
                    Return ForeignKeyValueFilter.DeSerializeFromXml(myElement.OuterXml)
                Case FILTER_TYPE_PRIMARY_KEY_VALUE
                    Return PrimaryKeyValueFilter.DeSerializeFromXml(myElement.OuterXml)
                Case FILTER_TYPE_NOT
                    Return NotFilter.DeSerializeFromXml(myElement.OuterXml)
                Case FILTER_TYPE_SIGNED_ID_USER
                    Return SignedInUserFilter.DeSerializeFromXml(myElement.OuterXml)
                Case FILTER_TYPE_COLUMN_JOIN
                    Return ColumnJoinFilter.DeSerializeFromXml(myElement.OuterXml)
                Case FILTER_TYPE_PARAMETER_VALUE
                    Return ParameterValueFilter.DeSerializeFromXml(myElement.OuterXml)
                Case Else
                    ' An unknown tag, or an element without the attribute, throws
                    ' ArgumentOutOfRangeException carrying the input string.
                    Throw New ArgumentOutOfRangeException("myElementStr", myElementStr, Nothing)
            End Select
        End Function

        Friend Property IgnoreGlobalWhereClause() As Boolean
            Get
                Return _IgnoreGlobalWhereClause
            End Get
            Set(ByVal Value As Boolean)
                _IgnoreGlobalWhereClause = Value
            End Set
        End Property
        Private _IgnoreGlobalWhereClause As Boolean = False
#End Region

        ''' <summary>
        ''' Nothing means "no filter": if either argument is Nothing the other is returned as it is,
        ''' two Nothings give Nothing, and only two real filters produce a new CompoundFilter.
        ''' </summary>
        Public Shared Function CombineFilters(ByVal op As CompoundFilter.CompoundingOperators, ByVal f1 As BaseFilter, ByVal f2 As BaseFilter) As BaseFilter
            If IsNothing(f1) Then Return f2
            If IsNothing(f2) Then Return f1

            Return New CompoundFilter(op, f1, f2)
        End Function

        ' create a filter based on user Id
        Public Shared Function CreateUserIdFilter(ByVal userTable As BaseClasses.IUserTable, ByVal userId As String) As ColumnValueFilter

            ' if there is no user specified, then return nothing
            If IsNothing(userId) Then
                ' Only Nothing skips the filter; an empty id still builds an equality filter.
                Return Nothing
            End If

            ' Equality filter on the table's UserIdColumn with the id as its value.
            Dim userIdFilter As New ColumnValueFilter(userTable.UserIdColumn, userId, ComparisonOperator.EqualsTo, False)

            Return userIdFilter
        End Function

        ' create a filter based on user field
        Public Shared Function CreateUserNameFilter(ByVal userTable As BaseClasses.IUserIdentityTable, ByVal userName As String) As ColumnValueFilter

            ' if there is no user specified, then return nothing
            If IsNothing(userName) Then
                ' As with the id filter, only Nothing yields no filter.
                Return Nothing
            End If

            Dim userNameFilter As New ColumnValueFilter(userTable.UserNameColumn, userName, ComparisonOperator.EqualsTo, False)

            Return userNameFilter
        End Function

        ' create a filter based on password field
        Public Shared Function CreateUserPasswordFilter(ByVal userTable As BaseClasses.IUserIdentityTable, ByVal userPassword As String) As ColumnValueFilter

            ' if there is no password specified, then return nothing
            If IsNothing(userPassword) Then
                Return Nothing
            End If

            ' Equality filter on the table's UserPasswordColumn, built like the name filter.
            Dim passwordFilter As New ColumnValueFilter(userTable.UserPasswordColumn, userPassword, ComparisonOperator.EqualsTo, False)

            Return passwordFilter
        End Function

        ' create an authentication filter based on username and password
        Public Shared Function CreateUserAuthenticationFilter(ByVal userTable As BaseClasses.IUserIdentityTable, ByVal userName As String, ByVal userPassword As String) As BaseFilter

            ' Either part may be Nothing. CombineFilters then returns the other part alone, and
            ' with both missing the result is Nothing.
            Dim userNameFilter As BaseFilter = CreateUserNameFilter(userTable, userName)
            Dim passwordFilter As BaseFilter = CreateUserPasswordFilter(userTable, userPassword)

            Return CombineFilters(CompoundFilter.CompoundingOperators.And_Operator, userNameFilter, passwordFilter)

        End Function
    End Class

End Namespace
