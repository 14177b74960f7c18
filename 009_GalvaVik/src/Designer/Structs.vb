' Supports the designer's handling of an application folder and of per-field table settings.
' ApplicationLoader is a set of shared checks and steps. ImportApplication first runs
' ValidateApplicationDirectory, which walks every nested folder through GetAppSubdirectories and
' ValidateNonApplicationDirectory. It then reads AppInfo.xml, calls ImportTables and
' VerifyDatabaseConnection, and ensures the virtual directories exist. AppOptions wraps a
' PropertyTable loaded from one file, and AlreadyUsedFile derives a relative link and an extension
' from a file's directory, name and kind. TableProperties holds one field's display options with
' matching Visible and Enabled flags, and TablePropertiesList gathers those for one table along
' with its connection names, table definition and page links.
Imports GalvaVik.Designer.SchemaManagement
Imports System.Web.UI.WebControls

Namespace Designer
#Region "Shared structures"

	''' <summary>
	''' All of the class's behaviour lives in Shared methods, so callers use them without creating
	''' an instance.
	''' </summary>
	Friend Class ApplicationLoader

		Private _path As String

		Private _validated As Boolean = False

		Private _appId As Integer

		Private _appInfoXmlPath As String

		Friend Sub New()
			' Do nothing.
		End Sub


		''' <summary>
		''' Convenience overload that always also scans every nested folder for a second
		''' application.
		''' </summary>
		Friend Shared Sub ValidateApplicationDirectory(ByVal appDirectory As String)

			ValidateApplicationDirectory(appDirectory, True)

		End Sub

		''' <summary>
		''' Runs its checks in a fixed order and throws a System.Exception with a user-facing
		''' message at the first one that fails, so callers learn only the first problem. For
		''' AppInfo.xml and Web.config, a copy either in the Source subfolder or at the root is
		''' accepted. A folder that has Custom, Library and App subfolders together is rejected as
		''' an older layout before the Bin and write-access checks run.
		''' </summary>
		Friend Shared Sub ValidateApplicationDirectory(ByVal appDirectory As String, ByVal searchSubDirs As Boolean)
			' A missing folder is reported before anything else, so every later check may assume
			' it exists.
			If Not System.IO.Directory.Exists(appDirectory) Then
				Throw New System.Exception("The folder " & appDirectory & " does not exist.")
			End If

			'check for Source folder
			If Not System.IO.File.Exists(appDirectory & "\Source\AppInfo.xml") AndAlso _
				Not System.IO.File.Exists(appDirectory & "\AppInfo.xml") Then
				Throw New System.Exception(appDirectory & " does not contain an GalvaVik Designer application. The AppInfo.xml file is missing.  " & _
					"Please choose a folder that contains an GalvaVik Designer application.")
			End If
			If Not System.IO.File.Exists(appDirectory & "\Source\Web.config") AndAlso _
			Not System.IO.File.Exists(appDirectory & "\Web.config") Then
				Throw New System.Exception(appDirectory & " does not contain an GalvaVik Designer application. The Web.config file is missing.  " & _
					"Please choose a folder that contains an GalvaVik Designer application.")
			End If

			' Check to see if this an GalvaVik Designer v1.3 app.
			If System.IO.Directory.Exists(appDirectory & "\Custom") AndAlso _
			   System.IO.Directory.Exists(appDirectory & "\Library") AndAlso _
			   System.IO.Directory.Exists(appDirectory & "\App") Then
				Throw New System.Exception(appDirectory & " contains an GalvaVik Designer 1.3.x application and cannot be opened with the current version.")
			End If
			If Not System.IO.Directory.Exists(appDirectory & "\Bin") Then
				Throw New System.Exception(appDirectory & " does not contain an GalvaVik Designer application. The Bin folder is missing.  " & _
					"Please choose a folder that contains an GalvaVik Designer application.")
			End If

			' Write access is tested only after the layout checks pass, so a read-only folder that
			' is not an application still gets the missing-file message.
			If Not WizardUtils.TestDirectoryPermissions(appDirectory) Then
				Throw New System.Exception("GalvaVik Designer is unable to gain necessary write access to the folder " & _
					appDirectory & ".  You may need to grant write permissions on the folder and remove the read-only attribute.")
			End If

			' Are we supposed to check sub directories?
			If searchSubDirs Then
				' Recursively search for GalvaVik Designer applications within the subfolders of the given directory.
				Dim allSubdirectories As New ArrayList()

				' The list holds every folder at any depth, including the subfolders of Source;
				' only the Source folder itself is skipped below.
				GetAppSubdirectories(appDirectory, allSubdirectories)

				' Does this directory have any App directory subdirectories?
				For Each childDirectory As String In allSubdirectories

					' Make sure that the childDirectory is not the same as the Source directory within the given application directory.
					' That is perfectly fine and expected.
					If (BaseClasses.Utils.StringUtils.InvariantUCase(childDirectory) <> BaseClasses.Utils.StringUtils.InvariantUCase(appDirectory & "\Source")) Then
						' Both paths go through InvariantUCase before the compare, so
						' C:\App\source matches C:\App\Source and is not treated as a nested
						' application.
						Dim exceptionMessage As String = "The application at " & appDirectory & " contains a subfolder with another GalvaVik Designer application at " & _
							childDirectory & ". GalvaVik Designer cannot open applications that contain other applications. " & _
							"Please move the application at " & childDirectory & " to another location."

						' Check whether the subfolder contains an application of its own.
						If Not ValidateNonApplicationDirectory(childDirectory) Then
							' Only a nested folder holding its own AppInfo.xml, directly or under
							' its Source subfolder, causes the throw; every other nested folder
							' passes.
							Throw New System.Exception(exceptionMessage)
						End If
					End If
				Next
			End If
		End Sub

		''' <summary>
		''' Returns True when the folder is absent or holds no AppInfo.xml in itself or its Source
		''' subfolder, and False when it does, so False means the folder looks like an application.
		''' Web.config and Bin are not considered here.
		''' </summary>
		Friend Shared Function ValidateNonApplicationDirectory(ByVal appDirectory As String) As Boolean

			' We will need to make sure that this directory does not contain a .NET assembly since
			' .NET assemblies are allowed to be subfolders of the project.
			If Not System.IO.Directory.Exists(appDirectory) Then
				Return True
			End If

			' Check to see whether it contains an AppInfo.xml file inside the folder.
			If System.IO.File.Exists(appDirectory & "\Source\AppInfo.xml") OrElse _
				 System.IO.File.Exists(appDirectory & "\AppInfo.xml") Then
				Return False
			End If

			Return True
		End Function

		''' <summary>
		''' Appends folders depth-first, each child followed at once by all of its own descendants:
		''' for A containing B and C, with D inside B, the list becomes B, D, C, with sibling order
		''' as Directory.GetDirectories gives it. A Nothing list makes the call add nothing and not
		''' recurse. GetDirectories throws for a missing folder, and ValidateApplicationDirectory
		''' has already confirmed that the top folder exists.
		''' </summary>
		Friend Shared Sub GetAppSubdirectories(ByVal appDirectory As String, ByRef directories As ArrayList)
			Dim subdirs As String() = System.IO.Directory.GetDirectories(appDirectory)

			For Each subdirectory As String In subdirs
				If Not IsNothing(directories) Then
					directories.Add(subdirectory)

					GetAppSubdirectories(subdirectory, directories)
				End If
			Next
		End Sub

#Region "Import Application"
		''' <summary>
		''' Returns the application name from AppInfo.xml when the import path runs, or Nothing when
		''' it aborts. Validation failures and a missing name surface as exceptions rather than as
		''' Nothing.
		''' </summary>
		Friend Shared Function ImportApplication(ByVal path As String) As String

			Dim appShortname As String = ""

			ValidateApplicationDirectory(path)
			' The Source copy of AppInfo.xml wins when both copies exist, matching the order that
			' validation accepts.
			Dim importFileName As String = path & "\Source\AppInfo.xml"
			If Not System.IO.File.Exists(importFileName) Then
				importFileName = path & "\AppInfo.xml"
			End If
			Dim appID As String
			Dim appName As String
			Dim appVirtualDirectory As String
			Dim appNode As System.Xml.XmlElement

			Dim appInfoDoc As New System.Xml.XmlDocument()
			' With no resolver, external DTDs and entities referenced by AppInfo.xml are not
			' fetched while parsing.
			appInfoDoc.XmlResolver = Nothing
			appInfoDoc.LoadXml(CacheUtils.GetFile(importFileName))
			appNode = appInfoDoc.DocumentElement

			' Item returns Nothing when the root has no child element of that name, so a missing
			' element leaves the local unset rather than throwing.
			If Not IsNothing(appNode.Item("Name")) Then
				appName = appNode.Item("Name").InnerText
			End If
			If Not IsNothing(appNode.Item("VirtualDirectory")) Then
				appVirtualDirectory = appNode.Item("VirtualDirectory").InnerText
			End If
			If IsNothing(appName) OrElse appName.Length = 0 Then
				Throw New System.Exception("Error reading " & importFileName & ".  No application name found in file.")
			End If
			' An absent or empty VirtualDirectory falls back to the name, so with Name "Sales" and
			' no VirtualDirectory, both virtual directory checks below use "Sales".
			If IsNothing(appVirtualDirectory) OrElse appVirtualDirectory.Length = 0 Then
				appVirtualDirectory = appName
			End If

			StatusMessage.Show(StatusMessage.MessageLevel.Information, "Importing " & path, StatusMessage.MessagePriority.Trace, False)

			' Only a positive id runs table import, connection checks and virtual directory setup;
			' any other value reports an abort and returns Nothing.
			If CDbl(appID) > 0 Then
				ImportTables(appID, appName)
				' Failures inside ImportTables and VerifyDatabaseConnection are reported through
				' StatusMessage, and their Boolean results are not checked, so import still goes
				' on to the virtual directories.
				VerifyDatabaseConnection(path)

				' Check to see if a virtual directory exists for this app and create one if it doesn't
				If Not WebServerUtils.VirtualDirectoryExists(appVirtualDirectory, path) Then
					WebServerUtils.CreateVirtualDirectory(appVirtualDirectory, path, "", "", "")
				End If
				' The application name gets its own virtual directory too, so an app with a
				' distinct VirtualDirectory value ends up reachable under both names.
				If Not WebServerUtils.VirtualDirectoryExists(appName, path) Then
					WebServerUtils.CreateVirtualDirectory(appName, path, "", "", "")
				End If
				Return appName
			Else
				StatusMessage.Show(StatusMessage.MessageLevel.InternalError, "Application import aborted.", StatusMessage.MessagePriority.Trace, False)
			End If
			Return Nothing
		End Function

		''' <summary>
		''' Scans each *.xml table definition in the DataAccess folder, which sits under Source when
		''' the application's AppInfo.xml is found there and is otherwise the path CommonUtils
		''' gives. When a user table exists but no roles table does, it records a user-type role
		''' table's name as the RolesTable option. A bad definition is reported and skipped; any
		''' other failure is reported and logged, and the function returns False.
		''' </summary>
		Private Shared Function ImportTables(ByVal appID As String, ByVal appShortname As String) As Boolean
			Try
				Dim appInfoPath As String = SharedUtils.GetApplicationPath("Source", "AppInfo.xml", "")
				Dim dataAccessPath As String
				If System.IO.File.Exists(appInfoPath) Then
					dataAccessPath = SharedUtils.GetApplicationPath("Source", "DataAccess", "")
				Else
					dataAccessPath = CommonUtils.GetDataAccessPath("", "")
				End If
				Dim dir As New System.IO.DirectoryInfo(dataAccessPath)
				Dim sourceDirectoryName As String = dir.Name
				If dir.Exists() Then
					Dim fi As System.IO.FileInfo
					Dim fileCounter As Integer = 0
					For Each fi In dir.GetFiles("*.xml")
						Try
							Dim xmlText As String = BaseClasses.Utils.FileUtils.ReadTextFile(fi.FullName, False)
							' The table name is the lower-cased file name with ".xml" removed, so
							' "Customers.XML" gives "customers"; lower-casing first lets Replace
							' catch any casing of the extension.
							Dim tableName As String = fi.Name.ToLower(System.Globalization.CultureInfo.InvariantCulture).Replace(".xml", "")
							Dim tableExists As Boolean = False
							' Both presence checks run again for every file, so each file is
							' judged against the current state rather than a value taken before
							' the loop.
							Dim usersTableExists As Boolean = ApplicationFunctions.IsUserTablePresent()
							Dim rolesTableExists As Boolean = ApplicationFunctions.IsUserRolesTablePresent(appShortname)
							Dim tableDef As New BaseClasses.Data.XmlTableDefinition(xmlText)
							' All four must hold: a user table exists, no roles table is present
							' yet, the definition's table type is a user type, and the definition
							' is flagged as a role table.
							If usersTableExists AndAlso (Not rolesTableExists) AndAlso _
							(BaseClasses.Data.XmlTableDefinition.IsUserType(tableDef.GetTableType())) AndAlso (tableDef.GetIsRoleTable()) Then
								Dim roleTableName As String = tableName
								'update app info setting "Roles Table" with the found roles table
								If roleTableName <> "" Then
									' The option is written for the Large device size only.
									AppInfoSettings.Current.SetOptionValue("RolesTable", roleTableName, Nothing, Cdf.Constants.DeviceSizeEnum.Large)
								End If
								rolesTableExists = True
							End If

						Catch ex As System.Exception
							' Catching per file keeps one malformed definition from stopping the
							' rest of the folder.
							StatusMessage.Show(StatusMessage.MessageLevel.InternalError, "Error parsing table definition file [" + fi.FullName + "]. The table definition will not be loaded in the GalvaVik Designer database." + ex.Message, StatusMessage.MessagePriority.High, False)

						End Try

					Next
				End If

				' The success message is shown even when individual files failed, since those
				' failures were caught inside the loop.
				StatusMessage.Show(StatusMessage.MessageLevel.Success, "Updated tables in GalvaVik Designer database.", StatusMessage.MessagePriority.Trace, False)

			Catch ex As System.Exception
				StatusMessage.Show(StatusMessage.MessageLevel.InternalError, "Error updating tables in GalvaVik Designer database.  " & ex.Message, StatusMessage.MessagePriority.High, False)
				CommonUtils.LogException(ex, "Error updating tables in GalvaVik Designer database.", "ProcessImportApplication.ImportTables()", EventLogEntryType.Warning)
				Return False
			End Try

			Return True

		End Function

		''' <summary>
		''' Checks each connection found for the application folder and reports failures through
		''' StatusMessage without stopping. It returns False only when an exception escapes, such as
		''' one from building the connection list, and in that case the error is also logged.
		''' </summary>
		Private Shared Function VerifyDatabaseConnection(ByVal path As String) As Boolean
			Try
				Dim dbConnectionList As DatabaseConnectionList = New DatabaseConnectionList(path, DatabaseConnectionList.RetrievalType.ByDirectory)
				Dim list As ArrayList = dbConnectionList.GetArrayList()
				Dim dbItr As System.Collections.IEnumerator = list.GetEnumerator()

				' The message appears only when there is at least one connection to check.
				If list.Count > 0 Then
					StatusMessage.Show(StatusMessage.MessageLevel.Information, "Verifying database connections.", StatusMessage.MessagePriority.Trace, False)
				End If

				While dbItr.MoveNext()
					' For each database connection
					Dim dbConnection As BaseClasses.Configuration.DatabaseConnection = CType(dbItr.Current, BaseClasses.Configuration.DatabaseConnection)
					Dim errorMessage As String = ""
					' Permissions are checked only for connections that succeed, so each
					' connection yields at most one error message.
					If Not SchemaLookup.VerifyConnection(dbConnection, errorMessage, True, False) Then
						StatusMessage.Show(StatusMessage.MessageLevel.InternalError, errorMessage, StatusMessage.MessagePriority.High, False)
					ElseIf Not SchemaLookup.VerifyUserPermission(dbConnection, errorMessage) Then
						StatusMessage.Show(StatusMessage.MessageLevel.InternalError, errorMessage, StatusMessage.MessagePriority.High, False)
					End If
				End While

				If list.Count > 0 Then
					StatusMessage.Show(StatusMessage.MessageLevel.Information, "Verifying database connections.", StatusMessage.MessagePriority.Trace, False)
				End If

			Catch ex As System.Exception
				StatusMessage.Show(StatusMessage.MessageLevel.InternalError, "Error during linked table configuration.  " & ex.Message, StatusMessage.MessagePriority.High, False)

				CommonUtils.LogException(ex, "Could not set up table linking configuration", "ProcessImportApplication.EnsureTablesAreLinked()", EventLogEntryType.Warning)
				Return False
			End Try
			Return True
		End Function

#End Region

	End Class

#End Region ' Shared structures

	''' <summary>
	''' Wraps a PropertyTable built once, in the constructor, from the full path of the given file;
	''' finfo must not be Nothing, since its FullName is read at once.
	''' </summary>
	Friend Class AppOptions
		Private pt As PropertyTable

		Friend Sub New(ByVal finfo As System.IO.FileInfo)
			pt = New PropertyTable(finfo.FullName)
		End Sub

		Friend ReadOnly Property PropertyTable() As PropertyTable
			Get
				Return pt
			End Get
		End Property

	End Class

	''' <summary>
	''' Describes a page or control file by its directory, name and kind. From these it derives the
	''' leaf folder name, the extension, and a link that starts with ".." and follows the path below
	''' ApplicationSourcePath.
	''' </summary>
	Friend Class AlreadyUsedFile

		<System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
		Friend Enum FileType
			Page
			Other
		End Enum

		Private _FileName As String
		Private _DirectoryName As String
		''' <summary>
		''' Defaults to empty, in which case RedirectURL keeps the whole DirectoryName after the
		''' leading "..".
		''' </summary>
		Private _ApplicationSourcePath As String = ""
		Private _Type As FileType

		Friend Property FileName() As String
			Get
				Return _FileName
			End Get
			Set(ByVal Value As String)
				_FileName = Value
			End Set
		End Property

		Friend Property DirectoryName() As String
			Get
				Return _DirectoryName
			End Get
			Set(ByVal Value As String)
				_DirectoryName = Value
			End Set
		End Property

		Friend Property ApplicationSourcePath() As String
			Get
				Return _ApplicationSourcePath
			End Get
			Set(ByVal Value As String)
				_ApplicationSourcePath = Value
			End Set
		End Property

		Friend Property Type() As FileType
			Get
				Return _Type
			End Get
			Set(ByVal Value As FileType)
				_Type = Value
			End Set
		End Property

		''' <summary>
		''' Returns the text after the last backslash of DirectoryName. It returns an empty string
		''' when DirectoryName is Nothing or blank, has no backslash, or has its only backslash at
		''' position 0. For example, C:\App\Source\Pages gives "Pages", while a trailing backslash
		''' gives an empty string.
		''' </summary>
		Friend ReadOnly Property LeafDirectory() As String
			Get
				Dim str As String = ""
				If (Not IsNothing(DirectoryName)) AndAlso DirectoryName.Trim <> "" Then
					Dim i As Integer = DirectoryName.LastIndexOf("\")
					If i > 0 Then
						str = DirectoryName.Substring(i + 1)
					End If
				End If
				Return str
			End Get
		End Property

		''' <summary>
		''' Builds a link by dropping FileName's own extension, cutting ApplicationSourcePath off
		''' the front of DirectoryName, turning backslashes into slashes, and adding the extension
		''' for Type. With DirectoryName C:\App\Source\Shared, ApplicationSourcePath C:\App\Source,
		''' FileName Header.txt and Type Other, this gives "../Shared/Header.ascx". DirectoryName
		''' must start with ApplicationSourcePath and be at least as long, since Substring removes
		''' that many characters without comparing them.
		''' </summary>
		Friend ReadOnly Property RedirectURL() As String
			Get
				Dim fullFileName As String = DirectoryName & "\" & FileName
				Dim justFileName As String = System.IO.Path.GetFileNameWithoutExtension(fullFileName)
				Dim relativeDirectory As String = DirectoryName.Substring(ApplicationSourcePath.Length)
				Return ".." & relativeDirectory.Replace("\", "/") & "/" & justFileName & Extension
			End Get
		End Property

		''' <summary>
		''' Page maps to ".aspx", and every other FileType maps to ".ascx".
		''' </summary>
		Friend ReadOnly Property Extension() As String
			Get
				Dim fileExtension As String = ".aspx"
				If Me.Type <> AlreadyUsedFile.FileType.Page Then
					fileExtension = ".ascx"
				End If
				Return fileExtension
			End Get
		End Property

		''' <summary>
		''' FileName is used as stored, so a name that already carries an extension ends up with
		''' two.
		''' </summary>
		Friend ReadOnly Property FileNameWithExtension() As String
			Get
				Return FileName & Extension
			End Get
		End Property
	End Class

#Region "Table Properties"

	''' <summary>
	''' Holds one database field's display options plus a parallel Visible and Enabled flag for each
	''' option. Both constructors set every Visible and Enabled flag to True and leave
	''' DisplayForeignKeyAsValue, its value list and its selected index at their defaults.
	''' </summary>
	<Serializable()> _
	Public Class TableProperties
		Implements System.ICloneable


		<System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
		Friend Enum JustificationChoices
			Right
			Left
			Center
		End Enum

		''' <summary>
		''' Caption strings, one for each option property whose name shares the same stem.
		''' </summary>
		Friend Const FieldNameHeader As String = "Database Field Name"
		Friend Const DisplayNameHeader As String = "Display Name"
		Friend Const ShowFieldHeader As String = "Show Field"
		Friend Const ShowLabelHeader As String = "Show Label"
		Friend Const ShowNullHeader As String = "Show Null"
		Friend Const EditableHeader As String = "Editable"
		Friend Const RequiredHeader As String = "Required"
		Friend Const SortableHeader As String = "Sortable"
		Friend Const CategorizeHeader As String = "Categorize"

		Friend Const SearchableHeader As String = "Searchable"
		Friend Const FilterHeader As String = "Filter"
		Friend Const JustificationHeader As String = "Justification"
		Friend Const PageTotalHeader As String = "Page Total"
		Friend Const GrandTotalHeader As String = "Grand Total"


		'for each of the Fields()
		Friend Property FieldName() As String
		Friend Property DisplayName() As String
		Friend Property ShowField() As Boolean
		Friend Property ShowLabel() As Boolean
		Friend Property ShowNull() As Boolean
		Friend Property Editable() As Boolean
		Friend Property Required() As Boolean ' More, Disable, Suppress froms list editing
		Friend Property Sortable() As Boolean
		Friend Property Categorize() As Boolean
		Friend Property Searchable() As Boolean
		Friend Property Filter() As Boolean
		Friend Property Justification() As JustificationChoices
		Friend Property DisplayForeignKeyAsValue() As DisplayForeignKeyAsItem
		Friend Property DisplayForeignKeyAsValueList() As ArrayList
		Friend Property DisplayForeignKeyAsValueListVisible() As Boolean
		Friend Property DisplayForeignKeySelectedValueIndex() As Integer
		Friend Property PageTotal() As Boolean
		Friend Property GrandTotal() As Boolean

		Friend Property FieldNameVisible() As Boolean
		Friend Property DisplayNameVisible() As Boolean
		Friend Property ShowFieldVisible() As Boolean
		Friend Property ShowLabelVisible() As Boolean
		Friend Property ShowNullVisible() As Boolean
		Friend Property EditableVisible() As Boolean
		Friend Property RequiredVisible() As Boolean ' More, Disable, Suppress froms list editing
		Friend Property SortableVisible() As Boolean
		Friend Property CategorizeVisible() As Boolean
		Friend Property SearchableVisible() As Boolean
		Friend Property FilterVisible() As Boolean
		Friend Property JustificationVisible() As Boolean
		Friend Property DisplayForeignKeyAsVisible() As Boolean
		Friend Property PageTotalVisible() As Boolean
		Friend Property GrandTotalVisible() As Boolean

		Friend Property FieldNameEnabled() As Boolean
		Friend Property DisplayNameEnabled() As Boolean
		Friend Property ShowFieldEnabled() As Boolean
		Friend Property ShowLabelEnabled() As Boolean
		Friend Property ShowNullEnabled() As Boolean
		Friend Property EditableEnabled() As Boolean
		Friend Property RequiredEnabled() As Boolean ' More, Disable, Suppress froms list editing
		Friend Property SortableEnabled() As Boolean
		Friend Property CategorizeEnabled() As Boolean
		Friend Property SearchableEnabled() As Boolean
		Friend Property FilterEnabled() As Boolean
		Friend Property JustificationEnabled() As JustificationChoices
		Friend Property DisplayForeignKeyAsEnabled() As Boolean
		Friend Property PageTotalEnabled() As Boolean
		Friend Property GrandTotalEnabled() As Boolean

		'add a constructor that initializes all of the values to a setting that we want
		Friend Sub New()
			' Everything starts off or empty, with Left justification and the foreign key value
			' list shown.
			Me.FieldName = ""
			Me.DisplayName = ""
			Me.ShowField = False
			Me.ShowLabel = False
			Me.ShowNull = False
			Me.Editable = False
			Me.Required = False
			Me.Sortable = False
			Me.Categorize = False
			Me.Searchable = False
			Me.Filter = False
			Me.Justification = JustificationChoices.Left
			Me.DisplayForeignKeyAsValueListVisible = True
			Me.PageTotal = False
			Me.GrandTotal = False

			Me.FieldNameVisible = True
			Me.DisplayNameVisible = True
			Me.ShowFieldVisible = True
			Me.ShowLabelVisible = True
			Me.ShowNullVisible = True
			Me.EditableVisible = True
			Me.RequiredVisible = True
			Me.SortableVisible = True
			Me.CategorizeVisible = True
			Me.SearchableVisible = True
			Me.FilterVisible = True
			Me.JustificationVisible = True
			Me.DisplayForeignKeyAsVisible = True
			Me.PageTotalVisible = True
			Me.GrandTotalVisible = True

			Me.FieldNameEnabled = True
			Me.DisplayNameEnabled = True
			Me.ShowFieldEnabled = True
			Me.ShowLabelEnabled = True
			Me.ShowNullEnabled = True
			Me.EditableEnabled = True
			Me.RequiredEnabled = True
			Me.SortableEnabled = True
			Me.CategorizeEnabled = True
			Me.SearchableEnabled = True
			Me.FilterEnabled = True
			Me.JustificationEnabled = True
			Me.DisplayForeignKeyAsEnabled = True
			Me.PageTotalEnabled = True
			Me.GrandTotalEnabled = True
		End Sub

		''' <summary>
		''' Takes the option values from the caller but still forces
		''' DisplayForeignKeyAsValueListVisible and every Visible and Enabled flag to True, just
		''' like the parameterless constructor.
		''' </summary>
		Friend Sub New(ByVal fieldName As String, _
		 ByVal displayName As String, _
		 ByVal showField As Boolean, _
		 ByVal showLabel As Boolean, _
		 ByVal showNull As Boolean, _
		 ByVal editable As Boolean, _
		 ByVal required As Boolean, _
		 ByVal sortable As Boolean, _
		 ByVal categorize As Boolean, _
		 ByVal searchable As Boolean, _
		 ByVal filter As Boolean, _
		 ByVal justification As JustificationChoices, _
		 ByVal pageTotal As Boolean, _
		 ByVal grandTotal As Boolean _
		 )

			Me.FieldName = fieldName
			Me.DisplayName = displayName
			Me.ShowField = showField
			Me.ShowLabel = showLabel
			Me.ShowNull = showNull
			Me.Editable = editable
			Me.Required = required
			Me.Sortable = sortable
			Me.Categorize = categorize
			Me.Searchable = searchable
			Me.Filter = filter
			Me.Justification = justification
			Me.DisplayForeignKeyAsValueListVisible = True
			Me.PageTotal = pageTotal
			Me.GrandTotal = grandTotal

			Me.FieldNameVisible = True
			Me.DisplayNameVisible = True
			Me.ShowFieldVisible = True
			Me.ShowLabelVisible = True
			Me.ShowNullVisible = True
			Me.EditableVisible = True
			Me.RequiredVisible = True
			Me.SortableVisible = True
			Me.CategorizeVisible = True
			Me.SearchableVisible = True
			Me.FilterVisible = True
			Me.JustificationVisible = True
			Me.DisplayForeignKeyAsVisible = True
			Me.PageTotalVisible = True
			Me.GrandTotalVisible = True

			Me.FieldNameEnabled = True
			Me.DisplayNameEnabled = True
			Me.ShowFieldEnabled = True
			Me.ShowLabelEnabled = True
			Me.ShowNullEnabled = True
			Me.EditableEnabled = True
			Me.RequiredEnabled = True
			Me.SortableEnabled = True
			Me.CategorizeEnabled = True
			Me.SearchableEnabled = True
			Me.FilterEnabled = True
			Me.JustificationEnabled = True
			Me.DisplayForeignKeyAsEnabled = True
			Me.PageTotalEnabled = True
			Me.GrandTotalEnabled = True

		End Sub

		''' <summary>
		''' MemberwiseClone makes a shallow copy: value fields and strings are copied, but the clone
		''' shares DisplayForeignKeyAsValueList and DisplayForeignKeyAsValue with the original, so
		''' changing that list through one copy shows in the other.
		''' </summary>
		Friend Function Clone() As Object _
		  Implements System.ICloneable.Clone
			Dim Result As TableProperties = _
				   CType(Me.MemberwiseClone(), TableProperties)
			Return Result
		End Function

	End Class

	''' <summary>
	''' Groups the TableProperties of one table with the table's server and database names, its
	''' definition, an optional one-to-many foreign key, and the edit, new and view page links. It
	''' also carries Selected and IsNew flags, which start as False and True.
	''' </summary>
	<Serializable()> _
	Public Class TablePropertiesList
		Inherits ArrayList

		Private _DatbaseServer As String
		Private _DatbaseName As String
		Private _TableDef As XmlTableDefinition

		Friend Property Selected() As Boolean = False
		Friend Property IsNew() As Boolean = True
		Friend Property EditPageURL() As String
		Friend Property NewPageURL() As String
		Friend Property ViewPageURL() As String

		Friend Property DatabaseServer() As String
			Get
				Return _DatbaseServer
			End Get
			Set(ByVal value As String)
				_DatbaseServer = value
			End Set
		End Property

		Friend Property DatabaseName() As String
			Get
				Return _DatbaseName
			End Get
			Set(ByVal value As String)
				_DatbaseName = value
			End Set
		End Property

		'the name of the table in the database
		Friend Property TableName() As String
		''' <summary>
		''' Once SchemaMgr is set, TableDef is taken from it on every read and can no longer be
		''' assigned, so any local definition must be set before SchemaMgr.
		''' </summary>
		Friend Property SchemaMgr() As SchemaManager
		' This is the specific foreign key that we want to look at for the table that we found
		Friend Property OneToManyForeignKey() As ForeignKey
		' This is some hack to load a table not a cross application.
		Friend Property TableDef() As XmlTableDefinition
			Get
				' Each read asks the schema manager afresh using DatabaseServer, DatabaseName and
				' TableName, so those three must be set first; the stored field is returned only
				' when no schema manager is set.
				If Not (SchemaMgr Is Nothing) Then
					Return SchemaMgr.GetCurrentlyLinkedTableDefinition(DatabaseServer, DatabaseName, TableName)
				End If

				Return _TableDef
			End Get
			Set(ByVal value As XmlTableDefinition)
				If Not (SchemaMgr Is Nothing) Then
					Throw New InvalidOperationException("You cannot set the table definition if the schema manager is initialized.")
				End If

				_TableDef = value
			End Set
		End Property

		' This is used as the string in the wizard area
		Friend ReadOnly Property TableDescription() As String
			Get
				' With table Orders and a foreign key over CustomerID and RegionID, this gives
				' "Orders (CustomerID, RegionID)"; without a foreign key it is just the table
				' name. TableDef must not be Nothing here.
				Dim description As String = ""
				If Not OneToManyForeignKey Is Nothing Then
					For Each foreignKeyColumn As ForeignKeyColumn In OneToManyForeignKey.Columns
						If description.Length > 0 Then
							description += ", "
						End If

						description += foreignKeyColumn.Name
					Next
					description = TableDef.TableName + " (" + description + ")"
				Else
					description = TableDef.TableName
				End If
				Return description
			End Get
		End Property

		Friend ReadOnly Property FinalEditPageUrl() As String
			Get
				' Adds a key parameter to the edit link when needed. Writing C for NamingPolicy's
				' class name for the table, "Edit.aspx" becomes "Edit.aspx?C={PK}" and
				' "Edit.aspx?m=1" becomes "Edit.aspx?m=1&C={PK}". A link that holds {0} or already
				' holds C={PK} is left as is, as is a blank link, or any link when TableDef is
				' Nothing.
				If Not EditPageURL Is Nothing AndAlso EditPageURL.Trim() <> "" Then
					' Make sure that the edit page points to the correct thing if one is not specified to begin
					' with.
					' Handling this way: Make sure that there is something like foo=bar?foo required.
					If EditPageURL.IndexOf("{0}", StringComparison.InvariantCulture) >= 0 Then
						Return EditPageURL
					End If
					If Not TableDef Is Nothing Then
						Dim editPageRequiredString As String = NamingPolicy.GetClassName(TableDef.TableName) + "={PK}"
						If EditPageURL.IndexOf(editPageRequiredString, StringComparison.InvariantCulture) >= 0 Then
							Return EditPageURL
						End If
						If EditPageURL.IndexOf("?", StringComparison.InvariantCulture) >= 0 Then
							Return EditPageURL + "&" + editPageRequiredString
						End If

						Return EditPageURL + "?" + editPageRequiredString
					End If
				End If

				Return EditPageURL
			End Get
		End Property

		Friend ReadOnly Property FinalViewPageUrl() As String
			Get
				' Applies the same rules as FinalEditPageUrl, here to the view link.
				If Not ViewPageURL Is Nothing AndAlso ViewPageURL.Trim() <> "" Then
					' Make sure that the View page points to the correct thing if one is not specified to begin
					' with.
					' Handling this way: Makes sure that something like foo=bar?key={PK} is required.
					If ViewPageURL.IndexOf("{0}", StringComparison.InvariantCulture) >= 0 Then
						Return ViewPageURL
					End If
					If Not TableDef Is Nothing Then
						Dim viewPageRequiredString As String = NamingPolicy.GetClassName(TableDef.TableName) + "={PK}"
						If ViewPageURL.IndexOf(viewPageRequiredString, StringComparison.InvariantCulture) >= 0 Then
							Return ViewPageURL
						End If
						If ViewPageURL.IndexOf("?", StringComparison.InvariantCulture) >= 0 Then
							Return ViewPageURL + "&" + viewPageRequiredString
						End If

						Return ViewPageURL + "?" + viewPageRequiredString
					End If
				End If

				Return ViewPageURL
			End Get
		End Property

		''' <summary>
		''' The new-page link gets no key parameter, so it is returned unchanged.
		''' </summary>
		Friend ReadOnly Property FinalNewPageUrl() As String
			Get
				Return NewPageURL
			End Get
		End Property

		''' <summary>
		''' Overloads adds a typed entry point while ArrayList's own Add(Object) stays callable as
		''' well.
		''' </summary>
		Friend Overloads Sub Add(ByVal tablePropertiesObj As TableProperties)
			MyBase.Add(tablePropertiesObj)
		End Sub
	End Class

#End Region 'Table Properties

End Namespace
