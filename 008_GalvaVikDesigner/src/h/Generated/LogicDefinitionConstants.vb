' Enumerations generated by the xsd tool give the fixed value sets that logic definitions use when
' serialized to and from XML. They hold no state or behavior. XmlEnum attributes map some members
' to operator text such as "=" or "!contains", and members without the attribute serialize under
' their own names.
Option Strict On

Namespace h.Generated
        <System.Serializable(), _
         System.CodeDom.Compiler.GeneratedCode("xsd", "2.0.50727.42")> _
        Public Enum CompareDFKAType
            ''' <summary>
            ''' Default is bracketed because it is a Visual Basic keyword.
            ''' </summary>
            [Default]
            Yes
            No
        End Enum

	<System.Serializable(), _
	 System.CodeDom.Compiler.GeneratedCode("xsd", "2.0.50727.42")> _
	Public Enum IgnoreBlankStringType
		Yes
		No
	End Enum

	<System.Serializable(), _
	 System.CodeDom.Compiler.GeneratedCode("xsd", "2.0.50727.42")> _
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

    <System.Serializable(), _
     System.CodeDom.Compiler.GeneratedCode("xsd", "2.0.50727.42")> _
    Public Enum QueryOperatorType
            ''' <summary>
            ''' Assigned numbers fix the stored integer order, but XML carries the XmlEnum text, so
            ''' Item4 round-trips as "&lt;" despite its late position.
            ''' </summary>
            <System.Xml.Serialization.XmlEnum("=")> _
            Item = 0
            lessThan = 1
            <System.Xml.Serialization.XmlEnum(">")> _
            Item1 = 2
            <System.Xml.Serialization.XmlEnum("!=")> _
            Item2 = 3
            <System.Xml.Serialization.XmlEnum(">=")> _
            Item3 = 4
            null = 5
            <System.Xml.Serialization.XmlEnum("!null")> _
            null1 = 6
            ''' <summary>
            ''' Brackets are needed because Like is a Visual Basic operator keyword.
            ''' </summary>
            [like] = 7
            <System.Xml.Serialization.XmlEnum("!like")> _
            like1 = 8
            startsWith = 9
            endsWith = 10
            contains = 11
            <System.Xml.Serialization.XmlEnum("!contains")> _
            contains1 = 12
            lessThanOrEqualTo = 13
            <System.Xml.Serialization.XmlEnum("<")> _
            Item4 = 14
            <System.Xml.Serialization.XmlEnum("<=")> _
            Item5 = 15
        End Enum
End Namespace
