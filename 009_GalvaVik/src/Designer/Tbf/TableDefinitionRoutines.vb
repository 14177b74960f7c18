' Converts query definitions between the designer's in-memory QueryDefinition objects and XML
' strings, going through the generated serializable QueryDefinitionType classes. Reading starts in
' GetQueryDefinitionFromXmlStr: it validates the string against a cached schema and deserializes
' it, then ConvertFromXmlQueryDefinition maps the aliases and where clauses into the in-memory
' form. Writing runs the other way, through ConvertToXmlQueryDefinition and XmlSerializer. Each
' where clause travels as a flat string-keyed dictionary whose keys and enum texts are translated
' by paired To/From helpers. The only shared state is the schema cached by the first validation.
#Region " Options "

Option Explicit On
Option Strict On

#End Region

#Region "Imports "

Imports System
Imports System.IO
Imports Microsoft.VisualBasic
Imports Generated = GalvaVik.Designer.V.Generated

#End Region 'Imports

Namespace Designer.Tbf

Friend Class TableDefinitionRoutines

#Region "ConvertQueryDefinition"

    ''' <summary>
    ''' Stays Nothing until the first validateQueryDef call fills it from the schema file on disk;
    ''' later calls reuse it, so the file is read once per process.
    ''' </summary>
    Private Shared _QueryDefSchema As Xml.Schema.XmlSchema = Nothing

    ''' <summary>
    ''' Maps the operator text stored in a where-clause dictionary to the generated enum. The
    ''' accepted strings are exactly those ConvertFromXmlOperatorType emits, so operators read from
    ''' XML convert back unchanged, except Item4 and Item5. Any other text throws ArgumentException,
    ''' including the empty string produced for a null dictionary value.
    ''' </summary>
    Private Shared Function ConvertToXmlOperatorType(ByVal [operator] As String) As Generated.QueryOperatorType
        '=|<|<=|>|!=|>=|IS NULL|IS NOT NULL|contains|not contains|start with|end with|like|not like
        Select Case [operator]
            Case "="
                Return Generated.QueryOperatorType.Item
            Case "<"
                Return Generated.QueryOperatorType.lessThan
            Case "<="
                Return Generated.QueryOperatorType.lessThanOrEqualTo
            Case ">"
                Return Generated.QueryOperatorType.Item1
            Case "!="
                Return Generated.QueryOperatorType.Item2
            Case ">="
                Return Generated.QueryOperatorType.Item3

            Case "IS NULL"
                Return Generated.QueryOperatorType.null
            Case "IS NOT NULL"
                Return Generated.QueryOperatorType.null1
            Case "contains"
                Return Generated.QueryOperatorType.contains
            Case "does not contain"
                Return Generated.QueryOperatorType.contains1
            Case "LIKE START_WITH"
                Return Generated.QueryOperatorType.startsWith
            Case "LIKE END_WITH"
                Return Generated.QueryOperatorType.endsWith
            Case "LIKE"
                Return Generated.QueryOperatorType.like
            Case "NOT LIKE"
                Return Generated.QueryOperatorType.like1

            Case Else
                Throw New ArgumentException("Operator " & [operator] & " is not yet supported in ConvertToXmlOperatorType")
        End Select
    End Function

    ''' <summary>
    ''' Inverse of ConvertToXmlOperatorType. Item4 and Item5 have no strings of their own and
    ''' collapse onto "&lt;" and "&lt;=", so after a round trip they come back as lessThan and
    ''' lessThanOrEqualTo.
    ''' </summary>
    Private Shared Function ConvertFromXmlOperatorType(ByVal xmlOperator As Generated.QueryOperatorType) As String
        '=|<|<=|>|!=|>=|IS NULL|IS NOT NULL|contains|not contains|start with|end with|like|not like

        Select Case xmlOperator
            Case Generated.QueryOperatorType.Item
                Return "="
            Case Generated.QueryOperatorType.lessThan
                Return "<"
            Case Generated.QueryOperatorType.lessThanOrEqualTo
                Return "<="
            Case Generated.QueryOperatorType.Item1
                Return ">"
            Case Generated.QueryOperatorType.Item2
                Return "!="
            Case Generated.QueryOperatorType.Item3
                Return ">="

            Case Generated.QueryOperatorType.null
                Return "IS NULL"
            Case Generated.QueryOperatorType.null1
                Return "IS NOT NULL"
            Case Generated.QueryOperatorType.contains
                Return "contains"
            Case Generated.QueryOperatorType.contains1
                Return "does not contain"
            Case Generated.QueryOperatorType.startsWith
                Return "LIKE START_WITH"
            Case Generated.QueryOperatorType.endsWith
                Return "LIKE END_WITH"
            Case Generated.QueryOperatorType.like
                Return "LIKE"
            Case Generated.QueryOperatorType.like1
                Return "NOT LIKE"

            Case Generated.QueryOperatorType.Item4
                Return "<"
            Case Generated.QueryOperatorType.Item5
                Return "<="

            Case Else
                Throw New ArgumentException("Operator " & [xmlOperator].ToString() & " is not yet supported in ConvertFromXmlOperatorType")
        End Select
    End Function

    ''' <summary>
    ''' Produces the text that ConvertToXmlCompareDFKA parses back; the three names match one to
    ''' one, so this pair round-trips without loss.
    ''' </summary>
    Private Shared Function ConvertFromXMLCompareDFKA(ByVal compareDFKA As Generated.CompareDFKAType) As String
        Select Case compareDFKA
            Case Generated.CompareDFKAType.Default
                Return "Default"
            Case Generated.CompareDFKAType.Yes
                Return "Yes"
            Case Generated.CompareDFKAType.No
                Return "No"
            Case Else
                Throw New ArgumentException("Compare DFKA " & compareDFKA.ToString() & " is not yet supported in ConvertFromXMLCompareDFKA")
        End Select
    End Function

    ''' <summary>
    ''' Only Yes and No have text here; any other enum value throws, which aborts
    ''' ConvertFromXmlWhereClause for the whole clause.
    ''' </summary>
    Private Shared Function ConvertFromXMLIgnoreBlankString(ByVal ignoreBlankString As Generated.IgnoreBlankStringType) As String
        Select Case ignoreBlankString
            Case Generated.IgnoreBlankStringType.Yes
                Return "Yes"
            Case Generated.IgnoreBlankStringType.No
                Return "No"
            Case Else
                Throw New ArgumentException("Ignore Blank String Type " & ignoreBlankString.ToString() & " is not yet supported in ConvertFromXMLIgnoreBlankString")
        End Select
    End Function

    ''' <summary>
    ''' Parses the Operand.Type string, which ConvertFromXmlWhereClause writes with the enum's
    ''' ToString, so the enum member names and the strings accepted here must stay identical.
    ''' </summary>
    Private Shared Function ConvertToXmlOperandValueType(ByVal operandType As String) As Generated.OperandValueType
        '<xsd:simpleType name="OperandValueType">
        '    <xsd:restriction base="xsd:NMTOKEN">
        '      <xsd:enumeration value="Formula"/>
        '      <xsd:enumeration value="FieldReference"/>
        '      <xsd:enumeration value="QueryString"/>
        '      <xsd:enumeration value="Constant"/>
        '      <xsd:enumeration value="BuiltInFunction"/>
        '      <xsd:enumeration value="CustomFunction"/>
        '      <xsd:enumeration value="CurrentRow"/>
        '      <xsd:enumeration value="FieldCtrl"/>
        '    </xsd:restriction>
        '  </xsd:simpleType>
        Select Case operandType
            Case "Formula"
                Return Generated.OperandValueType.Formula
            Case "FieldReference"
                Return Generated.OperandValueType.FieldReference
            Case "QueryString"
                Return Generated.OperandValueType.QueryString
            Case "Constant"
                Return Generated.OperandValueType.Constant
            Case "BuiltInFunction"
                Return Generated.OperandValueType.BuiltInFunction
            Case "CustomFunction"
                Return Generated.OperandValueType.CustomFunction
            Case "CurrentRow"
                Return Generated.OperandValueType.CurrentRow
            Case "FieldCtrl"
                Return Generated.OperandValueType.FieldCtrl
            Case Else
                Throw New ArgumentException("Operand type " & operandType & " is not yet supported in ConvertToXmlOperandValueType")
        End Select
    End Function

    ''' <summary>
    ''' Accepts exactly the three names listed in the schema fragment below; anything else throws.
    ''' </summary>
    Private Shared Function ConvertToXmlCompareDFKA(ByVal compareDFKA As String) As Generated.CompareDFKAType
        'Yes, No or Default.
        '<xsd:simpleType name="CompareDFKAType">
        '  <xsd:restriction base="xsd:NMTOKEN">
        '    <xsd:enumeration value="Yes"/>
        '    <xsd:enumeration value="No"/>
        '    <xsd:enumeration value="Default"/>
        '  </xsd:restriction>
        '</xsd:simpleType>
        Select Case compareDFKA
            Case "Yes"
                Return Generated.CompareDFKAType.Yes
            Case "No"
                Return Generated.CompareDFKAType.No
            Case "Default"
                Return Generated.CompareDFKAType.Default
            Case Else
                Throw New ArgumentException("Compare DFKA " & compareDFKA & " is not yet supported in ConvertToXmlCompareDFKA")
        End Select
    End Function

    ''' <summary>
    ''' Only Yes and No are accepted; Default, though listed in the schema fragment, falls to Case
    ''' Else and throws, as it also has no case in ConvertFromXMLIgnoreBlankString.
    ''' </summary>
    Private Shared Function ConvertToXMLIgnoreBlankString(ByVal ignoreBlankString As String) As Generated.IgnoreBlankStringType
        '(<xsd:attribute name="IgnoreBlankString" 
        'default="Default">
        '      <xsd:simpleType>
        '        <xsd:restriction base="xsd:NMTOKEN">
        '          <xsd:enumeration value="Yes"/>
        '          <xsd:enumeration value="No"/>
        '          <xsd:enumeration value="Default"/>
        '        </xsd:restriction>
        '      </xsd:simpleType>
        '    </xsd:attribute>)
        Select Case ignoreBlankString
            Case "Yes"
                Return Generated.IgnoreBlankStringType.Yes
            Case "No"
                Return Generated.IgnoreBlankStringType.No
            Case Else
                Throw New ArgumentException("Ignore Blank String " & ignoreBlankString & " is not yet supported in ConvertToXMLIgnoreBlankString")
        End Select
    End Function


    ''' <summary>
    ''' Flattens one generated where clause into a Hashtable with the keys ConvertToXmlWhereClause
    ''' understands. Optional members are added only when non-null, while Operator, CompareDFKA and
    ''' IgnoreBlankString are always added as text; an enum value without a mapping in any of these
    ''' throws.
    ''' </summary>
    Private Shared Function ConvertFromXmlWhereClause(ByVal xmlWhereClause As Generated.WhereClauseType) As IDictionary
        Dim clauseAttributes As IDictionary = New Hashtable()

        If (Not xmlWhereClause.Field Is Nothing) Then
            clauseAttributes.Add("Field", xmlWhereClause.Field)
        End If
        If (Not xmlWhereClause.Position Is Nothing) Then
            clauseAttributes.Add("Position", xmlWhereClause.Position)
        End If
        clauseAttributes.Add("Operator", ConvertFromXmlOperatorType(xmlWhereClause.[Operator]))

        ' Supposedly TableAlias is not required, but it was set to be not nullable
        ' in the beginning, so that it can not be null for legacy definitions.
        ' We have trouble when transforming legacy xml to new xml.
        ' Just set attribute if it's not null.
        If (Not xmlWhereClause.TableAlias Is Nothing) Then
            clauseAttributes.Add("TableAlias", xmlWhereClause.TableAlias)
        End If
        If (Not xmlWhereClause.Operand Is Nothing) Then
            ' The operand is split into two keys; its type is stored as the enum member name so
            ' that ConvertToXmlOperandValueType can parse it back.
            clauseAttributes.Add("Operand.Type", xmlWhereClause.Operand.Type.ToString())
            clauseAttributes.Add("Operand.Value", xmlWhereClause.Operand.Value)
        End If
        If (Not xmlWhereClause.ForeignKey Is Nothing) Then
            clauseAttributes.Add("ForeignKey", xmlWhereClause.ForeignKey.ToString())
        End If
        clauseAttributes.Add("CompareDFKA", ConvertFromXMLCompareDFKA(xmlWhereClause.CompareDFKA))
        clauseAttributes.Add("IgnoreBlankString", ConvertFromXMLIgnoreBlankString(xmlWhereClause.IgnoreBlankString))

        Return clauseAttributes
    End Function

    ''' <summary>
    ''' Rebuilds a generated where clause from the dictionary. Each key sets only its own member, so
    ''' key order does not matter; unknown keys and null keys throw ArgumentException, and members
    ''' whose keys are absent keep their generated defaults.
    ''' </summary>
    Private Shared Function ConvertToXmlWhereClause(ByVal clauseAttributes As IDictionary) As Generated.WhereClauseType
        Dim xmlWhereClause As New Generated.WhereClauseType()
        'need to new the Operand if either key exists.
        If clauseAttributes.Contains("Operand.Type") Or clauseAttributes.Contains("Operand.Value") Then
            xmlWhereClause.Operand = New Generated.OperandType()
        End If
        Dim attribute As System.Collections.DictionaryEntry
        Dim clauseValue As String
        For Each attribute In clauseAttributes
            If (Not attribute.Key Is Nothing) Then
                ' A null value becomes an empty string: text members are set to "" rather than
                ' Nothing, and enum keys then fail in their converters.
                clauseValue = ""
                If (Not attribute.Value Is Nothing) Then
                    clauseValue = attribute.Value.ToString()
                End If
                Select Case attribute.Key.ToString()
                    Case "Position"
                        xmlWhereClause.Position = clauseValue
                    Case "Field"
                        xmlWhereClause.Field = clauseValue
                    Case "TableAlias"
                        xmlWhereClause.TableAlias = clauseValue
                    Case "Operator"
                        xmlWhereClause.Operator = ConvertToXmlOperatorType(clauseValue)
                    Case "Operand.Type"
                        xmlWhereClause.Operand.Type = ConvertToXmlOperandValueType(clauseValue)
                    Case "Operand.Value"
                        xmlWhereClause.Operand.Value = clauseValue
                    Case "ForeignKey"
                        xmlWhereClause.ForeignKey = clauseValue
                    Case "CompareDFKA"
                        xmlWhereClause.CompareDFKA = ConvertToXmlCompareDFKA(clauseValue)
                    Case "IgnoreBlankString"
                        xmlWhereClause.IgnoreBlankString = ConvertToXMLIgnoreBlankString(clauseValue)
                    Case Else
                        Throw New ArgumentException("Attribute " & attribute.Key.ToString() & " is not supported for WhereClause")
                End Select
            Else
                Throw New ArgumentException("Empty attribute is not supported for WhereClause")
            End If
        Next
        Return xmlWhereClause
    End Function

    ''' <summary>
    ''' Builds the in-memory definition by copying the description, registering each alias by name
    ''' and table, and adding each where clause under its numeric position together with its
    ''' flattened attributes.
    ''' </summary>
    Private Shared Function ConvertFromXmlQueryDefinition(ByVal xmlQueryDef As Generated.QueryDefinitionType) As Cdf.ComponentDefinitionTypes.QueryDefinition
        Dim queryDef As Cdf.ComponentDefinitionTypes.QueryDefinition = New Cdf.ComponentDefinitionTypes.QueryDefinition()
        queryDef.Description = xmlQueryDef.Description
        Dim tableAlias As Generated.AliasType
        Dim whereClause As Generated.WhereClauseType
        If (Not xmlQueryDef.TableAliases Is Nothing) Then
            For Each tableAlias In xmlQueryDef.TableAliases
                queryDef.AddTableAlias(tableAlias.AliasName, tableAlias.TableName)
            Next
        End If

        If (Not xmlQueryDef.WhereClause Is Nothing) Then
            For Each whereClause In xmlQueryDef.WhereClause
                ' Position is text in the XML; Int32.Parse turns "2" into 2 but throws when
                ' Position is Nothing or not an integer. The text form also stays inside the
                ' attribute dictionary.
                queryDef.AddWhereClause(Int32.Parse(whereClause.Position), ConvertFromXmlWhereClause(whereClause))
            Next
        End If

        Return queryDef
    End Function

    ''' <summary>
    ''' Returns Nothing for a Nothing input. Where clauses are written in whatever order
    ''' queryDef.whereClauses enumerates them, and each entry value must be an IDictionary, or
    ''' DirectCast throws InvalidCastException.
    ''' </summary>
    Friend Shared Function ConvertToXmlQueryDefinition(ByVal queryDef As Cdf.ComponentDefinitionTypes.QueryDefinition) As Generated.QueryDefinitionType
        If (queryDef Is Nothing) Then
            Return Nothing
        End If

        Dim xmlQueryDef As New Generated.QueryDefinitionType()

        xmlQueryDef.Description = queryDef.Description

        Dim whereClauseEntry As IDictionary
        Dim entry As System.Collections.DictionaryEntry

        ' Add all whereClauses
        Dim count As Integer = 0
        ' ReDim to Count - 1 allocates exactly Count slots; with no clauses this is ReDim to -1,
        ' which gives an empty array rather than Nothing.
        ReDim xmlQueryDef.WhereClause(queryDef.whereClauses.Count - 1)
        For Each entry In queryDef.whereClauses
            whereClauseEntry = DirectCast(entry.Value, IDictionary)
            xmlQueryDef.WhereClause(count) = ConvertToXmlWhereClause(whereClauseEntry)
            ' count is the next free slot and ends equal to Count, so every slot is filled.
            count = count + 1
        Next

        ' Add all aliases
        Dim aliases As IDictionary = queryDef.GetAllTableAliases()
        Dim xmlTableAlias As Generated.AliasType
        ' Same sizing rule as for the where clauses; count is reset because it is reused as the
        ' slot index.
        ReDim xmlQueryDef.TableAliases(aliases.Count - 1)
        count = 0
        For Each entry In aliases
            xmlTableAlias = New Generated.AliasType()
            ' CStr throws for a key or value that cannot be converted to String.
            xmlTableAlias.AliasName = CStr(entry.Key)
            xmlTableAlias.TableName = CStr(entry.Value)
            xmlQueryDef.TableAliases(count) = xmlTableAlias
            count = count + 1
        Next

        Return xmlQueryDef
    End Function

    ''' <summary>
    ''' Reads the whole document through a schema-validating reader to check it against
    ''' QueryDefinitionSchema.xsd, without building anything. No validation event handler is
    ''' attached, so the first schema violation or malformed markup raises an exception, which is
    ''' rethrown as InvalidOperationException carrying only the original message. The passed reader
    ''' is consumed and closed, so callers must open a new one to read the content again.
    ''' </summary>
    Private Shared Sub validateQueryDef(ByVal xmlReader As System.Xml.XmlTextReader)
        Dim xmlValReader As System.Xml.XmlValidatingReader = New System.Xml.XmlValidatingReader(xmlReader)
        xmlValReader.ValidationType = System.Xml.ValidationType.Schema
        If (IsNothing(_QueryDefSchema)) Then
            ' The first call loads the schema file and stores the result; later calls add the
            ' cached schema object instead of reading the file again.
            _QueryDefSchema = xmlValReader.Schemas.Add("", SharedUtils.GetDesignerPath("XML", "QueryDefinitionSchema.xsd"))
        Else
            xmlValReader.Schemas.Add(_QueryDefSchema)
        End If
        ' With no resolver, the reader does not fetch external DTDs, entities or schema locations
        ' named inside the document.
        xmlValReader.XmlResolver = Nothing
        Try
            Dim name As String
            ' Validation happens only as nodes are read, so the loop must run to the end of the
            ' document.
            While (xmlValReader.Read())
                name = xmlValReader.Name
            End While
        Catch e As Exception
            Dim message As String = e.Message
            Throw New InvalidOperationException(message)
        Finally
            ' Closing the validating reader also closes the XmlTextReader it wraps.
            xmlValReader.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Parses a query definition XML string in two passes over the same text: a validating pass
    ''' that only checks it, then a deserializing pass. A fresh StringReader and XmlTextReader are
    ''' needed because validateQueryDef consumes and closes the first pair. Failures in either pass
    ''' surface as InvalidOperationException.
    ''' </summary>
    Friend Shared Function GetQueryDefinitionFromXmlStr(ByVal queryDefXmlStr As String) As Cdf.ComponentDefinitionTypes.QueryDefinition
        Dim xmlStringReader As New StringReader(queryDefXmlStr)
        Dim xmlReader As System.Xml.XmlTextReader = New System.Xml.XmlTextReader(xmlStringReader)
        xmlReader.XmlResolver = Nothing
        validateQueryDef(xmlReader)

        ' queryDefXmlStr is valid now, continue processing here.
        xmlStringReader = New StringReader(queryDefXmlStr)
        xmlReader = New System.Xml.XmlTextReader(xmlStringReader)
        xmlReader.XmlResolver = Nothing

        Dim xmlSerializer As New System.Xml.Serialization.XmlSerializer(GetType(Generated.QueryDefinitionType))

        Dim xmlQueryDef As Generated.QueryDefinitionType
        Try
            ' Deserialization errors are rethrown as InvalidOperationException with only the
            ' message kept, the same way validateQueryDef reports errors.
            xmlQueryDef = CType(xmlSerializer.Deserialize(xmlReader), Generated.QueryDefinitionType)
        Catch e As Exception
            Dim message As String = e.Message
            Throw New InvalidOperationException(message)
        Finally
        End Try

        Return ConvertFromXmlQueryDefinition(xmlQueryDef)
    End Function

    '/// <summary>
    '/// Generate XML tbf file based on internal data.
    '/// </summary>
    Friend Shared Function GetXmlStrFromQueryDefinition(ByVal queryDef As Cdf.ComponentDefinitionTypes.QueryDefinition) As String
        ' Nothing in gives Nothing out; otherwise the definition is converted and passed to the
        ' overload taking the generated type.
        If (queryDef Is Nothing) Then
            Return Nothing
        End If

        Dim xmlQueryDef As Generated.QueryDefinitionType = ConvertToXmlQueryDefinition(queryDef)
        Return GetXmlStrFromQueryDefinition(xmlQueryDef)
    End Function

    ''' <summary>
    ''' Serializes the generated object to a string, then parses that string again so that only the
    ''' root element's markup is returned. Returns Nothing for a Nothing input.
    ''' </summary>
    Friend Shared Function GetXmlStrFromQueryDefinition(ByVal xmlQueryDef As Generated.QueryDefinitionType) As String
        If (xmlQueryDef Is Nothing) Then
            Return Nothing
        End If

        ' Make the output prettier
        Dim xmlStringWriter As New StringWriter()
        Dim xmlWriter As System.Xml.XmlWriter = New System.Xml.XmlTextWriter(xmlStringWriter)
        Dim xmlSerailizer As New System.Xml.Serialization.XmlSerializer(GetType(Generated.QueryDefinitionType))
        xmlSerailizer.Serialize(xmlWriter, xmlQueryDef)
        xmlWriter.Flush()
        ' Closing finishes the writer before the builder is read, so the serialized text is
        ' complete.
        xmlWriter.Close()

        Dim sb As System.Text.StringBuilder = xmlStringWriter.GetStringBuilder()
        xmlStringWriter.Flush()
        xmlStringWriter.Close()

        Dim xmlstr As String = sb.ToString()
        Dim xdoc As New System.Xml.XmlDocument()
        xdoc.LoadXml(xmlstr)
        ' The serializer writes an XML declaration as the document's first node, so NextSibling is
        ' the root element; returning its OuterXml drops the declaration, which would otherwise
        ' name the StringWriter's UTF-16 encoding.
        Return xdoc.FirstChild.NextSibling.OuterXml
    End Function

#End Region 'ConvertQueryDefinition
End Class

End Namespace
