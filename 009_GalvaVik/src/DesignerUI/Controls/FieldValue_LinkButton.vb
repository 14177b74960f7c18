' Presents a link button field to the property grid with derived settings for application
' generation, a button-action count, a display format and a postback flag. Control type, security,
' database field, button actions and display format are computed from constants or from the
' wrapped ComponentAttributeGroup on each read, and they ignore assignment. Only PostBack is
' stored, in a private field that reads back as "False" until the grid sets it.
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
Public Class FieldValue_LinkButton : Inherits System.Web.UI.WebControls.LinkButton
    ''' <summary>
    ''' Assigned only by the constructor; every derived getter dereferences it.
    ''' </summary>
    Dim comp As ComponentAttributeGroup
    Public Sub New(ByVal comp As ComponentAttributeGroup)
        Me.comp = comp
    End Sub

    <CategoryAttribute("[Application generation]"), _
    Description("The type of control to display."), _
    DisplayNameAttribute("Control type"), _
    DefaultValueAttribute("LinkButton"), _
    EditorAttribute(GetType(PropertyUITypeEditor), GetType(UITypeEditor))> _
    Public Property ControlType() As Object
        Get
            ' Constant "LinkButton"; the empty setter keeps nothing chosen in the grid.
            Return "LinkButton"
        End Get
        Set(ByVal Value As Object)
        End Set
    End Property
    <CategoryAttribute("[Application generation]"), _
    Description("A semi-colon (';') separated list of permitted security role names."), EditorAttribute(GetType(PropertyUITypeEditor), GetType(UITypeEditor))> _
    <DisplayName("Security")> _
    Public Property Security() As Object
        Get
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
            ' Either name empty gives the "<Please Select>" placeholder; otherwise both go to the
            ' naming helper.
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
            ' Starts at 1 and adds one per matching key, so a missing PassthroughList gives "1
            ' selected".
            Dim i = 1
            If Not comp.PassthroughList Is Nothing Then
                For Each key As String In comp.PassthroughList.Keys
                    ' The match needs the prefix "SendEmail" and the suffix "To", ignoring case:
                    ' keys "SendEmailTo" and "Title" give one match and the text "2 selected".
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
    <CategoryAttribute("[Formatting]"), _
    Description("The display format of the data displayed in the control."), _
    DisplayNameAttribute("Display format"), EditorAttribute(GetType(PropertyUITypeEditor), GetType(UITypeEditor))> _
    Public Property DataFormat() As Object
        Get
            ' The format text is taken from the group through PropertyGridUtils on every read.
            Return PropertyGridUtils.GetDisplayFormatString(comp)
        End Get
        Set(ByVal Value As Object)

        End Set
    End Property

    ''' <summary>
    ''' Holds the initial "" or, after a grid edit, a Boolean from BooleanConverter.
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
            ' Reached only for a non-empty value, such as a Boolean True, which is returned as is.
            Return _PostBack
        End Get
        Set(ByVal Value As Object)
            ' Stored unchecked; the getter maps only the empty string to "False".
            _PostBack = Value
        End Set
    End Property
End Class
End Namespace
