Imports BaseClasses.Utils
Imports System
Imports BaseClasses.Data
Imports System.Xml

Namespace Data

''' <summary>
''' Used to specify a filtering criterion for an object of <see cref="BaseTable"></see> based on parameter value.
''' </summary>
''' <remarks>
''' Usage. 
''' The client application will specify a parameter name
''' </remarks>
<Serializable()> _
Public Class ParameterValueFilter
	Inherits BaseFilter
	''' <summary>
	''' XML element name for the ExpandForeignKey flag. SerializeToXml and DeSerializeFromXml must
	''' agree on it, or saved filters no longer read back.
	''' </summary>
	Public Const IML_TAG_EXPAND_FOREIGN_KEY As String = "ExpFK"

#Region "Private Variables"

	Private _Column As BaseColumn

	' alias information of the column if any.
	Private _AliasInfo As IdentifierAliasInfo

	Private _Parameter As String

	Private _ComparisonOperator As ComparisonOperator = ComparisonOperator.EqualsTo

	Private _IsCaseSensitive As Boolean = False


	Private _ExpandForeignKey As Boolean = False

#End Region

	Public Property Column() As BaseColumn
		Get
			Return (Me._Column)
		End Get
		Set(ByVal value As BaseColumn)
			' A column whose type derives from ClobColumn is refused. Nothing is accepted, so the
			' parameterless constructor can leave Column unset.
			If Not IsNothing(value) Then
				If (value.GetType.IsSubclassOf(GetType(ClobColumn))) Then
					Throw New ArgumentOutOfRangeException("value", value, Nothing)
				End If
			End If

			' FilterChanged is raised only on a real change. While the current column is Nothing,
			' any assignment raises it, even Nothing.
			If (IsNothing(Me._Column)) OrElse (Not Me._Column.Equals(value)) Then
				Me._Column = value
				Me.RaiseFilterChanged()
			End If
		End Set
	End Property

	''' <summary>
	''' The alias for the table on which the filter is applied. Used in case of filters applied on self referential tables
	''' </summary>
	Public Property AliasInfo() As IdentifierAliasInfo
		Get
			Return (Me._AliasInfo)
		End Get
		Set(ByVal Value As IdentifierAliasInfo)

			' No event when the alias goes from Nothing to Nothing or is replaced by an equal
			' value. Every other assignment replaces it and raises FilterChanged.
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
	''' Specifies the parameter name on which "this" filter must be applied.
	''' </summary>
	Public Property Parameter() As String
		Get
			Return (Me._Parameter)
		End Get
		Set(ByVal value As String)
			' The shared String.Equals accepts Nothing on either side and compares ordinally, so a
			' change of letter case counts as a change.
			If Not String.Equals(Me._Parameter, value) Then
				Me._Parameter = value
				Me.RaiseFilterChanged()
			End If
		End Set
	End Property

	''' <summary>
	''' The filtering operation to be used with the filter. By default the value is ComparisonOperators.EqualsTo.
	''' </summary>
	Public Property [FilterOperator]() As ComparisonOperator
		Get
			Return Me._ComparisonOperator
		End Get
		Set(ByVal Value As ComparisonOperator)
			If (Me._ComparisonOperator <> Value) Then
				Me._ComparisonOperator = Value
				Me.RaiseFilterChanged()
			End If
		End Set
	End Property

	''' <summary>
	''' Indicates if the search parameter value should be case sensitive. Applicable only for character based (Varchar/Char) fields.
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
	''' Unlike the other properties, this setter never raises FilterChanged.
	''' </summary>
	Public Property ExpandForeignKey() As Boolean
		Get
			Return Me._ExpandForeignKey
		End Get
		Set(ByVal Value As Boolean)
			Me._ExpandForeignKey = Value
		End Set
	End Property


	''' <summary>
	''' Constructor for <see cref="ParameterValueFilter"></see>
	''' </summary>
	Public Sub New()
	End Sub

	''' <summary>
	''' Constructor for <see cref="ParameterValueFilter"></see>. 
	''' </summary>
	''' <param name="col">The <see cref="BaseColumn"></see> on which to apply the filter.</param>
	''' <param name="param">The parameter name</param>
	''' <param name="op">The filtering operator to use with the filter - typically BaseFilter.ComparisonOperators.EqualsTo.</param>
	''' <param name="bExpandForeignKeyCol">If true and if Column is a foreign key column and the filter is based on the "equals to" operator,  
	''' the filter is applied on the key column and the corresponding key value columns in the foreign table.</param>
	''' <remarks>
	''' </remarks>
	Public Sub New(ByVal col As BaseColumn, ByVal param As String, ByVal op As ComparisonOperator, ByVal bExpandForeignKeyCol As Boolean)
		' The CType selects the IdentifierAliasInfo overload rather than the obsolete String one,
		' because a bare Nothing would be ambiguous between them.
		Me.New(col, param, op, bExpandForeignKeyCol, CType(Nothing, IdentifierAliasInfo))
	End Sub


	''' <summary>
	''' Constructor for <see cref="ParameterValueFilter"></see>. 
	''' </summary>
	''' <param name="col">The <see cref="BaseColumn"></see> on which to apply the filter.</param>
	''' <param name="param">The parameter name.</param>
	''' <param name="op">The filtering operator to use with the filter - typically BaseFilter.ComparisonOperators.EqualsTo.</param>
	''' <param name="bExpandForeignKeyCol">If true and if Column is a foreign key column and the filter is based on the "equals to" operator,  
	''' the filter is applied on the key column and the corresponding key value columns in the foreign table.</param>
	''' <param name="columnTableAlias">The alias name for the table on which the filter is applied.</param>
	''' <remarks>
	''' </remarks>
	<Obsolete("This constructor will be removed from future versions. Use an overloaded version instead.", False)> _
	Public Sub New(ByVal col As BaseColumn, ByVal param As String, ByVal op As ComparisonOperator, ByVal bExpandForeignKeyCol As Boolean, ByVal columnTableAlias As String)
		Me.New(col, param, op, bExpandForeignKeyCol, CType(Nothing, IdentifierAliasInfo))
		' A Nothing alias leaves AliasInfo unset. Otherwise the alias is applied through the
		' setter so FilterChanged is raised.
		If Not IsNothing(columnTableAlias) Then
			Me.AliasInfo = New IdentifierAliasInfo(columnTableAlias, Nothing)
		End If
	End Sub

	''' <summary>
	''' Constructor for <see cref="ParameterValueFilter"></see>. 
	''' </summary>
	''' <param name="col">The <see cref="BaseColumn"></see> on which to apply the filter.</param>
	''' <param name="param">The parameter name.</param>
	''' <param name="op">The filtering operator to use with the filter - typically BaseFilter.ComparisonOperators.EqualsTo.</param>
	''' <param name="bExpandForeignKeyCol">If true and if Column is a foreign key column and the filter is based on the "equals to" operator,  
	''' the filter is applied on the key column and the corresponding key value columns in the foreign table.</param>
	''' <param name="aliasInfo">An object of <see cref="IdentifierAliasInfo"></see> that specifies the alias information.</param>
	Public Sub New(ByVal col As BaseColumn, ByVal param As String, ByVal op As ComparisonOperator, ByVal bExpandForeignKeyCol As Boolean, aliasInfo As IdentifierAliasInfo)
		' Values go through the property setters so the ClobColumn check runs and change events
		' fire.
		Me.New()
		Me.Column = col
		Me.Parameter = param
		Me.FilterOperator = op
		Me.ExpandForeignKey = bExpandForeignKeyCol
		Me.AliasInfo = aliasInfo
	End Sub


	''' <summary>
	''' Constructor for <see cref="ParameterValueFilter"></see>. 
	''' </summary>
	''' <param name="col">The <see cref="BaseColumn"></see> on which to apply the filter.</param>
	''' <param name="param">The parameter name.</param>
	''' <remarks>
	''' If Column is a foreign key column, the filter is applied on the key column and the
	''' corresponding key value columns in the foreign table.
	''' </remarks>
	Public Sub New(ByVal col As BaseColumn, ByVal param As String)
		Me.New(col, param, ComparisonOperator.EqualsTo, False)

	End Sub

	''' <summary>
	''' Constructor for <see cref="ParameterValueFilter"></see>. This filter requires a "column equals to a value" filter condition.
	''' </summary>
	''' <param name="col">The <see cref="BaseColumn"></see> on which to apply the filter.</param>
	''' <param name="param">The parameter name.</param>
	''' <param name="bExpandForeignKeyCol">If true and if Column is a foreign key column, the filter is applied on the key column and the
	''' corresponding key value columns in the foreign table.</param>
	''' <remarks>
	''' </remarks>
	Public Sub New(ByVal col As BaseColumn, ByVal param As String, ByVal bExpandForeignKeyCol As Boolean)
		Me.new(col, param, ComparisonOperator.EqualsTo, bExpandForeignKeyCol)

	End Sub

	Protected Friend Overrides Function ToSql(ByVal generationArgs As SqlProvider.SqlGenerationArgs, ByRef joinList As TableJoinList) As FilterExpression
		' A disabled filter adds an empty expression, so it contributes no condition.
		If Not Enabled Then
			Return New FilterExpression()
		End If

		' Resolution runs on every call, so the setting's current value is read each time SQL is
		' generated.
		Dim resolvedFilter As BaseFilter = Me.Resolve()
		Return resolvedFilter.ToSql(generationArgs, joinList)
	End Function

	Protected Friend Overrides Function Resolve() As BaseFilter  'method used to get the actual filter. - either this class itself or BaseFilters

		If Not Enabled Then
			Return Me
		End If

		' The value comes from the current DataAccessSettings at resolve time, not from the time
		' the filter was built.
		Dim ds As DataAccessSettings = DataAccessSettings.Current

		Dim param As String = Nothing

		' If the setting is missing, param stays Nothing and a ColumnValueFilter is still built,
		' with a Nothing value.
		If (ds.ContainsKey(Me.Parameter)) Then
			param = CStr(ds(Me.Parameter))
		End If
		' A setting in key XML form is reduced to the value of this filter's Column only. The
		' exact empty form "<key />" does not match and is used as plain text.
		If Not param Is Nothing AndAlso param.StartsWith("<key", StringComparison.InvariantCulture) AndAlso "<key />" <> param Then
			Dim ky As KeyValue = KeyValue.XmlToKey(param)
			Dim keyVal As ColumnValue = ky.GetColumnValue(Me.Column)
			' A key that has no value for Column yields a Nothing filter value.
			If (keyVal Is Nothing) Then
				param = Nothing
			Else
				param = keyVal.ToString
			End If
		End If

		Dim cvf As ColumnValueFilter = New ColumnValueFilter(Me.Column, param, Me.FilterOperator, Me.ExpandForeignKey, Me.AliasInfo)
		cvf.IsCaseSensitive = Me.IsCaseSensitive

		Return cvf

	End Function

	''' <summary>
	''' False tells callers to go through Resolve, because the real filter depends on run-time
	''' settings.
	''' </summary>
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
		' Table names are compared in invariant upper case, so case differences are ignored.
		' Column must be set before this is called.
		If (StringUtils.InvariantUCase(Me.Column.TableDefinition.Name).Equals(StringUtils.InvariantUCase(table.Name))) Then
			Return True
		End If
		Return False
	End Function

	''' <summary>
	''' Reads the element layout written by SerializeToXml. The operator text must exactly match a
	''' ComparisonOperator member name, because Enum.Parse is called with ignoreCase False.
	''' </summary>
	Public Overloads Shared Function DeSerializeFromXml(ByVal myElementStr As String) As ParameterValueFilter

		Dim myDocElement As XmlElement = XmlDataObjectDefinition.MakeXmlElementFromString(myElementStr)

		Dim col As BaseColumn = XmlDataObjectDefinition.DeserializeColumnFromXmlElement((myDocElement.Item("Col")))                    'here we get the column object.

		Dim al As String = XmlDataObjectDefinition.DeserializeElementNode(myDocElement, IML_TAG_COLUMN_ALIAS)

		Dim qa As String = XmlDataObjectDefinition.DeserializeElementNode(myDocElement, IML_TAG_COLUMN_TABLE_ALIAS)

		Dim param As String = XmlDataObjectDefinition.DeserializeElementNode(myDocElement, "ColParam")

		Dim isEnabled As Boolean = CBool(myDocElement.GetAttribute("enabled"))

		Dim expFk As Boolean = CBool(XmlDataObjectDefinition.DeserializeElementNode(myDocElement, IML_TAG_EXPAND_FOREIGN_KEY))

		Dim op As String = XmlDataObjectDefinition.DeserializeElementNode(myDocElement, IML_TAG_OPERATOR)

		Dim caseSens As String = XmlDataObjectDefinition.DeserializeElementNode(myDocElement, IML_TAG_CASE_SENSITIVE)

		' The remaining values are stored in the fields directly, so they are applied without
		' raising FilterChanged.
		Dim newFilter As New ParameterValueFilter(col, param)

		' After reading, AliasInfo is never Nothing, even when both aliases were saved as empty
		' strings.
		Dim aliasInfo As IdentifierAliasInfo = New IdentifierAliasInfo()
		aliasInfo.CurrentColumnAlias = al
		aliasInfo.CurrentTableAlias = qa

		newFilter.AliasInfo = aliasInfo
		newFilter._ExpandForeignKey = expFk
		newFilter._Enabled = isEnabled

		'' change string to Enum
		newFilter._ComparisonOperator = (CType(System.Enum.Parse(GetType(ComparisonOperator), op, False), ComparisonOperator))

		' A missing or blank case-sensitivity element leaves the default False, so XML without
		' that element still loads.
		If (Not (caseSens Is Nothing)) AndAlso (caseSens.Trim <> "") Then
			newFilter.IsCaseSensitive = Boolean.Parse(caseSens)   ' str rep of bool should be either "true" or "false"
		End If

		Return newFilter

	End Function

	Public Overrides Function SerializeToXml(ByVal name As String) As Xml.XmlElement

		Dim myDocElement As XmlElement = XmlDataObjectDefinition.MakeXmlElementNode(name)
		myDocElement.SetAttribute(IML_ATTRIBUTE_FILTER_TYPE, FILTER_TYPE_PARAMETER_VALUE)

		' CStr of a Boolean writes "True" or "False", which CBool reads back.
		myDocElement.SetAttribute("enabled", CStr(Me._Enabled))

		' With no alias set, empty strings are written, so the alias elements are always present.
		Dim aliascol As String = ""
		Dim aliastable As String = ""
		If Not (Me.AliasInfo Is Nothing) Then
			aliascol = Me.AliasInfo.CurrentColumnAlias
			aliastable = Me.AliasInfo.CurrentTableAlias
		End If
		Dim mycol As XmlElement = XmlDataObjectDefinition.SerializeColumnToXmlElement(Me._Column)
		Dim myaliascol As XmlElement = XmlDataObjectDefinition.MakeXmlElementNode(IML_TAG_COLUMN_ALIAS, aliascol)
		Dim myaliastable As XmlElement = XmlDataObjectDefinition.MakeXmlElementNode(IML_TAG_COLUMN_TABLE_ALIAS, aliastable)

		Dim myparam As XmlElement = XmlDataObjectDefinition.MakeXmlElementNode("ColParam", Me._Parameter)

		Dim expFk As XmlElement = XmlDataObjectDefinition.MakeXmlElementNode(IML_TAG_EXPAND_FOREIGN_KEY, CStr(Me._ExpandForeignKey))
		Dim myop As XmlElement = XmlDataObjectDefinition.MakeXmlElementNode(IML_TAG_OPERATOR, Me._ComparisonOperator.ToString)
		Dim myCaseSens As XmlElement = XmlDataObjectDefinition.MakeXmlElementNode(IML_TAG_CASE_SENSITIVE, Me._IsCaseSensitive.ToString)
		myDocElement.AppendChild(mycol)
		myDocElement.AppendChild(myaliascol)
		myDocElement.AppendChild(myaliastable)
		myDocElement.AppendChild(myparam)

		myDocElement.AppendChild(expFk)

		myDocElement.AppendChild(myop)

		myDocElement.AppendChild(myCaseSens)

		Return myDocElement
	End Function

	''' <summary>
	''' Method used to set the alias for the table on which the filters are to be applied.
	''' Used for tables with relationship with itself.
	''' </summary>
	''' <param name="tableALias">The alias for the table.</param>
	''' <remarks></remarks>
	Protected Friend Overrides Sub SetTableAlias(ByVal tableALias As String)
		' When an alias object exists it is changed in place, so no FilterChanged is raised. Only
		' the branch that creates a new object goes through the setter.
		If Not Me.AliasInfo Is Nothing Then
			Me.AliasInfo.CurrentTableAlias = tableALias
		Else
			Me.AliasInfo = New IdentifierAliasInfo()
			Me.AliasInfo.CurrentTableAlias = tableALias
		End If
	End Sub
End Class


End Namespace
