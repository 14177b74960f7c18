' Map an XML document whose root ServerPart element holds a mixed run of Extenstions, Folders and
' Files elements, each wrapping repeated Extenstion, Folder or File elements that carry a single
' Name child element. XmlSerializer uses the element name to decide which wrapper class to create
' in ServerPart.Items, and then fills the wrapper's array from its repeated children. All elements
' are unqualified and the root has an empty namespace, so documents must not put these elements in
' a namespace.
Imports System.CodeDom.Compiler
Imports System.ComponentModel
Imports System.Xml.Schema
Imports System.Xml.Serialization

Namespace Designer

    <Serializable(), _
     GeneratedCode("xsd", "2.0.50727.3038"), _
     XmlRoot([Namespace]:="", IsNullable:=False), _
     DesignerCategory("code"), _
     DebuggerStepThrough(), _
     XmlType(AnonymousType:=True)> _
    Public Class ServerPart
        ''' <summary>
        ''' Holds the wrappers in document order, so interleaved or repeated Folders, Files and
        ''' Extenstions elements keep their sequence, and readers must type-check each entry.
        ''' </summary>
        Private itemsField() As Object

        ''' <summary>
        ''' Each XmlElement pairs an element name with a type: reading picks the class from the
        ''' name, and writing picks the name from the runtime type of each entry. An entry of any
        ''' other type cannot be written.
        ''' </summary>
        <XmlElement("Extenstions", GetType(ServerPartExtenstions), Form:=XmlSchemaForm.Unqualified), _
         XmlElement("Folders", GetType(ServerPartFolders), Form:=XmlSchemaForm.Unqualified), _
         XmlElement("Files", GetType(ServerPartFiles), Form:=XmlSchemaForm.Unqualified)> _
        Public Property Items() As Object()
            Get
                Return Me.itemsField
            End Get
            Set(ByVal value As Object())
                Me.itemsField = value
            End Set
        End Property
    End Class

    <Serializable(), _
     GeneratedCode("xsd", "2.0.50727.3038"), _
     DesignerCategory("code"), _
     XmlType(AnonymousType:=True), _
     DebuggerStepThrough()> _
    Public Class ServerPartFolders
        ''' <summary>
        ''' Null means no Folder children were read; on writing, a null array emits no Folder
        ''' elements.
        ''' </summary>
        Private folderField() As ServerPartFoldersFolder

        ''' <summary>
        ''' XmlElement on an array, rather than XmlArray, makes each Folder a direct child of
        ''' Folders with no extra wrapper element.
        ''' </summary>
        <XmlElement("Folder", Form:=XmlSchemaForm.Unqualified)> _
        Public Property Folder() As ServerPartFoldersFolder()
            Get
                Return Me.folderField
            End Get
            Set(ByVal value As ServerPartFoldersFolder())
                Me.folderField = value
            End Set
        End Property
    End Class

    <Serializable(), _
     DesignerCategory("code"), _
     XmlType(AnonymousType:=True), _
     DebuggerStepThrough(), _
     GeneratedCode("xsd", "2.0.50727.3038")> _
    Public Class ServerPartFoldersFolder
        ''' <summary>
        ''' Written as a child element named Name, not as an attribute.
        ''' </summary>
        Private nameField As String

        <XmlElement(Form:=XmlSchemaForm.Unqualified)> _
        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set(ByVal value As String)
                Me.nameField = value
            End Set
        End Property
    End Class

    <Serializable(), _
     GeneratedCode("xsd", "2.0.50727.3038"), _
     DesignerCategory("code"), _
     XmlType(AnonymousType:=True), _
     DebuggerStepThrough()> _
    Public Class ServerPartFiles
        ''' <summary>
        ''' As with Folders, each File element sits directly inside Files; null means none.
        ''' </summary>
        Private fileField() As ServerPartFilesFile

        <XmlElement("File", Form:=XmlSchemaForm.Unqualified)> _
        Public Property File() As ServerPartFilesFile()
            Get
                Return Me.fileField
            End Get
            Set(ByVal value As ServerPartFilesFile())
                Me.fileField = value
            End Set
        End Property
    End Class

    <Serializable(), _
     XmlType(AnonymousType:=True), _
     DesignerCategory("code"), _
     DebuggerStepThrough(), _
     GeneratedCode("xsd", "2.0.50727.3038")> _
    Public Class ServerPartFilesFile
        ''' <summary>
        ''' Read from and written to a Name child element of File.
        ''' </summary>
        Private nameField As String

        <XmlElement(Form:=XmlSchemaForm.Unqualified)> _
        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set(ByVal value As String)
                Me.nameField = value
            End Set
        End Property
    End Class

    <Serializable(), _
     DebuggerStepThrough(), _
     DesignerCategory("code"), _
     XmlType(AnonymousType:=True), _
     GeneratedCode("xsd", "2.0.50727.3038")> _
    Public Class ServerPartExtenstions
        ''' <summary>
        ''' Each Extenstion element sits directly inside Extenstions; null means none.
        ''' </summary>
        Private extenstionField() As ServerPartExtenstionsExtenstion

        <XmlElement("Extenstion", Form:=XmlSchemaForm.Unqualified)> _
        Public Property Extenstion() As ServerPartExtenstionsExtenstion()
            Get
                Return Me.extenstionField
            End Get
            Set(ByVal value As ServerPartExtenstionsExtenstion())
                Me.extenstionField = value
            End Set
        End Property
    End Class

    <Serializable(), _
     XmlType(AnonymousType:=True), _
     DebuggerStepThrough(), _
     GeneratedCode("xsd", "2.0.50727.3038"), _
     DesignerCategory("code")> _
    Public Class ServerPartExtenstionsExtenstion
        ''' <summary>
        ''' Read from and written to a Name child element of Extenstion.
        ''' </summary>
        Private nameField As String

        <XmlElement(Form:=XmlSchemaForm.Unqualified)> _
        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set(ByVal value As String)
                Me.nameField = value
            End Set
        End Property
    End Class
End Namespace
