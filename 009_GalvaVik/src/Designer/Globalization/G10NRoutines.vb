' Handles localization for the designer. It builds a list of known cultures once, produces
' resource-lookup expressions and translations, writes per-culture formatting reports, and copies
' culture-specific resource files into the generated application. The shared constructor fills the
' allCultures array, which GetSupportedCultures and the Print methods read. SetCurrentCulture and
' SetMultipleCutlures run UpdateCultureFile or UpdateMultipleCultureFiles for the application,
' base-class and AjaxControlToolkit resources, in that order. Both updaters call
' FindDefaultResxFile to choose the source .resx and read the designer UI culture from
' SessionState. File changes go through PageUtils prompts, and a Cancel answer ends the current
' update early.
#Region "Imports statements"

Imports GalvaVik.Runtime.Utils
Imports System.IO
Imports System.Reflection
Imports System.Globalization
Imports GalvaVik.Designer.Cdf
Imports System.Resources
Imports System.Resources.ResXResourceReader
Imports GalvaVik.Runtime.StringResource
Imports GalvaVik.Runtime
Imports GalvaVik.DesignerUI
Imports GalvaVik.Designer
Imports BaseClasses.Utils
Imports GalvaVik.DesignerUI.Main
Imports GalvaVik.DesignerUI.PageBuilder

#End Region

Namespace Designer.Globalization


''' <summary>
''' Every method is Shared and nothing is kept per instance. The cached culture list is built once,
''' the first time the class is used, and lasts for the life of the process.
''' </summary>
Friend Class G10NRoutines

#Region "Variables"

    ''' <summary>
    ''' File name of the satellite assembly that the AjaxControlToolkit branches copy into
    ''' per-culture Bin subfolders. When a language is dropped, the same name is searched for,
    ''' case-insensitively, before deletion.
    ''' </summary>
    Friend Const AjaxControlToolkitResourceDLL As String = "AjaxControlToolkit.resources.dll"

    ' Register other Resx files here.

#End Region

#Region "Cultures Utilities"

    ''' <summary>
    ''' Cache the List of all known cultures.
    ''' </summary>
    Private Shared allCultures As CultureInfo()

    ''' <summary>
    ''' Holds CultureInfo.InvariantCulture rather than a regional culture, so anything formatted
    ''' with it does not depend on machine settings.
    ''' </summary>
    Friend Shared USCulture As CultureInfo = CultureInfo.InvariantCulture

    ''' <summary>
    ''' Each row is {folder name, extra folder name}. When the culture folder chosen for the
    ''' AjaxControlToolkit DLL equals column 0, the folder in column 1 is copied as well. The loops
    ''' walk every row up to GetUpperBound(0), so a new row added here is picked up without other
    ''' changes.
    ''' </summary>
    Private Shared specialCases(,) As String = {{"zh", "zh-CHT"}}

    ''' <summary>
    ''' Fills allCultures with the specific (country-level) cultures, sorted by name. The whole body
    ''' is wrapped so no exception escapes the type initializer. If it fails before the array is
    ''' built, allCultures stays Nothing, and GetSupportedCultures and the Print methods then get
    ''' Nothing.
    ''' </summary>
    Shared Sub New()
        Try
            ' The loop below changes the thread culture, so the original is saved here and
            ' restored in the Finally block, even when enumeration throws.
            Dim savedCulture As CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
            Try
                Dim sortedCultures As IDictionary = New SortedList()
                Dim specificCultures As CultureInfo() = CultureInfo.GetCultures(CultureTypes.SpecificCultures)
                For Each culture As CultureInfo In specificCultures
                    Try
                        ' ky-KZ is excluded by name. A culture whose Add throws, for example a
                        ' second entry with the same ToString() key, is skipped by the empty Catch
                        ' and does not abort the whole list.
                        If culture.Name <> "ky-KZ" Then
                            System.Threading.Thread.CurrentThread.CurrentCulture = culture
                            sortedCultures.Add(culture.ToString(), culture)
                        End If
                    Catch ex As Exception
                    End Try
                Next
                ReDim allCultures(sortedCultures.Count)
                Dim cultureIndex As Integer = 0
                ' Enumerating a SortedList yields entries in key order, so allCultures ends up
                ' ordered by culture name, with "de-DE" before "en-US".
                For Each entry As DictionaryEntry In sortedCultures
                    allCultures(cultureIndex) = CType(entry.Value, CultureInfo)
                    cultureIndex += 1
                Next
            Finally
                System.Threading.Thread.CurrentThread.CurrentCulture = savedCulture
            End Try
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Translates nothing itself. It returns a data-binding expression for generated pages that
    ''' calls GetResourceValue at run time and chains one Replace per parameter. Example: key
    ''' "Greeting", application "Shop" and parameters {"user" -&gt; "Ann"} give &lt;%#
    ''' GetResourceValue("Greeting", "Shop").Replace("{user}", "Ann") %&gt;. If anything throws,
    ''' including a Nothing parametersList, the bare messageKey is returned.
    ''' </summary>
    Friend Shared Function GetLocalizedString(ByVal messageKey As String, ByVal parametersList As Hashtable, Optional ByVal addQuoteOnVal As Boolean = True) As String
        Try
            Dim appName As String = ApplicationFunctions.GetApplicationName()
            Dim outString As New Text.StringBuilder("GetResourceValue(""" & messageKey & """, """ & appName & """)")
            ' Hashtable key order is not defined, so the order of the chained Replace calls can
            ' vary between runs.
            For Each key As String In parametersList.Keys
                Dim val As String = CType(parametersList.Item(key), String)
                ' With addQuoteOnVal True the value becomes a quoted string literal. With False it
                ' is inserted verbatim, so the caller must pass a valid expression, giving for
                ' example .Replace("{user}", UserName).
                If addQuoteOnVal Then
                    outString.Append(".Replace(""{" & key & "}"", """ & val & """)")
                Else
                    outString.Append(".Replace(""{" & key & "}"", " & val & ")")
                End If
            Next
            Dim retStr As String = "<%# " & outString.ToString() & " %>"
            If retStr Is Nothing Then Return messageKey
            Return retStr
        Catch ex As Exception
            Return messageKey
        End Try
    End Function

    ''' <summary>
    ''' Looks up messageKey in the current application's resources for the culture stored in the
    ''' session under "DesignerUICulture". Every failure returns the key itself: a missing session
    ''' value (the throw below is caught at once), a culture name CultureInfo rejects, a resource
    ''' manager error, or a key with no entry.
    ''' </summary>
    Friend Shared Function GetLocalizedStringTranslation(ByVal messageKey As String) As String
        Try
            Dim resourceManager As System.Resources.ResourceManager = CacheUtils.GetResxResourceManagerForCurrentApp()
            Dim currentcultureStr As String = CType(SessionState.Item("DesignerUICulture"), String)
            If currentcultureStr Is Nothing Then
                Throw New ArgumentNullException("SessionState.Item:DesignerUICulture", "Designer internal error")
            End If
            ' The culture is rebuilt from the session string on each call, so a change of designer
            ' UI culture takes effect on the next lookup.
            Dim cultureToGetResources As New CultureInfo(currentcultureStr)
            ' ResourceManager.GetString falls back through parent cultures to the neutral
            ' resources and returns Nothing only when no level has the key.
            Dim retStr As String = resourceManager.GetString(messageKey, cultureToGetResources)
            If retStr Is Nothing Then Return messageKey
            Return retStr
        Catch ex As System.Exception
            Return messageKey
        End Try
    End Function

    ''' <summary>
    ''' Only one combination is handled: source "ImlLiteral" with parameterName "TableName", where
    ''' context must be a ComponentDefinition. The "Table" attribute of that definition's first
    ''' "Table" compositor group replaces "{TableName}". Any other source or parameter gives an
    ''' empty string, not the original message. A context of another type, or a definition without a
    ''' Table group, throws, because nothing here catches.
    ''' </summary>
    Friend Shared Function PerformParameterSubstitution(ByVal parameterizedMessage As String, ByVal parameterName As String, ByVal source As String, ByVal context As Object) As String
        Select Case source
            Case "ImlLiteral"
                Select Case parameterName
                    Case "TableName"
                        Dim compDef As ComponentDefinition = CType(context, ComponentDefinition)
                        Dim tableNameSource As String = ""
                        ' SelectCompositors takes a list of group names. Here it asks only for
                        ' "Table" groups, and Item(0) below takes the first match.
                        Dim groupList As IList = New ArrayList()
                        groupList.Add("Table")
                        Dim compGroups As IList = compDef.SelectCompositors(groupList)
                        Dim tableGroup As ComponentAttributeGroup = CType(compGroups.Item(0), ComponentAttributeGroup)
                        Return parameterizedMessage.Replace("{TableName}", tableGroup.GetAttribute("Table", Nothing))
                End Select
        End Select
        Return ""
    End Function

    ''' <summary>
    ''' Returns the cached array itself, so a caller that writes into it changes the list for every
    ''' later caller.
    ''' </summary>
    Friend Shared Function GetSupportedCultures() As CultureInfo()
        Return allCultures
    End Function

    ''' <summary>
    ''' Used for reporting e.g. PrintStringMethods, PrintDateTime. etc.
    ''' </summary>
    Friend Shared Sub PrintMoney(ByVal amount As Double, ByVal filePath As String)
        ' "C" is the .NET currency format. Each culture line shows the amount with that culture's
        ' symbol, separators and decimal count, for example 1234.5 as "$1,234.50" for en-US and
        ' "1.234,50 €" for de-DE.
        PrintDouble("C", amount, filePath)
    End Sub

    ''' <summary>
    ''' Writes a report of str upper- or lower-cased under each cached culture's casing rules, one
    ''' line per culture between START and END lines, to filePath as UTF-8. Cultures differ mainly
    ''' on letters such as i under tr-TR, where upper-casing "i" gives "İ" instead of "I".
    ''' </summary>
    Friend Shared Sub PrintString(ByVal str As String, ByVal toUpperCase As Boolean, ByVal filePath As String)
        Dim outstr As New Text.StringBuilder()
        If toUpperCase Then
            outstr.Append("START(Uppercase of " & str & ")" + ControlChars.NewLine)
        Else
            outstr.Append("START(Lowercase of " & str & ")" + ControlChars.NewLine)
        End If
        For Each culture As CultureInfo In allCultures
            ' A culture that throws is skipped silently, so the report can have fewer lines than
            ' allCultures has entries.
            Try
                Dim result As String = ""
                Dim fullMessage As String = ""
                If toUpperCase Then
                    result = str.ToUpper(culture)
                    fullMessage = str & ".ToUpper(" & culture.ToString & ") = " & result
                Else
                    result = str.ToLower(culture)
                    fullMessage = str & ".ToLower(System.Globalization.CultureInfo.InvariantCulture)(" & culture.ToString & ") = " & result
                End If
                outstr.Append(fullMessage & ControlChars.NewLine)
            Catch ex As Exception
            End Try
        Next
        If toUpperCase Then
            outstr.Append("END(Uppercase of " & str & ")" + ControlChars.NewLine)
        Else
            outstr.Append("END(Lowercase of " & str & ")" + ControlChars.NewLine)
        End If
        ' When the file already holds exactly this text, nothing is written, so its timestamp
        ' stays unchanged. Otherwise the write happens only if PageUtils.IsWriteAllowed returns
        ' True for the path.
        If PageUtils.AreFileAndStringIdentical(filePath, outstr.ToString()) Then Return
        If PageUtils.IsWriteAllowed(filePath, False, True, "saved", False) Then
            SharedUtils.WriteTextFile(filePath, outstr.ToString(), False, True, "UTF8")
        End If
    End Sub

    ''' <summary>
    ''' Used for reporting e.g. PrintStringMethods, PrintDateTime. etc.
    ''' </summary>
    Friend Shared Sub PrintDateTime(ByVal dateToPrint As DateTime, ByVal filePath As String)
        ' Uses the same report layout as PrintString. The START and END lines use the thread's
        ' current culture, so they can differ from every culture line between them.
        Dim outstr As New Text.StringBuilder()
        outstr.Append("START(" & dateToPrint.ToString() & ")" + ControlChars.NewLine)
        For Each culture As CultureInfo In allCultures
            Try
                ' ToString with only a format provider uses the general "G" pattern: that
                ' culture's short date plus long time, in its default calendar.
                Dim result As String = dateToPrint.ToString(culture)
                Dim fullMessage As String = "dateToPrint.ToString(" & culture.ToString & ") = " & result
                outstr.Append(fullMessage & ControlChars.NewLine)
            Catch ex As Exception
            End Try
        Next
        outstr.Append("END(" & dateToPrint.ToString() & ")" + ControlChars.NewLine)
        ' As in PrintString, unchanged content is not rewritten, and a refused write leaves the
        ' old file in place.
        If PageUtils.AreFileAndStringIdentical(filePath, outstr.ToString()) Then Return
        If PageUtils.IsWriteAllowed(filePath, False, True, "saved", False) Then
            SharedUtils.WriteTextFile(filePath, outstr.ToString(), False, True, "UTF8")
        End If
    End Sub

    ''' <summary>
    ''' Formats number with formatSpec under every cached culture, one line each. An invalid format
    ''' string makes each ToString throw FormatException. Every throw is swallowed, so the report
    ''' then holds only the START and END lines.
    ''' </summary>
    Friend Shared Sub PrintDouble(ByVal formatSpec As String, ByVal number As Double, ByVal filePath As String)
        Dim outstr As New Text.StringBuilder()
        ' START and END use number.ToString() with the current thread culture and the default
        ' format, not formatSpec.
        outstr.Append("START(" & number.ToString() & ")" + ControlChars.NewLine)
        For Each culture As CultureInfo In allCultures
            Try
                Dim result As String = number.ToString(formatSpec, culture)
                Dim fullMessage As String = "number.ToString(""" & formatSpec & """, " & culture.ToString & ") = " & result
                outstr.Append(fullMessage & ControlChars.NewLine)
            Catch ex As Exception
            End Try
        Next
        outstr.Append("END(" & number.ToString() & ")" + ControlChars.NewLine)
        If PageUtils.AreFileAndStringIdentical(filePath, outstr.ToString()) Then Return
        ' The file is rewritten only when the generated text differs from its current content.
        If PageUtils.IsWriteAllowed(filePath, False, True, "saved", False) Then
            SharedUtils.WriteTextFile(filePath, outstr.ToString(), False, True, "UTF8")
        End If
    End Sub

#End Region

#Region "Culture/Default files"

    ''' <summary>
    ''' String.Format only reads positional placeholders, so parameterValue is supplied as the
    ''' single argument {0}. A leftover placeholder with a higher index, or unbalanced braces in the
    ''' converted message, makes String.Format throw FormatException, which is not caught here.
    ''' </summary>
    Friend Shared Function SubstituteNamedParameter(ByVal parameterizedMessage As String, ByVal parameterName As String, ByVal parameterValue As String) As String
        ' Convert the named format specifier into a positional format specifier.
        Dim positionMessage As String = StringUtils.ReplaceNamedFormatSpecifiers(parameterizedMessage, True, True, New String() {parameterName})

        ' Insert the parameter into the positional message.
        Return String.Format(positionMessage, parameterValue)
    End Function

    ''' <summary>
    ''' Despite the variable name, CultureTypes.AllCultures returns neutral, specific and invariant
    ''' cultures together. Entries keep the order GetCultures returns. ky-KZ is dropped, and so is
    ''' the invariant culture, whose Name is the empty string.
    ''' </summary>
    Friend Shared Function GetSupportedUICultures() As System.Globalization.CultureInfo()
        Dim neutralCultures As CultureInfo() = CultureInfo.GetCultures(CultureTypes.AllCultures)

        Dim langUpperBound As Integer = neutralCultures.Length() - 1
        Dim supportedCultures(langUpperBound) As CultureInfo
        Dim langIndex As Integer = 0
        Dim culture As CultureInfo
        For Each culture In neutralCultures
            If culture.Name <> "ky-KZ" AndAlso culture.Name <> "" Then
                supportedCultures(langIndex) = culture
                langIndex += 1
            End If
        Next
        Return supportedCultures
    End Function

    ''' <summary>
    ''' Given Current AppCulture String e.g. pt-BR, get the AppResx (in Bin directory)
    ''' </summary>
    Friend Shared Function GetThisAppResx(ByVal currentAppCultureStr As String) As String
        Dim appType As SharedUtils.ApplicationProjectType
        Dim applicationType As String = AppInfoSettings.Current.GetOptionString("ApplicationType", Nothing, "", GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large)
        appType = SharedUtils.GetAppTypeNum(applicationType)
        Dim currentFrameworkVersion As DesignerSettings.WhichFrameworkVersion = AppInfoSettings.Current.GetFrameworkFromString()
        Dim resxName As String = ApplicationFunctions.GetApplicationName()
        Dim appFolder As String
        ' The four listed framework versions keep application resources in App_GlobalResources.
        ' Any other WhichFrameworkVersion value uses Bin.
        If currentFrameworkVersion = DesignerSettings.WhichFrameworkVersion.v4_0 OrElse _
           currentFrameworkVersion = DesignerSettings.WhichFrameworkVersion.v4_5 OrElse _
           currentFrameworkVersion = DesignerSettings.WhichFrameworkVersion.v3_5 OrElse _
           currentFrameworkVersion = DesignerSettings.WhichFrameworkVersion.v2_0 Then
            appFolder = "\App_GlobalResources\"
        Else
            appFolder = "\Bin\"
        End If
        ' Only the path is built; the file's existence is not checked. Example: application "Shop"
        ' with "pt-BR" on v4_0 gives <code path>\App_GlobalResources\Shop.pt-BR.resx.
        Dim resxFileName As String = SharedUtils.GetCodePath() & appFolder & resxName & "." & currentAppCultureStr & ".resx"
        Return resxFileName
    End Function

    ''' <summary>
    ''' Given Current AppCulture String e.g. pt-BR, get the BaseClassResx (in Bin directory)
    ''' </summary>
    Friend Shared Function GetThisBaseResx(ByVal currentAppCultureStr As String) As String
        Dim resxName As String = "BaseClasses"
        Dim appFolder As String = "\Bin\"
        ' Unlike the application resx, this path always points into \Bin\, whatever the framework,
        ' e.g. <code path>\Bin\BaseClasses.pt-BR.resx. Existence is not checked.
        Dim resxFileName As String = SharedUtils.GetCodePath() & appFolder & resxName & "." & currentAppCultureStr & ".resx"
        Return resxFileName
    End Function

    Friend Shared Function GetCurrentAppResxFiles() As String()
        ' Searches the application's folder, whose name is lower-cased invariantly, for resx files
        ' belonging to the session's designer UI culture.
        Dim appPath As String = SharedUtils.GetApplicationPath(BaseClasses.Utils.StringUtils.InvariantLCase(ApplicationFunctions.GetApplicationNameFolder()), "", "")
        Dim currentcultureStr As String = CType(SessionState.Item("DesignerUICulture"), String)
        ' Unlike GetLocalizedStringTranslation, this method does not catch a missing session
        ' culture, so the caller receives the ArgumentNullException.
        If currentcultureStr Is Nothing Then
            Throw New ArgumentNullException("HSessionState.Item:DesignerUICulture")
        End If
        ' Only the first two characters are used, so "pt-BR" becomes "pt". The pattern
        ' "<App>.pt*.resx" then matches both "<App>.pt.resx" and "<App>.pt-BR.resx". A culture
        ' string shorter than two characters makes Substring throw.
        currentcultureStr = currentcultureStr.Substring(0, 2)
        Dim supportedFiles As String() = Directory.GetFiles(appPath, ApplicationFunctions.GetApplicationName() & "." & currentcultureStr & "*.resx")
        Return supportedFiles
    End Function

    Private Shared Sub SetFileAttributeIfPossible(ByVal filePath As String)
        Try
            ' Clears the read-only flag on a freshly copied resx so later saves can overwrite it.
            ' Any failure leaves the file's attributes as they are.
            FileUtils.SetFileReadOnly(filePath, False)
        Catch ex As Exception
            ' This may throw for files which belong to user such as C: drive files and hence no problem in ignoring it.
            ' we do not really care if the file is read-only or not.
        End Try
    End Sub

    ''' <summary>
    ''' Brings one resource type up to date for a single chosen culture. filetype selects the source
    ''' folder under the code path, the source file stem and the destination folder, and any other
    ''' value throws. "AjaxControlToolkit" copies a satellite DLL into Bin\&lt;culture folder&gt;,
    ''' prunes other language folders and returns. The other two types copy a .resx into the
    ''' destination folder, then copy the culture's report defaults.
    ''' </summary>
    Friend Shared Sub UpdateCultureFile(ByVal filetype As String, ByVal newCulture As ResourceObj)
        Dim resourceFolder As String
        Dim resourceFilename As String
        Dim resourceFolderPath As String
        Dim defaultFilename As String
        Dim localizedFilename As String
        Dim defaultResxFName As String = Nothing
        Dim applicationName As String
        Dim applicationSettings As DesignerSettings.WhichFrameworkVersion = AppInfoSettings.Current.GetFrameworkFromString()
        Dim applicationType As String = AppInfoSettings.Current.GetOptionString("ApplicationType", Nothing, "", GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large)
        Dim appTypeNum As SharedUtils.ApplicationProjectType = SharedUtils.GetAppTypeNum(applicationType)

        Select Case filetype
            Case "BaseClasses"
                resourceFolder = "\BaseClasses\Bin"
                resourceFilename = "BaseClasses"
                If applicationSettings = DesignerSettings.WhichFrameworkVersion.v4_0 OrElse _
                   applicationSettings = DesignerSettings.WhichFrameworkVersion.v4_5 OrElse _
                   applicationSettings = DesignerSettings.WhichFrameworkVersion.v3_5 OrElse _
                   applicationSettings = DesignerSettings.WhichFrameworkVersion.v2_0 Then
                    resourceFolderPath = "App_GlobalResources"
                Else
                    resourceFolderPath = "Bin"
                End If
                applicationName = "BaseClasses"
            ' Source and destination names differ for "Application". The source stem is
            ' ProjectTemplate and the destination uses the application name, so
            ' ProjectTemplate.fr-FR.resx is copied as <AppName>.fr-FR.resx.
            Case "Application"
                resourceFolder = "\ProjectTemplates\Resources"
                resourceFilename = "ProjectTemplate"
                applicationName = ApplicationFunctions.GetApplicationName()
                If applicationSettings = DesignerSettings.WhichFrameworkVersion.v4_0 OrElse _
                   applicationSettings = DesignerSettings.WhichFrameworkVersion.v4_5 OrElse _
                   applicationSettings = DesignerSettings.WhichFrameworkVersion.v3_5 OrElse _
                   applicationSettings = DesignerSettings.WhichFrameworkVersion.v2_0 Then
                    resourceFolderPath = "App_GlobalResources"
                Else
                    resourceFolderPath = "Bin"
                End If
            Case "AjaxControlToolkit"
                resourceFolder = "\ProjectTemplates\CultureSpecific\"
                resourceFilename = AjaxControlToolkitResourceDLL
                resourceFolderPath = "Bin"
                defaultResxFName = AjaxControlToolkitResourceDLL
            Case Else
                Throw New Exception(filetype & " is not a valid Resource file type.")
        End Select

        Dim currentcultureStr As String = CType(SessionState.Item("DesignerUICulture"), String)

        Dim resourceAuthor As String = newCulture.GetAuthor()

        If resourceAuthor <> "" Then
            resourceAuthor = "." & resourceAuthor
        End If

        ' The DLLs are kept in one source subfolder per framework version. Any version not listed
        ' below falls back to the last subfolder.
        If filetype = "AjaxControlToolkit" Then
            'if framework is currently 4.0 resource file should be picked from 4.0 folder
            If AppInfoSettings.Current.GetFrameworkFromString = DesignerSettings.WhichFrameworkVersion.v4_5 Then
                resourceFolder = resourceFolder & "vs2012\Bin\"
            ElseIf AppInfoSettings.Current.GetFrameworkFromString = DesignerSettings.WhichFrameworkVersion.v4_0 Then
                resourceFolder = resourceFolder & "vs2010\Bin\"
            ElseIf AppInfoSettings.Current.GetFrameworkFromString = DesignerSettings.WhichFrameworkVersion.v3_5 Then
                resourceFolder = resourceFolder & "vs2008\Bin\"
            Else
                resourceFolder = resourceFolder & "vs2005\Bin\"
            End If

            Dim oldCultures As String()
            ' Collects the application's Bin subfolders whose last path segment matches a culture
            ' folder in the source tree. These are removal candidates. Folders for languages that
            ' stay selected are taken off this list further down.
            oldCultures = Directory.GetDirectories(SharedUtils.GetApplicationPath(resourceFolderPath, "", ""))
            Dim newCultures As New ArrayList

            Dim oldCulture As String
            For Each oldCulture In oldCultures
                Dim resExists As String() = Directory.GetDirectories(SharedUtils.GetCodePath & resourceFolder)
                Dim resFolder As String
                For Each resFolder In resExists
                    Dim index1 As Int32 = resFolder.LastIndexOf("\")
                    If index1 < 0 Then
                        index1 = 0
                    End If
                    Dim index2 As Int32 = oldCulture.LastIndexOf("\")
                    If index2 < 0 Then
                        index2 = 0
                    End If
                    ' Both substrings keep the leading backslash, so "\de" from the application's
                    ' Bin is compared with "\de" from the source tree. Both sides are lower-cased
                    ' first, so "\DE" and "\de" match.
                    If (BaseClasses.Utils.StringUtils.InvariantLCase(resFolder.Substring(index1)) = BaseClasses.Utils.StringUtils.InvariantLCase(oldCulture.Substring(index2))) Then
                        newCultures.Add(oldCulture)
                    End If
                Next
            Next

            ' Prefers the folder named by ExtendedName. When no DLL exists there, it falls back to
            ' the two-letter ISO language name, e.g. "pt" for pt-BR.
            defaultFilename = newCulture.ExtendedName
            localizedFilename = SharedUtils.GetCodePath() & resourceFolder & defaultFilename & "\" & resourceFilename
            If Not File.Exists(localizedFilename) Then
                defaultFilename = newCulture.Culture.TwoLetterISOLanguageName
                localizedFilename = SharedUtils.GetCodePath() & resourceFolder & defaultFilename & "\" & resourceFilename
            End If

            ' A missing destination folder is created and receives a copy of the DLL. An existing
            ' folder is left untouched, including any DLL in it, and is taken off the candidates
            ' so it is not deleted below. Remove matches by exact string, so this path must have
            ' the same form as the one Directory.GetDirectories returned.
            If File.Exists(localizedFilename) Then
                Dim newFolder As Object = SharedUtils.GetApplicationPath(resourceFolderPath, "", "") & "\" & defaultFilename
                If Not Directory.Exists(newFolder) Then
                    If Directory.CreateDirectory(newFolder).Exists Then
                        File.Copy(localizedFilename, newFolder & "\" & resourceFilename, False)
                    End If
                Else
                    newCultures.Remove(newFolder)
                End If
            End If

            'LETS HANDLE SpeecialCases Now
            Dim index As Int32 = 0
            ' With the one row present, a chosen folder of "zh" also brings the zh-CHT DLL into
            ' Bin\zh-CHT when the source has it. Unlike the main copy, an existing folder here
            ' still receives the DLL if it lacks one, and is kept. If no source DLL was found,
            ' defaultFilename is the two-letter name, so the row can still match.
            Do While index <= specialCases.GetUpperBound(0)
                If specialCases(index, 0) = defaultFilename Then
                    localizedFilename = SharedUtils.GetCodePath() & resourceFolder & specialCases(index, 1) & "\" & resourceFilename
                    If File.Exists(localizedFilename) Then
                        Dim newFolder As Object = SharedUtils.GetApplicationPath(resourceFolderPath, "", "") & "\" & specialCases(index, 1)
                        If Not Directory.Exists(newFolder) Then
                            If Directory.CreateDirectory(newFolder).Exists Then
                                File.Copy(localizedFilename, newFolder & "\" & resourceFilename, False)
                            End If
                        Else
                            If Not (File.Exists(newFolder & "\" & resourceFilename)) Then
                                File.Copy(localizedFilename, newFolder & "\" & resourceFilename, False)
                            End If
                            newCultures.Remove(newFolder)
                        End If
                    End If
                End If
                index = index + 1
            Loop

            Try
                ' Each remaining candidate is a culture folder no longer in use. Its
                ' AjaxControlToolkit DLL is offered for deletion, and the folder itself is removed
                ' once empty. Any other file keeps the folder in place.
                For Each obsFolder As String In newCultures
                    'Lets us delete the files also
                    Dim filesInFolder As String() = Directory.GetFiles(obsFolder)
                    Dim filename As String
                    For Each filename In filesInFolder
                        If StringUtils.InvariantLCase(filename).EndsWith(StringUtils.InvariantLCase(AjaxControlToolkitResourceDLL)) Then
                            'If yes then only
                            Dim result As DialogResult = PageUtils.DeleteFileConditionallyWithCancel(filename, False, True)
                            ' Cancel ends the whole method at once. The remaining folders stay as
                            ' they are, and no message is shown.
                            If (result = DialogResult.Cancel) Then
                                Exit Sub
                            End If
                        End If
                    Next
                    'Now lets see if the Folder is empty
                    filesInFolder = Directory.GetFiles(obsFolder)
                    If filesInFolder.Length = 0 Then
                        Directory.Delete(obsFolder)
                    End If
                Next
            Catch ex As Exception
                ' Any file-system error during pruning lands here. The user is then told which
                ' folders and DLLs are no longer used, instead of the removal finishing.
                Dim unusedFiles As String = ""
                For Each c As String In newCultures
                    unusedFiles = unusedFiles & c & "\AjaxControlToolkit.resources.dll" & vbCrLf
                Next

                MessageBox.Show("Your application's languages selection has been changed. The following folders and files are no longer used:" & vbCrLf & System.Environment.NewLine & unusedFiles & System.Environment.NewLine & "You may delete them if necessary.", "Languages Changed", MessageBoxButtons.OK, MessageBoxIcon.Information)

            End Try
            ' The .resx handling below does not apply to the DLL, so this branch ends here.
            Exit Sub
        End If

        ' The destination is <applicationName>.<culture name>.resx in the destination folder, e.g.
        ' BaseClasses.pt-BR.resx.
        localizedFilename = applicationName & "." & newCulture.Culture.Name & ".resx"
        Dim resourceFilePath As String = SharedUtils.GetApplicationPath(resourceFolderPath, localizedFilename, "")
        defaultResxFName = ""
        defaultFilename = applicationName & ".resx"
        Dim defaultFilePath As String = SharedUtils.GetApplicationPath(resourceFolderPath, defaultFilename, "")

        ' An empty string means no candidate exists. Then no resx is copied, and only the report
        ' defaults below are refreshed.
        defaultResxFName = FindDefaultResxFile(newCulture, resourceFilename, resourceFolder)

        If defaultResxFName.Length > 0 Then
            PageUtils.IsWriteAllowedWithCancel(defaultResxFName, False, False, "saved")
            ' An existing culture resx is never overwritten, so edits made to it survive selecting
            ' the same culture again.
            If Not File.Exists(resourceFilePath) Then
                File.Copy(defaultResxFName, resourceFilePath)
                SetFileAttributeIfPossible(resourceFilePath)
                ' Cancel also skips the report-default copies below. Yes replaces the neutral
                ' <applicationName>.resx with the same source file, so the neutral file then
                ' carries the selected culture's strings. Any other answer leaves it alone.
                Select Case PageUtils.IsWriteAllowedWithCancel(defaultFilePath, False, True, "modified")
                    Case DialogResult.Cancel
                        Exit Sub
                    Case DialogResult.Yes
                        If File.Exists(defaultFilePath) Then
                            File.Delete(defaultFilePath)
                        End If
                        File.Copy(defaultResxFName, defaultFilePath)
                        SetFileAttributeIfPossible(defaultFilePath)
                    Case Else
                        'Do nothing for now.
                End Select
            End If
        End If

        ' Report defaults are copied for newCulture.
        AppWizardUtils.CopyCulturalReportDefaultsFiles(newCulture.Culture.Name, False, True)
        AppWizardUtils.CopyCulturalWordReportDefaultsFiles(newCulture.Culture.Name, False, True)

        Dim objTreeView As DesignerTreeView = MainForm.Instance.objTreeView

    End Sub

    ''' <summary>
    ''' Multi-language form of UpdateCultureFile. newCulture is handled as the main language, every
    ''' entry of selectedLanguages as an additional one, and files for languages outside that set
    ''' are offered for deletion. Here the resx destination is always App_GlobalResources, whatever
    ''' the framework version.
    ''' </summary>
    Friend Shared Sub UpdateMultipleCultureFiles(ByVal filetype As String, ByVal newCulture As ResourceObj, ByVal selectedLanguages As ArrayList, ByVal resourceManager As ResxManager)
        Dim resourceFolder As String
        Dim resourceFilename As String
        Dim resourceFolderPath As String
        Dim defaultFilename As String
        Dim localizedFilename As String
        'lets add the new default resx also for MultiCulture
        Dim defaultResxFName As String = Nothing
        Dim applicationName As String
        Select Case filetype
            Case "BaseClasses"
                resourceFolder = "\BaseClasses\Bin"
                resourceFilename = "BaseClasses"
                resourceFolderPath = "App_GlobalResources"
                applicationName = "BaseClasses"
            Case "Application"
                resourceFolder = "\ProjectTemplates\Resources"
                resourceFilename = "ProjectTemplate"
                applicationName = ApplicationFunctions.GetApplicationName()
                resourceFolderPath = "App_GlobalResources"
            Case "AjaxControlToolkit"
                resourceFolder = "\ProjectTemplates\CultureSpecific\"
                resourceFilename = AjaxControlToolkitResourceDLL
                resourceFolderPath = "Bin"
                defaultResxFName = AjaxControlToolkitResourceDLL
            Case Else
                Throw New Exception(filetype & " is not a valid Resource file type.")
        End Select
        Dim currentcultureStr As String = CType(SessionState.Item("DesignerUICulture"), String)

        Dim resourceAuthor As String = newCulture.GetAuthor()

        If resourceAuthor <> "" Then
            resourceAuthor = "." & resourceAuthor
        End If

        If filetype = "AjaxControlToolkit" Then
            'if framework is currently 4.0 resource file should be picked from 4.0 folder
            If AppInfoSettings.Current.GetFrameworkFromString = DesignerSettings.WhichFrameworkVersion.v4_5 Then
                resourceFolder = resourceFolder & "vs2012\Bin\"
            ElseIf AppInfoSettings.Current.GetFrameworkFromString = DesignerSettings.WhichFrameworkVersion.v4_0 Then
                resourceFolder = resourceFolder & "vs2010\Bin\"
            ElseIf AppInfoSettings.Current.GetFrameworkFromString = DesignerSettings.WhichFrameworkVersion.v3_5 Then
                resourceFolder = resourceFolder & "vs2008\Bin\"
            Else
                resourceFolder = resourceFolder & "vs2005\Bin\"
            End If

            Dim oldCultures As String()
            oldCultures = Directory.GetDirectories(SharedUtils.GetApplicationPath(resourceFolderPath, "", ""))
            Dim newCultures As New ArrayList

            Dim oldCulture As String
            For Each oldCulture In oldCultures
                Dim resExists As String() = Directory.GetDirectories(SharedUtils.GetCodePath & resourceFolder)
                Dim resFolder As String
                For Each resFolder In resExists
                    Dim index1 As Int32 = resFolder.LastIndexOf("\")
                    If index1 < 0 Then
                        index1 = 0
                    End If
                    Dim index2 As Int32 = oldCulture.LastIndexOf("\")
                    If index2 < 0 Then
                        index2 = 0
                    End If
                    If (StringUtils.InvariantLCase(resFolder.Substring(index1)) = StringUtils.InvariantLCase(oldCulture.Substring(index2))) Then
                        newCultures.Add(oldCulture)
                    End If
                Next
            Next

            Dim langKey As ResourceObj
            ' Each selected language follows the same folder choice and copy rules as the
            ' single-culture method. newCulture is not part of this loop, so its DLL folder is
            ' kept only if it is also in selectedLanguages.
            For Each langKey In selectedLanguages
                defaultFilename = langKey.ExtendedName
                localizedFilename = SharedUtils.GetCodePath() & resourceFolder & defaultFilename & "\" & resourceFilename
                If Not File.Exists(localizedFilename) Then
                    defaultFilename = langKey.Culture.TwoLetterISOLanguageName
                    localizedFilename = SharedUtils.GetCodePath() & resourceFolder & defaultFilename & "\" & resourceFilename
                End If
                If File.Exists(localizedFilename) Then
                    Dim newFolder As Object = SharedUtils.GetApplicationPath(resourceFolderPath, "", "") & "\" & defaultFilename
                    If Not Directory.Exists(newFolder) Then
                        If Directory.CreateDirectory(newFolder).Exists Then
                            File.Copy(localizedFilename, newFolder & "\" & resourceFilename, False)
                        End If
                    Else
                        newCultures.Remove(newFolder)
                    End If
                End If

                'LETS HANDLE SpeecialCases Now
                Dim index As Int32 = 0
                Do While index <= specialCases.GetUpperBound(0)
                    If specialCases(index, 0) = defaultFilename Then
                        localizedFilename = SharedUtils.GetCodePath() & resourceFolder & specialCases(index, 1) & "\" & resourceFilename
                        If File.Exists(localizedFilename) Then
                            Dim newFolder As Object = SharedUtils.GetApplicationPath(resourceFolderPath, "", "") & "\" & specialCases(index, 1)
                            If Not Directory.Exists(newFolder) Then
                                If Directory.CreateDirectory(newFolder).Exists Then
                                    File.Copy(localizedFilename, newFolder & "\" & resourceFilename, False)
                                End If
                            Else
                                If Not (File.Exists(newFolder & "\" & resourceFilename)) Then
                                    File.Copy(localizedFilename, newFolder & "\" & resourceFilename, False)
                                End If
                                newCultures.Remove(newFolder)
                            End If
                        End If
                    End If
                    index = index + 1
                Loop
            Next

            ' Both Cancel and a No answer lead into the Catch. Cancel throws at once and stops
            ' pruning. No sets bFoundExisting, and the throw after the loop then still shows the
            ' message.
            Try
                Dim bFoundExisting As Boolean = False
                For Each obsFolder As String In newCultures
                    'Lets us delete the files also
                    Dim filesInFolder As String() = Directory.GetFiles(obsFolder)
                    Dim filename As String
                    For Each filename In filesInFolder
                        If StringUtils.InvariantLCase(filename).EndsWith(StringUtils.InvariantLCase(AjaxControlToolkitResourceDLL)) Then
                            'If yes then only
                            Dim result As DialogResult = PageUtils.DeleteFileConditionallyWithCancel(filename, False, True)
                            Select Case result
                                Case DialogResult.Cancel
                                    'Then throw the exception
                                    Throw New Exception()
                                Case DialogResult.No
                                    bFoundExisting = True
                                Case Else
                                    'Move on
                            End Select
                        End If
                    Next
                    'Now lets see if the Folder is empty
                    filesInFolder = Directory.GetFiles(obsFolder)
                    If filesInFolder.Length = 0 Then
                        Directory.Delete(obsFolder)
                    End If

                Next
                If bFoundExisting = True Then
                    Throw New Exception()
                End If
            Catch ex As Exception
                Dim unusedFiles As String = ""
                For Each c As String In newCultures
                    ' Only folders that still exist are listed, so folders deleted in the loop
                    ' above drop out of the message.
                    If Directory.Exists(c) = True Then
                        unusedFiles = unusedFiles & c & "\AjaxControlToolkit.resources.dll" & vbCrLf
                    End If

                Next
                MessageBox.Show("Language settings have been changed. The following folders and files are no longer used:" & vbCrLf & unusedFiles & "You may delete them if necessary.", "Languages changed", MessageBoxButtons.OK, MessageBoxIcon.Information)

            End Try
            Exit Sub
        End If

        ' newCulture's destination path is recorded first in currentLanguages, which collects
        ' every resx path to keep.
        localizedFilename = applicationName & "." & newCulture.Culture.Name & ".resx"
        Dim resourceFilePath As String = SharedUtils.GetApplicationPath(resourceFolderPath, localizedFilename, "")
        Dim currentLanguages As ArrayList = New ArrayList()
        currentLanguages.Add(resourceFilePath)

        defaultResxFName = ""

        defaultFilename = applicationName & ".resx"
        Dim defaultFilePath As String = SharedUtils.GetApplicationPath(resourceFolderPath, defaultFilename, "")

        defaultResxFName = FindDefaultResxFile(newCulture, resourceFilename, resourceFolder)

        If defaultResxFName.Length > 0 Then
            PageUtils.IsWriteAllowed(defaultResxFName, False, False, "saved", False)
            ' Only the main language may replace the neutral <applicationName>.resx, and only
            ' after a prompt. The other languages below never touch it.
            If Not File.Exists(resourceFilePath) Then
                File.Copy(defaultResxFName, resourceFilePath)
                Select Case PageUtils.IsWriteAllowedWithCancel(defaultFilePath, False, True, "modified")
                    Case DialogResult.Cancel
                        Exit Sub
                    Case DialogResult.Yes
                        If File.Exists(defaultFilePath) Then
                            File.Delete(defaultFilePath)
                        End If
                        File.Copy(defaultResxFName, defaultFilePath)
                        SetFileAttributeIfPossible(defaultFilePath)
                    Case Else
                        'Do nothing for now.
                End Select
            End If
        End If

        Dim foundExisting As Boolean = False
        ' Languages with the same culture name as newCulture, compared case-insensitively, are
        ' skipped because the main language was handled above. Each other language gets its resx
        ' copied only if the file does not exist yet, with no prompt. Its path joins the keep list
        ' even when no source file was found.
        For Each currKey As ResourceObj In selectedLanguages
            If StringUtils.InvariantLCase(currKey.Culture.Name) <> StringUtils.InvariantLCase(newCulture.Culture.Name) Then
                Dim investigatorId As String = ""
                If StringUtils.InvariantLCase(currKey.GetAuthor().Trim()) = "" Then
                    investigatorId = currKey.AuthorId.Trim()
                Else
                    investigatorId = currKey.GetAuthor().Trim()
                End If

                Dim replaceLanguageFile As Boolean = True
                defaultResxFName = FindDefaultResxFile(currKey, resourceFilename, resourceFolder)
                localizedFilename = applicationName & "." & currKey.Culture.Name & ".resx"
                resourceFilePath = SharedUtils.GetApplicationPath(resourceFolderPath, localizedFilename, "")
                currentLanguages.Add(resourceFilePath)
                If defaultResxFName.Length > 0 Then
                    If Not File.Exists(resourceFilePath) Then
                        File.Copy(defaultResxFName, resourceFilePath)
                        SetFileAttributeIfPossible(resourceFilePath)
                    End If
                End If
            End If
        Next

        ' Any <applicationName>.*.resx in the destination that is not in currentLanguages is
        ' offered for deletion. With pt-BR and de-DE kept, an existing <App>.fr-FR.resx would be
        ' offered. Contains compares strings exactly, so paths from GetApplicationPath must match
        ' the form Directory.GetFiles returns.
        If currentLanguages.Count > 0 Then
            'Lets find all resx files in Folder and delete all files not in the Collection
            Dim resourcesFolder As String = SharedUtils.GetApplicationDirectory() + "\" + resourceFolderPath
            Dim resxFiles As String() = Directory.GetFiles(resourcesFolder, applicationName + ".*.resx")
            For Each resxFile As String In resxFiles
                If Not currentLanguages.Contains(resxFile) Then
                    Dim result As DialogResult = PageUtils.DeleteFileConditionallyWithCancel(resxFile, False, True)
                    ' Cancel stops at this file, leaving the rest in place and skipping the
                    ' report-default copies below.
                    If result = DialogResult.Cancel Then
                        Exit Sub
                    End If
                End If
            Next
        End If

        ' Report defaults are refreshed for every selected language and then for newCulture.
        For Each selKey As ResourceObj In selectedLanguages
            AppWizardUtils.CopyCulturalReportDefaultsFiles(selKey.Culture.Name, False, True)
            AppWizardUtils.CopyCulturalWordReportDefaultsFiles(selKey.Culture.Name, False, True)
        Next


        AppWizardUtils.CopyCulturalReportDefaultsFiles(newCulture.Culture.Name, False, True)
        AppWizardUtils.CopyCulturalWordReportDefaultsFiles(newCulture.Culture.Name, False, True)

    End Sub

    ''' <summary>
    ''' Chooses the source .resx for a culture by trying progressively looser names in sourcefolders
    ''' under the code path, stopping at the first hit. For stem "ProjectTemplate", culture pt-BR
    ''' and author suffix "abc", the order is: ProjectTemplate.pt-BR.abc.resx,
    ''' ProjectTemplate.pt.abc.resx, ProjectTemplate.pt-BR.resx, ProjectTemplate.pt.resx, the first
    ''' ProjectTemplate.pt-BR.*.resx, the first ProjectTemplate.pt.*.resx, and finally
    ''' ProjectTemplate.resx. An empty string means nothing matched.
    ''' </summary>
    Friend Shared Function FindDefaultResxFile(ByVal newCulture As ResourceObj, ByVal sourcename As String, ByVal sourcefolders As String) As String
        'This function Will try  to find either or of  Resx from source,folders
        'and carry on with the culturally appropriate file.
        Dim resxSource As String
        Dim candidateFName As String
        Dim twoletterIsoLanguageName As String
        Dim defaultResxFName As String = ""
        Dim resxFoundFlag As Boolean = False
        Dim resxFilename As String

        Dim cultureAuthor As String = newCulture.GetAuthor()
        ' The author suffix comes from GetAuthor, or from AuthorId when that is empty. If both are
        ' empty, the two author-specific names are not tried.
        If cultureAuthor = "" Then cultureAuthor = newCulture.AuthorId
        ' Takes the ISO language code of the culture. "pt-BR" gives "pt", and a three-letter
        ' language such as "haw-US" gives "haw".
        twoletterIsoLanguageName = newCulture.Culture.TwoLetterISOLanguageName

        resxSource = SharedUtils.GetCodePath() & sourcefolders
        ' resxFilename keeps a leading backslash for building full paths. The wildcard searches
        ' strip it with Substring(1), because Directory.GetFiles takes the folder and the pattern
        ' separately.
        resxFilename = "\" & sourcename & "."

        If cultureAuthor <> "" Then
            candidateFName = resxSource & resxFilename & newCulture.Culture.Name & "." & cultureAuthor & ".resx"
            If File.Exists(candidateFName) Then
                defaultResxFName = candidateFName
                resxFoundFlag = True
            End If
            ' Look for the language file with the author name.
            If resxFoundFlag = False Then
                candidateFName = resxSource & resxFilename & twoletterIsoLanguageName & "." & cultureAuthor & ".resx"
                If File.Exists(candidateFName) Then
                    defaultResxFName = candidateFName
                    resxFoundFlag = True
                End If
            End If
        End If

        ' Look for the culture file sans author name.
        If resxFoundFlag = False Then
            candidateFName = resxSource & resxFilename & newCulture.Culture.Name & ".resx"
            If File.Exists(candidateFName) Then
                defaultResxFName = candidateFName
                resxFoundFlag = True
            End If
        End If
        ' Look for the default file sans author name.
        If resxFoundFlag = False Then
            candidateFName = resxSource & resxFilename & twoletterIsoLanguageName & ".resx"
            If File.Exists(candidateFName) Then
                defaultResxFName = candidateFName
                resxFoundFlag = True
            End If
        End If
        ' if it has an -authorID, use the first one you see in directory
        Dim tempfilename As String
        Dim resourceFiles As String()
        If resxFoundFlag = False Then
            tempfilename = resxFilename.Substring(1) & newCulture.Culture.Name & ".*.resx"
            resourceFiles = Directory.GetFiles(resxSource, tempfilename)
            ' Directory.GetFiles does not guarantee an order, so when several variants match, the
            ' file taken as first depends on the file system.
            If resourceFiles.Length > 0 Then
                defaultResxFName = resourceFiles(0)
                resxFoundFlag = True
            End If
        End If
        ' For zh-CN only, files named with zh-CHS are tried before the generic zh.* search, so
        ' they win over other Chinese variants.
        If resxFoundFlag = False AndAlso newCulture.Culture.Name.ToUpperInvariant() = "ZH-CN" Then
            tempfilename = resxFilename.Substring(1) & twoletterIsoLanguageName & "-CHS.*.resx"
            resourceFiles = Directory.GetFiles(resxSource, tempfilename)
            If resourceFiles.Length > 0 Then
                defaultResxFName = resourceFiles(0)
                resxFoundFlag = True
            End If
        End If
        ' one more
        If resxFoundFlag = False Then
            tempfilename = resxFilename.Substring(1) & twoletterIsoLanguageName & ".*.resx"
            resourceFiles = Directory.GetFiles(resxSource, tempfilename)
            If resourceFiles.Length > 0 Then
                defaultResxFName = resourceFiles(0)
                resxFoundFlag = True
            End If
        End If

        ' Any culture whose language is zh falls back to zh-CHT files as the last culture-specific
        ' attempt.
        If resxFoundFlag = False AndAlso twoletterIsoLanguageName.ToUpperInvariant() = "ZH" Then
            tempfilename = resxFilename.Substring(1) & twoletterIsoLanguageName & "-CHT.*.resx"
            resourceFiles = Directory.GetFiles(resxSource, tempfilename)
            If resourceFiles.Length > 0 Then
                defaultResxFName = resourceFiles(0)
                resxFoundFlag = True
            End If
        End If

        ' If no culture file was found, look for the default file for sourcename.
        If resxFoundFlag = False Then
            ' resxFilename already ends with ".", so this builds "\<stem>.resx", the
            ' culture-neutral source.
            candidateFName = resxSource & resxFilename & "resx"
            If File.Exists(candidateFName) Then
                defaultResxFName = candidateFName
                resxFoundFlag = True
            End If
        End If

        Return (defaultResxFName)
    End Function

    ''' <summary>
    ''' When the user selects a new culture, copy specific Resx file and DefaultProjectTemplate.Resx file to the Bin directory.
    ''' These are supported baseclasses culture files.
    ''' </summary>
    ''' <remarks>
    ''' If App Language = BLANK, then look for the default files sans cultural. 
    ''' If not, then look for the files specific to culture
    ''' </remarks>
    Friend Shared Sub SetCurrentCulture(ByVal newCulture As ResourceObj, ByVal newUICulture As ResourceObj)
        ' All three updates use newUICulture and run in the order Application, BaseClasses,
        ' AjaxControlToolkit. A Cancel inside one ends only that call. An exception from one stops
        ' the ones after it.
        UpdateCultureFile("Application", newUICulture)
        UpdateCultureFile("BaseClasses", newUICulture)
        UpdateCultureFile("AjaxControlToolkit", newUICulture)
    End Sub

    Friend Shared Sub SetMultipleCutlures(ByVal newCulture As ResourceObj, ByVal newUICulture As ResourceObj, ByVal selectedLanguages As ArrayList, ByVal resourceManager As ResxManager)
        ' Runs the same three resource types in the same order, each with the full
        ' selectedLanguages list. DLL folders and resx files for languages outside the list are
        ' offered for deletion, so the list must name every language to keep.
        UpdateMultipleCultureFiles("Application", newUICulture, selectedLanguages, resourceManager)
        UpdateMultipleCultureFiles("BaseClasses", newUICulture, selectedLanguages, resourceManager)
        UpdateMultipleCultureFiles("AjaxControlToolkit", newUICulture, selectedLanguages, resourceManager)
    End Sub

#End Region

    ''' <summary>
    ''' Each member has an explicit value, so reordering or inserting members does not change the
    ''' numbers of existing ones.
    ''' </summary>
    <Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
    Friend Enum ResxUpdateStatus As Integer
        MasterNotExisting = 0
        CreatedAppFromMaster = 1
        MasterToAppCopyFailed = 2
        MasterToAppCopySucceeded = 3
        MasterToAppCopyNotNecessary = 4
    End Enum

End Class

End Namespace
