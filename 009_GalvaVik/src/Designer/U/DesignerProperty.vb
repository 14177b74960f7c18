' Maps XML to classes for XmlSerializer, where each public property's attribute decides whether it
' is read as a child element, an attribute, or caught by a wildcard. Connection and Options share
' one XML namespace and each holds a DesignerProperty list; EntityContainer, ComplexType and
' Property share another and are marked anonymous, so no named schema type is emitted for them.
' ComplexType owns its Property list, and both keep unmatched content in Any lists so it survives
' a read and write round trip.
Option Strict Off

Imports System.ComponentModel
Imports System.Xml
Imports System.Xml.Serialization

Namespace Designer.U

    <XmlType(Namespace:="http://schemas.microsoft.com/ado/2007/06/edmx")> _
    <System.Diagnostics.DebuggerStepThroughAttribute()> _
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082")> _
    Public Class Connection

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Friend designerInfoPropertySetField As List(Of DesignerProperty)

    End Class

    <XmlType(Namespace:="http://schemas.microsoft.com/ado/2007/06/edmx")> _
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082")> _
    <System.Diagnostics.DebuggerStepThroughAttribute()> _
    Public Class Options

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Friend designerInfoPropertySetField As List(Of DesignerProperty)

    End Class

    <System.Diagnostics.DebuggerStepThroughAttribute()> _
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082")> _
    <XmlType(AnonymousType:=True, Namespace:="http://schemas.microsoft.com/ado/2006/04/edm")> _
    Public Class EntityContainer

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Friend documentationField As Documentation

        ''' <summary>
        ''' Holds entries of mixed types as Object, so callers must test and cast each one.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never)> _
        Friend itemsField As List(Of Object)

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Friend nameField As String

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Friend extendsField As String

    End Class

    <System.Diagnostics.DebuggerStepThroughAttribute()> _
    <XmlType(AnonymousType:=True, Namespace:="http://schemas.microsoft.com/ado/2006/04/edm")> _
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082")> _
    Public Class ComplexType

        ''' <summary>
        ''' XmlSerializer skips Friend fields, so all reading and writing goes through the public
        ''' properties below, which hand list references straight through without copying.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never)> _
        Friend documentationField As Documentation

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Friend propertyField As List(Of [Property])

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Friend anyField As List(Of XmlElement)

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Friend nameField As String

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Friend baseTypeField As String

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Friend anyAttrField As List(Of XmlAttribute)


        ''' <summary>
        ''' Brackets escape the keyword Property. XmlElement on a list writes no wrapper, so two
        ''' entries appear as two sibling Property children of ComplexType; IsNullable False means a
        ''' Nothing entry writes no xsi:nil element.
        ''' </summary>
        <XmlElement("Property", IsNullable:=False)> _
        Public Property [Property]() As List(Of [Property])
            Get
                Return Me.propertyField
            End Get
            Set(value As List(Of [Property]))
                Me.propertyField = value
            End Set
        End Property


        ''' <summary>
        ''' With no XML attribute this maps to a child element named Documentation by default, and a
        ''' Nothing value is left out.
        ''' </summary>
        Public Property Documentation() As Documentation
            Get
                Return Me.documentationField
            End Get
            Set(value As Documentation)
                Me.documentationField = value
            End Set
        End Property


        ''' <summary>
        ''' On read, child elements matched by no other member land here, so unknown content
        ''' survives a round trip; Any is bracketed because it is a keyword.
        ''' </summary>
        <XmlAnyElement()> _
        Public Property [Any]() As List(Of XmlElement)
            Get
                Return Me.anyField
            End Get
            Set(value As List(Of XmlElement))
                Me.anyField = value
            End Set
        End Property

        ''' <summary>
        ''' Read from and written to the Name attribute of the element rather than a child element.
        ''' </summary>
        <XmlAttribute()> _
        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set(value As String)
                Me.nameField = value
            End Set
        End Property

        <XmlAttribute()> _
        Public Property BaseType() As String
            Get
                Return Me.baseTypeField
            End Get
            Set(value As String)
                Me.baseTypeField = value
            End Set
        End Property


        ''' <summary>
        ''' Collects attributes matched by neither Name nor BaseType, so they are written back
        ''' unchanged.
        ''' </summary>
        <XmlAnyAttribute()> _
        Public Property AnyAttr() As List(Of XmlAttribute)
            Get
                Return Me.anyAttrField
            End Get
            Set(value As List(Of XmlAttribute))
                Me.anyAttrField = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Follows the same mapping pattern as ComplexType and appears as the items of its Property
    ''' list.
    ''' </summary>
    <XmlType(AnonymousType:=True, Namespace:="http://schemas.microsoft.com/ado/2006/04/edm")> _
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082")> _
    <System.Diagnostics.DebuggerStepThroughAttribute()> _
    Public Class [Property]

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Friend documentationField As Documentation

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Friend anyField As List(Of XmlElement)

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Friend nameField As String

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Friend typeField As String


        Public Property Documentation() As Documentation
            Get
                Return Me.documentationField
            End Get
            Set(value As Documentation)
                Me.documentationField = value
            End Set
        End Property


        ''' <summary>
        ''' Unknown child elements of a single Property element collect here.
        ''' </summary>
        <XmlAnyElement()> _
        Public Property [Any]() As List(Of XmlElement)
            Get
                Return Me.anyField
            End Get
            Set(value As List(Of XmlElement))
                Me.anyField = value
            End Set
        End Property


        <XmlAttribute()> _
        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set(value As String)
                Me.nameField = value
            End Set
        End Property

    End Class

End Namespace
