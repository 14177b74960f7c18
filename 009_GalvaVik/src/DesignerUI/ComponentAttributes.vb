Imports GalvaVik.Designer.Cdf.Constants

Namespace DesignerUI
''' <summary>
''' Names of the compositor attributes the binders read and write, as the component definition
''' constants spell them.
''' </summary>
Friend NotInheritable Class ComponentAttributes
    Friend Const Type As String = CommonAttributes.Type
    Friend Const Layout As String = CommonAttributes.Layout
    Friend Const InsideControl As String = CommonAttributes.InsideControl
    Friend Const Table As String = RecordAttributes.Table
End Class
End Namespace
