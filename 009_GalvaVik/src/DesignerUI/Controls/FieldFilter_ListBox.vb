' Gives a list-box filter its property-grid rows, following the same scheme as the drop-down
' filter. The control type, field and security rows are derived from the ComponentAttributeGroup
' passed to the constructor, recomputed on each read, and their setters discard input. The
' operator, item limit and Enter-key rows are plain strings kept on the instance. Nothing in the
' class writes back to the group, so edits to those stored rows live only in this object.
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer
Imports System.ComponentModel

Namespace DesignerUI.Controls

    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> Public Class FieldFilter_ListBox
        Inherits System.Web.UI.WebControls.ListBox

        ''' <summary>
        ''' Attribute group supplied by the constructor; the derived rows read it every time, so it
        ''' must be non-null before the grid displays them.
        ''' </summary>
        Dim comp As ComponentAttributeGroup

        Public Sub New(ByVal comp As ComponentAttributeGroup)
            Me.comp = comp
        End Sub

        ''' <summary>
        ''' The getter is fixed at "ListBox", and the setter throws the assigned value away.
        ''' </summary>
        <DisplayName("Control type"), _
         DefaultValue("ListBox"), _
         Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor)), _
         Category("[Application generation]"), _
         Description("The type of control to display.")> _
        Public Property ControlType()
            Get
                Return "ListBox"
            End Get
            Set(ByVal value)
            End Set
        End Property

        <DisplayName("Database field"), _
         Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor)), _
         Category("[Application generation]"), _
         Description("Field to filter")> _
        Public Property TableField()
            Get
                ' The placeholder is shown unless both the table and the field name are non-empty;
                ' otherwise TableNamingManager formats the pair for display.
                If (comp.TableName = "" OrElse comp.FieldName = "") Then
                    Return "<Please Select>"
                Else
                    Return TableNamingManager.GetFieldDisplayText(comp.TableName, comp.FieldName)
                End If
            End Get
            Set(ByVal value)
            End Set
        End Property

        ''' <summary>
        ''' Recomputed from comp on each read; assignments have no effect.
        ''' </summary>
        <DisplayName("Security"), _
         Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor)), _
         Category("[Application generation]"), _
         Description("A semi-colon (';') separated list of permitted security role names.")> _
        Public Property Security()
            Get
                Return PropertyGridUtils.GetSecurityText(comp)
            End Get
            Set(ByVal value)
            End Set
        End Property

        ''' <summary>
        ''' Always empty; the setter ignores its argument.
        ''' </summary>
        <DisplayName("Custom properties"), _
         Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor)), _
         Category("[Application generation]"), _
         Description("Additional user-defined properties passed through to the generated ASP.NET controls.")> _
        Public Property CustomAttributes()
            Get
                Return ""
            End Get
            Set(ByVal value)
            End Set
        End Property

        ''' <summary>
        ''' Text defaulting to "500"; it is stored without parsing or any limit check.
        ''' </summary>
        Dim _MaxGeneratedItems As String = "500"
        <DisplayName("Maximum generated items"), DefaultValue("500"), _
          Category("[Application generation]"), _
          Description("The maximum number of database query values automatically populated in the control.")> _
        Public Property MaxGeneratedItems() As String
            Get
                Return _MaxGeneratedItems
            End Get
            Set(ByVal value As String)
                _MaxGeneratedItems = value
            End Set
        End Property

        ''' <summary>
        ''' Starts as an empty string. The grid offers the choices from FilterOperatorConverter, and
        ''' the chosen text is stored unchanged.
        ''' </summary>
        Dim _FilterOperator As String = ""
        <DisplayName("Filter operator"), DefaultValue("="), _
          TypeConverter(GetType(FilterOperatorConverter)), _
          Category("[Application generation]"), _
          Description("The filtering operation to apply.")> _
        Public Property FilterOperator() As String
            Get
                Return _FilterOperator
            End Get
            Set(ByVal value As String)
                _FilterOperator = value
            End Set
        End Property

        ''' <summary>
        ''' Button ID stored verbatim; empty means none has been entered.
        ''' </summary>
        Dim _EnterKeyCaptureToButton As String = ""
        <DisplayName("Enter key button ID"), _
          Category("[Application generation]"), _
          Description("ID of the button to execute when the ‘Enter’ key is pressed.")> _
        Public Property EnterKeyCaptureToButton() As String
            Get
                Return _EnterKeyCaptureToButton
            End Get
            Set(ByVal value As String)
                _EnterKeyCaptureToButton = value
            End Set
        End Property
    End Class

End Namespace
