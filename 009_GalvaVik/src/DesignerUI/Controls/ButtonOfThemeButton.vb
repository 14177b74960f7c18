' Wraps an ASP.NET Button whose ID starts out as "Button", keeping the component attribute group
' it was created with.
Namespace DesignerUI.Controls
<System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
Public Class ButtonOfThemeButton
    Inherits System.Web.UI.WebControls.Button

    Private comp As GalvaVik.Designer.Cdf.ComponentAttributeGroup
    Public Sub New(ByVal comp As GalvaVik.Designer.Cdf.ComponentAttributeGroup)
        Me.comp = comp
        Me.ID = "Button"
    End Sub

End Class
End Namespace
