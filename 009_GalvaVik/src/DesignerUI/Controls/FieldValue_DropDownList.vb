' Represents a bound drop-down list, an ASP.NET DropDownList, in the designer's property grid.
' Control type, security, custom properties, field and display format are derived from the
' ComponentAttributeGroup on each read. MaxGeneratedItems and OnKeyPress are kept in private
' fields. The validator properties round-trip through the group: each reads and writes a key made
' from the component's name plus "RequiredFieldValidator:" and a setting name, so a getter and its
' setter must build exactly the same key.
Imports System.ComponentModel
Namespace DesignerUI.Controls
    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
    Public Class FieldValue_DropDownList
        Inherits System.Web.UI.WebControls.DropDownList

        ''' <summary>
        ''' Attribute group used both for read-only derived text and as the store for validator
        ''' settings.
        ''' </summary>
        Private comp As Designer.Cdf.ComponentAttributeGroup
        ''' <summary>
        ''' Field-backed settings; both start empty and are changed only through their property
        ''' setters.
        ''' </summary>
        Private _MaxGeneratedItems As String = ""
        Private _OnKeyPress As String = ""

        Sub New(ByVal comp As Designer.Cdf.ComponentAttributeGroup)
            Me.comp = comp
        End Sub

        '
        ' Application generation properties
        '
        <System.ComponentModel.Category("[Application generation]")> _
        <System.ComponentModel.DefaultValue("DropDownList")> _
        <System.ComponentModel.Description("The type of control to display.")> _
        <System.ComponentModel.Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        <System.ComponentModel.DisplayName("Control type")> _
        Public Property ControlType()
            Get
                ' Fixed text matching DefaultValue("DropDownList").
                Return "DropDownList"
            End Get
            Set(ByVal Value)
            End Set
        End Property

        <System.ComponentModel.Description("A semi-colon (';') separated list of permitted security role names.")> _
        <System.ComponentModel.Category("[Application generation]")> _
        <System.ComponentModel.DisplayName("Security")> _
        <System.ComponentModel.Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        Public Property Security()
            Get
                ' Security text is produced by PropertyGridUtils from the group.
                Return PropertyGridUtils.GetSecurityText(comp)
            End Get
            Set(ByVal Value)
            End Set
        End Property

        <System.ComponentModel.Category("[Application generation]")> _
        <System.ComponentModel.Description("Additional user-defined properties passed through to the generated ASP.NET controls.")> _
        <System.ComponentModel.DisplayName("Custom properties")> _
        <System.ComponentModel.Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        Public Property CustomAttributes()
            Get
                ' Returns an empty string; the setter keeps nothing.
                Return ""
            End Get
            Set(ByVal Value)
            End Set
        End Property
        <System.ComponentModel.Description("The database field to be displayed.")> _
        <System.ComponentModel.DisplayName("Database field")> _
        <System.ComponentModel.Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        <System.ComponentModel.Category("[Application generation]")> _
        Public Property TableField()
            Get
                ' Blank or Nothing names on either side show "<Please Select>".
                If comp.TableName = "" OrElse comp.FieldName = "" Then
                    Return "<Please Select>"
                Else
                    Return Designer.TableNamingManager.GetFieldDisplayText(comp.TableName, comp.FieldName)
                End If
            End Get
            Set(ByVal Value)
            End Set
        End Property


        <System.ComponentModel.DisplayName("Maximum generated items")> _
        <System.ComponentModel.Category("[Application generation]")> _
        <System.ComponentModel.Description("The maximum number of database query values automatically populated in the control.")> _
        <System.ComponentModel.DefaultValue("Default")> _
        Public Property MaxGeneratedItems() As String
            Get
                ' Stored as a string, so the grid accepts any text; the initial value is "" even
                ' though DefaultValue says "Default".
                Return _MaxGeneratedItems
            End Get
            Set(ByVal Value As String)
                _MaxGeneratedItems = Value
            End Set
        End Property

        '
        ' Events properties
        '
        <System.ComponentModel.Category("[Events]")> _
        <System.ComponentModel.Description("JavaScript executed when a key is pressed.")> _
        <System.ComponentModel.DefaultValue("dropDownListTypeAhead(this,false)")> _
        <System.ComponentModel.DisplayName("OnKeyPress")> _
        Public Property OnKeyPress() As String
            Get
                ' Holds the last assigned script text; DefaultValue only affects how the grid
                ' marks it.
                Return _OnKeyPress
            End Get
            Set(ByVal Value As String)
                _OnKeyPress = Value
            End Set
        End Property


        '
        ' Validator properties
        '
        <System.ComponentModel.Description("Indicates that the field is required and an application user must provide a value for the field.")> _
        <System.ComponentModel.DisplayName("Required")> _
        <System.ComponentModel.Category("[Validator]")> _
        <TypeConverter(GetType(BooleanConverter))> _
        <SpecialNaming()> _
        Public Property RequiredValidator() As Object
            Get
                ' For a component named "Country" the key is
                ' "CountryRequiredFieldValidator:Enabled"; a missing entry gives "".
                Return comp.GetPropertyString(comp.Name + "RequiredFieldValidator:Enabled", True, "")

            End Get
            Set(ByVal Value As Object)
                ' CStr turns a Boolean chosen in the grid into "True" or "False" before it is
                ' saved under the same key the getter reads.
                PropertyGridUtils.UpdatePassthroughAttributes(comp, comp.Name + "RequiredFieldValidator:Enabled", CStr(Value))
            End Set
        End Property

        <System.ComponentModel.Description("Message displayed on the web page when an incorrect value is entered.")> _
        <System.ComponentModel.DisplayName("Text")> _
        <System.ComponentModel.Category("[Validator]")> _
        <SpecialNaming()> _
        Public Property RequiredText() As String
            Get
                ' Reads the validator message from the group using the component-prefixed key,
                ' defaulting to "".
                Return comp.GetPropertyString(comp.Name + "RequiredFieldValidator:Text", True, "")
            End Get
            Set(ByVal Value As String)
                ' Writes the message back under the identical key, so the next read returns it.
                PropertyGridUtils.UpdatePassthroughAttributes(comp, comp.Name + "RequiredFieldValidator:Text", Value)
            End Set
        End Property

        <System.ComponentModel.Description("The value used for comparison with the selected value to determine if a selection was made.")> _
        <System.ComponentModel.DisplayName("Initial value")> _
        <System.ComponentModel.Category("[Validator]")> _
        <SpecialNaming()> _
        Public Property RequiredValidatorInitialValue() As String
            Get
                ' Same key scheme, with the "InitialValue" suffix; empty when it has not been set.
                Return comp.GetPropertyString(comp.Name + "RequiredFieldValidator:InitialValue", True, "")
            End Get
            Set(ByVal Value As String)
                ' Persists the initial value into the group for the getter above to find.
                PropertyGridUtils.UpdatePassthroughAttributes(comp, comp.Name + "RequiredFieldValidator:InitialValue", Value)
            End Set
        End Property
        '
        ' Formatting properties
        '
        <System.ComponentModel.Description("The display format of the data displayed in the control.")> _
        <System.ComponentModel.DisplayName("Display format")> _
        <System.ComponentModel.Category("[Formatting]")> _
        <System.ComponentModel.Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        Public Property DataFormat()
            Get
                ' Display format text is computed by PropertyGridUtils from the group; the empty
                ' setter means grid edits are not stored here.
                Return PropertyGridUtils.GetDisplayFormatString(comp)
            End Get
            Set(ByVal Value)
            End Set
        End Property




    End Class
End Namespace
