' Migration steps that rewrite an application's designer files: renaming buttons on record pages
' across a page and its sibling files, reshaping pagination component definitions, resetting
' GenerateDirectory, moving OtherComponents and OtherPages files into new folders, and adding
' template tags to panels. Each Fix function takes a file path plus a StringBuilder holding that
' file's text. It edits the builder in place, returns False when the file does not apply to it,
' and leaves writing the builder back to its caller; sibling files it touches are written directly
' with WriteFile. The folder moves work under _appPath and read the Theme option from
' AppInfoSettings. CopyOtherComponents returns old/new string pairs rather than applying them, so
' they can be applied to other files afterward.
Imports BaseClasses
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.Cdf.Constants
Imports GalvaVik.Designer.Cdf.Generated
Imports GalvaVik.Designer.Cdf.Utility
Imports ComponentDefinition = GalvaVik.Designer.Cdf.ComponentDefinition

Namespace Designer

  Partial Friend Class MigrationUtils

#Region "Validation"

    ''' <summary>
    ''' Works on an .html page. It classifies the page from marker text as a one-record display
    ''' page, an add/edit page or anything else, and moves the SaveButton id to a free id if it is
    ''' taken. It then applies the same renames to the builder and to the same-named .xml, .aspx,
    ''' .gen.aspx.vb and .safe.aspx.vb files in the folder. Returns True for every .html path, even
    ''' when nothing matched.
    ''' </summary>
    Private Function FixRecordPagesButtons(ByVal filePath As String, ByVal fileContentsBldr As Text.StringBuilder) As Boolean

      ' String.Equals is ordinal and case-sensitive, so an upper-case ".HTML" extension is
      ' rejected here.
      If Not System.IO.Path.GetExtension(filePath).Equals(".html") Then
        Return False
      End If

      Dim htmlFileContents As String
      Dim pageFileContents As String
      Dim xmlFileContents As String
      Dim genFileContents As String
      Dim safeFileContents As String
      Dim xmlFilePath As String
      Dim htmlFilePath As String
      Dim genFilePath As String
      Dim safeFilePath As String

      Dim isOneRecordPage As Boolean = False
      Dim isAddUpdatePage As Boolean = False

      ' The page's own text is used for classification; the variable is reused later to hold the
      ' sibling .xml file.
      xmlFileContents = fileContentsBldr.ToString
      ' The add/edit markers are checked first, so a page holding both an add/edit marker and
      ' "Show One Record" is treated as add/edit. Because the test is > 0, a marker at position 0
      ' does not count.
      If xmlFileContents.IndexOf("Add One Record", StringComparison.InvariantCulture) > 0 OrElse _
          xmlFileContents.IndexOf("Edit One Record", StringComparison.InvariantCulture) > 0 Then
        isAddUpdatePage = True
      ElseIf xmlFileContents.IndexOf("Show One Record", StringComparison.InvariantCulture) > 0 Then
        isOneRecordPage = True
      End If

      pageFileContents = fileContentsBldr.ToString
      Dim saveButtonId As String = "SaveButton"
      Dim saveButtonToRenameTo As String = ""
      ' Finds the first id in the sequence SaveButton, SaveButton1, SaveButton2, ... that never
      ' appears followed by a double quote. Example: if the page has SaveButton" and SaveButton1"
      ' but no SaveButton2", the loop rejects SaveButton, tries SaveButton1 (i becomes 2), rejects
      ' it, tries SaveButton2 (i becomes 3) and picks it. When SaveButton" is absent, the result
      ' is SaveButton itself, which makes the later rename a no-op.
      Dim i As Integer = 1
      While True
        If pageFileContents.IndexOf(saveButtonId & """", StringComparison.InvariantCulture) < 0 Then
          saveButtonToRenameTo = saveButtonId
          Exit While
        End If
        saveButtonId = "SaveButton" & i.ToString
        i += 1
      End While

      xmlFileContents = Nothing
      ' Sibling files share the page's directory and base name. A sibling that does not exist
      ' stays Nothing and is neither edited nor written.
      xmlFilePath = System.IO.Path.GetDirectoryName(filePath) & "\" & System.IO.Path.GetFileNameWithoutExtension(filePath) & ".xml"
      If System.IO.File.Exists(xmlFilePath) Then
        xmlFileContents = CommonUtils.ReadTextFile(xmlFilePath)
      End If

      htmlFileContents = Nothing
      htmlFilePath = System.IO.Path.GetDirectoryName(filePath) & "\" & System.IO.Path.GetFileNameWithoutExtension(filePath) & ".aspx"
      If System.IO.File.Exists(htmlFilePath) Then
        htmlFileContents = CommonUtils.ReadTextFile(htmlFilePath)
      End If

      genFileContents = Nothing
      genFilePath = System.IO.Path.GetDirectoryName(filePath) & "\" & System.IO.Path.GetFileNameWithoutExtension(filePath) & ".gen.aspx.vb"
      If System.IO.File.Exists(genFilePath) Then
        genFileContents = CommonUtils.ReadTextFile(genFilePath)
      End If

      safeFileContents = Nothing
      safeFilePath = System.IO.Path.GetDirectoryName(filePath) & "\" & System.IO.Path.GetFileNameWithoutExtension(filePath) & ".safe.aspx.vb"
      If System.IO.File.Exists(safeFilePath) Then
        safeFileContents = CommonUtils.ReadTextFile(safeFilePath)
      End If

      ' On one-record pages, OKButton ends up as SaveButton and CancelButton ends up as OKButton.
      ' The existing SaveButton is moved to the free id first, so it does not collide with the
      ' renamed OKButton.
      If isOneRecordPage Then
        pageFileContents = RenameSaveButton(pageFileContents, saveButtonToRenameTo)
        fileContentsBldr.Remove(0, fileContentsBldr.Length)
        fileContentsBldr.Append(pageFileContents)
        fileContentsBldr.Replace("OKButton", "SaveButton")
        ' This runs after OKButton has already become SaveButton. Swapping the two Replace lines
        ' would turn CancelButton into OKButton and then into SaveButton.
        fileContentsBldr.Replace("CancelButton", "OKButton")

        ' Each sibling gets exactly the same three steps with the same free id. That id was
        ' computed from the page text alone, which keeps ids consistent across the page and its
        ' code and definition files.
        If xmlFileContents IsNot Nothing Then
          xmlFileContents = RenameSaveButton(xmlFileContents, saveButtonToRenameTo)
          xmlFileContents = xmlFileContents.Replace("OKButton", "SaveButton")
          xmlFileContents = xmlFileContents.Replace("CancelButton", "OKButton")
        End If
        If htmlFileContents IsNot Nothing Then
          htmlFileContents = RenameSaveButton(htmlFileContents, saveButtonToRenameTo)
          htmlFileContents = htmlFileContents.Replace("OKButton", "SaveButton")
          htmlFileContents = htmlFileContents.Replace("CancelButton", "OKButton")
        End If
        If genFileContents IsNot Nothing Then
          genFileContents = RenameSaveButton(genFileContents, saveButtonToRenameTo)
          genFileContents = genFileContents.Replace("OKButton", "SaveButton")
          genFileContents = genFileContents.Replace("CancelButton", "OKButton")
        End If
        If safeFileContents IsNot Nothing Then
          safeFileContents = RenameSaveButton(safeFileContents, saveButtonToRenameTo)
          safeFileContents = safeFileContents.Replace("OKButton", "SaveButton")
          safeFileContents = safeFileContents.Replace("CancelButton", "OKButton")
        End If

      ElseIf isAddUpdatePage Then
        ' Add/edit pages only promote OKButton to SaveButton; CancelButton is left as it is.
        pageFileContents = RenameSaveButton(pageFileContents, saveButtonToRenameTo)
        fileContentsBldr.Remove(0, fileContentsBldr.Length)
        fileContentsBldr.Append(pageFileContents)
        fileContentsBldr.Replace("OKButton", "SaveButton")

        If xmlFileContents IsNot Nothing Then
          xmlFileContents = RenameSaveButton(xmlFileContents, saveButtonToRenameTo)
          xmlFileContents = xmlFileContents.Replace("OKButton", "SaveButton")
        End If
        If htmlFileContents IsNot Nothing Then
          htmlFileContents = RenameSaveButton(htmlFileContents, saveButtonToRenameTo)
          htmlFileContents = htmlFileContents.Replace("OKButton", "SaveButton")
        End If
        If genFileContents IsNot Nothing Then
          genFileContents = RenameSaveButton(genFileContents, saveButtonToRenameTo)
          genFileContents = genFileContents.Replace("OKButton", "SaveButton")
        End If
        If safeFileContents IsNot Nothing Then
          safeFileContents = RenameSaveButton(safeFileContents, saveButtonToRenameTo)
          safeFileContents = safeFileContents.Replace("OKButton", "SaveButton")
        End If
      Else

        ' Pages of any other kind only get an existing SaveButton moved to the free id, with no OK
        ' or Cancel renames.
        pageFileContents = RenameSaveButton(pageFileContents, saveButtonToRenameTo)
        fileContentsBldr.Remove(0, fileContentsBldr.Length)
        fileContentsBldr.Append(pageFileContents)

        If xmlFileContents IsNot Nothing Then
          xmlFileContents = RenameSaveButton(xmlFileContents, saveButtonToRenameTo)
        End If
        If htmlFileContents IsNot Nothing Then
          htmlFileContents = RenameSaveButton(htmlFileContents, saveButtonToRenameTo)
        End If
        If genFileContents IsNot Nothing Then
          genFileContents = RenameSaveButton(genFileContents, saveButtonToRenameTo)
        End If
        If safeFileContents IsNot Nothing Then
          safeFileContents = RenameSaveButton(safeFileContents, saveButtonToRenameTo)
        End If
      End If

      ' Only siblings are written here; the page text itself goes back to the caller through
      ' fileContentsBldr.
      If xmlFileContents IsNot Nothing Then
        WriteFile(xmlFilePath, xmlFileContents, False)
      End If
      If htmlFileContents IsNot Nothing Then
        WriteFile(htmlFilePath, htmlFileContents, False)
      End If
      If genFileContents IsNot Nothing Then
        WriteFile(genFilePath, genFileContents, False)
      End If
      If safeFileContents IsNot Nothing Then
        WriteFile(safeFilePath, safeFileContents, False)
      End If

      Return True
    End Function

    ''' <summary>
    ''' Renames SaveButton to the given id only where it is followed by a space, a dot or a double
    ''' quote, or where it is the whole value of a Name element. Other occurrences, such as
    ''' SaveButton_Click, are left unchanged. An empty target returns the input unchanged.
    ''' </summary>
    Private Function RenameSaveButton(ByVal cdfFileContent As String, ByVal saveButtonToRenameTo As String) As String

      If saveButtonToRenameTo = "" Then
        Return cdfFileContent
      End If

      Dim outFileContent As String = cdfFileContent

      ' Example with target SaveButton2: "SaveButton.Click" becomes "SaveButton2.Click" and
      ' id="SaveButton" becomes id="SaveButton2".
      outFileContent = outFileContent.Replace("SaveButton" & " ", saveButtonToRenameTo & " ")
      outFileContent = outFileContent.Replace("SaveButton" & ".", saveButtonToRenameTo & ".")
      outFileContent = outFileContent.Replace("SaveButton" & """", saveButtonToRenameTo & """")

      outFileContent = outFileContent.Replace("<Name>SaveButton</Name>", "<Name>" & saveButtonToRenameTo & "</Name>")

      Return outFileContent

    End Function

#End Region

#Region "Pagination"

    ''' <summary>
    ''' Applies to .xml definitions that IsType reports as Pagination. String replacements first
    ''' normalize the button bindings. The text is then parsed into a ComponentDefinition to restyle
    ''' the navigation buttons and ensure the PageText, OfText and PageSizeText compositors.
    ''' Finally, the serialized definition replaces the builder content. Returns True whenever the
    ''' file applies.
    ''' </summary>
    Private Function FixPaginationBindings(ByVal filePath As String, ByVal fileContentsBldr As Text.StringBuilder) As Boolean

      If Not System.IO.Path.GetExtension(filePath).Equals(".xml") Then
        Return False
      End If

      If Not IsType("Pagination", fileContentsBldr.ToString) Then
        Return False
      End If

      ' In TestMode the file is reported as applicable but left untouched.
      If TestMode Then
        Return True
      End If

      ' These lines strip the V_Button suffix and the P_Button- prefix everywhere and turn every
      ' Button type into ImageButton. PageSizeButton is set back individually below.
      fileContentsBldr.Replace("." & "V_Button", "")
      fileContentsBldr.Replace(":" & "V_Button", "")

      fileContentsBldr.Replace("P_Button" & "-", "")

      fileContentsBldr.Replace("<Type>Button</Type>", "<Type>ImageButton</Type>")
      ' Only PageSizeButton's producer gets the suffix back, after the global strip above removed
      ' it.
      fileContentsBldr.Replace("<Producer>PageSizeButton</Producer>", "<Producer>PageSizeButton." & "V_Button</Producer>")

      Dim xmlFileContents As String = fileContentsBldr.ToString
      ' Edits below are limited to the first match at or after the PageSizeButton name. Each
      ' Replace passes the found start index and the tag length, so only that single occurrence
      ' changes.
      Dim index As Integer = xmlFileContents.IndexOf("<Name>PageSizeButton</Name>", StringComparison.InvariantCulture)
      If index > 0 Then
        Dim typeIndex As Integer = xmlFileContents.IndexOf("<Type>ImageButton</Type>", index, StringComparison.InvariantCulture)
        If typeIndex > 0 Then
          fileContentsBldr.Replace("<Type>ImageButton</Type>", "<Type>Button</Type>", typeIndex, "<Type>ImageButton</Type>".Length)
          ' The text is re-read after each edit because the replacement changes its length
          ' (ImageButton to Button removes five characters), so later searches need the updated
          ' string. The index itself stays valid because every edit lies after it.
          xmlFileContents = fileContentsBldr.ToString
        End If

        ' The CausesValidation, CommandName and Text names found after PageSizeButton get the
        ' P_Button- prefix back.
        typeIndex = xmlFileContents.IndexOf("<Name>CausesValidation</Name>", index, StringComparison.InvariantCulture)
        If typeIndex > 0 Then
          fileContentsBldr.Replace("<Name>CausesValidation</Name>", "<Name>" & "P_Button" & "-CausesValidation</Name>", _
                                   typeIndex, "<Name>CausesValidation</Name>".Length)
          xmlFileContents = fileContentsBldr.ToString
        End If
        typeIndex = xmlFileContents.IndexOf("<Name>CommandName</Name>", index, StringComparison.InvariantCulture)
        If typeIndex > 0 Then
          fileContentsBldr.Replace("<Name>CommandName</Name>", "<Name>" & "P_Button" & "-CommandName</Name>", _
                                   typeIndex, "<Name>CommandName</Name>".Length)
          xmlFileContents = fileContentsBldr.ToString
        End If
        typeIndex = xmlFileContents.IndexOf("<Name>Text</Name>", index, StringComparison.InvariantCulture)
        If typeIndex > 0 Then
          fileContentsBldr.Replace("<Name>Text</Name>", "<Name>" & "P_Button" & "-Text</Name>", _
                                   typeIndex, "<Name>Text</Name>".Length)
          xmlFileContents = fileContentsBldr.ToString
        End If

      End If

      'Also, set the CssClass property instead of ImageUrl property, and remove ImageUrl property.

      Dim cdf As New ComponentDefinition
      ' From here on, changes go through the parsed definition, so the string edits above must be
      ' finished before this parse.
      cdf.FromStrXml(fileContentsBldr.ToString)

      ' FIRST BUTTON
      FixPaginationButton("FirstButton", "paginationButtonFirst", cdf)

      ' LAST BUTTON
      FixPaginationButton("LastButton", "paginationButtonLast", cdf)

      ' NEXT BUTTON
      FixPaginationButton("NextButton", "paginationButtonNext", cdf)

      ' PREVIOUS BUTTON
      FixPaginationButton("PreviousButton", "paginationButtonPrevious", cdf)


      ' CHECK THE STATIC TEXT
      Dim panelBinder As New PanelBinder(cdf)

      ' Check PAGETEXT
      Dim pagetext As String = Nothing
      Dim pagetextAttributeGroup As ComponentAttributeGroup = Nothing
      ' Reads the current Text value of the PageText compositor when both the compositor and the
      ' property exist; otherwise pagetext stays Nothing.
      If cdf.IsCompositorExisting("PageText") Then
        pagetextAttributeGroup = cdf.GetCompositor("PageText", False)
        If pagetextAttributeGroup.IsPropertyExists("Text", False) Then
          pagetext = pagetextAttributeGroup.GetPropertyString("Text", False, Nothing)
        End If
      End If
      ' A custom Text is kept only when the binder reports the compositor and its value differs,
      ' ignoring case, from the Txt:Page default. In every other case control reaches
      ' CreatePageText, which creates the compositor and writes Txt:Page as a language-dependent
      ' pass-through. Those cases are: no compositor in the binder, no Text property, or a value
      ' such as "txt:page".
      If panelBinder.CompositorExists("PageText") Then
        ' we want to be able to set the PageSizeText to empty textbox.

        '      When a compositor is present in the html, but not present on the cdf, we just return the default value, 
        '      which is ""
        If pagetext IsNot Nothing AndAlso BaseClasses.Utils.StringUtils.InvariantUCase(pagetext).Equals(BaseClasses.Utils.StringUtils.InvariantUCase("Txt:Page")) = False Then
        Else
          GoTo CreatePageText
        End If
      Else
CreatePageText:
        panelBinder.CreateCompositor("PageText", "Text")
        panelBinder.CreateOrUpdateCompositorTypedPassThroughAttribute("PageText", "Text", "Txt:Page", GalvaVik.Designer.Cdf.Generated.PassThroughValueType.DependsOnLanguage)
      End If

      ' Check OFTEXT
      Dim oftext As String = Nothing
      Dim oftextAttributeGroup As ComponentAttributeGroup = Nothing
      If cdf.IsCompositorExisting("OfText") Then
        oftextAttributeGroup = cdf.GetCompositor("OfText", False)
        If oftextAttributeGroup.IsPropertyExists("Text", False) Then
          oftext = oftextAttributeGroup.GetPropertyString("Text", False, Nothing)
        End If
      End If
      ' Same rule as for PageText, with Txt:Of as the default.
      If panelBinder.CompositorExists("OfText") Then
        ' we want to be able to set the PageSizeText to empty textbox.

        '      When a compositor is present in the html, but not present on the cdf, we just return the default value, 
        '      which is ""
        If oftext IsNot Nothing AndAlso BaseClasses.Utils.StringUtils.InvariantUCase(oftext).Equals(BaseClasses.Utils.StringUtils.InvariantUCase("Txt:Of")) = False Then
        Else
          GoTo CreateOfText
        End If
      Else
CreateOfText:
        panelBinder.CreateCompositor("OfText", "Text")
        panelBinder.CreateOrUpdateCompositorTypedPassThroughAttribute("OfText", "Text", "Txt:Of", GalvaVik.Designer.Cdf.Generated.PassThroughValueType.DependsOnLanguage)
      End If


      ' Check PAGESIZETEXT
      Dim pagesizetext As String = Nothing
      Dim pagesizetextAttributeGroup As ComponentAttributeGroup = Nothing
      If cdf.IsCompositorExisting("PageSizeText") Then
        pagesizetextAttributeGroup = cdf.GetCompositor("PageSizeText", False)
        If pagesizetextAttributeGroup.IsPropertyExists("Text", False) Then
          pagesizetext = pagesizetextAttributeGroup.GetPropertyString("Text", False, Nothing)
        End If
      End If
      ' Same rule again, but both Txt:PageSize and TXT:PAGE SIZE count as the default. For
      ' example, "Txt:Page Size" upper-cases to TXT:PAGE SIZE and is rewritten as Txt:PageSize.
      If panelBinder.CompositorExists("PageSizeText") Then
        ' we want to be able to set the PageSizeText to empty textbox.

        '      When a compositor is present in the html, but not present on the cdf, we just return the default value, 
        '      which is ""
        If pagesizetext IsNot Nothing AndAlso BaseClasses.Utils.StringUtils.InvariantUCase(pagesizetext).Equals(BaseClasses.Utils.StringUtils.InvariantUCase("Txt:PageSize")) = False AndAlso _
           BaseClasses.Utils.StringUtils.InvariantUCase(pagesizetext).Equals(BaseClasses.Utils.StringUtils.InvariantUCase("TXT:PAGE SIZE")) = False Then
        Else
          GoTo CreatePageSizeText
        End If
      Else
CreatePageSizeText:
        panelBinder.CreateCompositor("PageSizeText", "Text")
        panelBinder.CreateOrUpdateCompositorTypedPassThroughAttribute("PageSizeText", "Text", "Txt:PageSize", GalvaVik.Designer.Cdf.Generated.PassThroughValueType.DependsOnLanguage)
      End If


      'Print out all the updates to fileContentsBldr
      Dim tempFileName As String = System.IO.Path.GetDirectoryName(filePath) & "\" & System.IO.Path.GetFileNameWithoutExtension(filePath) & "ISDTEMP.xml"
      ' The definition is serialized through a temporary file next to the source, named with an
      ' ISDTEMP suffix. Its text replaces the whole builder content, and the temporary file is
      ' deleted afterward.
      cdf.PrintToFile(tempFileName)
      fileContentsBldr.Remove(0, fileContentsBldr.Length)
      fileContentsBldr.Append(CommonUtils.ReadTextFile(tempFileName))
      DeleteFile(tempFileName, True)

      Return True

    End Function

    ''' <summary>
    ''' Does nothing if the definition has no compositor of that name. Otherwise it sets CssClass to
    ''' the given class, removes any ImageURL property, writes ImageUrl as ../Images/space.gif, and
    ''' removes the Text pass-through.
    ''' </summary>
    Private Sub FixPaginationButton(ByVal btnName As String, ByVal cssClassName As String, ByVal component As ComponentDefinition)
      If component.IsCompositorExisting(btnName) = False Then
        Return
      End If

      Dim paginationButtonAttributeGroup As ComponentAttributeGroup = component.GetCompositor(btnName, False)
      paginationButtonAttributeGroup.CreateOrUpdatePassthroughAttribute("CssClass", cssClassName)
      If paginationButtonAttributeGroup.IsPropertyExists("ImageURL", False) Then
        component.RemoveCompositorPassthroughAttribute(btnName, "ImageURL", False)
      End If
      paginationButtonAttributeGroup.CreateOrUpdatePassthroughAttribute("ImageUrl", "../Images/space.gif")

      'delete the Text passthrough if it is still there
      If paginationButtonAttributeGroup.IsPropertyExists("Text", False) Then
        component.RemoveCompositorPassthroughAttribute(btnName, "Text", False)
      End If

    End Sub

#End Region

#Region "GenerateDirectory"

    ''' <summary>
    ''' Rewrites the GenerateDirectory element of an .xml definition so its value is the name of the
    ''' folder the file sits in. Returns False when either tag is missing. Returns True whenever a
    ''' replacement is made, even if the value was already the same.
    ''' </summary>
    Private Function FixGenerateDirectory(ByVal filePath As String, ByVal fileContentsBldr As Text.StringBuilder) As Boolean

      If Not System.IO.Path.GetExtension(filePath).Equals(".xml") Then
        Return False
      End If

      Dim fileContentsChanged As Boolean = False

      Dim fileContents As String = fileContentsBldr.ToString
      ' Because of the <= 0 tests, a tag at position 0 is treated like a missing one.
      Dim index As Integer = fileContents.IndexOf("<GenerateDirectory>", StringComparison.InvariantCulture)
      If index <= 0 Then
        Return fileContentsChanged
      End If
      Dim index2 As Integer = fileContents.IndexOf("</GenerateDirectory>", StringComparison.InvariantCulture)
      If index2 <= 0 Then
        Return fileContentsChanged
      End If


      ' At this point, we know that we have to change a file.
      Dim toFind As String = fileContents.Substring(index, index2 - index + ("</GenerateDirectory>".Length))
      ' The element text spans from the opening tag through the closing tag. For an opening tag at
      ' 10 and a closing tag at 40, the length is 40 - 10 + 20 = 50.
      Dim newContents As String
      ' Example: for C:\App\Orders\Edit.xml, GetDirectoryName gives C:\App\Orders and GetFileName
      ' of that gives Orders, so the element becomes
      ' <GenerateDirectory>Orders</GenerateDirectory>. HtmlEncode keeps characters such as & valid
      ' inside the XML.
      Dim newGenerateDirectory As String = System.IO.Path.GetFileName(System.IO.Path.GetDirectoryName(filePath))
      newContents = "<GenerateDirectory>" & System.Web.HttpUtility.HtmlEncode(newGenerateDirectory) & "</GenerateDirectory>"

      ' StringBuilder.Replace changes every occurrence of the exact old element text, not just the
      ' first.
      fileContentsBldr.Replace(toFind, newContents)
      fileContentsChanged = True

      Return fileContentsChanged
    End Function

#End Region

#Region "OtherComponents.."

    ''' <summary>
    ''' Moves each file from OtherComponents into Header &amp; Footer, Menu Panels or Shared,
    ''' depending on the component type. Layout-derived components get a name without the theme
    ''' suffix. Afterward, the OtherComponents directory is deleted. Returns a list of
    ''' DictionaryEntry pairs (old text, new text) describing the renames, for use on other files;
    ''' this function does not apply them itself.
    ''' </summary>
    Private Function CopyOtherComponents() As ArrayList

      Dim theme As String
      Dim folderToRenameIn(-1) As String
      Dim componentFile As String

      'Get the master collection of all layout files
      Dim totalLayoutFilesCollection As New ArrayList(100)
      ' Holds all layout file names; it is used to pick a unique name when a theme suffix is
      ' dropped.
      GetLayoutFileNames(totalLayoutFilesCollection)

      Dim arrayForNameReplacement As New ArrayList(5)

      ' get theme name
      theme = CStr(AppInfoSettings.Current.GetOptionValue("Theme", Nothing, DeviceSizeEnum.Large))

      ' The three target folders are created up front so that later moves have a destination.
      Dim newFolder As String = System.IO.Path.Combine(_appPath, "Header & Footer")
      If System.IO.Directory.Exists(newFolder) = False Then
        System.IO.Directory.CreateDirectory(newFolder)
      End If

      newFolder = System.IO.Path.Combine(_appPath, "Menu Panels")
      If System.IO.Directory.Exists(newFolder) = False Then
        System.IO.Directory.CreateDirectory(newFolder)
      End If

      newFolder = System.IO.Path.Combine(_appPath, "Shared")
      If System.IO.Directory.Exists(newFolder) = False Then
        System.IO.Directory.CreateDirectory(newFolder)
      End If

      ' get all the files from folderToRenameIn
      folderToRenameIn = System.IO.Directory.GetFiles(System.IO.Path.Combine(_appPath, "OtherComponents"))

      For Each componentFile In folderToRenameIn

        If System.IO.File.Exists(componentFile) = False Then
          Continue For
        End If


        Dim itemCreatedFileContent As String = ""
        Dim layout As String = ""
        Dim cbfFile As String = ""
        Dim imlLayoutFile As String = ""
        Dim aspxFile As String = ""

        Dim fileContent As String = Nothing

        ' The values passed after componentFile are used below as the paths of the related files
        ' (generated item, layout, definition, iml layout, aspx). fileContent is the text that
        ' IsType classifies.
        fileContent = GetCbfFileContent(componentFile, itemCreatedFileContent, layout, _
                                        cbfFile, imlLayoutFile, aspxFile)

        Dim originalFileName As String
        Dim uniqueFileName As String
        ' When the layout path contains "-<theme>", the new name comes from the layout file name
        ' with that suffix removed and made unique against all layout names. Example with theme T
        ' and layout ...\Banner-T.html: Banner.html is passed to GetUniqueLayoutFileName,
        ' originalFileName becomes Banner-T, and uniqueFileName becomes the base name of what
        ' comes back.
        If (IsNothing(layout) = False) AndAlso (layout.Length > 0) AndAlso (layout.IndexOf("-" & theme, StringComparison.InvariantCulture) >= 0) Then
          ' I.E. this is an control created from the layout file
          originalFileName = layout.Substring(layout.LastIndexOf("\", StringComparison.InvariantCulture) + 1).Replace("-" & theme, "")
          uniqueFileName = GetUniqueLayoutFileName(originalFileName, totalLayoutFilesCollection)

          originalFileName = System.IO.Path.GetFileNameWithoutExtension(layout)
          uniqueFileName = System.IO.Path.GetFileNameWithoutExtension(uniqueFileName)
        Else
          originalFileName = System.IO.Path.GetFileNameWithoutExtension(componentFile)
          ' Without a themed layout, the component's own base name is used with any "-<theme>"
          ' removed.
          uniqueFileName = originalFileName.Replace("-" & theme, "")
        End If


        Dim newFilename As String = ""


        If (fileContent IsNot Nothing) Then

          ' Files whose fileContent is Nothing are not moved by this loop.
          If IsType("Footer", fileContent) OrElse _
             (IsType("Header", fileContent)) Then

            ' Move the cbf file
            If System.IO.File.Exists(cbfFile) = True Then
              ' Each new path is built by replacing the folder name and then the original base
              ' name. String.Replace acts on every occurrence in the full path, including parent
              ' folder names.
              newFilename = cbfFile.Replace("OtherComponents", "Header & Footer")
              newFilename = newFilename.Replace(originalFileName, uniqueFileName)
              MoveFile(cbfFile, newFilename)
              ShowMovedRenamedMessage(cbfFile, newFilename)
            End If

            ' Move the iml file
            If System.IO.File.Exists(imlLayoutFile) = True Then
              newFilename = imlLayoutFile.Replace("OtherComponents", "Header & Footer")
              newFilename = newFilename.Replace(originalFileName, uniqueFileName)
              MoveFile(imlLayoutFile, newFilename)
              ShowMovedRenamedMessage(imlLayoutFile, newFilename)
            End If

            ' Move the aspx file
            If System.IO.File.Exists(aspxFile) = True Then
              newFilename = aspxFile.Replace("OtherComponents", "Header & Footer")
              newFilename = newFilename.Replace(originalFileName, uniqueFileName)
              MoveFile(aspxFile, newFilename)
              ShowMovedRenamedMessage(aspxFile, newFilename)
            End If

            ' Move the htm file
            newFilename = itemCreatedFileContent.Replace("OtherComponents", "Header & Footer")
            ' The generated item file and the layout file are moved without the existence check
            ' used for the three files above.
            newFilename = newFilename.Replace(originalFileName, uniqueFileName)
            MoveFile(itemCreatedFileContent, newFilename)
            ShowMovedRenamedMessage(itemCreatedFileContent, newFilename)

            ' Move the json file
            newFilename = layout.Replace("OtherComponents", "Header & Footer")
            newFilename = newFilename.Replace(originalFileName, uniqueFileName)
            MoveFile(layout, newFilename)
            ShowMovedRenamedMessage(layout, newFilename)

            Dim oldString As String
            Dim newString As String

            'fix up the InputFileReplace.txt file
            oldString = System.IO.Path.GetFileName(System.IO.Path.GetDirectoryName(componentFile)) & "\" & _
                        System.IO.Path.GetFileNameWithoutExtension(componentFile)
            ' The first pair maps folder\base of the component file to folder\base of the most
            ' recently moved file, which at this point is the layout file.
            newString = System.IO.Path.GetFileName(System.IO.Path.GetDirectoryName(newFilename)) & "\" & _
                        System.IO.Path.GetFileNameWithoutExtension(newFilename)
            Dim replacement As New DictionaryEntry(oldString, newString)
            arrayForNameReplacement.Add(replacement)

            ' The remaining pairs cover the name when it follows a double quote, when it sits
            ' between a backslash and .html, when it is a whole Name element, and when it follows
            ' a dot.
            oldString = """" & originalFileName
            newString = """" & uniqueFileName
            replacement = New DictionaryEntry(oldString, newString)
            arrayForNameReplacement.Add(replacement)

            oldString = "\" & originalFileName & ".html"
            newString = "\" & uniqueFileName & ".html"
            replacement = New DictionaryEntry(oldString, newString)
            arrayForNameReplacement.Add(replacement)

            oldString = "<Name>" & originalFileName & "</Name>"
            newString = "<Name>" & uniqueFileName & "</Name>"
            replacement = New DictionaryEntry(oldString, newString)
            arrayForNameReplacement.Add(replacement)

            oldString = "." & originalFileName
            newString = "." & uniqueFileName
            replacement = New DictionaryEntry(oldString, newString)
            arrayForNameReplacement.Add(replacement)


          ElseIf IsType("Menu", fileContent) Then

            Dim isDefaultMenu As Boolean = False
            ' The default menu is the one whose definition path ends in \Menu-<theme>.xml; its new
            ' location is stored as the DefaultMenuLocation option.
            If cbfFile.EndsWith("\Menu-" & theme & ".xml", StringComparison.InvariantCulture) Then
              isDefaultMenu = True
            End If

            ' Move the cbf file
            If System.IO.File.Exists(cbfFile) = True Then
              newFilename = cbfFile.Replace("OtherComponents", "Menu Panels")
              newFilename = newFilename.Replace(originalFileName, uniqueFileName)
              MoveFile(cbfFile, newFilename)
              ShowMovedRenamedMessage(cbfFile, newFilename)
            End If

            ' Move the iml file
            If System.IO.File.Exists(imlLayoutFile) = True Then
              newFilename = imlLayoutFile.Replace("OtherComponents", "Menu Panels")
              newFilename = newFilename.Replace(originalFileName, uniqueFileName)
              MoveFile(imlLayoutFile, newFilename)
              ShowMovedRenamedMessage(imlLayoutFile, newFilename)
            End If

            ' Move the aspx file
            If System.IO.File.Exists(aspxFile) = True Then
              newFilename = aspxFile.Replace("OtherComponents", "Menu Panels")
              newFilename = newFilename.Replace(originalFileName, uniqueFileName)
              MoveFile(aspxFile, newFilename)
              ShowMovedRenamedMessage(aspxFile, newFilename)
            End If

            ' Move the htm file
            newFilename = itemCreatedFileContent.Replace("OtherComponents", "Menu Panels")
            newFilename = newFilename.Replace(originalFileName, uniqueFileName)
            MoveFile(itemCreatedFileContent, newFilename)
            ShowMovedRenamedMessage(itemCreatedFileContent, newFilename)

            ' Move the json file
            newFilename = layout.Replace("OtherComponents", "Menu Panels")
            newFilename = newFilename.Replace(originalFileName, uniqueFileName)
            MoveFile(layout, newFilename)
            ShowMovedRenamedMessage(layout, newFilename)

            ' At this point newFilename is the moved layout file's path; it is stored relative to
            ' _appPath.
            If isDefaultMenu = True Then
              ' set DefaultMenuLocation option value to be this value
              AppInfoSettings.Current.SetOptionValue("DefaultMenuLocation", BaseClasses.Utils.FileUtils.GetRelativePathFromFullPath(_appPath, newFilename), Nothing, DeviceSizeEnum.Large)
            End If

            Dim oldString As String
            Dim newString As String

            'fix up the InputFileReplace.txt file
            oldString = System.IO.Path.GetFileName(System.IO.Path.GetDirectoryName(componentFile)) & "\" & _
                        System.IO.Path.GetFileNameWithoutExtension(componentFile)
            newString = System.IO.Path.GetFileName(System.IO.Path.GetDirectoryName(newFilename)) & "\" & _
                        System.IO.Path.GetFileNameWithoutExtension(newFilename)
            Dim replacement As New DictionaryEntry(oldString, newString)
            arrayForNameReplacement.Add(replacement)

            oldString = """" & originalFileName
            newString = """" & uniqueFileName
            replacement = New DictionaryEntry(oldString, newString)
            arrayForNameReplacement.Add(replacement)

            oldString = "\" & originalFileName & ".html"
            newString = "\" & uniqueFileName & ".html"
            replacement = New DictionaryEntry(oldString, newString)
            arrayForNameReplacement.Add(replacement)

            oldString = "<Name>" & originalFileName & "</Name>"
            newString = "<Name>" & uniqueFileName & "</Name>"
            replacement = New DictionaryEntry(oldString, newString)
            arrayForNameReplacement.Add(replacement)

            oldString = "." & originalFileName
            newString = "." & uniqueFileName
            replacement = New DictionaryEntry(oldString, newString)
            arrayForNameReplacement.Add(replacement)

            ' Replace all instances where the Layout attribute contains a file name as its value, 
            ' with the same value prefixed with "../Shared/"

            Dim cdfMenu As New ComponentDefinition
            ' Collects Layout attribute values from the menu definition. The hashtable keys are
            ' the upper-cased values, so a value repeated in any casing adds its pairs only once.
            Dim existingValuesHashTable As Hashtable
            Dim value As String
            cdfMenu.FromStrXml(fileContent)
            existingValuesHashTable = New Hashtable(50)
            For Each ag As ComponentAttributeGroup In cdfMenu.GetAttributeGroups.Values
              If (ag.IsAttributePresent("Layout")) Then
                value = ag.GetAttribute("Layout", Nothing)
                ' Missing or blank values are skipped. Only values with no slash or backslash get
                ' the ../Shared/ prefix; values that already contain a path are left alone.
                If (value IsNot Nothing AndAlso _
                  value.Trim <> "" AndAlso _
                  existingValuesHashTable.Contains(BaseClasses.Utils.StringUtils.InvariantUCase(value)) = False) Then
                  existingValuesHashTable.Add(BaseClasses.Utils.StringUtils.InvariantUCase(value), "Added")
                  'Dealing with a jpg or gif file.
                  If value.IndexOf("\", StringComparison.InvariantCulture) < 0 AndAlso _
                     value.IndexOf("/", StringComparison.InvariantCulture) < 0 Then
                    ' does not contain \, or /
                    ' these are files that were graphic files with no path 

                    'modify the HTML file  
                    oldString = "FILE=""" & System.Web.HttpUtility.HtmlDecode(value) & """"
                    ' The HTML side uses the HTML-decoded value inside a FILE attribute, while the
                    ' definition side uses the raw value inside a Layout element.
                    newString = "FILE=""" & "../Shared/" & System.Web.HttpUtility.HtmlDecode(value) & """"
                    replacement = New DictionaryEntry(oldString, newString)
                    arrayForNameReplacement.Add(replacement)

                    'modify the cbf files
                    oldString = "<Layout>" & value & "</Layout>"
                    newString = "<Layout>" & "../Shared/" & value & "</Layout>"
                    replacement = New DictionaryEntry(oldString, newString)
                    arrayForNameReplacement.Add(replacement)

                  End If

                End If
              End If
            Next


          Else

            ' Move the cbf file
            newFilename = componentFile.Replace("OtherComponents", "Shared")
            ' Components of any other type move to Shared. Only the component file itself is
            ' moved, and no replacement pairs are recorded.
            newFilename = newFilename.Replace(originalFileName, uniqueFileName)
            MoveFile(componentFile, newFilename)

          End If

        End If

      Next componentFile

      ShowMigrationMessage("Copied the content of " & System.IO.Path.Combine(_appPath, "OtherComponents") & " into " & System.IO.Path.Combine(_appPath, "Shared"))

      ' Called once, after every file listed from OtherComponents has been handled.
      DeleteDirectory(System.IO.Path.Combine(_appPath, "OtherComponents"), True)
      ShowMigrationMessage("Deleted the " & System.IO.Path.Combine(_appPath, "OtherComponents") & " directory.")
      Return arrayForNameReplacement
    End Function

    ''' <summary>
    ''' Moves every file from OtherPages into Shared under the same file name, then deletes
    ''' OtherPages. No rename pairs are produced.
    ''' </summary>
    Private Sub CopyOtherPages()
      Dim newFolder As String = System.IO.Path.Combine(_appPath, "Shared")
      If System.IO.Directory.Exists(newFolder) = False Then
        System.IO.Directory.CreateDirectory(newFolder)
      End If

      ' get all the files from OtherPages
      Dim folderToRenameIn As String() = System.IO.Directory.GetFiles(System.IO.Path.Combine(_appPath, "OtherPages"))

      Dim componentFile As String
      For Each componentFile In folderToRenameIn

        ' The new path replaces every occurrence of OtherPages in the full path.
        Dim newFilename As String = componentFile.Replace("OtherPages", "Shared")
        MoveFile(componentFile, newFilename)

      Next componentFile

      ShowMigrationMessage("Copied the content of " & System.IO.Path.Combine(_appPath, "OtherPages") & " to " & System.IO.Path.Combine(_appPath, "Shared"))
      DeleteDirectory(System.IO.Path.Combine(_appPath, "OtherPages"), True)
    End Sub

#End Region

    ''' <summary>
    ''' Handles an .html panel or page that has a same-named .xml definition. It runs the page
    ''' template and binding fixes, then inserts a GEN:Template line at the start of the builder for
    ''' Header, Footer or Menu panels. Returns False when there is no sibling .xml, and True
    ''' otherwise, even when no template line is added.
    ''' </summary>
    Private Function FixFileTemplates(ByVal filePath As String, ByVal fileContentsBldr As Text.StringBuilder) As Boolean

      If Not System.IO.Path.GetExtension(filePath).Equals(".html") Then
        Return False
      End If
      Dim xmlFilePath As String = System.IO.Path.GetDirectoryName(filePath) & "\" & System.IO.Path.GetFileNameWithoutExtension(filePath) & ".xml"
      If Not System.IO.File.Exists(xmlFilePath) Then
        Return False
      End If

      Dim xmlFileContents As String
      xmlFileContents = SharedUtils.GetFileContent(xmlFilePath)

      ' Fixing the template stuff  - for the page template and the bindings.

      ' check to see if this is a Page... if so... do the page template stuff.

      Dim isPage As Boolean = IsType("Page", xmlFileContents)

      ' This runs before the insertions below, so the template line ends up first in the text
      ' whatever this call changes.
      FixPageTemplatesAndBindings(filePath, xmlFilePath, fileContentsBldr, isPage)

      ' The checks run in the order Header, Footer, Menu, and the first match wins.
      If IsType("Header", xmlFileContents) Then
        fileContentsBldr.Insert(0, ("<GEN:Template Type=""Header"" Description=""Standard header panel."" />" & vbCrLf))
      ElseIf IsType("Footer", xmlFileContents) Then
        fileContentsBldr.Insert(0, ("<GEN:Template Type=""Footer"" Description=""Standard footer panel."" />" & vbCrLf))
      ElseIf IsType("Menu", xmlFileContents) Then
        ' It is a menu component 
        Dim menuTemplateString As String = "<GEN:TEMPLATE DESCRIPTION=""Standard menu panel."" TYPE=""Menu"" FILE=""Menu Panels\{0}.html"" />" & vbCrLf
        Dim thisValue As String
        Dim theme As String = CType(AppInfoSettings.Current.GetOptionValue("Theme", Nothing, DeviceSizeEnum.Large), String)
        ' A missing or blank theme, and the K2 theme, all fall back to Everest.
        If theme Is Nothing OrElse _
           theme.Trim = "" OrElse _
           theme = "K2" Then
          theme = "Everest"
        End If

        ' The template's FILE value is built from the base name of the theme's menu setting, or
        ' HorizontalMenu when that setting is empty. Example: a setting of Menus\VerticalMenu.xml
        ' yields FILE="Menu Panels\VerticalMenu.html".
        thisValue = ThemeSettings.Current.Menu(theme, DeviceSizeEnum.Large)
        If thisValue IsNot Nothing AndAlso _
           thisValue.Trim <> "" Then
          thisValue = System.IO.Path.GetFileNameWithoutExtension(thisValue)
        Else
          thisValue = "HorizontalMenu"
        End If

        fileContentsBldr.Insert(0, String.Format(menuTemplateString, thisValue))
      End If

      Return True


    End Function

  End Class

End Namespace
