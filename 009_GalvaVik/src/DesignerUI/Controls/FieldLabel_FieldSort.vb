' Gives a sortable field-label link its property-grid rows, each derived on read from the
' ComponentAttributeGroup handed to the constructor. Every setter discards its value, so the class
' holds no state beyond that group, and the grid always shows what the group currently says.
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer
Imports System.ComponentModel

Namespace DesignerUI.Controls

    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> Public Class FieldLabel_FieldSort
        Inherits System.Web.UI.WebControls.LinkButton

        ''' <summary>
        ''' Attribute group given to the constructor; every derived row dereferences it, so it must
        ''' not be Nothing.
        ''' </summary>
        Private comp As ComponentAttributeGroup

        Public Sub New(ByVal comp As ComponentAttributeGroup)
            Me.comp = comp
        End Sub

        ''' <summary>
        ''' The getter always reports "HyperLink", and assigned values are ignored.
        ''' </summary>
        <DisplayName("Control type"), _
         DefaultValue("HyperLink"), _
         Category("[Application generation]"), _
         Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor)), _
         Description("The type of control to display.")> _
        Public Property ControlType()
            Get
                Return "HyperLink"
            End Get
            Set(ByVal value)
            End Set
        End Property

        ''' <summary>
        ''' Security text is rebuilt from comp by PropertyGridUtils on every read.
        ''' </summary>
        <DisplayName("Security"), _
         Category("[Application generation]"), _
         Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor)), _
         Description("A semi-colon (';') separated list of permitted security role names.")> _
        Public Property Security()
            Get
                Return PropertyGridUtils.GetSecurityText(comp)
            End Get
            Set(ByVal value)
            End Set
        End Property

        ''' <summary>
        ''' Always shows empty text regardless of assignment.
        ''' </summary>
        <DisplayName("Custom properties"), _
         Category("[Application generation]"), _
         Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor)), _
         Description("Additional user-defined properties passed through to the generated ASP.NET controls.")> _
        Public Property CustomAttributes()
            Get
                Return ""
            End Get
            Set(ByVal value)
            End Set
        End Property

        <DisplayName("Database field"), _
         Category("[Application generation]"), _
         Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor)), _
         Description("The database field whose field name is displayed in the label.")> _
        Public Property TableField()
            Get
                ' The placeholder appears when the table or field name is empty; otherwise the
                ' label shows TableNamingManager's display text for the pair.
                If (comp.TableName = "" OrElse comp.FieldName = "") Then
                    Return "<Please Select>"
                Else
                    Return TableNamingManager.GetFieldDisplayText(comp.TableName, comp.FieldName)
                End If
            End Get
            Set(ByVal value)
            End Set
        End Property

    End Class

End Namespace
