' Holds one condition of a query's where clause for XML serialization: its position, table alias,
' field, operator, operand and two option enums. QueryStep.MapWhereClauseFromCBF fills one from
' each hashtable in a query definition, converting strings to the enum and operator forms stored
' here.
Imports System.Xml.Serialization

Namespace Designer
    <System.Serializable(), _
     System.CodeDom.Compiler.GeneratedCode("xsd", "2.0.50727.42"), _
     System.ComponentModel.DesignerCategory("code")> _
        Public Class WhereClauseType

        ''' <summary>
        ''' MapWhereClauseFromCBF accepts Position as either a string, parsed with Integer.Parse, or
        ''' a boxed Integer.
        ''' </summary>
        Private positionField As Integer = 0

        Private tableAliasField As String = ""

        Private fieldField As String  = ""

        Private operatorField As String = ""

        ''' <summary>
        ''' Left Nothing unless the source hashtable has both an operand type and an operand value.
        ''' </summary>
        Private operandField As OperandType

        ''' <summary>
        ''' Starts at Default; the mapper accepts only the strings Default, Yes or No and throws
        ''' ArgumentException for anything else.
        ''' </summary>
        Private compareDFKAField As CompareDFKAType = CompareDFKAType.Default

        Private ignoreBlankStringField As IgnoreBlankStringType = IgnoreBlankStringType.No

        Public Property Position() As Integer
            Get
                Return Me.positionField
            End Get
            Set
                Me.positionField = value
            End Set
        End Property

        Public Property TableAlias() As String
            Get
                Return Me.tableAliasField
            End Get
            Set
                Me.tableAliasField = value
            End Set
        End Property

        Public Property Field() As String
            Get
                Return Me.fieldField
            End Get
            Set
                Me.fieldField = value
            End Set
        End Property

        ''' <summary>
        ''' Bracketed because Operator is a VB keyword; it holds converted tokens, so IS NULL is
        ''' stored as null and LIKE START_WITH as startsWith.
        ''' </summary>
        Public Property [Operator]() As String
            Get
                Return Me.operatorField
            End Get
            Set
                Me.operatorField = value
            End Set
        End Property

        Public Property Operand() As OperandType
            Get
                Return Me.operandField
            End Get
            Set
                Me.operandField = value
            End Set
        End Property

        <System.ComponentModel.DefaultValue(0)> _
        Public Property CompareDFKA() As CompareDFKAType
            Get
                Return Me.compareDFKAField
            End Get
            Set
                Me.compareDFKAField = value
            End Set
        End Property

        <System.ComponentModel.DefaultValue(1)> _
        Public Property IgnoreBlankString() As IgnoreBlankStringType
            Get
                Return Me.ignoreBlankStringField
            End Get
            Set
                Me.ignoreBlankStringField = value
            End Set
        End Property
    End Class
End Namespace
