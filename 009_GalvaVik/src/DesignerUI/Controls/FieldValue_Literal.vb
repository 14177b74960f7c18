' Exposes a literal display field to the designer's property grid, grouped into
' application-generation, formatting and pop-up categories. Control type, security, database field
' and display format are computed from the ComponentAttributeGroup on each read, and their setters
' ignore assignments. The formatting and pop-up settings are held in private fields on this object
' only, and they start as empty strings rather than the text their DefaultValue attributes name.
' Object-typed settings paired with a TypeConverter hold "" until edited and keep whatever value
' the grid converts afterwards. The constructor's group must be set before the grid reads any
' derived property.
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.ComponentModel.Design.Serialization
Imports System.Reflection
Imports System.Resources
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf

Namespace DesignerUI.Controls
    <Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
    Public Class FieldValue_Literal
        Inherits System.Web.UI.WebControls.Literal

        ''' <summary>
        ''' Used only by the derived getters. The stored formatting and pop-up fields below never
        ''' touch it.
        ''' </summary>
        Private comp As ComponentAttributeGroup
        <Category("[Application generation]"), _
         Description("The type of control to display."), _
         DefaultValue("Literal"), _
         DisplayName("Control type"), _
         Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        Public Property ControlType() As Object
            Get
                ' Constant. Assignments are dropped by the empty setter.
                Return "Literal"
            End Get
            Set(ByVal Value As Object)
            End Set
        End Property

        <Category("[Application generation]"), _
         Description("A semi-colon (';') separated list of permitted security role names."), _
         DisplayName("Security"), _
         Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        Public Property Security() As Object
            Get
                ' Read fresh from comp each time, so a change made elsewhere to the group's
                ' security appears on the next read.
                Return PropertyGridUtils.GetSecurityText(comp)
            End Get
            Set(ByVal Value As Object)
            End Set
        End Property
        <Category("[Application generation]"), _
        Description("Additional user-defined properties passed through to the generated ASP.NET controls."), _
         DisplayName("Custom properties"), _
         Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        Public Property CustomAttributes() As Object
            Get
                ' Returns empty text every time, because the setter discards its argument.
                Return ""
            End Get
            Set(ByVal Value As Object)
            End Set
        End Property

        ''' <summary>
        ''' Kept as text, so values such as "Default" or a digit string are stored unparsed and
        ''' unchecked.
        ''' </summary>
        Private _FieldMaxLength As String = ""
        <Description("The maximum number of characters displayed for a text field, limiting the display of long ‘note’ fields."), _
        Category("[Formatting]"), _
         DefaultValue("Default"), _
         DisplayName("Maximum display length")> _
        Public Property FieldMaxLength() As String
            Get
                Return _FieldMaxLength
            End Get
            Set(ByVal value As String)
                _FieldMaxLength = value
            End Set
        End Property

        ''' <summary>
        ''' Typed as String and paired with AdvanceBooleanConverter, unlike the Object-typed flags
        ''' below, so its stored value stays text.
        ''' </summary>
        Private _HTMLEncodeValue As String = ""
        <Description("Specifies whether to render HTML tags when displaying text."), _
         Category("[Formatting]"), _
         TypeConverter(GetType(AdvanceBooleanConverter)), _
         DisplayName("HTML encode value"), _
         DefaultValue("Default")> _
        Public Property HTMLEncodeValue() As String
            Get
                Return _HTMLEncodeValue
            End Get
            Set(ByVal Value As String)
                _HTMLEncodeValue = Value
            End Set
        End Property

        ''' <summary>
        ''' Object-typed with BooleanConverter. It holds "" until first edited, then whatever the
        ''' converter produced from the grid entry.
        ''' </summary>
        Private _AllowWrapping As Object = ""
        <Description("Specifies whether displayed text can be wrapped."), _
         Category("[Formatting]"), _
         TypeConverter(GetType(System.ComponentModel.BooleanConverter)), _
         DisplayName("Allow wrapping")> _
        Public Property AllowWrapping() As Object
            Get
                Return _AllowWrapping
            End Get
            Set(ByVal value As Object)
                _AllowWrapping = value
            End Set
        End Property
        ''' <summary>
        ''' Follows the same storage rule as AllowWrapping: an empty string until set, the converted
        ''' value afterwards.
        ''' </summary>
        Private _HtmlEncodeWhiteSpace As Object = ""
        <Description("Specifies whether to HTML encode white space, limiting word-wrapping."), _
         Category("[Formatting]"), _
         TypeConverter(GetType(System.ComponentModel.BooleanConverter)), _
         DisplayName("HTML encode white space")> _
        Public Property HtmlEncodeWhiteSpace() As Object
            Get
                Return _HtmlEncodeWhiteSpace
            End Get
            Set(ByVal value As Object)
                _HtmlEncodeWhiteSpace = value
            End Set
        End Property
        ''' <summary>
        ''' The threshold is kept as unparsed text. No numeric or minimum check is applied on
        ''' assignment.
        ''' </summary>
        Private _PopupThreshold As String = ""
        <Description("The minimum number of characters before an Ajax-enabled text pop-up can be displayed."), _
        Category("[Pop ups]"), _
         DefaultValue("Default"), _
         DisplayName("Display threshold")> _
        Public Property PopupThreshold() As String
            Get
                Return _PopupThreshold
            End Get
            Set(ByVal value As String)
                _PopupThreshold = value
            End Set
        End Property
        ''' <summary>
        ''' A text-typed switch that uses AdvanceBooleanConverter, like HTMLEncodeValue.
        ''' </summary>
        Private _PopupDisplay As String = ""
        <Description("Enables Ajax-based text and image pop-ups for the field. (Applicable to web pages only)"), _
        Category("[Pop ups]"), _
         DefaultValue("Default"), TypeConverter(GetType(AdvanceBooleanConverter)), _
         DisplayName("Pop ups")> _
        Public Property PopupDisplay() As String
            Get
                Return _PopupDisplay
            End Get
            Set(ByVal value As String)
                _PopupDisplay = value
            End Set
        End Property
        ''' <summary>
        ''' Starts as "" although the attribute names "False", so an unedited entry does not equal
        ''' its declared default.
        ''' </summary>
        Private _PopupWindowPersist As Object = ""
        <Description("Specifies whether a pop-up window should persist until the mouse is moved."), _
         Category("[Pop ups]"), DefaultValue("False"), _
         DisplayName("Window persistance"), TypeConverter(GetType(System.ComponentModel.BooleanConverter))> _
        Public Property PopupWindowPersist() As Object
            Get
                Return _PopupWindowPersist
            End Get
            Set(ByVal value As Object)
                _PopupWindowPersist = value
            End Set
        End Property
        ''' <summary>
        ''' Same pattern as the persistence flag, with "True" as the declared default and "" as the
        ''' starting value.
        ''' </summary>
        Private _PopupWindowScrollBar As Object = ""
        <Description("Enables scroll bars in a pop-up."), _
         Category("[Pop ups]"), _
         DisplayName("Window scroll bars"), _
         DefaultValue("True"), TypeConverter(GetType(System.ComponentModel.BooleanConverter))> _
        Public Property PopupWindowScrollBar() As Object
            Get
                Return _PopupWindowScrollBar
            End Get
            Set(ByVal value As Object)
                _PopupWindowScrollBar = value
            End Set
        End Property
        ''' <summary>
        ''' The default is the literal token "%LANRODEX_DEFAULT%". It is compared as text and not
        ''' resolved here.
        ''' </summary>
        Private _PopupWindowTitle As String = ""
        <Description("The title for the pop-up window."), _
        Category("[Pop ups]"), _
         DefaultValue("%LANRODEX_DEFAULT%"), _
         DisplayName("Window title")> _
        Public Property PopupWindowTitle() As String
            Get
                Return _PopupWindowTitle
            End Get
            Set(ByVal value As String)
                _PopupWindowTitle = value
            End Set
        End Property
        ''' <summary>
        ''' UInt32Converter governs what the grid accepts. The field itself starts as "" rather than
        ''' the declared 300.
        ''' </summary>
        Private _PopupWindowWidth As Object = ""
        <Description("The pop-up window width, in pixels."), _
        Category("[Pop ups]"), _
        DisplayName("Window width"), _
        DefaultValue("300"), TypeConverter(GetType(System.ComponentModel.UInt32Converter))> _
        Public Property PopupWindowWidth() As Object
            Get
                Return _PopupWindowWidth
            End Get
            Set(ByVal value As Object)
                _PopupWindowWidth = value
            End Set
        End Property
        ''' <summary>
        ''' Mirrors the width entry, with 200 as the declared default.
        ''' </summary>
        Private _PopupWindowHeight As Object = ""
        <Description("The pop-up window height, in pixels."), _
        Category("[Pop ups]"), _
         DisplayName("Window height"), _
         DefaultValue("200"), TypeConverter(GetType(System.ComponentModel.UInt32Converter))> _
        Public Property PopupWindowHeight() As Object
            Get
                Return _PopupWindowHeight
            End Get
            Set(ByVal value As Object)
                _PopupWindowHeight = value
            End Set
        End Property

        Private _NullValueText As String = "" 'default is &nbsp;
        ''' <summary>
        ''' The multiline editor is named by an assembly-qualified string. It is therefore resolved
        ''' by name when the grid opens the editor, not bound at compile time.
        ''' </summary>
        <Description("The text to be displayed or inserted into the database if the underlying database field has a ""null"" value (no value)."), _
         Category("[Formatting]"), _
         DisplayName("Display when NULL"), _
         DefaultValue("&nbsp;"), _
         Editor("System.ComponentModel.Design.MultilineStringEditor, System.Design, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a", GetType(System.Drawing.Design.UITypeEditor))> _
        Public Property NullValueText() As String
            Get
                Return _NullValueText
            End Get
            Set(ByVal value As String)
                _NullValueText = value
            End Set
        End Property

        <Category("[Application generation]"), _
      Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor)), _
      DisplayName("Database field"), _
      Description("The database field to be displayed.")> _
        Public Overloads Property [TableField]() As Object
            Get
                ' Shows the prompt whenever either the table or the field name is empty. Only a
                ' complete pair is turned into display text.
                If comp.TableName = "" OrElse comp.FieldName = "" Then
                    Return "<Please Select>"
                End If
                Return TableNamingManager.GetFieldDisplayText(comp.TableName, comp.FieldName)
            End Get
            Set(ByVal Value As Object)
            End Set
        End Property

        <Category("[Formatting]"), _
        Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor)), _
        DisplayName("Display format"), _
        Description("The display format of the data displayed in the control.")> _
        Public Property DataFormat() As Object
            Get
                ' Recomputed from comp on each read. The setter keeps nothing.
                Return PropertyGridUtils.GetDisplayFormatString(comp)
            End Get
            Set(ByVal Value As Object)
            End Set
        End Property

        ''' <summary>
        ''' Needs a non-null group, since the derived getters use it without a check.
        ''' </summary>
        Public Sub New(ByVal comp As ComponentAttributeGroup)
            Me.comp = comp
        End Sub
    End Class

End Namespace
