' Option Strict Off permits late binding; backup path and name start Nothing, createBackup starts
' True.
Option Strict Off

Imports System.Windows.Forms

Namespace DesignerUI
Friend Class BackupDlg
    Inherits Windows.Forms.Form

    Friend backupFullPath As String
    Friend backupFileName As String
    Friend createBackup As Boolean = True
    Friend defaultBackupFileName As String
End Class
End Namespace
