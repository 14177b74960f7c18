' Extends the ASP.NET ListBox with a MaxGeneratedItems setting, listed under "[Application
' generation]" with "Default" as both its starting and default value. The constructor stores the
' attribute group passed in.
Namespace DesignerUI.Controls
<System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
Public Class Aspx_ListBox
    Inherits System.Web.UI.WebControls.ListBox
    Private comp As GalvaVik.Designer.Cdf.ComponentAttributeGroup

    Public Sub New(ByVal comp As Designer.Cdf.ComponentAttributeGroup)
        Me.comp = comp
    End Sub

    <System.ComponentModel.DisplayName("Maximum generated items"), _
    System.ComponentModel.Description("The maximum number of database query values automatically populated in the control."), _
    System.ComponentModel.Category("[Application generation]"), _
    System.ComponentModel.DefaultValue("Default")> _
    Public Property MaxGeneratedItems() As String = "Default"

End Class
End Namespace
