' Defines the abstract base for objects that render SQL fragments and round-trip through an XML
' element tagged with a select-type attribute. Subclasses supply ToSql, Resolve and
' SerializeToXml. The shared DeSerializeFromXml reads that attribute and hands the whole element
' to the matching subclass parser. The shared ToJoinSql turns a TableJoinList into one string of
' join clauses.
Imports System.Text
Imports System.Xml

Namespace Data

    ''' <summary>
    ''' Base class for all Sql "builders"
    ''' </summary>
    <Serializable()> _
    Public MustInherit Class BaseSqlBuilder

#Region "IML and attributes constants"
        ''' <summary>
        ''' Attribute on the serialized element whose value decides which subclass parser
        ''' DeSerializeFromXml calls.
        ''' </summary>
        Public Const IML_ATTRIBUTE_SELECT_TYPE As String = "SelctType"
        ''' <summary>
        ''' Possible values of that attribute; DeSerializeFromXml dispatches only on the order-by
        ''' and select-columns values.
        ''' </summary>
        Public Const SELECT_TYPE_ORDER_BY_COLUMNS As String = "OrdByCols"
        Public Const SELECT_TYPE_GROUP_BY_COLUMNS As String = "GroupByCols"
        Public Const SELECT_TYPE_SELECT_COLUMNS As String = "SelctCols"
#End Region

        Protected Friend MustOverride Function ToSql(ByVal generationArgs As SqlProvider.SqlGenerationArgs, ByVal joinList As TableJoinList) As String

        Protected Friend MustOverride Function Resolve(ByVal generationArgs As SqlProvider.SqlGenerationArgs, ByVal joinList As TableJoinList) As BaseSqlBuilder

        ''' <summary>
        ''' Builds one clause per key from GetTableAliasStatmentKeys, separating clauses with single
        ''' spaces. Each clause is the key text followed, if the key has non-blank statements, by "
        ''' on (" with each statement in parentheses and joined by AND. Blank statements are
        ''' dropped, and a key with none gets no on part. Example: key K1 with statements a and b,
        ''' then key K2 with none, gives "K1 on ((a) AND (b)) K2". A Nothing or empty list returns
        ''' an empty string.
        ''' </summary>
        Protected Friend Shared Function ToJoinSql(ByRef joinList As TableJoinList) As String
            Dim s As New StringBuilder(100)
            Dim key As String
            Dim keys As ArrayList
            Dim sbExpression As StringBuilder
            Dim statment As String
            If joinList IsNot Nothing AndAlso joinList.Count > 0 Then
                For Each key In joinList.GetTableAliasStatmentKeys
                    If s.Length > 0 Then
                        s.Append(" ")
                    End If
                    sbExpression = New StringBuilder(100)
                    keys = joinList.GetJoinStatmentsList(key)
                    If keys Is Nothing = False Then
                        For Each statment In keys
                            If Len(Trim(statment)) > 0 Then
                                If sbExpression.Length > 0 Then
                                    sbExpression.Append(" AND ")
                                End If
                                sbExpression.Append("(" & statment & ")")
                            End If
                        Next
                    End If
                    s.Append(key)
                    If Len(Trim(sbExpression.ToString)) > 0 Then
                        s.Append(" on ")
                        s.Append("(" & sbExpression.ToString & ")")
                    End If
                Next
            End If
            Return s.ToString
        End Function

        ''' <summary>
        '''  DeSerializes the provided string into the Select or OrderBy collection.
        ''' </summary>
        ''' <param name="myElementStr">The IML string.</param>
        Public Shared Function DeSerializeFromXml(ByVal myElementStr As String) As BaseSqlBuilder
            Dim myElement As XmlElement
            myElement = XmlDataObjectDefinition.MakeXmlElementFromString(myElementStr)
            Dim selectType As String
            selectType = myElement.GetAttribute(IML_ATTRIBUTE_SELECT_TYPE)
            ' The subclass parser receives OuterXml, so it reparses the full element, attribute
            ' included.
            If selectType = SELECT_TYPE_ORDER_BY_COLUMNS Then
                Return OrderBy.DeSerializeFromXml(myElement.OuterXml)
            ElseIf selectType = SELECT_TYPE_SELECT_COLUMNS Then
                Return SqlBuilderColumnSelection.DeSerializeFromXml(myElement.OuterXml)
            Else
                ' Any other attribute value, the group-by one included, throws with the original
                ' string as the actual value.
                Throw New System.ArgumentOutOfRangeException("myElementStr", CObj(myElementStr), Nothing)
            End If
        End Function

        ''' <summary>
        ''' Serializes this builder to an Xml Element and returns it.
        ''' </summary>
        ''' <param name="name">The name of the element.</param>
        Public MustOverride Function SerializeToXml(ByVal name As String) As XmlElement

    End Class

End Namespace
