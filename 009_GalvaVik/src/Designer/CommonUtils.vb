' Shared designer helpers covering several areas: framework and assembly-name constants, event and
' trace logging, English wording helpers (plurals, verb agreement, articles, label replacement,
' tooltip splitting), role search matching, and SQL Server Compact detection and setup.
' LogException and LogUnhandledException both feed LogEvent, which formats one message and hands
' it to the event log and, depending on severity, to the trace log. The SQL CE helpers decide from
' connection strings or the connection list whether the app uses SQL CE. UpdateForSqlCE then edits
' Application_Start in global.asax through the code parser, with CommentOutSqlCE switching the
' SetData line on or off. Process-wide state consists of the cached framework list and the log ID
' counter.
Imports System.Collections
Imports System.Collections.Generic
Imports System.IO
Imports System.Management
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.Text
Imports System.Web.HttpUtility
Imports System.Security.Permissions
Imports System.Web.UI
Imports System.Windows.Forms
Imports System.Xml
Imports Microsoft.Win32

Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Client
Imports BaseClasses.Utils

Imports GalvaVik.CSharpUtilities
Imports System.Security
Imports System.Diagnostics
Imports GalvaVik.CSharpUtilities.SqlServerCe

Namespace Designer
	Partial Friend Class CommonUtils

		''' <summary>
		''' Framework 4 and 4.5 version strings and the registry key paths under the NDP setup
		''' branch where installed framework versions are recorded.
		''' </summary>
		Friend Const FW40VERSION As String = "4.0.30319"
		Friend Const FW45VERSION As String = "4.5.50709"
		Friend Const FRAMEWORKNDPREGPATH As String = "SOFTWARE\Microsoft\NET Framework Setup\NDP\"
		Friend Const FRAMEWORK4FULLREGPATH As String = "Software\Microsoft\NET Framework Setup\NDP\v4\Full"
		Friend Const FRAMEWORK4CLIENTREGPATH As String = "Software\Microsoft\NET Framework Setup\NDP\v4\Client"

		Friend Const USER_TABLE_NAME As String = "User"
		Friend Const USER_APP_TABLE_NAME As String = "User_App"
		Friend Const LOGIN_ID_NAME As String = "User Name"

		Friend Const BASE_CLASSES As String = "BaseClasses"
		Friend Const BASE_CLASSES_DLL As String = "BaseClasses.dll"
		Friend Const REPORT_DLL As String = "Report.dll"
		Friend Const AJAX_DLL As String = "AjaxControlToolkit.dll"
		Friend Const BASE_CLASSES_PDB As String = "BaseClasses.pdb"
		Friend Const BASE_CLASSES_RESX As String = "BaseClasses.resx"

		Friend Const BIN_DIR As String = "bin"

		Friend Const APPLICATION_INSTALLER_DLL As String = "ApplicationInstaller.dll"
		Friend Const COMMONSUPPORT_DLL As String = "CommonSupport.dll"
		Friend Const IISUTILITIES_DLL As String = "IISUtilities.dll"
		Friend Const ENTERPRISELIBRARY_CACHING_DLL As String = "Microsoft.Practices.EnterpriseLibrary.Caching.dll"
		Friend Const ENTERPRISELIBRARY_COMMON_DLL As String = "Microsoft.Practices.EnterpriseLibrary.Common.dll"
		Friend Const PRACTICES_OBJECTBUILDER_DLL As String = "Microsoft.Practices.ObjectBuilder.dll"
		Friend Const MYSQL_DLL As String = "MySql.Data.dll"

		Friend Shared HttpUtil As System.Web.HttpUtility

		'Common Variables for Importer 
		Friend Shared SAMPLE_DBS() As String = {"southwind.mdb", "jobapplication.mdb", "southwind.sdf", "jobapplication.sdf"}
		Friend Const SetDistinct As Boolean = False
		Friend Const ExportMaxThreshold As Integer = 50000

		''' <summary>
		''' HTML placed between status-line items; the blank image's onload handler calls
		''' top.ScrollWindow, so the contents frame scrolls each time a status line containing this
		''' spacer is rendered.
		''' </summary>
		Friend Const statusSpacer As String = "&nbsp;&nbsp;<img src=""/Designer/images/Blank.gif"" onload=""JavaScript:top.ScrollWindow(document, document.all.ContentsDiv);"">&nbsp;&nbsp;" ' used in status lines

		Friend Const onloadBaseString As String = "top.ScrollWindow(document, document.all.ContentsDiv);"
		''' <summary>
		''' Attribute form of onloadBaseString; the script text in the two constants must be kept
		''' identical.
		''' </summary>
		Friend Const onloadString As String = "onload=""JavaScript:top.ScrollWindow(document, document.all.ContentsDiv);"""

		''' <summary>
		''' Lazily reads the installed framework list from the registry and caches it. The cache
		''' counts as filled only when it has entries, so an empty registry result is re-read on
		''' every access.
		''' </summary>
		Friend Shared ReadOnly Property FrameworksInstalled As List(Of String)
			Get
				If _frameworksInstalled.Count > 0 Then Return _frameworksInstalled
				_frameworksInstalled = GetFrameworkVersionFromRegistry()
				Return _frameworksInstalled
			End Get
		End Property
		Private Shared _frameworksInstalled As New List(Of String)()
		'Holds the latest log uniqueID
		Private Shared _logUniqueID As Long = 0

		''' <summary>
		''' Log file path returned by LogFileWrite; the one-argument overload appends when this file
		''' already exists.
		''' </summary>
		Private Shared LogFileWriteLock As New Object
		Private Shared LogFileWriteFilename As String = "c:\MyLogfile.txt"

		Private Shared _IsSqlCe35Installed As String
		Private Shared _IsSqlCe40Installed As String

		' Words that should remain lower case unless they are the first word in the Name.
		Private Shared _listOfLowercaseWords() As String = {" As Far As ", " By Means Of ", " In Accordance With ",
								" In Spite Of ", " On Behalf Of ", " Ahead Of ",
								" Because Of ", " Close To ", " Due To ",
								" Far From ", " In To ", " Inside Of ",
								" Instead Of ", " On To ", " Out Of ",
								" Outside Of ", " Near To ", " Not Only ", " About ",
								" Among ", " Around ", " At ", " Before ", " Between ", " By ",
								" Despite  ", " Down ", " For ", " From ",
								" In ", " Into ", " Of ", " On ", " Onto ", " Out ",
								" Outside ", " Over ", " Since ", " Through ",
								" Throughout ", " To ", " Under ", " Underneath ",
								" Until ", " Up ", " Upon ", " With ", " Within ", " Without ",
								" The ", " A ", " An ", " Some ", " For ", " And ",
								" Nor ", " But ", " Or ", " Yet ", " So ", " Both ", " Either ", " Neither ",
								" Whether ", " After ", " Although ", " As ", " Because ", " Before ",
								" For ", " How ", " If ", " Lest ", " Provided ", " Providing ", " Since ",
								" So ", " Supposing ", " Yhan ", " Unless ", " Until ", " Though ", " 'Til ",
								" Till ", " When ", " Whenever ", " Where ", " Wherever ", " Whereas ", " Whether ",
								" While "
							   } ' These words need to be wrapped with a leading and a trailing blank.

		''' <summary>
		''' Both helpers ignore AppName and always return the fixed BaseClasses names.
		''' </summary>
		Friend Shared Function GetBaseClassesDllName(Optional ByVal AppName As String = "") As String
			Return BASE_CLASSES_DLL
		End Function

		Friend Shared Function GetbaseClassesName(Optional ByVal AppName As String = "") As String
			Return BASE_CLASSES
		End Function

		'**************************************************************************************************
		'Logging
		'   We'd like to eventually write our internal logs here, and use this for tracing.
		'**************************************************************************************************

		'*********************************************************************
		'Method:		LogEvent()
		'
		'Description:	All events will be logged here: messages, details, location, exceptions (incl inner exceptions).
		'				Logs to the Windows event log, and then to the trace log

		Friend Shared Sub LogEvent(ByVal message As String, _
				ByVal details As String, ByVal sourceLocation As String, _
				ByVal sourceException As Exception, Optional ByVal eventType As EventLogEntryType = EventLogEntryType.Information)

			' The builder collects message, details, location and exception text, so each section
			' appears only when its input is non-empty; Len treats Nothing as length 0.
			Dim detailsText As New Text.StringBuilder(1024)

			If Len(message) > 0 Then
				detailsText.Append(message)
				detailsText.Append(vbCrLf)
			End If

			If Len(details) > 0 Then
				' Format arguments are swapped so the text comes first and the line break second,
				' giving "Details: abc" followed by CRLF.
				detailsText.AppendFormat("Details: {1}{0}", vbCrLf, details)
			End If

			If Len(sourceLocation) > 0 Then
				detailsText.AppendFormat("Location: {1}{0}", vbCrLf, sourceLocation)
			End If

			If Not IsNothing(sourceException) Then
				' Exception.ToString includes the type, message and stack trace; the inner
				' exception is added separately, one level deep only.
				detailsText.AppendFormat("{0}Exception Details:{0}{1}{0}", vbCrLf, sourceException.ToString())
				If Not IsNothing(sourceException.InnerException) Then
					detailsText.AppendFormat("{0}Inner Exception Details:{0}{1}{0}", vbCrLf, sourceException.InnerException.ToString())
				End If
			End If

			' Only the event-log copy gets the assembly name and full version appended; the trace
			' log below receives detailsText without them.
			Dim eventLogMessageBuff As String = String.Concat(detailsText.ToString(), vbCrLf, SharedUtils.GetAssemblyName(), ", version ", SharedUtils.GetVersionFull())
			'Log to the windows event log as well
			BaseClasses.Utils.MiscUtils.LogApplicationEvent(eventLogMessageBuff, eventType, False)

			'Log to the trace log for errors and warnings
			Select Case eventType
				' Errors are always traced, warnings only when an exception is attached, and
				' information events never.
				Case EventLogEntryType.Error
					GalvaVik.Designer.Logging.TracingUtils.LogTracingMessage(detailsText.ToString(), True, 1)
				Case EventLogEntryType.Warning
					If Not IsNothing(sourceException) Then
						GalvaVik.Designer.Logging.TracingUtils.LogTracingMessage(detailsText.ToString(), False, 1)
					End If
				Case Else
					'no trace logging for info
			End Select

		End Sub

		'*********************************************************************
		'Method:		LogException()
		'
		'Description:	Logs an exception that was caught.

		Friend Shared Sub LogException(ByVal e As Exception, ByVal message As String, ByVal method As String, _
															  Optional ByVal eventType As EventLogEntryType = EventLogEntryType.Warning)
			' The caller's message becomes the Details section and method the Location. With the
			' default Warning type, the entry reaches the trace log whenever e is not Nothing.
			LogEvent("Caught exception in page.", message, method, e, eventType)
		End Sub

		Friend Shared Sub LogUnhandledException(ByVal e As Exception)
			' Nothing is ignored, so no empty "Unhandled exception" entry is written.
			If Not IsNothing(e) Then
				LogEvent("Unhandled exception in page.", Nothing, Nothing, e, EventLogEntryType.Error)
			End If
		End Sub

		''' <summary>
		''' Returns a new ID by incrementing the shared counter, or with reuseFlg the last ID handed
		''' out, so related log lines can share one number. The first call without reuse returns 1.
		''' </summary>
		Friend Shared Function LogID(Optional ByVal reuseFlg As Boolean = False) As Long
			If Not reuseFlg Then
				_logUniqueID += 1
			End If
			Return _logUniqueID
		End Function

		Friend Shared Function LogFileWrite(ByVal filename As String, ByVal text As String, Optional ByVal append As Boolean = False) As String
			Return LogFileWriteFilename
		End Function

		Friend Shared Function LogFileWrite(ByVal text As String) As String
			' Append mode is chosen by whether the log file already exists.
			Dim filename As String = LogFileWriteFilename
			Dim append As Boolean = System.IO.File.Exists(filename)
			Return LogFileWrite(filename, text, append)
		End Function

		'Helper functions for Find/Replace and Label Manager
		Friend Shared Function Pluralize(ByVal singular As String, ByVal quantity As Integer, Optional ByVal possessive As Boolean = False) As String
			' Works on a lowercase copy and restores the caller's casing at the end. Example:
			' "City" with quantity 2 gives "cities", then "Cities"; "radius" gives "radii"; any
			' quantity other than 1, including 0, counts as plural.
			Dim buff As String = singular.ToLower(System.Globalization.CultureInfo.InvariantCulture)
			If quantity <> 1 Then
				If buff = "he" Or buff = "him" Or buff = "she" Or buff = "her" Then
					buff = "them"
				ElseIf buff = "it" Then
					buff = "they"
				ElseIf buff = "this" Then
					buff = "these"
				ElseIf buff = "that" Then
					buff = "those"
				ElseIf buff.EndsWith("y") Then
					buff = buff.Substring(0, buff.Length - 1) & "ies"
				ElseIf buff.EndsWith("us") Then
					buff = buff.Substring(0, buff.Length - 2) & "i"
				Else
					buff = buff & "s"
				End If
			End If
			' The possessive is applied after pluralizing, so "it" with quantity 2 becomes "they"
			' and then "their". A word ending in "es", or a plural ending in "s", takes only an
			' apostrophe ("boxes'"), and others take "'s".
			If possessive Then
				If buff = "him" Then
					buff = "his"
				ElseIf buff = "her" Then
					buff = "hers"
				ElseIf buff = "it" Then
					buff = "its"
				ElseIf buff = "they" Then
					buff = "their"
				ElseIf buff = "them" Then
					buff = "their"
				ElseIf buff = "we" Then
					buff = "our"
				ElseIf buff.EndsWith("es") Then
					buff = buff & "'"
				ElseIf quantity <> 1 AndAlso buff.EndsWith("s") Then
					buff = buff & "'"
				Else
					buff = buff & "'s"
				End If
			End If

			' Casing is copied from the original word: all-caps input gives all-caps output ("IT",
			' 2 gives "THEY"), and an initial capital capitalizes only the first letter.
			If singular = singular.ToUpper(System.Globalization.CultureInfo.InvariantCulture) Then
				buff = buff.ToUpper(System.Globalization.CultureInfo.InvariantCulture)
			ElseIf singular.Substring(0, 1) = singular.Substring(0, 1).ToUpper(System.Globalization.CultureInfo.InvariantCulture) Then
				buff = buff.Substring(0, 1).ToUpper(System.Globalization.CultureInfo.InvariantCulture) & buff.Substring(1)
			Else
				' leave buff as is
			End If
			Return buff
		End Function

		''' <summary>
		''' An explicit configuration takes precedence over the current web.config content; with
		''' neither available the result is False.
		''' </summary>
		Friend Shared Function IsSqlCEApp(Optional ByVal configuration As System.Configuration.Configuration = Nothing) As Boolean
			Dim retVal As Boolean = False

			Dim webConfigSetting As New WebConfigSettings(False)

			Dim config As System.Configuration.Configuration = configuration
			If config Is Nothing Then config = WebConfigSettings.ConfigContent
			If config Is Nothing Then Return False

			Dim webConfigConnectionStrings As System.Configuration.ConnectionStringsSection = config.ConnectionStrings
			' The first connection string whose provider name contains "System.Data.SqlServerCe",
			' in any case, marks the app as SQL CE.
			For Each s As System.Configuration.ConnectionStringSettings In webConfigConnectionStrings.ConnectionStrings
				If s.ProviderName.ToLowerInvariant().Contains("System.Data.SqlServerCe".ToLowerInvariant()) Then
					retVal = True
					Exit For
				End If
			Next
			Return retVal
		End Function

		Friend Shared Function AppSqlCEVersion() As String
			Dim databaseConnectionList As DatabaseConnectionList = New DatabaseConnectionList()

			Return AppSqlCEVersion(databaseConnectionList)
		End Function

		''' <summary>
		''' Maps the version text from the connection list to the enum; "SqlCe4.0" gives V4_0, and
		''' every other value, including no SQL CE connection, falls back to V3_5.
		''' </summary>
		Friend Shared Function AppSqlCEVersion2() As CSharpUtilities.SqlServerCe.SqlServerCeProvider.SqlServerCeVersion
			Dim databaseConnectionList As DatabaseConnectionList = New DatabaseConnectionList()
			Dim v As String = AppSqlCEVersion()
			If v = "SqlCe3.5" Then Return CSharpUtilities.SqlServerCe.SqlServerCeProvider.SqlServerCeVersion.V3_5
			If v = "SqlCe4.0" Then Return CSharpUtilities.SqlServerCe.SqlServerCeProvider.SqlServerCeVersion.V4_0
			Return CSharpUtilities.SqlServerCe.SqlServerCeProvider.SqlServerCeVersion.V3_5 'default
		End Function

		''' <summary>
		''' Returns the version of the first SQL CE connection in list order, or Nothing when none
		''' reports one. A Nothing result from GetSqlServerCEVersion compares equal to "" in VB, so
		''' it is skipped.
		''' </summary>
		Friend Shared Function AppSqlCEVersion(ByVal connectionList As DatabaseConnectionList) As String
			If connectionList Is Nothing Then
				connectionList = New DatabaseConnectionList()
			End If
			If connectionList.GetArrayList.Count > 0 Then
				For Each currentConnection As BaseClasses.Configuration.DatabaseConnection In connectionList.GetArrayList()
					Dim SqlCEVersion As String = GetSqlServerCEVersion(currentConnection)
					If SqlCEVersion <> "" Then
						Return SqlCEVersion
					End If
				Next
			End If
			Return vbNullString
		End Function

		''' <summary>
		''' Only connections whose server type is SQL Server CE are queried; any other type yields
		''' Nothing.
		''' </summary>
		Friend Shared Function GetSqlServerCEVersion(ByVal connection As BaseClasses.Configuration.DatabaseConnection) As String
			If connection.TypeOfServer = BaseClasses.Configuration.DatabaseConnection.ServerType.MS_SQL_SERVER_CE Then
				Return SchemaManagement.SchemaReaderSqlServerCE.GetSqlServerCEVersion(connection)
			End If
			Return vbNullString
		End Function

		''' <summary>
		''' Unlike the parameterless overload, this one defaults to V4_0; only the exact text
		''' "SqlCe3.5" selects V3_5.
		''' </summary>
		Friend Shared Function AppSqlCEVersion2(ByVal connection As BaseClasses.Configuration.DatabaseConnection) As CSharpUtilities.SqlServerCe.SqlServerCeProvider.SqlServerCeVersion
			Dim scver As String = GetSqlServerCEVersion(connection)
			If scver = "SqlCe3.5" Then Return CSharpUtilities.SqlServerCe.SqlServerCeProvider.SqlServerCeVersion.V3_5
			Return CSharpUtilities.SqlServerCe.SqlServerCeProvider.SqlServerCeVersion.V4_0 'default
		End Function

		''' <summary>
		''' Makes the global.asax Application_Start match the app's use of SQL CE. For a SQL CE app
		''' it adds or uncomments the SetData call that enables SQL CE under web hosting; for other
		''' apps it comments out an active call. The file is saved only when something changed.
		''' </summary>
		Friend Shared Sub UpdateForSqlCE()
			Dim isSqlCE As Boolean = CommonUtils.IsSqlCEApp()
			' The extension is appended below from the project's code language, giving
			' global.asax.cs or global.asax.vb.
			Dim globalFilePath As String = SharedUtils.GetApplicationPath("", "", "") & "\global.asax."

			If (AppInfoSettings.Current.GetCodeLanguageFromString() = System.Management.CodeLanguage.CSharp) Then
				globalFilePath = globalFilePath & "cs"
			ElseIf (AppInfoSettings.Current.GetCodeLanguageFromString() = System.Management.CodeLanguage.VB) Then
				globalFilePath = globalFilePath & "vb"
			End If
			If (System.IO.File.Exists(globalFilePath)) Then
				Dim globalCodeParsed As GalvaVik.DesignerUI.CodeParser = DesignerUI.CodeManager.GetParsedFile(globalFilePath, False)
				Dim appStartHasBeenUpdated As Boolean = False
				If (isSqlCE) Then
					' When no Application_Start exists, a complete method containing the SetData
					' call is inserted at the start of the Global class, in the project's
					' language.
					If (Not globalCodeParsed.IsMethodDefined("Global", "Application_Start")) Then
						Dim appStartCode As String = ""
						If (AppInfoSettings.Current.GetCodeLanguageFromString() = System.Management.CodeLanguage.VB) Then
							appStartCode = vbCrLf &
								vbTab & "Protected Overrides Sub Application_Start(ByVal sender As Object, ByVal e As EventArgs)" & vbCrLf &
								vbTab & vbTab & "AppDomain.CurrentDomain.SetData(""SQLServerCompactEditionUnderWebHosting"", True)" & vbCrLf &
								vbTab & "End Sub"
						Else
							appStartCode = "void Application_Start(object sender, EventArgs e)" & vbCrLf &
								"{" & vbCrLf &
								vbTab & "AppDomain.CurrentDomain.SetData(""SQLServerCompactEditionUnderWebHosting"", true);" & vbCrLf &
								"}"
						End If
						globalCodeParsed.InsertCodeAtClassBeginning("Global", vbCrLf & appStartCode & vbCrLf & vbCrLf, False, False, False, False)
						appStartHasBeenUpdated = True
					Else
						Dim appStartCode As String = globalCodeParsed.GetMethodCode("Global", "Application_Start", False)
						Dim commentChar As String = "'"
						If (AppInfoSettings.Current.GetCodeLanguageFromString() = System.Management.CodeLanguage.CSharp) Then
							commentChar = "//"
						End If
						' Spaces and tabs are removed and the text is lowercased before searching,
						' so spacing or "True"/"true" differences do not matter. A match here
						' means the call exists only behind a comment marker.
						If (appStartCode.Replace(" ", "").Replace(vbTab, "").ToLowerInvariant().IndexOf(commentChar & "AppDomain.CurrentDomain.SetData(""SQLServerCompactEditionUnderWebHosting"",true)".ToLowerInvariant()) > 0) Then 'SetData has been commented out
							appStartCode = CommentOutSqlCE(appStartCode, False)
							If (Not String.IsNullOrEmpty(appStartCode)) Then
								globalCodeParsed.ReplaceMethod("Global", "Application_Start", appStartCode, False, False, False, False)
								appStartHasBeenUpdated = True
							End If
						End If
					End If
				Else
					If (globalCodeParsed.IsMethodDefined("Global", "Application_Start")) Then
						Dim appStartCode As String = globalCodeParsed.GetMethodCode("Global", "Application_Start", False)
						Dim commentChar As String = "'"
						If (AppInfoSettings.Current.GetCodeLanguageFromString() = System.Management.CodeLanguage.CSharp) Then
							commentChar = "//"
						End If
						' Both tests must hold: the call text is present, and no comment marker
						' sits directly before it, which means the call is currently active.
						If (appStartCode.Replace(" ", "").Replace(vbTab, "").ToLowerInvariant().IndexOf("AppDomain.CurrentDomain.SetData(""SQLServerCompactEditionUnderWebHosting"",true)".ToLowerInvariant()) > 0 AndAlso
							appStartCode.Replace(" ", "").Replace(vbTab, "").ToLowerInvariant().IndexOf(commentChar & "AppDomain.CurrentDomain.SetData(""SQLServerCompactEditionUnderWebHosting"",true)".ToLowerInvariant()) < 0) Then 'SetData has been set and is not commented out
							appStartCode = CommentOutSqlCE(appStartCode, True)
							If (Not String.IsNullOrEmpty(appStartCode)) Then
								globalCodeParsed.ReplaceMethod("Global", "Application_Start", appStartCode, False, False, False, False)
								appStartHasBeenUpdated = True
							End If
						End If
					End If
				End If
				' Saving also requires that the designer allows writing this file; otherwise the
				' parsed edits are not written to disk.
				If (appStartHasBeenUpdated AndAlso GalvaVik.DesignerUI.PageBuilder.PageUtils.IsWriteAllowed(globalFilePath, False, True, "saved", False)) Then
					globalCodeParsed.SaveToDisk(Nothing, True)
				End If
			End If
		End Sub

		''' <summary>
		''' Toggles the SetData line inside the method text and returns the whole edited method, or
		''' "" when no qualifying line is found; callers treat "" as "leave unchanged". In C# the
		''' blank replacing "//" is two characters wide, so uncommenting keeps the line's columns.
		''' </summary>
		Private Shared Function CommentOutSqlCE(ByVal methodContent As String, ByVal commentOut As Boolean) As String
			Dim commentChar As String = "'"
			Dim emptyChar As String = " "
			If (AppInfoSettings.Current.GetCodeLanguageFromString() = System.Management.CodeLanguage.CSharp) Then
				commentChar = "//"
				emptyChar = "  "
			End If
			If (commentOut) Then
				Dim searchIndex As Integer = 0
				While (searchIndex >= 0)
					' Each SetData occurrence is examined up to its line end; a hit at position 0
					' does not count, because the method text starts with its declaration.
					searchIndex = methodContent.ToLowerInvariant().IndexOf("AppDomain.CurrentDomain.SetData".ToLowerInvariant(), searchIndex)
					If (searchIndex > 0) Then
						Dim setDataLine As String = ""
						' The line end is the smallest of the CR, LF and CRLF positions. If any of
						' them is missing (-1), that -1 wins, the line is skipped and the loop
						' ends, so a match is processed only when both a CR and an LF follow it.
						Dim crInd As Integer = methodContent.IndexOf(vbCr, searchIndex)
						Dim lfInd As Integer = methodContent.IndexOf(vbLf, searchIndex)
						If (crInd > lfInd) Then
							crInd = lfInd
						End If
						lfInd = methodContent.IndexOf(vbCrLf, searchIndex)
						If (crInd > lfInd) Then
							crInd = lfInd
						End If
						If (crInd > 0) Then
							setDataLine = methodContent.Substring(searchIndex, crInd - searchIndex)
							If (setDataLine.ToLowerInvariant().Contains("SQLServerCompactEditionUnderWebHosting".ToLowerInvariant()) AndAlso setDataLine.ToLowerInvariant().Contains("true")) Then
								' Replace prefixes every identical copy of the line with the
								' comment marker, and two tabs are put before the returned method
								' text.
								methodContent = vbTab & vbTab & methodContent.Replace(setDataLine, commentChar & setDataLine)
								Return methodContent
							End If
						End If
						searchIndex = crInd
					End If
				End While
				Return ""
			Else 'uncomment
				Dim searchIndex As Integer = 0
				While (searchIndex >= 0)
					' In uncomment mode the scan moves from comment marker to comment marker, and
					' a line qualifies only if it also holds SetData, the web-hosting flag and
					' "true".
					searchIndex = methodContent.IndexOf(commentChar, searchIndex)
					If (searchIndex > 0) Then
						Dim setDataLine As String = ""
						Dim crInd As Integer = methodContent.IndexOf(vbCr, searchIndex)
						Dim lfInd As Integer = methodContent.IndexOf(vbLf, searchIndex)
						If (crInd > lfInd) Then
							crInd = lfInd
						End If
						lfInd = methodContent.IndexOf(vbCrLf, searchIndex)
						If (crInd > lfInd) Then
							crInd = lfInd
						End If
						If (crInd > 0) Then
							setDataLine = methodContent.Substring(searchIndex, crInd - searchIndex)
							If (setDataLine.ToLowerInvariant().Contains("AppDomain.CurrentDomain.SetData".ToLowerInvariant()) AndAlso setDataLine.ToLowerInvariant().Contains("SQLServerCompactEditionUnderWebHosting".ToLowerInvariant()) AndAlso setDataLine.ToLowerInvariant().Contains("true")) Then
								' Every comment marker inside the matched line is turned into
								' blanks, not just the leading one.
								methodContent = vbTab & vbTab & methodContent.Replace(setDataLine, setDataLine.Replace(commentChar, emptyChar))
								Return methodContent
							End If
						End If
						searchIndex = crInd
					End If
				End While
				Return ""
			End If
		End Function

		''' <summary>
		''' Makes a third-person verb agree with quantity: "is", "was" and "has" become "are",
		''' "were" and "have", and any other verb loses a trailing "s" ("runs" becomes "run");
		''' casing is restored as in Pluralize.
		''' </summary>
		Friend Shared Function PluralizeVerb(ByVal singular As String, ByVal quantity As Integer) As String
			Dim buff As String = singular.ToLower(System.Globalization.CultureInfo.InvariantCulture)
			If quantity <> 1 Then
				If buff = "is" Then
					buff = "are"
				ElseIf buff = "was" Then
					buff = "were"
				ElseIf buff = "has" Then
					buff = "have"
				ElseIf buff.EndsWith("s") Then
					buff = buff.Substring(0, buff.Length - 1)
				Else
					' leave buff as is
				End If
			End If

			If singular = singular.ToUpper(System.Globalization.CultureInfo.InvariantCulture) Then
				buff = buff.ToUpper(System.Globalization.CultureInfo.InvariantCulture)
			ElseIf singular.Substring(0, 1) = singular.Substring(0, 1).ToUpper(System.Globalization.CultureInfo.InvariantCulture) Then
				buff = buff.Substring(0, 1).ToUpper(System.Globalization.CultureInfo.InvariantCulture) & buff.Substring(1)
			Else
				' leave buff as is
			End If
			Return buff
		End Function

		''' <summary>
		''' Decides from the first letter only, so "hour" gets "a" and "unit" gets "an"; an empty
		''' word gets "a".
		''' </summary>
		Friend Shared Function AorAn(ByVal followingWord As String, Optional ByVal capitalize As Boolean = False) As String
			Dim firstLetter As String = ""
			If followingWord <> "" Then
				firstLetter = BaseClasses.Utils.StringUtils.InvariantLCase(followingWord.Substring(0, 1))
			End If
			Select Case firstLetter
				Case "a", "e", "i", "o", "u"
					Return CStr(IIf(capitalize, "An", "an"))
				Case Else
					Return CStr(IIf(capitalize, "A", "a"))
			End Select
		End Function

		''' <summary>
		''' Each key is replaced everywhere it occurs, or only in the ${key} form when symflg is
		''' set. Keys are applied in Hashtable enumeration order, so when one key's text contains
		''' another or a value contains a key, the result depends on that order.
		''' </summary>
		Friend Shared Function ReplaceStringsFromHashtable(ByVal str As String, ByVal nmap As Hashtable, Optional ByVal symflg As Boolean = False) As String
			Dim sb As New System.Text.StringBuilder(str)
			Dim e As IDictionaryEnumerator = nmap.GetEnumerator()
			Dim pfx As String = ""
			Dim sfx As String = ""
			If symflg Then
				pfx = "${"
				sfx = "}"
			End If
			While e.MoveNext()
				sb.Replace(pfx & CStr(e.Key) & sfx, CType(e.Value, String))
			End While
			Return sb.ToString()
		End Function

		''' <summary>
		''' Without the MultiLevelMenu license feature, no device size qualifies. Large devices also
		''' need the MenuType option set to "Multi-level" (case-insensitive), Small devices need
		''' only the license, and any other size returns False.
		''' </summary>
		Friend Shared Function IsMultiLevelMenuAvailable(ByVal deviceSize As Cdf.Constants.DeviceSizeEnum) As Boolean
			If Not (LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.MultiLevelMenu)) Then Return False
			Select Case deviceSize
				Case Cdf.Constants.DeviceSizeEnum.Large
					If StringUtils.InvariantUCase(AppInfoSettings.Current.GetOptionString("MenuType", "NewAppOptions/WebPageControls", "", Cdf.Constants.DeviceSizeEnum.Large)).Equals(StringUtils.InvariantUCase("Multi-level")) And LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.MultiLevelMenu) Then Return True
				Case Cdf.Constants.DeviceSizeEnum.Small
					If (LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.MultiLevelMenu)) Then Return True
			End Select
			Return False
		End Function

		Friend Shared Function IsMultilingualApplication() As Boolean
			' An application counts as multilingual only when more than one language is selected.
			If (Globalization.ResxManager.Instance.SelectedLanguages.Count > 1) Then Return True
			Return False
		End Function

		''' <summary>
		''' Matches a role against a search pattern where "*" is a wildcard only as the first or
		''' last character. Examples: "adm*" matches roles starting with "adm", "*min" matches roles
		''' ending with "min", "*dmi*" matches roles containing "dmi", and "*" or "**" match
		''' everything. The comparison ignores case and surrounding blanks.
		''' </summary>
		Friend Shared Function RoleMatchesSearchCriteria(ByVal [role] As String, ByVal searchString As String) As Boolean
			' An empty search matches every role, including an empty one, because this check runs
			' before the role is checked.
			If searchString Is Nothing OrElse searchString.Trim = "" Then Return True
			searchString = searchString.Trim.ToLower(System.Globalization.CultureInfo.InvariantCulture)
			If [role] Is Nothing OrElse [role].Trim = "" Then Return False
			[role] = [role].Trim.ToLower(System.Globalization.CultureInfo.InvariantCulture)
			If searchString.StartsWith("*", StringComparison.InvariantCulture) Then
				If searchString.Length = 1 Then
					Return True
				ElseIf searchString.EndsWith("*", StringComparison.InvariantCulture) Then
					If searchString.Length = 2 Then
						Return True
					ElseIf [role].Contains(searchString.Substring(1, searchString.Length - 2)) Then
						Return True
					End If
				Else
					If [role].EndsWith(searchString.Substring(1), StringComparison.InvariantCultureIgnoreCase) Then
						Return True
					End If
				End If
			ElseIf searchString.EndsWith("*", StringComparison.InvariantCulture) Then
				If [role].StartsWith(searchString.Substring(0, searchString.Length - 1), StringComparison.InvariantCultureIgnoreCase) Then
					Return True
				End If
			Else
				If [role].Equals(searchString.Trim, StringComparison.InvariantCultureIgnoreCase) Then
					Return True
				End If
			End If
			Return False
		End Function

		''' <summary>
		''' Replaces whole, blank-delimited occurrences of source in str with dest, in three passes:
		''' exact case, all lowercase and all uppercase. Because of the padding, a term at the very
		''' start or end of str, without a blank beside it, is not replaced. Example: "Customer" to
		''' "Client" also turns " customer " into " client " and " CUSTOMER " into " CLIENT ".
		''' </summary>
		Friend Shared Sub ReplaceStrings(ByRef str As String, ByVal source As String, ByVal dest As String)
			'in the unlikely event that someone has an empty string in the label replacer, do nothing
			If source = "" Then Exit Sub
			' source & dest could have trailing or leading blanks... trim & add single blank
			source = " " & source & " "
			dest = " " & dest & " "
			If source <> dest Then
				' The search resumes at the trailing blank of each replacement because neighbouring
				' matches share a blank. Example: source " a " in " a a " becomes " b a " and then
				' " b b ".
				ReplaceAllOccurrences(str, source, dest)
			End If
			'
			' Then convert all occurrences of the supplied term in
			' all lower case to all lower case of the replacement term
			'
			source = source.ToLower()
			' Each pass is skipped when source and dest are already the same in that case form, so
			' no-op replacements are avoided.
			If source <> dest.ToLower() Then
				ReplaceAllOccurrences(str, source, dest.ToLower())
			End If

			'
			' Finally, convert all occurrences of the supplied term in
			' all upper case to all upper case of the replacement term
			'
			source = source.ToUpper()
			If source <> dest.ToUpper() Then
				ReplaceAllOccurrences(str, source, dest.ToUpper())
			End If

		End Sub

		''' <summary>
		''' Replaces every occurrence, left to right, by rebuilding the string around each match.
		''' </summary>
		Private Shared Sub ReplaceAllOccurrences(ByRef str As String, ByVal source As String, ByVal dest As String)
			Dim pos As Integer = str.IndexOf(source, StringComparison.InvariantCulture)
			While pos >= 0
				str = str.Substring(0, pos) & dest & str.Substring(pos + source.Length)
				' The next search starts at dest's last character, so no other part of the
				' inserted text is searched again. A dest that contains source is therefore not
				' replaced repeatedly.
				pos = str.IndexOf(source, pos + dest.Length - 1, StringComparison.InvariantCulture)
			End While
		End Sub

		''' <summary>
		''' Find must occur in Source; LastIndexOf returns -1 otherwise, and Remove then throws.
		''' Example: Source "a.b.c", Find ".", Replace "-" gives "a.b-c".
		''' </summary>
		Public Shared Function ReplaceLastOccurrence(Source As String, Find As String, Replace As String) As String
			Dim place = Source.LastIndexOf(Find)

			Dim result As String = Source.Remove(place, Find.Length).Insert(place, Replace)

			Return result
		End Function

		''' <summary>
		''' Turns a tooltip such as "Tip:CustomerID" into "Customer ID". It takes the text after the
		''' first colon, or the whole text if there is none, and inserts a blank before each capital
		''' letter that directly follows a lowercase letter.
		''' </summary>
		Friend Shared Function GetUserFriendlyNameFromToolTip(ByVal tTip As String) As String
			Dim returnString As String

			If tTip Is Nothing OrElse tTip.Trim = "" Then Return ""

			Dim stringX As String = ""
			If tTip.IndexOf(":") < 0 Then
				stringX = tTip
			Else
				' A tooltip ending in its colon has no name part, so it gives "".
				If tTip.IndexOf(":") = tTip.Length - 1 Then Return ""
				stringX = tTip.Substring(tTip.IndexOf(":") + 1)
			End If

			If stringX Is Nothing OrElse stringX.Trim = "" Then Return ""

			Dim i As Integer = 0
			returnString = ""
			Dim prevLowerCaseLetterPos As Integer = 0
			Dim prevUpperCaseLetterPos As Integer = 0

			Dim chX As Char
			For i = 0 To stringX.Length - 1
				chX = stringX(i)
				If System.Char.IsLower(chX) Then
					prevLowerCaseLetterPos = i
					returnString += chX
				Else
					' Digits, blanks and other non-letters are copied unchanged and never get a
					' blank inserted before them; a run of capitals such as "ID" stays together.
					If System.Char.IsUpper(chX) AndAlso i > 0 AndAlso prevLowerCaseLetterPos = i - 1 Then returnString += " "
					prevUpperCaseLetterPos = i
					returnString += chX
				End If
			Next

			Return returnString

		End Function
	End Class
End Namespace
