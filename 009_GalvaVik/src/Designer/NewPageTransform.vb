' Turns a page definition into generated page output by running it through compiled XSLT style
' sheets, and merges generated component definitions back into the one already on disk. BuildPage
' and BuildPageHtml share the same preparation: they stamp the application version on the page,
' fill in layout definitions through the layout style sheet, save the page to a temporary XML file
' and transform it with a page-type parameter. BuildPage then hands the result to UpdateCdf, which
' reconciles old and new component groups. Both compiled transforms and the argument list are
' static fields, so Initialize must have loaded the style sheets before any build call.
Imports System.Xml
Imports System.Xml.Xsl
Imports System.IO
Imports System.Reflection
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.DesignerUI.PageBuilder
Imports BaseClasses.Utils

Namespace Designer
''' <summary>
''' Has only shared members, so every caller works through the same two loaded style sheets and the
''' same argument-list field.
''' </summary>
<System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)>
Friend Class NewPageTransform

    Private Const RecordControl As String = "RecordControl"
    Private Const TableControl As String = "TableControl"
    ''' <summary>
    ''' TabPanel and TabContainer are compared against a component group's Type attribute in
    ''' UpdateCdf, UpdateCDFComponent and UpdateAttributes.
    ''' </summary>
    Private Const TabContainer As String = "TabContainer"
    Private Const TabPanel As String = "TabPanel"

    Private Const TABLE As String = "TABLE"
    Private Const RECORD As String = "RECORD"

    Private Shared _schemaManager As SchemaManagement.SchemaManager
    Private Shared _pageDef As PageDefinition


    ''' <summary>
    ''' The two True arguments turn on the XSLT document() function and embedded script blocks, and
    ''' the resolver lets includes, imports and document() calls resolve relative to the style
    ''' sheet's location.
    ''' </summary>
    Private Shared _XSLSettings As XsltSettings = New XsltSettings(True, True)
    Private Shared _XSLResolver As XmlUrlResolver = New XmlUrlResolver()
    ''' <summary>
    ''' Page style sheet from MigrationPageTemplates; BuildFromXSL runs it for both CBF and HTML
    ''' output.
    ''' </summary>
    Private Shared _XSLTransform As XslCompiledTransform
    ''' <summary>
    ''' Layout style sheet from MigrationLayoutTemplates; BuildLayoutDef runs it to produce
    ''' LayoutDefinition XML for a panel or a whole page.
    ''' </summary>
    Private Shared _XSLLayoutTransform As XslCompiledTransform

    ''' <summary>
    ''' Replaced with a fresh list by BuildFromXSL and BuildLayoutDef before each transform, so
    ''' parameters never carry over from one transform to the next.
    ''' </summary>
    Private Shared _XslArgs As XsltArgumentList

    ''' <summary>
    ''' Loads both style sheets. If only one of the two fields is set, for example because the
    ''' second Load threw, the next call loads both again.
    ''' </summary>
    Friend Shared Sub Initialize()

        ' Once both transforms are loaded, repeated calls return immediately and cost nothing.
        If Not IsNothing(_XSLTransform) AndAlso Not IsNothing(_XSLLayoutTransform) Then
            Exit Sub
        End If

        ' False compiles the style sheet without debug information.
        _XSLTransform = New XslCompiledTransform(False) 'use default debug setting

        ' Times only the page style sheet load and writes the elapsed seconds to the console.
        Dim timerBegin As DateTime = DateTime.Now

        ' Load the style sheet.
        _XSLTransform.Load(SharedUtils.GetCombinedPath("MigrationPageTemplates", "", "Page.xsl"), _XSLSettings, _XSLResolver)
        ' For example, a load that takes 1.5 seconds writes the figure 1.5 between the two text
        ' fragments.
        Dim span As TimeSpan = DateTime.Now.Subtract(timerBegin)
        Console.WriteLine("'''''''''''LOADED PAGE in" + span.TotalSeconds.ToString + "SECONDS")

        ' Loaded after the page style sheet, so an exception from the first Load leaves this field
        ' unset.
        _XSLLayoutTransform = New XslCompiledTransform(False) 'use default debug setting
        ' Load the style sheet.
        _XSLLayoutTransform.Load(SharedUtils.GetCombinedPath("MigrationLayoutTemplates", "", "Page.xsl"), _XSLSettings, _XSLResolver)
    End Sub

    '''''' main caller ////////////////////////////
    Friend Shared Function BuildPage(ByVal pgDef As PageDefinition, ByVal htmPath As String, ByVal cdfPath As String, ByVal schemaMan As SchemaManagement.SchemaManager, Optional ByVal controlName As String = Nothing, Optional ByVal origCdf As ComponentDefinition = Nothing) As ComponentDefinition
        ' Produces the merged component definition. It stamps the version, rebuilds layout for the
        ' named control, saves the page to a temp file, runs the CBF transform with a checksum of
        ' the HTML text, and merges the output into the CDF at cdfPath through UpdateCdf. The
        ' merged XML is then parsed into a new ComponentDefinition and returned. pgDef itself is
        ' changed along the way: its version and layouts are updated in place.
        Dim ps As String
        Dim codegenerator As Global.GalvaVik.MigrationNewPageTransformCodeGen

        'set version
        Dim appVersion As New Version(AppInfoSettings.Current.GetOptionString("Version", Nothing, "", False))
        ' The setting is parsed as a Version and compared in its normalized string form,
        ' case-insensitively. The page is written only when the two differ. A setting the Version
        ' constructor cannot parse throws here, before the page is changed.
        If Not pgDef.Self.Version.Equals(appVersion.ToString, StringComparison.InvariantCultureIgnoreCase) Then
            pgDef.Self.Version = appVersion.ToString
        End If

        ' Panel names listed here get a newly generated layout even if they already have one. A
        ' Nothing or blank controlName leaves the table empty, so only panels without a layout
        ' receive one.
        Dim pnlListForLayoutDef As New Hashtable
        If Not IsNothing(controlName) AndAlso controlName.Trim <> "" Then
            pnlListForLayoutDef.Add(controlName, "")
        End If
        ' Must come before SaveToXML so that the saved XML, which is what the style sheet reads,
        ' already holds the generated layouts.
        CreateLayoutDefintion(pgDef, schemaMan, pnlListForLayoutDef)

        ' GetTempFileName creates an empty file on disk. SaveToXML overwrites it, and the Finally
        ' block deletes it whether the build succeeds or throws.
        Dim fname As String = System.IO.Path.GetTempFileName
        PageDefinition.SaveToXML(fname, pgDef)

        Try

            Dim cnt As String = CommonUtils.ReadTextFile(htmPath)

            ' The checksum joins the HTML text's hash code and its length. A 1200-character file,
            ' for example, gives the hash followed by "-1200". It reaches the style sheet as
            ' gCheckSum.
            Dim checksumbase As String = cnt.GetHashCode & "-" & cnt.Length

            codegenerator = New Global.GalvaVik.MigrationNewPageTransformCodeGen(pgDef, schemaMan)

            ' The CBF output is component-definition XML, which is why UpdateCdf can parse it with
            ' ComponentDefinition.GetCompDefFromXMLStr.
            ps = BuildFromXSL(fname, PageType.Cbf, codegenerator, checksumbase)

            ' The merge starts from the CDF on disk, or from origCdf when it was loaded from that
            ' same path, so attributes the generator does not produce survive.
            Dim mergedcdfstr As String = UpdateCdf(cdfPath, origCdf, ps, controlName)

            ' return the component(s) that should be updated
            Dim fromCdfDefn As New ComponentDefinition
            ' Parsing the merged string gives the caller an object separate from the one UpdateCdf
            ' edited.
            fromCdfDefn.FromStrXml(mergedcdfstr)
            Return fromCdfDefn

        Catch ex As Exception
            Throw ex
        Finally
            ' The delete has its own Try so that a locked or missing temp file neither hides the
            ' returned result nor replaces an exception already propagating.
            Try
                System.IO.File.Delete(fname)
            Catch
            End Try
        End Try

    End Function

    ''''main html caller
    Friend Shared Function BuildPageHtml(ByVal pgDef As PageDefinition, ByVal htmPath As String, ByVal cdfPath As String, ByVal schemaMan As SchemaManagement.SchemaManager, Optional ByVal pnlListForLayoutDef As Hashtable = Nothing) As String

        ' Runs the same preparation as BuildPage but asks the style sheet for HTML and returns the
        ' raw text without any merge. No checksum is passed, so BuildFromXSL's default value
        ' reaches gCheckSum.
        Dim htmlStr As String = ""


        'set version
        Dim appVersion As New Version(AppInfoSettings.Current.GetOptionString("Version", Nothing, "", False))
        If Not pgDef.Self.Version.Equals(appVersion.ToString, StringComparison.InvariantCultureIgnoreCase) Then
            pgDef.Self.Version = appVersion.ToString
        End If



        ' With pnlListForLayoutDef left as Nothing, only panels that lack a layout get one; names
        ' in the table force regeneration of those panels.
        CreateLayoutDefintion(pgDef, schemaMan, pnlListForLayoutDef)



        ' The page is saved after the layouts are filled in because the transform reads the file,
        ' not the in-memory object.
        Dim fname As String = System.IO.Path.GetTempFileName
        PageDefinition.SaveToXML(fname, pgDef)

        Try


            Dim codegenerator As Global.GalvaVik.MigrationNewPageTransformCodeGen = New Global.GalvaVik.MigrationNewPageTransformCodeGen(pgDef, schemaMan)

            htmlStr = BuildFromXSL(fname, PageType.Html, codegenerator)

            Return htmlStr

        Catch ex As Exception
            Throw ex
        Finally
            ' Cleanup failures are ignored so the HTML result or the original exception reaches
            ' the caller.
            Try
                System.IO.File.Delete(fname)
            Catch
            End Try
        End Try
    End Function

    ''' <summary>
    ''' Merges generated CDF XML (content) into the existing definition and returns the merged XML.
    ''' The order is: redirect references to a renamed table, remove groups the generated output no
    ''' longer has, copy chosen fields onto groups present in both, append groups that exist only in
    ''' the output, then take the page definition from the output.
    ''' </summary>
    Friend Shared Function UpdateCdf(ByVal cdfPath As String, ByVal origCdf As ComponentDefinition, ByVal content As String, ByVal controlName As String) As String
        ' Without a CDF on disk there is nothing to merge into, so the generated text is returned
        ' unchanged.
        If File.Exists(cdfPath) = False Then    '//////////not likely to happen, but if the cdf is not there, then just return the same thing you have in the html

            Return content  ' if we get here, something is wrong in the design time. We may have deleted the CDF, we shoud let the migration pass for this page which will generate an error 
        End If

        ' origCdf is reused only when it was loaded from cdfPath. If it is Nothing or came from
        ' another path, the file at cdfPath is loaded instead.
        Dim origCdfPath As String = ""
        If Not IsNothing(origCdf) Then
            origCdfPath = origCdf.GetCdfPath
        End If
        If IsNothing(origCdf) OrElse cdfPath <> origCdfPath Then
            origCdf = New ComponentDefinition(cdfPath)
        End If

        Dim newCdf As New ComponentDefinition
        ' The generated XML becomes newCdf, which is read from but never changed by this method.
        newCdf = ComponentDefinition.GetCompDefFromXMLStr(content)

        ' Runs only for a control-scoped build. When the control's table has changed, groups that
        ' point at the old table name are redirected to the new one, and then the control's group
        ' is replaced.
        If Not controlName Is Nothing Then '//////update passthruvalues for some component types that reference other db object within the same control based on the objects that got renamed

            Dim origCag As ComponentAttributeGroup = Nothing
            Dim precCompName As String = ""

            ' precCompName stays empty when the old CDF has no group for the control, which skips
            ' the rename block below.
            If origCdf.IsCompositorExisting(controlName) Then
                origCag = origCdf.GetCompositor(controlName, False)
                precCompName = origCag.GetAttribute("Table", Nothing)
            End If

            Dim contronCag As ComponentAttributeGroup
            ' The control's group in the generated definition supplies the new table name and
            ' later replaces the old group entirely.
            contronCag = newCdf.GetCompositor(controlName, False)
            Dim compName As String = contronCag.GetAttribute("Table", Nothing)


            Dim listOfModifiedCags As New ArrayList
            Dim compNameTemp As String
            ' Renaming happens only when the table actually changed. For example, old "Orders" and
            ' new "OrderHeaders" turns every nested attribute or passthrough value equal to
            ' "Orders" into "OrderHeaders".
            If precCompName <> "" AndAlso precCompName <> compName Then
                For Each cpgEntry As DictionaryEntry In origCdf.subComponentAttributeGroups
                    compNameTemp = ""
                    Dim cag As ComponentAttributeGroup = cpgEntry.Value
                    If cag.IsAttributePresent("InsideControl") Then
                        compNameTemp = cag.GetAttribute("InsideControl", Nothing)
                    End If

                    Dim cname As String = cag.GetAttribute("Name", Nothing)
                    ' Only groups that still exist in the generated output are touched. With a
                    ' non-empty controlName, a group must also have InsideControl equal to it; an
                    ' empty controlName lets every such group through.
                    If newCdf.IsCompositorExisting(cname) Then
                        If Not IsNothing(controlName) Then
                            If controlName = "" Then
                            ElseIf compNameTemp <> controlName Then
                                Continue For
                            End If
                        End If

                        ' this loop is meant to loop through all nested records that reference the table in question
                        Dim currCag As ComponentAttributeGroup = newCdf.GetCompositor(cname, False)
                        Dim foundCag As Boolean = False
                        ' Changes are collected first and applied after the loop, so the attribute
                        ' collection is not modified while it is being enumerated.
                        Dim listOfChanges As New ArrayList
                        Dim currTblNameAttrValue As String
                        For Each attrValue As DictionaryEntry In cag.GetAttributes
                            currTblNameAttrValue = attrValue.Value
                            ' The match is on value alone: any attribute, whatever its key, whose
                            ' value equals the old table name is rewritten.
                            If currTblNameAttrValue = precCompName Then
                                listOfChanges.Add(New DictionaryEntry(attrValue.Key, compName))
                            Else
                                ' Field and InternalUse:Field take the generated group's value
                                ' even when that group has no such attribute, in which case
                                ' GetAttribute's result is stored as is.
                                Select Case CStr(attrValue.Key)
                                    Case "Field", "InternalUse:Field"
                                        Dim updtVal As String = currCag.GetAttribute(attrValue.Key, Nothing)
                                        listOfChanges.Add(New DictionaryEntry(attrValue.Key, updtVal))
                                End Select
                            End If
                        Next

                        If listOfChanges.Count > 0 Then
                            For Each ch As DictionaryEntry In listOfChanges
                                cag.UpdateAttribute(ch.Key, ch.Value)
                            Next
                            foundCag = True
                        End If
                        ' Passthrough values follow the same rule. Field keys are copied only when
                        ' the generated group has the property, and RedirectURL is copied only
                        ' when this group's Type is ImageButton.
                        For Each prop As DictionaryEntry In cag.PassthroughList
                            Dim ptv As PassthroughValue = prop.Value
                            If ptv.Value = precCompName Then
                                cag.CreateOrUpdatePassthroughAttribute(CStr(prop.Key), compName, ptv.Type)
                                foundCag = True
                            Else
                                Select Case CStr(prop.Key)
                                    Case "Field", "InternalUse:Field"
                                        If currCag.IsPropertyExists(prop.Key, False) Then
                                            Dim updtVal As String = currCag.GetProperty(prop.Key, False).Value
                                            cag.CreateOrUpdatePassthroughAttribute(CStr(prop.Key), updtVal, ptv.Type)
                                            foundCag = True
                                        End If
                                    Case "RedirectURL"
                                        If currCag.IsPropertyExists(prop.Key, False) Then
                                            Dim updtVal As String = currCag.GetProperty(prop.Key, False).Value
                                            If cag.IsAttributePresent("Type") AndAlso cag.GetAttribute("Type", Nothing) = "ImageButton" Then
                                                cag.CreateOrUpdatePassthroughAttribute(CStr(prop.Key), updtVal, ptv.Type)
                                                foundCag = True
                                            End If
                                        End If
                                End Select
                            End If
                        Next

                        If foundCag Then
                            listOfModifiedCags.Add(cname)
                        End If
                    End If
                Next

                ''''''''remove all nested records from the origcdf
                origCdf.RemoveCompositor(controlName, False)

                ' Removing and then adding swaps the old group for the generated one wholesale, so
                ' none of its old attributes survive.
                origCdf.AddCompositor(controlName, contronCag)

                listOfModifiedCags.Add(contronCag.GetAttribute("Name", Nothing))
            End If
        End If


        ' '''''''''''''////////////clear out any cbf component that is missing in the html
        Dim AuxData As New ArrayList
        ' Collects Record, Table and Menu groups that the generated definition no longer contains;
        ' these are removed further down.
        For Each compEntry As DictionaryEntry In origCdf.subComponentAttributeGroups
            Dim ccag As ComponentAttributeGroup = compEntry.Value
            Dim compType As String = ccag.GetAttribute("Type", Nothing)
            Select Case compType
                Case "Record", "Table"
                    If Not newCdf.IsCompositorExisting(compEntry.Key) Then
                        AuxData.Add(compEntry.Key)
                    End If
                Case "Menu"
                    If Not newCdf.IsCompositorExisting(compEntry.Key) Then
                        AuxData.Add(compEntry.Key)
                    End If
            End Select
        Next
        '''''''''''''///////////////////////////////////////
        Dim listOfNonLinearCompsAsParentList As New ArrayList

        ' Finds nested groups to drop. A group is marked only when its InsideControl equals
        ' controlName, that container is being removed, and the generated output lacks the group
        ' itself.
        For Each compEntry As DictionaryEntry In origCdf.subComponentAttributeGroups
            Dim include As Boolean = True
            Dim cag As ComponentAttributeGroup = compEntry.Value
            Dim compType As String = cag.GetAttribute("Type", Nothing)
            Dim compInsideControl As String = ""
            If cag.IsAttributePresent("InsideControl") Then
                compInsideControl = cag.GetAttribute("InsideControl", Nothing)
            End If
            ' With a non-empty controlName, groups whose container is not being removed are
            ' skipped entirely.
            If Not IsNothing(controlName) Then
                If controlName = "" Then
                ElseIf Not AuxData.Contains(compInsideControl) Then
                    Continue For
                End If
            End If
            ' When controlName is Nothing, the comparison treats Nothing and an empty string as
            ' equal, so groups with no InsideControl are compared against it.
            If compInsideControl = controlName AndAlso AuxData.Contains(compInsideControl) Then
                include = False
            Else
                Select Case compType
                    Case "HyperLink"
                        Continue For
                    Case "Header", "Footer" ' header and footer will be dropped
                        Continue For
                    Case "HyperLink"
                        Continue For
                    Case "Menu"
                        Continue For
                    Case Else
                        If compInsideControl = "" Then
                        Else
                        End If
                End Select
            End If
            ' A marked group that still appears in the generated output is kept, since the update
            ' loop below will refresh it.
            If include = False Then
                If Not newCdf.IsCompositorExisting(compEntry.Key) Then
                    listOfNonLinearCompsAsParentList.Add(compEntry.Key)
                End If
            End If
        Next


        ''''''''''''''''''//////////////////////////////first add all componets that no longer existing in the updated cbf
        For Each compName As String In AuxData
            ' Removed top-level groups go after the nested ones in the removal list.
            listOfNonLinearCompsAsParentList.Add(compName)
        Next

        ' A name can be in the list twice, once as a nested group and once from AuxData, so
        ' existence is checked before each removal.
        For Each compName As String In listOfNonLinearCompsAsParentList
            If origCdf.IsCompositorExisting(compName) Then
                origCdf.RemoveCompositor(compName, False)
            End If
        Next
        '''''''''''''''''''''////////////////////////////////////////////////////////////////////////

        ''''''''''''''''''''/////next loop is for all periphery components that need to be updated - menu, header, footer, etc.
        For Each compEntry As DictionaryEntry In origCdf.subComponentAttributeGroups
            ' Groups present in both definitions keep their old attributes. Only the listed types
            ' receive the selective copy in UpdateCDFComponent; every other type is left exactly
            ' as it was in the old CDF.
            If newCdf.IsCompositorExisting(compEntry.Key) Then
                Dim newCag As ComponentAttributeGroup = newCdf.GetCompositor(compEntry.Key, False)
                Dim newCagType As String = newCag.GetAttribute("Type", Nothing)
                Select Case newCagType
                    Case "list all types to be updated here", "SearchFilter", "Table", "Record", "FieldSort", "Literal", "FieldValue", TabPanel, TabContainer, "Selection"

                        UpdateCDFComponent(origCdf, compEntry.Key, newCag)
                    Case Else
                        Continue For
                End Select
            End If
        Next


        ' Groups that exist only in the generated output are appended as they are; groups already
        ' present are never overwritten here.
        For Each compEntry As DictionaryEntry In newCdf.subComponentAttributeGroups
            If Not origCdf.IsCompositorExisting(compEntry.Key) Then
                origCdf.AddCompositor(compEntry.Key, compEntry.Value)
            End If
        Next

        ' The result of PageUtils.RemoveCBFWithoutHtmlTag replaces origCdf before the page
        ' definition is set and the XML is produced.
        origCdf = PageUtils.RemoveCBFWithoutHtmlTag(origCdf)


        ' The page definition text always comes from the generated output.
        Dim pd As String = newCdf.GetPageDefinition
        origCdf.SetPageDefinition(pd, True)

        Return origCdf.ToStrXml
    End Function

    ''' <summary>
    ''' Routes a group present in both definitions to UpdateAttributes by the generated group's
    ''' Type. Names missing from the old CDF and types not listed are ignored.
    ''' </summary>
    Private Shared Sub UpdateCDFComponent(ByVal origCdf As ComponentDefinition, ByVal cName As String, ByVal newCag As ComponentAttributeGroup)

        Dim origCag As ComponentAttributeGroup = origCdf.GetCompositor(cName, False)
        If IsNothing(origCag) Then
            Exit Sub
        End If

        Dim compType As String = newCag.GetAttribute("Type", Nothing)

        Select Case compType
            Case "Table", "Record"
                ' Table and Record groups also receive the generated group's querys and
                ' QueryDefinition by assignment before their attributes are updated.
                origCag.querys = newCag.querys
                origCag.QueryDefinition = newCag.QueryDefinition     ' lets copy the whole QueryDefinitions object if we came from a flat page
                UpdateAttributes(compType, origCag, newCag)
            Case "SearchFilter", "FieldSort", "Literal", "FieldValue", "Selection"
                UpdateAttributes(compType, origCag, newCag)
            Case TabPanel, TabContainer
                UpdateAttributes(compType, origCag, newCag)
            Case Else

        End Select
    End Sub

    ''' <summary>
    ''' Copies a fixed set of attributes and properties per type from newCag onto origCag; newCag is
    ''' only read.
    ''' </summary>
    Private Shared Sub UpdateAttributes(ByVal attrType As String, ByRef origCag As ComponentAttributeGroup, ByRef newCag As ComponentAttributeGroup)
        ' Except for FieldSort and Literal, nothing is copied when the old group's Type differs;
        ' for example, an old Record whose output is now a Table is left alone. FieldSort and
        ' Literal are exempt so that their Type attribute can be overwritten below.
        If Not attrType.Equals("FieldSort") AndAlso Not attrType.Equals("Literal") AndAlso attrType <> origCag.GetAttribute("Type", Nothing) Then
            Exit Sub
        End If

        Dim newpv As PassthroughValue

        Select Case attrType
            Case "Table"

                If newCag.IsAttributePresent("Table") Then
                    origCag.UpdateAttribute("Table", newCag.GetAttribute("Table", Nothing))
                End If

                'PageSize
                newpv = newCag.GetProperty("PageSize", True)
                If Not IsNothing(newpv) Then origCag.AddOrModifyProperty("PageSize", newpv.GetRawValue, False)

                ' DataReaderSortBy property
                newpv = newCag.GetProperty("DataReaderSortBy", True)
                If Not IsNothing(newpv) Then origCag.AddOrModifyProperty("DataReaderSortBy", newpv.GetRawValue, False)

                ' DataReaderAlwaysSortBy property
                newpv = newCag.GetProperty("DataReaderAlwaysSortBy", True)
                If Not IsNothing(newpv) Then origCag.AddOrModifyProperty("DataReaderAlwaysSortBy", newpv.GetRawValue, False)

                newpv = newCag.GetProperty("ParentIdField", True)
                If Not IsNothing(newpv) Then origCag.AddOrModifyProperty("ParentIdField", newpv.GetRawValue, False)

                newpv = newCag.GetProperty("ParentControlName", True)
                If Not IsNothing(newpv) Then origCag.AddOrModifyProperty("ParentControlName", newpv.GetRawValue, False)

                newpv = newCag.GetProperty("HideDataUntilSearched", True)
                If Not IsNothing(newpv) Then origCag.AddOrModifyProperty("HideDataUntilSearched", newpv.GetRawValue, False)

                'Pagination
                newpv = newCag.GetProperty("PaginationCurrentPage", True)
                ' Pagination properties mirror the output exactly: they are copied when present
                ' and removed from the old group when absent.
                If Not IsNothing(newpv) Then
                    origCag.AddOrModifyProperty("PaginationCurrentPage", newpv.GetRawValue, False)
                Else
                    origCag.RemoveProperty("PaginationCurrentPage", False)
                End If
                newpv = newCag.GetProperty("PaginationTotalItems", True)
                If Not IsNothing(newpv) Then
                    origCag.AddOrModifyProperty("PaginationTotalItems", newpv.GetRawValue, False)
                Else
                    origCag.RemoveProperty("PaginationTotalItems", False)
                End If
                newpv = newCag.GetProperty("PaginationTotalPages", True)
                If Not IsNothing(newpv) Then
                    origCag.AddOrModifyProperty("PaginationTotalPages", newpv.GetRawValue, False)
                Else
                    origCag.RemoveProperty("PaginationTotalPages", False)
                End If
                newpv = newCag.GetProperty("PaginationPageSize", True)
                If Not IsNothing(newpv) Then
                    origCag.AddOrModifyProperty("PaginationPageSize", newpv.GetRawValue, False)
                Else
                    origCag.RemoveProperty("PaginationPageSize", False)
                End If

                'in case this field is updated from the usercontrol in which the component resides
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

                ' The data-source passthrough values are mirrored the same way: set from the
                ' output, or removed when the output lacks them.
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


                ' DataReaderSortBy property
                newpv = newCag.GetProperty("DataReaderSortBy", True)
                If Not IsNothing(newpv) Then origCag.AddOrModifyProperty("DataReaderSortBy", newpv.GetRawValue, False)

                ' DataReaderAlwaysSortBy property
                newpv = newCag.GetProperty("DataReaderAlwaysSortBy", True)
                If Not IsNothing(newpv) Then origCag.AddOrModifyProperty("DataReaderAlwaysSortBy", newpv.GetRawValue, False)

                newpv = newCag.GetProperty("HideDataUntilSearched", True)
                If Not IsNothing(newpv) Then origCag.AddOrModifyProperty("HideDataUntilSearched", newpv.GetRawValue, False)

                'Pagination
                newpv = newCag.GetProperty("PaginationCurrentPage", True)
                If Not IsNothing(newpv) Then
                    origCag.AddOrModifyProperty("PaginationCurrentPage", newpv.GetRawValue, False)
                Else
                    origCag.RemoveProperty("PaginationCurrentPage", False)
                End If
                newpv = newCag.GetProperty("PaginationTotalItems", True)
                If Not IsNothing(newpv) Then
                    origCag.AddOrModifyProperty("PaginationTotalItems", newpv.GetRawValue, False)
                Else
                    origCag.RemoveProperty("PaginationTotalItems", False)
                End If
                newpv = newCag.GetProperty("PaginationTotalPages", True)
                If Not IsNothing(newpv) Then
                    origCag.AddOrModifyProperty("PaginationTotalPages", newpv.GetRawValue, False)
                Else
                    origCag.RemoveProperty("PaginationTotalPages", False)
                End If
                newpv = newCag.GetProperty("PaginationPageSize", True)
                If Not IsNothing(newpv) Then
                    origCag.AddOrModifyProperty("PaginationPageSize", newpv.GetRawValue, False)
                Else
                    origCag.RemoveProperty("PaginationPageSize", False)
                End If

                'in case this field is updated from the usercontrol in which the component resides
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
                ' Each of the three search-filter properties is copied only when the output has
                ' it.
                newpv = newCag.GetProperty("CaseSensitive", True)
                If Not IsNothing(newpv) Then origCag.AddOrModifyProperty("CaseSensitive", newpv.GetRawValue, False)
                newpv = newCag.GetProperty("Fields", True)
                If Not IsNothing(newpv) Then origCag.AddOrModifyProperty("Fields", newpv.GetRawValue, False)
                newpv = newCag.GetProperty("FilterOperator", True)
                If Not IsNothing(newpv) Then origCag.AddOrModifyProperty("FilterOperator", newpv.GetRawValue, False)
            Case "FieldSort", "Literal"
                ' For FieldSort and Literal only the Type attribute is copied, which is how a
                ' group of one of these types can take on a different Type.
                If newCag.IsAttributePresent("Type") Then
                    origCag.UpdateAttribute("Type", newCag.GetAttribute("Type", Nothing))
                End If
            Case "FieldValue"
                ' RedirectURL is updated only when both groups already have it; it is never added
                ' to a group that lacks it.
                If newCag.IsPropertyExists("RedirectURL", False) AndAlso origCag.IsPropertyExists("RedirectURL", False) Then
                    origCag.CreateOrUpdatePassthroughAttribute("RedirectURL", newCag.GetPropertyString("RedirectURL", False, Nothing))
                End If
            Case TabPanel, TabContainer
                ' Tab panels and tab containers only follow their container and item-template
                ' placement.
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
                ' Only the onclick property of a Selection is carried over, and only when the
                ' output has it.
                newpv = newCag.GetProperty("onclick", True)
                If Not IsNothing(newpv) Then origCag.AddOrModifyProperty("onclick", newpv.GetRawValue, False)
        End Select
    End Sub


    ''' <summary>
    ''' Runs the page style sheet on the saved page file and returns the output text. gOutputType is
    ''' the uppercased enum name, for example "CBF" for PageType.Cbf. Initialize must have loaded
    ''' _XSLTransform first.
    ''' </summary>
    Private Shared Function BuildFromXSL(ByVal pageDefFilename As String, ByVal outputType As PageType, ByVal namingFns As Global.GalvaVik.MigrationNewPageTransformCodeGen, Optional ByVal checkSum As String = "") As String
        ' Execute the transform and output the results to a writer.
        Dim results As New StringWriter

        ' A fresh list prevents a gIsRecordPanel value from an earlier layout transform reaching
        ' the page style sheet.
        _XslArgs = New XsltArgumentList

        _XslArgs.AddParam("gOutputType", "", StringUtils.InvariantUCase(outputType.ToString))
        _XslArgs.AddParam("gCheckSum", "", checkSum)

        ' This overload reads the input by URI, so pageDefFilename must name a file the resolver
        ' can open.
        _XSLTransform.Transform(pageDefFilename, _XslArgs, results)

        Return results.ToString
    End Function

    ''' <summary>
    ''' Each member's name, uppercased, becomes the gOutputType parameter, so renaming a member
    ''' changes what the style sheet receives.
    ''' </summary>
    <Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
    Friend Enum PageType
        Cbf
        Html
    End Enum

    ''' <summary>
    ''' For each panel that has no layout, or whose name is in pnlListForLayoutDef, a layout is
    ''' generated; every other panel keeps its layout. IsLayoutProforma ends False on every panel
    ''' except one whose regeneration returned Nothing. A page-level layout is added last if it is
    ''' missing.
    ''' </summary>
    Private Shared Sub CreateLayoutDefintion(ByRef pageDef As PageDefinition, ByVal schema As SchemaManagement.SchemaManager, Optional ByVal pnlListForLayoutDef As Hashtable = Nothing)
        If pageDef Is Nothing Then
            Exit Sub
        End If

        If Not IsNothing(pageDef.Panels) AndAlso pageDef.Panels.Length > 0 Then
            Dim pnl As PanelControl
            For Each pnl In pageDef.Panels
                ' Hashtable.ContainsKey compares strings case-sensitively here, so the control
                ' name must match the panel name exactly.
                If IsNothing(pnl.LayoutDef) OrElse (Not IsNothing(pnlListForLayoutDef) AndAlso pnlListForLayoutDef.ContainsKey(pnl.Name)) Then
                    Dim layoutDef As LayoutDefinition = GetLyoutDefForPanel(pnl, pageDef, schema)
                    If Not IsNothing(layoutDef) AndAlso Not IsNothing(pnl) Then
                        pnl.LayoutDef = layoutDef
                        pnl.IsLayoutProforma = False
                    End If
                Else
                    pnl.IsLayoutProforma = False
                End If
            Next
        End If

        ' The page-level layout is generated only when the page has at least one panel. Passing
        ' Nothing as the panel makes GetLyoutDefForPanel serialize the whole page.
        If IsNothing(pageDef.LayoutDef) AndAlso Not IsNothing(pageDef.Panels) AndAlso pageDef.Panels.Length > 0 Then
            Dim layoutDef As LayoutDefinition = GetLyoutDefForPanel(Nothing, pageDef, schema)
            pageDef.LayoutDef = layoutDef
        End If

    End Sub

    ''' <summary>
    ''' Serializes the panel, or the whole page when pnl is Nothing, to a temp file. It runs the
    ''' layout style sheet on that file, deserializes the result into a LayoutDefinition and trims
    ''' each cell value.
    ''' </summary>
    Friend Shared Function GetLyoutDefForPanel(ByRef pnl As PanelControl, ByVal pageDef As PageDefinition, ByVal schema As SchemaManagement.SchemaManager) As LayoutDefinition
        ' Nothing is returned only when both inputs are Nothing; a Nothing panel on its own means
        ' page-level layout.
        If pnl Is Nothing AndAlso pageDef Is Nothing Then
            Return Nothing
        End If

        Dim tmpPath As String = System.IO.Path.GetTempFileName
        Try
            If Not pnl Is Nothing Then
                Dim t As Type = GetType(PanelControl)
                Dim s As New Xml.Serialization.XmlSerializer(t)
                ' The writer is closed before the transform so that the serialized panel is fully
                ' written to the file the style sheet opens.
                Dim writer As New StreamWriter(tmpPath)
                s.Serialize(writer, pnl)
                writer.Close()
            Else
                PageDefinition.SaveToXML(tmpPath, pageDef)
            End If


            Dim migrationLTCodeGenerator As New MigrationCodeGenerator.MigrationLayoutTransformCodeGen(pnl, pageDef, schema)

            Dim lyoutDefStr As String
            Dim isRecordPanel As Boolean = False
            If Not pnl Is Nothing Then
                ' Page-level layouts always use False, so the style sheet receives gIsRecordPanel
                ' as false for them.
                isRecordPanel = PanelTemplateManager.IsRecordPanel(pnl.PanelType)
            End If
            lyoutDefStr = BuildLayoutDef(tmpPath, isRecordPanel)

            Dim tr As New StringReader(lyoutDefStr)
            Dim reader As New Xml.XmlTextReader(tr)
            ' With no resolver, the reader does not fetch external entities or DTDs referenced by
            ' the generated XML.
            reader.XmlResolver = Nothing

            Dim ser As Xml.Serialization.XmlSerializer = New Xml.Serialization.XmlSerializer(GetType(LayoutDefinition))
            Dim lyoutDef As LayoutDefinition = ser.Deserialize(reader)
            If Not IsNothing(lyoutDef) AndAlso Not IsNothing(lyoutDef.Layout) Then
                ' Each null level is checked so that a layout with no rows or no cells
                ' deserializes without error.
                For Each layoutNode As DataLayout In lyoutDef.Layout
                    If Not layoutNode.Row Is Nothing Then
                        For Each rowCtrl As RowControl In layoutNode.Row
                            If Not rowCtrl.Cell Is Nothing Then
                                For Each colCtrl As ColumnControl In rowCtrl.Cell
                                    If Not colCtrl.Value Is Nothing Then
                                        ' Trimming removes surrounding whitespace from cell text,
                                        ' so "  Name " becomes "Name".
                                        colCtrl.Value = colCtrl.Value.Trim
                                    End If
                                Next
                            End If
                        Next
                    End If
                Next
            End If

            reader.Close()
            ser = Nothing
            Return lyoutDef

        Catch ex As Exception
            Throw ex
        Finally
            Try
                ' The temp file is removed even when serialization, the transform or
                ' deserialization throws.
                System.IO.File.Delete(tmpPath)
            Catch
            End Try
        End Try
    End Function

    ''' <summary>
    ''' Runs the layout style sheet on the given file. The Boolean reaches the style sheet as an
    ''' XPath boolean named gIsRecordPanel.
    ''' </summary>
    Private Shared Function BuildLayoutDef(ByVal pnlFileName As String, ByVal isRecordPanel As Boolean) As String
        Dim results As New StringWriter

        ' Replacing the list keeps the page transform's gOutputType and gCheckSum out of the
        ' layout transform.
        _XslArgs = New XsltArgumentList

        _XslArgs.AddParam("gIsRecordPanel", "", isRecordPanel)

        _XSLLayoutTransform.Transform(pnlFileName, _XslArgs, results)

        Return results.ToString
    End Function

    Friend Shared Sub PrettyXMLWriter(ByVal Layout As String)
        ' Nothing is written unless PageUtils.IsWriteAllowed approves the path.
        If Not PageUtils.IsWriteAllowed(Layout, False, True, "saved", False) Then
            Return
        End If

        ' The file is read through CacheUtils.GetFile, parsed into an XmlDocument and written back
        ' to the same path through SharedUtils.WriteXmlFile.
        Dim xmlDoc As New Xml.XmlDocument
        ' With no resolver, loading the document does not fetch external DTDs or entities.
        xmlDoc.XmlResolver = Nothing
        xmlDoc.LoadXml(CacheUtils.GetFile(Layout))
        SharedUtils.WriteXmlFile(Layout, xmlDoc)
    End Sub
End Class
End Namespace
