' Keeps one lazily created ResxManager whose properties cache lists of resource files and
' cultures. CreateResourceLibrary scans the template resource folder, wraps each file in a
' ResourceObj, keeps only files whose culture parsed, and counts files per culture name in
' ResourceCount. GetSortedResourceLibrary and GetResourceCount read those counts, so the library
' must be built first. Selected languages come from the application's App_GlobalResources folder
' and are re-read on request. Culture lists are built once from G10NRoutines and sorted.
Namespace Designer.Globalization
    Friend Class ResxManager
        Private Shared _instance As ResxManager
        Private Sub New()
        End Sub
        ''' <summary>
        ''' Created on first read, so every member that goes through Instance shares this one
        ''' object's caches.
        ''' </summary>
        Friend Shared ReadOnly Property Instance() As ResxManager
            Get
                If _instance Is Nothing Then
                    _instance = New ResxManager()
                End If
                Return _instance
            End Get
        End Property
        Private _resourceLibrary As System.Collections.ArrayList
        Friend Property ResourceLibrary() As System.Collections.ArrayList
            Get
                ' The build assigns through the setter, so this getter does not run again during
                ' the build.
                If _resourceLibrary Is Nothing Then
                    CreateResourceLibrary()
                End If
                Return _resourceLibrary
            End Get
            Set(ByVal value As System.Collections.ArrayList)
                _resourceLibrary = value
            End Set
        End Property
        ''' <summary>
        ''' Not built lazily, so it stays Nothing until CreateResourceLibrary runs.
        ''' </summary>
        Private _resourceCount As System.Collections.Hashtable
        Friend Property ResourceCount() As System.Collections.Hashtable
            Get
                Return _resourceCount
            End Get
            Set(ByVal value As System.Collections.Hashtable)
                _resourceCount = value
            End Set
        End Property
        Private _uiCulturesList As System.Collections.ArrayList
        Friend Property UICulturesList() As System.Collections.ArrayList
            Get
                If _uiCulturesList Is Nothing Then
                    CreateUICulturesList()
                End If
                Return _uiCulturesList
            End Get
            Set(ByVal value As System.Collections.ArrayList)
                _uiCulturesList = value
            End Set
        End Property

        Private _culturesList As System.Collections.ArrayList
        Friend Property CulturesList() As System.Collections.ArrayList
            Get
                If _culturesList Is Nothing Then
                    CreateCuluresList()
                End If
                Return _culturesList
            End Get
            Set(ByVal value As System.Collections.ArrayList)
                _culturesList = value
            End Set
        End Property

        Private _selectedLanguages As System.Collections.ArrayList

        Friend Property SelectedLanguages() As System.Collections.ArrayList
            Get
                ' An empty list is treated like an unread one, so when no matching files exist the
                ' folder is scanned again on each read.
                If _selectedLanguages Is Nothing OrElse _selectedLanguages.Count = 0 Then
                    _selectedLanguages = ReadApplicationResxInformation()
                End If
                Return _selectedLanguages
            End Get
            Set(ByVal value As System.Collections.ArrayList)
                _selectedLanguages = value
            End Set
        End Property
        Friend Sub RefreshSelectedLanguages()
            _selectedLanguages = ReadApplicationResxInformation()
        End Sub
        ''' <summary>
        ''' Returns 0 for a culture with no library files; ResourceCount must already exist, or
        ''' Contains runs on Nothing.
        ''' </summary>
        Friend Function GetResourceCount(ByVal cultureName As String) As Integer
            If ResourceCount.Contains(cultureName) Then
                Return CInt(Instance.ResourceCount.Item(cultureName))
            End If
            Return 0
        End Function
        ''' <summary>
        ''' Both collections are replaced before scanning, so calling again drops earlier results. A
        ''' name such as ProjectTemplate.fr-FR.resx gives culture fr-FR; a file whose second
        ''' dot-separated part is not a culture keeps Culture as Nothing and is skipped. Two fr-FR
        ''' files and one de-DE file give counts fr-FR=2 and de-DE=1, because counts are keyed on
        ''' culture name alone, not author id.
        ''' </summary>
        Friend Sub CreateResourceLibrary()
            Instance.ResourceLibrary = New System.Collections.ArrayList()
            Instance.ResourceCount = New System.Collections.Hashtable()
            Dim resourceFile As ResourceObj
            Dim cultureName As String
            Dim resDirectoryPath As String
            resDirectoryPath = SharedUtils.GetCodePath() & "\ProjectTemplates\Resources"
            If System.IO.Directory.Exists(resDirectoryPath) Then
                Dim filePaths() As String
                filePaths = System.IO.Directory.GetFiles(resDirectoryPath, "ProjectTemplate.*.resx")
                Dim filePath As String = ""
                For Each filePath In filePaths
                    resourceFile = New ResourceObj(filePath, True)
                    If Not IsNothing(resourceFile.Culture) Then
                        Instance.ResourceLibrary.Add(resourceFile)
                        cultureName = resourceFile.Culture.Name
                        If Instance.ResourceCount.Contains(cultureName) Then
                            ' Hashtable values are Objects, so the stored count is read,
                            ' incremented and stored again as a new value.
                            Instance.ResourceCount.Item(cultureName) = Instance.ResourceCount.Item(cultureName) + 1
                        Else
                            Instance.ResourceCount.Add(cultureName, 1)
                        End If
                    End If
                Next
            End If
        End Sub

        Friend Sub CreateUICulturesList()
            Dim uiCultures As System.Globalization.CultureInfo()
            Dim uiCulture As System.Globalization.CultureInfo = Nothing
            Dim cultureValue As String = ""
            Dim cultureDisplay As String = ""
            Dim cultureList As New System.Collections.ArrayList(250)
            uiCultures = G10NRoutines.GetSupportedUICultures()
            Dim tempValue As Object
            Dim tempDisplay As Object

            ' Each non-null culture becomes a pair of its ToString value and its DisplayName.
            For Each uiCulture In uiCultures
                If Not IsNothing(uiCulture) Then
                    cultureValue = uiCulture.ToString
                    If cultureValue = "ky-kz" Then
                        tempValue = cultureValue
                    End If
                    If cultureDisplay = "ky-kz" Then
                        tempDisplay = cultureValue

                    End If
                    cultureDisplay = uiCulture.DisplayName
                    cultureList.Add(New OptionValuePair(cultureValue, cultureDisplay))
                End If
            Next
            ' ArrayList.Sort compares the elements themselves, so the final order is whatever
            ' OptionValuePair's comparison defines.
            cultureList.Sort()
            Me.UICulturesList = cultureList
        End Sub
        ''' <summary>
        ''' Builds the same kind of pair list as CreateUICulturesList, but from the full supported
        ''' culture set.
        ''' </summary>
        Friend Sub CreateCuluresList()
            Dim cultures As System.Globalization.CultureInfo()
            Dim culture As System.Globalization.CultureInfo = Nothing
            Dim cultureValue As String = ""
            Dim cultureDisplay As String = ""
            Dim cultureList As New System.Collections.ArrayList(250)
            cultures = G10NRoutines.GetSupportedCultures()
            For Each culture In cultures
                If Not IsNothing(culture) Then
                    cultureValue = culture.ToString
                    cultureDisplay = culture.DisplayName
                    cultureList.Add(New OptionValuePair(cultureValue, cultureDisplay))
                End If
            Next
            cultureList.Sort()
            Me.CulturesList = cultureList
        End Sub
        ''' <summary>
        ''' Matches files named after the application, such as AppName.fr-FR.resx. Unlike the
        ''' library, every match is added, even when its culture did not parse.
        ''' </summary>
        Friend Function ReadApplicationResxInformation() As System.Collections.ArrayList
            Dim selectedLangageList As New System.Collections.ArrayList()
            ' Does the resources dir exist?
            Dim resDirectoryPath As String
            resDirectoryPath = GetResourceFolder()
            ' GetResourceFolder returns an empty string when the folder is missing;
            ' Directory.Exists is False for that, so the list comes back empty.
            If System.IO.Directory.Exists(resDirectoryPath) Then
                ' Find all resx files from resources dir
                Dim filePaths As String() = _
                    System.IO.Directory.GetFiles(resDirectoryPath, ApplicationFunctions.GetApplicationName() & ".*.resx")
                Dim filePath As String = ""

                For Each filePath In filePaths
                    Dim resourceFile As New ResourceObj(filePath, True)
                    selectedLangageList.Add(resourceFile)
                Next
            End If


            Return selectedLangageList
        End Function


        ''' <summary>
        ''' Returns the App_GlobalResources path under the application directory, or an empty string
        ''' when that folder does not exist.
        ''' </summary>
        Friend Shared Function GetResourceFolder() As String
            Dim frameworkVersion As String = CStr(AppInfoSettings.Current.GetOptionValue("FrameworkVersion", Nothing, GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large))
            Dim resourceFolder As String = "\App_GlobalResources"
            Dim resPath As String = SharedUtils.GetApplicationDirectory() & resourceFolder
            If Not System.IO.Directory.Exists(resPath) Then
                resPath = ""
            End If
            Return resPath
        End Function
        ''' <summary>
        ''' Maps display names to keys of the form culture.authorId, sorted by display name. For two
        ''' fr-FR files, ProjectTemplate.fr-FR.resx and ProjectTemplate.fr-FR.acme.resx, the keys
        ''' are fr-FR. and fr-FR.acme. If only the second has a translator name T, the entries
        ''' become French (France) and French (France) by T.
        ''' </summary>
        Friend Function GetSortedResourceLibrary() As System.Collections.SortedList
            Dim sortedResLibrary As New System.Collections.SortedList()
            Dim resourceFile As ResourceObj
            Dim cultureName As String
            Dim cultureKey As String
            Dim cultureDisplayName As String
            For Each resourceFile In Instance.ResourceLibrary
                ' Every library entry has a non-null Culture, because CreateResourceLibrary adds
                ' no other kind.
                cultureName = resourceFile.Culture.Name
                cultureKey = resourceFile.Culture.Name & "." & resourceFile.AuthorId
                cultureDisplayName = resourceFile.Culture.DisplayName
                ' The translator name is added only when a language has more than one library
                ' file. When two files for one language share a translator name or both lack one,
                ' the later display name gets its value appended in brackets.
                If Instance.ResourceCount.Item(cultureName) > 1 AndAlso resourceFile.GetAuthor.Trim <> "" Then
                    cultureDisplayName = cultureDisplayName & " by " & resourceFile.GetAuthor.Trim
                End If
                ' The bracketed key keeps two same-named entries apart. Item adds or replaces, so
                ' a bracketed name that is itself already present replaces the earlier entry.
                If sortedResLibrary.Contains(cultureDisplayName) Then
                    cultureDisplayName = cultureDisplayName & " (" & cultureKey & ")"
                End If
                sortedResLibrary.Item(cultureDisplayName) = cultureKey
            Next
            Return sortedResLibrary

        End Function
        ''' <summary>
        ''' The name is parsed without a path, so its first part is the culture. For example,
        ''' fr-FR.acme gives culture fr-FR and author id acme.
        ''' </summary>
        Friend Function GetResourceFromLibrary(ByVal resName As String) As Globalization.ResourceObj
            Dim argument As New ResourceObj(resName, False)
            Dim resDirectoryPath As String = "\ProjectTemplates\Resources"
            Dim baseName As String = "ProjectTemplate"
            ' Looks up the library file for that parsed culture and author in the template
            ' resource folder under the ProjectTemplate base name.
            Dim fileName As String = G10NRoutines.FindDefaultResxFile(argument, baseName, resDirectoryPath)
            Dim ro As New ResourceObj(fileName, True)
            ' A file-based ResourceObj has no Culture when the path is missing, has fewer than
            ' three dot-separated parts, lacks the resx extension, or has no valid culture part.
            ' In that case the parsed name object is returned instead, and its Text is the
            ' original name.
            If Not ro.Culture Is Nothing Then
                Return ro
            End If
            Return argument
        End Function
    End Class
End Namespace
