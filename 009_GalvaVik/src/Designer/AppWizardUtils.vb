Imports System.IO
Imports GalvaVik.Designer
Imports BaseClasses.Utils
Imports GalvaVik.Designer.CodeGeneration
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.SchemaManagement
Imports CommonUtilities

Namespace Designer
    Friend Partial Class AppWizardUtils

        ''' <summary>
        ''' Every Validate method returns an empty string when the input is valid and a message for
        ''' the user otherwise.
        ''' </summary>
        Friend Const DialogTitle As String = "Application Wizard"

#Region "Constants"

        ''' <summary>
        ''' A name starts with letters, followed by letters, digits or hyphens, then one dot and an
        ''' extension, e.g. "Main-Layout.html". The second pattern uses underscores in place of
        ''' hyphens, so "Main_Layout.html" matches only the second.
        ''' </summary>
        Friend Const VALID_LAYOUT_FILE_NAME_PATTERN As String = "^[a-zA-Z]+[a-zA-Z0-9\-]*\.[a-zA-Z0-9\-]*$"
        Friend Const VALID_LAYOUT_FILE_NAME_PATTERN2 As String = "^[a-zA-Z]+[a-zA-Z0-9_]*\.[a-zA-Z0-9_]*$"
        Private Const MaxAutoSettings As Integer = 2 'The max number of auto setting options.

        Friend Const HeaderFooterThumbnailNameFormat As String = "HeaderFooter - {0}.gif"
        Friend Const MenuThumbnailNameFormat As String = "Menu - {0}.gif"
        Friend Const MAX_APPNAME_LENGTH As Integer = 20
        Friend Const MAX_VIRTUAL_DIRECTORY_LENGTH As Integer = 50

        Friend Const AskOverwriteMenus As String = "APP_WIZARD_ASK_OVERWRITE_MENUS"
        Friend Const MenuStyleAskOverwriteMenus As String = "APP_WIZARD_PAGE_STYLE_ASK_OVERWRITE_MENUS"
        Friend Const SecurityAskOverwriteMenus As String = "SECURITY_WIZARD_ASK_OVERWRITE_MENUS"
        Friend Const AskOverwritePanels As String = "APP_WIZARD_ASK_OVERWRITE_PANELS"

        Private Const UniqueConnectionTable As String = "<LANRODEX_UNIQUE_CONNECTION_TABLE>"
#End Region


#Region " Application, Directory & Namespace Validation "
        Friend Shared Function GetNewApplicationName() As String
            Dim appVersion As Integer = 0
            Dim appNames As New Hashtable(100, 0.75)
            Dim candidateName As String
            Dim dirValue As String
            Dim index As Integer = 1
            While True
                candidateName = "MyApp" & index.ToString()
                ' .. first check the defaultdirectory set - use that
                dirValue = AppInfoSettings.Current.GetOptionValue("Defaultdirectory", Nothing, GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large)
                ' The application's Defaultdirectory option takes precedence, and the
                ' designer-wide setting is used only when that option is blank.
                If dirValue Is Nothing OrElse dirValue.Trim() = "" Then
                    dirValue = DesignerSettings.Current.Defaultdirectory
                End If
                dirValue = dirValue & "\" & candidateName
                ' Candidates are tried as MyApp1, MyApp2 and so on, and the first one with no
                ' existing folder under the default directory is returned.
                If Not appNames.ContainsKey(candidateName.ToUpper(System.Globalization.CultureInfo.InvariantCulture)) AndAlso _
                    Not System.IO.Directory.Exists(dirValue) Then
                    Exit While
                End If
                index = index + 1
            End While
            Return candidateName
        End Function

        Friend Shared Function ValidateAppName(ByVal appName As String) As String
            Dim validationMessage As String = ""
            Dim rgxAppName As New System.Text.RegularExpressions.Regex("^[a-zA-Z]{1}[a-zA-Z0-9]{0,29}$")

            If appName Is Nothing OrElse appName.Trim() = "" Then
                validationMessage = "The application name is required."
            ElseIf appName.Length > AppWizardUtils.MAX_APPNAME_LENGTH Then
                validationMessage = "Application names must not exceed " + MAX_APPNAME_LENGTH.ToString() + " characters."
            ElseIf appName.ToUpper(System.Globalization.CultureInfo.InvariantCulture) = _
                    CommonUtils.GetbaseClassesName("").ToUpperInvariant() Then
                validationMessage = "The name " & CommonUtils.GetbaseClassesName("") & " is a reserved name."
            ElseIf appName.ToUpper(System.Globalization.CultureInfo.InvariantCulture) = "DESIGNER" Then
                validationMessage = "The name Designer is a reserved name."
            ElseIf appName.ToUpper(System.Globalization.CultureInfo.InvariantCulture) = "IMLPARSER" Then
                validationMessage = "The name ImlParser is a reserved name."
            ElseIf appName.ToUpper(System.Globalization.CultureInfo.InvariantCulture) = "INTEROP.SQLDMO" Then
                validationMessage = "The name INTEROP.SQLDMO is a reserved name."
            ElseIf appName.ToUpper(System.Globalization.CultureInfo.InvariantCulture) = "SIGNIN" Then
                validationMessage = "The name SignIn is a reserved name."
            ElseIf appName.ToUpper(System.Globalization.CultureInfo.InvariantCulture) = "MYSQL" Then
                validationMessage = "The name MySQL is a reserved name."
            ElseIf appName.ToUpper(System.Globalization.CultureInfo.InvariantCulture) = "SIGNOUT" Then
                validationMessage = "The name SignOut is a reserved name."
            ElseIf Not rgxAppName.IsMatch(appName) Then
                validationMessage = "Application names must start with an alphabetic character, not contain spaces or punctuation, and must be no longer than 20 characters."
            End If
            Return validationMessage
        End Function

        Friend Shared Function ValidateDirectory(ByVal directoryName As String, ByVal allowOverwrite As Boolean) As String
            'perform validation for app directory
            Dim validationMessage As String = ValidateSubDirectory(directoryName, allowOverwrite)
            If validationMessage = "" Then
                Dim di As New System.IO.DirectoryInfo(directoryName)
                ' Any path that differs from its own normalized full form is rejected, even though
                ' it passed the format checks.
                If di.FullName = directoryName Then 'handles cases where a/b/c/d/ is input to create app "d"
                    Return ""
                Else
                    Return "The application folder is invalid.  Please select another folder."
                End If
            End If

            ' "<dir>" is always replaced with the folder the user entered, even when the problem
            ' was found in a parent or subfolder. Messages without the placeholder, such as
            ' exception text, pass through unchanged, and the closing explanation is appended to
            ' every non-empty message.
            validationMessage = validationMessage.Replace("<dir>", directoryName)
            validationMessage += vbCrLf
            validationMessage += vbCrLf
            validationMessage += "Applications cannot be created in either parent folders or subfolders of other applications.  Please select a folder that is not a parent folder or subfolder of another application."

            Return validationMessage
        End Function

        'E.g. validates fully qualified directory path c:\foo
        Private Shared Function ValidateSubDirectory(ByVal directoryName As String, ByVal allowOverwrite As Boolean) As String
            Dim validationMessage As String = ""
            Dim rgxSubAppWithDriveLetter As New System.Text.RegularExpressions.Regex("^[a-zA-Z][:]([\\][^\\/\:\*\?\""\<\>\|]*){0,}$")

            If directoryName Is Nothing OrElse directoryName.Trim() = "" Then
                validationMessage = "The application folder is required."
            ElseIf directoryName.EndsWith(":") Or directoryName.EndsWith(":\") Or directoryName = Path.DirectorySeparatorChar Then
                validationMessage = "Creating an application in a root folder is not allowed."
            ElseIf directoryName <> directoryName.Trim() OrElse directoryName.IndexOf("\ ", StringComparison.InvariantCulture) >= 0 OrElse directoryName.IndexOf(" \", StringComparison.InvariantCulture) >= 0 OrElse _
                    directoryName.IndexOf(" /", StringComparison.InvariantCulture) >= 0 OrElse directoryName.IndexOf(" /", StringComparison.InvariantCulture) >= 0 Then
                validationMessage = "The application folder cannot have preceding or trailing spaces."
            ElseIf Not rgxSubAppWithDriveLetter.IsMatch(directoryName) AndAlso Not (Path.DirectorySeparatorChar = "/"c AndAlso Path.IsPathRooted(directoryName)) Then
                validationMessage = "This folder path has an invalid format.  Please enter a folder path of the form C:\MyDir\MySubdir"
            ElseIf directoryName.IndexOf("\\", StringComparison.InvariantCulture) >= 0 Then
                validationMessage = "This folder path has an invalid format; double slashes are not allowed.  Please enter a folder path of the form C:\MyDir\MySubdir"
            ElseIf (Not System.IO.Directory.Exists(Path.GetPathRoot(directoryName))) Then
                validationMessage = "GalvaVik Designer cannot find " + Path.GetPathRoot(directoryName) + "."
            Else
                Dim di As System.IO.DirectoryInfo
                ' Check the parent directories of this path to ensure we aren't creating an app within an app.
                ' All sub directories will be checked later.

                di = New System.IO.DirectoryInfo(directoryName)
                Dim parentDirectoryInfo As System.IO.DirectoryInfo
                parentDirectoryInfo = di.Parent
                ' The walk goes up to the drive root, whose Parent is Nothing, and stops at the
                ' first ancestor that produces a message.
                While Not IsNothing(parentDirectoryInfo) AndAlso validationMessage = ""
                    Dim parentGlobalAsax As String

                    'NOTE THAT IN DEVELOPER (non-export) MODE YOU CAN SIMPLY CHECK FOR A GLOBAL.ASAX
                    ' check for global.asax file in each of the parents.
                    parentGlobalAsax = Path.Combine(parentDirectoryInfo.FullName, "Global.asax")
                    If File.Exists(parentGlobalAsax) Then
                        validationMessage = "There already appears to be an ASP.NET web application in " & _
                                            "<dir>" & ". "
                    End If

                    'NOTE THAT IN DEPLOYED MODE YOU NEED TO CHECK THAT THE FILES ARE PRESENT TO CONCLUDE 
                    ' THAT THERE IS A DEPLOYED APP AT THAT POINT: THE APPINFO.XML AND GLOBAL.ASAX

                    Dim globalAsax, appInfo, parentSourceGlobalAsax, parentSourceAppInfo As String
                    parentSourceAppInfo = Path.Combine(parentDirectoryInfo.FullName, "Source", "AppInfo.xml")
                    parentSourceGlobalAsax = Path.Combine(parentDirectoryInfo.FullName, "Source", "Global.asax")
                    appInfo = Path.Combine(parentDirectoryInfo.FullName, "AppInfo.xml")
                    globalAsax = Path.Combine(parentDirectoryInfo.FullName, "Global.asax")

                    ' Two layouts count as an existing application: a source layout, with
                    ' AppInfo.xml under Source and no Global.asax beside it, or a deployed layout,
                    ' with AppInfo.xml and Global.asax both in the folder itself.
                    If File.Exists(parentSourceAppInfo) AndAlso (Not File.Exists(parentSourceGlobalAsax)) Then
                        ' this is source mode - do not throw an error
                        validationMessage = "There already appears to be an GalvaVik Designer application in " & _
                        "<dir>" & ". "
                    ElseIf File.Exists(appInfo) AndAlso File.Exists(globalAsax) Then
                        validationMessage = "There already appears to be an GalvaVik Designer application in " & _
                        "<dir>" & ". "
                    End If

                    ' Check the current directory
                    Dim globalAsax1, appInfo1, sourceGlobalAsax, sourceAppInfo1 As String
                    ' The target folder itself is checked inside the ancestor loop, so it is
                    ' checked again for each ancestor, and only when it has at least one parent.
                    sourceAppInfo1 = Path.Combine(di.FullName, "Source", "AppInfo.xml")
                    sourceGlobalAsax = Path.Combine(di.FullName, "Source", "Global.asax")
                    appInfo1 = Path.Combine(di.FullName, "AppInfo.xml")
                    globalAsax1 = Path.Combine(di.FullName, "Global.asax")

                    If allowOverwrite Then
                        ' the folder itself may hold the application that is to be overwritten
                    ElseIf File.Exists(sourceAppInfo1) AndAlso (Not File.Exists(sourceGlobalAsax)) Then
                        validationMessage = "There already appears to be an GalvaVik Designer application in " & _
                        "<dir>" & ". "
                    ElseIf File.Exists(appInfo1) AndAlso File.Exists(globalAsax1) Then
                        validationMessage = "There already appears to be an GalvaVik Designer application in " & _
                        "<dir>" & ". "
                    End If

                    parentDirectoryInfo = parentDirectoryInfo.Parent
                End While

            End If

            If (System.IO.Directory.Exists(directoryName)) Then
                ' Try to get the subdirectories for this directory.  
                ' If this fails, the error message is returned.
                ' Otherwise, validate subdirectories.

                Dim subDirectories() As String = New String() {""}
                Try
                    subDirectories = Directory.GetDirectories(directoryName)
                Catch ex As Exception
                    validationMessage = ex.Message
                End Try

                ' Validate subdirectories for applications only if call to GetDirectories did not fail.
                If (validationMessage = "") AndAlso Not allowOverwrite Then
                    For Each subDirectory As String In subDirectories
                        ' Recursing visits every folder under directoryName, and each visit walks
                        ' that folder's ancestors again, so the cost grows with both the size and
                        ' the depth of the tree. The first subfolder that fails ends the walk and
                        ' its message is returned.
                        validationMessage = ValidateSubDirectory(subDirectory, allowOverwrite)
                        If validationMessage <> "" Then
                            Exit For
                        End If
                    Next
                End If
            End If

            Return validationMessage
        End Function

        Friend Shared Function ValidateNameSpace(ByVal appNamespace As Object) As String
            Dim validationMessage As String
            ' Starts with a Unicode letter, followed by any number of Unicode letters or digits
            Dim rgxAppNameSpace As New System.Text.RegularExpressions.Regex( _
                                "^[\p{Lu}\p{Ll}\p{Lt}\p{Lm}\p{Lo}\p{Nl}][\p{Lu}\p{Ll}\p{Lt}\p{Lm}\p{Lo}\p{Nl}\p{Nd}\p{Cf}]*$", System.Text.RegularExpressions.RegexOptions.IgnoreCase)

            ' As above, followed by 0 to 5 sets of a separator and a name starting with a letter
            Dim rgxAppNameSpaceWithDots As New System.Text.RegularExpressions.Regex( _
                                "^[\p{Lu}\p{Ll}\p{Lt}\p{Lm}\p{Lo}\p{Nl}][\p{Lu}\p{Ll}\p{Lt}\p{Lm}\p{Lo}\p{Nl}\p{Nd}\p{Cf}]{0,}([_\.\p{Mn}\p{Mc}\p{Pc}]{0,1}[\p{Lu}\p{Ll}\p{Lt}\p{Lm}\p{Lo}\p{Nl}][\p{Lu}\p{Ll}\p{Lt}\p{Lm}\p{Lo}\p{Nl}\p{Nd}\p{Cf}]{0,}){0,5}$", System.Text.RegularExpressions.RegexOptions.IgnoreCase)

            If appNamespace Is Nothing OrElse appNamespace.Trim() = "" Then
                validationMessage = "The application namespace is required."
            ElseIf Not rgxAppNameSpace.Match(appNamespace).Success AndAlso Not rgxAppNameSpaceWithDots.Match(appNamespace).Success Then
                validationMessage = "The entered namespace, " & appNamespace & ", is not valid. Please enter an alphanumeric namespace that starts with an alphabetic character.  You may use underscores and/or periods as separators, but be sure to always immediately follow these separators with an alphabetic character.  A namespace may have up to five separators.  An example namespace would be: MyCompany.MyDepartment.MyApplication"
            ElseIf UserStringMatchesReservedString(appNamespace.ToUpper(System.Globalization.CultureInfo.InvariantCulture), "SYSTEM") Then
                validationMessage = "The application namespace cannot be the reserved word System."
            ElseIf UserStringMatchesReservedString(appNamespace.ToUpper(System.Globalization.CultureInfo.InvariantCulture), "MICROSOFT") Then
                validationMessage = "The application namespace cannot be the reserved word Microsoft."
            ElseIf UserStringMatchesReservedString(appNamespace.ToUpper(System.Globalization.CultureInfo.InvariantCulture), "BASECLASSES") Then
                validationMessage = "The application namespace cannot be the reserved word Baseclasses."
            ElseIf UserStringMatchesReservedString(appNamespace.ToUpper(System.Globalization.CultureInfo.InvariantCulture), "GALVAVIK") Then
                validationMessage = "The application namespace cannot be the reserved word Galvavik."
            ElseIf UserStringMatchesReservedString(appNamespace.ToUpper(System.Globalization.CultureInfo.InvariantCulture), "RESOURCES") Then
                validationMessage = "The application namespace cannot be the reserved word Resources."
            ElseIf NamespaceContainsReservedWord(appNamespace) Then
                validationMessage = "The application namespace contains a reserved word."
            ElseIf NameSpaceContainsDuplicateNodes(appNamespace) Then
                validationMessage = "The application namespace contains duplicate nodes."
            End If

            Return validationMessage
        End Function

        Friend Shared Function ValidateVirtualDirectory(ByVal dirName As String) As String
            Dim validationMessage As String = ""
            Dim rgxVirtDirName As New System.Text.RegularExpressions.Regex("^[a-zA-Z]{1}[a-zA-Z0-9]{0,49}$")

            If dirName Is Nothing OrElse dirName.Trim() = "" Then
                validationMessage = "A virtual directory name is required."
            ElseIf dirName.Length > AppWizardUtils.MAX_VIRTUAL_DIRECTORY_LENGTH Then
                validationMessage = "Virtual directory names must not exceed " + MAX_VIRTUAL_DIRECTORY_LENGTH.ToString() + " characters."
            ElseIf Not rgxVirtDirName.IsMatch(dirName) Then
                validationMessage = "Virtual directory names must start with an alphabetic character, not contain spaces or punctuation, and must be no longer than 50 characters."
            End If
            Return validationMessage
        End Function

        Friend Shared Function ValidateCultureFormatting(ByVal cultureFormat As String) As String
            Dim validationMessage As String = ""
            ' The row of dashes is treated the same as no selection.
            If cultureFormat Is Nothing OrElse cultureFormat = "--------------------------------------------------------------------" OrElse cultureFormat.Trim() = "" Then
                validationMessage = "Please pick a valid language and country for formatting."
            End If
            Return validationMessage
        End Function

        Friend Shared Function ValidateCultureMessages(ByVal cultureMessage As String) As String
            Dim validationMessage As String = ""
            If cultureMessage Is Nothing OrElse cultureMessage = "--------------------------------------------------------------------" OrElse cultureMessage.Trim() = "" Then
                validationMessage = "Please select one or more languages."
            End If
            Return validationMessage
        End Function

        Friend Shared Function NamespaceContainsReservedWord(ByVal nameNamespace As String) As Boolean
            ' Underscores are treated as separators just like dots, so "My_System" is checked part
            ' by part.
            Dim splitAtDots As String() = nameNamespace.Replace("_", ".").Split("."c)
            For Each name As String In splitAtDots
                If name <> "" AndAlso ReservedWords.Instance.IsReserved(name) Then
                    Return True
                End If
            Next
            Return False
        End Function

        Friend Shared Function NameSpaceContainsDuplicateNodes(ByVal nameSpaceName As String) As Boolean
            Dim splitAtDots As String() = nameSpaceName.Replace("_", ".").Split("."c)
            Dim firstNode As Integer
            Dim nextNode As Integer

            'The following algorithm is to ascertain if a node value appears more than one time in a namespace string
            'where node refers to the part of namespace string delimited by ".". Eg for abc.def.de.de, node values are abc, def,de,de. here de is a duplicate.
            For firstNode = 0 To splitAtDots.Length - 1
                For nextNode = 0 To splitAtDots.Length - 1
                    If nextNode <> firstNode AndAlso (StringUtils.InvariantLCase(splitAtDots(firstNode)) = StringUtils.InvariantLCase(splitAtDots(nextNode))) Then
                        Return True
                    End If
                Next
            Next
            Return False
        End Function

        Private Shared Function UserStringMatchesReservedString(ByVal userString As String, ByVal reservedString As String) As Boolean
            ' This is only for documentation purposes explaining why StartsWith is used.
            Dim lowercaseOrdinal As Boolean = True

            ' Comparison of 'SYSTEM' vs. 'SYSTEM'...
            If lowercaseOrdinal = (userString = reservedString) Then
                Return True
            End If

            ' Comparison of, eg, 'SYSTEM.BLAH' vs. 'SYSTEM'. 'StartsWith' appends a period.
            If lowercaseOrdinal = userString.StartsWith(reservedString + ".") Then
                Return True
            End If

            ' Comparison of, eg, 'SYSTEM_BLAH' vs. 'SYSTEM'. 'StartsWith' appends an underscore.
            If lowercaseOrdinal = userString.StartsWith(reservedString + "_") Then
                Return True
            End If

            Return False
        End Function

#End Region


#Region "Tables"

        Friend Shared Function GetDatabaseList(ByVal dbConnection As BaseClasses.Configuration.DatabaseConnection, _
                ByVal showSystemDatabases As Boolean) As BaseClasses.Configuration.DatabaseConnection()
            Dim sysDBs As String

            ' a list of system databases, but will vary with old servers etc.
            sysDBs = "[master][model][msdb][mssqlweb][tempdb]" & _
                "[sys][system][ctxsys][mdsys][olapsys][ordsys][wksys][wmsys][outln][xdb]" & _
                "[information_schema]" & _
                "[mysql]"
            Dim masterConnection As New BaseClasses.Configuration.DatabaseConnection(dbConnection)
            ' With the database name blank, the copied connection reaches the server itself, so
            ' every database on it can be listed. dbConnection is left unchanged.
            masterConnection.DatabaseName = "" ' reset to blank to get all the db names
            Try
                Dim dbConnectionList As ArrayList = New ArrayList(10)

                If masterConnection IsNot Nothing Then
                    Dim strNewConnectionErrorMessage As String = ""
                    Dim dbVerified As Boolean = False
                    ' If the connection cannot be verified, an empty array is returned rather than
                    ' an error.
                    If SchemaLookup.VerifyConnection(masterConnection, strNewConnectionErrorMessage, dbVerified, False) Then
                        Dim databases As System.Collections.ArrayList = SchemaLookup.GetDatabases(masterConnection)
                        Dim databaseName As String
                        Dim dbc As BaseClasses.Configuration.DatabaseConnection
                        Dim dbNameGood As Boolean = False
                        Dim dbNameUnique As Boolean = False
                        Dim dbVersionOK As Boolean = False
                        If Not IsNothing(databases) Then
                            For Each databaseName In databases
                                dbVersionOK = False
                                dbNameUnique = False
                                ' The brackets keep partial names from matching, so "sys" is
                                ' filtered out but "sysdata" is not. System databases are kept
                                ' only when showSystemDatabases is set.
                                If sysDBs.IndexOf("[" + databaseName.ToLower() + "]", StringComparison.InvariantCulture) < 0 OrElse showSystemDatabases Then
                                    dbc = New BaseClasses.Configuration.DatabaseConnection(masterConnection)
                                    dbc.DatabaseName = databaseName
                                    dbConnectionList.Add(dbc)
                                End If
                            Next databaseName
                        End If
                    End If
                End If
                Return dbConnectionList.ToArray(GetType(BaseClasses.Configuration.DatabaseConnection))
            Catch ex As Exception
                Dim errorString As String = "Failed to connect to the database server " & masterConnection.DatabaseServer
                If masterConnection.DatabaseName <> "" Then
                    errorString &= " and database " & masterConnection.DatabaseName
                End If
                errorString &= "."
                If Not String.IsNullOrEmpty(ex.Message) Then
                    errorString &= vbCrLf & vbCrLf & ex.Message
                End If
                ' Any failure is rethrown as a new exception carrying the server name and only the
                ' message of the original exception.
                Throw New Exception(errorString)
            End Try
        End Function

        ''' <summary>
        ''' Gets the tables from the SchemaLookup class, optionally together with the queries.
        ''' </summary>
        Friend Shared Function GetTables(ByVal dbConnection As BaseClasses.Configuration.DatabaseConnection, Optional ByVal getQueryFlg As Boolean = True) As TableItem()
            If dbConnection Is Nothing Then
                ' A null connection returns Nothing rather than an empty array, so callers must
                ' check both cases.
                Return Nothing
            End If

            Dim tables As New ArrayList(100)
            Dim tableDataTable As DataTable = Nothing

            tableDataTable = SchemaLookup.GetTables(dbConnection, True)

            If tableDataTable IsNot Nothing Then
                Dim row As DataRow
                For Each row In tableDataTable.Rows
                    ' Reading fields of a deleted DataRow throws, so deleted rows must be skipped
                    ' before any column is read.
                    If row.RowState <> DataRowState.Deleted Then
                        Dim name As String = CType(row("TABLE_NAME"), String)
                        Dim type As TableItem.TableTypeEnum = TableItem.TableTypeEnum.Table
                        ' Every TABLE_TYPE other than "TABLE" is treated as a view.
                        If row("TABLE_TYPE").ToString() <> "TABLE" Then
                            type = TableItem.TableTypeEnum.View
                        End If
                        ' when in schema sync, do not do the next procedure check
                        If Not GalvaVik.DesignerUI.TableHandler.ProcessSchemaSynchronization AndAlso File.Exists(SharedUtils.GetApplicationPath("", "Web.Config", "")) Then
                            Dim dcList As New DatabaseConnectionList
                            Dim dc As BaseClasses.Configuration.DatabaseConnection = _
                                dcList.Item(dbConnection.DatabaseServer, dbConnection.DatabaseName)
                            If (dc IsNot Nothing) AndAlso (Not TableNamingManager.TbfCreated(name)) Then
                                Continue For
                            End If
                        End If
                        tables.Add(New TableItem(name, type))
                    End If
                Next
                Dim comp As TableItem.TableItemComparer = New TableItem.TableItemComparer
                tables.Sort(comp)
                ' A unique table name should only exist once. If there are multiple
                ' datasets in the AppInfo.xml file and they have the same name
                ' there will be duplicate entries here. This step removes the duplicate entries.
                Dim i As Integer = tables.Count - 1
                While i > 0
                    i -= 1
                    ' Queries are added after this step, so they are never deduplicated against
                    ' the tables.
                    If String.Compare(CType(tables(i + 1), TableItem).Name, CType(tables(i), TableItem).Name, True, System.Globalization.CultureInfo.InvariantCulture) = 0 Then
                        tables.RemoveAt(i + 1)
                    End If
                End While
            End If

            ' do we need to get the queries too?
            If getQueryFlg Then
                Try
                    Dim virtualTables As Generic.List(Of XmlTableDefinition) = ApplicationFunctions.GetVirtualTableList(dbConnection.ConnectionName, True)
                    If virtualTables Is Nothing OrElse virtualTables.Count = 0 Then
                        GoTo ExitQuery
                    End If
                    Dim index As Integer = 0
                    For index = 0 To virtualTables.Count - 1
                        Dim virtualTable As XmlTableDefinition = virtualTables(index)
                        ' we need to check whether the underlying tables still exits, and not have cross database queries
                        Dim tb As XmlTableDefinition = SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(virtualTable.TableName)
                        ' Add the query - only if there is a valid query with the right name
                        If tb IsNot Nothing AndAlso tb.GetColumns.Length > 0 AndAlso _
                          StringUtils.InvariantUCase(tb.Connection.DatabaseServer).Equals(StringUtils.InvariantUCase(dbConnection.DatabaseServer)) AndAlso _
                          StringUtils.InvariantUCase(tb.Connection.DatabaseName).Equals(StringUtils.InvariantUCase(dbConnection.DatabaseName)) Then
                            tables.Add(New TableItem(virtualTable.TableName, TableItem.TableTypeEnum.Query))
                        End If
                    Next
                Catch ex As Exception
                End Try
ExitQuery:
                ' The list is sorted again so that queries fall into order among the tables. The
                ' GoTo above lands here, so the sort also runs when there are no queries.
                tables.Sort(New TableItemComparer)
            End If
            Return CType(tables.ToArray(GetType(TableItem)), TableItem())
        End Function
#End Region

#Region "Layout file names"
        ''' <summary>
        ''' Returns the name of the page to which the passed in template corresponds.
        ''' </summary>
        Friend Shared Function GetTemplatePageName(ByVal templateType As String, ByVal templatePathName As String, ByVal tableName As String, ByVal directoryFullPath As String, ByVal alreadyUsedNamesMap As SortedList, ByVal deviceSize As GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum) As String
            ' Start with a default page name
            Dim pageName As String = "MyPage"

            Select Case deviceSize
                Case GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Small
                    pageName = pageName + "Mobile"
            End Select

            If templatePathName IsNot Nothing AndAlso templatePathName.Trim() <> "" Then
                ' Note: The filenames of the templates are a convention that represent the pages that should be 
                ' created. So the handling for creating the page name takes advantage of this convention and 
                ' uses it as the primary mechanism for naming the page.
                pageName = GetPageName(templatePathName, tableName)
            End If

            ' Sign-in and sign-out templates get their own page names.
            Select Case templateType
                Case "Sign In"
                    pageName = GetSignInPageName(deviceSize)
                Case "Sign Out"
                    pageName = GetSignOutPageName(deviceSize)
            End Select

            ' if it already has a page by that name then let this page
            ' have a suffix with the next available number to give this page
            ' a unique name
            Return GetUniqueName(pageName, directoryFullPath, alreadyUsedNamesMap)

        End Function

        ''' <summary>
        ''' Returns the page name for the template and table, or the default page name if it cannot be determined.
        ''' </summary>
        Friend Shared Function GetPageName(ByVal templateName As String, ByVal tableName As String) As String
            Dim pageName As String
            ' Any failure in NamingPolicy falls back to "MyPage", without the Mobile suffix even
            ' for mobile pages.
            Try
                pageName = NamingPolicy.GetPageName(tableName, templateName)
            Catch ex As Exception
                pageName = "MyPage"
            End Try
            Return pageName
        End Function

        ''' <summary>
        ''' Returns the string name of the sign-in page
        ''' </summary>
        Friend Shared Function GetSignInPageName(ByVal deviceSize As GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum) As String
            Dim pageName As String = ""
            Select Case deviceSize
                Case GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Small
                    pageName = "Mobile"
            End Select
            Return "SignInPage" + pageName
        End Function

        ''' <summary>
        ''' Returns the string name of the sign-out page
        ''' </summary>
        Friend Shared Function GetSignOutPageName(ByVal deviceSize As GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum) As String
            Dim pageName As String = ""
            Select Case deviceSize
                Case GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Small
                    pageName = "Mobile"
            End Select
            Return "SignOutPage" + pageName
        End Function

        ''' <summary>
        ''' The page name should be unique within the application. Adds a numeric suffix to ensure uniqueness.
        ''' </summary>
        Private Shared Function GetUniqueName(ByVal name As String, ByVal value As String, ByVal alreadyUsedNamesMap As SortedList) As String
            ' The bare name is tried first, then Name1, Name2 and so on. Keys in the map must be
            ' upper-cased invariantly, e.g. with CUSTOMERS and CUSTOMERS1 taken, "Customers"
            ' becomes "Customers2". The caller must add the result to the map, or the next call
            ' will return the same name.
            Dim counter As Integer = 1

            Dim uniqueName As String = name
            While alreadyUsedNamesMap.ContainsKey(StringUtils.InvariantUCase(uniqueName))
                uniqueName = name & counter.ToString
                counter += 1
            End While

            Return uniqueName
        End Function

        ''' <summary>
        ''' Gets the appended unique number. 
        ''' </summary>
        ''' <param name="templatePathName">Name of the template path.</param>
        ''' <param name="tableName">Name of the table.</param>
        ''' <param name="directoryFullPath">The directory full path.</param>
        ''' <param name="alreadyUsedNamesMap">The already used names map.</param>
        Friend Shared Function GetAppendedUniqueNumber(ByVal templateType As String, ByVal templatePathName As String, ByVal tableName As String, ByVal directoryFullPath As String, ByVal alreadyUsedNamesMap As SortedList, ByVal deviceSize As GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum) As String

            ' Start with a default page name
            Dim pageName As String = "MyPage"

            Select Case deviceSize
                Case GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Small
                    pageName = pageName + "Mobile"
            End Select

            If templatePathName IsNot Nothing AndAlso templatePathName.Trim() <> "" Then
                ' Note: The filenames of the templates are a convention that represent the pages that should be 
                ' created. So the handling for creating the page name takes advantage of this convention and 
                ' uses it as the primary mechanism for naming the page.
                pageName = GetPageName(templatePathName, tableName)
            End If

            ' Sign-in and sign-out templates get their own page names.
            Select Case templateType
                Case "Sign In"
                    pageName = GetSignInPageName(deviceSize)
                Case "Sign Out"
                    pageName = GetSignOutPageName(deviceSize)
            End Select

            ' This must produce the same counter as GetUniqueName for the same inputs. It returns
            ' only the suffix, e.g. "2" when MYPAGE and MYPAGE1 are taken, and Nothing when the
            ' base name is free, because appendedNumber is then never assigned.
            Dim counter As Integer = 1
            Dim uniqueName As String = pageName
            Dim appendedNumber
            While alreadyUsedNamesMap.ContainsKey(StringUtils.InvariantUCase(uniqueName))
                uniqueName = pageName & counter.ToString
                appendedNumber = counter
                counter += 1
            End While
            Return appendedNumber

        End Function

#End Region

    End Class

End Namespace
