' Represents a field label rendered as an ASP.NET Label in the designer's property grid, exposing
' "[Application generation]" settings taken from the ComponentAttributeGroup given to the
' constructor. Each getter recomputes its text from that group on every read, so the grid always
' reflects the group's current state. The setters are empty, so anything assigned through them is
' dropped and the shown value changes only when the group itself changes.
Namespace DesignerUI.Controls
    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
    Public Class FieldLabel_Label
        Inherits System.Web.UI.WebControls.Label

        ''' <summary>
        ''' Backing attribute group for every derived property; assigned once in the constructor and
        ''' read by TableField and Security, so it must not be Nothing before the grid reads those
        ''' properties.
        ''' </summary>
        Private comp As Designer.Cdf.ComponentAttributeGroup

        Sub New(ByVal comp As Designer.Cdf.ComponentAttributeGroup)
            Me.comp = comp
        End Sub

        '
        ' Application generation properties
        '
        <System.ComponentModel.Category("[Application generation]")> _
        <System.ComponentModel.DisplayName("Control type")> _
        <System.ComponentModel.DefaultValue("Label")> _
        <System.ComponentModel.Description("The type of control to display.")> _
        <System.ComponentModel.Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        Public Property ControlType()
            Get
                ' Fixed text equal to the DefaultValue attribute, so the grid treats it as
                ' unchanged and does not show it in bold.
                Return "Label"
            End Get
            Set(ByVal Value)
            End Set
        End Property

        <System.ComponentModel.Category("[Application generation]")> _
        <System.ComponentModel.DisplayName("Database field")> _
        <System.ComponentModel.Description("The database field to be displayed.")> _
        <System.ComponentModel.Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        Public Property TableField()
            Get
                ' VB's = treats Nothing like "", so a missing or blank name on either side gives
                ' the placeholder; for example, a table set with no field still shows "<Please
                ' Select>".
                If comp.TableName = "" OrElse comp.FieldName = "" Then
                    Return "<Please Select>"
                Else
                    ' Reached only when both names are non-empty; the displayed wording of the
                    ' table/field pair comes from TableNamingManager.
                    Return Designer.TableNamingManager.GetFieldDisplayText(comp.TableName, comp.FieldName)
                End If
            End Get
            Set(ByVal Value)
            End Set
        End Property

        <System.ComponentModel.Category("[Application generation]")> _
        <System.ComponentModel.DisplayName("Security")> _
        <System.ComponentModel.Description("A semi-colon (';') separated list of permitted security role names.")> _
        <System.ComponentModel.Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        Public Property Security()
            Get
                ' The role list is built by PropertyGridUtils from the whole group rather than
                ' from a single attribute.
                Return PropertyGridUtils.GetSecurityText(comp)
            End Get
            Set(ByVal Value)
            End Set
        End Property


        <System.ComponentModel.Category("[Application generation]")> _
        <System.ComponentModel.DisplayName("Custom properties")> _
        <System.ComponentModel.Description("Additional user-defined properties passed through to the generated ASP.NET controls.")> _
        <System.ComponentModel.Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        Public Property CustomAttributes()
            Get
                ' Always shows an empty string, whatever the group holds.
                Return ""
            End Get
            Set(ByVal Value)
            End Set
        End Property


    End Class
End Namespace
