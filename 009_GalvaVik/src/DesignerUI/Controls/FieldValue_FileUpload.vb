' Represents a file upload control, an ASP.NET FileUpload, in the designer's property grid.
' Control type, field, security, custom properties and file name field are derived from the
' ComponentAttributeGroup on each read, and their setters do nothing. Three validator properties,
' Display, Required and Text, round-trip through the group using keys built from the component's
' name plus "RequiredFieldValidator:" and a setting name.
Imports System.ComponentModel
Namespace DesignerUI.Controls
    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
    Public Class FieldValue_FileUpload
        Inherits System.Web.UI.WebControls.FileUpload

        ''' <summary>
        ''' Attribute group read by the derived getters and written by the validator setters; set
        ''' once in the constructor.
        ''' </summary>
        Private comp As Designer.Cdf.ComponentAttributeGroup

        Sub New(ByVal comp As Designer.Cdf.ComponentAttributeGroup)
            Me.comp = comp
        End Sub

        '
        ' Application generation properties
        '
        <System.ComponentModel.DefaultValue("FileUpload")> _
        <System.ComponentModel.Category("[Application generation]")> _
        <System.ComponentModel.Description("The type of control to display.")> _
        <System.ComponentModel.DisplayName("Control type")> _
        <System.ComponentModel.Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        Public Property ControlType()
            Get
                ' Matches DefaultValue("FileUpload"), so the grid shows it as the default.
                Return "FileUpload"
            End Get
            Set(ByVal Value)
            End Set
        End Property

        <System.ComponentModel.Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        <System.ComponentModel.Description("The database field to be displayed.")> _
        <System.ComponentModel.DisplayName("Database field")> _
        <System.ComponentModel.Category("[Application generation]")> _
        Public Property TableField()
            Get
                ' Empty or Nothing table or field names produce "<Please Select>".
                If comp.TableName = "" OrElse comp.FieldName = "" Then
                    Return "<Please Select>"
                Else
                    Return Designer.TableNamingManager.GetFieldDisplayText(comp.TableName, comp.FieldName)
                End If
            End Get
            Set(ByVal Value)
            End Set
        End Property

        <System.ComponentModel.Category("[Application generation]")> _
        <System.ComponentModel.DisplayName("Security")> _
        <System.ComponentModel.Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        <System.ComponentModel.Description("A semi-colon (';') separated list of permitted security role names.")> _
        Public Property Security()
            Get
                ' Built by PropertyGridUtils from the group's security settings.
                Return PropertyGridUtils.GetSecurityText(comp)
            End Get
            Set(ByVal Value)
            End Set
        End Property

        <System.ComponentModel.DisplayName("Custom properties")> _
        <System.ComponentModel.Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        <System.ComponentModel.Description("Additional user-defined properties passed through to the generated ASP.NET controls.")> _
        <System.ComponentModel.Category("[Application generation]")> _
        Public Property CustomAttributes()
            Get
                ' Returns an empty string and ignores the group.
                Return ""
            End Get
            Set(ByVal Value)
            End Set
        End Property

        <System.ComponentModel.Category("[Application generation]")> _
        <System.ComponentModel.DisplayName("File name field")> _
        <System.ComponentModel.Description("The companion database field containing the file name of an uploaded or downloaded file.")> _
        <System.ComponentModel.Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        Public Property FilenameField()
            Get
                ' Reads the unprefixed "FilenameField" entry, defaulting to "".
                Return comp.GetPropertyString("FilenameField", True, "")
            End Get
            Set(ByVal Value)
            End Set
        End Property


        '
        ' Validator properties
        '
        <System.ComponentModel.Description("The display behavior for the validation control.")> _
        <System.ComponentModel.DisplayName("Display")> _
        <System.ComponentModel.Category("[Validator]")> _
        <System.ComponentModel.TypeConverter(GetType(GalvaVik.DesignerUI.Controls.RequiredValidatorDisplayConverter))> _
        <SpecialNaming()> _
        Public Property RequiredDisplay() As Object
            Get
                ' Stored as a string under the component-prefixed "Display" key; the grid presents
                ' it through RequiredValidatorDisplayConverter.
                Return comp.GetPropertyString(comp.Name + "RequiredFieldValidator:Display", True, "")

            End Get
            Set(ByVal Value As Object)
                ' The chosen value is converted with CStr and saved under the same key, keeping
                ' getter and setter in step.
                PropertyGridUtils.UpdatePassthroughAttributes(comp, comp.Name + "RequiredFieldValidator:Display", CStr(Value))
            End Set
        End Property

        <System.ComponentModel.DisplayName("Required")> _
        <System.ComponentModel.Description("Indicates that the field is required and an application user must provide a value for the field.")> _
        <System.ComponentModel.Category("[Validator]")> _
        <TypeConverter(GetType(BooleanConverter))> _
        <SpecialNaming()> _
        Public Property RequiredValidator() As Object
            Get
                ' For a component named "Upload" this reads
                ' "UploadRequiredFieldValidator:Enabled"; a missing entry yields "".
                Return comp.GetPropertyString(comp.Name + "RequiredFieldValidator:Enabled", True, "")

            End Get
            Set(ByVal Value As Object)
                ' A Boolean from the grid is stored as "True" or "False".
                PropertyGridUtils.UpdatePassthroughAttributes(comp, comp.Name + "RequiredFieldValidator:Enabled", CStr(Value))
            End Set
        End Property

        <System.ComponentModel.Description("Message displayed on the web page when an incorrect value is entered.")> _
        <System.ComponentModel.Category("[Validator]")> _
        <System.ComponentModel.DisplayName("Text")> _
        <SpecialNaming()> _
        Public Property RequiredText() As String
            Get
                ' Message text read from the component-prefixed "Text" key.
                Return comp.GetPropertyString(comp.Name + "RequiredFieldValidator:Text", True, "")
            End Get
            Set(ByVal Value As String)
                ' Writes the message back to the same key for later reads.
                PropertyGridUtils.UpdatePassthroughAttributes(comp, comp.Name + "RequiredFieldValidator:Text", Value)
            End Set
        End Property

    End Class
End Namespace
