' Supports the designer in three ways: walking foreign-key links between table definitions,
' keeping project support files (the Troubleshooting folder and the Section508 switch in
' ApplicationWebForm.js) in step with the current version and license, and turning
' table-definition XML into cached BaseClasses table definitions. LookupLinkedTables resolves
' schemas and then runs two level-by-level walks. One follows each table's explicit foreign keys
' to parent tables; the other finds tables in a reference list whose keys point back. It merges
' their lower-cased names. The file routines share FindPositionsInText to locate literal markers
' and splice text at those offsets. TableDefinitionLoader owns a cache that its nested TableDom
' consults for foreign tables, so definitions reached through foreign keys or virtual-table joins
' reuse cached objects.
Imports System.Collections.Generic
Imports System.Linq
Imports System.Text.RegularExpressions
Imports System.Globalization
Imports System.Web.UI.WebControls

Imports GalvaVik.Designer.SchemaManagement
Imports BaseClasses.Configuration
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlClient
Imports BaseClasses.Data.OleDb
Imports BaseClasses.Utils
Imports BaseClasses.Resources

Namespace Designer
Partial Friend Class ApplicationFunctions

#Region "LookupLinkedTables - Designer version"
	''' <summary>
	''' Look up and return the list of all tables linked to a table in the list.
	''' </summary>
	''' <param name="tables">ArrayList with list of TableToManage objects.</param>
	''' <param name="levelUp">Level of linking up to the parent.</param>
	''' <param name="levelDown">Level of linking down to the children.</param>
	''' <param name="refList">List of tables(TableToManage) previously linked which Referencing by the Table definition file.</param>
	''' <returns>string List with names of any tables linked to the tables parameter.</returns>
	''' <remarks>Doesn't add tables to the list twice.</remarks>
	Friend Shared Function LookupLinkedTables(tables As ArrayList, levelUp As Integer, levelDown As Integer, refList As ArrayList) As List(Of String)
		' Each TableToManage is resolved to its schema definition through its own connection;
		' these definitions are the starting level for both walks below.
		Dim resulttables As New List(Of SchemaManagement.XmlTableDefinition)
		For Each itm As SchemaManagement.TableToManage In tables
			Dim tableDef As SchemaManagement.XmlTableDefinition = CType(SchemaLookup.GetTableSchema(itm.TableName, itm.Connection, False), SchemaManagement.XmlTableDefinition)
			resulttables.Add(tableDef)
		Next

		Dim ReferenceTables As List(Of SchemaManagement.XmlTableDefinition) = Nothing
		' The reference definitions are only needed by the upward walk, so they are loaded only
		' when a reference list is given and levelUp is non-zero; otherwise ReferenceTables stays
		' Nothing and the upward walk is skipped.
		If IsNothing(refList) = False AndAlso levelUp <> 0 Then
			ReferenceTables = New List(Of SchemaManagement.XmlTableDefinition)
			Dim tableDef As SchemaManagement.XmlTableDefinition
			For Each itm As SchemaManagement.TableToManage In refList
				tableDef = SchemaLookup.GetTableSchema(itm.TableName, itm.Connection, False)
				ReferenceTables.Add(tableDef)
			Next
		End If

		Dim LinkedDown As New List(Of String)
		' LinkedDown receives the starting tables plus the parents reached within the allowed
		' foreign-key hops, all as trimmed lower-case names.
		LookupTablesLinkedDown(resulttables, levelDown, LinkedDown)

		' LinkedUP is a separate list, so the upward walk adds the starting tables again; the
		' merge below drops those duplicates.
		Dim LinkedUP As New List(Of String)
		If levelUp <> 0 AndAlso IsNothing(ReferenceTables) = False Then
			LookupTablesLinkedUp(resulttables, levelUp, LinkedUP, ReferenceTables)
		End If

		' add linked down tables to linked up table collection
		For Each l As String In LinkedUP
			' The merge keeps the downward names first and appends only upward names not already
			' present, so the returned list has no repeats.
			If Not LinkedDown.Contains(l) Then
				LinkedDown.Add(l)
			End If
		Next

		Return LinkedDown
	End Function

	''' <summary>
	''' Look up the tables that are linked to the given tablenames up to a certain level.
	''' </summary>
	Private Shared Sub LookupTablesLinkedDown(srcList As List(Of SchemaManagement.XmlTableDefinition), levelDown As Integer, result As List(Of String))
		' Walks one level per pass: each table not yet in result is added, and the parents named
		' by its explicit foreign keys become the next pass's source list. With levelDown = 1 the
		' first pass adds the start tables and leaves 0, the second adds their parents and leaves
		' -1, ending the loop, so grandparents are not added; levelDown = 0 adds only the start
		' tables.
		Dim linkedlist As List(Of SchemaManagement.XmlTableDefinition)
		Dim Count As Integer = 0
		Do
			linkedlist = New List(Of SchemaManagement.XmlTableDefinition)
			For Each itm As SchemaManagement.XmlTableDefinition In srcList
				Dim tabname As String = StringUtils.InvariantLCase(itm.TableName.Trim)
				Dim connection As DatabaseConnection = itm.Connection
				' The result list doubles as the visited set, which keeps cyclic foreign keys from
				' being walked again.
				If result.Contains(tabname) = False Then
					result.Add(tabname)
					Dim fklist() As SchemaManagement.ForeignKey = itm.GetForeignKeys(False, SchemaManagement.ForeignKey.ForeignKeyType.Explicit).ToArray(GetType(SchemaManagement.ForeignKey))
					For Each fk As SchemaManagement.ForeignKey In fklist
						If IsNothing(fk) = False Then
							Dim FTable As String = StringUtils.InvariantLCase(fk.ParentTable)
							If result.Contains(FTable) = False Then
								' The parent schema is fetched with the child's connection, so
								' parents are looked up on the same connection as the table that
								' references them.
								Dim tableDef As SchemaManagement.XmlTableDefinition = SchemaLookup.GetTableSchema(fk.ParentTable, connection, False)
								If linkedlist.Contains(tableDef) = False Then
									linkedlist.Add(tableDef)
								End If
							End If
						End If
					Next
				End If
			Next

			' A negative starting levelDown never reaches -1 here, so the walk then runs until a
			' pass finds no new tables.
			levelDown = levelDown - 1
			srcList = linkedlist
			Count = linkedlist.Count
		Loop While levelDown <> -1 AndAlso Count > 0

	End Sub

	''' <summary>
	''' Mirrors the downward walk in the other direction: for each table not yet in result, the
	''' tables in refList whose explicit foreign keys name it as parent form the next level. Only
	''' tables present in refList can be reached, and the same level counting applies, so levelUp =
	''' 1 adds the start tables and their direct children.
	''' </summary>
	Private Shared Sub LookupTablesLinkedUp(srcList As List(Of SchemaManagement.XmlTableDefinition), levelUp As Integer, ByRef result As List(Of String), refList As List(Of SchemaManagement.XmlTableDefinition))
		Dim linkedlist As List(Of SchemaManagement.XmlTableDefinition)
		Dim Count As Integer = 0
		Do
			linkedlist = New List(Of SchemaManagement.XmlTableDefinition)
			For Each itm As SchemaManagement.XmlTableDefinition In srcList
				Dim tabname As String = StringUtils.InvariantLCase(itm.TableName.Trim)
				If result.Contains(tabname) = False Then
					result.Add(tabname)
					Dim FKnames As List(Of String) = LookupTablesWithFKusing(tabname, refList)
					For Each fname As String In FKnames
						If result.Contains(fname) = False Then
							For Each fitm As SchemaManagement.XmlTableDefinition In refList
								' Names from LookupTablesWithFKusing are lower-cased, so the match
								' against refList ignores case; the first matching definition is
								' queued at most once per pass and the inner search stops there.
								If fitm.TableName.Equals(fname, System.StringComparison.InvariantCultureIgnoreCase) Then
									If linkedlist.Contains(fitm) Then
										Exit For
									Else
										linkedlist.Add(fitm)
										Exit For
									End If
								End If
							Next
						End If
					Next
				End If
			Next

			levelUp = levelUp - 1
			srcList = linkedlist
			Count = linkedlist.Count
		Loop While levelUp <> -1 AndAlso Count > 0

	End Sub

	''' <summary>
	''' Scans every reference definition's explicit foreign keys and returns the trimmed lower-case
	''' names of those whose parent table equals PrimaryTable ignoring case, each name once; an
	''' empty list means nothing in refList references it.
	''' </summary>
	Private Shared Function LookupTablesWithFKusing(PrimaryTable As String, refList As List(Of SchemaManagement.XmlTableDefinition)) As List(Of String)
		Dim resulttables As New List(Of String)
		For Each itm As SchemaManagement.XmlTableDefinition In refList
			Dim tabname As String = StringUtils.InvariantLCase(itm.TableName.Trim)
			Dim fklist() As SchemaManagement.ForeignKey = itm.GetForeignKeys(False, SchemaManagement.ForeignKey.ForeignKeyType.Explicit).ToArray(GetType(SchemaManagement.ForeignKey))
			For Each fk As SchemaManagement.ForeignKey In fklist
				If IsNothing(fk) = False Then
					Dim FTable As String = StringUtils.InvariantLCase(fk.ParentTable)
					If PrimaryTable.Equals(FTable, System.StringComparison.InvariantCultureIgnoreCase) Then
						If resulttables.Contains(tabname) = False Then
							resulttables.Add(tabname)
						End If
					End If
				End If
			Next
		Next
		Return resulttables
	End Function

#End Region

	''' <summary>
	''' Reads the definitions from the file system and drops virtual tables; by default, tables
	''' whose Status is TO_BE_UNLINKED are dropped too, while passing False keeps them. A Nothing
	''' dictionary yields an empty list rather than Nothing.
	''' </summary>
	Friend Shared Function GetLinkedNonVirtualTables(Optional isExcludeUnlinkedTables As Boolean = True) As List(Of SchemaManagement.XmlTableDefinition)
		Dim tableDefs As New List(Of SchemaManagement.XmlTableDefinition)

		Dim nonVirtualTables As Dictionary(Of String, SchemaManagement.XmlTableDefinition) = GetTableDefinitionsFromFileSystem(True)
		If Not nonVirtualTables Is Nothing Then
			For Each tbldef As SchemaManagement.XmlTableDefinition In nonVirtualTables.Values.ToArray()
				If Not tbldef.Type = Definition.TABLETYPES.VIRTUAL Then
					If isExcludeUnlinkedTables Then
						' add tables to result that are not in the unlinked list
						If tbldef.Status <> "TO_BE_UNLINKED" Then
							tableDefs.Add(tbldef)
						End If
					Else
						' add unlinked tables to result
						tableDefs.Add(tbldef)
					End If
				End If
			Next
		End If

		Return tableDefs
	End Function

	''' <summary>
	''' Checks the file system for unlinked tables (i.e. TO_BE_UNLINKED tables).
	''' </summary>
	''' <returns>List of LANRODEX XmlTableDefinition objects</returns>
	Friend Shared Function GetUnlinkedTables() As List(Of SchemaManagement.XmlTableDefinition)
		Dim tableDefs As New List(Of SchemaManagement.XmlTableDefinition)
		' Unlike GetLinkedNonVirtualTables, no table-type filter is applied here, so a virtual
		' definition with that status is returned as well.
		Dim nonVirtualTables As Dictionary(Of String, SchemaManagement.XmlTableDefinition) = GetTableDefinitionsFromFileSystem(True)
		If Not nonVirtualTables Is Nothing Then
			For Each tbldef As SchemaManagement.XmlTableDefinition In nonVirtualTables.Values.ToArray()
				If tbldef.Status = "TO_BE_UNLINKED" Then
					tableDefs.Add(tbldef)
				End If
			Next
		End If

		Return tableDefs
	End Function

	''' <summary>
	''' Synchronize this folder to the newest version - if it exists in the system
	''' </summary>
	Friend Shared Sub CopyTroubleShootingFolder()
		' Remove the existing TestConfiguration folder
		Try
			' Any failure while removing TestConfiguration is swallowed, so the Troubleshooting
			' update below still runs.
			Dim testConfigurationPath As String = SharedUtils.GetApplicationDirectory() & "\TestConfiguration"
			If System.IO.Directory.Exists(testConfigurationPath) Then
				Dim issues As List(Of String) = GalvaVik.DesignerUI.PageBuilder.PageUtils.IsDirectoryWritable(testConfigurationPath, True, False, True, "save", False)
				If issues Is Nothing OrElse issues.Count = 0 Then ' ok to delete
					' Read-only attributes are cleared first so the recursive delete is not
					' refused; deletion only happens when the writability check reports no issues.
					FileUtils.SetDirectoryReadOnly(testConfigurationPath, False)
					System.IO.Directory.Delete(testConfigurationPath, True)
				End If
			End If
		Catch ex As Exception
			' ignore ...
		End Try

		' Delete the existing Troubleshooting folder to be replaced by the latest version from the app template
		Dim isContinue As Boolean = True
		Const troubleshootingFolderName As String = "Troubleshooting"
		Dim troubleshooting As String = System.IO.Path.Combine(SharedUtils.GetApplicationDirectory, troubleshootingFolderName)
		Dim p As String = System.IO.Path.Combine(troubleshooting, "OnlineHelp.js")
		If System.IO.File.Exists(p) Then
			Dim contents As String = CommonUtils.ReadTextFile(p)
			' The version is read as the text between the marker's end and the next double quote,
			' e.g. version = "3.1.2" gives 3.1.2. Only a single match is compared; zero or several
			' matches, or a differing version, leave isContinue True and the folder is replaced.
			Dim locations As ArrayList = FindPositionsInText("version = """, contents)
			If locations.Count = 1 Then
				Dim firstPair As GalvaVik.DesignerUI.CodeParser.BlockBoundary =
				 CType(locations(0), GalvaVik.DesignerUI.CodeParser.BlockBoundary)
				Dim beginStringPos As Integer = firstPair.StartPosition
				Dim endStringPos As Integer = firstPair.EndPosition
				Dim lastIndex As Integer = contents.IndexOf("""", endStringPos, StringComparison.InvariantCulture)
				' get the version string of troubleshooting's OnlineHelp.js - it should be version_major.version_minor.version_build
				Dim versionString As String = contents.Substring(endStringPos, lastIndex - endStringPos)
				' get LANRODEX version string, e.g.  version_major.version_minor.version_build
				Dim lanrodexVersion As String = SharedUtils.GetVersionMajorMinorBuild()
				If versionString = lanrodexVersion Then
					isContinue = False ' don't need to overwrite the troubleshooting folder
				End If
			End If
			If Not isContinue Then
				Return
			End If
			' When the folder cannot be written, deletion is skipped and control falls through;
			' because the folder still exists, no template copy happens and only the version
			' rename at the end runs.
			Dim issues As List(Of String) = GalvaVik.DesignerUI.PageBuilder.PageUtils.IsDirectoryWritable(troubleshooting, True, False, True, "save", False)
			If issues Is Nothing OrElse issues.Count = 0 Then
				FileUtils.SetDirectoryReadOnly(troubleshooting, False)
				System.IO.Directory.Delete(troubleshooting, True)
				ProjectUtils.RenameLANRODEXVersionInFile(p)
				' If Troubleshooting doesn't exist the project will copy it from the templates
				' This avoids problems when the project is built since the file will have been copied
				' into the build directories already.
				Return
			End If
		End If

		' Reached when OnlineHelp.js was missing or the outdated folder could not be deleted; the
		' template copy happens only if the folder is absent and the template folder exists.
		If Not System.IO.Directory.Exists(troubleshooting) Then
			' copy troubleshooting from the template to the project.
			Dim troubleshootingTemplate As String = System.IO.Path.Combine(GetApplicationProjectTemplatePath(), troubleshootingFolderName)
			If System.IO.Directory.Exists(troubleshootingTemplate) Then
				Dim issues As List(Of String) = GalvaVik.DesignerUI.PageBuilder.PageUtils.IsDirectoryWritable(troubleshooting, True, False, True, "save", False)
				If issues Is Nothing OrElse issues.Count = 0 Then
					FileUtils.CopyDirectory(troubleshootingTemplate, troubleshooting)
				End If
			End If
		End If

		ProjectUtils.RenameLANRODEXVersionInFile(p)
	End Sub

	''' <summary>
	''' Determine whether the Section508 feature is enabled for the developer.  
	''' Then check whether we should change it in ApplicationWebForm.js
	''' </summary>
	Friend Shared Sub Check508jsSetup()
		' This checks both the setting in ApplicationWebForm.js and the presence of the license
		Dim jsBlock As GalvaVik.DesignerUI.CodeParser.BlockBoundary
		' A missing ApplicationWebForm.js is first restored from the application templates; if
		' that copy does not happen, the method returns without changing anything.
		Const filename As String = "ApplicationWebForm.js"
		Dim dir As String = SharedUtils.GetApplicationDirectory()
		Dim fi As New System.IO.FileInfo(System.IO.Path.Combine(dir, filename))
		If Not fi.Exists Then
			If Not GetjsFileFromTemplates(fi) Then
				Return
			End If
		End If
		Dim fileContent As String = SharedUtils.GetFileContent(fi.FullName)
		' Find all instances of a string, they are records where this feature manipulates the js file.
		Dim locations As System.Collections.ArrayList =
		 FindPositionsInText("(justDoIt == true)", fileContent)

		' Check to see if constraints have been removed from the template
		If locations.Count < 8 Then
			' Fewer than eight guarded blocks means the project copy no longer has all of them, so
			' it is replaced from the templates and counted again; if the template copy still has
			' fewer than eight, an exception stops the setup.
			If Not GetjsFileFromTemplates(fi) Then
				Return
			End If
			' Reopen the file - if a new version was copied from the template
			fileContent = SharedUtils.GetFileContent(fi.FullName)
			locations = FindPositionsInText("(justDoIt == true)", fileContent)
			If locations.Count < 8 Then
				Throw New Exception("'Section508' restrictions have been removed from the configuration template")
			End If

		End If

		' Find the on/off state in the file
		Const searchText As String = "var justDoIt = "
		' The value after the first declaration runs up to the next semicolon, and only the
		' literal TRUE, ignoring case and surrounding spaces, counts as on; e.g. var justDoIt =
		' false; gives False.
		locations = FindPositionsInText(searchText, fileContent)
		jsBlock = CType(locations(0), GalvaVik.DesignerUI.CodeParser.BlockBoundary)
		Dim beginStringPos As Integer = jsBlock.StartPosition
		Dim endStringPos As Integer = jsBlock.EndPosition
		Dim lastIndex As Integer = fileContent.IndexOf(";", endStringPos, StringComparison.InvariantCulture)
		Dim val508 As String = fileContent.Substring(endStringPos, lastIndex - endStringPos)
		Dim jsSetting As Boolean

		' Find out whether the line of code is on or off
		Select Case val508.Trim.ToUpper(System.Globalization.CultureInfo.InvariantCulture)
			Case "TRUE"
				jsSetting = True
			Case Else
				jsSetting = False
		End Select
		Dim licenseEnabled As Boolean = LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.Section508)
		' Don't change anything if these already match, and there is a single instance of the block.
		If locations.Count = 1 And licenseEnabled = jsSetting Then
			Return
		End If

		' If the first runs then replace the entire block with one that represents the current setting.
		Dim repl As String = searchText + licenseEnabled.ToString.ToLower(System.Globalization.CultureInfo.InvariantCulture) & ";"

		' The first declaration's span is replaced by a complete statement carrying the license
		' state, e.g. var justDoIt = true; when licensed, and each later match receives an empty
		' replacement.
		For Each jsBlock In locations
			beginStringPos = jsBlock.StartPosition
			endStringPos = jsBlock.EndPosition
			fileContent = fileContent.Substring(0, beginStringPos) + repl + fileContent.Substring(endStringPos)

			' Reset the replacement string for rest of the locations
			repl = ""
		Next

		' The file is rewritten only when the text differs, and only after the conditional delete
		' succeeds; it is saved as UTF-8.
		If GalvaVik.DesignerUI.PageBuilder.PageUtils.AreFileAndStringIdentical(fi.FullName, fileContent) = False Then
			' Round-trip back to the file system.
			If GalvaVik.DesignerUI.PageBuilder.PageUtils.DeleteFileConditionally(fi.FullName, False, True) Then
				SharedUtils.WriteTextFile(fi.FullName, fileContent, False, True, "UTF8")
			End If
		End If
	End Sub

	' Locates all the positions of a string in a larger string of text
	Private Shared Function FindPositionsInText(ByVal target As String, ByVal source As String) As ArrayList

		' Each match becomes a BlockBoundary from the match index to just past the target, and the
		' next search starts at that end, so returned boundaries never overlap; e.g. target ab in
		' xabab gives (1,3) and (3,5).
		Dim beginStringPos As Integer
		Dim searchStartPos As Integer
		Dim locations As New ArrayList()

		searchStartPos = source.IndexOf(target, 0, StringComparison.InvariantCulture)
		beginStringPos = target.Length

		Do While searchStartPos > 0
			Dim jsBlock As New GalvaVik.DesignerUI.CodeParser.BlockBoundary(searchStartPos, searchStartPos + beginStringPos)
			locations.Add(jsBlock)
			searchStartPos = source.IndexOf(target, jsBlock.EndPosition, StringComparison.InvariantCulture)
		Loop

		Return locations
	End Function

	''' <summary>
	''' Finds regions shaped begin1, begin2, end1, end2, each searched after the previous one;
	''' block1 spans from begin1's start to end2's end, and block2 spans the text between begin2 and
	''' end1. With [, (, ), ] and source [(ab)] this gives block1 (0,6) and block2 (2,4). The scan
	''' stops at the first incomplete region, and the next search starts at the region's end
	''' position.
	''' </summary>
	Private Shared Function FindRegionsInText(ByVal begin1 As String, ByVal begin2 As String, ByVal end1 As String, ByVal end2 As String, ByVal source As String) As ArrayList

		Dim searchStartPos As Integer
		Dim locations As New ArrayList()
		Dim len1, len2, len3, len4 As Integer
		Dim block1, block2 As GalvaVik.DesignerUI.CodeParser.BlockBoundary

		len1 = begin1.Length
		len2 = begin2.Length
		len3 = end1.Length
		len4 = end2.Length
		searchStartPos = source.IndexOf(begin1, 0, StringComparison.InvariantCulture)
		Dim r As GalvaVik.DesignerUI.CodeParser.RegionInfo
		Do While searchStartPos >= 0
			Dim bstart As Integer = source.IndexOf(begin2, searchStartPos + len1, StringComparison.InvariantCulture)
			If bstart = -1 Then
				Exit Do
			End If
			bstart += len2
			Dim eend As Integer = source.IndexOf(end1, bstart, StringComparison.InvariantCulture)
			If eend = -1 Then
				Exit Do
			End If
			Dim bend As Integer = source.IndexOf(end2, eend + len3, StringComparison.InvariantCulture)
			If bend = -1 Then
				Exit Do
			End If
			bend += len4
			block1 = New GalvaVik.DesignerUI.CodeParser.BlockBoundary(searchStartPos, bend)
			block2 = New GalvaVik.DesignerUI.CodeParser.BlockBoundary(bstart, eend)
			r = New GalvaVik.DesignerUI.CodeParser.RegionInfo("", block1, block2)
			locations.Add(r)
			searchStartPos = source.IndexOf(begin1, r.EndPosition, StringComparison.InvariantCulture)
		Loop

		Return locations
	End Function

	' get the ApplicationWebForm.js from the templates
	Private Shared Function GetjsFileFromTemplates(ByVal fi As System.IO.FileInfo) As Boolean
		Dim tfi As IO.FileInfo
		Dim tdir As String = GetApplicationProjectTemplatePath()
		tfi = New IO.FileInfo(IO.Path.Combine(tdir, fi.Name))
		If Not tfi.Exists Then
			Throw New System.Exception(fi.Name & " is not in the application templates.")
		End If
		Return GalvaVik.DesignerUI.PageBuilder.PageUtils.CopyFileConditionally(tfi.FullName, fi.FullName, False, True)
	End Function

	Friend Shared Function ShouldGenerateDataAccessNameSpace() As Boolean
		Try
			' Versions up to and including 2.0.0 return True, e.g. 1.5 gives True and 2.1 gives
			' False; any failure reading or comparing the version yields False.
			Dim currentVersion As Version = AppInfoSettings.Current.GetVersionAsVersion()
			Dim versionThreshold As New Version(2, 0, 0)
			If currentVersion <= versionThreshold Then
				Return True
			Else
				Return False
			End If
		Catch ex As Exception
			Return False
		End Try
	End Function

	Friend Shared Function GetGeneratedDataAccessNameSpace() As String
		' The returned prefix ends with a dot so it can go directly before a type name, e.g. an
		' application namespace Sales gives Sales.Business.; an empty string means no prefix.
		If Not ShouldGenerateDataAccessNameSpace() Then
			Return ""
		End If
		Return GetApplicationNamespace() & ".Business."
	End Function

End Class

#Region "TableDefinitionLoader"
'This is copied from the Generation code for use by the designer.  
' ----------------------------------------------------------------------------
' ---------- internal type: TableDefinitionLoader ------------------
' ----------------------------------------------------------------------------
Friend Class TableDefinitionLoader
	''' <summary>
	''' Maps keys from CreateCacheKey to TableDefinition objects for as long as this loader instance
	''' lives.
	''' </summary>
	Private _TableDefCache As Hashtable

	Friend Sub New()
		_TableDefCache = New Hashtable()
	End Sub

	Private Function CreateCacheKey(ByVal tableName As String) As String
		' Keys are built from the data-access path of the table's tbf file name, upper-cased with
		' the invariant culture, so lookups ignore the case of that path.
		Dim tbfFileName As String = CommonUtils.GetDataAccessPath("", TableNamingManager.GetTbfFileName(tableName))
		Dim cacheKey As String = "TableDefinition:" & StringUtils.InvariantUCase(tbfFileName)
		Return cacheKey
	End Function

	Private Sub CacheTableDefinition(ByVal tableName As String, ByVal tableDef As BaseClasses.Data.TableDefinition)
		Dim cacheKey As String = CreateCacheKey(tableName)
		' Hashtable.Add throws on a duplicate key, so the same table must not be cached twice in
		' one loader.
		_TableDefCache.Add(cacheKey, tableDef)
	End Sub

	Private Function GetCachedTableDefinition(ByVal tableName As String) As BaseClasses.Data.TableDefinition
		Dim cacheKey As String = CreateCacheKey(tableName)
		' A missing key gives Nothing from the Hashtable, which GetTableDefinition treats as a
		' cache miss.
		Return CType(_TableDefCache(cacheKey), BaseClasses.Data.TableDefinition)
	End Function

	Friend Function GetTableDefinition(ByVal tableName As String) As BaseClasses.Data.TableDefinition
		Dim tableDef As BaseClasses.Data.TableDefinition = GetCachedTableDefinition(tableName)
		If IsNothing(tableDef) Then
			' On a miss, the definition XML is loaded and built with caching on, so later
			' requests, including foreign-table lookups from TableDom, reuse it.
			Dim tableDefinitionString As String = CommonUtils.GetTableDefinition(tableName)
			tableDef = CreateTableDefinition(tableDefinitionString, True)
		End If
		Return tableDef
	End Function

	Friend Function CreateTableDefinition(ByVal tableDefinitionString As String, ByVal isCacheDefinition As Boolean) As BaseClasses.Data.TableDefinition
		Dim tableDefDom As New TableDom(tableDefinitionString, Me)
		Dim tableName As String = tableDefDom.GetTableName()
		Dim tableDef As New BaseClasses.Data.TableDefinition()
		If isCacheDefinition Then
			' The empty definition is cached before InitializeTableDefinition fills it. A
			' foreign-key or virtual-table lookup that leads back to this table during
			' initialization therefore finds this object instead of building it again.
			CacheTableDefinition(tableName, tableDef)
		End If
		tableDefDom.InitializeTableDefinition(tableDef)
		Return tableDef
	End Function

	Friend Function CreateTableDefinitionForUnlinkedTable(ByVal tableDefinitionString As String, ByVal isCacheDefinition As Boolean, Optional ByVal intializeForeignKeys As Boolean = False) As BaseClasses.Data.TableDefinition
		Dim tableDefDom As New TableDom(tableDefinitionString, Me)
		Dim tableName As String = tableDefDom.GetTableName()
		Dim tableDef As New BaseClasses.Data.TableDefinition()
		If isCacheDefinition Then
			CacheTableDefinition(tableName, tableDef)
		End If
		' Foreign keys are only initialized when asked; by default, the unlinked table's
		' definition is built without them.
		tableDefDom.InitializeTableDefinition(tableDef, intializeForeignKeys)
		Return tableDef
	End Function

	' ----------------------------------------------------------------------------
	' ---------- internal type: TableDom -------------------------------
	' ----------------------------------------------------------------------------
	Private Class TableDom
		Inherits BaseClasses.Data.XmlTableDefinition
		''' <summary>
		''' Back-reference used to resolve foreign tables through the owning loader's cache.
		''' </summary>
		Private _Loader As TableDefinitionLoader

		Friend Sub New(ByVal tableDefinitionString As String, ByVal loader As TableDefinitionLoader)
			MyBase.New(tableDefinitionString)
			_Loader = loader
		End Sub

		Public Overrides Function GetTableName() As String
			' The plain table name from the XML is turned into the designer's unique name, built
			' from connection, owner and table.
			Return TableNamingManager.GetTableUniqueName(MyBase.GetConnectionName(), MyBase.GetOwner(), MyBase.GetTableName())
		End Function

		Public Overrides Function GetTableName(ByVal connectionName As String, ByVal schemaName As String, ByVal tableName As String) As String
			' For Oracle, the connection name is rebuilt from the server name and the schema, so
			' the unique name follows the schema; other server types pass the given connection
			' name through unchanged.
			If BaseClasses.Data.BaseTableNamingManager.GetServerTypeFromConnectionName(connectionName) = DatabaseConnection.ServerType.ORACLE Then
				Dim serverName As String = BaseClasses.Data.BaseTableNamingManager.GetServerNameFromConnectionName(connectionName)
				Dim oracleConnectionName As String = TableNamingManager.GetConnectionName(serverName, schemaName, DatabaseConnection.ServerType.ORACLE)
				Return TableNamingManager.GetTableUniqueName(oracleConnectionName, schemaName, tableName)
			Else
				Return TableNamingManager.GetTableUniqueName(connectionName, schemaName, tableName)
			End If
		End Function

		Public Overrides Sub InitializeTableDefinition(ByVal tableDef As BaseClasses.Data.TableDefinition, ByVal initializeForeignKeys As Boolean)
			MyBase.InitializeTableDefinition(tableDef, initializeForeignKeys)
			' After the base initialization, each column's Name is replaced with a display name
			' computed from its internal name, current name, physical table alias and the numeric
			' table type.
			tableDef.TableStoredProcPrefix = GetTableStoredProcPrefix()

			For Each column As BaseClasses.Data.BaseColumn In tableDef.Columns
				column.Name = CommonUtils.ConvertFieldNameToDisplayName(column.InternalName, column.Name, column.PhysicalTableAlias, CStr(CInt(tableDef.TableType)))
			Next

			If tableDef.TableType = BaseClasses.Data.TableDefinition.TableTypes.Virtual Then
				' For virtual tables, the stored query definition decides which physical table and
				' alias the FROM clause starts with.
				Dim xmlElem As System.Xml.XmlElement = Me.GetXMLQueryDefinition()
				If Not xmlElem Is Nothing Then
					Dim xmlStr As String = xmlElem.OuterXml
					Dim qDef As Cdf.ComponentDefinitionTypes.QueryDefinition = Tbf.TableDefinitionRoutines.GetQueryDefinitionFromXmlStr(xmlStr)
					If Not qDef Is Nothing AndAlso qDef.whereClauses.Count > 0 Then
						Dim firstWhereClause As IDictionary = qDef.GetWhereClause(1)
						Dim firstWhereClauseString As String = CType(firstWhereClause("Field"), String)
						' The first where clause's Field has the form [alias].[column], and the
						' alias is the text between the first bracket and ].[, e.g. [T1].[ID]
						' gives T1. The alias list then maps it to a table name.
						Dim firstTableName As String = firstWhereClauseString.Substring(1, firstWhereClauseString.IndexOf("].[") - 1)
						Dim allTableAliases As SortedList = qDef.GetAllTableAliases()
						If Not allTableAliases Is Nothing Then
							Dim foreignTableName As String = CType(allTableAliases(firstTableName), String)
							tableDef.VirtualFromClauseTable = GetForeignTableDefinition(tableDef, foreignTableName)
							tableDef.VirtualFromClauseTableAlias = firstTableName
						End If
					Else
						'If the virtual table is defined without any where clauses
						'This happens when you just create a virtual table from a database that has only one table
						If Not qDef Is Nothing AndAlso qDef.whereClauses.Count = 0 Then
							Dim column As BaseClasses.Data.BaseColumn
							' Without where clauses, the first column's physical table alias is
							' used instead, which requires the virtual table to have at least one
							' column.
							column = tableDef.Columns(0)
							Dim firstTableName As String = column.PhysicalTableAlias
							Dim allTableAliases As SortedList = qDef.GetAllTableAliases()
							If Not allTableAliases Is Nothing Then
								Dim foreignTableName As String = CType(allTableAliases(firstTableName), String)
								tableDef.VirtualFromClauseTable = GetForeignTableDefinition(tableDef, foreignTableName)
								tableDef.VirtualFromClauseTableAlias = firstTableName
							End If
						End If
					End If
				End If
			End If
		End Sub

		Protected Overloads Overrides Function GetForeignTableDefinition(ByVal tableDef As BaseClasses.Data.TableDefinition, ByVal foreignTableName As String) As BaseClasses.Data.TableDefinition
			' Foreign tables are obtained through the loader, so they come from, and are added to,
			' the same cache.
			Return _Loader.GetTableDefinition(foreignTableName)
		End Function

	End Class

End Class
#End Region

End Namespace
