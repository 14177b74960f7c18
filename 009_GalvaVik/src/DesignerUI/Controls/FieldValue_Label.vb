' Describes a label field for the property grid. Control type is constant, while security,
' database field and display format text are derived from the wrapped ComponentAttributeGroup.
' Formatting, pop-up and length settings are auto-implemented properties edited directly in the
' grid, and most of them start as empty strings. Derived properties recompute their text on each
' read and ignore assignments, while the stored ones keep whatever the grid's converters or
' editors produce.
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Windows.Forms.Design
Imports System.ComponentModel
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Drawing.Design
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf
Namespace DesignerUI.Controls
<System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
Public Class FieldValue_Label : Inherits System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Private reference given to the constructor; TableField, Security and DataFormat all read it
    ''' at the moment the grid asks for them.
    ''' </summary>
    Dim comp As ComponentAttributeGroup
    Public Sub New(ByVal comp As ComponentAttributeGroup)
        Me.comp = comp
    End Sub

    <CategoryAttribute("[Application generation]"), _
    Description("The type of control to display."), _
    DisplayNameAttribute("Control type"), _
    DefaultValueAttribute("Label"), _
    EditorAttribute(GetType(PropertyUITypeEditor), GetType(UITypeEditor))> _
    Public Property ControlType() As Object
        Get
            ' Constant "Label"; nothing assigned through the grid is kept.
            Return "Label"
        End Get
        Set(ByVal Value As Object)

        End Set
    End Property
    <CategoryAttribute("[Application generation]"), _
    Description("A semi-colon (';') separated list of permitted security role names."), EditorAttribute(GetType(PropertyUITypeEditor), GetType(UITypeEditor))> _
    <DisplayName("Security")> _
    Public Property Security() As Object
        Get
            ' Security text comes from PropertyGridUtils on each read, keyed on the wrapped group.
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
            ' Empty string on every read, with no backing store.
            Return ""
        End Get
        Set(ByVal Value As Object)
        End Set
    End Property
    ''' <summary>
    ''' Unlike the properties around it, this auto-property has no initializer, so it starts as
    ''' Nothing rather than "", while the grid's DefaultValue is "Default".
    ''' </summary>
    <CategoryAttribute("[Application generation]"), _
    DisplayNameAttribute("Maximum display length"), _
    DefaultValueAttribute("Default"), _
    Description("The maximum number of characters displayed for a text field, limiting the display of long ‘note’ fields.")> _
    Public Property FieldMaxLength() As String
    <CategoryAttribute("[Formatting]"), _
    Description("Specifies whether to render HTML tags when displaying text."), _
    DisplayNameAttribute("HTML encode value"), _
    DefaultValueAttribute("Default"), _
    TypeConverterAttribute(GetType(AdvanceBooleanConverter))> _
    Public Property HTMLEncodeValue() As String = ""
    ''' <summary>
    ''' BooleanConverter turns the grid's True/False pick into a Boolean, so the value is either the
    ''' starting "" or a Boolean.
    ''' </summary>
    <CategoryAttribute("[Formatting]"), _
    Description("Specifies whether displayed text can be wrapped."), _
    DisplayNameAttribute("Allow wrapping"), _
    TypeConverterAttribute(GetType(BooleanConverter))> _
    Public Property AllowWrapping() As Object = ""
    <CategoryAttribute("[Formatting]"), _
    Description("Specifies whether to HTML encode white space, limiting word-wrapping."), _
    DisplayNameAttribute("HTML encode white space"), _
    TypeConverterAttribute(GetType(BooleanConverter))> _
    Public Property HtmlEncodeWhiteSpace() As Object = ""

    ''' <summary>
    ''' Kept as free text; the threshold is not parsed here, so a non-numeric entry is stored as
    ''' typed.
    ''' </summary>
    <CategoryAttribute("[Pop ups]"), _
    Description("The minimum number of characters before an Ajax-enabled text pop-up can be displayed."), _
    DisplayNameAttribute("Display threshold"), _
    DefaultValueAttribute("Default")> _
    Public Property PopupThreshold() As String = ""
    <CategoryAttribute("[Pop ups]"), _
    Description("Enables Ajax-based text and image pop-ups for the field. (Applicable to web pages only)"), _
    DisplayNameAttribute("Pop ups"), _
    DefaultValueAttribute("Default"), _
    TypeConverterAttribute(GetType(AdvanceBooleanConverter))> _
    Public Property PopupDisplay() As String = ""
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
    ''' UInt32Converter makes the grid store a UInt32 once edited, so typing "250" yields 250, while
    ''' an unedited value stays the string "".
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
    ''' Edited with the multi-line string editor named by its type string, so the null text may span
    ''' several lines. "&amp;nbsp;" is only the grid's comparison default, and the property starts
    ''' as "".
    ''' </summary>
    <CategoryAttribute("[Formatting]"), _
    Description("The text to be displayed or inserted into the database if the underlying database field has a ""null"" value (no value)."), _
    DisplayNameAttribute("Display when NULL"), _
    DefaultValueAttribute("&nbsp;"), _
    EditorAttribute("System.ComponentModel.Design.MultilineStringEditor, System.Design, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a", GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property NullValueText() As String = ""

    <CategoryAttribute("[Application generation]"), _
    Description("The database field to be displayed."), _
    DisplayNameAttribute("Database field"), EditorAttribute(GetType(PropertyUITypeEditor), GetType(UITypeEditor))> _
    Public Property TableField() As Object
        Get
            ' An empty table or field name shows "<Please Select>" rather than calling the naming
            ' helper with a partial pair.
            If comp.TableName = "" OrElse comp.FieldName = "" Then
                Return "<Please Select>"
            Else
                ' With both names set, TableNamingManager produces the field's display text.
                Return TableNamingManager.GetFieldDisplayText(comp.TableName, comp.FieldName)
            End If
        End Get
        Set(ByVal Value As Object)

        End Set
    End Property
    <CategoryAttribute("[Formatting]"), _
    Description("The display format of the data displayed in the control."), _
    DisplayNameAttribute("Display format"), EditorAttribute(GetType(PropertyUITypeEditor), GetType(UITypeEditor))> _
    Public Property DataFormat() As Object
        Get
            ' The format text is derived from the group by PropertyGridUtils on every read;
            ' assigning it here has no effect.
            Return PropertyGridUtils.GetDisplayFormatString(comp)
        End Get
        Set(ByVal Value As Object)

        End Set
    End Property
End Class
End Namespace
