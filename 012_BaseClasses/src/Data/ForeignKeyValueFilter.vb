Option Strict On
Option Explicit On 


Imports BaseClasses.Utils
Imports BaseClasses.Data
Imports System.Xml


Namespace Data

    <Serializable()> _
    Public Class ForeignKeyValueFilter
        Inherits BaseFilter
#Disable Warning BC42376 ' Missing XML comment for publicly visible type or member 'ForeignKeyValueFilter.IML_TAG_FK_APPID'
        Public Const IML_TAG_FK_VALUE As String = "FkVal"
        Public Const IML_TAG_FK_NAME As String = "FkN"
        Public Const IML_TAG_FK_APPID As String = "FkAppId"
#Disable Warning BC42376 ' Missing XML comment for publicly visible type or member 'ForeignKeyValueFilter.IML_TAG_FK_APPID'
        Public Const IML_TAG_FK_TABLE_NAME As String = "FkTN"
#Enable Warning BC42376 ' Missing XML comment for publicly visible type or member 'ForeignKeyValueFilter.IML_TAG_FK_TABLE_NAME'
        Public Const IML_TAG_KEY_ALIAS As String = "FkA"
#Enable Warning BC42376 ' Missing XML comment for publicly visible type or member 'ForeignKeyValueFilter.IML_TAG_KEY_ALIAS'
#Enable Warning BC42376 ' Missing XML comment for publicly visible type or member 'ForeignKeyValueFilter.IML_TAG_FK_VALUE'

        Private _Key As ForeignKey
        Private _AliasInfo As IdentifierAliasInfo
        Private _Value As KeyValue
        ''' <summary>
        ''' EqualsTo matches the two-argument constructor, so passing it there raises no change
        ''' event.
        ''' </summary>
        Private _ComparisonOperator As ComparisonOperator = ComparisonOperator.EqualsTo

		Private _IsCaseSensitive as Boolean = True

        #Region "Properties"

        Public Property Key() As ForeignKey
            Get
                Return _Key
            End Get
            Set(ByVal Value As ForeignKey)
				' When no key is held yet, any assignment, even Nothing, stores the value and
				' raises FilterChanged.
				If IsNothing(_Key) OrElse Not _Key.Equals(value) Then
                	_Key = Value
                	RaiseFilterChanged()
				End If
            End Set
        End Property

		Public Property AliasInfo() As IdentifierAliasInfo
			Get
				Return Me._AliasInfo
			End Get
			Set(value As IdentifierAliasInfo)
				' Nothing to Nothing, or an equal alias, raises no event.
				If IsNothing(Me._AliasInfo) AndAlso IsNothing(value) Then
					Exit Property
				End If
				If (Not Me._AliasInfo Is Nothing AndAlso Not value Is Nothing) AndAlso Me._AliasInfo.Equals(value) Then
					Exit Property
				End If
				Me._AliasInfo = value
				Me.RaiseFilterChanged()
			End Set
		End Property

#Disable Warning BC42376 ' Missing XML comment for publicly visible type or member 'ForeignKeyValueFilter.Value'
		Public Property Value() As KeyValue
#Enable Warning BC42376 ' Missing XML comment for publicly visible type or member 'ForeignKeyValueFilter.Value'
			Get
				Return _Value
			End Get
			Set(ByVal newValue As KeyValue)

				Dim changed as Boolean = False
				If not _Value is Nothing Then
					If Not _Value.Equals(newValue) Then
						_Value = newValue
						changed = True
					End If
				Else 
					If Not (newValue Is Nothing) Then
						_Value = newValue
						changed = True
					End If
				End If

				If changed Then
					RaiseFilterChanged()
				End If
			End Set
		End Property

#Disable Warning BC42376 ' Missing XML comment for publicly visible type or member 'ForeignKeyValueFilter.FilterOperator'
		Public Property FilterOperator() As ComparisonOperator
#Enable Warning BC42376 ' Missing XML comment for publicly visible type or member 'ForeignKeyValueFilter.FilterOperator'
			Get
				Return _ComparisonOperator
			End Get
			Set(ByVal Value As ComparisonOperator)
				If _ComparisonOperator <> Value Then
					_ComparisonOperator = Value
					RaiseFilterChanged()
				End If
			End Set
		End Property

#Disable Warning BC42376 ' Missing XML comment for publicly visible type or member 'ForeignKeyValueFilter.IsCaseSensitive'
		Public Property IsCaseSensitive As Boolean
#Enable Warning BC42376 ' Missing XML comment for publicly visible type or member 'ForeignKeyValueFilter.IsCaseSensitive'
			Get
				Return _IsCaseSensitive
			End Get
			Set(value As Boolean)
				If _IsCaseSensitive <> value Then
					_IsCaseSensitive = value
					RaiseFilterChanged()
				End If
			End Set
		End Property

		#End Region

		#Region "Constructors"

#Disable Warning BC42376 ' Missing XML comment for publicly visible type or member 'ForeignKeyValueFilter.New(ForeignKey, KeyValue, ComparisonOperator)'
		''' <summary>
		''' Each setter raises FilterChanged when its value differs from the field default, so
		''' events can fire during construction.
		''' </summary>
		Public Sub New(ByVal foreignKey as ForeignKey, ByVal fkValue as KeyValue, ByVal op as ComparisonOperator)
#Enable Warning BC42376 ' Missing XML comment for publicly visible type or member 'ForeignKeyValueFilter.New(ForeignKey, KeyValue, ComparisonOperator)'
			MyBase.New()
			Me.Key = foreignKey
			Me.Value = fkValue
			Me.FilterOperator = op
		End Sub

#Disable Warning BC42376 ' Missing XML comment for publicly visible type or member 'ForeignKeyValueFilter.New(ForeignKey, KeyValue)'
		Public Sub New(ByVal foreignKey as ForeignKey, ByVal fkValue as KeyValue)
#Enable Warning BC42376 ' Missing XML comment for publicly visible type or member 'ForeignKeyValueFilter.New(ForeignKey, KeyValue)'
			Me.New(foreignKey, fkValue, ComparisonOperator.EqualsTo)
		End Sub

        #End Region 'Constructors

        #Region "BaseFilter implementation"
		Protected Friend Overrides Function ToSql(ByVal generationArgs as SqlProvider.SqlGenerationArgs, _
													ByRef joinList As TableJoinList) As FilterExpression
            ' A disabled filter yields an empty expression, which
            ' FilterExpressionExecutionSpeedComparer sorts first.
            If Not Enabled Then
                Return New FilterExpression()
            End If
            Return ToSqlClause(Me.Key, Me.AliasInfo, FilterOperator, Me.IsCaseSensitive, Value, generationArgs)
        End Function

        Protected Friend Overrides Function Resolve() As BaseFilter
            ' Nothing to resolve at this point
            Return Me
        End Function

        Protected Friend Overrides Function IsResolved() As Boolean
            Return True
		End Function

		Protected Friend Overrides Function IsFilterForTable(ByVal table as TableDefinition) as Boolean
			If (table Is Nothing) Then
				Throw New ArgumentNullException("table")
			End If
			' Every key column must belong to the table; names match case-insensitively. A key
			' with no columns matches any table.
			For Each fkColumn as BaseColumn In Me.Key.Columns
                If Not StringUtils.InvariantUCase(fkColumn.TableDefinition.Name).Equals(StringUtils.InvariantUCase(table.Name)) Then
                    Return False
                End If
            Next

			Return True
		End Function

        #End Region

        #Region "IML serialization/deserialization"

        ''' <summary>
        ''' De-serializes the internal XML. We have to create a new object locally, as we are in a Shared Method.
        ''' </summary>
        ''' <remarks></remarks>
        Public Overloads Shared Function DeSerializeFromXml(ByVal myElementStr As String) As ForeignKeyValueFilter
            Dim myElement As XmlElement = XmlDataObjectDefinition.MakeXmlElementFromString(myElementStr)

            ' First get the value of the key
            Dim kvString As String = XmlDataObjectDefinition.DeserializeElementNode(myElement, ForeignKeyValueFilter.IML_TAG_FK_VALUE)
            Dim fkValue As KeyValue = Nothing
            ' An empty value element means no value was saved, matching the empty string written
            ' for a Nothing value.
            If Len(kvString) > 0 Then
                fkValue = KeyValue.XmlToKey(kvString)
            End If

            ' GetAttribute returns an empty string when the attribute is missing, and CBool of
            ' that throws.
            Dim enabledStr As Boolean = CBool(myElement.GetAttribute("enabled"))
            Dim fkName As String = XmlDataObjectDefinition.DeserializeElementNode(myElement, ForeignKeyValueFilter.IML_TAG_FK_NAME)
            ' The "tUt" name must match the one used in SerializeToXml.
            Dim bt As BaseTable = XmlDataObjectDefinition.DeserializeBaseTableFromXmlElement(myElement, "tUt")
            Dim fk As ForeignKey = bt.TableDefinition.GetForeignKeyByKeyName(fkName, False)
			Dim aliasString As String = XmlDataObjectDefinition.DeserializeElementNode(myElement,ForeignKeyValueFilter.IML_TAG_KEY_ALIAS)

            Dim opStr As String = XmlDataObjectDefinition.DeserializeElementNode(myElement, ForeignKeyValueFilter.IML_TAG_OPERATOR)
			Dim opCaseSensitive As String = XmlDataObjectDefinition.DeserializeElementNode(myElement, ForeignKeyValueFilter.IML_TAG_CASE_SENSITIVE)

            Dim result As ForeignKeyValueFilter = New ForeignKeyValueFilter(fk, fkValue)
            result._Enabled = enabledStr
            ' Enum.Parse is case-sensitive here, so the name must be exactly what ToString wrote.
            ' An unknown or empty name throws ArgumentException. The field is set directly, so no
            ' FilterChanged is raised.
            result._ComparisonOperator = DirectCast([Enum].Parse(GetType(ComparisonOperator), opStr, False), ComparisonOperator)
			' AliasInfo is always non-Nothing after loading, even if it was Nothing when saved.
			' Only the column alias is restored; the table alias is never written.
			Dim myAliasInfo As New IdentifierAliasInfo()
			myAliasInfo.CurrentColumnAlias = aliasString
			result.AliasInfo = myAliasInfo
			' Boolean.Parse reads the "True"/"False" written by ToString. A missing or other value
			' throws.
			result.IsCaseSensitive = Boolean.Parse(opCaseSensitive)

            Return result
        End Function 'DeSerializeFromXml()

        ''' <summary>
        ''' Serializes the internal XML.
        ''' </summary>
        ''' <remarks></remarks>
        Public Overrides Function SerializeToXml(ByVal name as String) As XmlElement

			Dim result As XmlElement = XmlDataObjectDefinition.MakeXmlElementNode(name)
            result.SetAttribute(BaseFilter.IML_ATTRIBUTE_FILTER_TYPE, BaseFilter.FILTER_TYPE_FOREIGN_KEY_VALUE)
            ' CStr of a Boolean writes "True"/"False", which CBool reads back.
            result.SetAttribute("enabled", CStr(_Enabled))

            Dim valueString As String = ""
            If Not IsNothing(Me.Value) Then
                valueString = Me.Value.ToXmlString()
            End If
			Dim fkValueElement As XmlElement = XmlDataObjectDefinition.MakeXmlElementNode(IML_TAG_FK_VALUE, valueString)
			result.AppendChild(fkValueElement)

			Dim aliasString As String = ""
			If Not Me.AliasInfo Is Nothing Then
				aliasString = Me.AliasInfo.CurrentColumnAlias
			End If
			Dim fkKeyAliasElement As XmlElement = XmlDataObjectDefinition.MakeXmlElementNode(IML_TAG_KEY_ALIAS, aliasString)
			result.AppendChild(fkKeyAliasElement)

			' The key is stored by name and looked up again by name when loading, so the key must
			' be set before serializing.
			Dim fkNameString As String = Me.Key.Name
			Dim fkNameElement As XmlElement = XmlDataObjectDefinition.MakeXmlElementNode(ForeignKeyValueFilter.IML_TAG_FK_NAME, fkNameString)
            result.AppendChild(fkNameElement)

            Dim tUt As XmlElement = XmlDataObjectDefinition.SerializeBaseTableToXmlElement(Me._Key.TableDefinition.CreateBaseTable(), "tUt")
            result.AppendChild(tUt)

            ' The operator is saved by enum member name, so renaming ComparisonOperator members
            ' makes saved XML unreadable.
            Dim opString As String = _ComparisonOperator.ToString()
			Dim opElement As XmlElement = XmlDataObjectDefinition.MakeXmlElementNode(ForeignKeyValueFilter.IML_TAG_OPERATOR, opString)
            result.AppendChild(opElement)

			Dim caseSensitiveElement As XmlElement = XmlDataObjectDefinition.MakeXmlElementNode(ForeignKeyValueFilter.IML_TAG_CASE_SENSITIVE, Me._IsCaseSensitive.ToString)
			result.AppendChild(caseSensitiveElement)

            Return result
        End Function 'SerializeToXml()

		#End Region

        ''' <summary>
        ''' Sets table alias. Used in data methods.
        ''' </summary>
        ''' <param name="tableALias"></param>
        Protected Friend Overrides Sub SetTableAlias(ByVal tableALias As String)
            ' Changing CurrentTableAlias on an existing AliasInfo bypasses the setter and raises
            ' no FilterChanged. Only the branch that creates a new AliasInfo raises one.
            If Not AliasInfo Is Nothing Then
                AliasInfo.CurrentTableAlias = tableALias
            Else
                AliasInfo = New IdentifierAliasInfo()
                AliasInfo.CurrentTableAlias = tableALias
            End If
        End Sub

    End Class

End Namespace
