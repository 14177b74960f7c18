' Filter controls expose a single parameterless Reset method.
Imports System.Windows.Forms
Imports BaseClasses.Data
Imports BaseClasses

Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf

Namespace DesignerUI.IXVIVAN
Public Interface IFilterControl
    Sub Reset()
End Interface
End Namespace
