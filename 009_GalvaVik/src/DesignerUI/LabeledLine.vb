' Line height, text indent and spacing are Shared, so changing one affects every LabeledLine.
Option Strict On


Namespace DesignerUI
Partial Friend Class LabeledLine

#Region "Member Variables"
    Friend Shared lineHeight As Integer
    Friend Shared textIndent As Integer
    Friend Shared lineSpacing As Integer

#Region "Overidden Methods"


#End Region

#End Region

End Class
End Namespace
