Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.BluePrint
Imports Syncfusion.Windows.Forms.Tools

Namespace DesignerUI
Partial Public Class PageBuilderContentPanel
  Inherits System.Windows.Forms.UserControl
End Class
End Namespace
