#Region "Imports statements"
Imports BaseClasses.Utils
Imports System.Reflection
Imports GalvaVik.Utils
Imports GalvaVik.Designer.FileFunctions
Imports tab = GalvaVik.DesignerUI.ToolbarAppearance
Imports System.IO

#End Region

Namespace Designer
  Partial Friend Class DeploymentTools

#Region "File Functions"


#Region "Atomic Build functions"

    'Creates a quick selector page given table name & path
    Friend Shared Function CreateQuickSelectorPage(ByVal appPath As String, ByVal tableName As String, ByVal qsPath As String) As String
      ' The folder is the text between the first and last slash. For "../Sales/QSOrders.aspx" the
      ' first slash is at 2 and the last at 8, so Substring(3, 5) gives "Sales".
      Dim qs_folder As String = qsPath.Substring(qsPath.IndexOf("/") + 1, qsPath.LastIndexOf("/") - qsPath.IndexOf("/") - 1)
      ' The +4 skips the leading "../" (3 characters) and the slash after the folder, so
      ' "../Sales/QSOrders.aspx" gives "QSOrders.aspx". This assumes the path starts with "../",
      ' which ValidateQuickSelectorFilePath requires.
      Dim qs_pageroot As String = qsPath.Substring(qs_folder.Length + 4) 'get qs filename
      ' Cuts at the first dot, so "QSOrders.aspx" becomes "QSOrders". A name with no dot makes
      ' IndexOf return -1, and Substring then throws.
      qs_pageroot = qs_pageroot.Substring(0, qs_pageroot.IndexOf("."c)) 'remove extension
      ' The page is stored as XML directly under the application folder, for example
      ' appPath\Sales\QSOrders.xml.
      Dim qsXmlFile As String = appPath & "\" & qs_folder & "\" & qs_pageroot & ".xml"
      Dim qsXmlFileAfterBuild As String = ""

      'If qs is already existing then get out
      If (System.IO.File.Exists(qsXmlFile)) Then
        ' An empty string tells the caller that no page was created because one already exists.
        ' Existing pages are never overwritten.
        Return ""
      End If

      'Read in the proper selector file based on the theme
      Dim sSelectorPath As String = SharedUtils.GetCombinedPath("Design Themes", AppInfoSettings.Current.GetOptionString("Theme", Nothing, "", Cdf.Constants.DeviceSizeEnum.Large), "QuickSelector.xml")

      'Check if default QuickSelector.xml is existing in the theme's folder
      If Not (File.Exists(sSelectorPath)) Then
        ' The theme is read at the Large device size. Without the template no page can be built,
        ' so the method throws before it writes anything.
        Throw New Exception(sSelectorPath + " is missing.")
      End If

      'Start reading the QuickSelector.xml file
      Dim sSelectorPageStr As String = FileUtils.ReadTextFile(sSelectorPath, False)
      ' The template text is kept apart from the copy that receives the placeholder substitutions.
      Dim sReplacedXMLPage As String = sSelectorPageStr

      'Replace all {TableName}, {FolderName} and {PageName} with its correct values
      sReplacedXMLPage = sReplacedXMLPage.Replace("{TableName}", tableName.Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("\", "&quot;").Replace("'", "&apos;"))
      ' Each value is escaped before it is put into the XML text. The ampersand is replaced first
      ' so that the ampersands of the entities added afterwards are not escaped again.
      sReplacedXMLPage = sReplacedXMLPage.Replace("{FolderName}", qs_folder.Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("\", "&quot;").Replace("'", "&apos;"))
      sReplacedXMLPage = sReplacedXMLPage.Replace("{PageName}", qs_pageroot.Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("\", "&quot;").Replace("'", "&apos;"))

      'Create component definition
      Dim tempCDF As New GalvaVik.Designer.Cdf.ComponentDefinition

      'Parse/read the string/xml
      tempCDF.FromStrXml(sReplacedXMLPage)

      'Get the layout definition of the page
      Dim sLayoutDefinition As String = tempCDF.GetLayoutDefinition()

      'Translate to layout defintion instance
      Dim tempLayoutDefinition As LayoutDefinition = LayoutDefinition.GetLayoutFromString(sLayoutDefinition)

      'Get the SelectorTableControl's datalayout
      Dim tempDataLayout As DataLayout = tempLayoutDefinition.GetDataLayout("SelectorTableControl", LayoutType.Collection)

      'Get AddButton compositor if existing
      If (tempCDF.IsCompositorExisting("AddButton") = True) Then
        ' The Add button is wired only when the theme's template defines an AddButton compositor.
        ' Its redirect targets the QuickAddModern page of the same table.
        Dim addButtonCompositor As Cdf.ComponentAttributeGroup = tempCDF.GetCompositor("AddButton", False)

        'Get the URL of the quickadd's page
        Dim sRedirectURL As String = GalvaVik.DesignerUI.PageDefinitionPopulator.GetRedirectURL(tableName, "QuickAddModern", Cdf.Constants.DeviceSizeEnum.Large, False, Nothing, Nothing, False, Nothing)

        'Create or update its attribute
        addButtonCompositor.CreateOrUpdatePassthroughAttribute("Button-RedirectURL", sRedirectURL)
      End If

      'Get back the results and update the cdf
      tempCDF.SetLayoutDefinition(tempLayoutDefinition.GetXMLstring(), True)

      'Create xml page on disk
      qsXmlFileAfterBuild = appPath & "\" & qs_folder & "\" & qs_pageroot & ".xml"
      ' The layout definition has been written back into the component definition, and the result
      ' is printed to the same path that the existence check at the top used.
      tempCDF.PrintToFile(qsXmlFileAfterBuild)

      'Return the path of the created page
      Return qsXmlFileAfterBuild
    End Function

#End Region

#End Region

#Region "Validate File path"
    ''' <summary>
    ''' Throws an exception whose message is meant for the user when the path or the page name is
    ''' unusable. It returns quietly when the path is valid or when the page's XML already exists.
    ''' currTable is the table being edited, so a page name already bound to that table is not
    ''' counted as a clash.
    ''' </summary>
    Friend Shared Sub ValidateQuickSelectorFilePath(ByVal qsPath As String, ByVal currTable As String, Optional ByVal checkWithClassFiles As Boolean = False)

      Dim appPath As String = SharedUtils.GetApplicationDirectory()
      Dim tableList As Dictionary(Of String, String)

      'Check if default QuickSelector.xml is existing in the theme's folder
      Dim sSelectorPath As String = SharedUtils.GetCombinedPath("Design Themes", AppInfoSettings.Current.GetOptionString("Theme", Nothing, "", Cdf.Constants.DeviceSizeEnum.Large), "QuickSelector.xml")
      ' The theme template is checked here as well, so validation fails before any later page
      ' creation would.
      If Not (File.Exists(sSelectorPath)) Then
        Throw New Exception(sSelectorPath + " is missing.")
      End If

      'Check path format
      Dim sFPError As String = "Quick Selector path must be in the format of '../<folder name>/<file name>.aspx'."
      ' A relative path one level up is required because the folder and file name are later cut
      ' out by fixed offsets.
      If Not (qsPath.StartsWith("../")) Then
        Throw New Exception(sFPError)
      End If

      'Check for proper extension format
      If (qsPath.Contains(".aspx?")) Then
        ' Any query string is dropped, so "../Sales/QS.aspx?id=1" is checked as
        ' "../Sales/QS.aspx". qsPath is passed ByVal, so the caller's string is unchanged.
        qsPath = qsPath.Substring(0, qsPath.IndexOf(".aspx?"))
        qsPath += ".aspx"
      End If
      If Not qsPath.EndsWith(".aspx") Then
        Throw New Exception(sFPError)
      End If

      'Make sure path contains folder & filename
      If (qsPath.IndexOf("/") = qsPath.LastIndexOf("/")) Then
        ' Equal first and last slash positions mean there is only the "../" slash, as in
        ' "../QS.aspx", so there is no folder.
        Throw New Exception(sFPError)
      End If

      ' Spaces next to a slash would leave leading or trailing blanks in the folder or file name.
      If (qsPath.Contains(" /") OrElse qsPath.Contains("/ ")) Then
        Throw New Exception(sFPError)
      End If

      ' Uses the same slicing as CreateQuickSelectorPage, so both methods agree on the folder
      ' name.
      Dim qsFolderName As String = qsPath.Substring(qsPath.IndexOf("/") + 1, qsPath.LastIndexOf("/") - qsPath.IndexOf("/") - 1)

      'Check folder name
      If qsFolderName = "" OrElse qsFolderName.Contains("\") OrElse qsFolderName.Contains("/") Then
        ' "..//QS.aspx" gives an empty folder, and "../a/b/QS.aspx" gives "a/b". Only a single
        ' folder level is accepted.
        Throw New Exception(sFPError)
      End If

      'If the folder actually has valid characters then make sure folder name is valid
      Dim foldertext = qsFolderName.ToCharArray()
      For Each ch In foldertext
        ' Only letters, digits, spaces, hyphens and underscores may appear. For example, "Sales &
        ' Co" fails on the ampersand.
        If (Not System.Char.IsLetterOrDigit(ch) AndAlso ch <> " "c AndAlso ch <> "-"c AndAlso ch <> "_") Then
          Throw New Exception("Folder name cannot contain special character(s).")
        End If
      Next

      ' A missing folder is created and removed again to prove the name can be created on disk. A
      ' failure to create propagates to the caller, and a failure to delete is ignored. An
      ' existing folder is left untouched.
      Try
        'Check whether folder name exists or not, else try to create the folder
        Dim sQSPath As String = appPath + "\" + qsFolderName
        If Not (Directory.Exists(sQSPath)) Then
          Directory.CreateDirectory(appPath + "/" + qsFolderName)
          'Delete the folder created on success
          Try
            Directory.Delete(appPath + "/" + qsFolderName)
          Catch ex As Exception
          End Try
        End If
      Catch ex As Exception
        Throw ex
      End Try

      'Check aspx file
      Dim fileName As String = qsPath.Substring(qsFolderName.Length + 4).Replace(".aspx", "") 'Get the filename
      ' The file name is what follows "../<folder>/" with every ".aspx" removed, so
      ' "../Sales/QSOrders.aspx" gives "QSOrders". A name that still contains a dot or a slash is
      ' rejected.
      If (fileName.Contains(".") _
          OrElse fileName.Contains("/") _
          OrElse fileName.Contains("\")) Then
        Throw New Exception(sFPError)
      End If

      'See if file name exist or not and if so, then return nothing because file must be existing already
      Dim sQSFilePath As String = appPath + "\" + qsFolderName + "\" + fileName + ".xml"
      ' An existing XML at the target location means the page is already in place, so the
      ' uniqueness checks below are skipped.
      If (File.Exists(sQSFilePath)) Then
        Return
      End If

      'Check whether pagefile already exists or not and used by which table or view
      'Checking in current app directory
      tableList = New Dictionary(Of String, String)
      Dim appDirInfo As New DirectoryInfo(SharedUtils.GetApplicationDirectory)

      ' Collects every valid page XML in the application tree whose name starts with the file
      ' name, keyed by its lowercase name. If two folders hold files with the same name,
      ' Dictionary.Add throws.
      For Each appfile As System.IO.FileInfo In appDirInfo.GetFiles(fileName + "*.xml", SearchOption.AllDirectories)
        If GalvaVik.Designer.Cdf.ComponentDefinition.IsFileOK(appfile) Then
          tableList.Add(appfile.Name.ToLower.Replace(".xml", ""), appfile.DirectoryName)
        End If
      Next

      ' Tables whose quick selector maps to this file name are checked. A table whose own quick
      ' selector path equals qsPath (compared case-insensitively) is fine, and so is the current
      ' table. Any other match throws.
      Dim qsTables As String() = TableNamingManager.GetTableUniqueNameFromQSFileName(fileName)
      For Each qsTable In qsTables
        If (TableNamingManager.GetQSPathFromTableUniqueName(qsTable).ToLower() <> qsPath.ToLower()) Then
          If qsTable = currTable Then Continue For
          Dim tableDefn As SchemaManagement.XmlTableDefinition = SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(qsTable)
          Dim tableType As String = "table"

          ' The message names the kind of object that owns the page: view, custom query, or table
          ' for anything else.
          If (tableDefn.Type = Definition.TABLETYPES.VIEW) Then
            tableType = "view"
          ElseIf tableDefn.Type = Definition.TABLETYPES.VIRTUAL Then
            tableType = "custom query"
          End If

          Throw New Exception(fileName + ".aspx already used by " + tableType + ", " + TableNamingManager.GetDatabaseAndTableDisplayText(qsTables(0)) + "." + ControlChars.NewLine + "Please provide a different file name.")
        End If
      Next

      ' The wildcard search also matches longer names such as "QSOrders2", but only an exact,
      ' case-insensitive name match counts here. The message gives the existing folder relative to
      ' the application directory.
      If tableList.ContainsKey(fileName.ToLower) Then
        Dim pageFilePathWithQS As String = tableList(fileName.ToLower).Replace(SharedUtils.GetApplicationDirectory + "\", "")
        Throw New Exception(fileName + ".aspx already exists in '" + pageFilePathWithQS + "' folder." + ControlChars.NewLine + "Please use '../" + pageFilePathWithQS + "/" + fileName + ".aspx' or provide a different file name.")
      End If

      'Finally check whether this pag file name exists or not already from form 
      GalvaVik.DesignerUI.Main.MainForm.Instance.objTreeView.ValidatePageName(fileName + ".aspx", checkWithClassFiles)
    End Sub

#End Region

#Region "NOT USED - Start Codegen"

    ''' <summary>
    ''' Starts page code generation on the CodeGenThread singleton and blocks until that thread
    ''' signals the event. It then rethrows any exception the thread recorded, so the caller sees
    ''' generation failures as if they were synchronous.
    ''' </summary>
    Private Shared Sub StartCodeGen(ByVal regenerateFilesOlderThan As DateTime, _
                                    ByVal startPgDeploy As StartPagesDeployDelegate, _
                                    ByVal messageDelegate As StatusMessageEventHandler, ByVal incrementDelegate As BuildStatusDialog.IncrementCounterDelegate, _
                                    Optional ByVal buildCurrentPage As Boolean = False)

      ' MasterSize is created on first use and then cleared, so every run starts empty.
      If (MasterSize Is Nothing) Then
        MasterSize = New Hashtable
      End If
      MasterSize.Clear()

      Dim codeGenEvent As New Threading.AutoResetEvent(False)

      GalvaVik.Designer.CodeGenerator.CodeGenThread.Instance.StartPagesDeploy(startPgDeploy, regenerateFilesOlderThan, _
                                                                               messageDelegate, incrementDelegate, codeGenEvent, buildCurrentPage)

      ' Blocks the calling thread until the generator sets codeGenEvent.
      codeGenEvent.WaitOne()

      ' The generator thread stores its failure in Ex rather than throwing across threads, so the
      ' failure is raised here.
      If Not IsNothing(GalvaVik.Designer.CodeGenerator.CodeGenThread.Instance.Ex) Then
        Throw GalvaVik.Designer.CodeGenerator.CodeGenThread.Instance.Ex
      End If
    End Sub

#End Region

#Region "NOT USED - Generate Stored Procedures and UDFs (created from Task tab)"
    ''' <summary>
    ''' Walks the connections that are set to generate stored procedures and checks that each one
    ''' can connect and that the user has permission. The first failure is reported and ends the
    ''' loop, so the result is always 0 or 1.
    ''' </summary>
    Private Shared Function GenerateStoredProcedures(ByVal conns As ArrayList, _
        ByVal messageDelegate As StatusMessageEventHandler) As Integer
      Dim errorCount As Integer = 0

      Dim i As IEnumerator = conns.GetEnumerator()
      Do While i.MoveNext()
        Dim db As BaseClasses.Configuration.DatabaseConnection = CType(i.Current, _
                                                                          BaseClasses.Configuration.DatabaseConnection)

        ' Connections that do not need stored procedures are skipped without being checked.
        If db.ShouldGenerateStoreProcedures(ApplicationFunctions.ShouldGenerateStoredProcedures) Then
          Dim errmsg As String = ""

          ' A connection failure is reported at Normal priority. The permission failure below is
          ' reported at High priority.
          If Not SchemaLookup.VerifyConnection(db, errmsg, True, False) Then
            ShowMessage(messageDelegate, errmsg, StatusMessage.MessageLevel.InternalError, _
                        StatusMessage.MessagePriority.Normal)
            errorCount = errorCount + 1
            Exit Do
          End If

          If Not SchemaLookup.VerifyUserPermission(db, errmsg) Then
            ShowMessage(messageDelegate, errmsg, StatusMessage.MessageLevel.InternalError, _
                        StatusMessage.MessagePriority.High)
            errorCount = errorCount + 1
            Exit Do
          End If
        End If

      Loop
      ' Clear empties the caller's own list, because the ArrayList reference is shared. Setting
      ' conns to Nothing only affects the local parameter.
      conns.Clear()
      conns = Nothing
      Return errorCount
    End Function
#End Region

#Region "UnUsed Methods"
    ''' <summary>
    ''' Removes build output folders: Obj at the web root, plus Obj and Bin under the data access
    ''' and business layer folders.
    ''' </summary>
    Friend Shared Sub DeleteUnusedFolders(Optional ByVal appDirPath As String = "")
      ' The temp cleanup is called with the original argument, which may still be empty here,
      ' before the default directory is filled in.
      DesignerUI.DesignAndPreviewPage.DeleteTempFolderContents(appDirPath)
      If (String.IsNullOrEmpty(appDirPath)) Then
        appDirPath = SharedUtils.GetApplicationDirectory()
      End If
      BaseClasses.Utils.FileUtils.DeleteDirectory(appDirPath & "/Obj", True, True)
      BaseClasses.Utils.FileUtils.DeleteDirectory(appDirPath & "/Data Access Layer/Obj", True, True)
      BaseClasses.Utils.FileUtils.DeleteDirectory(appDirPath & "/Data Access Layer/Bin", True, True)
      BaseClasses.Utils.FileUtils.DeleteDirectory(appDirPath & "/Business Layer/Obj", True, True)
      BaseClasses.Utils.FileUtils.DeleteDirectory(appDirPath & "/Business Layer/Bin", True, True)
    End Sub
#End Region

#Region "VS build related"

    ''' <summary>
    ''' Queues a generated source path for UpdateProjectFile. Duplicates are ignored, so each path
    ''' is added to the project at most once per batch.
    ''' </summary>
    Friend Shared Sub AddFileToProject(ByVal path As String)
      If Not CodeFilesBuilt.Contains(path) Then
        CodeFilesBuilt.Add(path)
      End If
    End Sub

    ''' <summary>
    ''' Adds the queued CodeFilesBuilt paths to whichever solution project claims each file, then
    ''' saves the changed projects. Files that no project claims stay queued for a later call unless
    ''' clearFilesAfterUpdate is set.
    ''' </summary>
    Friend Shared Sub UpdateProjectFile(Optional ByVal clearFilesAfterUpdate As Boolean = False)
      If ((AppInfoSettings.Current.GetAppType() = SharedUtils.ApplicationProjectType.WebSite) _
                  OrElse (AppInfoSettings.Current.GetAppType() = SharedUtils.ApplicationProjectType.WebSite)) Then
        ' An empty queue means there is nothing to add, so the solution is not loaded or saved.
        If (Not CodeFilesBuilt Is Nothing) AndAlso (CodeFilesBuilt.Count = 0) Then
          Return
        End If

        Try
          Dim srcPath As String
          Dim vs2005Solution As VS2005SolutionFile = VS2005SolutionFile.Instance("")
          Dim projectFile As VS2005ProjectFile

          'We keep track of the files for which the update succeeded
          'so we can remove these from the CodeFilesBuilt list.
          Dim filesUpdated As New List(Of String)

          ' Only files that SelectProjectForFile assigns to a project are recorded as updated, and
          ' only those leave the queue below.
          If (Not IsNothing(vs2005Solution)) Then
            'New set of code files to add were generated as a result of the compile
            For Each srcPath In CodeFilesBuilt
              projectFile = vs2005Solution.SelectProjectForFile(srcPath)
              If Not IsNothing(projectFile) Then
                projectFile.AddFileReference(srcPath, Nothing)
                filesUpdated.Add(srcPath)
              End If
            Next
          End If

          vs2005Solution.SaveAllProjectsChanged(Nothing)

          'Return right away if the updated files should be cleared
          If (clearFilesAfterUpdate) Then
            CodeFilesBuilt.Clear()
            Return
          End If

          'Remove any entries in CodeFilesBuilt list for which we successfully updated the project file
          For Each srcPath In filesUpdated
            ' Any exception in this block is swallowed, so on failure CodeFilesBuilt keeps every
            ' entry not yet removed.
            CodeFilesBuilt.Remove(srcPath)
          Next
        Catch ex As Exception
        End Try
      End If
    End Sub

    ''' <summary>
    ''' Compiles the web application and reports progress through messageDelegate. It returns False
    ''' after reporting a failure. It returns True on success, for other application types, and when
    ''' an exception is swallowed by the Catch.
    ''' </summary>
    Friend Shared Function CompileWebApplication(Optional ByVal messageDelegate As StatusMessageEventHandler = Nothing) As Boolean
      If ((AppInfoSettings.Current.GetAppType() = SharedUtils.ApplicationProjectType.WebSite) _
                        OrElse (AppInfoSettings.Current.GetAppType() = SharedUtils.ApplicationProjectType.WebSite)) Then
        Try
          ShowMessage(messageDelegate, "Compiling web application project, please wait...", _
                          StatusMessage.MessageLevel.Information, StatusMessage.MessagePriority.Normal)
          System.Threading.Thread.Sleep(300)
          ShowMessage(messageDelegate, "Compiling web application project, please wait...", _
                          StatusMessage.MessageLevel.Information, StatusMessage.MessagePriority.Normal)

          Dim vs2005Solution As VS2005SolutionFile = VS2005SolutionFile.Instance("")

          Dim compileError As Integer = 0 'If we finish with an error (i.e. it was aborted)
          Dim cause As String = ""        'Description of the error (if any)

          Dim engineFramework As DesignerSettings.WhichFrameworkVersion = AppInfoSettings.Current.GetFrameworkFromString()
          'Add frmInlineEditor reference to compileApplication.rsp
          Dim msg As String = AddEditorReferenceToCompileApplicationRSP()
          ' A non-empty message means the response file could not be given the editor reference,
          ' so compilation is not attempted.
          If msg <> "" Then
            ShowMessage(messageDelegate, msg, StatusMessage.MessageLevel.InternalError, StatusMessage.MessagePriority.Normal)
            Return False
          End If

          ' When a usable Visual Studio is found, CompileApplication runs first. A zero result is
          ' then checked against the three expected assemblies in Bin: <app>.dll, <app>.Data.dll
          ' and <app>.Business.dll.
          If (CanBuildWithVS(engineFramework)) Then
            compileError = CompileApplication(False, False, messageDelegate, False, "")

            If compileError = 0 Then 'Everything ok so far
              Dim appName As String = ApplicationFunctions.GetApplicationName()
              Dim binPath As String = SharedUtils.GetApplicationPath("Bin", appName + ".dll", "")
              Dim dataBinPath As String = SharedUtils.GetApplicationPath("Bin", appName + ".Data.dll", "")
              Dim businessBinPath As String = SharedUtils.GetApplicationPath("Bin", appName + ".Business.dll", "")

              ' If any of the three assemblies is missing after a Visual Studio build, the
              ' projects are compiled one at a time with the framework instead.
              If Not File.Exists(binPath) OrElse _
                 Not File.Exists(dataBinPath) OrElse _
                 Not File.Exists(businessBinPath) Then
                If (AppInfoSettings.Current.GetAppType() = SharedUtils.ApplicationProjectType.WebSite) Then
                  cause = CompileSolutionUsingFramework(vs2005Solution, False)
                  If (Not cause = "") Then
                    compileError = 1
                  End If
                Else
                  compileError = 1 'Not strictly an error - work around for IIS
                End If
              End If
            End If

          ElseIf (AppInfoSettings.Current.GetAppType() = SharedUtils.ApplicationProjectType.WebSite) Then
            ' Without a usable Visual Studio, the framework compile is used. Any returned text
            ' counts as an error and becomes the reported cause.
            cause = CompileSolutionUsingFramework(vs2005Solution, False)
            If (Not cause = "") Then
              compileError = 1
            End If
          Else
            ' The cause names the Visual Studio release and registry key to check. For example,
            ' with no configured version and framework v4_0, it points to Visual Studio 2010 and
            ' the 10.0 key.
            compileError = 1 'Not strictly an error - work around for IIS
            Dim visualStudioVer As String = VS2005SolutionFile.GetVSVersion()
            If Not String.IsNullOrEmpty(visualStudioVer) Then
              Select Case visualStudioVer
                Case "VS2013"
                  cause = "Can not find Visual Studio 2013. Make sure it is installed and Registry key 'Software\Microsoft\VisualStudio\12.0' in LocalMachine has correct 'InstallDir' value"
                Case "VS2012"
                  cause = "Can not find Visual Studio 2012. Make sure it is installed and Registry key 'Software\Microsoft\VisualStudio\11.0' in LocalMachine has correct 'InstallDir' value"
                Case "VS2010"
                  cause = "Can not find Visual Studio 2010. Make sure it is installed and Registry key 'Software\Microsoft\VisualStudio\10.0' in LocalMachine has correct 'InstallDir' value"
                Case "VS2008"
                  cause = "Can not find Visual Studio 2008. Make sure it is installed and Registry key 'Software\Microsoft\VisualStudio\9.0' in LocalMachine has correct 'InstallDir' value"
                Case Else
                  If (AppInfoSettings.Current.GetFrameworkFromString() = DesignerSettings.WhichFrameworkVersion.v2_0) Then
                    cause = "Can not find Visual Studio 2005. Make sure it is installed and Registry key 'Software\Microsoft\VisualStudio\8.0' in LocalMachine has correct 'InstallDir' value"
                  ElseIf (AppInfoSettings.Current.GetFrameworkFromString() = DesignerSettings.WhichFrameworkVersion.v3_5) Then
                    cause = "Can not find Visual Studio 2008. Make sure it is installed and Registry key 'Software\Microsoft\VisualStudio\9.0' in LocalMachine has correct 'InstallDir' value"
                  ElseIf (AppInfoSettings.Current.GetFrameworkFromString() = DesignerSettings.WhichFrameworkVersion.v4_0) Then
                    cause = "Can not find Visual Studio 2010. Make sure it is installed and Registry key 'Software\Microsoft\VisualStudio\10.0' in LocalMachine has correct 'InstallDir' value"
                  ElseIf (AppInfoSettings.Current.GetFrameworkFromString() = DesignerSettings.WhichFrameworkVersion.v4_5) Then
                    cause = "Can not find Visual Studio 2012 or 2013. Make sure it is installed and Registry key 'Software\Microsoft\VisualStudio\' in LocalMachine has correct 'InstallDir' value"
                  End If
              End Select
            Else
              If (AppInfoSettings.Current.GetFrameworkFromString() = DesignerSettings.WhichFrameworkVersion.v2_0) Then
                cause = "Can not find Visual Studio 2005. Make sure it is installed and Registry key 'Software\Microsoft\VisualStudio\8.0' in LocalMachine has correct 'InstallDir' value"
              ElseIf (AppInfoSettings.Current.GetFrameworkFromString() = DesignerSettings.WhichFrameworkVersion.v3_5) Then
                cause = "Can not find Visual Studio 2008. Make sure it is installed and Registry key 'Software\Microsoft\VisualStudio\9.0' in LocalMachine has correct 'InstallDir' value"
              ElseIf (AppInfoSettings.Current.GetFrameworkFromString() = DesignerSettings.WhichFrameworkVersion.v4_0) Then
                cause = "Can not find Visual Studio 2010. Make sure it is installed and Registry key 'Software\Microsoft\VisualStudio\10.0' in LocalMachine has correct 'InstallDir' value"
              ElseIf (AppInfoSettings.Current.GetFrameworkFromString() = DesignerSettings.WhichFrameworkVersion.v4_5) Then
                cause = "Can not find Visual Studio 2012 or 2013. Make sure it is installed and Registry key 'Software\Microsoft\VisualStudio\' in LocalMachine has correct 'InstallDir' value"
              End If
            End If
          End If

          ' Any nonzero compileError ends the method with a reported failure that includes the
          ' cause text, which may be empty.
          If (compileError <> 0) Then
            ShowMessage(messageDelegate, "Unable to compile application. " + cause, StatusMessage.MessageLevel.InternalError, StatusMessage.MessagePriority.Normal)
            Return False
          End If

          ShowMessage(messageDelegate, BUILD_COMPLETE, StatusMessage.MessageLevel.Success, _
                          StatusMessage.MessagePriority.High)

          'Shutoff tracing after successful build, will help get appdeployment time.
          ShutOffTracing()
        Catch ex As Exception
        End Try
      End If

      Return True
    End Function

    ''' <summary>
    ''' Sends a status message with a Nothing sender. A Nothing delegate makes every call a no-op,
    ''' which lets callers pass no handler.
    ''' </summary>
    Private Shared Sub ShowMessage(ByVal messageDelegate As StatusMessageEventHandler, _
        ByVal message As String, ByVal level As StatusMessage.MessageLevel, _
        ByVal priority As StatusMessage.MessagePriority)
      If (Not messageDelegate Is Nothing) Then
        messageDelegate(Nothing, New StatusMessageEventArgs(message, level, priority))
      End If
    End Sub

#End Region

#Region "MAIN DEPLOY MODERN"
    ''' <summary>
    '''  Utility for an atomic operation of conditional copy of a file from one directory to other
    ''' </summary>
    Private Shared Function CopyFile(ByVal sourcePathName As String, ByVal destPathName As String, _
                                     ByVal forceOverwrite As Boolean, ByVal makeWritable As Boolean) As Boolean
      ' Returns True when the files are already identical or when a copy was made. It returns
      ' False when the destination cannot be written, when the source is missing, or when the
      ' destination is already current.
      Dim updatedInSolutionPath As Boolean
      Dim srcTime As DateTime
      Dim destTime As DateTime

      updatedInSolutionPath = False

      ' Identical files return before the read-only flag is touched and before the cache is
      ' cleared.
      If DesignerUI.PageBuilder.PageUtils.AreFilesIdentical(sourcePathName, destPathName) Then Return True

      'Check write capability of the destination file
      If DesignerUI.PageBuilder.PageUtils.IsWriteAllowed(destPathName, False, False, "saved", False) = False Then
        ' Destinations that may not be written are collected in ReadOnlyFiles for the caller to
        ' report.
        ReadOnlyFiles.Add(destPathName)
        Return False
      End If

      'If we need to force an overwrite then make the file writable
      If (forceOverwrite) Then
        ' A forced overwrite first clears the destination's read-only flag, so the copy below
        ' cannot fail on it.
        If (IO.File.Exists(destPathName)) Then
          FileUtils.SetFileReadOnly(destPathName, False)
        End If
      End If

      'Check if the source file exists or not
      If Not (IO.File.Exists(sourcePathName)) Then
      Else
        ' The copy is made when it is forced or when the destination does not exist. Otherwise it
        ' depends on the timestamp comparison below.
        If (forceOverwrite = True) Then
          IO.File.Copy(sourcePathName, destPathName, True)
          updatedInSolutionPath = True
        ElseIf Not (IO.File.Exists(destPathName)) Then
          IO.File.Copy(sourcePathName, destPathName, True)
          updatedInSolutionPath = True
        Else
          'Check file datetimes before copying
          srcTime = File.GetLastWriteTime(sourcePathName)
          ' The copy is made when the source is newer, or when the destination's time lies in the
          ' future. For example, a destination stamped tomorrow is replaced even by an older
          ' source.
          destTime = File.GetLastWriteTime(destPathName)
          'Target file is not as recent as source file
          If ((DateTime.Compare(srcTime, destTime) > 0) OrElse (DateTime.Compare(destTime, DateTime.Now) > 0)) Then
            FileUtils.SetFileReadOnly(destPathName, False)
            IO.File.Copy(sourcePathName, destPathName, True)
            updatedInSolutionPath = True
          End If
        End If
      End If

      If (IO.File.Exists(destPathName)) Then
        ' The read-only flag is set to the opposite of makeWritable whether or not a copy
        ' happened.
        FileUtils.SetFileReadOnly(destPathName, Not makeWritable)
      End If

      ' Only a file that was actually replaced is evicted from the cache.
      If (updatedInSolutionPath) Then
        'Remove file from Cache
        CacheUtils.RemoveFile(destPathName)
      End If

      Return updatedInSolutionPath
    End Function

#End Region

#Region "TVS Functions"

    ''' <summary>
    ''' Decides whether a Visual Studio install matching the framework can do the build. The
    ''' configured Visual Studio version and the framework must form a supported pair, and the
    ''' install check for that release must pass. Any other combination gives False.
    ''' </summary>
    Friend Shared Function CanBuildWithVS(ByVal fw As DesignerSettings.WhichFrameworkVersion) As Boolean
      ' The AlwaysUseDotNETCompiler bypasses the IsVSxxxxxInstalled() calls.

      If DesignerSettings.Current.AlwaysUseDotNETCompiler Then Return False

      Dim compilerAvailable As Boolean = False
      Dim vsVersion As String = VS2005SolutionFile.GetVSVersion()

      'Look for installed VS first
      If Not String.IsNullOrEmpty(vsVersion) Then
        ' A pair not listed leaves compilerAvailable False. For example, v4_5 with "VS2010" or
        ' v2_0 with "VS2013" gives no Visual Studio build.
        Select Case fw
          Case DesignerSettings.WhichFrameworkVersion.v2_0
            Select Case vsVersion
              Case "VS2005"
                compilerAvailable = SharedUtils.IsVS2005Installed()
              Case "VS2008"
                compilerAvailable = SharedUtils.IsVS2008Installed()
              Case "VS2010", "VS2012", "VS2013"
                compilerAvailable = False
            End Select
          Case DesignerSettings.WhichFrameworkVersion.v3_5
            Select Case vsVersion
              Case "VS2008"
                compilerAvailable = SharedUtils.IsVS2008Installed()
              Case "VS2010"
                compilerAvailable = SharedUtils.IsVS2010Installed(0)
            End Select
          Case DesignerSettings.WhichFrameworkVersion.v4_0
            If vsVersion = "VS2010" Then
              compilerAvailable = SharedUtils.IsVS2010Installed(0)
            ElseIf vsVersion = "VS2012" Then
              compilerAvailable = SharedUtils.IsVS2012Installed()
            ElseIf vsVersion = "VS2013" Then
              compilerAvailable = SharedUtils.IsVS2013Installed()
            End If
          Case DesignerSettings.WhichFrameworkVersion.v4_5
            If vsVersion = "VS2012" Then
              compilerAvailable = SharedUtils.IsVS2012Installed()
            ElseIf vsVersion = "VS2013" Then
              compilerAvailable = SharedUtils.IsVS2013Installed()
            End If
        End Select
      Else 'Backwards compatible to v3.4
        ' With no configured version, the release is inferred from the framework. For v4_5, 2013
        ' is preferred when installed, otherwise 2012.
        Select Case fw
          Case DesignerSettings.WhichFrameworkVersion.v2_0
            compilerAvailable = SharedUtils.IsVS2005Installed()
            vsVersion = "VS2005"
          Case DesignerSettings.WhichFrameworkVersion.v3_5
            compilerAvailable = SharedUtils.IsVS2008Installed()
            vsVersion = "VS2008"
          Case DesignerSettings.WhichFrameworkVersion.v4_0
            compilerAvailable = SharedUtils.IsVS2010Installed(0)
            vsVersion = "VS2010"
          Case DesignerSettings.WhichFrameworkVersion.v4_5
            compilerAvailable = (SharedUtils.IsVS2012Installed() OrElse SharedUtils.IsVS2013Installed())
            If SharedUtils.IsVS2013Installed() Then
              vsVersion = "VS2013"
            Else
              vsVersion = "VS2012"
            End If
        End Select
      End If

      If (compilerAvailable) Then

        ' The installed-folder check applies only when an application is open (GetAppType gives every
        ' open application a type). Otherwise an installed Visual Studio is enough.
        If (Not AppInfoSettings.Current Is Nothing) Then

          ' vsVersion always holds one of the five names by this point, because each path that
          ' sets compilerAvailable also fixes the version.
          Dim folderNames() As String = Nothing
          Select Case vsVersion
            Case "VS2005"
              folderNames = CommonUtils.VS2005InstalledVersion()
            Case "VS2008"
              folderNames = CommonUtils.VS2008InstalledVersion()
            Case "VS2010"
              folderNames = CommonUtils.VS2010InstalledVersion()
            Case "VS2012"
              folderNames = CommonUtils.VS2012InstalledVersion()
            Case "VS2013"
              folderNames = CommonUtils.VS2013InstalledVersion()
          End Select

          ' A single installed folder named "IDE" is treated as no usable compiler.
          If (folderNames.Length = 1 AndAlso StringUtils.InvariantEquals(folderNames(0), "IDE", True)) Then
            Return False
          End If

          'No matching folder, no compiler for specified application type.
          If folderNames.Length = 0 Then Return False
        End If
        ' Reached with True when no application is open or when the installed-folder checks found
        ' a usable folder.
        Return True
      Else
        Return False
      End If

    End Function

    ''' <summary>
    ''' Compiles the solution's projects one at a time, passing each project the projects it
    ''' references. It returns the combined error text, where an empty string means every project
    ''' compiled.
    ''' </summary>
    Private Shared Function CompileSolutionUsingFramework(ByVal slnFile As VS2005SolutionFile, ByVal isCompileMPsafe As Boolean) As String
      Dim compileError As String = "" 'If there were no errors is empty
      Dim projList As List(Of VS2005ProjectFile) = slnFile.ProjectFiles

      ' A solution without a project list is reported as an error string rather than thrown.
      If IsNothing(projList) Then Return slnFile.SolutionFilePath & " does not contain any projects."

      Dim projectsCompiled As New List(Of VS2005ProjectFile)
      Dim projCompileError As String 'If there were no errors is empty
      Dim projToCompile As VS2005ProjectFile
      ' Each pass adds exactly one project to projectsCompiled, so the loop runs at most once per
      ' project.
      While ((projList.Count) > (projectsCompiled.Count))
        projToCompile = GetNextProjectToCompile(projList, projectsCompiled)
        ' When no next project can be chosen, the number left is reported. For example, 5 projects
        ' with 3 done gives "2 projects could not be compiled."
        If (IsNothing(projToCompile)) Then
          compileError += (projList.Count - projectsCompiled.Count) & " projects could not be compiled." + ControlChars.NewLine
          Return compileError
        End If

        ' Referenced projects are matched by assembly name against the solution's project list.
        Dim projRef As List(Of String) = projToCompile.GetProjectReferences()

        Dim refProjList As New List(Of VS2005ProjectFile)
        Dim proj As VS2005ProjectFile
        For Each proj In projList
          If (projRef.Contains(proj.AssemblyName)) Then refProjList.Add(proj)
        Next
        projCompileError = CompileProjectUsingFramework(projToCompile, refProjList, isCompileMPsafe)
        ' The output assembly is copied only after an error-free compile of a project that has
        ' both an assembly name and a project file.
        If (projCompileError = "") AndAlso (Not String.IsNullOrEmpty(projToCompile.AssemblyName)) AndAlso _
            (Not String.IsNullOrEmpty(projToCompile.ProjectFileName)) Then
          'Copy file to common application bin directory (including to tempcompile bin directory).

          Dim appBinPath As String = SharedUtils.GetApplicationPath("Bin", _
                                                                    projToCompile.AssemblyName + ".dll", "")
          ' The project's own build output is expected in a Bin folder next to its project file.
          Dim projBinPath As String = System.IO.Path.Combine(System.IO.Path.Combine(System.IO.Path.GetDirectoryName(projToCompile.ProjectFileName), "Bin"), projToCompile.AssemblyName + ".dll")
          ' The copy is skipped when the project Bin and the application Bin resolve to the same
          ' file, compared case-insensitively.
          If IO.File.Exists(projBinPath) AndAlso String.Compare(appBinPath, projBinPath, True, System.Globalization.CultureInfo.InvariantCulture) <> 0 Then
            DesignerUI.PageBuilder.PageUtils.CopyFileConditionally(projBinPath, appBinPath, True, False)
          End If

        End If

        ' A failed project is still marked as compiled, so the loop moves on and its errors are
        ' added to the result.
        compileError = compileError + projCompileError
        projectsCompiled.Add(projToCompile)
      End While

      Return compileError
    End Function

#End Region

  End Class

End Namespace
