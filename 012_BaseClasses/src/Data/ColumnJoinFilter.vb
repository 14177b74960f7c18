' Models a filter that compares one column with a second column, each with its own alias
' information. It can act either as an ANSI join condition or as a same-table comparison. Property
' setters raise FilterChanged only on a real change and reject columns whose type derives from
' ClobColumn. ToSql passes both columns, both aliases, the operator, the case flag and an
' effective join type to ToSqlClause, using JoinType.None when IsJoin finds both table aliases
' equal. SerializeToXml and DeSerializeFromXml write and read the same element names, and
' SetTableAlias puts one alias on both sides.
Imports System.Xml
Imports BaseClasses.Utils

Namespace Data
    ''' <summary>
    ''' Represents a column-column comparison expression.
    ''' </summary>
    <Serializable()> _
    Public Class ColumnJoinFilter
        Inherits BaseFilter

        ''' <summary>
        ''' Element names for the second column's column alias and table alias and for the join
        ''' mode, written by SerializeToXml and read back by DeSerializeFromXml.
        ''' </summary>
        Public Const IML_TAG_COLUMN_ALIAS_2 As String = "Ca2"
        Public Const IML_TAG_COLUMN_TABLE_ALIAS_2 As String = "Cta2"
        Public Const IML_TAG_JOIN_MODE As String = "JM"

#Region " Constructors "

        ''' <summary>
        ''' Defaults give an inner-join, case-insensitive equality test; the other constructors
        ''' start from here and then overwrite these values through the property setters.
        ''' </summary>
        Public Sub New()
            MyBase.New()

            _ComparisonOperator = ComparisonOperator.EqualsTo
            _JoinMode = JoinType.Inner
            _IsCaseSensitive = False
        End Sub

        <Obsolete("This constructor will be removed from future versions. Use an overloaded version instead.", False)>
        Public Sub New(ByVal column As BaseColumn, ByVal columnTableAlias As String, ByVal column2 As BaseColumn, ByVal column2TableAlias As String, ByVal op As ComparisonOperator, ByVal bIsCaseSensitive As Boolean)
            ' Wraps each plain table alias string in an IdentifierAliasInfo with Nothing as its
            ' second argument, then delegates to the alias-info overload.
            Me.New(column, New IdentifierAliasInfo(columnTableAlias, Nothing), column2, New IdentifierAliasInfo(column2TableAlias, Nothing), op, bIsCaseSensitive)
        End Sub

        Public Sub New(ByVal column As BaseColumn, ByVal aliasInfo As IdentifierAliasInfo, ByVal column2 As BaseColumn, ByVal aliasInfo2 As IdentifierAliasInfo, ByVal op As ComparisonOperator, ByVal bIsCaseSensitive As Boolean)
            ' Assigning through the properties applies the ClobColumn check and the change
            ' notifications instead of writing the fields directly.
            Me.New()

            Me.Column = column
            Me.AliasInfo = aliasInfo
            Me.Column2 = column2
            Me.AliasInfo2 = aliasInfo2
            Me.FilterOperator = op
            Me.IsCaseSensitive = bIsCaseSensitive
        End Sub

        Public Sub New(ByVal column As BaseColumn, ByVal column2 As BaseColumn, ByVal op As ComparisonOperator, ByVal bIsCaseSensitive As Boolean)
            Me.New()

            Me.Column = column
            ' Each side's alias comes from its column's TableDefinition.TableAliasName, so neither
            ' column may be Nothing. When both columns share one table definition the aliases
            ' match, and IsJoin later treats the filter as a plain comparison.
            Me.AliasInfo = New IdentifierAliasInfo(column.TableDefinition.TableAliasName, Nothing)
            Me.Column2 = column2
            Me.AliasInfo2 = New IdentifierAliasInfo(column2.TableDefinition.TableAliasName, Nothing)
            Me.FilterOperator = op
            Me.IsCaseSensitive = bIsCaseSensitive
        End Sub

        Public Sub New(ByVal column As BaseColumn, ByVal column2 As BaseColumn, ByVal op As ComparisonOperator, ByVal bIsCaseSensitive As Boolean, ByVal joinMode As JoinType)
            Me.New()

            Me.Column = column
            Me.AliasInfo = New IdentifierAliasInfo(column.TableDefinition.TableAliasName, Nothing)
            Me.Column2 = column2
            Me.AliasInfo2 = New IdentifierAliasInfo(column2.TableDefinition.TableAliasName, Nothing)
            Me.FilterOperator = op
            Me.IsCaseSensitive = bIsCaseSensitive
            ' A JoinType argument is a value type and never Nothing, so the supplied mode always
            ' replaces the Inner default.
            If Not IsNothing(joinMode) Then
                Me.JoinMode = joinMode
            End If
        End Sub

#End Region

#Region "Exposed Properties"

        ' The comparison operator
        Private _ComparisonOperator As ComparisonOperator


        ''' <summary>
        ''' The column used in the filter expression.
        ''' </summary>
        Public Property [Column]() As BaseColumn
            Get
                Return Me._Column
            End Get
            Set(ByVal value As BaseColumn)

                ' Rejects any column whose runtime type derives from ClobColumn; IsSubclassOf is
                ' false for ClobColumn itself, so only derived types are refused.
                If (Not IsNothing(value)) Then
                    'Check to see if the column is of type Clob. If so throw an error
                    If value.GetType().IsSubclassOf(GetType(ClobColumn)) Then
                        Throw New ArgumentOutOfRangeException("value", value, Nothing)
                    End If
                End If

                ' Raises FilterChanged when the new column differs by Equals. While no column is
                ' stored yet, any assignment raises it, even Nothing.
                If IsNothing(Me._Column) OrElse Not Me._Column.Equals(value) Then
                    Me._Column = value
                    Me.RaiseFilterChanged()
                End If
            End Set
        End Property
        ' The column
        Private _Column As BaseColumn

        ''' <summary>
        ''' The Alias information attached to the column.
        ''' </summary>
        Public Property [AliasInfo]() As IdentifierAliasInfo
            Get
                Return Me._AliasInfo
            End Get
            Set(ByVal value As IdentifierAliasInfo)
                ' No event is raised when old and new are both Nothing, or when the stored object
                ' Equals the new one. Every other assignment, clearing to Nothing included, stores
                ' the value and raises FilterChanged.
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
        ' The Alias info for the column
        Private _AliasInfo As IdentifierAliasInfo

        ''' <summary>
        ''' The 2nd column used in the filter expression.
        ''' </summary>
        Public Property [Column2]() As BaseColumn
            Get
                Return Me._Column2
            End Get
            Set(ByVal value As BaseColumn)
                ' Same ClobColumn rule and change test as Column, applied to the second column.
                If (Not IsNothing(value)) Then
                    'Check to see if the column is of type Clob. If so throw an error
                    If value.GetType().IsSubclassOf(GetType(ClobColumn)) Then
                        Throw New ArgumentOutOfRangeException("value", value, Nothing)
                    End If
                End If

                If IsNothing(Me._Column2) OrElse Not Me._Column2.Equals(value) Then
                    Me._Column2 = value
                    Me.RaiseFilterChanged()
                End If
            End Set
        End Property
        ' The 2nd column in the expression
        Private _Column2 As BaseColumn

        ''' <summary>
        ''' The Alias information attached to the column.
        ''' </summary>
        Public Property [AliasInfo2]() As IdentifierAliasInfo
            Get
                Return Me._AliasInfo2
            End Get
            Set(ByVal value As IdentifierAliasInfo)
                ' Same no-change rules as AliasInfo, applied to the second column's alias.
                If IsNothing(Me._AliasInfo2) AndAlso IsNothing(value) Then
                    ' No change
                    Return
                End If
                If ((Not Me._AliasInfo2 Is Nothing AndAlso Not value Is Nothing) AndAlso Me._AliasInfo2.Equals(value)) Then
                    ' No change
                    Return
                End If
                Me._AliasInfo2 = value
                Me.RaiseFilterChanged()
            End Set
        End Property
        ' The Alias info for the column
        Private _AliasInfo2 As IdentifierAliasInfo

        ''' <summary>
        ''' The comparison operator
        ''' </summary>
        Public Property [FilterOperator]() As ComparisonOperator
            Get
                Return Me._ComparisonOperator
            End Get
            Set(ByVal value As ComparisonOperator)
                ' Only a real change of operator raises FilterChanged; the same pattern guards
                ' JoinMode and IsCaseSensitive below.
                If Me._ComparisonOperator <> value Then
                    Me._ComparisonOperator = value
                    Me.RaiseFilterChanged()
                End If
            End Set
        End Property

        ' Join Mode (ANSI Join)
        Private _JoinMode As JoinType

        ''' <summary>
        ''' The join mode used to join the columns
        ''' </summary>
        Public Property [JoinMode]() As JoinType
            Get
                Return Me._JoinMode
            End Get
            Set(ByVal value As JoinType)
                ' The stored join mode is ignored by ToSql whenever IsJoin is false, which passes
                ' JoinType.None instead.
                If Me._JoinMode <> value Then
                    Me._JoinMode = value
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


#End Region

#Region " Friend Methods "

        Protected Friend Overrides Function ToSql(ByVal generationArgs As BaseClasses.Data.SqlProvider.SqlGenerationArgs, ByRef joinList As TableJoinList) As FilterExpression
            ' A disabled filter returns an empty FilterExpression before touching joinList.
            If Not Me.Enabled Then
                Return New FilterExpression()
            End If

            ' Resolve in this class returns Me, so the delegating branch is reached only when a
            ' derived class resolves to a different filter.
            Dim resolvedFilter As ColumnJoinFilter = CType(Me.Resolve(), ColumnJoinFilter)
            If resolvedFilter IsNot Me Then
                Return resolvedFilter.ToSql(generationArgs, joinList)
            Else
                Dim effectiveJoinType As JoinType = resolvedFilter.JoinMode
                ' Equal table aliases on both sides mean a comparison inside one table, so
                ' JoinType.None is passed. For example, aliases T and T1 keep JoinMode, while T
                ' and T give None.
                If Not IsJoin() Then
                    effectiveJoinType = JoinType.None
                End If
                Return resolvedFilter.ToSqlClause(resolvedFilter.Column, resolvedFilter.AliasInfo, resolvedFilter.FilterOperator, resolvedFilter.IsCaseSensitive, resolvedFilter.Column2, resolvedFilter.AliasInfo2, effectiveJoinType, generationArgs, joinList)
            End If
        End Function

        ''' <summary>
        ''' Normalizes each side's CurrentTableAlias, so that a missing AliasInfo, a Nothing alias
        ''' and a blank alias all become the same empty value. It then reports a join when the two
        ''' values differ. The comparison is ordinal and case-sensitive, so t and T count as
        ''' different, while Nothing on one side and spaces on the other count as equal.
        ''' </summary>
        Protected Function IsJoin() As Boolean
            Dim s1 As String = ""
            Dim s2 As String = ""
            If (Not Me.AliasInfo Is Nothing) Then
                If (Not Me.AliasInfo.CurrentTableAlias Is Nothing) Then
                    If (Not Me.AliasInfo.CurrentTableAlias.Trim() = "") Then
                        s1 = Me.AliasInfo.CurrentTableAlias
                    End If
                End If
            End If
            If (Not Me.AliasInfo2 Is Nothing) Then
                If (Not Me.AliasInfo2.CurrentTableAlias Is Nothing) Then
                    If (Not Me.AliasInfo2.CurrentTableAlias.Trim() = "") Then
                        s2 = Me.AliasInfo2.CurrentTableAlias
                    End If
                End If
            End If
            Return Not String.Equals(s1, s2)
        End Function

        Protected Friend Overrides Function Resolve() As BaseFilter
            Return Me
        End Function

        ''' <summary>
        ''' Matches Resolve, which hands back this same instance unchanged.
        ''' </summary>
        Protected Friend Overrides Function IsResolved() As Boolean
            ' A column join filter is always resolved
            Return True
        End Function

        ''' <summary>
        ''' Returns true if the specified table is referred to by the filter.
        ''' </summary>
        ''' <param name="table"></param>
        Protected Friend Overrides Function IsFilterForTable(ByVal table As TableDefinition) As Boolean
            ' Returns True only when both columns belong to a table with this name, compared after
            ' invariant upper-casing. A join between two different tables therefore gives False
            ' for either table. For example, Orders.Id against Customers.OrderId with table Orders
            ' fails the second test.
            If (table Is Nothing) Then
                Throw New ArgumentNullException("table")
            End If

            If StringUtils.InvariantUCase(Me.[Column].TableDefinition.Name).Equals((StringUtils.InvariantUCase(table.Name))) _
                    AndAlso StringUtils.InvariantUCase(Me.[Column2].TableDefinition.Name).Equals((StringUtils.InvariantUCase(table.Name))) Then
                Return True
            End If
            Return False

        End Function


#End Region


#Region "DeSerializeFromXml"

        ''' <summary>
        ''' Restores a column filter to its previous state. See <see cref="BaseFilter.SerializeToXml" /> for more info.
        ''' </summary>
        ''' <param name="myElementStr"></param>
        Public Overloads Shared Function DeSerializeFromXml(ByVal myElementStr As String) As ColumnJoinFilter
            Dim myElement As XmlElement
            ' The element needs a Cols child listing at least two columns; index 0 becomes Column
            ' and index 1 becomes Column2, the order SerializeToXml writes them in.
            myElement = XmlDataObjectDefinition.MakeXmlElementFromString(myElementStr)

            Dim columns() As BaseColumn = XmlDataObjectDefinition.DeserializeColumnsFromXmlElement(myElement("Cols"))
            Dim col As BaseColumn = columns(0)
            Dim col2 As BaseColumn = columns(1)
            Dim colAlias As String = XmlDataObjectDefinition.DeserializeElementNode(myElement, IML_TAG_COLUMN_ALIAS)
            Dim colAlias2 As String = XmlDataObjectDefinition.DeserializeElementNode(myElement, IML_TAG_COLUMN_ALIAS_2)
            Dim columnTableAlias As String = XmlDataObjectDefinition.DeserializeElementNode(myElement, IML_TAG_COLUMN_TABLE_ALIAS)
            Dim columnTableAlias2 As String = XmlDataObjectDefinition.DeserializeElementNode(myElement, IML_TAG_COLUMN_TABLE_ALIAS_2)
            ' The enabled attribute goes through CBool, and the operator text is parsed as a
            ' ComparisonOperator name, matching the ToString output written when serializing.
            Dim isEnabled As Boolean = CBool(myElement.GetAttribute("enabled"))
            Dim Op As String = XmlDataObjectDefinition.DeserializeElementNode(myElement, IML_TAG_OPERATOR)
            Dim joinModeStr As String = XmlDataObjectDefinition.DeserializeElementNode(myElement, IML_TAG_JOIN_MODE)
            ' Unlike the join mode, the case-sensitive value has no fallback: Boolean.Parse
            ' further down throws if it is Nothing or not a True or False string.
            Dim caseSensitive As String = XmlDataObjectDefinition.DeserializeElementNode(myElement, IML_TAG_CASE_SENSITIVE)
            ' Both alias objects are always created, so the restored filter has non-Nothing
            ' AliasInfo and AliasInfo2 even when the stored aliases were empty.
            Dim colInfo As New IdentifierAliasInfo
            colInfo.CurrentColumnAlias = colAlias
            colInfo.CurrentTableAlias = columnTableAlias
            Dim colInfo2 As New IdentifierAliasInfo
            colInfo2.CurrentColumnAlias = colAlias2
            colInfo2.CurrentTableAlias = columnTableAlias2

            ' The constructor runs the property setters; _Enabled is then written straight to the
            ' field.
            Dim colFilter As New ColumnJoinFilter(col, colInfo, col2, colInfo2, CType(System.[Enum].Parse(GetType(ComparisonOperator), Op), ComparisonOperator), Boolean.Parse(caseSensitive))
            colFilter._Enabled = isEnabled


            ' we use a try catch to avoid extra steps due to IML format changes
            Try
                ' A missing or empty join mode keeps the Inner default from the parameterless
                ' constructor. A value that Enum.Parse rejects is swallowed, with the same result.
                If (Len(joinModeStr) > 0) Then
                    colFilter.JoinMode = CType(System.[Enum].Parse(GetType(JoinType), joinModeStr), JoinType)
                End If
            Catch ex As Exception

            End Try

            Return colFilter
        End Function

#End Region

#Region "SerializeToXml"

        ''' <summary>
        ''' See <see cref="BaseColumn.SerializeToXml" />.
        ''' </summary>
        ''' <param name="name"></param>
        Public Overrides Function SerializeToXml(ByVal name As String) As XmlElement
            Dim myElement As XmlElement

            ' Tags the element with the column-join filter type and the enabled flag, written with
            ' CStr so that CBool can read it back.
            myElement = XmlDataObjectDefinition.MakeXmlElementNode(name)
            myElement.SetAttribute(IML_ATTRIBUTE_FILTER_TYPE, FILTER_TYPE_COLUMN_JOIN)
            myElement.SetAttribute("enabled", CStr(Me._Enabled))

            ' A two-slot array: index 0 is Column and index 1 is Column2, the positions
            ' DeSerializeFromXml reads.
            Dim columns(1) As BaseColumn
            columns(0) = Me._Column
            columns(1) = Me._Column2

            Dim colsElem As XmlElement = XmlDataObjectDefinition.SerializeColumnsToXmlElement(columns)
            Dim colAlias As String = ""
            Dim tblAlias As String = ""
            ' Without AliasInfo the alias elements are still written, holding empty strings, so
            ' the reader always finds them.
            If Not Me.AliasInfo Is Nothing Then
                colAlias = Me.AliasInfo.CurrentColumnAlias
                tblAlias = Me.AliasInfo.CurrentTableAlias
            End If
            Dim colAlias2 As String = ""
            Dim tblAlias2 As String = ""
            If Not Me.AliasInfo2 Is Nothing Then
                colAlias2 = Me.AliasInfo2.CurrentColumnAlias
                tblAlias2 = Me.AliasInfo2.CurrentTableAlias
            End If

            Dim aliasElem As XmlElement = XmlDataObjectDefinition.MakeXmlElementNode(IML_TAG_COLUMN_ALIAS, colAlias)
            Dim alias2Elem As XmlElement = XmlDataObjectDefinition.MakeXmlElementNode(IML_TAG_COLUMN_ALIAS_2, colAlias2)
            Dim aliasTableElem As XmlElement = XmlDataObjectDefinition.MakeXmlElementNode(IML_TAG_COLUMN_TABLE_ALIAS, tblAlias)
            Dim alias2TableElem As XmlElement = XmlDataObjectDefinition.MakeXmlElementNode(IML_TAG_COLUMN_TABLE_ALIAS_2, tblAlias2)
            Dim opElem As XmlElement = XmlDataObjectDefinition.MakeXmlElementNode(IML_TAG_OPERATOR, Me._ComparisonOperator.ToString())

            ' Enum values are stored by name so Enum.Parse can restore them on deserialization.
            Dim joinModeElem As XmlElement = XmlDataObjectDefinition.MakeXmlElementNode(IML_TAG_JOIN_MODE, Me._JoinMode.ToString())
            Dim caseSensitivElem As XmlElement = XmlDataObjectDefinition.MakeXmlElementNode(IML_TAG_CASE_SENSITIVE, Me.IsCaseSensitive.ToString())

            myElement.AppendChild(colsElem)
            myElement.AppendChild(aliasElem)
            myElement.AppendChild(alias2Elem)
            myElement.AppendChild(aliasTableElem)
            myElement.AppendChild(alias2TableElem)
            myElement.AppendChild(opElem)
            myElement.AppendChild(joinModeElem)
            myElement.AppendChild(caseSensitivElem)
            Return myElement
        End Function

#End Region

        ''' <summary>
        ''' This is called when the column filter is attached to a SearchCriteria, so that any alias' can be set.
        ''' </summary>
        ''' <param name="tableALias">The Alias to be set</param>
        Protected Friend Overrides Sub SetTableAlias(ByVal tableALias As String)
            ' Puts the same table alias on both sides, changing existing alias objects in place.
            ' Only a newly created alias object goes through the setter and raises FilterChanged.
            ' Because both sides then hold one alias, IsJoin returns False and ToSql renders the
            ' comparison with JoinType.None.
            If Not Me.AliasInfo Is Nothing Then
                Me.AliasInfo.CurrentTableAlias = tableALias
            Else
                ' Create new alias object.
                Me.AliasInfo = New IdentifierAliasInfo
                Me.AliasInfo.CurrentTableAlias = tableALias
            End If
            If Not Me.AliasInfo2 Is Nothing Then
                Me.AliasInfo2.CurrentTableAlias = tableALias
            Else
                ' Create new alias object.
                Me.AliasInfo2 = New IdentifierAliasInfo
                Me.AliasInfo2.CurrentTableAlias = tableALias
            End If
        End Sub

    End Class
End Namespace
