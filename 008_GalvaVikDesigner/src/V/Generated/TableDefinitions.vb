' Enumerations for XML-serialized table-definition settings, generated by the xsd tool.
' XmlSerializer writes and reads each member by its own name unless an XmlEnum attribute gives
' other text. CompareDFKAType and IgnoreBlankStringType are option switches, OperandValueType
' lists kinds of operand source, and QueryOperatorType lists comparison operators.
Imports System.Xml.Serialization
Imports System.Xml

Namespace V.Generated

    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")> _
    <System.SerializableAttribute()> _
    Public Enum CompareDFKAType

        [Default]

        Yes

        No
    End Enum

    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")> _
    <System.SerializableAttribute()> _
    Public Enum IgnoreBlankStringType

        Yes

        No
    End Enum

    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")> _
    <System.SerializableAttribute()> _
    Public Enum OperandValueType

        FieldReference

        QueryString

        Constant

        BuiltInFunction

        CustomFunction

        CurrentRow

        FieldCtrl

        Formula
    End Enum

    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")> _
    <System.SerializableAttribute()> _
    Public Enum QueryOperatorType

        ''' <summary>
        ''' The Item names are placeholders, and the serialized text is the attribute's symbol: Item
        ''' reads and writes as "=" and Item4 as "&lt;". lessThan and lessThanOrEqualTo have no
        ''' attribute, so they appear under their own names.
        ''' </summary>
        <System.Xml.Serialization.XmlEnumAttribute("=")> _
        Item

        lessThan

        <System.Xml.Serialization.XmlEnumAttribute(">")> _
        Item1

        <System.Xml.Serialization.XmlEnumAttribute("!=")> _
        Item2

        <System.Xml.Serialization.XmlEnumAttribute(">=")> _
        Item3

        [null]

        <System.Xml.Serialization.XmlEnumAttribute("!null")> _
        null1

        [like]

        <System.Xml.Serialization.XmlEnumAttribute("!like")> _
        [like1]

        startsWith

        endsWith

        contains

        <System.Xml.Serialization.XmlEnumAttribute("!contains")> _
        [contains1]

        lessThanOrEqualTo

        <System.Xml.Serialization.XmlEnumAttribute("<")> _
        Item4

        <System.Xml.Serialization.XmlEnumAttribute("<=")> _
        Item5
    End Enum

End Namespace
