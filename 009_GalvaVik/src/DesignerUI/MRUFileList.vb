' Keeps a list of MRUFile entries, each a file name and path, with a current entry, a count held
' apart from the list, and a 1000-file cap.
Option Strict On


Namespace DesignerUI
Friend Class MRUFileList

#Region "Constants"
    Friend Const MAX_NUM_OF_FILES As Integer = 1000


#End Region

#Region "Member Variables"
    Friend mruFiles As List(Of MRUFile)
    Friend currentFile As MRUFile
    Friend fileCount As Integer
#End Region

    Public Class MRUFile

#Region "variables"
        Friend fileName As String
        Friend filePath As String

#End Region

    End Class

End Class
End Namespace
