' Declares a form with a viewNames Hashtable and one Shared X field.
Imports System
Imports System.Collections
Imports GalvaVik.Designer
Imports GalvaVik.DesignerUI

Namespace DesignerUI
Friend Class RenameViewDlg
	Inherits System.Windows.Forms.Form

    Friend viewNames As System.Collections.Hashtable
    Friend Shared _sharedInstance As X

End Class
End Namespace
