' Option Strict Off permits late binding; holds one Shared X field.
Option Strict Off

Imports Genghis.Windows.Forms


Namespace DesignerUI
Friend Class MigrateSnapshotDlg
	Inherits System.Windows.Forms.Form

    Friend Shared _sharedInstance As X
End Class
End Namespace
