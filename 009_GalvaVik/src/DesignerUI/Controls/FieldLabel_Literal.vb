' Represents a field label rendered as an ASP.NET Literal in the designer's property grid, reading
' its settings from the ComponentAttributeGroup supplied at construction. The members match the
' Label variant one for one; only the control type text differs. Getters derive their text from
' the group on each read, and the empty setters mean edits made through these properties are not
' kept.
Namespace DesignerUI.Controls
    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
    Public Class FieldLabel_Literal
        Inherits System.Web.UI.WebControls.Literal

        ''' <summary>
        ''' Attribute group queried by TableField and Security; it is set only by the constructor
        ''' and must be non-null before either getter runs.
        ''' </summary>
        Private comp As Designer.Cdf.ComponentAttributeGroup

        Sub New(ByVal comp As Designer.Cdf.ComponentAttributeGroup)
            Me.comp = comp
        End Sub

        '
        ' Application generation properties
        '
        <System.ComponentModel.Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        <System.ComponentModel.DisplayName("Control type")> _
        <System.ComponentModel.Category("[Application generation]")> _
        <System.ComponentModel.DefaultValue("Literal")> _
        <System.ComponentModel.Description("The type of control to display.")> _
        Public Property ControlType()
            Get
                ' Constant matching DefaultValue("Literal"), so the grid never marks this entry as
                ' modified.
                Return "Literal"
            End Get
            Set(ByVal Value)
            End Set
        End Property

        <System.ComponentModel.Description("The database field to be displayed.")> _
        <System.ComponentModel.Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        <System.ComponentModel.Category("[Application generation]")> _
        <System.ComponentModel.DisplayName("Database field")> _
        Public Property TableField()
            Get
                ' Blank or Nothing table or field names both fall back to the placeholder, because
                ' VB string equality treats Nothing as "".
                If comp.TableName = "" OrElse comp.FieldName = "" Then
                    Return "<Please Select>"
                Else
                    ' Both names are present here; their display form is produced by
                    ' TableNamingManager.
                    Return Designer.TableNamingManager.GetFieldDisplayText(comp.TableName, comp.FieldName)
                End If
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
                ' Delegates to PropertyGridUtils, which reads the security settings from the
                ' group.
                Return PropertyGridUtils.GetSecurityText(comp)
            End Get
            Set(ByVal Value)
            End Set
        End Property


        <System.ComponentModel.Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        <System.ComponentModel.DisplayName("Custom properties")> _
        <System.ComponentModel.Description("Additional user-defined properties passed through to the generated ASP.NET controls.")> _
        <System.ComponentModel.Category("[Application generation]")> _
        Public Property CustomAttributes()
            Get
                ' The getter ignores the group and returns an empty string.
                Return ""
            End Get
            Set(ByVal Value)
            End Set
        End Property

    End Class
End Namespace
