' XML serialization model for EDMX documents. TEdmx is the Edmx root element, TDataServices holds
' the Schema elements, and EntityContainer1 describes an entity container with its documentation,
' name, Extends attribute and child items. Attributes map each property to an element or XML
' attribute, and children that can be of several kinds share one List(Of Object) whose entries'
' runtime types choose the element names. Serialize and SaveToFile turn a TEdmx into text or a
' file, and Deserialize and LoadFromFile read it back, reporting failures through a Boolean result
' and a ByRef exception instead of throwing.
Option Explicit On
Option Strict Off

Imports System.CodeDom.Compiler
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization


Namespace Designer.EdmxDom

    '''<remarks/>
    <GeneratedCodeAttribute("System.Xml", "2.0.50727.3082"),  _
     DebuggerStepThroughAttribute(),  _
     XmlTypeAttribute(Namespace:="http://schemas.microsoft.com/ado/2007/06/edmx", AnonymousType:=False),  _
     XmlRootAttribute("Edmx", Namespace:="http://schemas.microsoft.com/ado/2007/06/edmx", IsNullable:=False)> _
    Public Class TEdmx

        ''' <summary>
        ''' Holds the Runtime, DataServices and Designer children in document order, and the
        ''' attributes on Items map each runtime type to its element name. An entry of any other
        ''' type makes serialization fail.
        ''' </summary>
        <EditorBrowsableAttribute(EditorBrowsableState.Never)> _
        Private itemsField As List(Of Object)

        <EditorBrowsableAttribute(EditorBrowsableState.Never)> _
        Private versionField As String

        '''<remarks/>
        <XmlElementAttribute("Runtime", GetType(TRuntime)), _
         XmlElementAttribute("DataServices", GetType(TDataServices)), _
         XmlElementAttribute("Designer", GetType(TDesigner))> _
        Public Property Items() As List(Of Object)
            Get
                Return Me.itemsField
            End Get
            Set(ByVal value As List(Of Object))
                Me.itemsField = value
            End Set
        End Property

        '''<remarks/>
        <XmlAttributeAttribute()> _
        Public Property Version() As String
            Get
                Return Me.versionField
            End Get
            Set(ByVal value As String)
                Me.versionField = value
            End Set
        End Property

        Public Sub New()
            ' The list is created here so callers can add children to a new object without a null
            ' check.
            If itemsField Is Nothing Then
                itemsField = New List(Of Object)
            End If
        End Sub

        Public Overridable Function Serialize() As String

            Dim ns As New XmlSerializerNamespaces()
            ' Registers fixed prefixes so the output uses edmx and store instead of prefixes the
            ' serializer would generate.
            ns.Add("edmx", "http://schemas.microsoft.com/ado/2007/06/edmx")
            ns.Add("store", "http://schemas.microsoft.com/ado/2007/12/edm/EntityStoreSchemaGenerator")

            'try to cut off the encoding="utf-16", set to "utf-8", so can display in browser.
            Dim serializer As New XmlSerializer(Me.GetType)
            Dim memStream As New MemoryStream
            ' Writing to a stream produces UTF-8, so the XML declaration names utf-8. The stream
            ' is rewound before reading so that ReadToEnd returns the whole document.
            serializer.Serialize(memStream, Me, ns)
            memStream.Seek(0, SeekOrigin.Begin)
            Dim sr As New StreamReader(memStream)
            Return sr.ReadToEnd

        End Function

        Public Shared Function Deserialize(ByVal xml As String, ByRef obj As TEdmx, ByRef exception As Exception) As Boolean
            exception = Nothing
            obj = Nothing
            Try
                Dim stringInput As New StringReader(xml)
                Dim xmlReader As New XmlTextReader(stringInput)
                ' With no resolver, external references in the input are not fetched while
                ' parsing.
                xmlReader.XmlResolver = Nothing
                Dim serializer As New XmlSerializer(GetType(TEdmx))
                ' Any parse or mapping error, including a Nothing input string, lands in the
                ' catch. obj then stays Nothing and the exception goes back through the ByRef
                ' parameter.
                obj = CType(serializer.Deserialize(xmlReader), TEdmx)
                Return True
            Catch ex As Exception
                exception = ex
                Return False
            End Try
        End Function

        Public Overridable Function SaveToFile(ByVal fileName As String, ByRef exception As Exception) As Boolean
            exception = Nothing
            Try
                Dim content As String = Serialize()
                Dim xmlfile As New FileInfo(fileName)
                ' CreateText creates the file or overwrites an existing one, and WriteLine adds a
                ' line break after the document.
                Using fileWriter As StreamWriter = xmlfile.CreateText
                    fileWriter.WriteLine(content)
                    fileWriter.Close()
                End Using
                Return True
            Catch ex As Exception
                exception = ex
                Return False
            End Try
        End Function

        Public Shared Function LoadFromFile(ByVal fileName As String, ByRef obj As TEdmx, ByRef exception As Exception) As Boolean
            exception = Nothing
            obj = Nothing
            Try
                Dim content As String = Nothing
                ' The whole file is read into a string and then handed to Deserialize, which
                ' reports its own failures through the same obj and exception parameters. File
                ' errors such as a missing path are caught here.
                Using fs As New FileStream(fileName, FileMode.Open, FileAccess.Read)
                    Using sr As New StreamReader(fs)
                        content = sr.ReadToEnd
                        sr.Close()
                        fs.Close()
                    End Using
                End Using
                Return Deserialize(content, obj, exception)
            Catch ex As Exception
                exception = ex
                Return False
            End Try
        End Function

    End Class

    '''<remarks/>
    <GeneratedCodeAttribute("System.Xml", "2.0.50727.3082"),  _
     DebuggerStepThroughAttribute(),  _
     XmlTypeAttribute(Namespace:="http://schemas.microsoft.com/ado/2007/06/edmx")> _
    Public Class TDataServices

        ''' <summary>
        ''' Schema elements are read and written in their own namespace, which differs from the
        ''' namespace of the enclosing DataServices element.
        ''' </summary>
        <EditorBrowsableAttribute(EditorBrowsableState.Never)> _
        Private schemaField As List(Of TSchema1)


        '''<remarks/>
        <XmlElementAttribute("Schema", Namespace:="http://schemas.microsoft.com/ado/2006/04/edm")> _
        Public Property Schema() As List(Of TSchema1)
            Get
                Return Me.schemaField
            End Get
            Set(ByVal value As List(Of TSchema1))
                Me.schemaField = value
            End Set
        End Property

        Public Sub New()
            If schemaField Is Nothing Then
                schemaField = New List(Of TSchema1)
            End If

        End Sub
    End Class


    '''<remarks/>
    <GeneratedCodeAttribute("System.Xml", "2.0.50727.3082"),  _
     DebuggerStepThroughAttribute(),  _
     XmlTypeAttribute(AnonymousType:=True, Namespace:="http://schemas.microsoft.com/ado/2006/04/edm")> _
    Public Class EntityContainer1
        <EditorBrowsableAttribute(EditorBrowsableState.Never)> _
        Private documentationField As TDocumentation1

        ''' <summary>
        ''' Holds the container's FunctionImport, EntitySet and AssociationSet children in document
        ''' order, each kind told apart by its runtime type.
        ''' </summary>
        <EditorBrowsableAttribute(EditorBrowsableState.Never)> _
        Private itemsField As List(Of Object)

        <EditorBrowsableAttribute(EditorBrowsableState.Never)> _
        Private nameField As String

        <EditorBrowsableAttribute(EditorBrowsableState.Never)> _
        Private extendsField As String

        Public Sub New()
            If itemsField Is Nothing Then
                itemsField = New List(Of Object)
            End If

        End Sub

        '''<remarks/>
        Public Property Documentation() As TDocumentation1
            Get
                Return Me.documentationField
            End Get
            Set(ByVal value As TDocumentation1)
                Me.documentationField = value
            End Set
        End Property

        '''<remarks/>
        <XmlElementAttribute("FunctionImport", GetType(EntityContainerFunctionImport)), _
         XmlElementAttribute("EntitySet", GetType(EntityContainerEntitySet1)), _
         XmlElementAttribute("AssociationSet", GetType(EntityContainerAssociationSet1))> _
        Public Property Items() As List(Of Object)
            Get
                Return Me.itemsField
            End Get
            Set(ByVal value As List(Of Object))
                Me.itemsField = value
            End Set
        End Property

        '''<remarks/>
        <XmlAttributeAttribute()> _
        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set(ByVal value As String)
                Me.nameField = value
            End Set
        End Property

        '''<remarks/>
        <XmlAttributeAttribute()> _
        Public Property Extends() As String
            Get
                Return Me.extendsField
            End Get
            Set(ByVal value As String)
                Me.extendsField = value
            End Set
        End Property
    End Class


End Namespace
