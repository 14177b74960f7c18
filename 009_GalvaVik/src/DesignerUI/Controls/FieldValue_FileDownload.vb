' Represents a file download link, an ASP.NET LinkButton, in the designer's property grid. Control
' type, security, custom properties, field and file name field are read from the
' ComponentAttributeGroup and have empty setters. The Required and Text validator properties read
' and write group entries whose keys combine the component's name with "RequiredFieldValidator:"
' and a setting name, so values set in the grid persist in the group.
Imports System.ComponentModel
Namespace DesignerUI.Controls
    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
    Public Class FieldValue_FileDownload
        Inherits System.Web.UI.WebControls.LinkButton

        ''' <summary>
        ''' Group supplying all derived values and receiving validator updates; assigned only by the
        ''' constructor.
        ''' </summary>
        Private comp As Designer.Cdf.ComponentAttributeGroup

        Sub New(ByVal comp As Designer.Cdf.ComponentAttributeGroup)
            Me.comp = comp
        End Sub

        '
        ' Application generation properties
        '

        <System.ComponentModel.DisplayName("Control type")> _
        <System.ComponentModel.Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        <System.ComponentModel.Description("The type of control to display.")> _
        <System.ComponentModel.DefaultValue("FileDownload")> _
        <System.ComponentModel.Category("[Application generation]")> _
        Public Property ControlType()
            Get
                ' Constant equal to DefaultValue("FileDownload").
                Return "FileDownload"
            End Get
            Set(ByVal Value)
            End Set
        End Property

        <System.ComponentModel.DisplayName("Security")> _
        <System.ComponentModel.Category("[Application generation]")> _
        <System.ComponentModel.Description("A semi-colon (';') separated list of permitted security role names.")> _
        <System.ComponentModel.Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        Public Property Security()
            Get
                ' Security text comes from PropertyGridUtils.
                Return PropertyGridUtils.GetSecurityText(comp)
            End Get
            Set(ByVal Value)
            End Set
        End Property

        <System.ComponentModel.Description("Additional user-defined properties passed through to the generated ASP.NET controls.")> _
        <System.ComponentModel.Category("[Application generation]")> _
        <System.ComponentModel.Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        <System.ComponentModel.DisplayName("Custom properties")> _
        Public Property CustomAttributes()
            Get
                ' Always blank here.
                Return ""
            End Get
            Set(ByVal Value)
            End Set
        End Property

        <System.ComponentModel.Description("The database field to be displayed.")> _
        <System.ComponentModel.Category("[Application generation]")> _
        <System.ComponentModel.DisplayName("Database field")> _
        <System.ComponentModel.Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        Public Property TableField()
            Get
                ' If either name is empty or Nothing, the placeholder is shown rather than field
                ' display text.
                If comp.TableName = "" OrElse comp.FieldName = "" Then
                    Return "<Please Select>"
                Else
                    Return Designer.TableNamingManager.GetFieldDisplayText(comp.TableName, comp.FieldName)
                End If
            End Get
            Set(ByVal Value)
            End Set
        End Property

        <System.ComponentModel.Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        <System.ComponentModel.Category("[Application generation]")> _
        <System.ComponentModel.Description("The companion database field containing the file name of an uploaded or downloaded file.")> _
        <System.ComponentModel.DisplayName("File name field")> _
        Public Property FilenameField()
            Get
                ' Uses the fixed key "FilenameField", which, unlike the validator keys, is not
                ' prefixed with the component's name; an absent entry shows as "".
                Return comp.GetPropertyString("FilenameField", True, "")
            End Get
            Set(ByVal Value)
            End Set
        End Property


        '
        ' Validator properties
        '
        <System.ComponentModel.DisplayName("Required")> _
        <System.ComponentModel.Description("Indicates that the field is required and an application user must provide a value for the field.")> _
        <System.ComponentModel.Category("[Validator]")> _
        <TypeConverter(GetType(BooleanConverter))> _
        <SpecialNaming()> _
        Public Property RequiredValidator() As Object
            Get
                ' Key is the component name plus "RequiredFieldValidator:Enabled"; for example
                ' "DocRequiredFieldValidator:Enabled" for a component named "Doc".
                Return comp.GetPropertyString(comp.Name + "RequiredFieldValidator:Enabled", True, "")

            End Get
            Set(ByVal Value As Object)
                ' CStr stores a Boolean from the grid as "True" or "False" under the same key the
                ' getter reads.
                PropertyGridUtils.UpdatePassthroughAttributes(comp, comp.Name + "RequiredFieldValidator:Enabled", CStr(Value))
            End Set
        End Property

        <System.ComponentModel.Description("Message displayed on the web page when an incorrect value is entered.")> _
        <System.ComponentModel.Category("[Validator]")> _
        <System.ComponentModel.DisplayName("Text")> _
        <SpecialNaming()> _
        Public Property RequiredText() As String
            Get
                ' Validator message read with the component-prefixed key, empty when it is not
                ' set.
                Return comp.GetPropertyString(comp.Name + "RequiredFieldValidator:Text", True, "")
            End Get
            Set(ByVal Value As String)
                ' Saves the message under the identical key so the getter returns it next time.
                PropertyGridUtils.UpdatePassthroughAttributes(comp, comp.Name + "RequiredFieldValidator:Text", Value)
            End Set
        End Property
    End Class
End Namespace
