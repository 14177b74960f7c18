Imports BaseClasses.Utils
Imports BaseClasses.Data
Imports System
Imports System.Xml

Namespace Data

''' <summary>
''' Used to specify a filtering criterion for an object of <see cref="BaseTable"></see> based on the primary key value
''' </summary>
<Serializable()> _
Public Class PrimaryKeyValueFilter
	Inherits BaseFilter
	''' <summary>
	''' XML element names used by both SerializeToXml and DeSerializeFromXml. Renaming any of them
	''' breaks reading previously saved filters.
	''' </summary>
	Public Const IML_TAG_PK_VALUE As String = "PkVal"
	Public Const IML_TAG_PK_NAME As String = "PkN"
	Public Const IML_TAG_PK_APPID As String = "PkAppId"
	Public Const IML_TAG_PK_TABLE_NAME As String = "PkTN"
	Public Const IML_TAG_KEY_ALIAS As String = "FkA"

#Region "Private Variables"

	Private _Key As PrimaryKey
	' alias information of the key if any
	Private _AliasInfo As IdentifierAliasInfo
	Private _Value As KeyValue
	Private _ComparisonOperator As ComparisonOperator = ComparisonOperator.EqualsTo
	''' <summary>
	''' Defaults to case sensitive, unlike ParameterValueFilter and SearchFilter.
	''' </summary>
	Private _IsCaseSensitive As Boolean = True

#End Region


#Region "Public properties "

	Public Property Key() As PrimaryKey
		Get
			Return Me._Key

		End Get
		Set(ByVal value As PrimaryKey)
			' While the current key is Nothing, any assignment raises FilterChanged, even Nothing.
			If (IsNothing(Me._Key)) OrElse (Not Me._Key.Equals(value)) Then
				Me._Key = value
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

	Public Property Value() As KeyValue
		Get
			Return Me._Value
		End Get
		Set(ByVal value As KeyValue)
			' FilterChanged is raised only when the value actually changes. Assigning Nothing over
			' Nothing raises nothing.
			Dim modified As Boolean = False

			If (Not Me._Value Is Nothing) Then
				If (Not Me._Value.Equals(value)) Then
					Me._Value = value
					modified = True
				End If
			ElseIf (Not value Is Nothing) Then  ' && this._value == null of the previous condition
				Me._Value = value
				modified = True
			End If

			If (modified) Then
				Me.RaiseFilterChanged()
			End If
		End Set
	End Property

	Public Property [FilterOperator]() As ComparisonOperator
		Get
			Return Me._ComparisonOperator
		End Get
		Set(ByVal value As ComparisonOperator)
			If (Me._ComparisonOperator <> value) Then
				Me._ComparisonOperator = value
				Me.RaiseFilterChanged()
			End If
		End Set
	End Property

	''' <summary>
	''' Indicates if the search parameter value should be case sensitive.
	''' </summary>
	Public Property IsCaseSensitive() As Boolean
		Get
			Return Me._IsCaseSensitive
		End Get
		Set(ByVal value As Boolean)
			If (Me._IsCaseSensitive <> value) Then
				Me._IsCaseSensitive = value
				Me.RaiseFilterChanged()
			End If
		End Set

	End Property

#End Region

	''' <summary>
	''' There is no parameterless constructor. Each setter here raises FilterChanged when its value
	''' differs from the default.
	''' </summary>
	Public Sub New(ByVal primaryKey As PrimaryKey, ByVal pkValue As KeyValue, ByVal op As ComparisonOperator)
		Me.Key = primaryKey
		Me.Value = pkValue
		Me.FilterOperator = op
	End Sub

	Public Sub New(ByVal primaryKey As PrimaryKey, ByVal pkValue As KeyValue)
		Me.new(primaryKey, pkValue, ComparisonOperator.EqualsTo)
	End Sub

	Protected Friend Overrides Function ToSql(ByVal generationArgs As SqlProvider.SqlGenerationArgs, ByRef joinList As TableJoinList) As FilterExpression
		If Not Enabled Then
			Return New FilterExpression()
		End If
		' SQL is built directly from this filter, with no resolve step.
		Return Me.ToSqlClause(Me.Key, Me.AliasInfo, Me.FilterOperator, IsCaseSensitive, Me.Value, generationArgs)
	End Function


	Protected Friend Overrides Function Resolve() As BaseFilter  'method used to get the actual filter. - either this class itself or BaseFilters		
		Return Me
	End Function


	''' <summary>
	''' Already in final form, so Resolve returns the filter itself.
	''' </summary>
	Protected Friend Overrides Function IsResolved() As Boolean
		Return True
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

		' Every key column must belong to the table. A key with no columns passes.
		For Each col As BaseColumn In Me.Key.Columns
			If Not StringUtils.InvariantUCase(col.TableDefinition.Name).Equals(StringUtils.InvariantUCase(table.Name)) Then
				Return False
			End If
		Next
		Return True
	End Function

	Public Overloads Shared Function DeSerializeFromXml(ByVal myElementStr As String) As PrimaryKeyValueFilter

		Dim myDocElement As XmlElement = XmlDataObjectDefinition.MakeXmlElementFromString(myElementStr)

		Dim myValStr As String = XmlDataObjectDefinition.DeserializeElementNode(myDocElement, IML_TAG_PK_VALUE)
		Dim myval As KeyValue = Nothing
		' Len returns 0 for Nothing, so both a missing element and an empty element leave Value as
		' Nothing.
		If (Len(myValStr) > 0) Then
			myval = KeyValue.XmlToKey(myValStr)
		End If

		Dim isEnabled As Boolean = CBool(myDocElement.GetAttribute("enabled"))

		Dim pkName As String = XmlDataObjectDefinition.DeserializeElementNode(myDocElement, IML_TAG_PK_NAME)

		' The primary key is taken from the definition of the table stored under "tUt".
		Dim tbl As BaseTable = XmlDataObjectDefinition.DeserializeBaseTableFromXmlElement(myDocElement, "tUt")

		Dim pk As PrimaryKey = tbl.TableDefinition.PrimaryKey

		Dim al As String = XmlDataObjectDefinition.DeserializeElementNode(myDocElement, IML_TAG_KEY_ALIAS)

		Dim aliasInfo As IdentifierAliasInfo = New IdentifierAliasInfo()
		' Only the table alias is stored for this filter, so no column alias is restored.
		aliasInfo.CurrentTableAlias = al

		Dim op As String = XmlDataObjectDefinition.DeserializeElementNode(myDocElement, IML_TAG_OPERATOR)

		Dim caseSens As String = XmlDataObjectDefinition.DeserializeElementNode(myDocElement, IML_TAG_CASE_SENSITIVE)

		Dim pkvf As New PrimaryKeyValueFilter(pk, myval)

		pkvf._Enabled = isEnabled

		pkvf._ComparisonOperator = (CType(System.Enum.Parse(GetType(ComparisonOperator), op, False), ComparisonOperator))
		pkvf.AliasInfo = aliasInfo
		' Unlike ParameterValueFilter, the case-sensitivity element is required here.
		' Boolean.Parse fails on a missing or blank value.
		pkvf.IsCaseSensitive = Boolean.Parse(caseSens)   ' str rep of bool should be either "True" or "False"
		Return pkvf

	End Function

	Public Overrides Function SerializeToXml(ByVal name As String) As Xml.XmlElement

		Dim myDocElement As XmlElement = XmlDataObjectDefinition.MakeXmlElementNode(name)
		myDocElement.SetAttribute(IML_ATTRIBUTE_FILTER_TYPE, FILTER_TYPE_PRIMARY_KEY_VALUE)

		myDocElement.SetAttribute("enabled", CStr(Me._Enabled))

		Dim myvalue As String = Nothing
		If Not IsNothing(Me.Value) Then
			myvalue = Me.Value.ToXmlString
		End If
		Dim myval As XmlElement = XmlDataObjectDefinition.MakeXmlElementNode(IML_TAG_PK_VALUE, myvalue)
		myDocElement.AppendChild(myval)

		' Key must be set before serializing.
		Dim myPkName As String = Me.Key.Name
		Dim mypk As XmlElement = XmlDataObjectDefinition.MakeXmlElementNode(IML_TAG_PK_NAME, myPkName)
		myDocElement.AppendChild(mypk)

		Dim aliastable As String = ""
		If Not (Me.AliasInfo Is Nothing) Then
			aliastable = Me.AliasInfo.CurrentTableAlias
		End If
		Dim myaliastable As XmlElement = XmlDataObjectDefinition.MakeXmlElementNode(IML_TAG_KEY_ALIAS, aliastable)
		myDocElement.AppendChild(myaliastable)

		' A table object is created from the key's definition only so that the table can be
		' written under "tUt", where DeSerializeFromXml looks for it.
		Dim mytbl As XmlElement = XmlDataObjectDefinition.SerializeBaseTableToXmlElement(_Key.TableDefinition.CreateBaseTable, "tUt")
		myDocElement.AppendChild(mytbl)

		Dim myop As String = Me._ComparisonOperator.ToString
		Dim myopelement As XmlElement = XmlDataObjectDefinition.MakeXmlElementNode(IML_TAG_OPERATOR, myop)
		myDocElement.AppendChild(myopelement)

		Dim myCaseSens As XmlElement = XmlDataObjectDefinition.MakeXmlElementNode(IML_TAG_CASE_SENSITIVE, Me._IsCaseSensitive.ToString)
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
		If Not Me.AliasInfo Is Nothing Then
			Me.AliasInfo.CurrentTableAlias = tableALias
		Else
			Me.AliasInfo = New IdentifierAliasInfo()
			Me.AliasInfo.CurrentTableAlias = tableALias
		End If
	End Sub

End Class


End Namespace
