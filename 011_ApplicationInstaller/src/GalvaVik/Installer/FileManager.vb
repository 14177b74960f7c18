Imports System.Text

Namespace GalvaVik.Installer
Public Class FileManager

	' Purpose: Reads a whole text file using the system default encoding
	Public Shared Function ReadTextFile(ByVal path As String) As String
		Dim reader As System.IO.StreamReader = Nothing

		Try
			' Encoding.Default is only a fallback: a byte order mark still wins, so UTF-8 files
			' written with a BOM read back correctly.
			reader = New System.IO.StreamReader(path, System.Text.Encoding.Default)
			Return reader.ReadToEnd()
		Finally
			If Not IsNothing(reader) Then
				Try
					' Errors on close are swallowed so they cannot replace an exception from the
					' read.
					reader.Close()
				Catch
				End Try
			End If
		End Try
	End Function


	' Purpose: Text files should be written encoded in UTF-8
	'          This method should provide the way to write one using UTF-8
	Public Shared Sub WriteTextFile(ByVal filename As String, ByVal text As String, Optional ByVal append As Boolean = False)
		Dim writer As System.IO.StreamWriter = Nothing
		Try
			' With append False an existing file is replaced. A missing file is created either
			' way.
			writer = New System.IO.StreamWriter(filename, append, System.Text.Encoding.UTF8)
			writer.Write(text)
			writer.Flush()
		Finally
			If Not IsNothing(writer) Then
				Try
					writer.Close()
				Catch
				End Try
			End If
		End Try
	End Sub

End Class
End Namespace
