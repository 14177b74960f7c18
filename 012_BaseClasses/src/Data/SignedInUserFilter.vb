' A filter that compares a column with the id of the user signed in when SQL is generated. It
' never produces SQL itself. Resolve reads the id from DataAccessSettings.Current, builds a
' ColumnValueFilter with this filter's column, operator and alias info, wraps it in an Or
' CompoundFilter and resolves that. ToSql then delegates to the result. The column, alias info,
' operator and case-sensitivity setters raise the filter-changed event when a value changes.
' SerializeToXml and DeSerializeFromXml round-trip those fields along with the enabled flag.
Imports System.Xml
Imports BaseClasses.Utils

Namespace Data

    <Serializable()> _
    Public Class SignedInUserFilter

        Inherits BaseFilter

#Region "Default Constructor"

        Public Sub New()
        End Sub

        <Obsolete("This constructor will be removed from future versions. Use an overloaded version instead.")> _
        Public Sub New( _
            ByVal column As BaseClasses.Data.BaseColumn, _
            ByVal columnTableAlias As String, _
            ByVal op As ComparisonOperator, _
            ByVal bIsCaseSensitive As Boolean)
            ' Chains with no alias info. An IdentifierAliasInfo is then built only when
            ' columnTableAlias is not Nothing, so an empty string still creates one.
            Me.New(column, CType(Nothing, IdentifierAliasInfo), op, bIsCaseSensitive)
            If Not IsNothing(columnTableAlias) Then
                Me.AliasInfo = New IdentifierAliasInfo(columnTableAlias, Nothing)
            End If
        End Sub

        Public Sub New( _
            ByVal column As BaseClasses.Data.BaseColumn, _
            ByVal aliasInfo As IdentifierAliasInfo, _
            ByVal op As ComparisonOperator, _
            ByVal bIsCaseSensitive As Boolean)

            ' Values are assigned through the properties, so the ClobColumn check and the change
            ' events apply during construction too.
            Me.New()
            Me.Column = column
            Me.AliasInfo = aliasInfo
            Me.FilterOperator = op
            Me.IsCaseSensitive = bIsCaseSensitive

        End Sub

#End Region

        Protected Friend Overrides Function ToSql(ByVal generationArgs As BaseClasses.Data.SqlProvider.SqlGenerationArgs, ByRef joinList As BaseClasses.Data.TableJoinList) As FilterExpression
            ' A disabled filter contributes an empty expression and skips the user lookup
            ' entirely.
            If Me.Enabled = False Then
                Return New FilterExpression()
            End If

            Dim resolvedFilter As BaseFilter = Me.Resolve()
            ' The signed-in id is read again on every call, so cached SQL would not follow a
            ' change of user.
            Return resolvedFilter.ToSql(generationArgs, joinList)
        End Function

        'Gets the id of the current signed-in user and passes it
        'to the rightOperand of ColumnValueFilter.
        Protected Friend Overrides Function Resolve() As BaseFilter
            ' A disabled filter returns itself unchanged instead of a resolved copy.
            If Me.Enabled = False Then
                Return Me
            End If

            Dim da As DataAccessSettings = DataAccessSettings.Current
            Dim userId As String = da.SignedInUserId

            Dim oCompFilter As New CompoundFilter(CompoundFilter.CompoundingOperators.Or_Operator)

            Dim resolvedId As New ColumnValueFilter(Column, userId, Me.FilterOperator, False, Me.AliasInfo)
            oCompFilter.AddFilter(resolvedId)

            Return oCompFilter.Resolve()
        End Function

        ''' <summary>
        ''' Always False, so callers must call Resolve before using this filter's condition.
        ''' </summary>
        Protected Friend Overrides Function IsResolved() As Boolean
            Return False
        End Function

        Protected Friend Overrides Function IsFilterForTable(ByVal table As TableDefinition) As Boolean
            If table Is Nothing Then Throw New ArgumentNullException("table")

            ' Compares the column's table name with the given table's name in invariant upper
            ' case, so casing differences are ignored. Aliases play no part here.
            Return StringUtils.InvariantUCase(Column.TableDefinition.Name).Equals(StringUtils.InvariantUCase(table.Name))
        End Function

        Public Overloads Shared Function DeSerializeFromXml(ByVal myElementStr As String) As SignedInUserFilter
            ' Reads the "Col" child, the two alias nodes, the operator and case-sensitivity nodes,
            ' and the "enabled" attribute. This is the layout SerializeToXml writes.
            Dim xElem As XmlElement = XmlDataObjectDefinition.MakeXmlElementFromString(myElementStr)

            Dim pCol As BaseColumn = XmlDataObjectDefinition.DeserializeColumnFromXmlElement(xElem("Col"))
            Dim pColAlias As String = XmlDataObjectDefinition.DeserializeElementNode(xElem, IML_TAG_COLUMN_ALIAS)
            Dim pTableAlias As String = XmlDataObjectDefinition.DeserializeElementNode(xElem, IML_TAG_COLUMN_TABLE_ALIAS)
            ' A missing attribute reads as "", and converting "" to Boolean throws. The value must
            ' be "True" or "False" in any casing.
            Dim isEnabled As Boolean = CType(xElem.GetAttribute("enabled"), Boolean)

            Dim pOperator As String = XmlDataObjectDefinition.DeserializeElementNode(xElem, IML_TAG_OPERATOR)
            Dim pSensitive As String = XmlDataObjectDefinition.DeserializeElementNode(xElem, IML_TAG_CASE_SENSITIVE)

            Dim aliasInfo As New IdentifierAliasInfo
            aliasInfo.CurrentColumnAlias = pColAlias
            aliasInfo.CurrentTableAlias = pTableAlias

            Dim filter As New SignedInUserFilter(pCol, _
                                                aliasInfo, _
                                                CType([Enum].Parse(GetType(BaseFilter.ComparisonOperator), pOperator, False), BaseFilter.ComparisonOperator), _
                                                Boolean.Parse(pSensitive))
            ' Enabled is set on the field directly after construction, bypassing any logic in an
            ' Enabled setter.
            filter._Enabled = isEnabled

            Return filter
        End Function

        Public Overrides Function SerializeToXml(ByVal name As String) As XmlElement
            Dim xNode As XmlElement = XmlDataObjectDefinition.MakeXmlElementNode(name)
            xNode.SetAttribute(IML_ATTRIBUTE_FILTER_TYPE, FILTER_TYPE_SIGNED_ID_USER)
            ' CType of a Boolean to String gives "True" or "False", which the CType in
            ' DeSerializeFromXml reads back.
            xNode.SetAttribute("enabled", CType(Me._Enabled, String))

            Dim pCol As String = ""
            Dim pTab As String = ""
            ' Without alias info, both alias nodes are written as empty text. Deserializing then
            ' creates an IdentifierAliasInfo holding those empty values, not Nothing.
            If Not Me.AliasInfo Is Nothing Then
                pCol = Me.AliasInfo.CurrentColumnAlias
                pTab = Me.AliasInfo.CurrentTableAlias
            End If

            Dim pColNode As XmlElement = XmlDataObjectDefinition.SerializeColumnToXmlElement(Me._Column)
            Dim pColAlias As XmlElement = XmlDataObjectDefinition.MakeXmlElementNode(IML_TAG_COLUMN_ALIAS, pCol)
            Dim pTableAlias As XmlElement = XmlDataObjectDefinition.MakeXmlElementNode(IML_TAG_COLUMN_TABLE_ALIAS, pTab)
            Dim pOperator As XmlElement = XmlDataObjectDefinition.MakeXmlElementNode(IML_TAG_OPERATOR, Me._ComparisonOperator.ToString())
            Dim pSensitive As XmlElement = XmlDataObjectDefinition.MakeXmlElementNode(IML_TAG_CASE_SENSITIVE, Me._IsCaseSensitive.ToString)

            xNode.AppendChild(pColNode)
            xNode.AppendChild(pColAlias)
            xNode.AppendChild(pTableAlias)
            xNode.AppendChild(pOperator)
            xNode.AppendChild(pSensitive)

            Return xNode
        End Function

        ''' <summary>
        ''' An existing IdentifierAliasInfo is changed in place, which does not pass through the
        ''' AliasInfo setter and so raises no change event. A new one is assigned through the
        ''' setter, which does raise it.
        ''' </summary>
        Protected Friend Overrides Sub SetTableAlias(ByVal tableAlias As String)
            If Not Me.AliasInfo Is Nothing Then
                Me.AliasInfo.CurrentTableAlias = tableAlias
            Else
                Me.AliasInfo = New IdentifierAliasInfo
                Me.AliasInfo.CurrentTableAlias = tableAlias
            End If
        End Sub

        Public Property Column() As BaseClasses.Data.BaseColumn
            Get
                Return _Column
            End Get
            Set(ByVal value As BaseClasses.Data.BaseColumn)
                ' Rejects types derived from ClobColumn; an instance whose exact type is
                ' ClobColumn passes, because IsSubclassOf is false for the type itself.
                If Not IsNothing(value) AndAlso value.GetType.IsSubclassOf(GetType(ClobColumn)) Then Throw New ArgumentOutOfRangeException("value", value, Nothing)

                ' An event is raised only on a real change. While the current column is Nothing,
                ' though, any assignment counts as one, including Nothing again.
                If IsNothing(Me._Column) OrElse Not Me._Column.Equals(value) Then
                    Me._Column = value
                    RaiseFilterChanged()
                End If
            End Set
        End Property
        Private _Column As BaseClasses.Data.BaseColumn

        Public Property AliasInfo() As IdentifierAliasInfo
            Get
                Return Me._AliasInfo
            End Get
            Set(ByVal value As IdentifierAliasInfo)

                ' Nothing replacing Nothing is a no-op. Nothing on either side otherwise counts as
                ' a change, and only two non-Nothing values are compared with Equals.
                If IsNothing(Me._AliasInfo) AndAlso IsNothing(value) Then Return

                If Me._AliasInfo Is Nothing OrElse value Is Nothing OrElse Not Me._AliasInfo.Equals(value) Then
                    Me._AliasInfo = value
                    RaiseFilterChanged()
                End If
            End Set
        End Property
        Private _AliasInfo As IdentifierAliasInfo

        Public Property FilterOperator() As BaseFilter.ComparisonOperator
            Get
                Return _ComparisonOperator
            End Get
            Set(ByVal value As BaseFilter.ComparisonOperator)
                ' Starts at EqualsTo; assigning the same operator again raises no event.
                If _ComparisonOperator <> value Then
                    _ComparisonOperator = value
                    RaiseFilterChanged()
                End If
            End Set
        End Property
        Private _ComparisonOperator As ComparisonOperator = ComparisonOperator.EqualsTo

        Public Property IsCaseSensitive() As Boolean
            Get
                Return _IsCaseSensitive
            End Get
            Set(ByVal value As Boolean)
                ' Defaults to False, i.e. case-insensitive, and only a real change raises the
                ' event.
                If _IsCaseSensitive <> value Then
                    _IsCaseSensitive = value
                    RaiseFilterChanged()
                End If
            End Set
        End Property
        Private _IsCaseSensitive As Boolean = False

    End Class

End Namespace
