' Enumerations that map Entity Data Model XML attribute values to .NET values for XmlSerializer.
' Each enum's XmlTypeAttribute names the XML namespace it belongs to, and members serialize under
' their own names unless an XmlEnumAttribute gives other text. Pairs such as TAction and TAction1
' share one XML type name but sit in different namespaces, so the trailing 1 only keeps the .NET
' names apart.
#Region "Namespace Imports"

Imports System.Xml.Serialization
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.SchemaManagement

#End Region

#Region "IS Namespace"

Namespace Designer.EdmxDom

    ' NOTE:
    ' 1. Enum Items are by default 'Public' visibility in .Net
    ' 2. All of the classes in this code file are named with prefix "T".

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082")> _
    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.microsoft.com/ado/2006/04/codegeneration")> _
    Public Enum TAccess
        [Public]
        [Internal]
        [Protected]
        [Private]
    End Enum

    ''' <summary>
    ''' The ssdl action allows Restrict, while TAction1 in the edm namespace offers only Cascade and
    ''' None.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082")> _
    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.microsoft.com/ado/2006/04/edm/ssdl")> _
    Public Enum TAction
        Cascade
        Restrict
        None
    End Enum

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082")> _
    <System.Xml.Serialization.XmlTypeAttribute(TypeName:="TAction", [Namespace]:="http://schemas.microsoft.com/ado/2006/04/edm")> _
    Public Enum TAction1
        Cascade
        None
    End Enum

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082")> _
    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.microsoft.com/ado/2006/04/edm")> _
    Public Enum TConcurrencyMode
        None
        Fixed
    End Enum

    ''' <summary>
    ''' XmlEnumAttribute ties each member to its XML text, so XmlSerializer writes Item01 as 0..1,
    ''' Item1 as 1 and Item as *, and reads those texts back into the same members; any other text
    ''' is rejected on reading.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082")> _
    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.microsoft.com/ado/2006/04/edm/ssdl")> _
    Public Enum TMultiplicity
        <System.Xml.Serialization.XmlEnumAttribute("0..1")> _
        Item01
        <System.Xml.Serialization.XmlEnumAttribute("1")> _
        Item1
        <System.Xml.Serialization.XmlEnumAttribute("*")> _
        Item
    End Enum

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082")> _
    <System.Xml.Serialization.XmlTypeAttribute(TypeName:="TMultiplicity", [Namespace]:="http://schemas.microsoft.com/ado/2006/04/edm")> _
    Public Enum TMultiplicity1
        <System.Xml.Serialization.XmlEnumAttribute("0..1")> _
        Item01
        <System.Xml.Serialization.XmlEnumAttribute("1")> _
        Item1
        <System.Xml.Serialization.XmlEnumAttribute("*")> _
        Item
    End Enum

    ''' <summary>
    ''' In is bracketed because it is a Visual Basic keyword, and the XML text stays In.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082")> _
    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.microsoft.com/ado/2006/04/edm/ssdl")> _
    Public Enum TParameterMode
        [In]
        Out
        InOut
    End Enum

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082")> _
    <System.Xml.Serialization.XmlTypeAttribute(TypeName:="TParameterMode", [Namespace]:="http://schemas.microsoft.com/ado/2006/04/edm")> _
    Public Enum TParameterMode1
        [In]
        Out
        InOut
    End Enum

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082")> _
    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.microsoft.com/ado/2006/04/edm/ssdl")> _
    Public Enum TParameterTypeSemantics
        ExactMatchOnly
        AllowImplicitPromotion
        AllowImplicitConversion
    End Enum

    ''' <summary>
    ''' Holds the first two TAccess members under the same codegeneration namespace, with the same
    ''' numbers: Public 0 and Internal 1.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082")> _
    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.microsoft.com/ado/2006/04/codegeneration")> _
    Public Enum TPublicOrInternalAccess
        [Public]
        [Internal]
    End Enum

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082")> _
    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.microsoft.com/ado/2007/12/edm/EntityStoreSchemaGenerator")> _
    Public Enum TSourceType
        ' Summary: Source type is a table.
        Tables
        ' Summary: Source type is a view.
        Views
    End Enum

End Namespace

#End Region
