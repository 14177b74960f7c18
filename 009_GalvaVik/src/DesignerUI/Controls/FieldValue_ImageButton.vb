' Exposes an image button field to the property grid with derived settings for application
' generation, stored image-size settings, button actions and a postback flag. The wrapped
' ComponentAttributeGroup feeds Security, TableField and ButtonAction on every read, and
' ButtonAction counts the group's pass-through keys that have the e-mail recipient form. The image
' sizes and PostBack are kept in private fields behind explicit property procedures, each starting
' empty. PostBack maps that empty start value to "False" when read.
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
Public Class FieldValue_ImageButton : Inherits System.Web.UI.WebControls.ImageButton
    ''' <summary>
    ''' Set once by the constructor; every derived getter reads through it, so it must be assigned
    ''' before the grid asks for Security, TableField or ButtonAction.
    ''' </summary>
    Dim comp As ComponentAttributeGroup
    Public Sub New(ByVal comp As ComponentAttributeGroup)
        Me.comp = comp
    End Sub

    <CategoryAttribute("[Application generation]"), _
    DisplayName("Control type"), _
    DefaultValueAttribute("ImageButton"), _
    Description("The type of control to display."), EditorAttribute(GetType(PropertyUITypeEditor), GetType(UITypeEditor))> _
    Public Property ControlType() As Object
        Get
            ' Fixed text; assignments from the grid are discarded by the empty setter.
            Return "ImageButton"
        End Get
        Set(ByVal Value As Object)
        End Set
    End Property
    <CategoryAttribute("[Application generation]"), _
    Description("A semi-colon (';') separated list of permitted security role names."), EditorAttribute(GetType(PropertyUITypeEditor), GetType(UITypeEditor))> _
    <DisplayName("Security")> _
    Public Property Security() As Object
        Get
            ' Security text is produced by the helper from the wrapped group each time the grid
            ' reads it.
            Return PropertyGridUtils.GetSecurityText(comp)
        End Get
        Set(ByVal Value As Object)
        End Set
    End Property
    <CategoryAttribute("[Application generation]"), _
    Description("Additional user-defined properties passed through to the generated ASP.NET controls."), EditorAttribute(GetType(PropertyUITypeEditor), GetType(UITypeEditor))> _
    <DisplayName("Custom properties")> _
    Public Property CustomAttributes() As Object
        Get
            Return ""
        End Get
        Set(ByVal Value As Object)
        End Set
    End Property
    <CategoryAttribute("[Application generation]"), _
    Description("The database field to be displayed."), _
    DisplayNameAttribute("Database field"), EditorAttribute(GetType(PropertyUITypeEditor), GetType(UITypeEditor))> _
    Public Property TableField() As Object
        Get
            ' If the table or field name is empty the grid shows "<Please Select>"; otherwise the
            ' helper builds the display text from both names.
            If comp.TableName = "" OrElse comp.FieldName = "" Then
                Return "<Please Select>"
            Else
                Return TableNamingManager.GetFieldDisplayText(comp.TableName, comp.FieldName)
            End If
        End Get
        Set(ByVal Value As Object)
        End Set
    End Property
    <CategoryAttribute("[Application generation]"), _
    Description("The particular commands to execute upon button click."), EditorAttribute(GetType(PropertyUITypeEditor), GetType(UITypeEditor))> _
    <DisplayName("Button actions")> _
    Public Property ButtonAction() As Object
        Get
            ' The count starts at 1 rather than 0, so a group with no pass-through list, or with
            ' no matching key, still reports "1 selected".
            Dim i = 1
            If Not comp.PassthroughList Is Nothing Then
                For Each key As String In comp.PassthroughList.Keys
                    ' A key counts only if it starts with "SendEmail" and ends with "To", ignoring
                    ' case: with keys "SendEmailTo", "sendemailccTO" and "Subject", two match and
                    ' the text becomes "3 selected".
                    If key.StartsWith("SendEmail", StringComparison.InvariantCultureIgnoreCase) AndAlso key.EndsWith("To", StringComparison.InvariantCultureIgnoreCase) Then
                        i = i + 1
                    End If
                Next
            End If
            Return i.ToString & " selected"
        End Get
        Set(ByVal Value As Object)
        End Set
    End Property

    ''' <summary>
    ''' Backing store for ImageWidth; it starts as "" while the DefaultValue is "Default", so the
    ''' grid treats the initial value as differing from the default.
    ''' </summary>
    Private _ImageWidth As String = ""
    <CategoryAttribute("[Images]"), _
    Description("The displayed image size in pixels."), _
    DefaultValueAttribute("Default"), _
    DisplayNameAttribute("Image width")> _
    Public Property ImageWidth() As String
        Get
            Return _ImageWidth
        End Get
        Set(ByVal Value As String)
            _ImageWidth = Value
        End Set
    End Property

    Private _ImageHeight As String = ""
    <CategoryAttribute("[Images]"), _
    Description("The displayed image size in pixels."), _
    DisplayNameAttribute("Image height")> _
    Public Property ImageHeight() As String
        Get
            Return _ImageHeight
        End Get
        Set(ByVal Value As String)
            _ImageHeight = Value
        End Set
    End Property
    ''' <summary>
    ''' Sizes are stored as raw strings without a converter, so values such as "120", "Default" or
    ''' "" are kept exactly as typed.
    ''' </summary>
    Private _MaxImageWidth As String = ""
    <CategoryAttribute("[Images]"), _
    Description("The displayed maximum image size in pixels."), _
    DisplayNameAttribute("Maximum image width"), _
    DefaultValueAttribute("Default")> _
    Public Property MaxImageWidth() As String
        Get
            Return _MaxImageWidth
        End Get
        Set(ByVal Value As String)
            _MaxImageWidth = Value
        End Set
    End Property
    Private _MaxImageHeight As String = ""
    <CategoryAttribute("[Images]"), _
    Description("The displayed maximum image size in pixels."), _
    DisplayNameAttribute("Maximum image height")> _
    Public Property MaxImageHeight() As String
        Get
            Return _MaxImageHeight
        End Get
        Set(ByVal Value As String)
            _MaxImageHeight = Value
        End Set
    End Property
    ''' <summary>
    ''' Like the other image settings, this holds the grid's text unparsed; "Default" is only the
    ''' grid's comparison value.
    ''' </summary>
    Private _ImagePercentSize As String = ""
    <CategoryAttribute("[Images]"), _
    Description("The size of the thumbnail image displayed."), _
    DisplayNameAttribute("Image percent size"), _
    DefaultValueAttribute("Default")> _
    Public Property ImagePercentSize() As String
        Get
            Return _ImagePercentSize
        End Get
        Set(ByVal Value As String)
            _ImagePercentSize = Value
        End Set
    End Property
    ''' <summary>
    ''' Holds either the initial "" or, once edited, the Boolean that BooleanConverter produces from
    ''' the grid's True/False choice.
    ''' </summary>
    Private _PostBack As Object = ""
    <CategoryAttribute("[Application generation]"), _
    Description("Specifies whether certain controls inside an Ajax-enabled update panel trigger a traditional post back."), _
    DisplayNameAttribute("Postback"), _
    DefaultValueAttribute("False"), _
    TypeConverterAttribute(GetType(BooleanConverter))> _
    Public Property PostBack() As Object
        Get
            ' An unset (empty) value reads back as "False", the declared default.
            If _PostBack.ToString = "" Then Return "False"
            ' A Boolean set by the grid is returned unchanged, because its text "True" or "False"
            ' is never empty.
            Return _PostBack
        End Get
        Set(ByVal Value As Object)
            ' Stored without checking, so whatever the grid or a caller assigns becomes the next
            ' value read.
            _PostBack = Value
        End Set
    End Property
End Class
End Namespace
