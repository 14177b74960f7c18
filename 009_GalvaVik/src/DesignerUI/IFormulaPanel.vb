' Contract for a formula panel working on a ComponentAttributeGroup: LoadComp and Save each take
' the group, alongside Initialize, Refresh and the apply attribute's name and default value.
Option Explicit
Option Strict

Imports System.Windows.Forms
Imports BaseClasses.Data
Imports BaseClasses
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf

Namespace DesignerUI
<System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
Interface IFormulaPanel

    Function Save(ByVal comp As ComponentAttributeGroup) As Boolean
    Sub [Refresh]()
    Sub LoadComp(ByVal comp As ComponentAttributeGroup)
    Sub Initialize()
    ReadOnly Property ApplyAttributeName() As String
    ReadOnly Property DefaultValueOfApply() As Boolean

End Interface
End Namespace
