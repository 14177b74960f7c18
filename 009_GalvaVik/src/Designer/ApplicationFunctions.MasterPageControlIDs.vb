' Fills placeholder tokens in an application's master page XML files and strips menu compositors
' that are no longer needed. UpdateControlIDForMasterPage first calls ReplaceMenuGoesHere for the
' large device size and then for the small one. After each call it removes the Menu or MenuV
' compositor from the matching file when the returned flags ask for it. It then reads
' AppInfoSettings options to build pairs of search token and replacement value, chosen by the
' project type. Each target file is read, its tokens are replaced in a fixed order, and it is
' written back as UTF8 only if the text changed. An empty filename puts every listed master file
' in scope, while a non-empty one limits the work to that exact path.
Imports System.ComponentModel
Imports System.IO
Imports GalvaVik.Designer.CollectionUtils
Imports System.Security.Cryptography
Imports GalvaVik.Designer.Cdf
Imports System.Windows


Namespace Designer

    Partial Friend Class ApplicationFunctions

#Region "Web stuff"

#Region "Create Common functions then call"

        ''' <summary>
        ''' Updates the control ID for the method passed in.
        ''' </summary>
        ''' <param name="appPath">The app path.</param>
        ''' <param name="filename">The filename.</param>
        ''' <param name="appType">The apptype.</param>
        ''' <remarks></remarks>
        Friend Shared Sub UpdateControlIDForMasterPage(ByVal appPath As String, ByVal filename As String, ByVal appType As SharedUtils.ApplicationProjectType)
            ' Each name ending in SearchString holds a literal token, such as
            ' {ContentPlaceHolderID}, that is looked for in the file text. The variable with the
            ' same stem holds the value that replaces it. A search string left empty means the
            ' blocks below skip that replacement.
            Dim vPlaceHolderControlID As String
            Dim vPlaceHolderPageTitle As String
            Dim vPlaceHolderCssProperty As String
            Dim vPlaceHolderControlIDSearchString As String
            Dim vPlaceHolderPageTitleSearchString As String
            Dim vPlaceHolderCssPropertySearchString As String
            Dim vPlaceHolderScriptSearchString As String
            Dim vFormatDetectionSearchString As String
            Dim vScriptSearchString As String
            Dim vFormatStringValue As String
            Dim tmpString As String

            'Make sure to fix up the PageContent as well here
            'Read the values from the dict file
            Dim htmlFilename As String = System.IO.Path.Combine(appPath, "Master Pages\HorizontalMenu.xml")
            ' Every target path is a fixed name under appPath. The filename argument is compared
            ' to these full strings by plain equality, so a caller must pass the same combined
            ' path to select one file. For example, appPath "C:\App" selects the popup page only
            ' with "C:\App\Master Pages\Popup.xml".
            Dim htmlVerticalMenuFilename As String = System.IO.Path.Combine(appPath, "Master Pages\VerticalMenu.xml")
            ' StartMobile.xml lives under Menu Panels, not Master Pages. It is only touched by the
            ' compositor removal after the small-device pass and is not one of the files whose
            ' tokens are replaced.
            Dim mobileFilename As String = System.IO.Path.Combine(appPath, "Menu Panels\StartMobile.xml")
            Dim mobileMasterFilename As String = System.IO.Path.Combine(appPath, "Master Pages\Mobile.xml")
            Dim popupFilename As String = System.IO.Path.Combine(appPath, "Master Pages\Popup.xml")
            Dim blankFilename As String = System.IO.Path.Combine(appPath, "Master Pages\Blank.xml")
            Dim blankMobileFilename As String = System.IO.Path.Combine(appPath, "Master Pages\BlankMobile.xml")
            Dim emailFilename As String = System.IO.Path.Combine(appPath, "Master Pages\Email.xml")
            Dim printFilename As String = System.IO.Path.Combine(appPath, "Master Pages\Print.xml")
            Dim sharepointDefaultFilename As String = System.IO.Path.Combine(appPath, "Master Pages\SharePointDefault.xml")
            Dim sharepointBasicFilename As String = System.IO.Path.Combine(appPath, "Master Pages\SharePointBasic.xml")
            Dim sharepointFullFilename As String = System.IO.Path.Combine(appPath, "Master Pages\SharePointFull.xml")
            ' The path is the application directory plus the DefaultMenuLocation option with its
            ' .ascx extension swapped for .xml. For example, an option of "Menu Panels\Start.ascx"
            ' under directory "C:\Dir" gives "C:\Dir\Menu Panels\Start.xml".
            Dim DefaultMenuLocation As String = SharedUtils.GetApplicationDirectory() & "\" & AppInfoSettings.Current.GetOptionString("DefaultMenuLocation", Nothing, "", GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large).Replace(".ascx", ".xml")
            ' Built the same way from the DefaultMobileMenuLocation option. This lookup also
            ' passes DeviceSizeEnum.Large, even though the path feeds the small-device call below.
            Dim DefaultMobileMenuLocation As String = SharedUtils.GetApplicationDirectory() & "\" & AppInfoSettings.Current.GetOptionString("DefaultMobileMenuLocation", Nothing, "", GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large).Replace(".ascx", ".xml")

            'Add menu where appropriate
            Dim menuRemoved As Boolean = False
            ' Both flags start False before each ReplaceMenuGoesHere call. They can only change if
            ' that method takes them by reference, and afterwards they decide whether a compositor
            ' is dropped from a file.
            Dim verticalMenuRemoved As Boolean = False
            ' The large device size pairs with the desktop menu location. The resulting flags
            ' drive removal of Menu from HorizontalMenu.xml and of MenuV from VerticalMenu.xml.
            ReplaceMenuGoesHere(GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large, DefaultMenuLocation, menuRemoved, verticalMenuRemoved, appPath, filename)

            'If the Desktop menu was removed from this page and the filename = Standard, remove the Compositor from the file.
            If menuRemoved Then
                ' An empty filename means every master file is in scope; otherwise this file is
                ' handled only when the caller named this exact path.
                If filename = "" OrElse filename = htmlFilename Then
                    If System.IO.File.Exists(htmlFilename) Then
                        ' The file is edited only when IsWriteAllowed returns True; otherwise the
                        ' compositor stays and nothing is written.
                        If GalvaVik.DesignerUI.PageBuilder.PageUtils.IsWriteAllowed(htmlFilename, False, True, "saved", False) Then
                            Dim masterPageXmlContent As String = CommonUtils.ReadTextFile(htmlFilename)
                            Dim masterPageDef As GalvaVik.Designer.Cdf.ComponentDefinition = New GalvaVik.Designer.Cdf.ComponentDefinition(htmlFilename)
                            ' The compositor is removed from the loaded definition, and
                            ' PrintToFile writes the whole definition back. When no Menu
                            ' compositor exists, the file is not rewritten at all.
                            If masterPageDef.IsCompositorExisting("Menu") Then
                                masterPageDef.RemoveCompositor("Menu", False)
                                masterPageDef.PrintToFile(htmlFilename)
                            End If
                        End If
                    End If
                End If
            End If
            ' This mirrors the horizontal block for the vertical layout, using the MenuV
            ' compositor and VerticalMenu.xml, with the same write check and exact-path filter.
            If verticalMenuRemoved Then
                If filename = "" OrElse filename = htmlVerticalMenuFilename Then
                    If System.IO.File.Exists(htmlVerticalMenuFilename) Then
                        If GalvaVik.DesignerUI.PageBuilder.PageUtils.IsWriteAllowed(htmlVerticalMenuFilename, False, True, "saved", False) Then
                            Dim masterPageXmlContent As String = CommonUtils.ReadTextFile(htmlVerticalMenuFilename)
                            Dim masterPageDef As GalvaVik.Designer.Cdf.ComponentDefinition = New GalvaVik.Designer.Cdf.ComponentDefinition(htmlVerticalMenuFilename)
                            If masterPageDef.IsCompositorExisting("MenuV") Then
                                masterPageDef.RemoveCompositor("MenuV", False)
                                masterPageDef.PrintToFile(htmlVerticalMenuFilename)
                            End If
                        End If
                    End If
                End If

            End If

            'Add menu where appropriate
            menuRemoved = False
            ' The flags are reset before the second call so that results from the large-device
            ' pass cannot leak into the small-device decisions.
            verticalMenuRemoved = False
            ' The small device size uses the mobile menu location. Both resulting flags act on
            ' StartMobile.xml rather than on the desktop master files.
            ReplaceMenuGoesHere(GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Small, DefaultMobileMenuLocation, menuRemoved, verticalMenuRemoved, appPath, filename)

            'If the mobile menu was removed from this page and the filename = Standard, remove the Compositor from the file.
            If menuRemoved Then
                ' As in the desktop case, this runs only when all files are in scope or the caller
                ' named StartMobile.xml itself.
                If filename = "" OrElse filename = mobileFilename Then
                    If System.IO.File.Exists(mobileFilename) Then
                        If GalvaVik.DesignerUI.PageBuilder.PageUtils.IsWriteAllowed(mobileFilename, False, True, "saved", False) Then
                            Dim masterPageXmlContent As String = CommonUtils.ReadTextFile(mobileFilename)
                            Dim masterPageDef As GalvaVik.Designer.Cdf.ComponentDefinition = New GalvaVik.Designer.Cdf.ComponentDefinition(mobileFilename)
                            If masterPageDef.IsCompositorExisting("Menu") Then
                                masterPageDef.RemoveCompositor("Menu", False)
                                masterPageDef.PrintToFile(mobileFilename)
                            End If
                        End If
                    End If
                End If
            End If

            If verticalMenuRemoved Then
                ' Both the Menu and MenuV checks target StartMobile.xml, so one file can lose both
                ' compositors. Each removal is its own cycle of load, remove and write.
                If filename = "" OrElse filename = mobileFilename Then
                    If System.IO.File.Exists(mobileFilename) Then
                        If GalvaVik.DesignerUI.PageBuilder.PageUtils.IsWriteAllowed(mobileFilename, False, True, "saved", False) Then
                            Dim masterPageXmlContent As String = CommonUtils.ReadTextFile(mobileFilename)
                            Dim masterPageDef As GalvaVik.Designer.Cdf.ComponentDefinition = New GalvaVik.Designer.Cdf.ComponentDefinition(mobileFilename)
                            If masterPageDef.IsCompositorExisting("MenuV") Then
                                masterPageDef.RemoveCompositor("MenuV", False)
                                masterPageDef.PrintToFile(mobileFilename)
                            End If
                        End If
                    End If
                End If
            End If

            'No need to read the comments etc. for the user options
            'These are defined in the default page as well and they are
            'what is displayed in the comments. This also makes it so that
            'if the user changes the dict file values all of the pages
            'are changed this is a REQUIREMENT for project management philosophy.

            vPlaceHolderCssProperty = ""
            ' Every token and value starts empty. The Select Case below fills only the pairs its
            ' project type needs, and each block later treats an empty search string as skip.
            vPlaceHolderPageTitle = ""
            vPlaceHolderControlID = ""
            vPlaceHolderControlIDSearchString = ""
            tmpString = ""
            vPlaceHolderCssPropertySearchString = ""
            vPlaceHolderPageTitleSearchString = ""
            vScriptSearchString = ""
            vPlaceHolderScriptSearchString = ""
            vFormatStringValue = ""
            vFormatDetectionSearchString = ""

            ' The option text goes straight to CBool. "True" gives "yes", "False" gives "no", and
            ' a blank or missing option gives "no". Text that CBool cannot convert, such as
            ' "maybe", raises an InvalidCastException out of this method before any token is
            ' replaced.
            vFormatStringValue = "FormatDetection"
            tmpString = AppInfoSettings.Current.GetOptionString("FormatDetection", "NewAppOptions/MobilePageControls/Formatting", "", GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large)
            If Not IsNothing(tmpString) AndAlso tmpString.Trim <> "" Then
                'If there is a value then we are depending on the fact that the values are either 
                'the strings "True" or "False"
                If CBool(tmpString) Then
                    vFormatStringValue = "yes"
                Else
                    vFormatStringValue = "no"
                End If
            Else
                'Some problem in the xml file so default to No.
                vFormatStringValue = "no"
            End If

            ' The project type decides which tokens get values. SharePoint applications get the
            ' control ID, page title, CSS placeholder and script manager pairs. .NET web
            ' applications and web sites get only the CSS placeholder pair. Any other type leaves
            ' all of these search strings empty.
            Select Case appType
                Case SharedUtils.ApplicationProjectType.WebApplicationForSharePoint
                    'Get what control the main image should be displayed. This is important as it provides
                    'some information for the tutorials.
                    vPlaceHolderControlID = "PlaceHolderMain"
                    ' The option is read once to test for non-blank text and read again to assign
                    ' it, so a blank or missing option keeps the default PlaceHolderMain.
                    tmpString = AppInfoSettings.Current.GetOptionString("ContentPlaceHolderId_PlaceHolderMain", "NewPageOptions/MasterPages", "", GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large)
                    If Not IsNothing(tmpString) AndAlso tmpString.Trim <> "" Then
                        vPlaceHolderControlID = AppInfoSettings.Current.GetOptionString("ContentPlaceHolderId_PlaceHolderMain", "NewPageOptions/MasterPages", "", GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large)
                    End If
                    vPlaceHolderPageTitle = "PlaceHolderPageTitle"

                    'Get what control the main image should be displayed. This is important as it provides
                    'some information for the tutorials.
                    tmpString = AppInfoSettings.Current.GetOptionString("ContentPlaceHolderId_PlaceHolderPageTitle", "NewPageOptions/MasterPages", "", GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large)
                    ' Same pattern as above: PlaceHolderPageTitle stays unless the option holds
                    ' non-blank text.
                    If Not IsNothing(tmpString) AndAlso tmpString.Trim <> "" Then
                        vPlaceHolderPageTitle = AppInfoSettings.Current.GetOptionString("ContentPlaceHolderId_PlaceHolderPageTitle", "NewPageOptions/MasterPages", "", GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large)
                    End If

                    ' PageContent is the fallback value for the {ContentPlaceHolderID} token when
                    ' the option is blank or missing.
                    vPlaceHolderCssProperty = "PageContent"

                    tmpString = AppInfoSettings.Current.GetOptionString("ContentPlaceHolderID", "NewPageOptions/MasterPages", "", GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large)
                    If Not IsNothing(tmpString) AndAlso tmpString.Trim <> "" Then
                        vPlaceHolderCssProperty = AppInfoSettings.Current.GetOptionString("ContentPlaceHolderID", "NewPageOptions/MasterPages", "", GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large)
                    End If

                    ' These are the literal tokens searched for in the XML text. The four values
                    ' set above, plus the script tag below, replace them one to one.
                    vPlaceHolderControlIDSearchString = "{ContentPlaceHolderId_PlaceHolderMain}"
                    vPlaceHolderPageTitleSearchString = "{ContentPlaceHolderId_PlaceHolderPageTitle}"
                    vPlaceHolderCssPropertySearchString = "{ContentPlaceHolderID}"
                    vPlaceHolderScriptSearchString = "{PlaceHolderScriptManager}"

                    'If adding script manger** then leave it here.
                    vScriptSearchString = "&amp;lt;asp:ToolkitScriptManager ID=""scriptManager1"" runat=""server"" EnablePartialRendering=""True"" EnablePageMethods=""True"" EnableScriptGlobalization=""True"" EnableScriptLocalization=""True"" /&amp;gt;"
                    ' The choice between the toolkit tag and the plain ScriptManager tag follows
                    ' DesignerSettings.Current.ApplicationType, not the appType argument. The two
                    ' can therefore disagree when a caller passes a type other than the current
                    ' setting.
                    If DesignerSettings.Current.ApplicationType = SharedUtils.ApplicationProjectType.WebApplicationForSharePoint Then
                        vScriptSearchString = "&amp;lt;asp:ScriptManager ID=""scriptManager1"" runat=""server"" EnablePartialRendering=""True"" EnablePageMethods=""True"" EnableScriptGlobalization=""True"" EnableScriptLocalization=""True"" /&amp;gt;"
                    End If

                    ' AddScriptManager defaults to True when the option is absent, so the script
                    ' tag chosen above is kept unless the option says otherwise.
                    Dim AddScriptManager As Boolean = AppInfoSettings.Current.GetOptionBoolean("AddScriptManager", "NewPageOptions/MasterPages", True)

                    ' Only the value is blanked; the {PlaceHolderScriptManager} token stays set.
                    ' As a result, on SP2007 with AddScriptManager False the token is removed from
                    ' the files and no script manager tag is written in its place.
                    If Not AddScriptManager AndAlso AppInfoSettings.Current.GetSPType() = SharedUtils.SharePointType.SP2007 Then
                        'Share point is special**
                        'Put an empty string here
                        vScriptSearchString = ""
                    End If

                ' Here only the CSS placeholder pair is set. The control ID, page title and script
                ' search strings stay empty, so those tokens are left untouched in the files for
                ' these project types.
                Case SharedUtils.ApplicationProjectType.WebApplicationForDotNet, SharedUtils.ApplicationProjectType.WebSite
                    'Get the cssClass option from the AppInfo.xml file.
                    vPlaceHolderCssProperty = "PageContent"
                    'Get what control the main image should be displayed. This is important as it provides
                    'some information for the tutorials.
                    tmpString = AppInfoSettings.Current.GetOptionString("ContentPlaceHolderID", "NewPageOptions/MasterPages", "", GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large)

                    ' The same read-twice pattern applies: PageContent is kept unless
                    ' ContentPlaceHolderID holds non-blank text.
                    If Not IsNothing(tmpString) AndAlso tmpString.Trim <> "" Then
                        vPlaceHolderCssProperty = AppInfoSettings.Current.GetOptionString("ContentPlaceHolderID", "NewPageOptions/MasterPages", "", GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large)
                    End If
                    vPlaceHolderCssPropertySearchString = "{ContentPlaceHolderID}"
            End Select

            ' This token is set for every project type but is applied only in the block that
            ' handles a caller-named filename.
            vFormatDetectionSearchString = "{FormatDetection}"

            'For sharepoint basic and full master pages we can't update this
            'here because we have ReplaceSharePointControls to re-add the scriptmanager
            'to the page.

            If filename = "" OrElse filename = sharepointDefaultFilename Then
                ' SharePointDefault.xml gets the control ID, title, project name, IE compatibility
                ' and geolocation tokens, but not the CSS placeholder, script manager or format
                ' detection tokens.
                If System.IO.File.Exists(sharepointDefaultFilename) = True Then
                    Dim content As String = CommonUtils.ReadTextFile(sharepointDefaultFilename)
                    Dim previousContent As String = content
                    If vPlaceHolderControlIDSearchString <> "" Then
                        content = content.Replace(vPlaceHolderControlIDSearchString, vPlaceHolderControlID)
                    End If
                    If vPlaceHolderPageTitleSearchString <> "" Then
                        content = content.Replace(vPlaceHolderPageTitleSearchString, vPlaceHolderPageTitle)
                    End If
                    ' The project template name comes from the Name option. If that lookup returns
                    ' Nothing, String.Replace treats it as empty and the token is simply removed.
                    content = content.Replace("{ProjectTemplate}", AppInfoSettings.Current.GetOptionString("Name", Nothing, "", GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large))
                    'Replace the ie compatibility
                    content = content.Replace("{IE_Compatibility}", GetIECompatibilityString())
                    ' The same geolocation markup is repeated in every block below, so a change to
                    ' it must be made in each of them. The hidden field's value is produced on the
                    ' server by BaseFormulaUtils.GetBrowserLocationForHiddenField, and the script
                    ' that follows calls LANRODEX_GeolocationInit.
                    content = content.Replace("{PlaceHolderBrowserLocation}", "&amp;lt;input type=""hidden"" name=""lanrodex_geo_location"" id=""lanrodex_geo_location"" value=""&amp;lt;%= BaseFormulaUtils.GetBrowserLocationForHiddenField() %&amp;gt;"" /&amp;gt;" & vbCrLf & _
                                               "&amp;lt;script type=""text/javascript""&amp;gt;" & vbCrLf & _
                                               "&amp;lt;!--" & vbCrLf & _
                                               "LANRODEX_GeolocationInit();" & vbCrLf & _
                                               "//--&amp;gt;" & vbCrLf & _
                                               "&amp;lt;/script&amp;gt;")

                    ' The ordinal comparison with the original text means a file with no matching
                    ' tokens is not rewritten. When the text differs, it is saved as UTF8 through
                    ' SharedUtils.WriteTextFile.
                    If String.CompareOrdinal(previousContent, content) <> 0 Then
                        'changed
                        SharedUtils.WriteTextFile(sharepointDefaultFilename, content, False, True, "UTF8")
                    End If
                End If
            End If

            ' This block runs only for a named, existing file, and it is the only place where
            ' {FormatDetection} and {PlaceHolderScriptMobile} are handled, so an empty filename
            ' never substitutes them. When the name matches one of the master paths, this block
            ' writes first and the matching block below rereads the updated text to replace the
            ' tokens that remain.
            If (filename <> "" AndAlso System.IO.File.Exists(filename)) Then
                Dim content As String = CommonUtils.ReadTextFile(filename)
                Dim previousContent As String = content
                If vFormatDetectionSearchString <> "" Then
                    ' For example, with the FormatDetection option set to "True", every
                    ' {FormatDetection} in the file becomes yes.
                    content = content.Replace(vFormatDetectionSearchString, vFormatStringValue)
                End If
                If vPlaceHolderControlIDSearchString <> "" Then
                    content = content.Replace(vPlaceHolderControlIDSearchString, vPlaceHolderControlID)
                End If
                If vPlaceHolderPageTitleSearchString <> "" Then
                    content = content.Replace(vPlaceHolderPageTitleSearchString, vPlaceHolderPageTitle)
                End If

                ' The mobile script token is always removed here, with nothing inserted in its
                ' place.
                content = content.Replace("{PlaceHolderScriptMobile}", "")

                'Replace the ie compatibility
                content = content.Replace("{IE_Compatibility}", GetIECompatibilityString())

                content = content.Replace("{PlaceHolderBrowserLocation}", "&amp;lt;input type=""hidden"" name=""lanrodex_geo_location"" id=""lanrodex_geo_location"" value=""&amp;lt;%= BaseFormulaUtils.GetBrowserLocationForHiddenField() %&amp;gt;"" /&amp;gt;" & vbCrLf & _
                                           "&amp;lt;script type=""text/javascript""&amp;gt;" & vbCrLf & _
                                           "&amp;lt;!--" & vbCrLf & _
                                           "LANRODEX_GeolocationInit();" & vbCrLf & _
                                           "//--&amp;gt;" & vbCrLf & _
                                           "&amp;lt;/script&amp;gt;")

                ' Unlike the master-specific blocks, this one gives no {ProjectTemplate} or
                ' {ContentPlaceHolderID} value. Those tokens survive unless the named file is also
                ' one of the master paths handled below.
                If String.CompareOrdinal(previousContent, content) <> 0 Then
                    'changed
                    SharedUtils.WriteTextFile(filename, content, False, True, "UTF8")
                End If
            End If


            ' SharePointBasic.xml gets the same token set as SharePointDefault.xml, with no CSS
            ' placeholder or script token, and follows the same unchanged-means-unwritten rule.
            If filename = "" OrElse filename = sharepointBasicFilename Then
                If System.IO.File.Exists(sharepointBasicFilename) = True Then
                    Dim content As String = CommonUtils.ReadTextFile(sharepointBasicFilename)
                    Dim previousContent As String = content
                    If vPlaceHolderControlIDSearchString <> "" Then
                        content = content.Replace(vPlaceHolderControlIDSearchString, vPlaceHolderControlID)
                    End If
                    If vPlaceHolderPageTitleSearchString <> "" Then
                        content = content.Replace(vPlaceHolderPageTitleSearchString, vPlaceHolderPageTitle)
                    End If
                    content = content.Replace("{ProjectTemplate}", AppInfoSettings.Current.GetOptionString("Name", Nothing, "", GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large))

                    'Replace the ie compatibility
                    content = content.Replace("{IE_Compatibility}", GetIECompatibilityString())

                    content = content.Replace("{PlaceHolderBrowserLocation}", "&amp;lt;input type=""hidden"" name=""lanrodex_geo_location"" id=""lanrodex_geo_location"" value=""&amp;lt;%= BaseFormulaUtils.GetBrowserLocationForHiddenField() %&amp;gt;"" /&amp;gt;" & vbCrLf & _
                                               "&amp;lt;script type=""text/javascript""&amp;gt;" & vbCrLf & _
                                               "&amp;lt;!--" & vbCrLf & _
                                               "LANRODEX_GeolocationInit();" & vbCrLf & _
                                               "//--&amp;gt;" & vbCrLf & _
                                               "&amp;lt;/script&amp;gt;")

                    If String.CompareOrdinal(previousContent, content) <> 0 Then
                        'changed
                        SharedUtils.WriteTextFile(sharepointBasicFilename, content, False, True, "UTF8")
                    End If
                End If
            End If


            ' SharePointFull.xml runs the identical sequence to the basic file and differs only in
            ' its path.
            If filename = "" OrElse filename = sharepointFullFilename Then
                If System.IO.File.Exists(sharepointFullFilename) = True Then
                    Dim content As String = CommonUtils.ReadTextFile(sharepointFullFilename)
                    Dim previousContent As String = content
                    If vPlaceHolderControlIDSearchString <> "" Then
                        content = content.Replace(vPlaceHolderControlIDSearchString, vPlaceHolderControlID)
                    End If
                    If vPlaceHolderPageTitleSearchString <> "" Then
                        content = content.Replace(vPlaceHolderPageTitleSearchString, vPlaceHolderPageTitle)
                    End If
                    content = content.Replace("{ProjectTemplate}", AppInfoSettings.Current.GetOptionString("Name", Nothing, "", GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large))

                    'Replace the ie compatibility
                    content = content.Replace("{IE_Compatibility}", GetIECompatibilityString())

                    content = content.Replace("{PlaceHolderBrowserLocation}", "&amp;lt;input type=""hidden"" name=""lanrodex_geo_location"" id=""lanrodex_geo_location"" value=""&amp;lt;%= BaseFormulaUtils.GetBrowserLocationForHiddenField() %&amp;gt;"" /&amp;gt;" & vbCrLf & _
                                               "&amp;lt;script type=""text/javascript""&amp;gt;" & vbCrLf & _
                                               "&amp;lt;!--" & vbCrLf & _
                                               "LANRODEX_GeolocationInit();" & vbCrLf & _
                                               "//--&amp;gt;" & vbCrLf & _
                                               "&amp;lt;/script&amp;gt;")

                    If String.CompareOrdinal(previousContent, content) <> 0 Then
                        'changed
                        SharedUtils.WriteTextFile(sharepointFullFilename, content, False, True, "UTF8")
                    End If
                End If
            End If

            ' HorizontalMenu.xml and the master files after it get the full token set in this
            ' order: CSS placeholder, control ID, title, script manager, project name, IE
            ' compatibility, geolocation. Because the replacements run in sequence, a value that
            ' itself contained a later token, such as a placeholder ID containing
            ' {ProjectTemplate}, would be replaced again.
            If filename = "" OrElse filename = htmlFilename Then
                If System.IO.File.Exists(htmlFilename) Then
                    Dim content As String = CommonUtils.ReadTextFile(htmlFilename)
                    Dim previousContent As String = content
                    content = content.Replace(vPlaceHolderCssPropertySearchString, vPlaceHolderCssProperty)
                    If vPlaceHolderControlIDSearchString <> "" Then
                        content = content.Replace(vPlaceHolderControlIDSearchString, vPlaceHolderControlID)
                    End If
                    If vPlaceHolderPageTitleSearchString <> "" Then
                        content = content.Replace(vPlaceHolderPageTitleSearchString, vPlaceHolderPageTitle)
                    End If
                    If vPlaceHolderScriptSearchString <> "" Then
                        ' When the script token is set but vScriptSearchString is empty, as on
                        ' SP2007 without AddScriptManager, the token is removed rather than
                        ' filled.
                        content = content.Replace(vPlaceHolderScriptSearchString, vScriptSearchString)
                    End If
                    content = content.Replace("{ProjectTemplate}", AppInfoSettings.Current.GetOptionString("Name", Nothing, "", GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large))

                    'Replace the ie compatibility
                    content = content.Replace("{IE_Compatibility}", GetIECompatibilityString())

                    content = content.Replace("{PlaceHolderBrowserLocation}", "&amp;lt;input type=""hidden"" name=""lanrodex_geo_location"" id=""lanrodex_geo_location"" value=""&amp;lt;%= BaseFormulaUtils.GetBrowserLocationForHiddenField() %&amp;gt;"" /&amp;gt;" & vbCrLf & _
                                               "&amp;lt;script type=""text/javascript""&amp;gt;" & vbCrLf & _
                                               "&amp;lt;!--" & vbCrLf & _
                                               "LANRODEX_GeolocationInit();" & vbCrLf & _
                                               "//--&amp;gt;" & vbCrLf & _
                                               "&amp;lt;/script&amp;gt;")

                    If String.CompareOrdinal(previousContent, content) <> 0 Then
                        'changed
                        SharedUtils.WriteTextFile(htmlFilename, content, False, True, "UTF8")
                    End If
                End If
            End If
            ' VerticalMenu.xml follows the same sequence as the horizontal menu file. It may
            ' already have been rewritten once above, if its MenuV compositor was removed.
            If filename = "" OrElse filename = htmlVerticalMenuFilename Then
                If System.IO.File.Exists(htmlVerticalMenuFilename) Then
                    Dim content As String = CommonUtils.ReadTextFile(htmlVerticalMenuFilename)
                    Dim previousContent As String = content
                    content = content.Replace(vPlaceHolderCssPropertySearchString, vPlaceHolderCssProperty)
                    If vPlaceHolderControlIDSearchString <> "" Then
                        content = content.Replace(vPlaceHolderControlIDSearchString, vPlaceHolderControlID)
                    End If
                    If vPlaceHolderPageTitleSearchString <> "" Then
                        content = content.Replace(vPlaceHolderPageTitleSearchString, vPlaceHolderPageTitle)
                    End If
                    If vPlaceHolderScriptSearchString <> "" Then
                        content = content.Replace(vPlaceHolderScriptSearchString, vScriptSearchString)
                    End If
                    content = content.Replace("{ProjectTemplate}", AppInfoSettings.Current.GetOptionString("Name", Nothing, "", GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large))

                    'Replace the ie compatibility
                    content = content.Replace("{IE_Compatibility}", GetIECompatibilityString())

                    content = content.Replace("{PlaceHolderBrowserLocation}", "&amp;lt;input type=""hidden"" name=""lanrodex_geo_location"" id=""lanrodex_geo_location"" value=""&amp;lt;%= BaseFormulaUtils.GetBrowserLocationForHiddenField() %&amp;gt;"" /&amp;gt;" & vbCrLf & _
                                               "&amp;lt;script type=""text/javascript""&amp;gt;" & vbCrLf & _
                                               "&amp;lt;!--" & vbCrLf & _
                                               "LANRODEX_GeolocationInit();" & vbCrLf & _
                                               "//--&amp;gt;" & vbCrLf & _
                                               "&amp;lt;/script&amp;gt;")

                    If String.CompareOrdinal(previousContent, content) <> 0 Then
                        'changed
                        SharedUtils.WriteTextFile(htmlVerticalMenuFilename, content, False, True, "UTF8")
                    End If
                End If
            End If

            ' Mobile.xml receives the same placeholder values as the desktop masters. Its
            ' {FormatDetection} token is filled only if the caller named this file, which sends it
            ' through the generic block first.
            If filename = "" OrElse filename = mobileMasterFilename Then
                If System.IO.File.Exists(mobileMasterFilename) Then
                    Dim content As String = CommonUtils.ReadTextFile(mobileMasterFilename)
                    Dim previousContent As String = content
                    content = content.Replace(vPlaceHolderCssPropertySearchString, vPlaceHolderCssProperty)
                    If vPlaceHolderControlIDSearchString <> "" Then
                        content = content.Replace(vPlaceHolderControlIDSearchString, vPlaceHolderControlID)
                    End If
                    If vPlaceHolderPageTitleSearchString <> "" Then
                        content = content.Replace(vPlaceHolderPageTitleSearchString, vPlaceHolderPageTitle)
                    End If
                    If vPlaceHolderScriptSearchString <> "" Then
                        content = content.Replace(vPlaceHolderScriptSearchString, vScriptSearchString)
                    End If
                    content = content.Replace("{ProjectTemplate}", AppInfoSettings.Current.GetOptionString("Name", Nothing, "", GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large))

                    'Replace the ie compatibility
                    content = content.Replace("{IE_Compatibility}", GetIECompatibilityString())

                    content = content.Replace("{PlaceHolderBrowserLocation}", "&amp;lt;input type=""hidden"" name=""lanrodex_geo_location"" id=""lanrodex_geo_location"" value=""&amp;lt;%= BaseFormulaUtils.GetBrowserLocationForHiddenField() %&amp;gt;"" /&amp;gt;" & vbCrLf & _
                                               "&amp;lt;script type=""text/javascript""&amp;gt;" & vbCrLf & _
                                               "&amp;lt;!--" & vbCrLf & _
                                               "LANRODEX_GeolocationInit();" & vbCrLf & _
                                               "//--&amp;gt;" & vbCrLf & _
                                               "&amp;lt;/script&amp;gt;")
                    If String.CompareOrdinal(previousContent, content) <> 0 Then
                        'changed
                        SharedUtils.WriteTextFile(mobileMasterFilename, content, False, True, "UTF8")
                    End If
                End If
            End If

            ' Email.xml gets the full token set. Each block reads and writes its file on its own,
            ' so an exception in one block leaves files written by earlier blocks as already
            ' saved.
            If filename = "" OrElse filename = emailFilename Then
                If System.IO.File.Exists(emailFilename) Then
                    Dim content As String = CommonUtils.ReadTextFile(emailFilename)
                    Dim previousContent As String = content
                    content = content.Replace(vPlaceHolderCssPropertySearchString, vPlaceHolderCssProperty)
                    If vPlaceHolderControlIDSearchString <> "" Then
                        content = content.Replace(vPlaceHolderControlIDSearchString, vPlaceHolderControlID)
                    End If
                    If vPlaceHolderPageTitleSearchString <> "" Then
                        content = content.Replace(vPlaceHolderPageTitleSearchString, vPlaceHolderPageTitle)
                    End If
                    If vPlaceHolderScriptSearchString <> "" Then
                        content = content.Replace(vPlaceHolderScriptSearchString, vScriptSearchString)
                    End If
                    content = content.Replace("{ProjectTemplate}", AppInfoSettings.Current.GetOptionString("Name", Nothing, "", GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large))

                    'Replace the ie compatibility
                    content = content.Replace("{IE_Compatibility}", GetIECompatibilityString())

                    content = content.Replace("{PlaceHolderBrowserLocation}", "&amp;lt;input type=""hidden"" name=""lanrodex_geo_location"" id=""lanrodex_geo_location"" value=""&amp;lt;%= BaseFormulaUtils.GetBrowserLocationForHiddenField() %&amp;gt;"" /&amp;gt;" & vbCrLf & _
                                               "&amp;lt;script type=""text/javascript""&amp;gt;" & vbCrLf & _
                                               "&amp;lt;!--" & vbCrLf & _
                                               "LANRODEX_GeolocationInit();" & vbCrLf & _
                                               "//--&amp;gt;" & vbCrLf & _
                                               "&amp;lt;/script&amp;gt;")
                    If String.CompareOrdinal(previousContent, content) <> 0 Then
                        'changed
                        SharedUtils.WriteTextFile(emailFilename, content, False, True, "UTF8")
                    End If
                End If
            End If

            ' Blank.xml follows the same replace, compare and write sequence as the other master
            ' files.
            If filename = "" OrElse filename = blankFilename Then
                If System.IO.File.Exists(blankFilename) Then
                    Dim content As String = CommonUtils.ReadTextFile(blankFilename)
                    Dim previousContent As String = content
                    content = content.Replace(vPlaceHolderCssPropertySearchString, vPlaceHolderCssProperty)
                    If vPlaceHolderControlIDSearchString <> "" Then
                        content = content.Replace(vPlaceHolderControlIDSearchString, vPlaceHolderControlID)
                    End If
                    If vPlaceHolderPageTitleSearchString <> "" Then
                        content = content.Replace(vPlaceHolderPageTitleSearchString, vPlaceHolderPageTitle)
                    End If
                    If vPlaceHolderScriptSearchString <> "" Then
                        content = content.Replace(vPlaceHolderScriptSearchString, vScriptSearchString)
                    End If
                    content = content.Replace("{ProjectTemplate}", AppInfoSettings.Current.GetOptionString("Name", Nothing, "", GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large))

                    'Replace the ie compatibility
                    content = content.Replace("{IE_Compatibility}", GetIECompatibilityString())

                    content = content.Replace("{PlaceHolderBrowserLocation}", "&amp;lt;input type=""hidden"" name=""lanrodex_geo_location"" id=""lanrodex_geo_location"" value=""&amp;lt;%= BaseFormulaUtils.GetBrowserLocationForHiddenField() %&amp;gt;"" /&amp;gt;" & vbCrLf & _
                                               "&amp;lt;script type=""text/javascript""&amp;gt;" & vbCrLf & _
                                               "&amp;lt;!--" & vbCrLf & _
                                               "LANRODEX_GeolocationInit();" & vbCrLf & _
                                               "//--&amp;gt;" & vbCrLf & _
                                               "&amp;lt;/script&amp;gt;")
                    If String.CompareOrdinal(previousContent, content) <> 0 Then
                        'changed
                        SharedUtils.WriteTextFile(blankFilename, content, False, True, "UTF8")
                    End If
                End If
            End If

            ' Popup.xml follows the same sequence. With an empty filename, every existing file
            ' from the list is processed in this fixed order, one after another.
            If filename = "" OrElse filename = popupFilename Then
                If System.IO.File.Exists(popupFilename) Then
                    Dim content As String = CommonUtils.ReadTextFile(popupFilename)
                    Dim previousContent As String = content
                    content = content.Replace(vPlaceHolderCssPropertySearchString, vPlaceHolderCssProperty)
                    If vPlaceHolderControlIDSearchString <> "" Then
                        content = content.Replace(vPlaceHolderControlIDSearchString, vPlaceHolderControlID)
                    End If
                    If vPlaceHolderPageTitleSearchString <> "" Then
                        content = content.Replace(vPlaceHolderPageTitleSearchString, vPlaceHolderPageTitle)
                    End If
                    If vPlaceHolderScriptSearchString <> "" Then
                        content = content.Replace(vPlaceHolderScriptSearchString, vScriptSearchString)
                    End If
                    content = content.Replace("{ProjectTemplate}", AppInfoSettings.Current.GetOptionString("Name", Nothing, "", GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large))

                    'Replace the ie compatibility
                    content = content.Replace("{IE_Compatibility}", GetIECompatibilityString())

                    content = content.Replace("{PlaceHolderBrowserLocation}", "&amp;lt;input type=""hidden"" name=""lanrodex_geo_location"" id=""lanrodex_geo_location"" value=""&amp;lt;%= BaseFormulaUtils.GetBrowserLocationForHiddenField() %&amp;gt;"" /&amp;gt;" & vbCrLf & _
                                               "&amp;lt;script type=""text/javascript""&amp;gt;" & vbCrLf & _
                                               "&amp;lt;!--" & vbCrLf & _
                                               "LANRODEX_GeolocationInit();" & vbCrLf & _
                                               "//--&amp;gt;" & vbCrLf & _
                                               "&amp;lt;/script&amp;gt;")
                    If String.CompareOrdinal(previousContent, content) <> 0 Then
                        'changed
                        SharedUtils.WriteTextFile(popupFilename, content, False, True, "UTF8")
                    End If
                End If
            End If

            ' BlankMobile.xml is handled like the desktop masters. None of the replacement values
            ' here depend on the device size of the file.
            If filename = "" OrElse filename = blankMobileFilename Then
                If System.IO.File.Exists(blankMobileFilename) Then
                    Dim content As String = CommonUtils.ReadTextFile(blankMobileFilename)
                    Dim previousContent As String = content
                    content = content.Replace(vPlaceHolderCssPropertySearchString, vPlaceHolderCssProperty)
                    If vPlaceHolderControlIDSearchString <> "" Then
                        content = content.Replace(vPlaceHolderControlIDSearchString, vPlaceHolderControlID)
                    End If
                    If vPlaceHolderPageTitleSearchString <> "" Then
                        content = content.Replace(vPlaceHolderPageTitleSearchString, vPlaceHolderPageTitle)
                    End If
                    If vPlaceHolderScriptSearchString <> "" Then
                        content = content.Replace(vPlaceHolderScriptSearchString, vScriptSearchString)
                    End If
                    content = content.Replace("{ProjectTemplate}", AppInfoSettings.Current.GetOptionString("Name", Nothing, "", GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large))

                    'Replace the ie compatibility
                    content = content.Replace("{IE_Compatibility}", GetIECompatibilityString())

                    content = content.Replace("{PlaceHolderBrowserLocation}", "&amp;lt;input type=""hidden"" name=""lanrodex_geo_location"" id=""lanrodex_geo_location"" value=""&amp;lt;%= BaseFormulaUtils.GetBrowserLocationForHiddenField() %&amp;gt;"" /&amp;gt;" & vbCrLf & _
                                               "&amp;lt;script type=""text/javascript""&amp;gt;" & vbCrLf & _
                                               "&amp;lt;!--" & vbCrLf & _
                                               "LANRODEX_GeolocationInit();" & vbCrLf & _
                                               "//--&amp;gt;" & vbCrLf & _
                                               "&amp;lt;/script&amp;gt;")
                    If String.CompareOrdinal(previousContent, content) <> 0 Then
                        'changed
                        SharedUtils.WriteTextFile(blankMobileFilename, content, False, True, "UTF8")
                    End If
                End If
            End If

            ' Print.xml is the last file checked. A file missing from disk is skipped without
            ' error, which also holds for every block above.
            If filename = "" OrElse filename = printFilename Then
                If System.IO.File.Exists(printFilename) Then
                    Dim content As String = CommonUtils.ReadTextFile(printFilename)
                    Dim previousContent As String = content
                    content = content.Replace(vPlaceHolderCssPropertySearchString, vPlaceHolderCssProperty)
                    If vPlaceHolderControlIDSearchString <> "" Then
                        content = content.Replace(vPlaceHolderControlIDSearchString, vPlaceHolderControlID)
                    End If
                    If vPlaceHolderPageTitleSearchString <> "" Then
                        content = content.Replace(vPlaceHolderPageTitleSearchString, vPlaceHolderPageTitle)
                    End If
                    If vPlaceHolderScriptSearchString <> "" Then
                        content = content.Replace(vPlaceHolderScriptSearchString, vScriptSearchString)
                    End If
                    content = content.Replace("{ProjectTemplate}", AppInfoSettings.Current.GetOptionString("Name", Nothing, "", GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large))

                    'Replace the ie compatibility
                    content = content.Replace("{IE_Compatibility}", GetIECompatibilityString())

                    content = content.Replace("{PlaceHolderBrowserLocation}", "&amp;lt;input type=""hidden"" name=""lanrodex_geo_location"" id=""lanrodex_geo_location"" value=""&amp;lt;%= BaseFormulaUtils.GetBrowserLocationForHiddenField() %&amp;gt;"" /&amp;gt;" & vbCrLf & _
                                               "&amp;lt;script type=""text/javascript""&amp;gt;" & vbCrLf & _
                                               "&amp;lt;!--" & vbCrLf & _
                                               "LANRODEX_GeolocationInit();" & vbCrLf & _
                                               "//--&amp;gt;" & vbCrLf & _
                                               "&amp;lt;/script&amp;gt;")
                    ' As elsewhere, the write happens only when the replaced text differs
                    ' ordinally from what was read.
                    If String.CompareOrdinal(previousContent, content) <> 0 Then
                        'changed
                        SharedUtils.WriteTextFile(printFilename, content, False, True, "UTF8")
                    End If
                End If
            End If
        End Sub

#End Region

#End Region
    End Class
End Namespace
