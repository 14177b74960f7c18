' Extends UserControl with one field, _previousFile, which starts as Nothing.
Imports System.IO
Namespace DesignerUI
Friend Class AAAAAR
    Inherits System.Windows.Forms.UserControl

    Friend _previousFile As System.IO.FileInfo

End Class
End Namespace
