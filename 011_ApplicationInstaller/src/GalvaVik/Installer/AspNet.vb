' Registers ASP.NET with IIS by running aspnet_regiis.exe from a .NET Framework folder, and
' converts short DOS paths to long names. AspNetRegIIS gets that folder from
' GetFrameworkDirectory, which reads the framework install root from the local-machine registry
' and picks a versioned subfolder. The tool's exit code then decides whether any captured text is
' returned.
Imports Microsoft.Win32

Namespace GalvaVik.Installer
Class AspNet
	''' <summary>
	''' Returns an empty string on success; otherwise it returns the captured output and error text,
	''' or an exception message, each prefixed with "Error: ".
	''' </summary>
	Public Shared Function AspNetRegIIS(ByVal version As String, ByVal path As String) As String
		Dim strError As New System.Text.StringBuilder

		Try
			Dim proc As New System.Diagnostics.Process
			Dim exitCode As Integer = -1

			proc.EnableRaisingEvents = False
			proc.StartInfo.UseShellExecute = False
			proc.StartInfo.RedirectStandardOutput = True
			proc.StartInfo.RedirectStandardError = True
			proc.StartInfo.CreateNoWindow = True
			proc.StartInfo.WorkingDirectory = GetFrameworkDirectory(version, path)
			proc.StartInfo.FileName = GetFrameworkDirectory(version, path)  + "\aspnet_regiis.exe"
			If (Not IsNothing(path)) AndAlso path.Length > 0 Then
				proc.StartInfo.Arguments = "-sn """ & path & """"
			Else
				proc.StartInfo.Arguments = "-s"
			End If
			proc.Start()

			Dim outStream As System.IO.StreamReader
			Dim errStream As System.IO.StreamReader

			outStream = proc.StandardOutput
			errStream = proc.StandardError

			Dim sOutput As New Text.StringBuilder(1024)
			Dim sError As New Text.StringBuilder(1024)

			' Standard error is read on a background delegate while the loop reads standard
			' output, so the child process is not stalled by a full redirected pipe.
			Dim readErr As Func(Of String) = AddressOf errStream.ReadToEnd
			Dim errResult As IAsyncResult = readErr.BeginInvoke(Nothing, Nothing)

			While Not proc.HasExited
				sOutput.Append(outStream.ReadToEnd())

				proc.WaitForExit(50)
			End While

			' Standard output is read once more after exit to pick up anything written after the last
			' pass of the loop; standard error is read in the background and collected here.
			sOutput.Append(outStream.ReadToEnd())
			sError.Append(readErr.EndInvoke(errResult))

			Dim output As String = sOutput.ToString()
			Dim err As String = sError.ToString()

			exitCode = proc.ExitCode
			outStream.Close()
			errStream.Close()
			proc.Close()

			' Text the tool writes is treated as an error only when the exit code is nonzero;
			' output from a successful run is discarded.
			If output.Length > 0 AndAlso exitCode <> 0 Then
				strError.Append("Error: " & output & vbCrLf)
			End If

			If err.Length > 0 AndAlso exitCode <> 0 Then
				strError.Append("Error: " & err)
			End If

		Catch e As Exception
			strError.Append("Error: " & e.Message)
		End Try

		Return strError.ToString()
	End Function

	''' <summary>
	''' Builds the long form of a path by asking Dir for the real name of each successively longer
	''' prefix; for example, Dir("C:\PROGRA~1") gives "Program Files", so the result is C:\Program
	''' Files.
	''' </summary>
	Function GetLongFilename(ByVal sShortName As String) As String
		Dim sResult As String
		Dim sLongName, sLongNameSub As String
		Dim iPos As Integer

		sLongName = ""
		If IsNothing(sShortName) OrElse sShortName.Trim().Length < 1 Then
			Return ""
		End If

		sShortName = sShortName.Trim()

		' Trailing backslashes are cut to exactly one, so the loop always finds a separator after
		' the last component.
		While sShortName.EndsWith("\") AndAlso sShortName.Length > 1
			sShortName = sShortName.Substring(0, sShortName.Length-1)
		End While
		sShortName = sShortName & "\"

		' Retrieve each directory name, from the shortname, and get the
		' longfilename equivalent
		iPos = InStr(4, sShortName, "\") ' skip the root directory
		Do Until iPos = 0

			' Retrieve the DOS directory name without using the file system
			' object.
			sLongNameSub = Dir(Left(sShortName, iPos - 1),  _
					FileAttribute.Hidden Or FileAttribute.System Or FileAttribute.Directory)

			' A component Dir cannot find makes the whole result empty rather than partly
			' converted.
			If sLongNameSub = "" Then
				sResult = ""
				GoTo GetLongFilename_Exit
			End If
			sLongName = sLongName & "\" & sLongNameSub
			iPos = InStr(iPos + 1, sShortName, "\")
		Loop

		sResult = Left(sShortName, 2) & sLongName

		GetLongFilename_Exit:
		GetLongFilename = sResult
	End Function

	Shared Function GetFrameworkDirectory(ByVal version As String, ByVal path As String) As String
		Dim regLoc As String = "Software\Microsoft\.NetFramework"
		Dim netRoot As String
		Dim foundMatch As Boolean

		Dim key As RegistryKey = Registry.LocalMachine.OpenSubKey(regLoc, False)
		netRoot = key.GetValue("InstallRoot").ToString()
		key.Close()
		Dim searchString As String = ""
		foundMatch = False

		' Maps a version tag to a folder-name prefix; any other tag leaves the prefix empty, and
		' every folder name matches an empty prefix.
		Select Case version
			Case "11", "v1_1"
				searchString = "v1.1"
			Case "20", "v2_0", "v3_5"
				searchString = "v2.0"
			Case "v4_0"
				searchString = "v4.0.30319"
				foundMatch = True
		End Select

		If System.IO.Directory.Exists(netRoot) Then

			' First, try to find EXACT match
			Dim directories As String() = System.IO.Directory.GetDirectories(netRoot)
			Array.Sort(directories)

			Dim i As Integer = 0

			For i = 0 To directories.Length - 1
				Dim dirInfo As New System.IO.DirectoryInfo(directories(i))
				' If found an exact match then return
				If dirInfo.Name.StartsWith(searchString) Then
					' Only v4_0 accepts an exact name match; otherwise the last sorted folder with
					' the prefix wins, so v2.0.50215 and v2.0.50727 yield v2.0.50727.
					If foundMatch AndAlso String.Equals(dirInfo.Name, searchString, StringComparison.InvariantCultureIgnoreCase) Then
						Return directories(i)
					End If

					Dim ind1 As Integer = i
					Dim ind2 As Integer = i

					For ind1 = i To directories.Length - 1
						Dim dirInfo1 As New System.IO.DirectoryInfo(directories(ind1))

						If dirInfo1.Name.StartsWith(searchString) Then
							ind2 = ind1
						End If

					Next

					Return directories(ind2)
				End If
			Next
		End If

		' Reached when the install root is missing or no folder starts with the prefix.
		Return Nothing
	End Function
End Class
End Namespace
