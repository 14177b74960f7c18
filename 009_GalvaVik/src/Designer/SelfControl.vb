' Holds page-level settings as string properties over XML-serializable backing fields: names,
' titles, a description, an output directory, layout and master-layout names, a page type and a
' device size. Most fields start as empty strings, but version, generator, page title and device
' size have fixed non-empty defaults. Initialise overlays a prototype's values onto this instance
' and copies a string only when the prototype's value is not Nothing.
Imports Microsoft.VisualBasic
Imports System

Namespace Designer

'<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
Serializable(), _
System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class SelfControl

    '<remarks/>
    Public Property Name() As String
        Get
            Return Me.nameField
        End Get
        Set(ByVal value As String)
            Me.nameField = value
        End Set
    End Property

    '<remarks/>
    Public Property Version() As String
        Get
            Return Me.versionField
        End Get
        Set(ByVal value As String)
            Me.versionField = value
        End Set
    End Property

    '<remarks/>
    Public Property Generator() As String
        Get
            Return Me.generatorField
        End Get
        Set(ByVal value As String)
            Me.generatorField = value
        End Set
    End Property

    '<remarks/>
    Public Property Title() As String
        Get
            Return Me.titleField
        End Get
        Set(ByVal value As String)
            Me.titleField = value
        End Set
    End Property

    '<remarks/>
    Public Property Description() As String
        Get
            Return Me.descriptionField
        End Get
        Set(ByVal value As String)
            Me.descriptionField = value
        End Set
    End Property

    '<remarks/>
    Public Property DisplayName() As String
        Get
            Return Me.displayNameField
        End Get
        Set(ByVal value As String)
            Me.displayNameField = value
        End Set
    End Property

    '<remarks/>
    Public Property GenerateDirectory() As String
        Get
            Return Me.generateDirectoryField
        End Get
        Set(ByVal value As String)
            Me.generateDirectoryField = value
        End Set
    End Property

    '<remarks/>
    Public Property Layout() As String
        Get
            Return Me.layoutField
        End Get
        Set(ByVal value As String)
            Me.layoutField = value
        End Set
    End Property

    '<remarks/>
    Public Property Type() As String
        Get
            Return Me.typeField
        End Get
        Set(ByVal value As String)
            Me.typeField = value
        End Set
    End Property

    '<remarks/>
    Public Property PageLayoutName() As String
        Get
            Return Me.pageLayoutNameField
        End Get
        Set(ByVal value As String)
            Me.pageLayoutNameField = value
        End Set
    End Property

    'Page Title
    '<remarks/>
    Public Property PageTitle() As String
        Get
            Return Me.pageTitleField
        End Get
        Set(ByVal value As String)
            Me.pageTitleField = value
        End Set
    End Property

    '<remarks/>
    Public Property RootLayout() As String
        Get
            Return Me.rootLayoutField
        End Get
        Set(ByVal value As String)
            Me.rootLayoutField = value
        End Set
    End Property

    '<remarks/>
    Public Property MasterLayout() As String
        Get
            Return Me.masterLayoutField
        End Get
        Set(ByVal value As String)
            Me.masterLayoutField = value
        End Set
    End Property

    '<remarks/>
    Public Property PopupMasterLayout() As String
        Get
            Return Me.popupMasterLayoutField
        End Get
        Set(ByVal value As String)
            Me.popupMasterLayoutField = value
        End Set
    End Property

    '<remarks/>
    Public Property NewWindowMasterLayout() As String
        Get
            Return Me.newWindowMasterLayoutField
        End Get
        Set(ByVal value As String)
            Me.newWindowMasterLayoutField = value
        End Set
    End Property

    '<remarks/>
    <System.ComponentModel.DefaultValueAttribute("")> _
    Public Property TopMasterLayout() As String
        Get
            ' With DefaultValue(""), XmlSerializer omits this element when the value is an empty
            ' string, and reading XML without the element leaves the empty-string initializer in
            ' place.
            Return Me.topMasterLayoutField
        End Get
        Set(ByVal value As String)
            Me.topMasterLayoutField = value
        End Set
    End Property

    '<remarks/>
    Public Property DeviceSize() As String
        Get
            Return Me.deviceSizeField
        End Get
        Set(ByVal value As String)
            Me.deviceSizeField = value
        End Set
    End Property

    Private nameField As String = ""
    ''' <summary>
    ''' Version and Generator start with fixed non-empty values, so a new instance serializes them
    ''' even if they are never set.
    ''' </summary>
    Private versionField As String = "5.1"
    Private generatorField As String = "GalvaVik Designer"
    Private titleField As String = ""
    Private descriptionField As String = ""
    Private displayNameField As String = ""
    Private generateDirectoryField As String = ""
    Private layoutField As String = ""
    Private typeField As String = ""
    Private pageLayoutNameField As String = ""
    ''' <summary>
    ''' PageTitle starts as the literal text "PageTitle", not as an empty string.
    ''' </summary>
    Private pageTitleField As String = "PageTitle"
    Private rootLayoutField As String = ""
    Private masterLayoutField As String = ""
    Private popupMasterLayoutField As String = ""
    Private newWindowMasterLayoutField As String = ""
    Private topMasterLayoutField As String = ""
    ''' <summary>
    ''' DeviceSize defaults to "Large" for new instances and for deserialized instances whose XML
    ''' lacks the element.
    ''' </summary>
    Private deviceSizeField As String = "Large"

    ''''''Initialisation, S.C=Page level metadata

    Friend Sub Initialise(ByVal scproto As SelfControl)
        ' A Nothing prototype leaves all values as they are.
        If IsNothing(scproto) Then
            Return
        End If

        ' Every copy here is guarded the same way: only a Nothing string on the prototype is
        ' skipped, while an empty string overwrites this instance's value.
        Dim s As String = scproto.Description
        If Not IsNothing(s) Then
            Me.Description = s
        End If

        s = scproto.DisplayName
        If Not IsNothing(s) Then
            Me.DisplayName = s
        End If

        ' GenerateDirectory follows the same rule, so an empty value on the prototype clears this
        ' instance's directory.
        s = scproto.GenerateDirectory
        If Not IsNothing(s) Then
            Me.GenerateDirectory = s
        End If

        'client side implementation of device size will only do the thing we set for sizes
        'page.sc.layou will also have to set accouring to  device size for modern clint sice.

        s = scproto.DeviceSize
        If Not IsNothing(s) Then
            Me.DeviceSize = s
        End If

        ' Copying Generator and Version replaces this instance's fixed defaults with whatever the
        ' prototype holds, including the prototype's own defaults.
        s = scproto.Generator
        If Not IsNothing(s) Then
            Me.Generator = s
        End If

        s = scproto.Layout
        If Not IsNothing(s) Then
            Me.Layout = s
        End If

        ' Name is taken from the prototype as well, so after Initialise two pages built from the
        ' same prototype share a Name until one of them is changed.
        s = scproto.Name
        If Not IsNothing(s) Then
            Me.Name = s
        End If

        s = scproto.Title
        If Not IsNothing(s) Then
            Me.Title = s
        End If

        s = scproto.Type
        If Not IsNothing(s) Then
            Me.Type = s
        End If

        s = scproto.Version
        If Not IsNothing(s) Then
            Me.Version = s
        End If

        ' PageTitle is the last member Initialise copies; layout-name members that are not
        ' assigned above keep this instance's values.
        s = scproto.PageTitle
        If Not IsNothing(s) Then
            Me.PageTitle = s
        End If

    End Sub
End Class

End Namespace
