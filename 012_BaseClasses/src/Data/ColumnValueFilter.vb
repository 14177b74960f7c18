' Models a filter that compares one column, with optional alias information, against a value held
' as a string. ToSql first calls Resolve. When foreign-key expansion applies, Resolve replaces the
' filter with an OR compound: a left-outer join to the parent column plus one value filter per
' display column, and ToSql renders that compound instead. Otherwise ToSql turns the string into a
' ColumnValue, either parsed by the column or kept raw for text-matching operators, and passes it
' to ToSqlClause. SerializeToXml and DeSerializeFromXml round-trip the same fields through named
' child elements.
Imports System.Xml
Imports BaseClasses.Utils

Namespace Data

    ''' <summary>
    ''' Represents a column-value comparison expression.
    ''' </summary>
    <Serializable()> _
    Public Class ColumnValueFilter
        Inherits BaseFilter
        ' Compose bpi expression for: table.[key] in (.... subquery table. fk relationship ...)

        Public Const IML_TAG_EXPAND_FOREIGN_KEY As String = "ExpFK"

        ''' <summary>
        ''' Defaults are equality, case-insensitive matching and no foreign-key expansion; the other
        ''' constructors overwrite these through property setters.
        ''' </summary>
        Public Sub New()
            MyBase.New()

            'By default we set the operator to EqualsTo
            _ComparisonOperator = BaseFilter.ComparisonOperator.EqualsTo
            _IsCaseSensitive = False
            _ExpandForeignKey = False
        End Sub

        Public Sub New(ByVal col As BaseColumn, ByVal val As String, ByVal op As BaseFilter.ComparisonOperator, ByVal bExpandForeignKeyCol As Boolean)
            ' Nothing is cast to IdentifierAliasInfo so overload resolution picks the alias-info
            ' constructor rather than the obsolete string one; the filter starts with no
            ' AliasInfo.
            Me.New(col, val, op, bExpandForeignKeyCol, CType(Nothing, IdentifierAliasInfo))
        End Sub

        <Obsolete("This constructor will be removed from future versions. Use an overloaded version instead.", False)>
        Public Sub New(ByVal col As BaseColumn, ByVal val As String, ByVal op As BaseFilter.ComparisonOperator, ByVal bExpandForeignKeyCol As Boolean, ByVal columnTableAlias As String)
            ' A Nothing alias string leaves AliasInfo unset; any other string is wrapped in an
            ' IdentifierAliasInfo with Nothing as its second argument.
            Me.New(col, val, op, bExpandForeignKeyCol, CType(Nothing, IdentifierAliasInfo))
            If Not IsNothing(columnTableAlias) Then
                Me.AliasInfo = New IdentifierAliasInfo(columnTableAlias, Nothing)
            End If
        End Sub

        Public Sub New(ByVal col As BaseColumn, ByVal val As String, ByVal op As BaseFilter.ComparisonOperator, ByVal bExpandForeignKeyCol As Boolean, ByVal aliasInfo As IdentifierAliasInfo)
            Me.New()

            ' Assigned through properties so the ClobColumn check and change notifications apply;
            ' aliasInfo may be Nothing.
            Me.Column = col
            Me.ColumnValue = val
            Me.FilterOperator = op
            Me.ExpandForeignKey = bExpandForeignKeyCol
            Me.AliasInfo = aliasInfo
        End Sub

        Public Sub New(ByVal col As BaseColumn, ByVal val As String)
            ' Shorthand for an equality comparison with no foreign-key expansion.
            Me.New(col, val, BaseFilter.ComparisonOperator.EqualsTo, False)
        End Sub

        Public Sub New(ByVal col As BaseColumn, ByVal val As String, ByVal bExpandForeignKeyCol As Boolean)
            Me.New(col, val, BaseFilter.ComparisonOperator.EqualsTo, bExpandForeignKeyCol)
        End Sub

#Region "Exposed Properties"

        ' The comparison operator
        Private _ComparisonOperator As ComparisonOperator

        ' The column
        Private _Column As BaseColumn
        ''' <summary>
        ''' The column used in the filter expression.
        ''' </summary>
        Public Property [Column]() As BaseColumn
            Get
                Return Me._Column
            End Get
            Set(ByVal value As BaseColumn)

                ' Rejects columns whose type derives from ClobColumn. Otherwise it raises
                ' FilterChanged only on a change by Equals, or on any assignment while no column
                ' is stored.
                If (Not IsNothing(value)) Then
                    'Check to see if the column is of type Clob. If so throw an error
                    If value.GetType().IsSubclassOf(GetType(ClobColumn)) Then
                        Throw New ArgumentOutOfRangeException("value", value, Nothing)
                    End If
                End If

                If IsNothing(Me._Column) OrElse Not Me._Column.Equals(value) Then
                    Me._Column = value
                    Me.RaiseFilterChanged()
                End If
            End Set
        End Property

        'The Alias info for Column
        Private _AliasInfo As IdentifierAliasInfo
        ''' <summary>
        ''' The Alias information attached to the column.
        ''' </summary>
        Public Property [AliasInfo]() As IdentifierAliasInfo
            Get
                Return Me._AliasInfo
            End Get
            Set(ByVal value As IdentifierAliasInfo)
                ' No event when old and new are both Nothing or the stored object Equals the new
                ' one; all other assignments, clearing included, raise FilterChanged.
                If IsNothing(Me._AliasInfo) AndAlso IsNothing(value) Then
                    ' No change
                    Return
                End If
                If ((Not Me._AliasInfo Is Nothing AndAlso Not value Is Nothing) AndAlso Me._AliasInfo.Equals(value)) Then
                    ' No change
                    Return
                End If
                Me._AliasInfo = value
                Me.RaiseFilterChanged()
            End Set
        End Property

        ' The column value
        Private _ColumnValue As String
        ''' <summary>
        ''' The value used for the column data.
        ''' </summary>
        Public Property [ColumnValue]() As String
            Get
                Return Me._ColumnValue
            End Get
            Set(ByVal value As String)
                ' String.Equals treats two Nothing values as equal but Nothing and an empty string
                ' as different, so switching between those two raises FilterChanged.
                If Not String.Equals(Me._ColumnValue, value) Then
                    Me._ColumnValue = value
                    Me.RaiseFilterChanged()
                End If
            End Set
        End Property

        ' Expand Foreign Key
        Private _ExpandForeignKey As Boolean

        ''' <summary>
        ''' The comparison operator
        ''' </summary>
        Public Property [FilterOperator]() As ComparisonOperator
            Get
                Return Me._ComparisonOperator
            End Get

            Set(ByVal value As ComparisonOperator)
                If Me._ComparisonOperator <> value Then
                    Me._ComparisonOperator = value
                    Me.RaiseFilterChanged()
                End If
            End Set
        End Property

        ' Case sensitive stuff
        Private _IsCaseSensitive As Boolean

        ''' <summary>
        ''' Gets or sets a boolean that enables or disables the compare case sensitivity
        ''' </summary>
        Public Property [IsCaseSensitive]() As Boolean
            Get
                Return Me._IsCaseSensitive
            End Get
            Set(ByVal value As Boolean)
                If (_IsCaseSensitive <> value) Then
                    _IsCaseSensitive = value
                    RaiseFilterChanged()
                End If

            End Set
        End Property

        ''' <summary>
        ''' Used to expand the foreign key filter
        ''' </summary>
        Public Property [ExpandForeignKey]() As Boolean
            Get
                Return Me._ExpandForeignKey

            End Get
            Set(ByVal value As Boolean)
                ' Unlike the other setters, this one raises no FilterChanged.
                Me._ExpandForeignKey = value
            End Set
        End Property

#End Region

#Region " Friend Methods "

        Protected Friend Overrides Function ToSql(ByVal generationArgs As BaseClasses.Data.SqlProvider.SqlGenerationArgs, ByRef joinList As TableJoinList) As FilterExpression
            ' Disabled filters yield an empty FilterExpression.
            If Not Me.Enabled Then
                Return New FilterExpression()
            End If

            Dim columnValObject As ColumnValue
            ' When Resolve expands a lookup, the returned CompoundFilter is rendered instead,
            ' including the join it carries.
            Dim resolvedFilter As BaseFilter = Me.Resolve()

            If resolvedFilter IsNot Me Then
                Return resolvedFilter.ToSql(generationArgs, joinList)
            Else
                ' If the column is search able through Full Text Indexing,
                ' Then replace the parameterized clause with 
                ' value specified by the user so that the Full Text string
                ' is not appended with "'" like below:
                ' Select PK,lastname,firstname,emailaddress,address1,city,state,zipcode,phonenumber,dateofbirth,ssn,homecontainspassword,homecontainstext,resumecontainspassword,resumecontainstext from Employees T Where FREETEXT(resume, '(Marketing Manager)')

                Try
                    ' The raw string is kept unparsed in two cases: a full-text searchable column
                    ' under Contains, Not_Contains, Starts_With or Not_Starts_With, or Like_ and
                    ' Not_Like on any column. Every other case goes through Column.ParseValue. The
                    ' Integer flag is combined with Booleans by Or, and any nonzero result counts
                    ' as True.
                    Dim bIsFullTextIndex As Integer = If((Me.Column.IsFullTextSearchable AndAlso (Me.FilterOperator = BaseFilter.ComparisonOperator.Contains _
                                                                                                  Or Me.FilterOperator = BaseFilter.ComparisonOperator.Not_Contains _
                                                                                                  Or Me.FilterOperator = BaseFilter.ComparisonOperator.Starts_With _
                                                                                                  Or Me.FilterOperator = BaseFilter.ComparisonOperator.Not_Starts_With)), 1, 0)
                    If ((bIsFullTextIndex Or Me.FilterOperator = BaseFilter.ComparisonOperator.Like_ Or Me.FilterOperator = BaseFilter.ComparisonOperator.Not_Like)) Then

                        columnValObject = New ColumnValue(Me.ColumnValue)
                    Else
                        columnValObject = Me.Column.ParseValue(Me.ColumnValue)
                    End If
                Catch ex As Exception
                    ' The ColumnValue cannot be parsed. 
                    ' We may be dealing with a lookup display as value column.
                    ' So create a value and try setting it.
                    If _
                        Me.Column.DbDataSystemType <> TypeCode.DateTime _
                        AndAlso Me.FilterOperator <> BaseFilter.ComparisonOperator.Starts_With _
                        AndAlso Me.FilterOperator <> BaseFilter.ComparisonOperator.Contains _
                        AndAlso Me.FilterOperator <> BaseFilter.ComparisonOperator.Ends_With _
                        AndAlso Me.FilterOperator <> BaseFilter.ComparisonOperator.Not_Starts_With _
                        AndAlso Me.FilterOperator <> BaseFilter.ComparisonOperator.Not_Contains _
                        AndAlso Me.FilterOperator <> BaseFilter.ComparisonOperator.Not_Ends_With _
                        AndAlso Me.FilterOperator <> BaseFilter.ComparisonOperator.Like_ _
                        AndAlso Me.FilterOperator <> BaseFilter.ComparisonOperator.Not_Like Then
                        ' A parse failure is rethrown only when the column is not DateTime and the
                        ' operator is none of the eight text-matching operators; otherwise the raw
                        ' string is used. Example: an integer column with EqualsTo and value abc
                        ' rethrows. The same value under Contains falls through to a raw
                        ' ColumnValue, as does unparseable text on a DateTime column.
                        Throw ex
                    End If
                    ' This is like a foreign key not equaling a non primary key field and we get strings and numbers etc.
                    columnValObject = New ColumnValue(Me.ColumnValue)
                End Try

                Return Me.ToSqlClause(Me.Column, Me.AliasInfo, Me.FilterOperator, Me.IsCaseSensitive, columnValObject, generationArgs)
            End If
        End Function

        Protected Friend Overrides Function Resolve() As BaseFilter
            ' Returns the filter unchanged when it is already resolved, disabled, not set to
            ' expand, or its column is not ApplyDisplayAs. The Or operators evaluate every
            ' operand, so Column is read even in those cases and must not be Nothing.
            If (Me.IsResolved() OrElse Not Me.Enabled) Or Not Me.ExpandForeignKey Or Not Me.Column.IsApplyDisplayAs Then
                Return Me
            End If

            ' Everything added below is combined with OR: the join filter plus one comparison per
            ' display column.
            Dim myCriteria As New CompoundFilter(CompoundFilter.CompoundingOperators.Or_Operator)

            ' Compose: table.[key] in (select ... 
            Dim fcdef As ForeignKey = Me.Column.TableDefinition.GetExpandableNonCompositeForeignKey(Me.Column)
            ' Only the first foreign-key column's parent is looked up, matching the non-composite
            ' key returned above.
            Dim parentColumn As BaseColumn = fcdef.GetParentColumn(CType(fcdef.Columns(0), BaseColumn))
            Dim displayColumns As BaseColumn() = fcdef.GetPrimaryKeyDisplayColumns()
            ' The parent side is addressed through this alias, which the join and every
            ' display-column filter share through one joinAliasInfo object.
            Dim tAlias As String = BaseTable.GetUniqueTableAlias(Me.Column)
            Dim joinAliasInfo As IdentifierAliasInfo = New IdentifierAliasInfo()
            joinAliasInfo.CurrentTableAlias = tAlias
            ' The join has Nothing as its first alias and tAlias as its second, so unless tAlias
            ' is blank IsJoin reports a join and the left outer mode is kept; the comparison is
            ' case-sensitive.
            Dim parentJoin As New ColumnJoinFilter(Me.Column, CType(Nothing, IdentifierAliasInfo), parentColumn, joinAliasInfo, ComparisonOperator.EqualsTo, True)
            parentJoin.JoinMode = JoinType.LeftOuter
            myCriteria.AddFilter(parentJoin)

            For Each displayCol As BaseColumn In displayColumns
                ' NOTE: joinAliasInfo has .currentColumnAlias null, 
                ' and has .currentTableAlias set to a unique table alias
                Dim applyDisplayAsFilter As New ColumnValueFilter(displayCol, Me.ColumnValue, Me.FilterOperator, False, joinAliasInfo)
                myCriteria.AddFilter(applyDisplayAsFilter)
            Next

            Return myCriteria
        End Function

        Protected Friend Overrides Function IsResolved() As Boolean
            Dim f As Boolean = True
            ' Unresolved only when expansion is requested, the column has an expandable
            ' non-composite foreign key and the column applies display-as; Resolve checks this
            ' first to decide whether to build the compound filter.
            If Me.ExpandForeignKey AndAlso Me.Column.TableDefinition.IsExpandableNonCompositeForeignKey(Me.Column) AndAlso Me.Column.IsApplyDisplayAs Then
                'If this filter is a lookup filter and should be expanded then this filter is not resolved
                f = False
            End If
            Return f
        End Function

        ''' <summary>
        ''' Returns true if the specified table is referred to by the filter.
        ''' </summary>
        ''' <param name="table"></param>
        Protected Friend Overrides Function IsFilterForTable(ByVal table As TableDefinition) As Boolean
            If (table Is Nothing) Then
                Throw New ArgumentNullException("table")
            End If

            ' Matches on the single column's table name after invariant upper-casing, so orders
            ' and ORDERS name the same table.
            If StringUtils.InvariantUCase(Me.[Column].TableDefinition.Name).Equals((StringUtils.InvariantUCase(table.Name))) Then
                Return True
            End If
            Return False

        End Function


#End Region


#Region "DeSerializeFromXml"

        ''' <summary>
        ''' Restores a column filter to its previous state. See the <see cref="BaseFilter.SerializeToXml" />  for more info.
        ''' </summary>
        ''' <param name="myElementStr"></param>
        Public Overloads Shared Function DeSerializeFromXml(ByVal myElementStr As String) As ColumnValueFilter
            Dim myElement As XmlElement
            myElement = XmlDataObjectDefinition.MakeXmlElementFromString(myElementStr)

            ' Reads the single column from the Col child and each scalar from its named element;
            ' the enabled attribute and the ExpFK text go through CBool.
            Dim col As BaseColumn = XmlDataObjectDefinition.DeserializeColumnFromXmlElement(myElement("Col"))
            Dim colAlias As String = XmlDataObjectDefinition.DeserializeElementNode(myElement, IML_TAG_COLUMN_ALIAS)
            Dim tableAlias As String = XmlDataObjectDefinition.DeserializeElementNode(myElement, IML_TAG_COLUMN_TABLE_ALIAS)
            Dim colVal As String = XmlDataObjectDefinition.DeserializeElementNode(myElement, "ColVal")
            Dim isEnabled As Boolean = CBool(myElement.GetAttribute("enabled"))
            Dim bExpandFK As Boolean = CBool(XmlDataObjectDefinition.DeserializeElementNode(myElement, IML_TAG_EXPAND_FOREIGN_KEY))
            Dim Op As String = XmlDataObjectDefinition.DeserializeElementNode(myElement, IML_TAG_OPERATOR)
            Dim caseSensitive As String = XmlDataObjectDefinition.DeserializeElementNode(myElement, IML_TAG_CASE_SENSITIVE)

            ' Starts from the two-argument constructor with equality and no expansion, then
            ' overwrites its fields. Expansion, enabled and operator are written straight to
            ' fields, so only the AliasInfo and IsCaseSensitive assignments can raise
            ' FilterChanged.
            Dim colFilter As New ColumnValueFilter(col, colVal)
            ' An alias object is always attached, even when both stored alias strings are empty.
            Dim colAliasInfo As New IdentifierAliasInfo()
            colAliasInfo.CurrentColumnAlias = colAlias
            colAliasInfo.CurrentTableAlias = tableAlias
            colFilter.AliasInfo = colAliasInfo
            colFilter._ExpandForeignKey = bExpandFK
            colFilter._Enabled = isEnabled
            ' The operator text must be a ComparisonOperator name, otherwise Enum.Parse throws.
            colFilter._ComparisonOperator = CType([Enum].Parse(GetType(ComparisonOperator), Op), ComparisonOperator)
            ' Added this for back compatability
            If Not caseSensitive Is Nothing AndAlso Not caseSensitive.Trim() = "" Then
                ' A Nothing or blank value skips this and keeps the constructor's case-insensitive
                ' default.
                colFilter.IsCaseSensitive = Boolean.Parse(caseSensitive)
            End If

            Return colFilter
        End Function

#End Region

#Region "SerializeToXml"

        ''' <summary>
        ''' See the <see cref="BaseColumn.SerializeToXml" /> 
        ''' </summary>
        ''' <param name="name"></param>
        Public Overrides Function SerializeToXml(ByVal name As String) As XmlElement
            Dim myElement As XmlElement
            Dim colElement As XmlElement
            Dim aliasElement As XmlElement
            Dim aliasTableElement As XmlElement
            Dim colValElement As XmlElement
            Dim expandFkElement As XmlElement
            Dim operatorElement As XmlElement
            Dim caseSensitivElement As XmlElement

            myElement = XmlDataObjectDefinition.MakeXmlElementNode(name)
            myElement.SetAttribute(IML_ATTRIBUTE_FILTER_TYPE, FILTER_TYPE_COLUMN_VALUE)
            ' The enabled flag here and the expansion flag below are written with CStr so the
            ' CBool calls in DeSerializeFromXml read them back.
            myElement.SetAttribute("enabled", CStr(Me._Enabled))

            Dim colAlias As String = ""
            Dim tableAlias As String = ""
            ' Without AliasInfo both alias elements are still written, holding empty strings.
            If Not Me.AliasInfo Is Nothing Then
                colAlias = Me.AliasInfo.CurrentColumnAlias
                tableAlias = Me.AliasInfo.CurrentTableAlias
            End If

            ' Column, aliases, value, expansion flag, operator and case flag each get a named
            ' child element, the names DeSerializeFromXml looks up.
            colElement = XmlDataObjectDefinition.SerializeColumnToXmlElement(Me._Column)

            aliasElement = XmlDataObjectDefinition.MakeXmlElementNode(IML_TAG_COLUMN_ALIAS, colAlias)
            aliasTableElement = XmlDataObjectDefinition.MakeXmlElementNode(IML_TAG_COLUMN_TABLE_ALIAS, tableAlias)
            colValElement = XmlDataObjectDefinition.MakeXmlElementNode("ColVal", Me._ColumnValue)
            expandFkElement = XmlDataObjectDefinition.MakeXmlElementNode(IML_TAG_EXPAND_FOREIGN_KEY, CStr(Me._ExpandForeignKey))
            operatorElement = XmlDataObjectDefinition.MakeXmlElementNode(IML_TAG_OPERATOR, Me._ComparisonOperator.ToString())

            caseSensitivElement = XmlDataObjectDefinition.MakeXmlElementNode(IML_TAG_CASE_SENSITIVE, Me.IsCaseSensitive.ToString())

            myElement.AppendChild(colElement)
            myElement.AppendChild(aliasElement)
            myElement.AppendChild(aliasTableElement)
            myElement.AppendChild(colValElement)
            myElement.AppendChild(expandFkElement)
            myElement.AppendChild(operatorElement)
            myElement.AppendChild(caseSensitivElement)
            Return myElement
        End Function

#End Region

        ''' <summary>
        ''' This is called when the column filter is attached to a SearchCriteria, so that any alias' can be set.
        ''' </summary>
        ''' <param name="tableALias">The Alias to be set</param>
        Protected Friend Overrides Sub SetTableAlias(ByVal tableALias As String)
            ' Only the single column's alias is updated. An existing alias object is changed in
            ' place without raising FilterChanged, while a new one goes through the setter, which
            ' raises it.
            If Not Me.AliasInfo Is Nothing Then
                Me.AliasInfo.CurrentTableAlias = tableALias
            Else
                ' Create new alias object.
                Me.AliasInfo = New IdentifierAliasInfo
                Me.AliasInfo.CurrentTableAlias = tableALias
            End If
        End Sub

    End Class
End Namespace
