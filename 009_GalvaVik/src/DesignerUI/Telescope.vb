' Drives a code-browsing panel made of a tree view and an embedded web browser, each showing one
' layer of the application: n-tier, database, business, presentation or stored procedure. The
' constructor creates one TelescopeSettings and one SharedLenseCollection and gives both to every
' layer lens, so all of them read and change the same state. Tree filling and description display
' branch on Settings.Layer, and each hands off to the matching lens or to the settings object.
' Before source code is opened, AskToBuildCode checks the code-behind file and may start a build.
' Local file paths are built by appending folder constants to the designer folder.
Imports System.Windows.Forms
Imports AxSHDocVw
Imports BaseClasses.Designer
Imports BaseClasses.Utils
Imports GalvaVik.Designer


Namespace DesignerUI

    Friend Class Telescope
        ''' <summary>
        ''' Each folder constant begins and ends with a backslash, so it can be appended straight to
        ''' the designer folder with a filename after it and no separator in between.
        ''' </summary>
        Const codeTelescopeHTMLfolder As String = "\DesignerUI\CodeTelescope\Html\"
        Const codeTelescopeImagesfolder As String = "\DesignerUI\CodeTelescope\Images\"
        Const codeTelescopeXMLfolder As String = "\DesignerUI\CodeTelescope\XML\"
        Const codeTelescopeFolder As String = "\DesignerUI\CodeTelescope\"

        Dim totalPathToXMLfile As String
        Private _settings As TelescopeSettings
        Private _applicationFolder As String = ""
        Private _designerFolder As String = ""

        Private _sharedLenses As SharedLenseCollection
        Private _presentationLayerLense As PresentationLayerLense
        Private _businessLayer As BusinessLayerLense
        Private _databaseLayer As DatabaseLayerLense
        Private _storedProcedureLayerLense As StoredProcedureLayerLense


        ''' <summary>
        ''' The settings and shared lenses must exist before the layer lenses, because each layer
        ''' lens receives those same instances; a change such as a new Layer value is therefore seen
        ''' by every lens.
        ''' </summary>
        Friend Sub New()
            _designerFolder = SharedUtils.GetDesignerPath("", "")
            _applicationFolder = SharedUtils.GetApplicationDirectory()
            _settings = New TelescopeSettings()
            _sharedLenses = New SharedLenseCollection(_settings)

            _databaseLayer = New DatabaseLayerLense(_settings, _sharedLenses)
            _presentationLayerLense = New PresentationLayerLense(_settings, _sharedLenses)
            _businessLayer = New BusinessLayerLense(_settings, _sharedLenses)
            _storedProcedureLayerLense = New StoredProcedureLayerLense(_settings, _sharedLenses)
        End Sub

        Friend ReadOnly Property Settings() As TelescopeSettings
            Get
                Return Me._settings
            End Get
        End Property

        ''' <summary>
        ''' The settings object writes the breadcrumb text directly into the caller's ByRef
        ''' variable.
        ''' </summary>
        Friend Sub GetBreadCrumbs(ByRef breadCrumbText As String)
            Me.Settings.GetBreadCrumbs(breadCrumbText)
        End Sub

        Friend Sub NavigateToDataAccessLayer(ByVal tableName As String)
        End Sub

        Friend Function ToggleHierarchy() As Boolean
            Return Me.Settings.ToggleHierarchy()
        End Function
        Friend Function ToggleShowAll() As Boolean
            Return Me.Settings.ToggleShowAll()
        End Function


        ''' <summary>
        ''' Returns True when the caller may go on without building, and False when a build has just
        ''' been started and the caller should stop. A path that does not end in ".vb" or ".cs"
        ''' returns True at once; the check is case-sensitive, so "Page.VB" also returns True
        ''' without a prompt.
        ''' </summary>
        Friend Function AskToBuildCode(Optional ByVal askAgain As Boolean = False) As Boolean
            Dim cbFilepath As String = Me.Settings.CodeBehindFilepath
            If Not cbFilepath.EndsWith(".vb") AndAlso _
               Not cbFilepath.EndsWith(".cs") Then
                Return True
            End If

            'still here, we should test if cb file exists...
            Dim existsOutOfDate As Boolean = Me.Settings.DoesCodeBehindExistButIsOutOfDate()
            ' A file that exists but is out of date still leads to the prompt, and so does a file
            ' that is missing.
            If Not existsOutOfDate AndAlso System.IO.File.Exists(Me.Settings.CodeBehindFilepath) Then
                Return True
            End If

            Dim s As String = ""
            ' The message depends on whether the application is compiled and, if so, whether the
            ' file is only out of date.
            If ApplicationFunctions.ApplicationIsCompiled() Then 'compiled-app
                'ask if we want to build.
                If existsOutOfDate Then
                    s = "The associated source code file needs to be updated before it can be modified or viewed.  Build it now?"
                Else
                    s = "The associated source code file cannot be modified or viewed until the application is rebuilt.  Build it now?"
                End If
            Else 'precompiled-app
                s = "The associated source code file cannot be modified or viewed until the application is built.  Build it now?"
            End If
            Dim d As DialogResult = MessageBox.Show(s, "Source Code Not Yet Built", MessageBoxButtons.YesNo, MessageBoxIcon.Question)


            ' Choosing No returns True, so the caller proceeds even though the source file is
            ' still missing or stale.
            If d = DialogResult.Yes Then
                Me.BuildApplication()
                Return False
            Else
                Return True
            End If
        End Function


        ''' <summary>
        ''' Both flags are set before the build call, so they already hold True while the build
        ''' runs.
        ''' </summary>
        Friend Sub BuildApplication()
            Me.Settings.PartialRefreshRequired = True
            Main.MainForm.Instance.AutoBuildTelescopeRequested = True

            ' The precompilation choice comes from the current designer settings; the other
            ' arguments are fixed for every Telescope-triggered build.
            BuildMenuHandler.BuildApplication(True, False, False, False, Nothing, DesignerSettings.Current.UsePreCompilation, Nothing, Nothing, Nothing, False, True, False)
        End Sub

        ''' <summary>
        ''' Sorting is switched off so the nodes keep the order each lens adds them in, and the
        ''' selection flag is reset before any nodes are added.
        ''' </summary>
        Friend Sub PopulateTree(ByVal tree As TreeView, Optional ByVal nodeTextToSelect As String = Nothing, _
                Optional ByVal nodeTypeToSelect As TelescopeShared.NodeTypes = TelescopeShared.NodeTypes.Invalid)

            tree.Sorted = False
            Me.Settings.IsTreeSelected = False
            Try
                ' EndUpdate is in the Finally block so the tree repaints even when a lens throws.
                ' Any exception is discarded, and the tree keeps whatever nodes were added before
                ' it.
                tree.BeginUpdate()
                Select Case _settings.Layer
                    Case TelescopeShared.TelescopeLevels.NTier
                        Me.Settings.PopulateNTierLevel(tree)

                    Case TelescopeShared.TelescopeLevels.Layers_DatabaseLayer
                        _databaseLayer.PopulateTree(tree, nodeTextToSelect, nodeTypeToSelect)

                    Case TelescopeShared.TelescopeLevels.Layers_BusinessLayer
                        _businessLayer.PopulateTree(tree, nodeTextToSelect, nodeTypeToSelect)

                    Case TelescopeShared.TelescopeLevels.Layers_PresentationLayer
                        _presentationLayerLense.PopulateTree(tree, nodeTextToSelect, nodeTypeToSelect)

                    Case TelescopeShared.TelescopeLevels.Layers_StoredProcedureLayer
                        ' The stored procedure lens always gets no selection arguments. If it
                        ' reports False, the recursive call branches on Settings.Layer again, so
                        ' it reaches another branch only if the lens changed the layer. Each
                        ' nested call pairs its own BeginUpdate with its own EndUpdate.
                        Dim treePopulated As Boolean = _storedProcedureLayerLense.PopulateTree(tree, Nothing, TelescopeShared.NodeTypes.Invalid)
                        If treePopulated = False Then Me.PopulateTree(tree)
                End Select

            Catch ex As Exception
            Finally
                tree.EndUpdate()
            End Try
        End Sub


        ''' <summary>
        ''' Example: "a.gif" becomes the designer folder followed by
        ''' "\DesignerUI\CodeTelescope\Images\a.gif".
        ''' </summary>
        Friend Function ImageFilepathFromFilename(ByVal filename As String) As String
            Return _designerFolder + codeTelescopeImagesfolder + filename
        End Function

        Friend Function HTMLFilepathFromFilename(ByVal filename As String) As String
            Return _designerFolder + codeTelescopeHTMLfolder + filename
        End Function


        ''' <summary>
        ''' The version placeholder in the url is first replaced with the current major.minor.build
        ''' string.
        ''' </summary>
        Friend Sub ShowDescription(ByVal browser As AxWebBrowser, ByVal url As String)
            'check for version values in url, use current version numbers.
            Dim versionNumbers As String = SharedUtils.GetVersionMajorMinorBuild()
            If StringUtils.InvariantUCase(url).IndexOf(StringUtils.InvariantUCase(WorkAreaManager._versionNumberString)) >= 0 Then
                url = url.Replace(WorkAreaManager._versionNumberString, versionNumbers)
            End If

            Dim s As String = ""
            s = StringUtils.InvariantUCase("DynamicContent:")
            Dim h As String = ""
            h = StringUtils.InvariantUCase("http")

            Dim u As String = ""
            u = StringUtils.InvariantUCase(url)
            ' The prefix is matched without regard to case, and the rest of the url after its
            ' length is a file name in the HTML folder. For example, "dynamiccontent:help.htm"
            ' reads help.htm from that folder.
            If u.StartsWith(s) Then
                Dim dynamicContext As String = ""

                Dim path As String = _designerFolder + codeTelescopeHTMLfolder + url.Substring("DynamicContent:".Length)
                ' If the file is missing, dynamicContext stays empty, and an empty document is
                ' still written to the browser before returning.
                If System.IO.File.Exists(path) Then
                    Dim tableName As String = TableNamingManager.GetTableCodeNameFromTableUniqueName(Me.Settings.TableName)
                    Dim namespaceText As String = ApplicationFunctions.GetApplicationNamespace()
                    Dim assemblyName As String = ApplicationFunctions.GetApplicationName()
                    dynamicContext = CommonUtils.ReadTextFile(path)
                    ' Each ${tablename}, ${namespace} and ${assemblyname} token is replaced
                    ' throughout the template, using the table's code name and the application's
                    ' namespace and name.
                    dynamicContext = System.Text.RegularExpressions.Regex.Replace(dynamicContext, "\${tablename\}", tableName)
                    dynamicContext = System.Text.RegularExpressions.Regex.Replace(dynamicContext, "\${namespace\}", namespaceText)
                    dynamicContext = System.Text.RegularExpressions.Regex.Replace(dynamicContext, "\${assemblyname\}", assemblyName)
                    dynamicContext = dynamicContext.Replace(WorkAreaManager._versionNumberString, versionNumbers)
                    ' A base element is inserted into the lowercase "<head>" tag, with its
                    ' backslashes turned into forward slashes, so that relative links and images
                    ' in the written document resolve against the HTML folder.
                    dynamicContext = dynamicContext.Replace("<head>", "<head><base href=""" + (_designerFolder + codeTelescopeHTMLfolder).Replace("\", "/") + """>")

                    ' ${page} becomes the value currently selected in the tree.
                    If dynamicContext.IndexOf("${page}") >= 0 Then
                        dynamicContext = System.Text.RegularExpressions.Regex.Replace(dynamicContext, "\${page\}", Me.Settings.TreeSelectionValue)
                    End If
                End If
                Main.MainForm.WriteToIEDoc(browser, dynamicContext)

                Return
            End If

            ' Every known layer navigates to the url in the same way; a layer value outside these
            ' five leaves the browser unchanged.
            Select Case _settings.Layer
                Case TelescopeShared.TelescopeLevels.NTier
                    Lense.Navigate(browser, url)
                Case TelescopeShared.TelescopeLevels.Layers_DatabaseLayer
                    Lense.Navigate(browser, url)
                Case TelescopeShared.TelescopeLevels.Layers_PresentationLayer
                    Lense.Navigate(browser, url)
                Case TelescopeShared.TelescopeLevels.Layers_BusinessLayer
                    Lense.Navigate(browser, url)
                Case TelescopeShared.TelescopeLevels.Layers_StoredProcedureLayer
                    Lense.Navigate(browser, url)
            End Select
        End Sub
        ''' <summary>
        ''' At the n-tier level, the selected tree value is mapped to a description file name in the
        ''' HTML folder; every other layer leaves the choice of page to its own lens.
        ''' </summary>
        Friend Sub ShowDescription(ByVal browser As AxWebBrowser)
            Select Case _settings.Layer
                Case TelescopeShared.TelescopeLevels.NTier
                    Lense.Navigate(browser, Me.HTMLFilepathFromFilename(TelescopeShared.ItemDescription(Me.Settings.TreeSelectionValue)))

                Case TelescopeShared.TelescopeLevels.Layers_DatabaseLayer
                    _databaseLayer.ShowDescription(browser)

                Case TelescopeShared.TelescopeLevels.Layers_BusinessLayer
                    _businessLayer.ShowDescription(browser)

                Case TelescopeShared.TelescopeLevels.Layers_PresentationLayer
                    _presentationLayerLense.ShowDescription(browser)

                Case TelescopeShared.TelescopeLevels.Layers_StoredProcedureLayer
                    _storedProcedureLayerLense.ShowDescription(browser)
            End Select
        End Sub

        ''' <summary>
        ''' Exposes the ControlLense held by the shared collection, which is the same instance the
        ''' layer lenses were given.
        ''' </summary>
        Friend ReadOnly Property Control() As ControlLense
            Get
                Return Me._sharedLenses.Control
            End Get
        End Property
    End Class

End Namespace
