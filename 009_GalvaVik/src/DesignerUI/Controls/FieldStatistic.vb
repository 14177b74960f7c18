' Represents a field statistic, shown as an ASP.NET Label, in the designer's property grid, with
' its settings derived from a ComponentAttributeGroup. Besides the shared control type, field,
' security and custom property entries, it maps the stored "FieldStatisticScope" attribute to
' readable text. Every getter reads the group afresh. The empty setters discard assigned values,
' and ControlType has no setter at all.
Namespace DesignerUI.Controls
    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
    Public Class FieldStatistic
        Inherits System.Web.UI.WebControls.Label

        ''' <summary>
        ''' Source of the field names, security text and scope attribute; set only in the
        ''' constructor.
        ''' </summary>
        Private comp As Designer.Cdf.ComponentAttributeGroup

        Sub New(ByVal comp As Designer.Cdf.ComponentAttributeGroup)
            Me.comp = comp
        End Sub

        '
        ' Application generation properties
        '

        <System.ComponentModel.Description("The type of control to display.")> _
        <System.ComponentModel.DisplayName("Control type")> _
        <System.ComponentModel.Category("[Application generation]")> _
        <System.ComponentModel.DefaultValue("FieldStatistic")> _
        Public ReadOnly Property ControlType()
            Get
                ' ControlType is ReadOnly here, so the grid shows it as not editable; the text
                ' equals its DefaultValue.
                Return "FieldStatistic"
            End Get
        End Property

        <System.ComponentModel.Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        <System.ComponentModel.Category("[Application generation]")> _
        <System.ComponentModel.DisplayName("Security")> _
        <System.ComponentModel.Description("A semi-colon (';') separated list of permitted security role names.")> _
        Public Property Security()
            Get
                ' Security text is assembled by PropertyGridUtils from the group.
                Return PropertyGridUtils.GetSecurityText(comp)
            End Get
            Set(ByVal Value)
            End Set
        End Property

        <System.ComponentModel.Description("Additional user-defined properties passed through to the generated ASP.NET controls.")> _
        <System.ComponentModel.Category("[Application generation]")> _
        <System.ComponentModel.DisplayName("Custom properties")> _
        <System.ComponentModel.Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        Public Property CustomAttributes()
            Get
                ' Fixed empty text; nothing is read from the group.
                Return ""
            End Get
            Set(ByVal Value)
            End Set
        End Property

        <System.ComponentModel.DisplayName("Database field")> _
        <System.ComponentModel.Category("[Application generation]")> _
        <System.ComponentModel.Description("The database field for which the statistic is calculated.")> _
        <System.ComponentModel.Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        Public Property TableField()
            Get
                ' Either name empty or Nothing yields "<Please Select>", so the grid shows that no
                ' field has been chosen.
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
        <System.ComponentModel.DisplayName("Scope")> _
        <System.ComponentModel.Description("The portion of data included in the calculation.")> _
        <System.ComponentModel.Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        Public Property Scope()
            Get
                ' Raw stored scope token; when the attribute is absent the supplied default "" is
                ' returned.
                Dim scopeValue As String = comp.GetAttribute("FieldStatisticScope", "")
                ' Known tokens become display text; for example, a stored "CurrentPage" is shown
                ' as "Current page".
                If BaseClasses.Utils.StringUtils.InvariantEquals(scopeValue, "CurrentPage", True) Then
                    Return "Current page"
                ElseIf BaseClasses.Utils.StringUtils.InvariantEquals(scopeValue, "AllPages", True) Then
                    ' "AllPages" maps to "All pages".
                    Return "All pages"
                Else
                    ' Any other token, including a missing one, shows as blank.
                    Return ""
                End If
            End Get

            Set(ByVal Value)
            End Set
        End Property

    End Class
End Namespace
