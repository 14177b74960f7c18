Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf

Namespace DesignerUI.Controls
    ''' <summary>
    ''' Within this namespace, UserControl resolves to GalvaVik.DesignerUI.Controls.UserControl, the
    ''' same base that Menu names in full.
    ''' </summary>
    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
    Public Class Header
        Inherits UserControl

        Sub New(ByVal comp As ComponentAttributeGroup)
            MyBase.new(comp)
        End Sub
 
    End Class
End Namespace
