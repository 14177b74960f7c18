Namespace DesignerUI.Controls
<System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
Public Class UserControl
    Inherits System.Web.UI.UserControl


    ''' <summary>
    ''' Attribute group read by the getters. It may be Nothing.
    ''' </summary>
    Protected av As GalvaVik.Designer.Cdf.ComponentAttributeGroup
    ''' <summary>
    ''' Derived classes pass their attribute group through here.
    ''' </summary>
    Public Sub New(ByVal comp As GalvaVik.Designer.Cdf.ComponentAttributeGroup)
        av = comp
    End Sub

    ''' <summary>
    ''' Grid label for the component type. It falls back to "" when there is no attribute group.
    ''' </summary>
    <System.ComponentModel.DisplayName("Control type"), _
 System.ComponentModel.Description("The type of control to display."), _
 System.ComponentModel.Category("[Application generation]")> _
Public ReadOnly Property ControlType() As Object
        Get
            If Not av Is Nothing Then
                ' Reads the "Type" attribute, with "" as its default.
                Return av.GetAttribute("Type", "")
            End If
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' Edited through PropertyUITypeEditor. The grid shows the text built from the group, and
    ''' values assigned here are dropped.
    ''' </summary>
    <System.ComponentModel.DisplayName("Security"), _
    System.ComponentModel.Description("A semi-colon (';') separated list of permitted security role names."), _
    System.ComponentModel.Category("[Application generation]"), _
    System.ComponentModel.Editor(GetType(GalvaVik.DesignerUI.Controls.PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor))> _
  Public Property Security() As Object
        Get
            Return GalvaVik.DesignerUI.Controls.PropertyGridUtils.GetSecurityText(av)
        End Get
        Set(ByVal Value As Object)
            'No real get since that happens in vb in control builder.
        End Set
    End Property

    ''' <summary>
    ''' Always displays "" in the grid. Editing goes through PropertyUITypeEditor, and assigned
    ''' values are dropped.
    ''' </summary>
    <System.ComponentModel.DisplayName("Custom properties"), _
    System.ComponentModel.Description("Additional user-defined properties passed through to the generated ASP.NET controls."), _
    System.ComponentModel.Category("[Application generation]"), _
    System.ComponentModel.Editor(GetType(GalvaVik.DesignerUI.Controls.PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property CustomAttributes() As Object
        Get
            Return ""
        End Get
        Set(ByVal Value As Object)
            'No real get since that happens in vb in control builder.
        End Set
    End Property

    ''' <summary>
    ''' Shows the "Layout" attribute, with "" as its default. Like ControlType, it falls back to ""
    ''' when there is no attribute group.
    ''' </summary>
    <System.ComponentModel.DisplayName("ASCX file path"), _
System.ComponentModel.Description("Specifies the location of the associated ASCX control to include."), _
System.ComponentModel.Category("[Application generation]"), _
    System.ComponentModel.Editor(GetType(GalvaVik.DesignerUI.Controls.PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor))> _
Public Property ASCXControlFile() As Object
        Get
            If Not av Is Nothing Then
                Return av.GetAttribute("Layout", "")
            End If
            Return ""
        End Get
        Set(ByVal Value As Object)
            'No real get since that happens in vb in control builder.
        End Set
    End Property

End Class
End Namespace
