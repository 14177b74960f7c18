' Maps the QueryDefinition element of a table definition onto objects through XmlSerializer.
' GetFromXMLString is the way in: one serializer built for QueryDefinitionType fills the
' WhereClauseType entries, each with an OperandType, and the AliasType entries from the child
' elements. Property names and the Xml and DefaultValue attributes together fix the XML shape, so
' renaming a property or changing an attribute changes which files still read. Values come back
' exactly as the file holds them, with no checks.
Imports System.Xml.Serialization

' The classes of the table definition (tbf) schema, beside its enums in V.Generated (the
' namespace the table definition routines call Generated).
Namespace Designer.V.Generated

    ''' <summary>
    ''' The query of a virtual table as its table definition file stores it: the QueryDefinition
    ''' element under the definition root, in no XML namespace.
    ''' </summary>
    <System.Serializable(), _
     System.ComponentModel.DesignerCategory("code"), _
     XmlRoot("QueryDefinition", [Namespace]:="", IsNullable:=False)> _
    Public Class QueryDefinitionType

        Private descriptionField As String
        Private whereClauseField() As WhereClauseType
        Private tableAliasesField() As AliasType

        Public Property Description() As String
            Get
                Return Me.descriptionField
            End Get
            Set(ByVal value As String)
                Me.descriptionField = value
            End Set
        End Property

        ''' <summary>
        ''' XmlElement writes each entry as a WhereClause element directly under QueryDefinition,
        ''' with no wrapping element; when the file has none, the property reads as Nothing rather
        ''' than an empty array.
        ''' </summary>
        <XmlElement("WhereClause")> _
        Public Property WhereClause() As WhereClauseType()
            Get
                Return Me.whereClauseField
            End Get
            Set(ByVal value As WhereClauseType())
                Me.whereClauseField = value
            End Set
        End Property

        ''' <summary>
        ''' With no XmlArray attribute the wrapper element takes the property name, TableAliases,
        ''' and each entry is an Alias child; a missing wrapper leaves Nothing, while an empty
        ''' wrapper gives a zero-length array.
        ''' </summary>
        <XmlArrayItem("Alias", IsNullable:=False)> _
        Public Property TableAliases() As AliasType()
            Get
                Return Me.tableAliasesField
            End Get
            Set(ByVal value As AliasType())
                Me.tableAliasesField = value
            End Set
        End Property

        ''' <summary>Reads a QueryDefinition element as the definition file holds it.</summary>
        Public Shared Function GetFromXMLString(ByVal xml As String) As QueryDefinitionType
            ' The XmlSerializer(Type) constructor reuses the serialization assembly it generates
            ' for a type, so building one on every call does not regenerate code each time.
            Dim serializer As New XmlSerializer(GetType(QueryDefinitionType))
            Using reader As New System.IO.StringReader(xml)
                ' Throws InvalidOperationException for text that is not well-formed, for a root
                ' that is not QueryDefinition in no namespace, or for an enum value the enum does
                ' not serialize to; the Using block still disposes the reader.
                Return CType(serializer.Deserialize(reader), QueryDefinitionType)
            End Using
        End Function
    End Class

    <System.Serializable(), System.ComponentModel.DesignerCategory("code")> _
    Public Class WhereClauseType

        ''' <summary>
        ''' Position is kept as written; comparing positions as strings would put "10" before "2".
        ''' </summary>
        Private positionField As String
        Private tableAliasField As String
        Private fieldField As String
        ''' <summary>
        ''' A missing Operator element leaves the enum's zero value, and a missing Operand element
        ''' leaves Nothing.
        ''' </summary>
        Private operatorField As QueryOperatorType
        Private operandField As OperandType
        Private foreignKeyField As String
        ''' <summary>
        ''' These initializers must equal the DefaultValue attributes below: XmlSerializer omits an
        ''' element whose value equals its DefaultValue, and reading leaves the absent field at its
        ''' initializer, so a mismatch changes the value on save and reload.
        ''' </summary>
        Private compareDFKAField As CompareDFKAType = CompareDFKAType.Default
        Private ignoreBlankStringField As IgnoreBlankStringType = IgnoreBlankStringType.No

        Public Property Position() As String
            Get
                Return Me.positionField
            End Get
            Set(ByVal value As String)
                Me.positionField = value
            End Set
        End Property

        Public Property TableAlias() As String
            Get
                Return Me.tableAliasField
            End Get
            Set(ByVal value As String)
                Me.tableAliasField = value
            End Set
        End Property

        Public Property Field() As String
            Get
                Return Me.fieldField
            End Get
            Set(ByVal value As String)
                Me.fieldField = value
            End Set
        End Property

        ''' <summary>
        ''' Brackets let the property take the keyword Operator as its name; the XML element is
        ''' still Operator.
        ''' </summary>
        Public Property [Operator]() As QueryOperatorType
            Get
                Return Me.operatorField
            End Get
            Set(ByVal value As QueryOperatorType)
                Me.operatorField = value
            End Set
        End Property

        Public Property Operand() As OperandType
            Get
                Return Me.operandField
            End Get
            Set(ByVal value As OperandType)
                Me.operandField = value
            End Set
        End Property

        Public Property ForeignKey() As String
            Get
                Return Me.foreignKeyField
            End Get
            Set(ByVal value As String)
                Me.foreignKeyField = value
            End Set
        End Property

        <System.ComponentModel.DefaultValue(CompareDFKAType.Default)> _
        Public Property CompareDFKA() As CompareDFKAType
            Get
                Return Me.compareDFKAField
            End Get
            Set(ByVal value As CompareDFKAType)
                Me.compareDFKAField = value
            End Set
        End Property

        <System.ComponentModel.DefaultValue(IgnoreBlankStringType.No)> _
        Public Property IgnoreBlankString() As IgnoreBlankStringType
            Get
                Return Me.ignoreBlankStringField
            End Get
            Set(ByVal value As IgnoreBlankStringType)
                Me.ignoreBlankStringField = value
            End Set
        End Property
    End Class

    <System.Serializable(), System.ComponentModel.DesignerCategory("code")> _
    Public Class OperandType

        Private typeField As OperandValueType
        Private valueField As String

        Public Property Type() As OperandValueType
            Get
                Return Me.typeField
            End Get
            Set(ByVal value As OperandValueType)
                Me.typeField = value
            End Set
        End Property

        Public Property Value() As String
            Get
                Return Me.valueField
            End Get
            Set(ByVal value As String)
                Me.valueField = value
            End Set
        End Property
    End Class

    <System.Serializable(), System.ComponentModel.DesignerCategory("code")> _
    Public Class AliasType

        ''' <summary>
        ''' Both names are plain text; duplicate alias names are kept as separate entries, since
        ''' nothing here compares them.
        ''' </summary>
        Private aliasNameField As String
        Private tableNameField As String

        Public Property AliasName() As String
            Get
                Return Me.aliasNameField
            End Get
            Set(ByVal value As String)
                Me.aliasNameField = value
            End Set
        End Property

        Public Property TableName() As String
            Get
                Return Me.tableNameField
            End Get
            Set(ByVal value As String)
                Me.tableNameField = value
            End Set
        End Property
    End Class

End Namespace
