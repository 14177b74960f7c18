' Tracks a web server process and framework paths in Shared fields, plus an enum of registration
' tool options numbered 0 to 6.
Namespace Designer

	Friend Class WebServerManager
		Friend Shared _webServerPath As String
		Friend Shared _isRunning As Boolean
		Friend Shared _frameworkPath As String
		Friend Shared _frameworkVersion As System.Version
		Friend Shared _aspNetRegIISPath As String
		''' <summary>
		''' Because the field is WithEvents, assigning a new Process unhooks Handles-based handlers
		''' from the old one and attaches them to the new one.
		''' </summary>
		Friend Shared WithEvents webServerProc As System.Diagnostics.Process
		Friend Shared _startTime As DateTime
		Friend Shared _virtualDirectory As String
		Friend Shared _physicalPath As String

		Friend Enum AspNetRegIISOption As Integer
			InstallAndUpdateScriptmaps = 0
			InstallRegisterOnly = 1
			InstallScriptmaps = 2
			Uninstall = 3
			ListVersions = 4
			ListKeys = 5
			InstallClientScripts = 6
		End Enum
	End Class

End Namespace
