' Menu descriptor naming the UserControl base in full; its constructor hands the component group
' to that base unchanged.
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf

Namespace DesignerUI.Controls
    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
    Public Class Menu
        Inherits GalvaVik.DesignerUI.Controls.UserControl

        Sub New(ByVal comp As ComponentAttributeGroup)
            MyBase.new(comp)
        End Sub
    End Class
End Namespace
