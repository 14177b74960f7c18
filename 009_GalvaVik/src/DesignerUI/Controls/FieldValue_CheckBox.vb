' Represents a bound check box, an ASP.NET CheckBox, in the designer's property grid. Control
' type, field, security and custom properties are derived from the ComponentAttributeGroup on each
' read, and their setters do nothing. OnClick, the checked and unchecked values, and
' TreatOtherValuesAsChecked are instead held in private fields of this instance. Assignments to
' those are kept only in the object and are not written back to the group by this code.
Imports System.ComponentModel
Namespace DesignerUI.Controls
    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
    Public Class FieldValue_CheckBox
        Inherits System.Web.UI.WebControls.CheckBox

        ''' <summary>
        ''' Attribute group used by the derived properties; the locally stored properties below
        ''' never touch it.
        ''' </summary>
        Private comp As Designer.Cdf.ComponentAttributeGroup
        ''' <summary>
        ''' The following fields back the editable properties and all start as empty strings.
        ''' </summary>
        Private _OnClick As String = ""
        Private _CheckedValue As String = ""
        Private _UncheckedValue As String = ""
        ''' <summary>
        ''' Typed Object so the BooleanConverter on its property can offer a true/false choice in
        ''' the grid; its initial value is an empty string, not a Boolean.
        ''' </summary>
        Private _TreatOtherValuesAsChecked As Object = ""

        Sub New(ByVal comp As Designer.Cdf.ComponentAttributeGroup)
            Me.comp = comp
        End Sub

        '
        ' Application generation properties
        '
        <System.ComponentModel.DefaultValue("CheckBox")> _
        <System.ComponentModel.Description("The type of control to display.")> _
        <System.ComponentModel.Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        <System.ComponentModel.Category("[Application generation]")> _
        <System.ComponentModel.DisplayName("Control type")> _
        Public Property ControlType()
            Get
                ' Constant that equals the DefaultValue attribute.
                Return "CheckBox"
            End Get
            Set(ByVal Value)
            End Set
        End Property

        <System.ComponentModel.DisplayName("Database field")> _
        <System.ComponentModel.Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        <System.ComponentModel.Category("[Application generation]")> _
        <System.ComponentModel.Description("The database field to be displayed.")> _
        Public Property TableField()
            Get
                ' A missing table or field name, where Nothing compares equal to "", produces the
                ' placeholder instead of display text.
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
        <System.ComponentModel.Description("A semi-colon (';') separated list of permitted security role names.")> _
        <System.ComponentModel.DisplayName("Security")> _
        Public Property Security()
            Get
                ' Role list text is computed by PropertyGridUtils from the group.
                Return PropertyGridUtils.GetSecurityText(comp)
            End Get
            Set(ByVal Value)
            End Set
        End Property

        <System.ComponentModel.Description("Additional user-defined properties passed through to the generated ASP.NET controls.")> _
        <System.ComponentModel.Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        <System.ComponentModel.DisplayName("Custom properties")> _
        <System.ComponentModel.Category("[Application generation]")> _
        Public Property CustomAttributes()
            Get
                ' Always blank for this control.
                Return ""
            End Get
            Set(ByVal Value)
            End Set
        End Property


        '
        ' Events properties
        '
        <System.ComponentModel.Category("[Events]")> _
        <System.ComponentModel.Description("JavaScript executed when the control is clicked or selected.")> _
        <System.ComponentModel.DisplayName("OnClick")> _
        Public Property OnClick() As String
            Get
                ' Plain field-backed property; any string, including empty, is stored as given.
                Return _OnClick
            End Get
            Set(ByVal Value As String)
                _OnClick = Value
            End Set
        End Property

        '
        ' Formatting properties
        '
        <System.ComponentModel.Category("[Application generation]")> _
        <System.ComponentModel.Description("The value saved into the database when a selected check box field is saved.")> _
        <System.ComponentModel.DefaultValue("Yes")> _
        <System.ComponentModel.DisplayName("Checked value")> _
        Public Property CheckedValue() As String
            Get
                ' Returns the stored field. The DefaultValue("Yes") attribute only affects how the
                ' grid marks the value and does not initialise the field.
                Return _CheckedValue
            End Get
            Set(ByVal Value As String)
                _CheckedValue = Value
            End Set
        End Property

        <System.ComponentModel.Category("[Application generation]")> _
        <System.ComponentModel.DefaultValue("No")> _
        <System.ComponentModel.Description("Specifies the value saved into the database when an unselected check box field is saved.")> _
        <System.ComponentModel.DisplayName("Unchecked value")> _
        Public Property UncheckedValue() As String
            Get
                ' Backed by _UncheckedValue, which starts as "" regardless of the
                ' DefaultValue("No") attribute.
                Return _UncheckedValue
            End Get
            Set(ByVal Value As String)
                _UncheckedValue = Value
            End Set
        End Property

        <System.ComponentModel.Category("[Application generation]")> _
        <System.ComponentModel.Description("Specifies whether a check box field is displayed as selected when other values are encountered in the database.")> _
        <System.ComponentModel.DisplayName("Treat other values as checked")> _
        <TypeConverter(GetType(BooleanConverter))> _
        Public Property TreatOtherValuesAsChecked() As Object
            Get
                ' Returns whatever was last assigned, unconverted; the BooleanConverter applies
                ' only to how the grid shows and parses it.
                Return _TreatOtherValuesAsChecked
            End Get
            Set(ByVal Value As Object)
                _TreatOtherValuesAsChecked = Value
            End Set
        End Property

    End Class
End Namespace
