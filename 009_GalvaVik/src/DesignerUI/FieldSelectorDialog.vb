' Declares the Windows WM_SYSCOMMAND message number and its SC_CLOSE command value, for spotting a
' system close command.
Option Strict On

Namespace DesignerUI
Partial Friend Class FieldSelectorDialog

#Region "Constants"
    Friend Const WM_SYSCOMMAND As Integer = 274
    Friend Const SC_CLOSE As Integer = 61536
#End Region

#Region "Constructors and Destructors"


#Region "Methods"
#End Region

#End Region

#Region "Public Properties"


#End Region

End Class
End Namespace
