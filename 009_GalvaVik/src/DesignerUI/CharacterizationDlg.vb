' Option Strict Off permits late binding; this form declares no members.
Option Strict Off

Imports GalvaVik.CSharpUtilities.CustomControls
Imports Genghis.Windows.Forms
Imports Genghis.ComponentModel

Namespace DesignerUI
Friend Class CharacterizationDlg
	Inherits System.Windows.Forms.Form

End Class
End Namespace
