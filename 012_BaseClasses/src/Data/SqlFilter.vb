' Holds raw SQL text as a filter. ToSql returns the text in parentheses, or an empty
' FilterExpression when the filter is disabled or the text is empty. The filter needs no resolving
' or aliasing and matches every table. It is written to XML as an Sql element plus an enabled
' attribute, and read back from that.
Imports System.Xml

Namespace Data

''' <summary>
''' A filter given as SQL text, used as the WHERE expression as it stands.
''' </summary>
<Serializable()>
Public Class SqlFilter
    Inherits BaseFilter

    Public Const IML_TAG_SQL As String = "Sql"

    Public Sub New(ByVal sqlExpression As String)
        Me.SqlExpression = sqlExpression
    End Sub

    Public Property SqlExpression() As String

    Protected Friend Overrides Function ToSql(ByVal generationArgs As SqlProvider.SqlGenerationArgs, ByRef joinList As TableJoinList) As FilterExpression
        If Not Me.Enabled OrElse String.IsNullOrEmpty(Me.SqlExpression) Then Return New FilterExpression
        ' The parentheses keep the text's own AND/OR grouped when it is combined with other
        ' conditions: "a=1 OR b=2" ANDed with "c=3" stays "(a=1 OR b=2) AND c=3".
        Return New FilterExpression("(" & Me.SqlExpression & ")", FilterExpression.ExpressionProperties.Unspecified)
    End Function

    Protected Friend Overrides Function Resolve() As BaseFilter
        Return Me
    End Function

    Protected Friend Overrides Function IsResolved() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' The text names no table, so it is taken to apply to any.
    ''' </summary>
    Protected Friend Overrides Function IsFilterForTable(ByVal table As TableDefinition) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' The text has no table reference to re-alias, so there is nothing to change.
    ''' </summary>
    Protected Friend Overrides Sub SetTableAlias(ByVal tableALias As String)
    End Sub

    Public Overrides Function SerializeToXml(ByVal name As String) As XmlElement
        Dim myElement As XmlElement = XmlDataObjectDefinition.MakeXmlElementNode(name)
        myElement.SetAttribute(IML_ATTRIBUTE_FILTER_TYPE, FILTER_TYPE_SQL)
        ' The flag is written as "True" or "False", which the CType to Boolean in
        ' DeSerializeFromXml reads back.
        myElement.SetAttribute("enabled", CType(Me._Enabled, String))
        myElement.AppendChild(XmlDataObjectDefinition.MakeXmlElementNode(IML_TAG_SQL, Me.SqlExpression))
        Return myElement
    End Function

    Public Shared Shadows Function DeSerializeFromXml(ByVal myElementStr As String) As SqlFilter
        Dim myElement As XmlElement = XmlDataObjectDefinition.MakeXmlElementFromString(myElementStr)
        Dim filter As New SqlFilter(XmlDataObjectDefinition.DeserializeElementNode(myElement, IML_TAG_SQL))
        filter._Enabled = CType(myElement.GetAttribute("enabled"), Boolean)
        Return filter
    End Function

End Class

End Namespace
