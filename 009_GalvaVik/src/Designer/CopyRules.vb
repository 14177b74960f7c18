' Holds the copy rules that drive template extraction, and reads and writes them as XML through
' XmlSerializer. CopyTemplateRules carries two arrays, one of folder rules and one of file rules.
' Each rule pairs a source with a destination and has an optional Requirement string. GetFromXML
' builds an instance from a file path, and GetXMLstring turns an instance back into XML text.
' Requirement is stored as an XML attribute that starts as an empty string, and the extractor
' treats an empty requirement as applying to every combination.
Imports System
Imports System.IO
Imports System.Xml.Serialization
Imports System.CodeDom.Compiler
Imports System.ComponentModel

Namespace Designer

    ''' <summary>
    ''' XmlRoot with IsNullable lets a null instance serialize as an element marked xsi:nil. The
    ''' root element takes the class name and has no namespace.
    ''' </summary>
    <GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
    SerializableAttribute(), _
    DebuggerStepThroughAttribute(), _
    DesignerCategoryAttribute("code"), _
    XmlRootAttribute(Namespace:="", IsNullable:=True)> _
    Public Class CopyTemplateRules
        Private copyFolderRulesField() As CopyFolderRuleType
        Private copyFileRulesField() As CopyFileRuleType

        ''' <summary>
        ''' Serialized as a CopyFolderRules wrapper element holding one CopyFolderRule element per
        ''' entry. When the wrapper is absent from the XML, the array stays Nothing.
        ''' </summary>
        <XmlArrayItemAttribute("CopyFolderRule", IsNullable:=False)> _
        Public Property CopyFolderRules() As CopyFolderRuleType()
            Get
                Return Me.copyFolderRulesField
            End Get
            Set(ByVal value As CopyFolderRuleType())
                Me.copyFolderRulesField = value
            End Set
        End Property

        <XmlArrayItemAttribute("CopyFileRule", IsNullable:=False)> _
        Public Property CopyFileRules() As CopyFileRuleType()
            Get
                Return Me.copyFileRulesField
            End Get
            Set(ByVal value As CopyFileRuleType())
                Me.copyFileRulesField = value
            End Set
        End Property

        ''' <summary>
        ''' Serializes this instance into a StringWriter and returns the whole XML document as text.
        ''' Because a StringWriter is used, the XML declaration names utf-16 as the encoding. A new
        ''' serializer is built on every call.
        ''' </summary>
        Public Function GetXMLstring() As String
            Dim serializer As XmlSerializer
            Dim t As Type = GetType(CopyTemplateRules)
            serializer = New XmlSerializer(t)
            Dim sw As New StringWriter
            serializer.Serialize(sw, Me)

            Dim result As String = sw.ToString
            sw.Close()

            Return result
        End Function

        ''' <summary>
        ''' Opens the file at path and deserializes it. The StreamReader is created before the Try,
        ''' so a missing file throws before there is anything to close. After that, the Finally
        ''' closes the reader whether or not deserialization succeeds, and any exception, such as
        ''' malformed XML, reaches the caller.
        ''' </summary>
        Public Shared Function GetFromXML(ByVal path As String) As CopyTemplateRules
            Dim serializer As XmlSerializer
            Dim t As Type = GetType(CopyTemplateRules)
            serializer = New XmlSerializer(t)
            Dim sr As New StreamReader(path)

            Dim result As CopyTemplateRules = Nothing
            Try
                ' Deserialize returns Object, and this assignment converts it to CopyTemplateRules
                ' implicitly.
                result = serializer.Deserialize(sr)
            Finally
                ' Closes the StreamReader.
                sr.Close()
            End Try

            Return result
        End Function

    End Class

    ''' <summary>
    ''' One folder rule. FromFolder and ToFolder are plain strings that the extractor joins to its
    ''' own base folders, replacing {CodeLang} in both with the language.
    ''' </summary>
    <GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
        SerializableAttribute(), _
        DebuggerStepThroughAttribute(), _
        DesignerCategoryAttribute("code")> _
    Public Class CopyFolderRuleType
        Private fromFolderField As String

        Private toFolderField As String

        Private requirementField As String = ""

        Public Property FromFolder() As String
            Get
                Return Me.fromFolderField
            End Get
            Set(ByVal value As String)
                Me.fromFolderField = value
            End Set
        End Property

        Public Property ToFolder() As String
            Get
                Return Me.toFolderField
            End Get
            Set(ByVal value As String)
                Me.toFolderField = value
            End Set
        End Property

        ''' <summary>
        ''' Starts as "", and with DefaultValue("") it is left out of the XML when empty. When the
        ''' attribute is missing on read, this initial value stays, which the extractor reads as no
        ''' restriction.
        ''' </summary>
        <DefaultValueAttribute(""), _
        XmlAttributeAttribute()> _
        Public Property Requirement() As String
            Get
                Return Me.requirementField
            End Get
            Set(ByVal value As String)
                Me.requirementField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Same shape as the folder rule but names a single file, which the extractor maps straight to
    ''' ToFile without scanning directories.
    ''' </summary>
    <GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
        SerializableAttribute(), _
        DebuggerStepThroughAttribute(), _
        DesignerCategoryAttribute("code")> _
    Public Class CopyFileRuleType

        Private fromFileField As String

        Private toFileField As String

        Private requirementField As String = ""

        Public Property FromFile() As String
            Get
                Return Me.fromFileField
            End Get
            Set(ByVal value As String)
                Me.fromFileField = value
            End Set
        End Property

        Public Property ToFile() As String
            Get
                Return Me.toFileField
            End Get
            Set(ByVal value As String)
                Me.toFileField = value
            End Set
        End Property

        <DefaultValueAttribute(""), _
        XmlAttributeAttribute()> _
        Public Property Requirement() As String
            Get
                Return Me.requirementField
            End Get
            Set(ByVal value As String)
                Me.requirementField = value
            End Set
        End Property
    End Class

End Namespace
