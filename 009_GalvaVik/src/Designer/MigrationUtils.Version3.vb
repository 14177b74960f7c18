' Carries an application's files forward to the 3.0 layout, as one part of the partial migration
' class. Migrate_3_0 runs only when the recorded application version is below 3.0.0. It first
' sends each path collected by GetMigratableFileNames through CleanupGeneratedClasses and
' VerifyAndFixControlNames. It then runs application-wide steps: old scripts are set aside, fresh
' template files are copied in, menu and default page markup are patched, and the project file is
' pruned. Most copied code and markup files pass through ReplaceProjectTemplate, which swaps
' placeholder tokens for the application's namespace and name, and the shared state is the
' application root in _appPath plus the code language from settings, which picks each file's
' extension.
Imports System.IO
Imports System.Management
Imports BaseClasses.Utils
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.ImlParser

Namespace Designer
Partial Class MigrationUtils

#Region "3.0 Migration"
    ''' <summary>
    ''' Strips every event binding whose producer belongs to the given button, both from the
    ''' component definition's own bindings and from each control in controlsWithEvents. It returns
    ''' the distinct consumers of the removed bindings. A producer matches only when it starts with
    ''' the button name followed by a dot, so for a button named SaveButton the binding
    ''' SaveButton.Click is removed while SaveButtonX.Click is kept. Both the prefix match and the
    ''' duplicate check are case-sensitive.
    ''' </summary>
    Private Function DeleteAllButtonEvents(ByVal button As ComponentAttributeGroup, _
                                            ByVal controlsWithEvents As ArrayList, _
                                            ByVal cbf As ComponentDefinition) As ArrayList

        ' Consumers are returned in the order their first removed binding was seen, with the
        ' definition's own bindings scanned before any control's bindings.
        Dim consumersToDelete As New ArrayList(25)
        ' Records the consumers already queued, so consumersToDelete stays free of duplicates when
        ' several bindings, in the definition or in different controls, feed the same consumer;
        ' only the keys matter.
        Dim deletedConumerHash As New Hashtable(25)
        Dim buttonName As String = button.GetAttribute("Name", Nothing)
        Dim caInTable As ComponentAttributeGroup = Nothing
        Dim producer As ComponentDefinitionTypes.ProducerConsumerPair = Nothing
        Dim consumer As ComponentDefinitionTypes.ProducerConsumerPair = Nothing

        ' cbf.getEventBindings()
        If cbf.GetEventBindingsForSelf IsNot Nothing Then
            ' Kept bindings are gathered into a new list and written back in one call, rather than
            ' being removed from the collection while it is being enumerated.
            Dim updatedCBFEvents As New ArrayList(10)
            For Each producer In cbf.GetEventBindingsForSelf()
                If producer.Producer.StartsWith(buttonName & ".", StringComparison.InvariantCulture) = False Then
                    updatedCBFEvents.Add(producer)
                Else
                    ' consumer
                    If deletedConumerHash.Contains(producer.Consumer) = False Then
                        deletedConumerHash.Add(producer.Consumer, "")
                        consumersToDelete.Add(producer.Consumer)
                    End If
                End If
            Next
            ' Replaces the definition's bindings with the survivors; when nothing matched, the
            ' same bindings are written back unchanged.
            cbf.setEventBindingsInSelf(updatedCBFEvents)
        End If

        ' cbf.control.eventBindings
        For Each caInTable In controlsWithEvents
            ' Controls whose bindings are Nothing are skipped and left untouched.
            If caInTable.eventBindings IsNot Nothing Then

                Dim updatedControlEvents As New ArrayList(10)
                ' The same prefix test and consumer bookkeeping as above, applied to this
                ' control's bindings, so a consumer already queued from the definition is not
                ' added again.
                For Each consumer In caInTable.GetAllEventBindings()
                    If consumer.Producer.StartsWith(buttonName & ".", StringComparison.InvariantCulture) = False Then
                        updatedControlEvents.Add(consumer)
                    Else
                        ' consumer
                        If deletedConumerHash.Contains(consumer.Consumer) = False Then
                            deletedConumerHash.Add(consumer.Consumer, "")
                            consumersToDelete.Add(consumer.Consumer)
                        End If
                    End If
                Next
                ' The surviving pairs are converted back into the generated binding type, copying
                ' only Producer and Consumer, because the control stores its bindings as an array
                ' of that type. If every binding matched, the control ends up with an empty array
                ' rather than Nothing.
                caInTable.eventBindings = updatedControlEvents.Cast(Of Cdf.ComponentDefinitionTypes.ProducerConsumerPair)().Select(Function(pair) New Cdf.Generated.EventBindingType With {.Producer = pair.Producer, .Consumer = pair.Consumer}).ToArray()
            End If
        Next

        ' Only the consumer names are returned; the consumers themselves are not removed here.
        Return consumersToDelete
    End Function

    Private Sub Migrate_3_0()

        ' Version gate: an application recorded at 2.5 runs the migration, while one at 3.0.0 or
        ' later returns at once, so a second run does not repeat the renames and copies.
        Dim newVersion As New Version(3, 0, 0)
        If Not (_appVersion < newVersion) Then
            ' already migrated.
            Return
        End If

        Dim appFiles As New ArrayList(100)
        ' Fills appFiles with the paths to migrate; any entry without an extension is ignored by
        ' both per-file steps below.
        GetMigratableFileNames(appFiles)
        Dim filePath As String
        For Each filePath In appFiles
            ' Per-file work finishes before the application-wide steps, so old generated classes
            ' are already renamed or deleted, and control names fixed, before any template files
            ' are copied in.
            CleanupGeneratedClasses(filePath)
            VerifyAndFixControlNames(filePath)
        Next

        CleanupJavaSciptFiles()

        CopyNewApplicatonBaseClasses()
        CopyNewPaginationLayout()
        CopyNewLargeListSelector()
        CopyNewDateSelector()
        CopyNewSignInControl()
        CopyExportFieldValue()
        CopyNewGlobalFile()
        FixHighlightedMenuItem()
        FixDefaultAspx()
        ' Runs after all renames, deletions and copies above, so the references it checks reflect
        ' the final set of files.
        RemoveInvalidReferencesInProjectFile()

    End Sub

    ''' <summary>
    ''' Retires classes from an older generator for one path: a .safe class is renamed by appending
    ''' .back, and a .gen class is deleted. For example, with VB, Orders.safe.aspx.vb becomes
    ''' Orders.safe.aspx.vb.back, while Orders.gen.aspx.vb is removed.
    ''' </summary>
    Private Sub CleanupGeneratedClasses(ByVal filePath As String)

        ' skip folders
        If System.IO.Path.HasExtension(filePath) = False Then
            Return
        End If

        ' Any code language other than VB falls back to the cs extension.
        Dim languageExt As String = "cs"
        Dim codeLangauge As CodeLanguage = _
            AppInfoSettings.Current.GetCodeLanguageFromString()
        If codeLangauge = CodeLanguage.VB Then
            languageExt = "vb"
        End If

        ' rename .safe.aspx.vb or .safe.cs to .back
        ' We shouldn't have migrated from a version earlier than V2.x. Never-mind.
        Dim safeAspxClass As String = ".safe.aspx." + languageExt
        Dim safeAscxClass As String = ".safe.ascx." + languageExt
        Dim safeClass As String = ".safe." + languageExt
        ' The suffix tests compare invariant upper-cased strings, so Orders.SAFE.aspx.VB also
        ' matches.
        If StringUtils.InvariantUCase(filePath).EndsWith(StringUtils.InvariantUCase(safeAspxClass)) _
             OrElse StringUtils.InvariantUCase(filePath).EndsWith(StringUtils.InvariantUCase(safeAscxClass)) _
             OrElse StringUtils.InvariantUCase(filePath).EndsWith(StringUtils.InvariantUCase(safeClass)) Then
            Dim newName As String
            newName = filePath & ".back"
            ' After the rename, the path ends in .back instead of the code extension, so a later
            ' pass over the same file no longer matches it.
            MoveFile(filePath, newName)
            ShowRenamedMessage(filePath, newName)
        End If

        ' delete .gen.aspx.vb or .gen.cs file
        Dim genAspxClass As String = ".gen.aspx." + languageExt
        Dim genAscxClass As String = ".gen.ascx." + languageExt
        Dim genClass As String = ".gen." + languageExt
        ' The .gen and .safe suffixes never overlap, so a single path is either renamed or
        ' deleted, never both.
        If StringUtils.InvariantUCase(filePath).EndsWith(StringUtils.InvariantUCase(genAspxClass)) _
             OrElse StringUtils.InvariantUCase(filePath).EndsWith(StringUtils.InvariantUCase(genAscxClass)) _
             OrElse StringUtils.InvariantUCase(filePath).EndsWith(StringUtils.InvariantUCase(genClass)) Then
            DeleteFile(filePath, True)
            ShowDeletedMessage(filePath)
        End If
    End Sub

    ' Xml can contain wrong case for control names. Make sure that control name spelling
    ' matched with the case in the html file. Event producer names must also match 
    ' because match is case sensitive. 
    ' (Probably would have been easier if we had a hashtable
    ' to find control-events for a control instead of searching the xml for it.)
    Private Sub VerifyAndFixControlNames(ByVal filePath As String)
        ' Paths without an extension are ignored here as well.
        If Path.HasExtension(filePath) = False Then
            Return
        End If
        ' Only .html files are processed, compared case-insensitively. Each needs a sibling .xml
        ' with the same base name, for example C:\App\Orders.html pairs with C:\App\Orders.xml;
        ' otherwise nothing changes.
        If StringUtils.InvariantUCase(Path.GetExtension(filePath)).Equals(StringUtils.InvariantUCase(".html")) = False Then
            Return
        End If
        ' The xml path is built from the html file's folder and base name with a backslash
        ' separator.
        Dim xmlPath As String = Path.GetDirectoryName(filePath) + "\" + Path.GetFileNameWithoutExtension(filePath) + ".xml"
        If File.Exists(xmlPath) = False Then
            Return
        End If

        ' These flags record which of the two files changed, so the xml write and the change
        ' messages happen on whichever exit path is taken below.
        Dim savedRenamedFilesInfo As Boolean = False
        Dim changeInXml As Boolean = False
        ' All xml edits accumulate in sb and are written once at the end. savedXml keeps the text
        ' as read from disk, and the type checks and the rename search later use that text.
        Dim savedXml As String = CommonUtils.ReadTextFile(xmlPath)
        Dim sb As New System.Text.StringBuilder(savedXml)
        ' The Producer/Consumer could also be control name or Template name. Need to replace control references
        If savedXml.IndexOf(">V_", StringComparison.InvariantCulture) >= 0 OrElse _
            savedXml.IndexOf(".V_", StringComparison.InvariantCulture) >= 0 OrElse _
            savedXml.IndexOf(">P_", StringComparison.InvariantCulture) >= 0 OrElse _
            savedXml.IndexOf(".P_", StringComparison.InvariantCulture) >= 0 OrElse _
            savedXml.IndexOf(",V_", StringComparison.InvariantCulture) >= 0 OrElse _
            savedXml.IndexOf(",P_", StringComparison.InvariantCulture) >= 0 Then
            sb.Replace(">V_", ">")
            sb.Replace(".V_", ".")
            sb.Replace(">P_", ">")
            sb.Replace(".P_", ".")
            sb.Replace(",V_", ",")    ' for group-enable
            sb.Replace(",P_", ",")    ' for group-enable
            changeInXml = True
        End If

        ' also fix the .html file to remove the V_ prefix
        Dim savedRdsInfo As String = CommonUtils.ReadTextFile(filePath)
        ' A quoted value such as "V_Save" becomes "Save", and a V_ name after a colon loses its
        ' prefix too. The html is written straight away, before the parse below re-reads it from
        ' disk.
        Dim rdsSB As New System.Text.StringBuilder(savedRdsInfo)
        If savedRdsInfo.IndexOf("""V_", StringComparison.InvariantCulture) >= 0 OrElse _
            savedRdsInfo.IndexOf(":V_", StringComparison.InvariantCulture) >= 0 Then
            rdsSB.Replace("""V_", """")
            rdsSB.Replace(":V_", ":")
            WriteFile(filePath, rdsSB.ToString, False)
            savedRenamedFilesInfo = True
        End If

        ' exclude Shared files as they don't have PanelBinder code
        If filePath.IndexOf("\Shared\", StringComparison.InvariantCulture) < 0 AndAlso _
            IsType("Footer", savedXml) = False AndAlso _
            IsType("Header", savedXml) = False AndAlso _
            IsType("Menu", savedXml) = False Then
            ' get .html and .xml to verify the rest is correct (do we need to?)
            Dim genXmlRoot As Xml.XmlElement = Nothing   ' XmlElement
            ' This branch runs only for files outside any \Shared\ folder whose xml IsType does
            ' not report as Footer, Header or Menu. All other files skip the rename pass and only
            ' get the prefix changes saved in the Else branch.
            Dim elements() As Xml.XmlElement = Nothing   ' XmlElement array
            Dim gXmlElement As Xml.XmlElement ' XmlElement

            ' check if there is any duplicate name for the control
            Dim parser As FastImlParser = New FastImlParser()
            Dim elementList As ArrayList

            Dim nsms As Xml.XmlNamespaceManager          ' XmlNamespaceManager
            Dim action As String = Nothing

            Dim renamedGenObject As Hashtable
            Dim visitor As LanrodexXmlSerializer

            Dim dupName As String                    ' string
            Dim guinameSet As Hashtable
            Try
                ' guinameSet holds every name in upper case, so new names can be tested for
                ' clashes case-insensitively. elementList keeps only the elements that carry a
                ' non-blank GEN:NAME.
                guinameSet = New Hashtable(100)
                elementList = New ArrayList(100)
                Dim imlText As String = CommonUtils.ReadTextFile(filePath)
                ' Re-reading the file from disk means the parser sees the names with their V_
                ' prefixes already stripped. The parsed tree is then serialized to an XmlElement,
                ' so names can be read and set as attributes and written back as markup by the
                ' same serializer.
                Dim imlDoc As ImlParser.LanrodexRootElement = parser.Parse(imlText, ".html")
                visitor = New LanrodexXmlSerializer()
                genXmlRoot = CType(visitor.Visit(imlDoc), System.Xml.XmlElement)

                Dim ourNSURI As String
                ourNSURI = LanrodexXmlSerializer.NameSpaceUri
                ' Binds the ImlNameSpace prefix to the serializer's namespace URI in the tree's
                ' own name table, for the element lookup that follows.
                nsms = New Xml.XmlNamespaceManager(genXmlRoot.OwnerDocument.NameTable)
                nsms.AddNamespace(ImlNameSpace, ourNSURI)

                elements = GetAllElements(genXmlRoot, nsms)
                Dim element As Xml.XmlElement
                For Each element In elements
                    ' Elements with no name, or one made only of blanks, are neither counted nor
                    ' renamed.
                    Dim str As String = element.GetAttribute("GEN:NAME")
                    If str IsNot Nothing AndAlso str.Trim() <> "" Then
                        If Not guinameSet.Contains(StringUtils.InvariantUCase(str)) Then
                            guinameSet.Add(StringUtils.InvariantUCase(str), "")
                        End If
                        elementList.Add(element)
                    End If
                Next
                renamedGenObject = New Hashtable(100)
                ' Renaming pass. renamedGenObject maps an original name to its replacement under a
                ' case-sensitive key, so a second element with exactly the same name reuses the
                ' first replacement instead of getting a new number.
                For Each gXmlElement In elementList
                    dupName = gXmlElement.GetAttribute("GEN:NAME")
                    'For a name, check if its already renamed once
                    If (Not renamedGenObject.Contains(dupName)) Then
                        ' A reserved name gets a numeric suffix: the loop tries the final name
                        ' with 1, 2, 3 and so on until the candidate is neither reserved nor
                        ' already in guinameSet. If the final name is X and X1 is taken, X2 is
                        ' chosen and added to guinameSet, so no later rename can pick it.
                        If (ReservedWords.Instance.IsReserved(dupName)) Then
                            Dim i As Integer = 1
                            While True
                                action = ReservedWords.Instance.GetFinalName(dupName) & i.ToString()
                                ' append a number
                                If Not ReservedWords.Instance.IsReserved(action) AndAlso Not guinameSet.ContainsKey(StringUtils.InvariantUCase(action)) Then
                                    guinameSet.Add(StringUtils.InvariantUCase(action), "")
                                    Exit While
                                End If
                                i = i + 1
                            End While

                        Else
                            ' Names that are not reserved still pass through GetFinalName; the
                            ' result counts as a rename only when it differs by more than letter
                            ' case.
                            action = ReservedWords.Instance.GetFinalName(dupName)
                        End If
                        ' Case-only differences are not recorded, so such an element keeps its
                        ' original spelling and no xml rewrite is queued for it.
                        If StringUtils.InvariantUCase(action) <> StringUtils.InvariantUCase(dupName) Then
                            renamedGenObject.Add(dupName, action)
                            gXmlElement.SetAttribute("GEN:NAME", action)    ' rename to the new name
                        End If
                    Else
                        ' Later elements with a name that was already renamed take the stored
                        ' replacement directly, without the reserved-word check.
                        gXmlElement.SetAttribute("GEN:NAME", CStr(renamedGenObject(dupName)))
                    End If
                Next

                ' The html is regenerated from the edited tree and written before the xml edits
                ' are saved, so an exception after this point leaves the html updated while the
                ' xml on disk is unchanged.
                If renamedGenObject.Count > 0 Then
                    Dim updatedIMLContents As String
                    updatedIMLContents = CType(visitor.GetImlDocument(genXmlRoot), String)
                    WriteFile(filePath, updatedIMLContents, False)
                    ' At this point, the .html file is updated but not the .xml file
                    savedRenamedFilesInfo = True
                    ' also update the name in the xml

                    For Each strKey As String In renamedGenObject.Keys
                        Dim oldName As String
                        oldName = strKey
                        Dim newName As String
                        newName = CType(renamedGenObject(strKey), String)

                        ' Rename "xyz" to "abc"
                        ' Name>xyz< or Name>xyz.
                        ' .xyz</Name
                        If savedXml.IndexOf(oldName, StringComparison.InvariantCulture) >= 0 Then
                            sb.Replace("Name>" + oldName + "<", "Name>" + newName + "<")
                            sb.Replace("Name>" + oldName + ".", "Name>" + newName + ".")
                            sb.Replace("." + oldName + "</Name", "." + newName + "</Name")

                            sb.Replace("Producer>" + oldName + "<", "Producer>" + newName + "<")
                            sb.Replace("Producer>" + oldName + ".", "Producer>" + newName + ".")
                            sb.Replace("." + oldName + "</Producer", "." + newName + "</Producer")

                            sb.Replace("Consumer>" + oldName + "<", "Consumer>" + newName + "<")
                            sb.Replace("Consumer>" + oldName + ".", "Consumer>" + newName + ".")
                            sb.Replace("." + oldName + "</Consumer", "." + newName + "</Consumer")

                            ' DropDownList
                            sb.Replace("Name>" + oldName + "FilterDropDownList", "Name>" + newName + "FilterDropDownList")
                            ' Companion controls whose names are built from the base name, such as
                            ' FooFilterTextBox, are renamed along with it; only their Name
                            ' elements are patched.
                            sb.Replace("Name>" + oldName + "FilterTextBox", "Name>" + newName + "FilterTextBox")
                            sb.Replace("Name>" + oldName + "TextBox", "Name>" + newName + "TextBox")
                            sb.Replace("Name>" + oldName + "RequiredFieldValidator", "Name>" + newName + "RequiredFieldValidator")

                            changeInXml = True
                        End If
                    Next
                End If
                ' Written once here, so the prefix stripping and the renames land in a single save
                ' of the xml.
                If changeInXml = True Then
                    WriteFile(xmlPath, sb.ToString, False)
                    ShowChangedMessage(xmlPath)
                End If

                ' The html change message covers both the prefix removal and the regenerated
                ' markup.
                If savedRenamedFilesInfo Then
                    ShowChangedMessage(filePath)
                End If
            Catch e As Exception
                StatusMessage.Show(StatusMessage.MessageLevel.InternalError, _
                                        "Failed to migrate " & filePath & _
                                        ". Error was " & e.Message, _
                                        StatusMessage.MessagePriority.Normal, False)
            End Try
            Return
        Else
            ' The same xml save and messages as in the rename branch, for files that skipped it.
            If changeInXml Then
                WriteFile(xmlPath, sb.ToString, False)
                ShowChangedMessage(xmlPath)
            End If

            If savedRenamedFilesInfo Then
                ShowChangedMessage(filePath)
            End If
            Return
        End If
    End Sub

    ''' <summary>
    ''' Moves two old root scripts aside with a .back suffix, then copies their replacements from
    ''' the project template folder into the application root, overwriting any copy already there.
    ''' Each file is handled only if its source exists.
    ''' </summary>
    Private Sub CleanupJavaSciptFiles()
        ' Rename GalvaVikWebUIValidation.js and GalvaVikWebForm.js in the root application to .back.
        Dim fileToDelete As String = _appPath + "\GalvaVikWebUIValidation.js"
        If File.Exists(fileToDelete) Then
            MoveFile(fileToDelete, fileToDelete + ".back")
            ShowRenamedMessage(fileToDelete, fileToDelete & ".back")
        End If

        fileToDelete = _appPath + "\GalvaVikWebForm.js"
        If File.Exists(fileToDelete) Then
            MoveFile(fileToDelete, fileToDelete + ".back")
            ShowRenamedMessage(fileToDelete, fileToDelete & ".back")
        End If

        Dim templatePath As String = Nothing

        ' The template scripts are copied as they are; no placeholder replacement is applied to
        ' them.
        templatePath = ApplicationFunctions.GetApplicationProjectTemplatePath() & "\ApplicationWebUIValidation.js"
        If File.Exists(templatePath) Then
            CopyFile(templatePath, _appPath & "\ApplicationWebUIValidation.js", True)
            ShowCopiedFileMessage(templatePath, _
                _appPath & "\ApplicationWebUIValidation.js")
        End If

        templatePath = ApplicationFunctions.GetApplicationProjectTemplatePath() & "\ApplicationWebForm.js"
        If File.Exists(templatePath) Then
            CopyFile(templatePath, _appPath & "\ApplicationWebForm.js", True)
            ShowCopiedFileMessage(templatePath, _
                _appPath & "\ApplicationWebForm.js")
        End If

    End Sub

    ''' <summary>
    ''' Recopies the four shared base classes from a template folder and fills their placeholders.
    ''' The template folder is chosen by the application's code language, while the extension copied
    ''' comes from the settings' language string. A language that is neither CSharp nor VB copies
    ''' nothing.
    ''' </summary>
    Private Sub CopyNewApplicatonBaseClasses()

        Dim appCodeLanguage As CodeLanguage = _
            ApplicationFunctions.GetApplicationCodeLanguage()
        ' A fixed template variant name is passed together with the language to pick the folder
        ' the base classes come from.
        Dim templatePath As String = CommonUtils.GetProjectTemplatePath(appCodeLanguage, "VS2003")

        Dim templateBaseAppPage As String = templatePath & "\Shared\BaseApplicationPage."
        Dim appPageBaseClass As String = _appPath & "\Shared\BaseApplicationPage."

        Dim templateBaseAppRecordControl As String = templatePath & "\Shared\BaseApplicationRecordControl."
        Dim appBaseAppRecordControlClass As String = _appPath & "\Shared\BaseApplicationRecordControl."

        Dim templateBaseAppTableControl As String = templatePath & "\Shared\BaseApplicationTableControl."
        Dim appBaseAppTableControlClass As String = _appPath & "\Shared\BaseApplicationTableControl."

        Dim templateBaseAppUserControl As String = templatePath & "\Shared\BaseApplicationUserControl."
        Dim appBaseAppUserControlClass As String = _appPath & "\Shared\BaseApplicationUserControl."

        Dim codeLangauge As CodeLanguage = _
                    AppInfoSettings.Current.GetCodeLanguageFromString()
        If codeLangauge = CodeLanguage.CSharp Then
            ' copy templateBaseApplicationPage.cs file again to handle pagination
            FileCopy(templateBaseAppPage & "cs", appPageBaseClass & "cs")
            ShowCopiedFileMessage(templateBaseAppPage & "cs", _
                                  appPageBaseClass & "cs")
            ReplaceProjectTemplate(appPageBaseClass & "cs")

            ' copy templateBaseApplicationRecordControl.cs file again to handle pagination
            FileCopy(templateBaseAppRecordControl & "cs", appBaseAppRecordControlClass & "cs")
            ShowCopiedFileMessage(templateBaseAppRecordControl & "cs", _
                                  appBaseAppRecordControlClass & "cs")
            ReplaceProjectTemplate(appBaseAppRecordControlClass & "cs")

            ' copy templateBaseApplicationTableControl.cs file to handle pagination
            FileCopy(templateBaseAppTableControl & "cs", appBaseAppTableControlClass & "cs")
            ShowCopiedFileMessage(templateBaseAppTableControl & "cs", _
                                  appBaseAppTableControlClass & "cs")
            ReplaceProjectTemplate(appBaseAppTableControlClass & "cs")

            ' copy templateBaseApplicationUserControl.cs file to handle pagination
            FileCopy(templateBaseAppUserControl & "cs", appBaseAppUserControlClass & "cs")
            ShowCopiedFileMessage(templateBaseAppUserControl & "cs", _
                                  appBaseAppUserControlClass & "cs")
            ReplaceProjectTemplate(appBaseAppUserControlClass & "cs")

        ElseIf codeLangauge = CodeLanguage.VB Then
            ' copy templateBaseApplicationPage.vb file again to handle pagination
            FileCopy(templateBaseAppPage & "vb", appPageBaseClass & "vb")
            ShowCopiedFileMessage(templateBaseAppPage & "vb", _
                                  appPageBaseClass & "vb")
            ReplaceProjectTemplate(appPageBaseClass & "vb")

            ' copy templateBaseApplicationRecordControl.vb file again to handle pagination
            FileCopy(templateBaseAppRecordControl & "vb", appBaseAppRecordControlClass & "vb")
            ShowCopiedFileMessage(templateBaseAppRecordControl & "vb", _
                                  appBaseAppRecordControlClass & "vb")
            ReplaceProjectTemplate(appBaseAppRecordControlClass & "vb")

            ' copy templateBaseApplicationTableControl.vb file to handle pagination 
            FileCopy(templateBaseAppTableControl & "vb", appBaseAppTableControlClass & "vb")
            ShowCopiedFileMessage(templateBaseAppTableControl & "vb", _
                                  appBaseAppTableControlClass & "vb")
            ReplaceProjectTemplate(appBaseAppTableControlClass & "vb")

            ' copy templateBaseApplicationUserControl.vb file to handle pagination
            FileCopy(templateBaseAppUserControl & "vb", appBaseAppUserControlClass & "vb")
            ShowCopiedFileMessage(templateBaseAppUserControl & "vb", _
                                  appBaseAppUserControlClass & "vb")
            ReplaceProjectTemplate(appBaseAppUserControlClass & "vb")

        End If

    End Sub

    ''' <summary>
    ''' Fills template tokens in place in an existing file; a missing file is ignored.
    ''' </summary>
    Private Sub ReplaceProjectTemplate(ByVal filePath As String)
        If File.Exists(filePath) = False Then
            Return
        End If
        Dim savedrdsInfo As String = CommonUtils.ReadTextFile(filePath)
        Dim sbrds As New System.Text.StringBuilder(savedrdsInfo)

        Dim projectNamespace As String = ApplicationFunctions.GetApplicationNamespace()
        ' Braced tokens are replaced before bare ones. With namespace MyApp,
        ' {ProjectNamespace}.Data becomes MyApp.Data; running the bare replacement first would
        ' leave {MyApp}.Data with the braces still in place.
        sbrds.Replace("{ProjectNamespace}", projectNamespace)
        sbrds.Replace("ProjectNamespace", projectNamespace)

        Dim appName As String = ApplicationFunctions.GetApplicationName()
        ' The same braced-then-bare order applies to ProjectTemplate, with {IE_Compatibility}
        ' filled in between the two.
        sbrds.Replace("{ProjectTemplate}", appName)
        sbrds.Replace("{IE_Compatibility}", ApplicationFunctions.GetIECompatibilityString())
        sbrds.Replace("ProjectTemplate", appName)
        ' The file is rewritten even when no token was found.
        WriteFile(filePath, sbrds.ToString(), False)
    End Sub

    ''' <summary>
    ''' Installs the current theme's pagination markup, then extends the application's pagination
    ''' definition with a total-items paging compositor and a text compositor. The theme is read for
    ''' the large device size. If the theme has no pagination file, the step ends before the xml is
    ''' touched.
    ''' </summary>
    Private Sub CopyNewPaginationLayout()
        Dim theme As String = CStr(AppInfoSettings.Current.GetOptionValue("Theme", Nothing, Cdf.Constants.DeviceSizeEnum.Large))
        Dim shareFileOnDisk As String = SharedUtils.GetDesignThemesPath(theme, "\Shared\Pagination.html")
        If File.Exists(shareFileOnDisk) = False Then
            Return
        End If
        Dim shareTargetFile As String = _appPath & "\Shared\Pagination.html"
        CopyFile(shareFileOnDisk, shareTargetFile, True)
        ShowCopiedFileMessage(shareFileOnDisk, shareTargetFile)

        Dim pagnationXmlOnDisk As String = _appPath + "\Shared\Pagination.xml"
        If File.Exists(pagnationXmlOnDisk) Then
            ' parse .xml and add the total items compositors
            Dim componentDefintion As New ComponentDefinition(pagnationXmlOnDisk)

            ' TotalItems is created as a PagingControl with its PaginationType attribute set to
            ' TotalItems. TotalItemsText is a Text compositor whose Text comes from the typed
            ' pass-through value Txt:TotalItems.
            PanelBinder.CreateCompositor("TotalItems", "PagingControl", componentDefintion)
            PanelBinder.CreateOrUpdateCompositorAttribute("TotalItems", "PaginationType", "TotalItems", componentDefintion)

            PanelBinder.CreateCompositor("TotalItemsText", "Text", componentDefintion)
            PanelBinder.CreateOrUpdateCompositorTypedPassThroughAttribute("TotalItemsText", "Text", "Txt:TotalItems", Cdf.Generated.PassThroughValueType.Text, componentDefintion)
        End If
    End Sub

    ''' <summary>
    ''' Copies the selector's markup and xml, plus its hyperlink code file in the application's
    ''' language. Only the code file has its placeholders filled, and each piece is skipped when its
    ''' template is missing.
    ''' </summary>
    Private Sub CopyNewLargeListSelector()
        Dim lls_filePath As String = ApplicationFunctions.GetApplicationProjectTemplatePath() & "\Shared\LargeListSelector.html"
        If File.Exists(lls_filePath) = True Then
            Dim lls_appPath As String = _appPath & "\Shared\LargeListSelector.html"
            CopyFile(lls_filePath, lls_appPath, True)
            ShowCopiedFileMessage(lls_filePath, lls_appPath)
        End If

        Dim rds_filePath As String = ApplicationFunctions.GetApplicationProjectTemplatePath() & "\Shared\LargeListSelector.xml"
        If File.Exists(rds_filePath) = True Then
            Dim rds_appPath As String = _appPath & "\Shared\LargeListSelector.xml"
            CopyFile(rds_filePath, rds_appPath, True)
            ShowCopiedFileMessage(rds_filePath, rds_appPath)
        End If

        Dim langExt As String = "cs"
        Dim codeLangauge As CodeLanguage = _
                    AppInfoSettings.Current.GetCodeLanguageFromString
        If codeLangauge = CodeLanguage.VB Then
            langExt = "vb"
        End If

        Dim hyperLinkControl As String = ApplicationFunctions.GetApplicationProjectTemplatePath() & "\Shared\" & "FvLlsHyperlink." & langExt
        If File.Exists(hyperLinkControl) = True Then
            Dim hyperLinkAppPath As String = _appPath & "\Shared\FvLlsHyperlink." & langExt
            CopyFile(hyperLinkControl, hyperLinkAppPath, True)
            ReplaceProjectTemplate(hyperLinkAppPath)
            ShowCopiedFileMessage(hyperLinkControl, hyperLinkAppPath)
        End If

    End Sub

    ''' <summary>
    ''' Copies the date selector image into the application's Images folder when the template has
    ''' one, overwriting the existing image.
    ''' </summary>
    Private Sub CopyNewDateSelectorImage()
        Dim dsill_filePath As String = ApplicationFunctions.GetApplicationProjectTemplatePath() & "\Images\DateSelector.gif"
        If File.Exists(dsill_filePath) = True Then
            Dim dsill_appPath As String = _appPath & "\Images\DateSelector.gif"
            CopyFile(dsill_filePath, dsill_appPath, True)
            ShowCopiedFileMessage(dsill_filePath, dsill_appPath)
        End If
    End Sub

    ''' <summary>
    ''' Creates the application's Language folder if needed and reports the creation, then copies
    ''' the language page markup and xml into it when their templates exist. The folder is created
    ''' even when neither template exists.
    ''' </summary>
    Private Sub CopyLanguageFolder()
        Dim sourceLanguagePath As String = _appPath + "\Language"
        If Directory.Exists(sourceLanguagePath) = False Then
            Directory.CreateDirectory(sourceLanguagePath)
            ShowCreatedMessage(sourceLanguagePath)
        End If

        Dim lp_filePath As String = ApplicationFunctions.GetApplicationProjectTemplatePath() & "\Language\SetLanguagePage.html"
        If File.Exists(lp_filePath) = True Then
            Dim lp_appPath As String = sourceLanguagePath & "\SetLanguagePage.html"
            CopyFile(lp_filePath, lp_appPath, True)
            ShowCopiedFileMessage(lp_filePath, lp_appPath)
        End If

        Dim rdsTemplate As String = ApplicationFunctions.GetApplicationProjectTemplatePath() & "\Language\SetLanguagePage.xml"
        Dim rdsConcrete As String = sourceLanguagePath & "\SetLanguagePage.xml"
        If File.Exists(rdsTemplate) = True Then
            CopyFile(rdsTemplate, rdsConcrete, True)
            ShowCopiedFileMessage(rdsTemplate, rdsConcrete)
        End If

    End Sub

    ''' <summary>
    ''' Copies the date selector markup and xml, then its hyperlink class with placeholders filled.
    ''' The class's source and target depend on IsFrameWork20.
    ''' </summary>
    Private Sub CopyNewDateSelector()
        Dim dsol_filePath As String = ApplicationFunctions.GetApplicationProjectTemplatePath() & "\Shared\DateSelector.html"
        If File.Exists(dsol_filePath) = True Then
            Dim dsol_appPath As String = _appPath & "\Shared\DateSelector.html"
            CopyFile(dsol_filePath, dsol_appPath, True)
            ShowCopiedFileMessage(dsol_filePath, dsol_appPath)
        End If

        Dim rds_filePath As String = ApplicationFunctions.GetApplicationProjectTemplatePath() & "\Shared\DateSelector.xml"
        If File.Exists(rds_filePath) = True Then
            Dim rds_appPath As String = _appPath & "\Shared\DateSelector.xml"
            CopyFile(rds_filePath, rds_appPath, True)
            ShowCopiedFileMessage(rds_filePath, rds_appPath)
        End If

        Dim langExt As String = "cs"
        Dim codeLangauge As CodeLanguage = _
                    AppInfoSettings.Current.GetCodeLanguageFromString
        If codeLangauge = CodeLanguage.VB Then
            langExt = "vb"
        End If

        Dim templatePath As String = ApplicationFunctions.GetApplicationProjectTemplatePath() + "\"

        ' Here any language other than CSharp maps to vb, whereas langExt above maps any language
        ' other than VB to cs; the two agree for VB and CSharp.
        Dim lang As String = "vb"
        If codeLangauge = CodeLanguage.CSharp Then
            lang = "cs"
        End If

        Dim shareTemplate As String = templatePath & "Shared\"
        Dim sharePre20Template As String = templatePath & "App_Code\Shared\"

        Dim shareAppPath As String = SharedUtils.GetApplicationDirectory() & "\Shared\"
        Dim shareAppPre20Path As String = SharedUtils.GetApplicationDirectory() & "\App_Code\Shared\"
        ' When IsFrameWork20 returns False, the class comes from the template's Shared folder and
        ' goes to the application's Shared folder. Otherwise it comes from and goes to
        ' App_Code\Shared.
        If ApplicationFunctions.IsFrameWork20() = False Then
            Dim hyperLinkControlPre20 As String = shareTemplate & "FvDsHyperlink." & lang
            Dim shareAppPre20Path2 As String = shareAppPath & "FvDsHyperlink." & lang
            If File.Exists(hyperLinkControlPre20) = True Then
                CopyFileEx(hyperLinkControlPre20, shareAppPre20Path2)
                ReplaceProjectTemplate(shareAppPre20Path2)
            End If
        Else
            Dim hyperLinkControlPre20 As String = sharePre20Template & "FvDsHyperlink." & lang
            Dim shareAppPre20Path2 As String = shareAppPre20Path & "FvDsHyperlink." & lang
            If File.Exists(hyperLinkControlPre20) = True Then
                CopyFileEx(hyperLinkControlPre20, shareAppPre20Path2)
                ReplaceProjectTemplate(shareAppPre20Path2)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Copies the sign-in control markup and code-behind with placeholders filled, then its
    ''' controls class, placed by the same IsFrameWork20 rule as the date selector's hyperlink
    ''' class.
    ''' </summary>
    Private Sub CopyNewSignInControl()
        Dim langExt As String = "vb"
        Dim codeLangauge As CodeLanguage = _
            AppInfoSettings.Current.GetCodeLanguageFromString

        Dim templatePath As String = ApplicationFunctions.GetApplicationProjectTemplatePath() + "\"

        If codeLangauge = CodeLanguage.CSharp Then
            langExt = "cs"
        End If

        Dim templateshareFolder As String = templatePath & "Shared\"
        Dim templateAppPre20Folder As String = templatePath & "App_Code\Shared\"

        Dim appshareCodePath As String = SharedUtils.GetApplicationDirectory() & "\Shared\"
        Dim appAppPre20CodePath As String = SharedUtils.GetApplicationDirectory() & "\App_Code\Shared\"

        Dim sic_filePath As String = ApplicationFunctions.GetApplicationProjectTemplatePath() & "\Shared\SignIn_Control.ascx"
        If File.Exists(sic_filePath) = True Then
            Dim sic_appPath As String = _appPath & "\Shared\SignIn_Control.ascx"
            CopyFile(sic_filePath, sic_appPath, True)
            ReplaceProjectTemplate(sic_appPath)
            ShowCopiedFileMessage(sic_filePath, sic_appPath)
        End If

        Dim ctrlCodeBehind As String = ApplicationFunctions.GetApplicationProjectTemplatePath() & "\Shared\SignIn_Control.ascx." & langExt
        If File.Exists(ctrlCodeBehind) = True Then
            Dim sicCtrCodeBehind As String = _appPath & "\Shared\SignIn_Control.ascx." & langExt
            CopyFile(ctrlCodeBehind, sicCtrCodeBehind, True)
            ReplaceProjectTemplate(sicCtrCodeBehind)
            ShowCopiedFileMessage(ctrlCodeBehind, sicCtrCodeBehind)
        End If

        ' The controls class gets placeholder replacement after CopyFileEx, like the other copied
        ' code files.
        If ApplicationFunctions.IsFrameWork20() = False Then
            Dim genClassPre20 As String = templateshareFolder & "SignIn_Control.Controls." & langExt
            Dim appAppPre20CodePath2 As String = appshareCodePath & "SignIn_Control.Controls." & langExt
            CopyFileEx(genClassPre20, appAppPre20CodePath2)
            ReplaceProjectTemplate(appAppPre20CodePath2)
        Else
            Dim genClassPre20 As String = templateAppPre20Folder & "SignIn_Control.Controls." & langExt
            Dim appAppPre20CodePath2 As String = appAppPre20CodePath & "SignIn_Control.Controls." & langExt

            CopyFileEx(genClassPre20, appAppPre20CodePath2)
            ReplaceProjectTemplate(appAppPre20CodePath2)
        End If

    End Sub

    ''' <summary>
    ''' Copies the export page and its code-behind into the application's Shared folder, filling
    ''' placeholders in both and overwriting existing copies.
    ''' </summary>
    Private Sub CopyExportFieldValue()
        Dim langExt As String = "cs"
        Dim codeLangauge As CodeLanguage = _
                          AppInfoSettings.Current.GetCodeLanguageFromString
        If codeLangauge = CodeLanguage.VB Then
            langExt = "vb"
        End If

        Dim cbfModule As String = ApplicationFunctions.GetApplicationProjectTemplatePath() & "\Shared\ExportFieldValue.aspx." & langExt
        If File.Exists(cbfModule) = True Then
            Dim cbf_filePath As String = _appPath & "\Shared\ExportFieldValue.aspx." & langExt
            CopyFile(cbfModule, cbf_filePath, True)
            ReplaceProjectTemplate(cbf_filePath)
            ShowCopiedFileMessage(cbfModule, cbf_filePath)
        End If

        Dim ibdModule As String = ApplicationFunctions.GetApplicationProjectTemplatePath() & "\Shared\ExportFieldValue.aspx"
        If File.Exists(ibdModule) = True Then
            Dim ibd_filePath As String = _appPath & "\Shared\ExportFieldValue.aspx"
            CopyFile(ibdModule, ibd_filePath, True)
            ReplaceProjectTemplate(ibd_filePath)
            ShowCopiedFileMessage(ibdModule, ibd_filePath)
        End If

    End Sub

    ''' <summary>
    ''' Replaces the application's Global.asax code-behind with the template's version and fills its
    ''' placeholders; a missing template leaves the existing file alone.
    ''' </summary>
    Private Sub CopyNewGlobalFile()
        Dim langExt As String = "cs"
        Dim codeLangauge As CodeLanguage = _
                          AppInfoSettings.Current.GetCodeLanguageFromString
        If codeLangauge = CodeLanguage.VB Then
            langExt = "vb"
        End If

        Dim cbfModule As String = ApplicationFunctions.GetApplicationProjectTemplatePath() & "\Global.asax." & langExt
        If File.Exists(cbfModule) = True Then
            Dim cbf_filePath As String = _appPath & "\Global.asax." & langExt
            CopyFile(cbfModule, cbf_filePath, True)
            ReplaceProjectTemplate(cbf_filePath)
            ShowCopiedFileMessage(cbfModule, cbf_filePath)
        End If

    End Sub

    ''' <summary>
    ''' For three listed themes only, switches the highlighted menu item definitions from the menu
    ''' value to menu_on, in both the horizontal and the vertical variant.
    ''' </summary>
    Private Sub FixHighlightedMenuItem()
        Dim theme As String = CStr(AppInfoSettings.Current.GetOptionValue("Theme", Nothing, Cdf.Constants.DeviceSizeEnum.Large))
        Dim themesWithMenuImages As String = "[McKinley][Kilimanjaro][Sinai]"
        ' Bracketing both sides makes this a whole-name, case-insensitive test. A theme whose name
        ' is only part of a listed name is not found, and neither is a blank theme, which yields
        ' [].
        If StringUtils.InvariantUCase(themesWithMenuImages). _
                IndexOf(StringUtils.InvariantUCase("[" & theme & "]"), StringComparison.InvariantCulture) < 0 Then
            ' Not a MK or KL or Sinai theme.
            Return
        End If

        Dim highlightedMenuItemPath As String = _appPath & "\Shared\Menu_Item_Highlighted.xml"
        If File.Exists(highlightedMenuItemPath) Then
            Dim content As String = SharedUtils.GetFileContent(highlightedMenuItemPath)
            ' Only the exact element value >menu< changes, because the replacement is
            ' case-sensitive; >Menu< or >menu_on< is left alone. The file is written back even
            ' when nothing matched.
            WriteFile(highlightedMenuItemPath, content.Replace(">menu<", ">menu_on<"), False)
        End If

        Dim highlightedMenuItemVerticalPath As String = _appPath & "\Shared\Menu_Item_HighlightedVertical.xml"
        If File.Exists(highlightedMenuItemVerticalPath) Then
            Dim content As String = SharedUtils.GetFileContent(highlightedMenuItemVerticalPath)
            WriteFile(highlightedMenuItemVerticalPath, content.Replace(">menu<", ">menu_on<"), False)
        End If
    End Sub

    ''' <summary>
    ''' Rewrites the old base namespace prefix in Default.aspx to BaseClasses. The page is written
    ''' back whenever it exists, even if nothing matched.
    ''' </summary>
    Private Sub FixDefaultAspx()
        Dim defaultPagePath As String = _appPath & "\Default.aspx"
        If File.Exists(defaultPagePath) = True Then
            Dim content As String = SharedUtils.GetFileContent(defaultPagePath)

            WriteFile(defaultPagePath, content.Replace("GalvaVik.Base.", "BaseClasses."), False)
        End If
    End Sub

    ''' <summary>
    ''' Looks for the project file in the application root, named after the application with
    ''' .vbproj, or .csproj for CSharp; if it is missing, nothing happens. Otherwise a .back copy is
    ''' written first, overwriting any earlier backup, and then invalid file references are removed
    ''' and the project is saved.
    ''' </summary>
    Private Sub RemoveInvalidReferencesInProjectFile()
        Dim proj_ext As String = ".vbproj"
        Dim codeLangauge As CodeLanguage = _
                    AppInfoSettings.Current.GetCodeLanguageFromString()
        If codeLangauge = CodeLanguage.CSharp Then
            proj_ext = ".csproj"
        End If

        Dim appProjectPath As String = _appPath + "\" + ApplicationFunctions.GetApplicationName() + proj_ext
        If File.Exists(appProjectPath) = False Then
            Return
        End If
        ' The backup is taken before the project is loaded, pruned and saved, so the file as it
        ' was before pruning stays available.
        CopyFile(appProjectPath, appProjectPath & ".back", _
            True)
        ShowCopiedFileMessage(appProjectPath, appProjectPath & ".back")

        Dim projectFile As New VSProjectFile()
        projectFile.RemoveInvalidFileReferences()
        projectFile.Save(True, False)
    End Sub
    ''' <summary>
    ''' Adds one assembly reference to the application's project file, using the same lookup and
    ''' .back backup as above. Each call refreshes the backup, so it holds the project as it was
    ''' just before the latest addition.
    ''' </summary>
    Private Sub AddDLLReferencesInProjectFile(ByVal refName As String, ByVal assemblyName As String, ByVal specificVersion As Boolean, ByVal hintPath As String, ByVal isPrivate As Boolean)
        Dim proj_ext As String = ".vbproj"
        Dim codeLangauge As CodeLanguage = _
                    AppInfoSettings.Current.GetCodeLanguageFromString()
        If codeLangauge = CodeLanguage.CSharp Then
            proj_ext = ".csproj"
        End If

        Dim appProjectPath As String = _appPath + "\" + ApplicationFunctions.GetApplicationName() + proj_ext
        If File.Exists(appProjectPath) = False Then
            Return
        End If
        ' If the project file is missing, the method has already returned, so no backup is made
        ' and no reference is added.
        CopyFile(appProjectPath, appProjectPath & ".back", _
            True)
        ShowCopiedFileMessage(appProjectPath, appProjectPath & ".back")

        Dim projectFile As New VS2005ProjectFile()
        projectFile.AddBuildReference(refName, assemblyName, specificVersion, hintPath, isPrivate)
        projectFile.Save(True, False)
    End Sub

#End Region
End Class

End Namespace
