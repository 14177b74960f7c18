Imports BaseClasses.Utils
Imports BaseClasses.Data
Imports System
Imports System.Collections
Imports System.Xml

Namespace Data

''' <summary>
''' Used to specify a filtering criterion for an object of <see cref="BaseTable"></see> based on an arbitrary search string.
''' </summary>
''' <remarks>
''' Usage.
''' Create the <see cref="SearchFilter"></see> object and assign this object to the <see cref="BaseTable"></see> object.
''' Create a collection of <see cref="BaseColumn"></see> that identifies the columns which need to be searched and specify
''' the search string. Assign the collection to the SearchFilter object. 
''' The search string is automatically applied as wild card with a trailing and preceding %, unless the user explicitly adds the % to the search string
''' or changes the search options to Must Start With or Must End With
''' </remarks>
<Serializable()> _
Public Class SearchFilter
	Inherits BaseFilter
	''' <summary>
	''' XML element names shared by SerializeToXml and DeSerializeFromXml. Renaming any of them
	''' breaks reading previously saved filters.
	''' </summary>
	Public Const IML_IS_CASE_SENSITIVE As String = "CaseSens"
	Public Const IML_IS_MUST_START_WITH As String = "MustStrtW"
	Public Const IML_IS_MUST_END_WITH As String = "MustEndW"
	Public Const IML_TAG_SEARCH_STRINGS As String = "SrchStrs"
	Public Const IML_TAG_SEARCH_STRING As String = "SrchStr"


#Region "Private Variables"

	' alias information of the column if any
	Private _AliasInfo As IdentifierAliasInfo

	Private _IsCaseSensitive As Boolean = False
	Private _IsMustStartWith As Boolean = False
	Private _IsMustEndWith As Boolean = False

	''' <summary>
	''' These untyped lists are filled only through AddSearchStr and AddColumn, which enforce the
	''' non-Nothing and column-type rules.
	''' </summary>
	Private SearchStrings As New ArrayList()
	Private Columns As New ArrayList()

#End Region

#Region "Public properties "

	''' <summary>
	''' The alias for the table on which the filter is applied. Used in case of filters applied on self referential tables
	''' </summary>
	Public Property AliasInfo() As IdentifierAliasInfo
		Get
			Return (Me._AliasInfo)
		End Get
		Set(ByVal Value As IdentifierAliasInfo)

			If (IsNothing(Me._AliasInfo) AndAlso IsNothing(Value)) Then
				Return
			End If

			If ((Not Me._AliasInfo Is Nothing) AndAlso (Not Value Is Nothing)) AndAlso Me._AliasInfo.Equals(Value) Then
				Return
			End If

			Me._AliasInfo = Value
			Me.RaiseFilterChanged()

		End Set
	End Property

	''' <summary>
	''' Indicates if the search parameter value should be case sensitive. Applicable only for character based (Varchar/Char) searchable columns.
	''' </summary>
	Public Property IsCaseSensitive() As Boolean
		Get
			Return Me._IsCaseSensitive
		End Get
		Set(ByVal Value As Boolean)
			If (Me._IsCaseSensitive <> Value) Then
				Me._IsCaseSensitive = Value

				Me.RaiseFilterChanged()
			End If

		End Set
	End Property

	''' <summary>
	'''  Indicates if the search string should be at the beginning of the searchable columns or not.
	''' </summary>
	Public Property IsMustStartWith() As Boolean
		Get
			Return Me._IsMustStartWith
		End Get
		Set(ByVal Value As Boolean)
			If (Me._IsMustStartWith <> Value) Then
				Me._IsMustStartWith = Value
				Me.RaiseFilterChanged()
			End If
		End Set
	End Property

	''' <summary>
	'''  Indicates if the search string should be at the end of the searchable columns or not.
	''' </summary>
	Public Property IsMustEndWith() As Boolean
		Get
			Return Me._IsMustEndWith
		End Get
		Set(ByVal Value As Boolean)
			If (Me._IsMustEndWith <> Value) Then
				Me._IsMustEndWith = Value
				Me.RaiseFilterChanged()
			End If
		End Set
	End Property

	''' <summary>
	''' Convience method to specify a filter operator. Corresponds to calling BaseFilter.ComparisonOperators.EqualsTo, BaseFilter.ComparisonOperators.Starts_With,
	''' BaseFilter.ComparisonOperators.Ends_With or BaseFilter.ComparisonOperators.Contains respectively with
	''' IsMustStartWith and IsMustEndWith set accordingly.
	''' </summary>
	Public Property [FilterOperator]() As ComparisonOperator
		Get
			' The operator is derived from the two flags. Both set gives EqualsTo, only start
			' gives Starts_With, only end gives Ends_With, neither gives Contains.
			If Me.IsMustStartWith AndAlso Me.IsMustEndWith Then
				Return ComparisonOperator.EqualsTo
			ElseIf Me.IsMustStartWith Then
				Return ComparisonOperator.Starts_With
			ElseIf Me.IsMustEndWith Then
				Return ComparisonOperator.Ends_With
			Else
				Return ComparisonOperator.Contains
			End If
		End Get
		Set(ByVal Value As ComparisonOperator)
			' Each flag is set through its property, so every flag that changes raises its own
			' event before the final one. Going from Contains to EqualsTo raises FilterChanged
			' three times.
			If Not Me.FilterOperator = Value Then
				Select Case Value
					Case ComparisonOperator.EqualsTo '"="
						Me.IsMustStartWith = True
						Me.IsMustEndWith = True
					Case ComparisonOperator.Starts_With '"Starts With"
						Me.IsMustStartWith = True
						Me.IsMustEndWith = False
					Case ComparisonOperator.Ends_With '"Ends With"
						Me.IsMustStartWith = False
						Me.IsMustEndWith = True
					Case ComparisonOperator.Contains '"Contains"
						Me.IsMustStartWith = False
						Me.IsMustEndWith = False
					Case Else
						' Only the four operators that map onto the two flags are accepted.
						Throw New ArgumentOutOfRangeException("FilterOperator", Value, Nothing)
				End Select
				Me.RaiseFilterChanged()
			End If
		End Set
	End Property

#End Region

	Public Sub New(ByVal bIsCaseSensitive As Boolean, ByVal bIsMustStartWith As Boolean, ByVal bIsMustEndWith As Boolean)
		Me.IsCaseSensitive = bIsCaseSensitive
		Me.IsMustStartWith = bIsMustStartWith
		Me.IsMustEndWith = bIsMustEndWith
	End Sub

	''' <summary>
	''' Constructor for <see cref="SearchFilter"></see>.
	''' </summary>
	''' <param name="searchStrings">The search string array</param>
	''' <param name="columns">The columns on which the search is to be applied.</param>
	''' <param name="bIsMustEndWith">Indicates whether the searchstring is to be found at the end of the searchable columns or not</param>
	''' <param name="bIsMustStartWith">Indicates whether the searchstring is to be found at the beginning of the searchable columns or not</param>
	''' <param name="bIsCaseSensitive">If true, the match is case sensitive.</param>
	''' <remarks>
	''' Finds all occurrences of a column value matching a Search Key for a specified set of columns.
	''' </remarks>
	Public Sub New(ByVal bIsCaseSensitive As Boolean, ByVal bIsMustStartWith As Boolean, ByVal bIsMustEndWith As Boolean, ByVal columns() As BaseColumn, ByVal searchStrings() As String)
		Me.new(bIsCaseSensitive, bIsMustStartWith, bIsMustEndWith)

		If (Not IsNothing(columns)) Then
			For Each column As BaseColumn In columns
				AddColumn(column)
			Next
		End If

		If Not IsNothing(searchStrings) Then
			For Each searchstr As String In searchStrings
				AddSearchStr(searchstr)
			Next
		End If
	End Sub

	''' <summary>
	''' Constructor for <see cref="SearchFilter"></see>.
	''' </summary>
	Public Sub New()
		Me.New(False, False, False)
	End Sub


	''' <summary>
	''' Duplicate strings are kept, and each one adds another OR branch when the filter is resolved.
	''' </summary>
	Public Sub AddSearchStr(ByVal searchStr As String)
		If (IsNothing(searchStr)) Then
			Throw New ArgumentNullException()
		End If
		Me.SearchStrings.Add(searchStr)
		Me.RaiseFilterChanged()
	End Sub


	''' <summary>
	''' Unlike the Add methods, clearing does not raise FilterChanged.
	''' </summary>
	Public Sub RemoveAllSearchStrings()
		Me.SearchStrings.Clear()
	End Sub


	Public Function GetSearchStrings() As String()
		' Returns a new array, so changing it does not change the filter.
		Return CType(Me.SearchStrings.ToArray(GetType(String)), String())
	End Function


	Public Function GetSearchStringsCount() As Integer
		Return Me.SearchStrings.Count
	End Function


	Public Sub AddColumn(ByVal column As BaseColumn)
		If (IsNothing(column)) Then
			Throw New ArgumentNullException()
		End If
		' Columns whose type derives from ClobColumn or DateColumn are refused, because they
		' cannot take a text search.
		If (column.GetType.IsSubclassOf(GetType(ClobColumn))) OrElse (column.GetType.IsSubclassOf(GetType(DateColumn))) Then
			Throw New ArgumentOutOfRangeException("column", column, Nothing)
		End If
		Me.Columns.Add(column)
		Me.RaiseFilterChanged()
	End Sub


	Public Function GetColumns() As BaseColumn()
		Return CType(Me.Columns.ToArray(GetType(BaseColumn)), BaseColumn())
	End Function


	Public Function GetColumnCount() As Integer
		Return Me.Columns.Count
	End Function

	Protected Friend Overrides Function ToSql(ByVal generationArgs As SqlProvider.SqlGenerationArgs, ByRef joinList As TableJoinList) As FilterExpression
		If Not Enabled Then
			Return New FilterExpression()
		End If

		Dim resolvedFilter As BaseFilter = Me.Resolve()
		Return resolvedFilter.ToSql(generationArgs, joinList)
	End Function


	Protected Friend Overrides Function Resolve() As BaseFilter  'method used to get the actual filter. - either this class itself or BaseFilters
		If Not Enabled Then
			Return Me
		End If

		' Builds one ColumnValueFilter for every column and search string pair, joined by OR. Two
		' columns and three strings give six filters. With no columns or no strings, the OR list
		' is empty.
		Dim filter_operator As ComparisonOperator = Me.FilterOperator

		' One template is reused and changed on every pass, so a Clone of it is added each time
		' rather than the template itself. ExpandForeignKey is always True for the generated
		' filters.
		Dim template As ColumnValueFilter = New ColumnValueFilter(Nothing, Nothing, filter_operator, True)
		template.IsCaseSensitive = Me.IsCaseSensitive

		Dim cfOr As New CompoundFilter(CompoundFilter.CompoundingOperators.Or_Operator)

		For Each column As BaseColumn In Me.GetColumns
			template.Column = column

			If Not IsNothing(Me.AliasInfo) Then
				Dim tableAliasInfo As IdentifierAliasInfo = Nothing
				' Only the table alias is passed on. The column alias is dropped, because each
				' generated filter targets a different column.
				tableAliasInfo = New IdentifierAliasInfo(Me.AliasInfo.CurrentTableAlias, Nothing)
				template.AliasInfo = tableAliasInfo
			End If

			For Each search As String In Me.GetSearchStrings

				template.ColumnValue = search
				cfOr.AddFilter(CType(template.Clone(), BaseFilter))

			Next search

		Next column


		' The combined OR filter is resolved before it is returned.
		Return cfOr.Resolve

	End Function

	Protected Friend Overrides Function IsResolved() As Boolean
		Return False
	End Function

	''' <summary>
	''' This method checks if the filter is to be applied on the a Particular table.
	''' </summary>
	''' <param name="table">An object of <see cref="TableDefinition"></see>.</param>
	''' <returns>True if the filter needs to be applied on the table else it returns False</returns>
	''' <remarks></remarks>
	Protected Friend Overrides Function IsFilterForTable(ByVal table As TableDefinition) As Boolean
		If table Is Nothing Then
			Throw New ArgumentNullException("table")
		End If
		' Every searched column must belong to the table. A filter with no columns passes.
		For Each column As BaseColumn In Me.GetColumns()
			If Not StringUtils.InvariantUCase(column.TableDefinition.Name).Equals(StringUtils.InvariantUCase(table.Name)) Then
				Return False
			End If
		Next
		Return True
	End Function

	Public Overloads Shared Function DeSerializeFromXml(ByVal myElementStr As String) As SearchFilter

		Dim myDocElement As XmlElement = XmlDataObjectDefinition.MakeXmlElementFromString(myElementStr)
		Dim al As String = XmlDataObjectDefinition.DeserializeElementNode(myDocElement, IML_TAG_COLUMN_ALIAS)
		Dim qa As String = XmlDataObjectDefinition.DeserializeElementNode(myDocElement, IML_TAG_COLUMN_TABLE_ALIAS)
		Dim isEnabled As Boolean = CBool(myDocElement.GetAttribute("enabled"))

		Dim newSearchFilter As New SearchFilter()

		Dim aliasInfo As IdentifierAliasInfo = New IdentifierAliasInfo()
		aliasInfo.CurrentColumnAlias = al
		aliasInfo.CurrentTableAlias = qa

		newSearchFilter.AliasInfo = aliasInfo

		' Flags are stored in the fields directly, so loading raises no FilterChanged for them.
		' CBool reads the "True" and "False" text written by SerializeToXml.
		newSearchFilter._IsCaseSensitive = CBool(XmlDataObjectDefinition.DeserializeElementNode(myDocElement, IML_IS_CASE_SENSITIVE))
		newSearchFilter._IsMustStartWith = CBool(XmlDataObjectDefinition.DeserializeElementNode(myDocElement, IML_IS_MUST_START_WITH))
		newSearchFilter._IsMustEndWith = CBool(XmlDataObjectDefinition.DeserializeElementNode(myDocElement, IML_IS_MUST_END_WITH))
		newSearchFilter._Enabled = isEnabled

		Dim cols() As BaseColumn = XmlDataObjectDefinition.DeserializeColumnsFromXmlElement(myDocElement.Item("Cols"))

		' Nothing entries are skipped. AddColumn still refuses Clob and Date columns.
		For Each searchColumn As BaseColumn In cols
			If Not IsNothing(searchColumn) Then
				newSearchFilter.AddColumn(searchColumn)
			End If
		Next

		Dim searchstrings() As String = XmlDataObjectDefinition.DeserializeStringsFromXmlElement(myDocElement, IML_TAG_SEARCH_STRINGS, IML_TAG_SEARCH_STRING)

		For Each searchString As String In searchstrings
			newSearchFilter.AddSearchStr(searchString)
		Next

		Return newSearchFilter

	End Function

	Public Overrides Function SerializeToXml(ByVal name As String) As Xml.XmlElement

		Dim myDocElement As XmlElement = XmlDataObjectDefinition.MakeXmlElementNode(name)
		myDocElement.SetAttribute(IML_ATTRIBUTE_FILTER_TYPE, FILTER_TYPE_SEARCH)

		myDocElement.SetAttribute("enabled", CStr(Me._Enabled))

		Dim aliascol As String = ""
		Dim aliastable As String = ""

		If Not (Me.AliasInfo Is Nothing) Then
			aliascol = Me.AliasInfo.CurrentColumnAlias
			aliastable = Me.AliasInfo.CurrentTableAlias
		End If

		' CStr writes "True" or "False", which DeSerializeFromXml reads back with CBool.
		Dim myCaseSens As XmlElement = XmlDataObjectDefinition.MakeXmlElementNode(IML_IS_CASE_SENSITIVE, CStr(Me._IsCaseSensitive))
		Dim myMustStWith As XmlElement = XmlDataObjectDefinition.MakeXmlElementNode(IML_IS_MUST_START_WITH, CStr(Me._IsMustStartWith))
		Dim myMustEndWith As XmlElement = XmlDataObjectDefinition.MakeXmlElementNode(IML_IS_MUST_END_WITH, CStr(Me._IsMustEndWith))
		Dim mycolslist As XmlElement = XmlDataObjectDefinition.SerializeColumnsToXmlElement(Me.GetColumns)

		Dim myaliascol As XmlElement = XmlDataObjectDefinition.MakeXmlElementNode(IML_TAG_COLUMN_ALIAS, aliascol)
		Dim myaliastable As XmlElement = XmlDataObjectDefinition.MakeXmlElementNode(IML_TAG_COLUMN_TABLE_ALIAS, aliastable)

		Dim mysearchstrings As XmlElement = XmlDataObjectDefinition.SerializeStringsToXmlElement(Me.GetSearchStrings, IML_TAG_SEARCH_STRINGS, IML_TAG_SEARCH_STRING)

		myDocElement.AppendChild(myCaseSens)
		myDocElement.AppendChild(myMustStWith)
		myDocElement.AppendChild(myMustEndWith)
		myDocElement.AppendChild(mycolslist)
		myDocElement.AppendChild(myaliascol)
		myDocElement.AppendChild(myaliastable)
		myDocElement.AppendChild(mysearchstrings)
		Return myDocElement
	End Function

	''' <summary>
	''' Method used to set the alias for the table on which the filters are to be applied.
	''' Used for tables with relationship with itself.
	''' </summary>
	''' <param name="tableALias">The alias for the table.</param>
	''' <remarks></remarks>
	Protected Friend Overrides Sub SetTableAlias(ByVal tableALias As String)
		If Not Me.AliasInfo Is Nothing Then
			Me.AliasInfo.CurrentTableAlias = tableALias
		Else
			Me.AliasInfo = New IdentifierAliasInfo()
			Me.AliasInfo.CurrentTableAlias = tableALias
		End If
	End Sub

End Class


End Namespace
