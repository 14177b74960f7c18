' Presents one list-box field of a designer component as property-grid entries, with categories,
' display names and editors supplied by System.ComponentModel attributes. Every value except the
' maximum-item count is read from the ComponentAttributeGroup passed to the constructor. Because
' of that, the grid reflects the group's current state on each read rather than a copy. The three
' validator properties are the only ones that write back. They route edits through
' PropertyGridUtils into passthrough attributes whose keys start with the component's name.
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.ComponentModel.Design.Serialization
Imports System.Reflection
Imports System.Resources
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf

Namespace DesignerUI.Controls
    <Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
    Public Class FieldValue_ListBox
        Inherits System.Web.UI.WebControls.ListBox

        ''' <summary>
        ''' Source of every derived value below. It is set once by the constructor and never
        ''' replaced, so the instance describes exactly one component for its lifetime.
        ''' </summary>
        Private comp As ComponentAttributeGroup
        <Category("[Application generation]"), _
         Description("The type of control to display."), _
         DefaultValue("ListBox"), _
         DisplayName("Control type"), _
         Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        Public Property ControlType() As Object
            Get
                ' Fixed text. The empty setter discards any assignment, so the grid can show the
                ' control type through this property but cannot change it.
                Return "ListBox"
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
                ' Recomputed from comp on every read. The empty setter means the role list is not
                ' stored on this object.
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
                ' Returns an empty string whatever was assigned, because the setter keeps nothing.
                Return ""
            End Get
            Set(ByVal Value As Object)
            End Set
        End Property
        <Category("[Application generation]"), _
       Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor)), _
       DisplayName("Database field"), _
       Description("The database field to be displayed.")> _
        Public Overloads Property [TableField]() As Object
            Get
                ' Both names must be non-empty before display text is built. For example,
                ' TableName "Orders" with FieldName "" shows the prompt instead of a half-formed
                ' field name.
                If comp.TableName = "" OrElse comp.FieldName = "" Then
                    Return "<Please Select>"
                End If
                Return TableNamingManager.GetFieldDisplayText(comp.TableName, comp.FieldName)
            End Get
            Set(ByVal Value As Object)
            End Set
        End Property

        ''' <summary>
        ''' Starts empty rather than at the attribute's "Default" text. This is the only value the
        ''' class keeps itself, and it is not written into comp.
        ''' </summary>
        Private _MaxGeneratedItems As String = ""
        <Description("The maximum number of database query values automatically populated in the control."), _
        Category("[Application generation]"), _
         DefaultValue("Default"), _
         DisplayName("Maximum generated items")> _
        Public Property MaxGeneratedItems() As String
            Get
                Return _MaxGeneratedItems
            End Get
            Set(ByVal value As String)
                _MaxGeneratedItems = value
            End Set
        End Property

        <SpecialNaming()> _
        <Description("Indicates that the field is required and an application user must provide a value for the field."), _
         Category("[Validator]"), _
         DisplayName("Required"), _
         TypeConverter(GetType(System.ComponentModel.BooleanConverter))> _
        Public Property RequiredValidator() As Object
            Get
                ' The key joins the component name and the validator setting. For example, Name
                ' "Field1" reads "Field1RequiredFieldValidator:Enabled", with an empty string
                ' passed as the last argument.
                Return comp.GetPropertyString(comp.Name & "RequiredFieldValidator:Enabled", True, "")
            End Get
            Set(ByVal Value As Object)
                ' CStr turns the Boolean chosen through BooleanConverter into "True" or "False"
                ' before it is stored under the same key the getter reads.
                PropertyGridUtils.UpdatePassthroughAttributes(comp, comp.Name & "RequiredFieldValidator:Enabled", CStr(Value))
            End Set
        End Property
        <SpecialNaming()> _
        <Description("Message displayed on the web page when an incorrect value is entered."), _
         Category("[Validator]"), _
         DisplayName("Text")> _
        Public Property RequiredText() As String
            Get
                Return comp.GetPropertyString(comp.Name & "RequiredFieldValidator:Text", True, "")
            End Get
            Set(ByVal Value As String)
                ' Writes under the same name-prefixed key the getter reads. If comp.Name changes,
                ' a different stored text is found.
                PropertyGridUtils.UpdatePassthroughAttributes(comp, comp.Name & "RequiredFieldValidator:Text", Value)
            End Set
        End Property
        <SpecialNaming()> _
        <Description("The value used for comparison with the selected value to determine if a selection was made."), _
        Category("[Validator]"), _
         DisplayName("Initial value")> _
        Public Property RequiredValidatorInitialValue() As String
            Get
                ' Uses the same key scheme as the other validator entries, ending in
                ' "InitialValue".
                Return comp.GetPropertyString(comp.Name & "RequiredFieldValidator:InitialValue", True, "")
            End Get
            Set(ByVal Value As String)
                PropertyGridUtils.UpdatePassthroughAttributes(comp, comp.Name & "RequiredFieldValidator:InitialValue", Value)
            End Set
        End Property

        <Description("The display format of the data displayed in the control."), _
        Category("[Formatting]"), _
         Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor)), _
         DisplayName("Display format")> _
        Public Property DataFormat() As Object
            Get
                ' The format text is computed from comp on each read, and nothing assigned here is
                ' kept.
                Return PropertyGridUtils.GetDisplayFormatString(comp)
            End Get
            Set(ByVal Value As Object)
            End Set
        End Property

        ''' <summary>
        ''' Must receive a non-null group, because the derived getters dereference it without
        ''' checks.
        ''' </summary>
        Public Sub New(ByVal comp As ComponentAttributeGroup)
            Me.comp = comp
        End Sub
    End Class

End Namespace
