' Footer descriptor that adds nothing to UserControl; its constructor passes the component group
' straight to the base.
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf

Namespace DesignerUI.Controls
    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
    Public Class Footer
        Inherits UserControl

        Sub New(ByVal comp As ComponentAttributeGroup)
            MyBase.new(comp)
        End Sub
 
    End Class
End Namespace
