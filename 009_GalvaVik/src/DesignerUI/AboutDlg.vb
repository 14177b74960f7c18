' Option Strict Off allows late binding; this holds dialog state: an AH object, two flags, shared
' X.
Option Strict Off

Imports Genghis.Windows.Forms
Imports System.ComponentModel

Namespace DesignerUI
Friend Class AboutDlg

    Friend _productInfo As GalvaVik.Designer.AH
    Friend _isInitialized As Boolean
    Friend _isLoaded As Boolean
    Friend Shared _sharedInstance As X
End Class
End Namespace
