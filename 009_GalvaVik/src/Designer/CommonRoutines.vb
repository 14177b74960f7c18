Imports System.IO

Namespace Designer
	Friend Class CommonRoutines
        
        ''' <summary>
        '''   This is used to decide if targets need to be rebuilt - useful to avoid repeatedly building the demo data database
        ''' </summary>
        ''' <param name = "dependentFilePath">The dependent/target file path </param>
        ''' <param name = "dependsOnPathList">List of files/folders on which the target path depends </param>
        ''' <returns>True if dependent path is older than any of the files paths that depend on it.</returns>
        Friend Shared Function IsAnyPathOlder(ByVal dependentFilePath As String, ByVal dependsOnPathList As IList) As Boolean
            ' A missing target always counts as out of date.
            If Not File.Exists(dependentFilePath) Then
                Return True
            End If
            Dim dependentFileDate As DateTime = File.GetLastWriteTime(dependentFilePath)
            Dim dependsOnFilePath As String = ""

            ' Source paths that don't exist are skipped. An empty list returns False.
            For Each dependsOnFilePath In dependsOnPathList
                If File.Exists(dependsOnFilePath) OrElse Directory.Exists(dependsOnFilePath) Then
                    Dim dependsOnFileDate As DateTime = File.GetLastWriteTime(dependsOnFilePath)
                    ' Equal timestamps count as up to date; only a strictly newer source triggers
                    ' True.
                    If dependentFileDate.CompareTo(dependsOnFileDate) < 0 Then
                        SharedUtils.UpdateDateIfInFuture(dependentFilePath)
                        SharedUtils.UpdateDateIfInFuture(dependsOnFilePath)
                        ' Returns at the first newer source, so later sources are not examined or
                        ' passed to UpdateDateIfInFuture.
                        Return True
                    Else
                        SharedUtils.UpdateDateIfInFuture(dependsOnFilePath)
                    End If
                End If
            Next
            SharedUtils.UpdateDateIfInFuture(dependentFilePath)
            Return False
        End Function

#Region " Language Type Enum "
		<System.Reflection.Obfuscation(ApplyToMembers:=True, Exclude:=True)> _
		Public Enum LanguageType
			VisualBasic
			CSharp
			Asp
			AnsiSql
			Xml
		End Enum
#End Region

    End Class
End Namespace
