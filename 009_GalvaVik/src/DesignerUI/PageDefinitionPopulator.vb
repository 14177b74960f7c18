' Builds the PageDefinition for one generated page. It loads the page template's prototype, swaps
' in style prototypes, and assembles an ordered panel list: the main panel (prototype ID 1) first,
' then one-to-many detail panels (ID 2), many-to-many panels (ID 3) and related-parent panels (ID
' 4), with every panel after the first sorted by tab caption. All working state lives in Shared
' fields that each GetPageDefinition call overwrites. IgnoreOneToMany reads PreDefPageProps, so it
' depends on GetPageDefinition having assigned that field first.
#Region " Namespaces "

Imports System.Collections.Generic
Imports System.IO
Imports System.Xml.Serialization
Imports System.Reflection

Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf.Constants
Imports GalvaVik.Designer.SchemaManagement
Imports System.Windows.Forms
Imports GalvaVik.Designer.Cdf


#End Region

Namespace DesignerUI
    Partial Friend Class PageDefinitionPopulator

#Region "Constants"
        ''' <summary>
        ''' Relative path to the header layout HTML, resolved one directory up from the template
        ''' location; the footer constant below follows the same pattern.
        ''' </summary>
        Friend Const ComponentHeaderLayout As String = "..\Header and Footer\Header.html"
        Friend Const ComponentFooterLayout As String = "..\Header and Footer\Footer.html"
#End Region

        ''' <summary>
        ''' Pool of names handed to every Populate call so generated control names do not collide
        ''' within one page; GetPageDefinition clears it at the start of each build.
        ''' </summary>
        Private Shared _uniqueNameList As New Hashtable
        ''' <summary>
        ''' The page under construction; GetPageDefinition creates it fresh, fills it and returns
        ''' it.
        ''' </summary>
        Private Shared _pageDefinition As PageDefinition = Nothing
        ''' <summary>
        ''' Template loaded from the panel template file; its panels, looked up by ID 1 to 4, are
        ''' the blueprints for the main, detail, many-to-many and related panels.
        ''' </summary>
        Private Shared _pageDefPrototype As PageDefinition = Nothing
        ''' <summary>
        ''' Cleared to "" after each one-to-many and many-to-many candidate is processed.
        ''' </summary>
        Private Shared _foreignKey As String = ""
        ''' <summary>
        ''' Linked definition of the page's main table, fetched by table name and fetched again
        ''' before the related-panel step.
        ''' </summary>
        Private Shared _tableDef As XmlTableDefinition = Nothing
        Private Shared _pageList As ArrayList = Nothing
        Private Shared _preDefPageProp As PreDefinedPageProperties = Nothing
        ''' <summary>
        ''' Option path for the panel style currently being populated; it is recomputed for each
        ''' panel prototype used.
        ''' </summary>
        Private Shared _appInfoOptionGroup As String = Nothing
        ''' <summary>
        ''' Page-level option path, built from the template path plus "/PageOptions" and rewritten
        ''' for small devices.
        ''' </summary>
        Private Shared _appInfoPageOptionGroup As String = Nothing

        ''' <summary>
        ''' These properties pass straight through to the Shared fields above with no validation, so
        ''' setting one is the same as assigning the field.
        ''' </summary>
        Private Shared Property PageDef() As PageDefinition
            Get
                Return _pageDefinition
            End Get
            Set(ByVal value As PageDefinition)
                _pageDefinition = value
            End Set
        End Property

        Private Shared Property PageDefPrototype() As PageDefinition
            Get
                Return _pageDefPrototype
            End Get
            Set(ByVal value As PageDefinition)
                _pageDefPrototype = value
            End Set
        End Property

        Friend Shared Property ForeignKey() As String
            Get
                Return _foreignKey
            End Get
            Set(ByVal value As String)
                _foreignKey = value
            End Set
        End Property

        Friend Shared Property TableDef() As XmlTableDefinition
            Get
                Return _tableDef
            End Get
            Set(ByVal value As XmlTableDefinition)
                _tableDef = value
            End Set
        End Property

        Private Shared Property PageList() As ArrayList
            Get
                Return _pageList
            End Get
            Set(ByVal value As ArrayList)
                _pageList = value
            End Set
        End Property

        Private Shared Property PreDefPageProps() As PreDefinedPageProperties
            Get
                Return _preDefPageProp
            End Get
            Set(ByVal value As PreDefinedPageProperties)
                _preDefPageProp = value
            End Set
        End Property

        Private Shared Property AppInfoOptionGroup() As String
            Get
                Return _appInfoOptionGroup
            End Get
            Set(ByVal value As String)
                _appInfoOptionGroup = value
            End Set
        End Property

        Private Shared Property AppInfoPageOptionGroup() As String
            Get
                Return _appInfoPageOptionGroup
            End Get
            Set(ByVal value As String)
                _appInfoPageOptionGroup = value
            End Set
        End Property

        ''' <summary>
        ''' Computes the caption used to sort panels. It starts from TableName. When the panel has
        ''' queries and its style is not one of the child styles tested below, the suffix of the
        ''' first query's right side is used instead. Many-to-many styles with at least two join
        ''' lists use the first right-join table of the second list followed by the table name.
        ''' </summary>
        Public Shared Function GetTabName(ByVal CurrentPanel As PanelControl) As String

            Dim TabName As String
            TabName = CurrentPanel.TableName
            If Not IsNothing(CurrentPanel.Querys) AndAlso Enumerable.Count(Of QueryType)(CurrentPanel.Querys) > 0 Then
                ' Styles ending in "_DTB_Child" and the child styles named in the next condition
                ' fall through with nothing done, so they keep TableName.
                If CurrentPanel.StyleName.ToString().EndsWith("_DTB_Child") Then
                ElseIf CurrentPanel.StyleName = StyleNameEnum.TableTable_DSepRow_Child OrElse CurrentPanel.StyleName = StyleNameEnum.SelectEditRec_EDTB_Child OrElse CurrentPanel.StyleName = StyleNameEnum.SelectShowRec_DRS_Child OrElse CurrentPanel.StyleName = StyleNameEnum.SearchEditRec_EDTB_Child OrElse CurrentPanel.StyleName = StyleNameEnum.SearchShowRec_DTB_Child Then
                Else
                    TabName = CurrentPanel.Querys(0).RightQueryContent.Suffix
                End If
            End If
            ' The count must exceed 1 because Joins(1), the second join list, is read below.
            If Not IsNothing(CurrentPanel.Joins) AndAlso Enumerable.Count(Of JoinsListType)(CurrentPanel.Joins) > 1 Then
                If CurrentPanel.StyleName = StyleNameEnum.ShowManyToMany_Child OrElse CurrentPanel.StyleName = StyleNameEnum.ShowManyToMany_EditRecord OrElse CurrentPanel.StyleName = StyleNameEnum.ShowManyToMany_GroupBy OrElse CurrentPanel.StyleName = StyleNameEnum.ShowManyToMany_EnhancedWithDetailBelow OrElse CurrentPanel.StyleName = StyleNameEnum.ShowManyToMany_Record Then
                    If Not IsNothing(CurrentPanel.Joins(1).Join) AndAlso Enumerable.Count(Of JoinType)(CurrentPanel.Joins(1).Join) > 0 Then
                        ' Both parts are converted here, and the joined result is converted once
                        ' more at the end of the function.
                        TabName = CommonUtils.ConvertDBNameToUIName(CurrentPanel.Joins(1).Join(0).RightJoinContent.Table, True) & " " & CommonUtils.ConvertDBNameToUIName(CurrentPanel.TableName, True)
                    End If
                End If
            End If
            ' The conversion runs for every path, so a plain table name such as a database-style
            ' identifier is turned into its UI form before being returned.
            TabName = CommonUtils.ConvertDBNameToUIName(TabName, True)
            Return TabName
        End Function
#Region " GetPageDefinition "

        ''' <summary>
        ''' Calculate the page definition object for a given page based on the UI and the current 
        ''' state of the available datasources. The schemaMgr represents the current state of the data
        ''' sources for the project.
        ''' </summary>
        Friend Shared Function GetPageDefinition(ByVal schemaMgr As SchemaManagement.SchemaManager, ByVal predefinedPage As PreDefinedPageProperties, ByVal pageLst As ArrayList) As PageDefinition
            ' In the Catch, an exception that carries an inner exception rethrows the inner one;
            ' any other exception is rethrown as is.
            Try
                Dim IsModern As Boolean = SharedUtils.IsModernFamily

                ' start a clean unique name pool
                _uniqueNameList.Clear()

                ' Get the prototype defintion for the page. This represents the default definiton for the page
                ' The prototype is customized based on the table propersites and then the Page control values
                ' are updated based on specific choices made for the actual page
                PageDefPrototype = PageDefinition.GetFromXML(New FileInfo(predefinedPage.PanelProps.PanelTemplateObj.FilePath))
                ' Stored in Shared fields so helpers such as IgnoreOneToMany can read the page
                ' properties and page list without parameters.
                PreDefPageProps = predefinedPage
                PageList = pageLst

                ' Replace each styled panel with the prototype panel of its style
                If PageDefPrototype.Panels IsNot Nothing AndAlso PageDefPrototype.Panels.Length <> 0 Then
                    ' Elements are replaced in place through SetValue at the index Array.IndexOf
                    ' finds; a style with no prototype, or StyleNameEnum.None, keeps the
                    ' template's own panel.
                    For Each ProtoPanel As PanelControl In PageDefPrototype.Panels
                        Dim PanelStyle As StyleNameEnum = ProtoPanel.StyleName
                        If PanelStyle <> StyleNameEnum.None Then
                            Dim StylePrototype As PanelControl = PageBuilder.PageUtils.GetPanelProtoTypeForStyle(PanelStyle)
                            If StylePrototype IsNot Nothing Then
                                PageDefPrototype.Panels.SetValue(StylePrototype, Array.IndexOf(PageDefPrototype.Panels, ProtoPanel))
                            End If
                        End If
                    Next
                End If

                ' Resolved by the page's table name; it is read again at the related-panel step,
                ' so anything left in TableDef in between does not carry over.
                TableDef = schemaMgr.GetCurrentlyLinkedTableDefinition(predefinedPage.TableName)

                ' Point the general store to the current page
                PageDef = New PageDefinition()

                ' Get option group names so that values can be obtained from the app info store
                AppInfoPageOptionGroup = PanelTemplateManager.FindTemplatePathByFileName(predefinedPage.PanelProps.PanelTemplateObj.FilePath, False).Replace(" ", "") & "/PageOptions"

                ' Now, populate the various module's control tree.
                PopulateSelfControl()

                ' Large is the default; only a prototype DeviceSize of "Small" switches it. Any
                ' value other than "Small" or "Large" also leaves HasSkipNavigationLink unset.
                Dim DeviceSize As DeviceSizeEnum = DeviceSizeEnum.Large

                Select Case PageDefPrototype.Self.DeviceSize
                    Case "Small"
                        ' The skip-navigation link is set only when the mobile header option and
                        ' the Section508 license feature are both on.
                        PageDef.HasSkipNavigationLink = (AppInfoSettings.Current.GetOptionValue("SkipNavigationLink", "GeneralAppOptions/MobilePageOptions/PageHeader", DeviceSizeEnum.Large) And LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.Section508))
                        ' Rewrites the page option path for mobile: for example
                        ' "A/Mobile/B/PageOptions" is split into A, Mobile, B and PageOptions. The
                        ' exact segment "Mobile" becomes "MobilePageOptions", and the path is
                        ' rejoined as "A/MobilePageOptions/B/PageOptions".
                        Dim arr() As String = AppInfoPageOptionGroup.Replace("/"c, "\"c).Split("\"c)
                        For i As Integer = 0 To arr.Length - 1
                            If arr(i).Equals("Mobile") Then
                                arr(i) = "MobilePageOptions"
                            End If
                        Next
                        ' The rejoin adds "/" after every element except the last, so there is no
                        ' trailing slash, and any backslashes in the original path come out as
                        ' forward slashes.
                        AppInfoPageOptionGroup = ""
                        For i As Integer = 0 To arr.Length - 2
                            AppInfoPageOptionGroup &= arr(i) & "/"
                        Next
                        AppInfoPageOptionGroup &= arr(arr.Length - 1)
                        DeviceSize = DeviceSizeEnum.Small
                    Case "Large"
                        PageDef.HasSkipNavigationLink = (AppInfoSettings.Current.GetOptionValue("SkipNavigationLink", "GeneralAppOptions/WebPageOptions/PageHeader", DeviceSizeEnum.Large) And LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.Section508))
                End Select

                ' Only the first menu of the prototype is populated; any further menus are
                ' ignored.
                PageDef.HasMenu = PageDefPrototype.HasMenu

                If PageDefPrototype.Menus IsNot Nothing AndAlso PageDefPrototype.Menus.Length > 0 Then
                    PopulateMenuControl(PageDefPrototype.Menus(0), predefinedPage)
                End If

                ' PList holds the panels in final order. Index 0 is the main panel, and the later
                ' sort starts at index 1 so it stays first.
                Dim PList As ArrayList = New ArrayList
                ' Add a main PC which contains the actual data
                Dim SubPanel As PanelControl
                Dim ParentPanel As PanelControl

                ' Prototype panel 1 is the main data panel, and it takes the page's device size
                ' from the prototype's Self element.
                SubPanel = PageDefPrototype.GetPanelByID(1)
                SubPanel.DeviceSize = PageDefPrototype.Self.DeviceSize
                ' This panel-style option path is also used for the page buttons just below.
                AppInfoOptionGroup = AppInfoSettings.Current.GetPanelOptionPath(SubPanel.StyleName.ToString())

                'Set Column orientation
                Dim ColumnOrientation As FieldDirection = FieldDirection.Down
                ' The option value is parsed by enum name, so a name that is not a FieldDirection
                ' member throws and goes out through the Catch; when the option is absent, the
                ' orientation stays Down.
                If Not IsNothing(AppInfoSettings.Current.GetPageOptionValue("PanelFieldDirection", AppInfoOptionGroup, DeviceSizeEnum.Large)) Then
                    ColumnOrientation = CType([Enum].Parse(GetType(FieldDirection), CStr(AppInfoSettings.Current.GetPageOptionValue("PanelFieldDirection", AppInfoOptionGroup, DeviceSizeEnum.Large))), FieldDirection)
                End If

                ' The main panel is populated with an empty foreign key string because it is not a
                ' child of any other panel.
                PList.Add(PopulateParentPanelControl(schemaMgr, _uniqueNameList, SubPanel, AppInfoOptionGroup, AppInfoPageOptionGroup, TableDef, "", predefinedPage.DeviceSize, ColumnOrientation))

                ' add buttons to the parent panel
                PopulatePageButtons(PageDefPrototype.PageButtons, AppInfoOptionGroup, predefinedPage.DeviceSize, CType(PList(0), PanelControl))

                ' ParentPanel is the same object as PList(0), so later changes to its FieldValues,
                ' FieldLabels or HasColumnHeaders show up in the returned page.
                ParentPanel = CType(PList(0), PanelControl)

                ' For small devices, "/Reports" is appended to the MobilePageOptions segment,
                ' turning "A/MobilePageOptions/B/PageOptions" into
                ' "A/MobilePageOptions/Reports/B/PageOptions". This happens after the main panel
                ' and buttons, so they used the path without it, while the child layout and detail
                ' limits below read this one.
                If DeviceSize = DeviceSizeEnum.Small Then
                    Dim mobileArray() As String = AppInfoPageOptionGroup.Replace("/"c, "\"c).Split("\"c)
                    For i As Integer = 0 To mobileArray.Length - 1
                        If mobileArray(i).Equals("MobilePageOptions") Then
                            mobileArray(i) = mobileArray(i) & "/Reports"
                        End If
                    Next
                    AppInfoPageOptionGroup = ""
                    For i As Integer = 0 To mobileArray.Length - 2
                        AppInfoPageOptionGroup &= mobileArray(i) & "/"
                    Next
                    AppInfoPageOptionGroup &= mobileArray(mobileArray.Length - 1)
                End If

                ' Set the ChildPanelLayoutField
                PageDef.ChildPanelLayoutStyle = ""
                ' ChildPanelLayoutStyle stays "" when the option is missing.
                If Not IsNothing(AppInfoSettings.Current.GetPageOptionValue("ChildPanelLayout", AppInfoPageOptionGroup, DeviceSize)) Then
                    PageDef.ChildPanelLayoutStyle = CStr(AppInfoSettings.Current.GetPageOptionValue("ChildPanelLayout", AppInfoPageOptionGroup, DeviceSize))
                End If

                ' Without the TabContainers license, child panels cannot go in tabs, so the layout
                ' is forced to vertical stacking and every panel gets a header, including the
                ' detail panels set later.
                If Not LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.TabContainers) Then
                    PageDef.ChildPanelLayoutStyle = "Vertically stacked"
                    If PList IsNot Nothing AndAlso PList.Count > 0 Then
                        CType(PList(0), PanelControl).HasPanelHeader = True
                    End If
                End If

                ' Add detail panel if Table choices lead to detail sections
                Dim DetailType As String = PageDefinitionPopulator.GetDetailPanelType(PreDefPageProps.PanelProps.ManyToManyTablePropertiesLists.Count, DeviceSize)
                ' DetailType comes from the many-to-many count and device size. When it is
                ' "ManyToMany", a one-to-many key whose child table is also reached through a
                ' many-to-many table is skipped so the same relation is not shown twice.
                If PreDefPageProps.SupportsOneToMany Then
                    If PageDefPrototype.Panels.Length > 1 AndAlso PreDefPageProps.PanelProps.OneToManyTablePropertiesLists.Count > 0 Then
                        Dim DetailCounter As Integer = 0
                        Dim NumOfDetailPanelsInResults As Integer = 0

                        ' Caps how many detail panels are added; the loop ends at the end of the
                        ' list or at the cap, whichever comes first.
                        Dim MaxAllowedDetails As Integer = GetDetailTableNum(PageDefPrototype.GetPanelByID(1).PanelType, AppInfoPageOptionGroup, DeviceSize)

                        If PageDefPrototype.HasPanelID(2) Then
                            Do While DetailCounter < PreDefPageProps.PanelProps.OneToManyTablePropertiesLists.Count AndAlso NumOfDetailPanelsInResults < MaxAllowedDetails
                                Dim PParentOneToManyFK As SchemaManagement.ForeignKey = CType(PreDefPageProps.PanelProps.OneToManyTablePropertiesLists.Item(DetailCounter), TablePropertiesList).OneToManyForeignKey

                                ' DetailCounter must be advanced before Continue Do, or the loop
                                ' would test the same key forever.
                                If DetailType = "ManyToMany" AndAlso PreDefPageProps.PanelProps.ManyToManyTablePropertiesLists.Count > 0 AndAlso IgnoreOneToMany(PParentOneToManyFK, PreDefPageProps.PanelProps.ManyToManyTablePropertiesLists, schemaMgr) Then
                                    DetailCounter += 1
                                    Continue Do
                                End If
                                ' Children with no table or no primary key produce no panel, but
                                ' the counter still advances at the bottom of the loop.
                                If Not IsNothing(PParentOneToManyFK.ChildTable) AndAlso PParentOneToManyFK.ChildTable.HasPrimayKey Then
                                    SubPanel = PageDefPrototype.GetPanelByID(2)
                                    AppInfoOptionGroup = AppInfoSettings.Current.GetPanelOptionPath(SubPanel.StyleName.ToString())
                                    Dim inItsOwnFieldSet As Boolean = False
                                    ' The parent's location is read two ways: SameRow and AltRow
                                    ' through PanelTemplateManager, InColumn from the ParentPanel
                                    ' property. The same test decides the nesting flags below.
                                    If PanelTemplateManager.GetChildDefaultLocation(ParentPanel) = PanelsLocationType.SameRow OrElse PanelTemplateManager.GetChildDefaultLocation(ParentPanel) = PanelsLocationType.AltRow OrElse ParentPanel.ChildDefaultLocation = PanelsLocationType.InColumn Then
                                        inItsOwnFieldSet = True
                                    End If
                                    SubPanel = PopulateDetailPanelControl(schemaMgr, _uniqueNameList, SubPanel, AppInfoOptionGroup, AppInfoPageOptionGroup, ParentPanel.Name, PParentOneToManyFK, Nothing, predefinedPage.DeviceSize, Nothing, Nothing, inItsOwnFieldSet)
                                    ' Set hyperlink option if necessary
                                    If PanelTemplateManager.GetChildDefaultLocation(ParentPanel) = PanelsLocationType.SameRow OrElse PanelTemplateManager.GetChildDefaultLocation(ParentPanel) = PanelsLocationType.AltRow OrElse ParentPanel.ChildDefaultLocation = PanelsLocationType.InColumn Then
                                        SubPanel.InsideItemTemplate = True
                                        SubPanel.InsideControl = ParentPanel.Name
                                    Else
                                        SubPanel.InsideControl = ""
                                        SubPanel.InsideItemTemplate = False
                                    End If
                                    If Not LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.TabContainers) Then
                                        SubPanel.HasPanelHeader = True
                                    End If
                                    ' A populated panel with no field values is dropped and never
                                    ' reaches PList.
                                    If Not SubPanel.FieldValues Is Nothing AndAlso SubPanel.FieldValues.Length > 0 Then
                                        Dim parentAdded As Boolean = False
                                        Dim PageDefPReadyToAdd As Boolean = False
                                        ' insertPosition defaults to the end of the list. The scan
                                        ' below starts at index 1, so the main panel is never
                                        ' matched. If another panel shows the same table and does
                                        ' not end in "_Parent", it is replaced when the key's
                                        ' first column name equals its parent name; otherwise
                                        ' parentAdded marks the candidate as a duplicate.
                                        Dim insertPosition As Integer = PList.Count
                                        ' This flag is always True, so the test at the Not
                                        ' PageDefPReadyToAdd check reduces to Not parentAdded.
                                        PageDefPReadyToAdd = True
                                        Dim index As Integer = 0
                                        For Each P As PanelControl In PList
                                            ' get foreign key column
                                            If index > 0 AndAlso P.TableName = SubPanel.TableName AndAlso Not P.StyleName.ToString().EndsWith("_Parent") Then
                                                Dim fkc As ForeignKeyColumn = Nothing
                                                If PParentOneToManyFK.Columns.Count > 0 Then
                                                    fkc = CType(PParentOneToManyFK.Columns(0), ForeignKeyColumn)
                                                End If
                                                ' we need to skip if parentname is the same as column name
                                                If Not IsNothing(fkc) AndAlso fkc.Name = fkc.ParentName Then
                                                    insertPosition = index
                                                Else
                                                    parentAdded = True
                                                    Exit For
                                                End If
                                            End If
                                            index += 1
                                        Next
                                        ' After the first panel is added, a candidate goes in only
                                        ' when it is not a duplicate. Example: PList = [Main,
                                        ' Orders1], a new Orders panel whose key column equals its
                                        ' parent name gives insertPosition 1, so Orders1 is
                                        ' removed, the new panel is inserted at 1, and the count
                                        ' goes from 1 to 2.
                                        If Not NumOfDetailPanelsInResults = 0 Then
                                            If Not PageDefPReadyToAdd OrElse Not parentAdded Then
                                                If NumOfDetailPanelsInResults > 0 AndAlso insertPosition < PList.Count Then
                                                    PList.RemoveAt(insertPosition)
                                                End If
                                                PList.Insert(insertPosition, SubPanel)

                                                NumOfDetailPanelsInResults += 1
                                            End If
                                        Else
                                            ' In this branch the count is 0, so the RemoveAt guard
                                            ' is false and the first detail panel is always
                                            ' inserted, even if it matched an existing panel.
                                            If NumOfDetailPanelsInResults > 0 AndAlso insertPosition < PList.Count Then
                                                PList.RemoveAt(insertPosition)
                                            End If
                                            PList.Insert(insertPosition, SubPanel)

                                            NumOfDetailPanelsInResults += 1
                                        End If
                                    End If
                                End If
                                DetailCounter += 1
                                ' Reset per candidate so a key left by one detail panel does not
                                ' carry into the next.
                                PageDefinitionPopulator.ForeignKey = ""
                            Loop
                        End If
                    End If
                End If

                If PreDefPageProps.SupportsManyToMany Then
                    ' Many-to-many panels are built only when DetailType is "ManyToMany", which is
                    ' also the case in which overlapping one-to-many panels were skipped above.
                    If PageDefPrototype.Panels.Length > 1 AndAlso PreDefPageProps.PanelProps.ManyToManyTablePropertiesLists.Count > 0 AndAlso DetailType = "ManyToMany" Then
                        Dim DetailCounter As Integer = 0
                        Dim NumOfDetailPanelsInResults As Integer = 0
                        Dim MaxAllowedDetails As Integer = GetDetailTableNum(PageDefPrototype.GetPanelByID(1).PanelType, AppInfoPageOptionGroup, DeviceSize)

                        If PageDefPrototype.HasPanelID(3) Then
                            Do While DetailCounter < PreDefPageProps.PanelProps.ManyToManyTablePropertiesLists.Count AndAlso NumOfDetailPanelsInResults < MaxAllowedDetails
                                ' The properties list and the parents list are read at the same
                                ' index, so the parents list must have at least as many entries as
                                ' the properties list.
                                Dim PManyToManyTables As XmlTableDefinition = CType(PreDefPageProps.PanelProps.ManyToManyTablePropertiesLists.Item(DetailCounter), TablePropertiesList).TableDef
                                Dim PManyToManyTablesParents As ArrayList = CType(PreDefPageProps.PanelProps.ManyToManyTableParentsLists.Item(DetailCounter), ArrayList)
                                If Not IsNothing(PManyToManyTables) AndAlso PManyToManyTables.HasPrimayKey Then
                                    SubPanel = PageDefPrototype.GetPanelByID(3)
                                    AppInfoOptionGroup = AppInfoSettings.Current.GetPanelOptionPath(SubPanel.StyleName.ToString())
                                    ' Unlike the one-to-many case, no foreign key is passed; the
                                    ' many-to-many table and its parent tables define the panel,
                                    ' and it is never put in its own field set.
                                    SubPanel = PopulateDetailPanelControl(schemaMgr, _uniqueNameList, SubPanel, AppInfoOptionGroup, AppInfoPageOptionGroup, ParentPanel.Name, Nothing, Nothing, predefinedPage.DeviceSize, PManyToManyTables, PManyToManyTablesParents, False)
                                    If PanelTemplateManager.GetChildDefaultLocation(ParentPanel) = PanelsLocationType.SameRow OrElse PanelTemplateManager.GetChildDefaultLocation(ParentPanel) = PanelsLocationType.AltRow OrElse ParentPanel.ChildDefaultLocation = PanelsLocationType.InColumn Then
                                        SubPanel.InsideItemTemplate = True
                                        SubPanel.InsideControl = ParentPanel.Name
                                    Else
                                        SubPanel.InsideControl = ""
                                        SubPanel.InsideItemTemplate = False
                                    End If
                                    If Not LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.TabContainers) Then
                                        SubPanel.HasPanelHeader = True
                                    End If
                                    If Not SubPanel.FieldValues Is Nothing AndAlso SubPanel.FieldValues.Length > 0 Then
                                        Dim parentAdded As Boolean = False
                                        Dim PageDefPReadyToAdd As Boolean = False
                                        ' Here insertPosition is always PList.Count and
                                        ' parentAdded stays False, so each panel that has fields
                                        ' is appended and the RemoveAt guard is never true.
                                        Dim insertPosition As Integer = PList.Count
                                        PageDefPReadyToAdd = True
                                        If Not NumOfDetailPanelsInResults = 0 Then
                                            If Not PageDefPReadyToAdd OrElse Not parentAdded Then
                                                If NumOfDetailPanelsInResults > 0 AndAlso insertPosition < PList.Count Then
                                                    PList.RemoveAt(insertPosition)
                                                End If
                                                PList.Insert(insertPosition, SubPanel)

                                                NumOfDetailPanelsInResults += 1
                                            End If
                                        Else
                                            If NumOfDetailPanelsInResults > 0 AndAlso insertPosition < PList.Count Then
                                                PList.RemoveAt(insertPosition)
                                            End If
                                            PList.Insert(insertPosition, SubPanel)

                                            NumOfDetailPanelsInResults += 1
                                        End If
                                    End If
                                End If
                                DetailCounter += 1
                                PageDefinitionPopulator.ForeignKey = ""
                            Loop
                        End If
                    End If
                End If

                TableDef = schemaMgr.GetCurrentlyLinkedTableDefinition(predefinedPage.TableName)

                'Setting all the related fields in the main table including lookup parents. These logic is based on PopulateGridViewRelatedPanelControl.
                If PageDefPrototype.HasPanelID(4) Then
                    Dim NumOfGVRelatednelsInResults As Integer = 0
                    Dim MaxAllowedGVPanels As Integer = GetDetailTableNum(PageDefPrototype.GetPanelByID(1).PanelType, AppInfoPageOptionGroup, DeviceSize)
                    ' These are working copies of the parent's fields and labels; InColumn panels
                    ' add entries to them, and the result is written back to ParentPanel after the
                    ' loop.
                    Dim newFieldValueList As ArrayList = New ArrayList(ParentPanel.FieldValues)
                    Dim newFieldLabelList As ArrayList = New ArrayList(ParentPanel.FieldLabels)

                    For Each cd As ColumnDefinition In TableDef.GetColumns()
                        Dim FKReferences As ArrayList = cd.GetInUsedFKs(schemaMgr, False, SchemaManagement.ForeignKey.ForeignKeyType.Explicit)

                        For Each fk As SchemaManagement.ForeignKey In FKReferences
                            Dim fkTableDef As XmlTableDefinition = schemaMgr.GetCurrentlyLinkedTableDefinition(TableDef.Connection.DatabaseServer, TableDef.Connection.DatabaseName, fk.ParentTable)
                            ' A parent table with no currently linked definition is skipped
                            ' without consuming any of the cap.
                            If fkTableDef Is Nothing Then
                                Continue For
                            Else
                                SubPanel = PageDefPrototype.GetPanelByID(4)
                                AppInfoOptionGroup = AppInfoSettings.Current.GetPanelOptionPath(SubPanel.StyleName.ToString)
                                SubPanel = PopulateRelatedPanelControl(schemaMgr, _uniqueNameList, SubPanel, ParentPanel.Name, fk, AppInfoOptionGroup, AppInfoPageOptionGroup, Nothing)
                                Dim colLabelControl As FieldLabelControl = Nothing
                                Dim colValueControl As FieldValueControl = Nothing
                                ' OnSide and Below render the panel separately. AltRow, SameRow
                                ' and InColumn nest it inside the parent's item template. InColumn
                                ' also gives the parent an extra column holding the nested panel.
                                Select Case PanelTemplateManager.GetChildDefaultLocation(ParentPanel)
                                    Case PanelsLocationType.OnSide
                                        SubPanel.InsideControl = ""
                                        SubPanel.InsideItemTemplate = False
                                    Case PanelsLocationType.Below
                                        SubPanel.InsideControl = ""
                                        SubPanel.InsideItemTemplate = False
                                    Case PanelsLocationType.AltRow
                                        SubPanel.InsideControl = ParentPanel.Name
                                        SubPanel.InsideItemTemplate = True
                                    Case PanelsLocationType.SameRow
                                        SubPanel.InsideControl = ParentPanel.Name
                                        SubPanel.InsideItemTemplate = True
                                    Case PanelsLocationType.InColumn
                                        SubPanel.InsideControl = ParentPanel.Name
                                        SubPanel.InsideItemTemplate = True

                                        'Adding many to one panel and label to the column of parent panel
                                        colValueControl = New FieldValueControl()
                                        colValueControl.FieldValueStyle = "Panel"
                                        colValueControl.NestedPanelName = SubPanel.Name
                                        colValueControl.ParentName = ParentPanel.Name
                                        newFieldValueList.Add(colValueControl)

                                        'Add labels
                                        If PageDefPrototype.GetPanelByID(1).HasColumnHeaders Then
                                            colLabelControl = New FieldLabelControl()
                                            colLabelControl.Hyperlink = False
                                            colLabelControl.OrderSort = False
                                            ' The name is made unique within the page from the
                                            ' nested panel's name plus "Label".
                                            colLabelControl.Name = PageDef.GetUniqueName(SubPanel.Name & "Label", True)
                                            colLabelControl.ParentName = ParentPanel.Name
                                            colLabelControl.NestedPanelName = SubPanel.Name
                                            newFieldLabelList.Add(colLabelControl)
                                            ParentPanel.HasColumnHeaders = True
                                        End If
                                End Select

                                If Not SubPanel.FieldValues Is Nothing AndAlso SubPanel.FieldValues.Length > 0 Then
                                    Dim parentAdded As Boolean = False
                                    Dim insertPosition As Integer = PList.Count
                                    ' This duplicate check scans the whole list, including the
                                    ' main panel at index 0, unlike the one-to-many scan.
                                    If MaxAllowedGVPanels > NumOfGVRelatednelsInResults Then
                                        For Each Panel As PanelControl In PList
                                            If (Panel.TableName = SubPanel.TableName) AndAlso (Not Panel.StyleName.ToString().EndsWith("_Parent")) Then
                                                Dim fkc As ForeignKeyColumn = Nothing
                                                parentAdded = True
                                                Exit For
                                            End If
                                        Next

                                    End If
                                    ' When the cap is reached or the table already has a panel,
                                    ' the column entries made for this panel are taken back out,
                                    ' so the parent never points at a nested panel that is not on
                                    ' the page.
                                    If Not MaxAllowedGVPanels > NumOfGVRelatednelsInResults OrElse parentAdded Then
                                        If Not IsNothing(colValueControl) AndAlso newFieldValueList.Contains(colValueControl) Then newFieldValueList.Remove(colValueControl)
                                        If Not IsNothing(colLabelControl) AndAlso newFieldLabelList.Contains(colLabelControl) Then newFieldLabelList.Remove(colLabelControl)
                                    Else
                                        PList.Add(SubPanel)
                                        NumOfGVRelatednelsInResults += 1
                                    End If
                                End If
                            End If
                        Next

                    Next
                    ' Replaces the parent's arrays with the working lists, which include any
                    ' InColumn entries that survived.
                    ParentPanel.FieldValues = CType(newFieldValueList.ToArray(GetType(FieldValueControl)), FieldValueControl())
                    ParentPanel.FieldLabels = CType(newFieldLabelList.ToArray(GetType(FieldLabelControl)), FieldLabelControl())
                End If

                'sort panels by name
                For i As Integer = 1 To PList.Count - 2
                    For j As Integer = i + 1 To PList.Count - 1
                        Dim PL1 As PanelControl = CType(PList(i), PanelControl)
                        Dim PL2 As PanelControl = CType(PList(j), PanelControl)
                        If String.Compare(GetTabName(PL1), GetTabName(PL2)) > 0 Then
                            PList.Remove(PL1)
                            PList.Remove(PL2)
                            PList.Insert(i, PL2)
                            PList.Insert(j, PL1)
                        End If
                    Next
                Next

                ' The panel option path is reset to the main panel's style before the same-row
                ' column step, so the Shared field ends pointing at the main panel.
                SubPanel = PageDefPrototype.GetPanelByID(1)
                AppInfoOptionGroup = AppInfoSettings.Current.GetPanelOptionPath(SubPanel.StyleName.ToString())
                Dim haveSameRowPnl As Boolean = False

                For Each Pnl As PanelControl In PList
                    ' The parent's location is the same on every pass; the loop only checks
                    ' whether any panel is nested in the parent.
                    If PanelTemplateManager.GetChildDefaultLocation(ParentPanel) = PanelsLocationType.SameRow Then
                        If Pnl.InsideControl = ParentPanel.Name Then
                            haveSameRowPnl = True
                        End If
                    End If
                Next

                If haveSameRowPnl Then
                    ' A panel nested in the parent's row needs a matching column in the parent,
                    ' added here only when at least one such panel exists.
                    AddColumntForSameRowChildPnl(ParentPanel)
                End If

                ' The array order is the list order: main panel first, then the sorted children.
                PageDef.Panels = CType(PList.ToArray(GetType(PanelControl)), PanelControl())
                PageDef.HasRecordPanel = PageDefPrototype.HasRecordPanel

                Return PageDef

            Catch e As Exception
                ' The inner exception is passed to the caller when there is one.
                If e.InnerException IsNot Nothing Then Throw e.InnerException
                Throw
            End Try

        End Function
        ''' <summary>
        ''' Returns True when any many-to-many table, taken from PreDefPageProps as set by
        ''' GetPageDefinition, has an in-use foreign key with the same child table name as the given
        ''' one-to-many key. Entries with no table definition are skipped, and an empty list returns
        ''' False.
        ''' </summary>
        Public Shared Function IgnoreOneToMany(ByVal OneToManyFK As SchemaManagement.ForeignKey, ByVal ManyToManyTablePropertiesLists As ArrayList, ByVal schemaMgr As SchemaManager) As Boolean

            For i As Integer = 0 To PreDefPageProps.PanelProps.ManyToManyTablePropertiesLists.Count - 1
                Dim manyToManyTable As XmlTableDefinition = CType(PreDefPageProps.PanelProps.ManyToManyTablePropertiesLists.Item(i), TablePropertiesList).TableDef
                If manyToManyTable Is Nothing Then Continue For
                Dim FKReferences As SchemaManagement.ForeignKey() = schemaMgr.GetInUseTableLinkedForeignKeyReferences(manyToManyTable.Connection.DatabaseServer, manyToManyTable.Connection.DatabaseName, manyToManyTable.TableName)

                ' The first match ends the search; the comparison is by child table name only, not
                ' by server or database.
                For Each fk As SchemaManagement.ForeignKey In FKReferences
                    If fk.ChildTableName = OneToManyFK.ChildTableName Then
                        Return True
                    End If
                Next
            Next
            Return False
        End Function

#End Region
    End Class
End Namespace
