' Builds designer component definition (CDF) files from page definitions, and creates new pages,
' user controls and master pages. BuildPage saves a definition to a temporary XML file and runs it
' through two XSLT stylesheets that Initialize compiles once into shared fields. One stylesheet
' yields component XML; the other yields a layout definition that is deserialized and embedded.
' The result is written only when the file content differs. CreateNewPage picks a folder and a
' free name, then feeds a blank template to BuildPage or rewrites a theme template for master
' pages. UpdateCdf merges regenerated component XML into an existing CDF. Initialize must run
' before any transform.
#Region "Imports statements"

Option Strict On
Option Explicit On

Imports Microsoft.VisualBasic
Imports System
Imports System.IO
Imports System.Collections
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Xml
Imports System.Xml.Xsl
Imports System.Xml.Serialization

Imports GalvaVik.DesignerUI.PageBuilder
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.Cdf.Constants
Imports GalvaVik.Designer.SchemaManagement

Imports BaseClasses.Utils
Imports BaseClasses.Utils.TypeConversionUtils
Imports GalvaVik.Designer.BaseClasses

#End Region ' Imports statements


#Region "Build page from tool"

Namespace Designer
    ''' <summary>
    ''' Holds only shared members and is used without instances. Its compiled transforms, transform
    ''' argument list and file-naming counters are therefore one set of state for the whole process.
    ''' </summary>
    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
    Friend Class PageCreator

#Region "Variables and Constants"
        Private Const RecordControl As String = "RecordControl"
        Private Const TableControl As String = "TableControl"
        ''' <summary>
        ''' TabContainer and TabPanel are compared with a compositor's Type attribute in UpdateCdf,
        ''' UpdateCDFComponent and UpdateAttributes, so those tab compositors get their placement
        ''' attributes refreshed during a merge.
        ''' </summary>
        Private Const TabContainer As String = "TabContainer"
        Private Const TabPanel As String = "TabPanel"

        Private Const TABLE As String = "TABLE"
        Private Const RECORD As String = "RECORD"

        ''' <summary>
        ''' The chosen value's name, upper-cased with the invariant culture, is handed to the
        ''' component stylesheet as gOutputType. For example, PageType.Cbf becomes the parameter
        ''' value "CBF".
        ''' </summary>
        <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
        Friend Enum PageType
            Cbf
            Html
        End Enum 'PageType

        Private Shared _schemaManager As SchemaManagement.SchemaManager
        Private Shared _pageDef As PageDefinition

#Region "Variables for XSL based LayoutDefinition conversion"

        ''' <summary>
        ''' Compiled from PageTemplates\Page.xsl by Initialize. It turns a saved page definition
        ''' file into component XML. It stays Nothing until Initialize runs, so BuildFromXSL fails
        ''' with a null reference if called before it.
        ''' </summary>
        Private Shared _XSLCBFTransform As XslCompiledTransform
        ''' <summary>
        ''' Compiled from LayoutTemplates\Page.xsl, a different folder with the same file name. It
        ''' produces the layout definition XML that BuildPage and GetLayoutDefinition deserialize
        ''' into a LayoutDefinition.
        ''' </summary>
        Private Shared _XSLLayoutTransform As XslCompiledTransform
        Private Shared _XSLLayoutTransformForSP As XslCompiledTransform

        ''' <summary>
        ''' Replaced with a new list on every BuildFromXSL and BuildLayoutDef call, so it only ever
        ''' carries the parameters of the most recent transform.
        ''' </summary>
        Private Shared _XslArgs As XsltArgumentList
        ''' <summary>
        ''' The two True arguments enable the XSLT document() function and embedded script blocks,
        ''' which the Page.xsl stylesheets may rely on when they are compiled with these settings.
        ''' </summary>
        Private Shared _XSLSettings As New XsltSettings(True, True)
        ''' <summary>
        ''' Used by Load to resolve xsl:include and xsl:import references relative to the
        ''' stylesheet's own location.
        ''' </summary>
        Private Shared _XSLResolver As New XmlUrlResolver()

#End Region  ' "Variables for XSL based LayoutDefinition conversion"

        'When two pages are created with the same file name
        Private Shared fileNameIndex As Integer = 0
        ''' <summary>
        ''' Holds the base name for the numbering search in GetUniqueFileName. An empty string means
        ''' no search is in progress. GetUniqueFileName resets it, together with fileNameIndex, as
        ''' soon as it finds a free name.
        ''' </summary>
        Private Shared originalFileName As String = ""

#End Region ' "Variables and Constants"

#Region "Public Methods"
        '''<summary>
        ''' Initializes the XSLT object and other variables used for the XML conversions 
        ''' Also pre-compiles the XSL for faster execution
        ''' </summary>

        Friend Shared Sub Initialize()
            ' The early exit needs both transforms to be present. If only one was loaded, both are
            ' compiled again. Repeated calls therefore cost nothing once both exist.
            If _
                Not (IsNothing(_XSLCBFTransform)) AndAlso _
                Not (IsNothing(_XSLLayoutTransform)) _
            Then
                Exit Sub
            End If

            ' False disables XSLT debugging. Load compiles the stylesheet now, so a missing or
            ' malformed Page.xsl throws here rather than on the first page build.
            _XSLCBFTransform = New XslCompiledTransform(False)
            _XSLCBFTransform.Load( _
                SharedUtils.GetCombinedPath("PageTemplates", "", "Page.xsl"), _
                _XSLSettings, _
                _XSLResolver _
            )

            ' Same settings and resolver as the component transform. The only difference is the
            ' LayoutTemplates folder that GetCombinedPath resolves.
            _XSLLayoutTransform = New XslCompiledTransform(False)
            _XSLLayoutTransform.Load( _
                SharedUtils.GetCombinedPath("LayoutTemplates", "", "Page.xsl"), _
                _XSLSettings, _
                _XSLResolver _
            )

        End Sub
  
        ''' <summary>
        ''' Renames one property by stripping "Button-" from its name. For example,
        ''' "Button-CommandName" becomes "CommandName" with the same value. When the property is
        ''' absent, nothing changes. String.Replace removes every occurrence of "Button-", not only
        ''' a leading one.
        ''' </summary>
        Friend Shared Sub MoveMobileProperty( _
            ByVal btn As ComponentAttributeGroup, _
            ByVal propertyName As String _
        )
            Dim newPropertyName As String
            newPropertyName = propertyName.Replace("Button-", "")

            If btn.IsPropertyExists(propertyName, True) Then
                Dim value As String
                value = btn.GetPropertyString(propertyName, True, Nothing)
                ' The new name is written before the old one is removed, so the value is read
                ' while the original property still exists.
                btn.AddOrModifyProperty(newPropertyName, value, True)
                btn.RemoveProperty(propertyName, False)
            End If

        End Sub 'MoveMobileProperty

        '''<summary>
        ''' Change standard buttons to Mobile theme styled buttons
        ''' </summary>
        Friend Shared Sub ConvertToMobileThemeButton(ByVal btn As ComponentAttributeGroup)
            'Set the button image url based on the button name 
            Dim btnImageUrlString As String = ""
            ' Shared by the NewButton branch and the image branch. Each branch reads it fresh from
            ' the ToolTip attribute just before copying it into Alt.
            Dim btnToolTip As String

            ' Only these six exact names get a mobile image. Any other name leaves
            ' btnImageUrlString empty, so the image conversion below is skipped. For example,
            ' "CancelButton" maps to MobileButtonBack.png, while "CancelButton2" gets no image.
            Select Case btn.Name

                Case "CancelButton"
                    btnImageUrlString = "../Images/MobileButtonBack.png"
                Case "DeleteButton"
                    btnImageUrlString = "../Images/MobileButtonDelete.png"
                Case "EditButton"
                    btnImageUrlString = "../Images/MobileButtonEdit.png"
                Case "NewButton"
                    btnImageUrlString = "../Images/MobileButtonNew.png"
                Case "SaveButton"
                    btnImageUrlString = "../Images/MobileButtonSave.png"
                Case "SaveAndNewButton"
                    btnImageUrlString = "../Images/MobileButtonSaveAndNew.png"

            End Select

            ' Runs before the image conversion. It is keyed on the Button-ToolTip attribute, which
            ' the later MoveMobileProperty calls work on as a property rather than an attribute.
            If (btn.Name = "NewButton") Then
                If (btn.IsAttributePresent("Button-ToolTip")) Then
                    ' Set the New button's Alt tag to the ToolTip value
                    If btn.IsAttributePresent("ToolTip") Then
                        btnToolTip = btn.GetAttribute("ToolTip", Nothing)
                        btn.CreateOrUpdateAttribute("Alt", btnToolTip)
                    End If
                    ' Remove the Text (which is presently always null really)
                    If btn.IsAttributePresent("Button-Text") Then
                        btn.RemoveAttribute("Button-Text")
                    End If
                End If
            End If

            ' Only convert the buttons that have a mobile image
            ' No need to check for hidden visibility because if the button is hidden (display: "none") then it won't show up regardless.
            If (btnImageUrlString <> "") Then
                ' Switching the Type to ImageButton and dropping Layout is done only for buttons
                ' that received an image URL above.
                btn.UpdateAttribute("Type", "ImageButton")

                If btn.IsAttributePresent("Layout") Then
                    btn.RemoveAttribute("Layout")
                End If

                ' Modify properties
                MoveMobileProperty(btn, "Button-CausesValidation")
                ' These five renames run before Alt is filled from ToolTip, so the image button
                ' carries the unprefixed property names.
                MoveMobileProperty(btn, "Button-CommandName")
                MoveMobileProperty(btn, "Button-Consumers")
                MoveMobileProperty(btn, "Button-RedirectURL")
                MoveMobileProperty(btn, "Button-ToolTip")

                ' Set the buttons' Alt tags to the Tooltip values
                If btn.IsAttributePresent("ToolTip") Then
                    btnToolTip = btn.GetAttribute("ToolTip", Nothing)
                    btn.CreateOrUpdateAttribute("Alt", btnToolTip)
                End If
                ' Remove the Text (which is presently always null really)
                If btn.IsAttributePresent("Button-Text") Then
                    btn.RemoveAttribute("Button-Text")
                End If

                ' Within this block the name is one of the six exact names above. DeleteButton and
                ' NewButton therefore match none of these branches and get no PostBack, Text or
                ' ToolTip passthroughs. The other four get PostBack False and literal Btn: keys.
                If btn.Name.StartsWith("CancelButton") Then
                    btn.CreateOrUpdatePassthroughAttribute("PostBack", "False")
                    btn.CreateOrUpdatePassthroughAttribute("Text", "Btn:Back", _
                        Cdf.Generated.PassThroughValueType.Literal.ToString())
                    btn.CreateOrUpdatePassthroughAttribute("ToolTip", "Btn:Back", _
                        Cdf.Generated.PassThroughValueType.Literal.ToString())
                ElseIf btn.Name.StartsWith("EditButton") Then
                    btn.CreateOrUpdatePassthroughAttribute("PostBack", "False")
                    btn.CreateOrUpdatePassthroughAttribute("Text", "Btn:Edit", _
                        Cdf.Generated.PassThroughValueType.Literal.ToString())
                    btn.CreateOrUpdatePassthroughAttribute("ToolTip", "Btn:Edit", _
                        Cdf.Generated.PassThroughValueType.Literal.ToString())
                ElseIf btn.Name.StartsWith("SaveButton") Then
                    btn.CreateOrUpdatePassthroughAttribute("PostBack", "False")
                    btn.CreateOrUpdatePassthroughAttribute("Text", "Btn:Save", _
                        Cdf.Generated.PassThroughValueType.Literal.ToString())
                    btn.CreateOrUpdatePassthroughAttribute("ToolTip", "Btn:Save", _
                        Cdf.Generated.PassThroughValueType.Literal.ToString())
                ElseIf btn.Name.StartsWith("SaveAndNewButton") Then
                    btn.CreateOrUpdatePassthroughAttribute("PostBack", "False")
                    btn.CreateOrUpdatePassthroughAttribute("Text", "Btn:SaveNNew", _
                        Cdf.Generated.PassThroughValueType.Literal.ToString())
                    btn.CreateOrUpdatePassthroughAttribute("ToolTip", "Btn:SaveNNew", _
                        Cdf.Generated.PassThroughValueType.Literal.ToString())
                End If
                ' Set last, for every button that matched an image. The path is relative, e.g.
                ' "../Images/MobileButtonSave.png" for SaveButton.
                btn.CreateOrUpdatePassthroughAttribute("ImageUrl", btnImageUrlString)
            End If

            ' Add the mobile start page link to the menu button links, so we have a way to go back to start page.
            ' Note:  We will set this pass through attribute to be the same value as the Button-RedirectURL (project info Mobile Start Page url setting) which excludes the query string.
            If (btn.Name.StartsWith("MenuButton")) Then
                ' This test sits outside the image block and uses StartsWith. A name such as
                ' "MenuButton1" therefore gets the start-page redirect while keeping its original
                ' button type.
                btn.CreateOrUpdatePassthroughAttribute("Button-RedirectURL", _
                    ApplicationFunctions.GetMobileStartPagePath())
            End If

        End Sub 'ConvertToMobileThemeButton

        ''' <summary>
        ''' Produces and writes the CDF for one page definition. It saves pgDef to a temporary file,
        ''' builds and deserializes the layout, and runs the component transform. For mobile pages
        ''' it restyles the page buttons. It then stamps the checksum, normalizes true/false
        ''' passthroughs, and embeds the layout. The file at cdfPath is written only when its
        ''' content differs and writing is allowed. Exceptions are rethrown, and the temporary file
        ''' is deleted either way.
        ''' </summary>
        Friend Shared Sub BuildPage(ByVal pgDef As PageDefinition, ByVal cdfPath As String, ByVal schemaMan As SchemaManagement.SchemaManager)
            Dim namingFns As NewPageTransformCodeGen
            Dim cbfString As String
            Dim cbfCheckSum As String

            Dim layoutFns As LayoutTransformCodeGen

            Dim pgDefPath As String
            ' GetTempFileName creates an empty file under the temp folder. Both transforms read
            ' the saved definition from this one path, and the outer Finally deletes it.
            pgDefPath = System.IO.Path.GetTempFileName()
            PageDefinition.SaveToXML(pgDefPath, pgDef)
            Try
                layoutFns = New LayoutTransformCodeGen(pgDef, schemaMan)

                ' Convert pageDef panels to LayoutDefinition using the XSL templates
                Dim layoutDefStr As String
                ' A shared flag on LayoutTransformCodeGen is on only for the length of this layout
                ' transform. The inner Finally restores False even when the transform throws, so
                ' later layout transforms, such as the one in GetLayoutDefinition, start with it
                ' off.
                LayoutTransformCodeGen.EnableNonScrollingTitle = True
                Try
                    layoutDefStr = BuildLayoutDef(pgDefPath)
                Finally
                    LayoutTransformCodeGen.EnableNonScrollingTitle = False
                End Try

                Dim layoutReader As New StringReader(layoutDefStr)
                Dim layoutDefXmlReader As New XmlTextReader(layoutReader)
                ' Clearing the resolver stops the reader from fetching external DTDs or entities
                ' referenced by the transform output.
                layoutDefXmlReader.XmlResolver = Nothing
                Dim layoutSerializer As New XmlSerializer(GetType(LayoutDefinition))

                Dim layoutDef As LayoutDefinition
                ' Throws if the stylesheet output does not match the XmlSerializer shape of
                ' LayoutDefinition. The outer Finally still removes the temporary file.
                layoutDef = CType(layoutSerializer.Deserialize(layoutDefXmlReader), LayoutDefinition)

                cbfCheckSum = ""
                namingFns = New NewPageTransformCodeGen(pgDef, schemaMan)

                ' The empty checksum passed here becomes the gCheckSum parameter. The real value
                ' is computed later from the final component string, after any mobile changes.
                cbfString = BuildFromXSL(pgDefPath, PageType.Cbf, namingFns, cbfCheckSum)

                CacheUtils.RemoveFile(cdfPath)

                Dim cdfExisted As Boolean
                cdfExisted = File.Exists(cdfPath)
                ' Only the first panel decides whether the page is mobile. A page with Panels set
                ' to Nothing or empty is treated as non-mobile and keeps its buttons unchanged.
                If _
                    Not (IsNothing(pgDef.Panels)) AndAlso _
                    pgDef.Panels.Count > 0 AndAlso _
                    pgDef.Panels(0).DeviceSizeEnum = Cdf.Constants.DeviceSizeEnum.Small _
                Then
                    Dim mobilePage As ComponentDefinition
                    mobilePage = New ComponentDefinition()
                    ' The component XML is parsed into a ComponentDefinition so buttons can be
                    ' edited as compositors, then serialized back into cbfString.
                    mobilePage.FromStrXml(cbfString)
                    Dim mobileBtns() As ComponentAttributeGroup
                    mobileBtns = mobilePage.GetCompositors("")

                    Dim btnDef As ButtonControl
                    ' Only page buttons that also exist as compositors in the generated XML are
                    ' converted. Definitions without a matching compositor are passed over.
                    For Each btnDef In pgDef.PageButtons
                        If mobilePage.IsCompositorExisting(btnDef.Name) Then
                            Dim mobileBtn As ComponentAttributeGroup = _
                                mobilePage.GetCompositor(btnDef.Name, False)
                            ' Convert the buttons to Mobile theme buttons
                            ConvertToMobileThemeButton(mobileBtn)
                        End If ' If
                    Next btnDef
                    cbfString = mobilePage.ToStrXml()
                End If 'mobile
                ' Computed over the final component string, so the checksum reflects the mobile
                ' button edits made just above.
                cbfCheckSum = PredefinedPageManger.GetCheckSum(cbfString)

                Dim cdfComponent As New ComponentDefinition()
                cdfComponent.FromStrXml(cbfString)
                ' The checksum is stored only if the stylesheet already emitted a CheckSum self
                ' attribute. Without that attribute, the written file carries no checksum.
                If cdfComponent.IsSelfAttributeExisting("CheckSum") Then
                    cdfComponent.CreateOrUpdateSelfAttribute("CheckSum", cbfCheckSum)
                End If
                Dim ComponentAttributeGroups() As ComponentAttributeGroup = cdfComponent.GetCompositors("")
                ' Normalizes passthrough values in each compositor. For example, "Visible" =
                ' "true" becomes "True". The comparison is case-sensitive, so "TRUE" or "True" are
                ' left as they are.
                For Each cag As ComponentAttributeGroup In ComponentAttributeGroups
                    'convert true to trueliteral; false to falseliteral
                    If cag.PassthroughList IsNot Nothing Then
                        Dim key As String
                        ' Matching keys are collected first and updated afterwards, because
                        ' changing a dictionary while its enumerator is active invalidates the
                        ' enumerator.
                        Dim CagEnu As IDictionaryEnumerator = cag.PassthroughList.GetEnumerator()
                        Dim listTrue As List(Of String) = New List(Of String)()
                        Dim listFalse As List(Of String) = New List(Of String)()
                        While CagEnu.MoveNext()
                            If CagEnu.Value.ToString() = "true" Then
                                listTrue.Add(CagEnu.Key.ToString())
                            ElseIf CagEnu.Value.ToString() = "false" Then
                                listFalse.Add(CagEnu.Key.ToString())
                            End If
                        End While
                        For Each key In listTrue
                            cag.CreateOrUpdatePassthroughAttribute(key, "True")
                        Next
                        For Each key In listFalse
                            cag.CreateOrUpdatePassthroughAttribute(key, "False")
                        Next
                    End If
                Next

                If layoutDef IsNot Nothing Then
                    ' The layout is re-serialized through GetXMLstring and embedded before the
                    ' comparison below, so a layout-only change still counts as a content change.
                    cdfComponent.SetLayoutDefinition(layoutDef.GetXMLstring(), True)
                End If

                ' Call to generate CDF file 
                If _
                    Not (PageUtils.AreFileAndStringIdentical(cdfPath, cdfComponent.ToStrXml())) AndAlso _
                    PageUtils.IsWriteAllowed(cdfPath, False, True, "saved", False) _
                Then
                    ' The file is written and then reformatted while holding the lock on the
                    ' BuildMenuHandler type object. Other code locking the same object cannot
                    ' interleave with this write. The comparison before it leaves files with
                    ' identical content untouched, and IsWriteAllowed is only consulted when the
                    ' content differs.
                    SyncLock GetType(DesignerUI.BuildMenuHandler)
                        cdfComponent.PrintToFile(cdfPath)
                        PrettyXMLWriter(cdfPath)
                    End SyncLock
                End If
            Catch ex As Exception
                Throw ex
            Finally
                ' Runs on success and on failure, so the temporary page definition file never
                ' outlives the call.
                File.Delete(pgDefPath)
            End Try
        End Sub

        ''' <summary>
        ''' Runs only the component transform, with no layout embedding, mobile button conversion,
        ''' passthrough normalization or file write. Any exception is swallowed and Nothing is
        ''' returned, so callers must check for Nothing.
        ''' </summary>
        Friend Shared Function GetCBFComponets(ByVal pgDef As PageDefinition, ByVal schemaMan As SchemaManagement.SchemaManager) As ComponentDefinition
            Dim cbfString As String
            Dim cbfCheckSum As String
            Dim cdfComponent As New ComponentDefinition()
            Dim pgDefPath As String = System.IO.Path.GetTempFileName()
            PageDefinition.SaveToXML(pgDefPath, pgDef)
            Try
                cbfCheckSum = ""
                Dim namingFns As New NewPageTransformCodeGen(pgDef, schemaMan)
                cbfString = BuildFromXSL(pgDefPath, PageCreator.PageType.Cbf, namingFns, cbfCheckSum)
                cbfCheckSum = PredefinedPageManger.GetCheckSum(cbfString)
                cdfComponent.FromStrXml(cbfString)
            Catch ex As Exception

                ' Returning from the Catch block still runs Finally, so the temporary file is
                ' deleted on failure as well.
                Return Nothing
            Finally
                File.Delete(pgDefPath)
            End Try
            Return cdfComponent
        End Function

        ''' <summary>
        ''' Runs only the layout transform and returns the deserialized LayoutDefinition. Unlike
        ''' BuildPage, it does not switch on LayoutTransformCodeGen.EnableNonScrollingTitle. Any
        ''' failure in saving, transforming or deserializing returns Nothing.
        ''' </summary>
        Friend Shared Function GetLayoutDefinition(ByVal pgDef As PageDefinition, ByVal schemaMan As SchemaManagement.SchemaManager, Optional ByVal removeRootLayout As Boolean = True) As LayoutDefinition
            Dim pgDefPath As String = System.IO.Path.GetTempFileName()
            PageDefinition.SaveToXML(pgDefPath, pgDef)
            Try
                Dim layoutFns As New LayoutTransformCodeGen(pgDef, schemaMan)
                Dim layoutDefString As String = BuildLayoutDef(pgDefPath)

                Dim layoutReader As New StringReader(layoutDefString)
                Dim layoutDefXmlReader As New XmlTextReader(layoutReader)
                layoutDefXmlReader.XmlResolver = Nothing
                Dim layoutSerializer As New XmlSerializer(GetType(LayoutDefinition))

                Dim layoutDef As LayoutDefinition = _
                    CType(layoutSerializer.Deserialize(layoutDefXmlReader), LayoutDefinition)
                If removeRootLayout Then
                    ' By default, entries of type RootLayout are stripped from the result. Pass
                    ' False to keep them.
                    layoutDef.RemoveLayoutByType(LayoutType.RootLayout)
                End If
                Return layoutDef
            Catch ex As Exception
                Return Nothing
            Finally
                File.Delete(pgDefPath)
            End Try
        End Function

        ''' <summary>
        ''' Fills a fresh argument list with gOutputType and gCheckSum, transforms the page
        ''' definition file with the compiled component stylesheet, and returns the output text.
        ''' Initialize must have loaded _XSLCBFTransform first.
        ''' </summary>
        Private Shared Function BuildFromXSL(ByVal pageDefFilename As String, _
                                            ByVal outputType As PageType, _
                                            ByVal namingFns As NewPageTransformCodeGen, Optional ByVal checkSum As String = "") As String
            Dim writer As StringWriter = New StringWriter

            'create the argument list 
            _XslArgs = New XsltArgumentList
            ' For example, PageType.Cbf reaches the stylesheet as "CBF".
            _XslArgs.AddParam("gOutputType", "", StringUtils.InvariantUCase(outputType.ToString))
            _XslArgs.AddParam("gCheckSum", "", checkSum)

            ' The string overload of Transform opens and reads the file at pageDefFilename itself,
            ' so the definition must already be saved there.
            _XSLCBFTransform.Transform(pageDefFilename, _XslArgs, writer)
            Return writer.ToString()
        End Function

        ''' <summary>
        ''' Runs the compiled layout stylesheet with an empty argument list over the saved panel
        ''' file and returns the output text. Initialize must have loaded _XSLLayoutTransform first.
        ''' </summary>
        Private Shared Function BuildLayoutDef(ByVal pnlFileName As String) As String
            Dim outStr As New StringWriter
            _XslArgs = New XsltArgumentList
            _XSLLayoutTransform.Transform(pnlFileName, _XslArgs, outStr)
            Return outStr.ToString()
        End Function

        ''' <summary>
        ''' The Layout parameter is a file path. The file is read through CacheUtils, parsed with
        ''' external resolution disabled, and written back by SharedUtils.WriteXmlFile. Malformed
        ''' content makes LoadXml throw an XmlException before anything is rewritten.
        ''' </summary>
        Friend Shared Sub PrettyXMLWriter(ByVal Layout As String)
            Dim xmlDoc As XmlDocument
            xmlDoc = New XmlDocument()
            xmlDoc.XmlResolver = Nothing

            xmlDoc.LoadXml(CacheUtils.GetFile(Layout))
            SharedUtils.WriteXmlFile(Layout, xmlDoc)

        End Sub
        ''' <summary>
        ''' Creates a new page, user control or master page, for pageType "Page", "UserControl" or
        ''' "Master". It returns the created name with its extension, e.g. "MyPage1.aspx", and
        ''' raises an entity-added event for the designer tree. It returns "" for an empty type or
        ''' when no file results, and Nothing when the target already exists. Any other pageType
        ''' builds nothing and returns "" unless a file already sits at the computed path.
        ''' </summary>
        Friend Shared Function CreateNewPage _
        ( _
            ByVal pageType As String, _
            Optional ByVal masterPageName As String = "Blank", _
            Optional ByVal filenamePrefix As String = "MyPage", _
            Optional ByVal folder As String = Nothing, _
            Optional ByVal deviceSize As Cdf.Constants.DeviceSizeEnum = Cdf.Constants.DeviceSizeEnum.Large, _
            Optional ByRef pathForStartPage As String = Nothing _
        ) As String

            ' Check for null/empty 
            If (pageType Is Nothing OrElse pageType.Trim() = "") Then
                ' Whitespace-only types are rejected too, because the test trims before comparing.
                MsgBox("Empty Page Type", MsgBoxStyle.Information, "Empty Page Type")
                Return ""
            End If

            ' Page Definition object
            Dim newPageDef As PageDefinition = Nothing

            ' File part variables
            Dim filenameSuffix As String = ""
            Dim filenameBase As String = ""
            Dim filenameExtension As String
            Dim filePath As String
            Dim masterName As String
            Dim newPageFolder As String = ""

            ' Small devices get "Mobile" appended to the prefix, e.g. "MyPage" becomes
            ' "MyPageMobile". The master name gets the suffix only for non-Page types, so a small
            ' UserControl with "Blank" uses "BlankMobile", while a small Page keeps "Blank".
            Select Case deviceSize
                Case Cdf.Constants.DeviceSizeEnum.Small
                    filenamePrefix &= "Mobile"

                    If pageType <> "Page" Then
                        masterPageName &= "Mobile"
                    End If
            End Select

            Dim masterPageDeviceSize As Cdf.Constants.DeviceSizeEnum
            ' Looked up from the possibly suffixed master name. It later picks the mobile blank
            ' template for pages and the "Mobile Master Pages" folder for master pages.
            masterPageDeviceSize = _
                PageUtils.GetMasterPageDeviceSize(masterPageName, False)

            ' Without a folder, the target comes from the tree selection and the name is numbered
            ' until free. With a folder, the prefix is used as given, and the call is refused if
            ' its .xml file already exists.
            If IsNothing(folder) Then
                newPageFolder = GetNewPageDirectory()
                filenameBase = GetUniqueFileName(filenamePrefix)

            Else
                newPageFolder = SharedUtils.GetApplicationDirectory() & "\" & folder

                ' Check for file already exist 
                If File.Exists(newPageFolder & "\" & filenamePrefix & ".xml") Then
                    ' The caller's pathForStartPage is cleared so it does not point at a page that
                    ' was never created.
                    pathForStartPage = Nothing
                    MsgBox("File Exists", MsgBoxStyle.Information, "File Exists")
                    Return Nothing
                End If

                ' Filled only when the caller passed a non-Nothing value, and only in this
                ' explicit-folder branch. The path always ends in ".aspx", whatever the page type.
                If (Not (IsNothing(pathForStartPage))) Then
                    pathForStartPage = FileUtils.GetRelativePathFromFullPath( _
                        SharedUtils.GetApplicationDirectory(), _
                        newPageFolder & "\" & filenamePrefix & ".aspx" _
                    )
                End If
                filenameBase = filenamePrefix
            End If

            ' Joins the name FileUtils.GetFileName returns for the folder with the base name. For
            ' example, "Pages" and "MyPage1" give "Pages\MyPage1.xml". This becomes the Layout
            ' value in the definition.
            Dim layoutName As String = _
                System.IO.Path.Combine( _
                    FileUtils.GetFileName(newPageFolder), _
                    filenameBase & ".xml" _
                )

            ' This is the CDF path that BuildPage or the master branch writes, and that the final
            ' File.Exists check tests.
            filePath = SharedUtils.GetApplicationPath("", layoutName, "")
            masterName = masterPageName

            ' Stays empty unless a case completes. A Master whose theme template is missing keeps
            ' "".
            filenameExtension = ""

            Select Case pageType
                Case "Page"
                    ' Make the new page defn object from the page defn file
                    Dim pageDefFile As FileInfo

                    ' The blank template follows the master page's device size, not the deviceSize
                    ' argument.
                    If masterPageDeviceSize = Cdf.Constants.DeviceSizeEnum.Small Then
                        pageDefFile = New FileInfo(CommonUtils.GetPageDefinitionFilePath("", "Blank Page Mobile.xml"))
                    Else
                        pageDefFile = New FileInfo(CommonUtils.GetPageDefinitionFilePath("", "Blank Page.xml"))
                    End If
                    newPageDef = PageDefinition.GetFromXML(pageDefFile)

                    ' Only an exact "Mobile" master name triggers this. Small pages never add the
                    ' suffix to masterPageName, so this happens only when the caller passes
                    ' "Mobile" itself.
                    If masterPageName = "Mobile" Then
                        newPageDef.Self.Title = AppInfoSettings.Current.GetOptionString("Name", Nothing, "", Cdf.Constants.DeviceSizeEnum.Large)
                        newPageDef.Self.PageTitle = AppInfoSettings.Current.GetOptionString("Name", Nothing, "", Cdf.Constants.DeviceSizeEnum.Large)
                    End If

                    With newPageDef.Self
                        .Name = filenameBase
                        .GenerateDirectory = FileUtils.GetFileName(newPageFolder)
                        .Layout = layoutName
                        .DisplayName = filenameBase
                        .Type = "Page"
                        .RootLayout = "Page"
                        ' The master path combines the possibly suffixed master name with the
                        ' requested device size.
                        .MasterLayout = CommonUtils.GetMasterPageFilePath(masterName, deviceSize, "Master Pages")
                        Dim applicationType As SharedUtils.ApplicationProjectType
                        applicationType = AppInfoSettings.Current.GetAppType()
                        ' The top-level master option is applied only for WebApplicationForDotNet
                        ' projects. Only the Large branch sets the popup and new-window masters;
                        ' small pages keep whatever the template holds for them.
                        Select Case deviceSize
                            Case Cdf.Constants.DeviceSizeEnum.Small
                                .DeviceSize = "Small"
                                If applicationType = SharedUtils.ApplicationProjectType.WebApplicationForDotNet Then
                                    .TopMasterLayout = AppInfoSettings.Current.GetOptionString("DefaultTopLevelMasterPageMobile", "NewPageOptions/MasterPages", "", Cdf.Constants.DeviceSizeEnum.Large)
                                End If
                            Case Else
                                .DeviceSize = "Large"
                                If applicationType = SharedUtils.ApplicationProjectType.WebApplicationForDotNet Then
                                    .TopMasterLayout = AppInfoSettings.Current.GetOptionString("DefaultTopLevelMasterPage", "NewPageOptions/MasterPages", "", Cdf.Constants.DeviceSizeEnum.Large)
                                End If
                                'modal forms 
                                .PopupMasterLayout = "../Master Pages/Popup.master"
                                .NewWindowMasterLayout = "../Master Pages/Blank.master"
                        End Select
                    End With
                    filenameExtension = ".aspx"

                ' User controls always use the non-mobile blank template, DeviceSize "Large" and a
                ' Large master lookup, even when deviceSize is Small. Only the name and master
                ' name carry the Mobile suffix.
                Case "UserControl"
                    Dim userControlDefFile As FileInfo
                    userControlDefFile = New FileInfo(CommonUtils.GetPageDefinitionFilePath("", "Blank Page.xml"))
                    newPageDef = PageDefinition.GetFromXML(userControlDefFile)

                    With newPageDef.Self
                        .Name = filenameBase
                        .GenerateDirectory = FileUtils.GetFileName(newPageFolder)
                        .DeviceSize = "Large"
                        .Layout = layoutName
                        .DisplayName = filenameBase

                        .Type = "UserControl"
                        .RootLayout = "UserControl"

                        .MasterLayout = CommonUtils.GetMasterPageFilePath(masterName, Cdf.Constants.DeviceSizeEnum.Large, "Master Pages")

                        .PopupMasterLayout = "../Master Pages/Popup.master"
                        .NewWindowMasterLayout = "../Master Pages/Blank.master"
                    End With
                    filenameExtension = ".ascx"

                ' Master pages do not go through BuildPage. The theme's template text is edited as
                ' a string, parsed, adjusted and written straight to filePath. newPageDef stays
                ' Nothing, so the BuildPage call below is skipped.
                Case "Master"
                    Dim masterPageFilePath As String
                    Dim masterPageFullPath As String
                    ' A relative path such as "Master Pages\Blank.xml". It is placed under the
                    ' Design Themes folder for the current theme further down.
                    masterPageFilePath = Path.Combine("Master Pages", masterPageName & ".xml")
                    Dim applicationType As SharedUtils.ApplicationProjectType
                    applicationType = AppInfoSettings.Current.GetAppType()
                    Dim getContentPlaceHolderId As String = ""
                    Dim tagPlaceHolderContent As String = ""
                    Dim tagPlaceHolderMain As String = ""
                    Dim tagPlaceHolderPageTitle As String = ""
                    Dim tagPlaceHolderScriptManager As String = ""
                    Dim tagPlaceHolderScriptMobile As String = ""
                    Dim tagMainToMatchInTemplate As String = ""
                    Dim tagToMatchInTemplate As String = ""
                    Dim tempString As String = ""
                    ' Each placeholder ID starts from a default and is replaced by its option only
                    ' when the option is non-blank. For example, an empty
                    ' ContentPlaceHolderId_PlaceHolderMain leaves "PlaceHolderMain".
                    Select Case applicationType
                        Case SharedUtils.ApplicationProjectType.WebApplicationForSharePoint
                            tagPlaceHolderMain = "PlaceHolderMain"
                            getContentPlaceHolderId = AppInfoSettings.Current.GetOptionString("ContentPlaceHolderId_PlaceHolderMain", "NewPageOptions/MasterPages", "", Cdf.Constants.DeviceSizeEnum.Large)
                            If Not IsNothing(getContentPlaceHolderId) AndAlso getContentPlaceHolderId.Trim <> "" Then
                                tagPlaceHolderMain = AppInfoSettings.Current.GetOptionString("ContentPlaceHolderId_PlaceHolderMain", "NewPageOptions/MasterPages", "", Cdf.Constants.DeviceSizeEnum.Large)
                            End If
                            tagPlaceHolderPageTitle = "PlaceHolderPageTitle"
                            getContentPlaceHolderId = AppInfoSettings.Current.GetOptionString("ContentPlaceHolderId_PlaceHolderPageTitle", "NewPageOptions/MasterPages", "", Cdf.Constants.DeviceSizeEnum.Large)
                            If Not IsNothing(getContentPlaceHolderId) AndAlso getContentPlaceHolderId.Trim <> "" Then
                                tagPlaceHolderPageTitle = AppInfoSettings.Current.GetOptionString("ContentPlaceHolderId_PlaceHolderPageTitle", "NewPageOptions/MasterPages", "", Cdf.Constants.DeviceSizeEnum.Large)
                            End If
                            tagPlaceHolderContent = "PageContent"
                            getContentPlaceHolderId = AppInfoSettings.Current.GetOptionString("ContentPlaceHolderID", "NewPageOptions/MasterPages", "", Cdf.Constants.DeviceSizeEnum.Large)
                            If Not IsNothing(getContentPlaceHolderId) AndAlso getContentPlaceHolderId.Trim <> "" Then
                                tagPlaceHolderContent = AppInfoSettings.Current.GetOptionString("ContentPlaceHolderID", "NewPageOptions/MasterPages", "", Cdf.Constants.DeviceSizeEnum.Large)
                            End If

                            'the master page content will be changed according to the passed master to the page
                            'Everybody uses the one default master table that makes placeholder ids point to {ContentPlaceHolderId_PlaceHolderMain}
                            'so that we replace it with place holder ID of the new defined master
                            tagMainToMatchInTemplate = "{ContentPlaceHolderId_PlaceHolderMain}"
                            ' tempString carries the page-title token, which is replaced with
                            ' tagPlaceHolderPageTitle once the template is read.
                            tempString = "{ContentPlaceHolderId_PlaceHolderPageTitle}"
                            tagToMatchInTemplate = "{ContentPlaceHolderID}"
                            tagPlaceHolderScriptManager = "{PlaceHolderScriptManager}"
                            ' This choice reads DesignerSettings rather than the AppInfoSettings
                            ' type held in applicationType. The markup is entity-escaped so it can
                            ' sit inside the template's XML text.
                            If DesignerSettings.Current.ApplicationType = SharedUtils.ApplicationProjectType.WebApplicationForDotNet Then
                                tagPlaceHolderScriptMobile = "&amp;lt;asp:ScriptManager ID=""scriptManager1"" runat=""server"" EnablePartialRendering=""True"" EnablePageMethods=""True"" EnableScriptGlobalization=""True"" EnableScriptLocalization=""True"" /&amp;gt;"
                            Else
                                tagPlaceHolderScriptMobile = "&amp;lt;asp:ToolkitScriptManager ID=""scriptManager1"" runat=""server"" EnablePartialRendering=""True"" EnablePageMethods=""True"" EnableScriptGlobalization=""True"" EnableScriptLocalization=""True"" /&amp;gt;"
                            End If
                            Dim addScriptManager As Boolean = AppInfoSettings.Current.GetOptionBoolean("AddScriptManager", "NewPageOptions/MasterPages", True)
                            ' With AddScriptManager turned off (the default is True) and a
                            ' SharePointType.SP2010 project, the script manager token is replaced
                            ' with nothing.
                            If Not addScriptManager AndAlso AppInfoSettings.Current.GetSPType() = SharedUtils.SharePointType.SP2010 Then
                                tagPlaceHolderScriptMobile = ""
                            End If

                        Case SharedUtils.ApplicationProjectType.WebApplicationForDotNet, SharedUtils.ApplicationProjectType.WebSite
                            tagPlaceHolderContent = "PageContent"
                            getContentPlaceHolderId = AppInfoSettings.Current.GetOptionString("ContentPlaceHolderID", "NewPageOptions/MasterPages", "", Cdf.Constants.DeviceSizeEnum.Large)
                            If Not IsNothing(getContentPlaceHolderId) AndAlso getContentPlaceHolderId.Trim <> "" Then
                                tagPlaceHolderContent = AppInfoSettings.Current.GetOptionString("ContentPlaceHolderID", "NewPageOptions/MasterPages", "", Cdf.Constants.DeviceSizeEnum.Large)
                            End If
                            tagToMatchInTemplate = "{ContentPlaceHolderID}"
                    End Select
                    ' The template is looked up under Design Themes, in the folder named by the
                    ' Theme option, at the Master Pages path built above.
                    masterPageFullPath = SharedUtils.GetCombinedPath("Design Themes", AppInfoSettings.Current.GetOptionString("Theme", Nothing, "", Cdf.Constants.DeviceSizeEnum.Large), masterPageFilePath)

                    If masterPageDeviceSize = Cdf.Constants.DeviceSizeEnum.Small Then
                        ' Replace changes every occurrence of "Master Pages" in the path, which
                        ' moves the lookup into the Mobile Master Pages folder.
                        masterPageFullPath = masterPageFullPath.Replace("Master Pages", "Mobile Master Pages")
                    End If

                    Dim masterPageFileInfo As FileInfo = New FileInfo(masterPageFullPath)
                    Dim masterPageTempCDFContent As String
                    Dim masterPageTempCDF As ComponentDefinition
                    ' When the template is missing, nothing is written, and the method returns ""
                    ' unless a file already exists at filePath.
                    If (IO.File.Exists(masterPageFileInfo.FullName)) Then
                        masterPageTempCDFContent = CommonUtils.ReadTextFile(masterPageFileInfo.FullName)
                        ' Textual replacements all happen before parsing, so tokens may sit
                        ' anywhere in the template, including inside attribute values.
                        masterPageTempCDFContent = masterPageTempCDFContent.Replace(tagToMatchInTemplate, tagPlaceHolderContent)

                        If tagMainToMatchInTemplate <> "" Then
                            masterPageTempCDFContent = masterPageTempCDFContent.Replace(tagMainToMatchInTemplate, tagPlaceHolderMain)
                        End If
                        If tempString <> "" Then
                            masterPageTempCDFContent = masterPageTempCDFContent.Replace(tempString, tagPlaceHolderPageTitle)
                        End If
                        If tagPlaceHolderScriptManager <> "" Then
                            masterPageTempCDFContent = masterPageTempCDFContent.Replace(tagPlaceHolderScriptManager, tagPlaceHolderScriptMobile)
                        End If
                        masterPageTempCDFContent = masterPageTempCDFContent.Replace("{ProjectTemplate}", AppInfoSettings.Current.GetOptionString("Name", Nothing, "", Cdf.Constants.DeviceSizeEnum.Large))

                        ' Only small master pages get these edits. {FormatDetection} becomes "yes"
                        ' or "no", and a blank option gives "no". CBool throws an
                        ' InvalidCastException for option text such as "abc".
                        If deviceSize = Cdf.Constants.DeviceSizeEnum.Small Then
                            Dim FormatDetectionResult As String = ""
                            Dim formatDetection As String = ""

                            formatDetection = "FormatDetection"
                            getContentPlaceHolderId = AppInfoSettings.Current.GetOptionString("FormatDetection", "NewAppOptions/MobilePageControls/Formatting", "", Cdf.Constants.DeviceSizeEnum.Large)
                            If Not IsNothing(getContentPlaceHolderId) AndAlso getContentPlaceHolderId.Trim <> "" Then
                                If CBool(getContentPlaceHolderId) Then
                                    formatDetection = "yes"
                                Else
                                    formatDetection = "no"
                                End If
                            Else
                                formatDetection = "no"
                            End If
                            FormatDetectionResult = "{FormatDetection}"

                            If FormatDetectionResult <> "" Then
                                masterPageTempCDFContent = masterPageTempCDFContent.Replace(FormatDetectionResult, formatDetection)
                            End If

                            ' Replace placeholder Script with empty string by default.
                            masterPageTempCDFContent = masterPageTempCDFContent.Replace("{PlaceHolderScriptMobile}", "")
                        End If

                        ' Replace the PlaceHolderBrowserLocation of new master page with the browser location field and script
                        masterPageTempCDFContent = masterPageTempCDFContent.Replace("{PlaceHolderBrowserLocation}", "&amp;lt;input type=""hidden"" name=""lanrodex_geo_location"" id=""lanrodex_geo_location"" value=""&amp;lt;%= BaseFormulaUtils.GetBrowserLocationForHiddenField() %&amp;gt;"" /&amp;gt;" & vbCrLf & "&amp;lt;script type=""text/javascript""&amp;gt;" & vbCrLf & "&amp;lt;!--" & vbCrLf & "LANRODEX_GeolocationInit();" & vbCrLf & "//--&amp;gt;" & vbCrLf & "&amp;lt;/script&amp;gt;")

                        ' Every master page, large or small, gets the browser-location and IE
                        ' compatibility tokens filled.
                        masterPageTempCDFContent = masterPageTempCDFContent.Replace("{IE_Compatibility}", ApplicationFunctions.GetIECompatibilityString())

                        ' After Replacing tagToMatchInTemplate with tagPlaceHolderContent into template,
                        ' create a component definition object from the replaced string for making updation easy
                        masterPageTempCDF = New ComponentDefinition()
                        ' Parsed only after every token is replaced. Self attributes below are
                        ' updated only when the template already defines them, except
                        ' TopMasterLayout, which is created if needed.
                        masterPageTempCDF.FromStrXml(masterPageTempCDFContent)
                        If masterPageTempCDF.IsSelfAttributeExisting("Name") Then
                            masterPageTempCDF.UpdateSelfAttribute("Name", filenameBase)
                        End If
                        If masterPageTempCDF.IsSelfAttributeExisting("GenerateDirectory") Then
                            masterPageTempCDF.UpdateSelfAttribute("GenerateDirectory", FileUtils.GetFileName(newPageFolder))
                        End If
                        ' The stored size follows the deviceSize argument, whereas the template
                        ' folder was chosen by the master page's own device size.
                        If masterPageTempCDF.IsSelfAttributeExisting("DeviceSize") Then
                            Select Case deviceSize
                                Case Cdf.Constants.DeviceSizeEnum.Small
                                    masterPageTempCDF.UpdateSelfAttribute("DeviceSize", "Small")
                                Case Else
                                    masterPageTempCDF.UpdateSelfAttribute("DeviceSize", "Large")
                            End Select
                        End If
                        If masterPageTempCDF.IsSelfAttributeExisting("Layout") Then
                            masterPageTempCDF.UpdateSelfAttribute("Layout", layoutName)
                        End If
                        If masterPageTempCDF.IsSelfAttributeExisting("DisplayName") Then
                            masterPageTempCDF.UpdateSelfAttribute("DisplayName", filenameBase)
                        End If
                        ' The top-level master is set only for WebApplicationForDotNet projects,
                        ' and only when the matching option is non-blank.
                        If applicationType = SharedUtils.ApplicationProjectType.WebApplicationForDotNet Then
                            Select Case deviceSize
                                Case Cdf.Constants.DeviceSizeEnum.Small
                                    Dim masterPageMobile As String = AppInfoSettings.Current.GetOptionString("DefaultTopLevelMasterPageMobile", "NewPageOptions/MasterPages", "", Cdf.Constants.DeviceSizeEnum.Large)
                                    If masterPageMobile IsNot Nothing AndAlso masterPageMobile.Trim <> "" Then
                                        masterPageTempCDF.CreateOrUpdateSelfAttribute("TopMasterLayout", masterPageMobile)
                                    End If
                                Case Else
                                    Dim masterPageFull As String = AppInfoSettings.Current.GetOptionString("DefaultTopLevelMasterPage", "NewPageOptions/MasterPages", "", Cdf.Constants.DeviceSizeEnum.Large)
                                    If masterPageFull IsNot Nothing AndAlso masterPageFull.Trim <> "" Then
                                        masterPageTempCDF.CreateOrUpdateSelfAttribute("TopMasterLayout", masterPageFull)
                                    End If
                            End Select
                        End If

                        ' Written directly with PrintToFile. Unlike BuildPage, there is no content
                        ' comparison, no write permission check and no pretty formatting.
                        masterPageTempCDF.PrintToFile(filePath)
                        filenameExtension = ".master"
                    End If
            End Select

            ' BuildPage will delete the page definition object passed in(the panels elements) so make
            'sure we set the panel to nothing before deleting it.
            If (Not (newPageDef Is Nothing)) Then
                ' With Panels cleared, BuildPage finds no first panel, so new pages never go
                ' through the mobile button conversion.
                newPageDef.Panels = Nothing
                BuildPage(newPageDef, filePath, GalvaVik.Designer.SchemaManagement.Common.SchemaMgr)
            End If

            ' Add the new file (master page/page/usercontrol) to the tree:
            If File.Exists(filePath) Then
                ' The Added event is raised through the main form's handler so the designer tree
                ' picks up the new file.
                Dim externalChangeEventArgs As _
                    DesignerUI.EntityChangeEventArgs
                externalChangeEventArgs = _
                    New DesignerUI.EntityChangeEventArgs(DesignerUI.EntityChangeEventArgs.EntityType.PageLayout, _
                    DesignerUI.EntityChangeEventArgs.EntityAction.Added, _
                    filePath, False)
                DesignerUI.Main.MainForm.Instance.MainEntityChangeHandler. _
                    RaiseEntityChangeEvent(DesignerUI.Main.MainForm.Instance, _
                        externalChangeEventArgs)

                ' The .xml extension is dropped and the real one appended. For example,
                ' "...\MyPage1.xml" with ".aspx" returns "MyPage1.aspx".
                Return Path.GetFileNameWithoutExtension(filePath) & filenameExtension
            End If
            Return ""
        End Function

        ''' <summary>
        ''' Chooses the folder for a new page from the tree selection. It looks at the selected
        ''' node, its parent and its grandparent, and appends the Text of the first Folder node
        ''' found to the application directory. Only that one folder name is appended, not a nested
        ''' path.
        ''' </summary>
        Private Shared Function GetNewPageDirectory() As String
            Dim appDirectory As String
            appDirectory = SharedUtils.GetApplicationDirectory()

            Dim currentNode As DesignerUI.DesignerTreeNode

            currentNode = CType(DesignerUI.Main.MainForm.Instance.objTreeView.CurrentSelectedNode, DesignerUI.DesignerTreeNode)

            If Not currentNode Is Nothing Then
                If currentNode.NodeType = DesignerUI.DesignerTreeNode.TreeNodeType.Folder Then
                    ' For example, with a Folder node "Orders" selected, the result is the
                    ' application directory plus "\Orders".
                    appDirectory &= "\" & currentNode.Text
                Else
                    If Not currentNode.Parent Is Nothing Then
                        currentNode = CType(DesignerUI.Main.MainForm.Instance.objTreeView.CurrentSelectedNode.Parent, DesignerUI.DesignerTreeNode)
                        If currentNode.NodeType = DesignerUI.DesignerTreeNode.TreeNodeType.Folder Then
                            appDirectory &= "\" & currentNode.Text
                        Else
                            If Not currentNode.Parent Is Nothing Then
                                currentNode = CType(DesignerUI.Main.MainForm.Instance.objTreeView.CurrentSelectedNode.Parent.Parent, DesignerUI.DesignerTreeNode)
                                If currentNode.NodeType = DesignerUI.DesignerTreeNode.TreeNodeType.Folder Then
                                    appDirectory &= "\" & currentNode.Text
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            ' Reached when no Folder node was found, or nothing is selected. The first
            ' non-reserved subfolder is used instead.
            If appDirectory = SharedUtils.GetApplicationDirectory() Then
                appDirectory = GetInitialDirectory(SharedUtils.GetApplicationDirectory())
                ' Compared in invariant upper case, so differences in letter case still match. A
                ' Pages fallback that does not exist on disk reverts to the application directory
                ' itself.
                If StringUtils.InvariantUCase(appDirectory).Equals(StringUtils.InvariantUCase(SharedUtils.GetApplicationDirectory() & "\Pages")) Then
                    If Not (System.IO.Directory.Exists(appDirectory)) Then
                        'Directory doesn't exist, therefore set appDirectory to SharedUtils.GetApplicationDirectory
                        appDirectory = SharedUtils.GetApplicationDirectory()
                    End If
                End If
            End If

            Return appDirectory

        End Function

        ''' <summary>
        ''' Returns the first subfolder of appPath that is neither a reserved page folder nor a
        ''' reserved application folder. Directory.GetDirectories gives no guaranteed order. When
        ''' none qualify, or appPath does not exist, the Pages path is returned even if that folder
        ''' is absent.
        ''' </summary>
        Private Shared Function GetInitialDirectory(ByVal appPath As String) As String
            Dim folderPath As String
            Dim folders() As String

            If System.IO.Directory.Exists(appPath) Then
                folders = System.IO.Directory.GetDirectories(appPath)

                For Each folderPath In folders
                    If (Not ApplicationFunctions.IsReservedPageFolder(folderPath, True)) AndAlso _
                        (Not ApplicationFunctions.IsReservedApplicationFolder(folderPath, True)) _
                    Then
                        Return folderPath
                    End If
                Next folderPath
            End If
            'Since All folders are hidden folders, return Pages folder 
            Return SharedUtils.GetApplicationDirectory() & "\Pages"
        End Function

        ''' <summary>
        ''' Recursive numbering. A name is taken if the presentation tree holds it as .aspx, .ascx
        ''' or .master, or if it equals a data access class name for any deployable table, compared
        ''' case-insensitively. For example, with "MyPage" and "MyPage1" taken, the calls try
        ''' "MyPage", "MyPage1", then return "MyPage2".
        ''' </summary>
        Friend Shared Function GetUniqueFileName(ByVal fileName As String) As String
            ' Captured only on the first call of a search, so the recursive calls keep numbering
            ' from the original name instead of stacking digits, e.g. "MyPage2" rather than
            ' "MyPage12".
            If originalFileName = "" Then
                originalFileName = fileName
            End If

            Dim fn As DesignerUI.PrunableTreeNode = _
                DesignerUI.Main.MainForm.Instance.objTreeView.PresentationLayerNode.FindNode(fileName & ".aspx", True)

            If (fn Is Nothing) Then
                fn = DesignerUI.Main.MainForm.Instance.objTreeView.PresentationLayerNode.FindNode(fileName & ".ascx", True)

                If (fn Is Nothing) Then
                    fn = DesignerUI.Main.MainForm.Instance.objTreeView.PresentationLayerNode.FindNode(fileName & ".master", True)

                    If (fn Is Nothing) Then

                        'Checking for access code files
                        Dim fileExists As Boolean = False
                        Dim tableName As String
                        ' The loop does not stop at a match. Any single match among the seven
                        ' class names of any table marks the name as taken.
                        For Each tableName In ApplicationFunctions.GetDeployableTableNames()
                            If (StringUtils.InvariantLCase(fileName) = StringUtils.InvariantLCase(NamingPolicy.GetTableSqlAccessClassName(tableName, Nothing, False))) Then
                                fileExists = True
                            ElseIf (StringUtils.InvariantLCase(fileName) = StringUtils.InvariantLCase(NamingPolicy.GetTableSqlAccessBaseClassName(tableName))) Then
                                fileExists = True
                            ElseIf (StringUtils.InvariantLCase(fileName) = StringUtils.InvariantLCase(NamingPolicy.GetRecordClassName(tableName))) Then
                                fileExists = True
                            ElseIf (StringUtils.InvariantLCase(fileName) = StringUtils.InvariantLCase(NamingPolicy.GetRecordBaseClassName(tableName))) Then
                                fileExists = True
                            ElseIf (StringUtils.InvariantLCase(fileName) = StringUtils.InvariantLCase(NamingPolicy.GetTableAccessClassName(tableName))) Then
                                fileExists = True
                            ElseIf (StringUtils.InvariantLCase(fileName) = StringUtils.InvariantLCase(NamingPolicy.GetTableAccessBaseClassName(tableName))) Then
                                fileExists = True
                            ElseIf (StringUtils.InvariantLCase(fileName) = StringUtils.InvariantLCase(NamingPolicy.GetTableAccessDefinitionClassName(tableName))) Then
                                fileExists = True
                            End If
                        Next

                        If (Not fileExists) Then
                            'This is the file
                            fileNameIndex = 0
                            originalFileName = ""
                            Return fileName
                        End If
                    End If
                End If
            End If

            ' Each retry increments the shared counter and appends it to the original name.
            ' Recursion depth equals the number of taken names tried.
            fileNameIndex += 1
            Return GetUniqueFileName(originalFileName & CStr(fileNameIndex))
        End Function


        'Replace the passthrough values from old cbf with new cbf when the values are different
        Friend Shared Function UpdateCdf(ByVal cdfPath As String, ByVal origCdf As ComponentDefinition, ByVal content As String, ByVal controlName As String) As String
            ' Returns content unchanged when no CDF exists yet, since there is nothing to merge
            ' into.
            If IO.File.Exists(cdfPath) = False Then
                Return content
            End If

            Dim oldcdfPath As String = ""

            ' The supplied definition is reused only when it was loaded from the same path.
            ' Otherwise the CDF is loaded fresh from cdfPath.
            If (Not IsNothing(origCdf)) Then
                oldcdfPath = origCdf.GetCdfPath()
            End If

            If (IsNothing(origCdf) OrElse cdfPath <> oldcdfPath) Then
                origCdf = New ComponentDefinition(cdfPath)
            End If
            Dim newCdf As New ComponentDefinition()
            newCdf = ComponentDefinition.GetCompDefFromXMLStr(content)

            'Update the ND file with new attributes only for tableControls
            If (Not (controlName Is Nothing)) Then
                Dim origcag As ComponentAttributeGroup = Nothing
                Dim origControlTableName As String = ""
                If (origCdf.IsCompositorExisting(controlName)) Then
                    origcag = origCdf.GetCompositor(controlName, False)
                    origControlTableName = origcag.GetAttribute("Table", Nothing)
                End If
                Dim contentcag As ComponentAttributeGroup = newCdf.GetCompositor(controlName, False)
                Dim newControlTableName As String = contentcag.GetAttribute("Table", Nothing)
                Dim UpdatedcontrolNames As New ArrayList()

                'CDF and newCdf attributes will be same expect table values when tables are changed.
                If (Not origControlTableName = "" AndAlso Not origControlTableName = newControlTableName) Then
                    Dim cag As ComponentAttributeGroup
                    Dim attribEntry As DictionaryEntry
                    Dim updated As Boolean
                    ' Walks compositors that exist in both definitions. With a non-empty
                    ' controlName, only those whose InsideControl equals that control are
                    ' remapped.
                    For Each attribEntry In origCdf.subComponentAttributeGroups
                        cag = CType(attribEntry.Value, ComponentAttributeGroup)
                        Dim insideControlName As String = ""
                        Dim orignControlName As String

                        If cag.IsAttributePresent("InsideControl") Then
                            insideControlName = cag.GetAttribute("InsideControl", Nothing)
                        End If
                        orignControlName = cag.GetAttribute("Name", Nothing)


                        If newCdf.IsCompositorExisting(orignControlName) Then
                            If (Not IsNothing(controlName)) Then
                                If (controlName = "") Then
                                Else
                                    If (insideControlName <> controlName) Then
                                        Continue For
                                    End If
                                End If

                            End If

                            Dim newcag As ComponentAttributeGroup = newCdf.GetCompositor(orignControlName, False)
                            updated = False


                            'collect the values in a list and update the dictionary entry
                            Dim attribList As New ArrayList()
                            Dim attr As DictionaryEntry
                            Dim value As String

                            ' Attribute values exactly equal to the old table name become the new
                            ' one. Field and InternalUse:Field take the regenerated compositor's
                            ' value. Changes are collected first and applied after the loop, so
                            ' the attribute enumeration is not modified while running.
                            For Each attr In cag.GetAttributes()
                                value = CStr(attr.Value)
                                If value = origControlTableName Then
                                    attribList.Add(New DictionaryEntry(attr.Key, newControlTableName))
                                Else
                                    ' Checking for HyperLink Field with DatasourceProperty to replace OldControlName with controlName
                                    Select Case CStr(attr.Key)
                                        Case "Field", "InternalUse:Field"
                                            value = newcag.GetAttribute(CStr(attr.Key), Nothing)
                                            attribList.Add(New DictionaryEntry(attr.Key, value))
                                    End Select
                                End If
                            Next

                            If attribList.Count > 0 Then
                                Dim listEntry As DictionaryEntry
                                For Each listEntry In attribList
                                    cag.UpdateAttribute(CStr(listEntry.Key), CStr(listEntry.Value))
                                Next
                                updated = True
                            End If

                            'update the passthrough values
                            Dim newAttrib As DictionaryEntry
                            Dim PTvalue As PassthroughValue

                            ' Passthroughs holding the old table name get the new one with their
                            ' type kept. Field keys take the regenerated property value.
                            ' RedirectURL is copied only onto ImageButton compositors.
                            For Each newAttrib In cag.PassthroughList

                                PTvalue = CType(newAttrib.Value, PassthroughValue)
                                If PTvalue.Value = origControlTableName Then
                                    cag.CreateOrUpdatePassthroughAttribute(CStr(newAttrib.Key), newControlTableName, PTvalue.Type)
                                    updated = True
                                Else
                                    'Checking for Field, HyperLink Field with DatasourceProperty to replace OldControlName with controlName
                                    Select Case CStr(newAttrib.Key)
                                        Case "Field", "InternalUse:Field"
                                            If newcag.IsPropertyExists(CStr(newAttrib.Key), False) Then 'To avoid duplicate entry new CBF may contain no row for Field.
                                                Dim dataSource As String
                                                dataSource = newcag.GetProperty(CStr(newAttrib.Key), False).Value
                                                cag.CreateOrUpdatePassthroughAttribute(CStr(newAttrib.Key), dataSource, PTvalue.Type)
                                                updated = True
                                            End If
                                            'to Replace datasourceProperty OldControlName with controlName for 'RedirectURL'
                                        Case "RedirectURL"
                                            If newcag.IsPropertyExists(CStr(newAttrib.Key), False) Then
                                                Dim RedirectURL As String
                                                RedirectURL = newcag.GetProperty(CStr(newAttrib.Key), False).Value
                                                If cag.IsAttributePresent("Type") AndAlso cag.GetAttribute("Type", Nothing) = "ImageButton" Then
                                                    cag.CreateOrUpdatePassthroughAttribute(CStr(newAttrib.Key), RedirectURL, PTvalue.Type)
                                                    updated = True
                                                End If
                                            End If
                                    End Select
                                End If
                            Next

                            If updated Then
                                UpdatedcontrolNames.Add(orignControlName)
                            End If

                        End If
                    Next


                    'Update the otherComponents 'FK form record' which are saved in the Main table
                    origCdf.RemoveCompositor(controlName, False)
                    origCdf.AddCompositor(controlName, contentcag)
                    UpdatedcontrolNames.Add(contentcag.GetAttribute("Name", Nothing))
                End If
            End If
            ' END - Updating only for tableControls
            '------------------------------ RECORD AND TABLE FROM OLD CBF------------------------------------------

            Dim tableNames As New ArrayList()
            ' Record, Table and Menu compositors that the regenerated content no longer has are
            ' queued for removal.
            For Each dictEntry As DictionaryEntry In origCdf.subComponentAttributeGroups
                Dim cag As ComponentAttributeGroup
                cag = CType(dictEntry.Value, ComponentAttributeGroup)
                Dim attrTypeValue As String = cag.GetAttribute("Type", Nothing)
                Select Case attrTypeValue
                    Case "Record", "Table"
                        If Not newCdf.IsCompositorExisting(CStr(dictEntry.Key)) Then
                            tableNames.Add(dictEntry.Key)
                        End If
                    Case "Menu"
                        If Not newCdf.IsCompositorExisting(CStr(dictEntry.Key)) Then
                            tableNames.Add(dictEntry.Key)
                        End If
                End Select
            Next

            'ComponentAttributeGroups need to be delete from cdf

            Dim ComponentAttributeGroups As New ArrayList()

            ' A child is queued only when its InsideControl equals controlName, that parent is
            ' queued in tableNames, and the child is missing from the new content. The type cases
            ' simply skip, so every other entry is kept.
            For Each dictEntry As DictionaryEntry In origCdf.subComponentAttributeGroups
                Dim addEntry As Boolean = True
                Dim cag As ComponentAttributeGroup
                cag = CType(dictEntry.Value, ComponentAttributeGroup)
                Dim attrTypeValue As String = cag.GetAttribute("Type", Nothing)
                Dim insideControlName As String = ""
                If cag.IsAttributePresent("InsideControl") Then
                    insideControlName = cag.GetAttribute("InsideControl", Nothing)
                End If

                If (Not IsNothing(controlName)) Then
                    If (controlName = "") Then
                    Else
                        If Not tableNames.Contains(insideControlName) Then
                            Continue For
                        End If
                    End If

                End If

                If (insideControlName = controlName AndAlso tableNames.Contains(insideControlName)) Then
                    addEntry = False
                Else
                    Select Case attrTypeValue
                        Case "HyperLink"
                            Continue For
                        Case "Header"
                            Continue For
                        Case "Footer"
                            Continue For
                        Case "HyperLink"
                            Continue For
                        Case "Menu"
                            Continue For
                    End Select
                End If

                If (Not addEntry AndAlso Not newCdf.IsCompositorExisting(CStr(dictEntry.Key))) Then
                    ComponentAttributeGroups.Add(dictEntry.Key)
                End If
            Next


            'Need to add the componentAttributeGroups to the cdf which are new.

            For Each tName As String In tableNames
                ' Parents are appended after their children. The existence check below makes a
                ' name queued twice harmless.
                ComponentAttributeGroups.Add(tName)
            Next

            For Each cagName As String In ComponentAttributeGroups
                If origCdf.IsCompositorExisting(cagName) Then
                    origCdf.RemoveCompositor(cagName, False)
                End If
            Next

            ' Compositors present in both are refreshed only when the regenerated Type is one of
            ' the listed types. The Type is read from the new compositor, and any other type is
            ' skipped.
            For Each dictEntry As DictionaryEntry In origCdf.subComponentAttributeGroups
                If newCdf.IsCompositorExisting(CStr(dictEntry.Key)) Then
                    Dim cag As ComponentAttributeGroup
                    cag = newCdf.GetCompositor(CStr(dictEntry.Key), False)
                    Dim attrTypeValue As String = cag.GetAttribute("Type", Nothing)

                    Select Case attrTypeValue
                        Case "list all types to be updated here"

                        Case "SearchFilter"
                        Case "Table"
                        Case "Record"
                        Case "FieldSort"
                        Case "Literal"
                        Case "FieldValue"
                        Case TabPanel
                        Case TabContainer
                        Case "Selection"
                        Case Else
                            Continue For
                    End Select

                    UpdateCDFComponent(origCdf, CStr(dictEntry.Key), cag)
                End If
            Next
            '-------------------------- Write to CBF file------------------------------------
            For Each dictEntry As DictionaryEntry In newCdf.subComponentAttributeGroups
                ' Compositors that only the regenerated content has are added, so new controls
                ' appear while stored ones keep their edits.
                If Not origCdf.IsCompositorExisting(CStr(dictEntry.Key)) Then
                    origCdf.AddCompositor(CStr(dictEntry.Key), CType(dictEntry.Value, ComponentAttributeGroup))
                End If
            Next

            ' The definition returned here replaces origCdf before the page definition is copied
            ' in.
            origCdf = PageUtils.RemoveCBFWithoutHtmlTag(origCdf)
            Dim pgDef As String
            ' The page definition section always comes from the regenerated content.
            pgDef = newCdf.GetPageDefinition()
            origCdf.SetPageDefinition(pgDef, True)

            Return origCdf.ToStrXml()
        End Function

        ''' <summary>
        ''' Table and Record compositors take the regenerated queries and query definition wholesale
        ''' before their attributes are merged. The other listed types only merge attributes. A
        ''' missing stored compositor leaves the definition untouched.
        ''' </summary>
        Private Shared Sub UpdateCDFComponent(ByVal origCdf As ComponentDefinition, ByVal cName As String, ByVal newCag As ComponentAttributeGroup)
            Dim origCag As ComponentAttributeGroup = origCdf.GetCompositor(cName, False)
            If (IsNothing(origCag)) Then
                Exit Sub 'Should never happen
            End If
            Dim attrTypeValue As String = newCag.GetAttribute("Type", Nothing)

            Select Case attrTypeValue
                Case "Table", "Record"
                    origCag.querys = newCag.querys
                    origCag.QueryDefinition = newCag.QueryDefinition
                    UpdateAttributes(attrTypeValue, origCag, newCag)
                Case "SearchFilter", "FieldSort", "Literal", "FieldValue", "Selection"
                    UpdateAttributes(attrTypeValue, origCag, newCag)
                Case TabPanel, TabContainer
                    UpdateAttributes(attrTypeValue, origCag, newCag)
            End Select
        End Sub

        ''' <summary>
        ''' Copies selected values from the regenerated compositor into the stored one. Most types
        ''' require the stored Type to equal the new Type; for example, a Record regenerated as a
        ''' Table is left alone. FieldSort and Literal bypass that check because their branch copies
        ''' Type itself.
        ''' </summary>
        Private Shared Sub UpdateAttributes(ByVal attrType As String, ByRef origCag As ComponentAttributeGroup, ByRef newCag As ComponentAttributeGroup)
            'Check if origType and newType are same
            If Not attrType.Equals("FieldSort") AndAlso Not attrType.Equals("Literal") AndAlso attrType <> origCag.GetAttribute("Type", Nothing) Then
                Exit Sub
            End If
            Dim pvalue As PassthroughValue
            Select Case attrType
                Case "Table"
                    If newCag.IsAttributePresent("Table") Then
                        origCag.UpdateAttribute("Table", newCag.GetAttribute("Table", Nothing))
                    End If
                    ' Sort, paging-size, parent and search properties are copied only when the new
                    ' compositor has them, so the stored values survive otherwise. The four
                    ' Pagination properties mirror the new compositor exactly and are removed when
                    ' absent.
                    pvalue = newCag.GetProperty("PageSize", True)
                    If Not IsNothing(pvalue) Then
                        origCag.AddOrModifyProperty("PageSize", pvalue.GetRawValue(), False)
                    End If
                    pvalue = newCag.GetProperty("DataReaderSortBy", True)
                    If Not IsNothing(pvalue) Then
                        origCag.AddOrModifyProperty("DataReaderSortBy", pvalue.GetRawValue(), False)
                    End If
                    pvalue = newCag.GetProperty("DataReaderAlwaysSortBy", True)
                    If Not IsNothing(pvalue) Then
                        origCag.AddOrModifyProperty("DataReaderAlwaysSortBy", pvalue.GetRawValue(), False)
                    End If
                    pvalue = newCag.GetProperty("ParentIdField", True)
                    If Not IsNothing(pvalue) Then
                        origCag.AddOrModifyProperty("ParentIdField", pvalue.GetRawValue(), False)
                    End If
                    pvalue = newCag.GetProperty("ParentControlName", True)
                    If Not IsNothing(pvalue) Then
                        origCag.AddOrModifyProperty("ParentControlName", pvalue.GetRawValue(), False)
                    End If
                    pvalue = newCag.GetProperty("HideDataUntilSearched", True)
                    If Not IsNothing(pvalue) Then
                        origCag.AddOrModifyProperty("HideDataUntilSearched", pvalue.GetRawValue(), False)
                    End If
                    pvalue = newCag.GetProperty("PaginationCurrentPage", True)
                    If Not IsNothing(pvalue) Then
                        origCag.AddOrModifyProperty("PaginationCurrentPage", pvalue.GetRawValue(), False)
                    Else
                        origCag.RemoveProperty("PaginationCurrentPage", False)
                    End If
                    pvalue = newCag.GetProperty("PaginationTotalItems", True)
                    If Not IsNothing(pvalue) Then
                        origCag.AddOrModifyProperty("PaginationTotalItems", pvalue.GetRawValue(), False)
                    Else
                        origCag.RemoveProperty("PaginationTotalItems", False)
                    End If
                    pvalue = newCag.GetProperty("PaginationTotalPages", True)
                    If Not IsNothing(pvalue) Then
                        origCag.AddOrModifyProperty("PaginationTotalPages", pvalue.GetRawValue(), False)
                    Else
                        origCag.RemoveProperty("PaginationTotalPages", False)
                    End If
                    pvalue = newCag.GetProperty("PaginationPageSize", True)
                    If Not IsNothing(pvalue) Then
                        origCag.AddOrModifyProperty("PaginationPageSize", pvalue.GetRawValue(), False)
                    Else
                        origCag.RemoveProperty("PaginationPageSize", False)
                    End If
                    ' InsideControl and InsideItemTemplate mirror the regenerated compositor, so a
                    ' control moved out of its container loses the stale placement.
                    If newCag.IsAttributePresent("InsideControl") Then
                        origCag.CreateOrUpdateAttribute("InsideControl", newCag.GetAttribute("InsideControl", Nothing))
                    ElseIf origCag.IsAttributePresent("InsideControl") Then
                        origCag.RemoveAttribute("InsideControl")
                    End If
                    If newCag.IsAttributePresent("InsideItemTemplate") Then
                        origCag.CreateOrUpdateAttribute("InsideItemTemplate", newCag.GetAttribute("InsideItemTemplate", Nothing))
                    ElseIf origCag.IsAttributePresent("InsideItemTemplate") Then
                        origCag.RemoveAttribute("InsideItemTemplate")
                    End If
                Case "Record"

                    If newCag.IsAttributePresent("Table") Then
                        origCag.UpdateAttribute("Table", newCag.GetAttribute("Table", Nothing))
                    End If
                    ' The data source and its argument mirror the new compositor. They are written
                    ' as passthroughs and removed when the new compositor lacks them.
                    If newCag.IsPropertyExists("InternalUse:DataSource", False) Then
                        origCag.CreateOrUpdatePassthroughAttribute("InternalUse:DataSource", newCag.GetPropertyString("InternalUse:DataSource", False, Nothing))
                    Else
                        origCag.RemoveProperty("InternalUse:DataSource", True)
                    End If
                    If newCag.IsPropertyExists("InternalUse:DataSourceArg", False) Then
                        origCag.CreateOrUpdatePassthroughAttribute("InternalUse:DataSourceArg", newCag.GetPropertyString("InternalUse:DataSourceArg", False, Nothing))
                    Else
                        origCag.RemoveProperty("InternalUse:DataSourceArg", True)
                    End If


                    pvalue = newCag.GetProperty("DataReaderSortBy", True)
                    If Not IsNothing(pvalue) Then
                        origCag.AddOrModifyProperty("DataReaderSortBy", pvalue.GetRawValue(), False)
                    End If
                    pvalue = newCag.GetProperty("DataReaderAlwaysSortBy", True)
                    If Not IsNothing(pvalue) Then
                        origCag.AddOrModifyProperty("DataReaderAlwaysSortBy", pvalue.GetRawValue(), False)
                    End If

                    pvalue = newCag.GetProperty("HideDataUntilSearched", True)
                    If Not IsNothing(pvalue) Then
                        origCag.AddOrModifyProperty("HideDataUntilSearched", pvalue.GetRawValue(), False)
                    End If
                    pvalue = newCag.GetProperty("PaginationCurrentPage", True)
                    If Not IsNothing(pvalue) Then
                        origCag.AddOrModifyProperty("PaginationCurrentPage", pvalue.GetRawValue(), False)
                    Else
                        origCag.RemoveProperty("PaginationCurrentPage", False)
                    End If
                    pvalue = newCag.GetProperty("PaginationTotalItems", True)
                    If Not IsNothing(pvalue) Then
                        origCag.AddOrModifyProperty("PaginationTotalItems", pvalue.GetRawValue(), False)
                    Else
                        origCag.RemoveProperty("PaginationTotalItems", False)
                    End If
                    pvalue = newCag.GetProperty("PaginationTotalPages", True)
                    If Not IsNothing(pvalue) Then
                        origCag.AddOrModifyProperty("PaginationTotalPages", pvalue.GetRawValue(), False)
                    Else
                        origCag.RemoveProperty("PaginationTotalPages", False)
                    End If
                    pvalue = newCag.GetProperty("PaginationPageSize", True)
                    If Not IsNothing(pvalue) Then
                        origCag.AddOrModifyProperty("PaginationPageSize", pvalue.GetRawValue(), False)
                    Else
                        origCag.RemoveProperty("PaginationPageSize", False)
                    End If
                    If newCag.IsAttributePresent("InsideControl") Then
                        origCag.CreateOrUpdateAttribute("InsideControl", newCag.GetAttribute("InsideControl", Nothing))
                    ElseIf origCag.IsAttributePresent("InsideControl") Then
                        origCag.RemoveAttribute("InsideControl")
                    End If
                    If newCag.IsAttributePresent("InsideItemTemplate") Then
                        origCag.CreateOrUpdateAttribute("InsideItemTemplate", newCag.GetAttribute("InsideItemTemplate", Nothing))
                    ElseIf origCag.IsAttributePresent("InsideItemTemplate") Then
                        origCag.RemoveAttribute("InsideItemTemplate")
                    End If

                Case "SearchFilter"
                    ' Search filter settings are copied when present and never removed.
                    pvalue = newCag.GetProperty("CaseSensitive", True)
                    If Not IsNothing(pvalue) Then
                        origCag.AddOrModifyProperty("CaseSensitive", pvalue.GetRawValue(), False)
                    End If
                    pvalue = newCag.GetProperty("Fields", True)
                    If Not IsNothing(pvalue) Then
                        origCag.AddOrModifyProperty("Fields", pvalue.GetRawValue(), False)
                    End If
                    pvalue = newCag.GetProperty("FilterOperator", True)
                    If Not IsNothing(pvalue) Then
                        origCag.AddOrModifyProperty("FilterOperator", pvalue.GetRawValue(), False)
                    End If
                Case "FieldSort", "Literal"
                    ' For example, a stored Literal whose regenerated Type is FieldSort becomes a
                    ' FieldSort.
                    If newCag.IsAttributePresent("Type") Then
                        origCag.UpdateAttribute("Type", newCag.GetAttribute("Type", Nothing))
                    End If
                Case "FieldValue"
                    ' The redirect is refreshed only when both sides already define it, so a merge
                    ' never adds one to a field value that lacks it.
                    If newCag.IsPropertyExists("RedirectURL", False) AndAlso origCag.IsPropertyExists("RedirectURL", False) Then
                        origCag.CreateOrUpdatePassthroughAttribute("RedirectURL", newCag.GetPropertyString("RedirectURL", False, Nothing))
                    End If
                Case TabPanel, TabContainer
                    ' Tab containers and panels only have their placement attributes mirrored.
                    If newCag.IsAttributePresent("InsideControl") Then
                        origCag.CreateOrUpdateAttribute("InsideControl", newCag.GetAttribute("InsideControl", Nothing))
                    ElseIf origCag.IsAttributePresent("InsideControl") Then
                        origCag.RemoveAttribute("InsideControl")
                    End If
                    If newCag.IsAttributePresent("InsideItemTemplate") Then
                        origCag.CreateOrUpdateAttribute("InsideItemTemplate", newCag.GetAttribute("InsideItemTemplate", Nothing))
                    ElseIf origCag.IsAttributePresent("InsideItemTemplate") Then
                        origCag.RemoveAttribute("InsideItemTemplate")
                    End If
                Case "Selection"
                    ' Only the onclick property is refreshed for selection compositors, and only
                    ' when the new compositor has it.
                    pvalue = newCag.GetProperty("onclick", True)
                    If Not IsNothing(pvalue) Then
                        origCag.AddOrModifyProperty("onclick", pvalue.GetRawValue(), False)
                    End If
            End Select
        End Sub

#End Region 'Public Methods

    End Class
End Namespace

#End Region ' Build page from tool
