' Presents an image field of a designed page in a property grid, exposing its settings for
' application generation, pop-ups and image sizing as attributed properties. Each instance wraps
' one ComponentAttributeGroup handed to the constructor. Control type, security, custom properties
' and database field are worked out from constants or from that group on every read, and their
' setters keep nothing. The pop-up and image settings are plain stored values that start as empty
' strings and are edited directly in the grid through the declared type converters.
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Windows.Forms.Design
Imports System.ComponentModel
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Drawing.Design
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf
Imports Microsoft.Win32
Namespace DesignerUI.Controls
<System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
Public Class FieldValue_Image : Inherits System.Web.UI.WebControls.Image

    ''' <summary>
    ''' The group that the derived properties read from; it is assigned only by the constructor, so
    ''' Security and TableField reflect the group's current state at each read rather than a
    ''' snapshot.
    ''' </summary>
    Dim comp As ComponentAttributeGroup
    Public Sub New(ByVal comp As ComponentAttributeGroup)
        Me.comp = comp
    End Sub

    <CategoryAttribute("[Application generation]"), _
    DescriptionAttribute("The type of control to display."), _
    DisplayNameAttribute("Control type"), _
    DefaultValueAttribute("Image"), _
     EditorAttribute(GetType(PropertyUITypeEditor), GetType(UITypeEditor))> _
     Public Property ControlType() As Object
        Get
            ' Always reports the fixed text "Image"; the empty setter means any value picked in
            ' the grid's editor is not kept by this object.
            Return "Image"
        End Get
        Set(ByVal Value As Object)

        End Set
    End Property

    <Category("[Application generation]"), _
    Description("A semi-colon (';') separated list of permitted security role names."), Editor(GetType(PropertyUITypeEditor), GetType(UITypeEditor))> _
    <DisplayName("Security")> _
    Public Property Security() As Object
        Get
            ' Built fresh on each read by the shared helper from the wrapped group, so changes
            ' made to the group show the next time the grid reads the property.
            Return PropertyGridUtils.GetSecurityText(comp)
        End Get
        Set(ByVal Value As Object)
        End Set
    End Property

    <Category("[Application generation]"), _
    Description("Additional user-defined properties passed through to the generated ASP.NET controls."), Editor(GetType(PropertyUITypeEditor), GetType(UITypeEditor))> _
    <DisplayName("Custom properties")> _
    Public Property CustomAttributes() As Object
        Get
            ' Always shows an empty string; nothing assigned here is stored.
            Return ""
        End Get
        Set(ByVal Value As Object)
        End Set
    End Property


    <CategoryAttribute("[Pop ups]"), _
    Description("Enables Ajax-based text and image pop-ups for the field. (Applicable to web pages only)"), _
    DisplayNameAttribute("Pop ups"), _
    DefaultValueAttribute("Default"), _
    TypeConverterAttribute(GetType(AdvanceBooleanConverter))> _
    Public Property PopupDisplay() As String = ""
    ''' <summary>
    ''' The grid uses BooleanConverter to turn its True/False choice into a Boolean, so this Object
    ''' property holds either the initial empty string or a Boolean, and code reading it must accept
    ''' both.
    ''' </summary>
    <CategoryAttribute("[Pop ups]"), _
    Description("Specifies whether a pop-up window should persist until the mouse is moved."), _
    DisplayNameAttribute("Window persistance"), _
    DefaultValueAttribute("False"), _
    TypeConverterAttribute(GetType(BooleanConverter))> _
    Public Property PopupWindowPersist() As Object = ""
    <CategoryAttribute("[Pop ups]"), _
    Description("Enables scroll bars in a pop-up."), _
    DisplayNameAttribute("Window scroll bars"), _
    DefaultValueAttribute("True"), _
    TypeConverterAttribute(GetType(BooleanConverter))> _
    Public Property PopupWindowScrollBar() As Object = ""
    <CategoryAttribute("[Pop ups]"), _
    Description("The title for the pop-up window."), _
    DisplayNameAttribute("Window title"), _
    DefaultValueAttribute("%LANRODEX_DEFAULT%")> _
    Public Property PopupWindowTitle() As String = ""
    ''' <summary>
    ''' UInt32Converter parses the typed text, so an entry of "300" is stored as the UInt32 300 and
    ''' non-numeric text is refused by the grid before it reaches the property. The DefaultValue
    ''' "300" is only what the grid compares against and is never assigned, so the property starts
    ''' as "".
    ''' </summary>
    <CategoryAttribute("[Pop ups]"), _
    Description("The pop-up window width, in pixels."), _
    DisplayNameAttribute("Window width"), _
    DefaultValueAttribute("300"), _
    TypeConverterAttribute(GetType(UInt32Converter))> _
    Public Property PopupWindowWidth() As Object = ""
    <CategoryAttribute("[Pop ups]"), _
    Description("The pop-up window height, in pixels."), _
    DisplayNameAttribute("Window height"), _
    DefaultValueAttribute("200"), _
    TypeConverterAttribute(GetType(UInt32Converter))> _
    Public Property PopupWindowHeight() As Object = ""

    ''' <summary>
    ''' Image sizes are kept as free text with no converter, so any string, including "Default" or
    ''' an empty one, is stored unchanged.
    ''' </summary>
    <CategoryAttribute("[Images]"), _
    Description("The displayed image size in pixels."), _
    DisplayNameAttribute("Image width")> _
    Public Property ImageWidth() As String = ""
    <CategoryAttribute("[Images]"), _
    Description("The displayed image size in pixels."), _
    DisplayNameAttribute("Image height")> _
    Public Property ImageHeight() As String = ""
    ''' <summary>
    ''' "Default" is only the grid's comparison value for reset and bold display; the property
    ''' itself starts as "", which the grid therefore treats as different from the default.
    ''' </summary>
    <CategoryAttribute("[Images]"), _
    Description("The displayed maximum image size in pixels."), _
    DisplayNameAttribute("Maximum image width"), _
    DefaultValueAttribute("Default")> _
    Public Property MaxImageWidth() As String = ""
    <CategoryAttribute("[Images]"), _
    Description("The displayed maximum image size in pixels."), _
    DisplayNameAttribute("Maximum image height")> _
    Public Property MaxImageHeight() As String = ""
    <CategoryAttribute("[Images]"), _
    Description("The size of the thumbnail image displayed."), _
    DisplayNameAttribute("Image percent size"), _
    DefaultValueAttribute("Default")> _
    Public Property ImagePercentSize() As String = ""

    <CategoryAttribute("[Application generation]"), _
    Description("The database field to be displayed."), _
    DisplayNameAttribute("Database field"), EditorAttribute(GetType(PropertyUITypeEditor), GetType(UITypeEditor))> _
    Public Property TableField() As Object
        Get
            ' Either name missing yields the placeholder: for example TableName "Orders" with
            ' FieldName "" shows "<Please Select>" instead of a half-built name.
            If comp.TableName = "" OrElse comp.FieldName = "" Then
                Return "<Please Select>"
            Else
                ' Only with both names present is the display text handed to TableNamingManager.
                Return TableNamingManager.GetFieldDisplayText(comp.TableName, comp.FieldName)
            End If
        End Get
        Set(ByVal Value As Object)

        End Set
    End Property
End Class
End Namespace
